'------------------------------------------------------------------------------
' The WorldLingo translation service's SOAP client (RPC/encoded), in the form the web reference
' proxy generator gives: only the translate operation and its result, which LocalizationAPI calls.
' The address is the setting Jallavik_Cms_BusinessApi_WorldLingoService_ServiceApiService; the
' service is outside and none runs here.
'------------------------------------------------------------------------------

Option Strict On
Option Explicit On

Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace WorldLingoService

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Web.Services.WebServiceBindingAttribute(Name:="ServiceApiBinding", [Namespace]:="urn:WorldLingo.ServiceApi"), _
     System.Xml.Serialization.SoapIncludeAttribute(GetType(TranslateResult))> _
    Partial Public Class ServiceApiService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' The endpoint URL is copied from the settings value once, at construction, so a later
        ''' change to that setting only affects proxies created after it.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            Me.Url = Global.Jallavik.Cms.My.MySettings.Default.Jallavik_Cms_BusinessApi_WorldLingoService_ServiceApiService
        End Sub

        ''' <summary>
        ''' The SOAP action and the request and response namespaces must match the service's
        ''' binding, or the call will not match the remote operation.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("urn:WorldLingo.ServiceApi#translate", RequestNamespace:="urn:WorldLingo.ServiceApi", ResponseNamespace:="urn:WorldLingo.ServiceApi")> _
        Public Function translate(ByVal wl_username As String, ByVal wl_password As String, ByVal wl_data As String, ByVal wl_mimetype As String, ByVal wl_srclang As String, ByVal wl_trglang As String, ByVal wl_srcenc As String, ByVal wl_trgenc As String, ByVal wl_subject As String, ByVal wl_glossary As String) As <System.Xml.Serialization.SoapElementAttribute("return")> TranslateResult
            ' Invoke pairs the array with this method's parameters by position, so the order must
            ' follow the signature. A SOAP fault from the service surfaces as a thrown
            ' SoapException.
            Dim results() As Object = Me.Invoke("translate", New Object() {wl_username, wl_password, wl_data, wl_mimetype, wl_srclang, wl_trglang, wl_srcenc, wl_trgenc, wl_subject, wl_glossary})
            ' The single output part, "return", comes back as the first element. CType throws if
            ' it is not a TranslateResult, and Nothing passes through unchanged.
            Return CType(results(0), TranslateResult)
        End Function

    End Class

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Xml.Serialization.SoapTypeAttribute([Namespace]:="urn:WorldLingo.ServiceApi")> _
    Partial Public Class TranslateResult

        Private dataField As String

        ''' <summary>
        ''' The SOAP serializer fills this public read/write property from the response's data
        ''' element.
        ''' </summary>
        Public Property data() As String
            Get
                Return Me.dataField
            End Get
            Set(ByVal value As String)
                Me.dataField = value
            End Set
        End Property

    End Class

End Namespace
