' Base for API classes. It holds the per-request information, exposes it as properties, and passes
' cookie, ECM initialisation and analytics calls to a RequestInformationManager. The constructor
' creates that manager and loads the request information first, so members that read either of
' them rely on it. Locale lookup and URL qualification read host, protocol and language values
' from the same request information, and some setters write two fields at once to keep them in
' step.
Imports System.Collections.Generic
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.BusinessObjects
Imports Jallavik.Cms.Localization

Public MustInherit Class CommonApiBase

  Private _requestManager As Jallavik.Cms.BusinessObjects.RequestInformationManager

  Protected m_RequestInformation As Jallavik.Cms.Common.EkRequestInformation = Nothing

  Private _appsettings As Dictionary(Of String, Object)

  ''' <summary>
  ''' Built on first read, from the current HTTP context's items when the context is valid or as an
  ''' empty dictionary otherwise, then cached for the instance's life.
  ''' </summary>
  Private ReadOnly Property ApplicationSettings() As Dictionary(Of String, Object)
    Get
      If _appsettings Is Nothing Then
        If Jallavik.Cms.Common.EkFunctions.IsContextValid Then
          _appsettings = System.Web.HttpContext.Current.Items("RequestInformation.AppSettings")
        End If

        If _appsettings Is Nothing Then
          _appsettings = New Dictionary(Of String, Object)
        End If
      End If
      Return _appsettings
    End Get
  End Property

  Private Shared IsMultidomainAllowed As Boolean = False
  Private m_localeManager As Jallavik.Cms.BusinessObjects.Localization.LocaleManager = Nothing
  Private m_requestedLocalizationData As Jallavik.Cms.Localization.LocaleData = Nothing

  Public Sub New()
    InitializeRequestInformation()
  End Sub

  ''' <summary>
  ''' Must run before any member that reads _requestManager or m_RequestInformation, which is why
  ''' the constructor calls it.
  ''' </summary>
  Protected Sub InitializeRequestInformation()
    _requestManager = New RequestInformationManager()
    m_RequestInformation = _requestManager.GetRequestInformation()
  End Sub

  Protected Function GetQueryLanguage() As Integer
    Return _requestManager.GetQueryLanguage()
  End Function

  Public ReadOnly Property RequestInformationRef() As Jallavik.Cms.Common.EkRequestInformation
    Get
      Return ( m_RequestInformation )
    End Get
  End Property

  ''' <summary>
  ''' Creates the locale manager once per instance and looks up the requested language from the
  ''' current HTTP request and work-area mode. If that leaves locData as Nothing, it returns the
  ''' locale for DefaultLanguageId instead.
  ''' </summary>
  Public Function GetRequestedLocale(ByVal DefaultLanguageId As Integer) As Jallavik.Cms.Localization.LocaleData
    Dim locData As Jallavik.Cms.Localization.LocaleData = Nothing
    If Me.m_localeManager Is Nothing Then
      Me.m_localeManager = New Jallavik.Cms.BusinessObjects.Localization.LocaleManager(Me.m_RequestInformation)
    End If
    ' locData is always Nothing at this point, so the request lookup always runs.
    If locData Is Nothing Then
      Me.m_localeManager.GetRequestedLanguageId(System.Web.HttpContext.Current.Request, Nothing, Me.m_RequestInformation.WorkAreaOperationMode, locData)
    End If
    If locData Is Nothing Then
      locData = Me.m_localeManager.GetItem(DefaultLanguageId)
    End If
    Return (locData)
  End Function

  ''' <summary>
  ''' Example: a HttpsProtocol of ON in any letter case selects https, and a HostPort of 8080 adds
  ''' :8080 after the host. Any port other than 80 is written out, including 443.
  ''' </summary>
  Public Function FullyQualifyURL(ByVal URL As String) As String
    Try
      Dim protocol, port As String

      If ("on" = m_RequestInformation.HttpsProtocol.ToLower()) Then
        protocol = "https://"
      Else
        protocol = "http://"
      End If

      If (m_RequestInformation.HostPort <> "80") Then
        port = ":" & m_RequestInformation.HostPort
      Else
        port = ""
      End If

      Return Jallavik.Cms.Common.EkFunctions.QualifyURL(protocol & m_RequestInformation.HostUrl & port, URL)
    Catch ex As Exception
      ' If ThrowException returns instead of throwing, the method falls through and returns an
      ' empty string.
      EkException.ThrowException(ex)
    End Try

    Return ("")
  End Function

  Protected Sub InitEcm()
    _requestManager.InitEcm()
  End Sub

  ''' <summary>
  ''' Returns Nothing when there is no ECM cookie, and otherwise the value of the named key.
  ''' </summary>
  Protected Function ecmCookie(ByVal KeyName As String) As Object

    Dim ekCookie As System.Web.HttpCookie = RequestInformationManager.GetEcmCookie
    Dim retVal As String = Nothing
    If ekCookie IsNot Nothing Then
      retVal = ekCookie.Item(KeyName)
    End If
    Return retVal
  End Function

  Public Sub SetCookieValue(ByVal Keyname As String, ByVal CookieValue As String)
    _requestManager.SetCookieValue(Keyname, CookieValue)
  End Sub

  Public Function GetCookieValue(ByRef cookie As System.Web.HttpCookie, ByVal KeyName As String) As String
    Return _requestManager.GetCookieValue(cookie, KeyName)
  End Function

  Public Function GetCookieValue(ByVal Keyname As String) As String
    Return _requestManager.GetCookieValue(Keyname)
  End Function

  Public Shared Function GetEcmCookie() As System.Web.HttpCookie
    Return RequestInformationManager.GetEcmCookie()
  End Function

  Public Shared Function GetEcmCookie(ByVal secure As Boolean) As System.Web.HttpCookie
    Return RequestInformationManager.GetEcmCookie(secure)
  End Function

  Public Sub DeleteCookie()
    _requestManager.DeleteCookie()
  End Sub

  Public Shared Function GetTellaraGUID() As String
    Return RequestInformationManager.GetTellaraGUID()
  End Function

  Protected Shared Sub CreateAnalyticCookie(ByVal cookieValue As String)
    RequestInformationManager.CreateAnalyticCookie(cookieValue)
  End Sub

#Region "Public Properties"
  Public Property SitePath() As String
    Get
      Return (Me.m_RequestInformation.SitePath)
    End Get
    Set(ByVal Value As String)
      Me.m_RequestInformation.SitePath = Value
    End Set
  End Property

  Public ReadOnly Property IsLoggedIn() As Boolean
    Get
      ' The internal admin id is treated as not logged in, as is any id of zero or less.
      Return (Me.UserId > 0 AndAlso Not Me.UserId = EkConstants.InternalAdmin)
    End Get
  End Property

  ''' <summary>
  ''' Setting the user id also sets CallerId, so both ids change together.
  ''' </summary>
  Public Property UserId() As Long
    Get
      Return (Me.m_RequestInformation.UserId)
    End Get
    Set(ByVal Value As Long)
      Me.m_RequestInformation.UserId = Value
      Me.m_RequestInformation.CallerId = Value
    End Set
  End Property

  ''' <summary>
  ''' Setting the language also resets OriginalLanguageId to the same value.
  ''' </summary>
  Public Property ContentLanguage() As Integer
    Get
      Return (Me.m_RequestInformation.ContentLanguage)
    End Get
    Set(ByVal Value As Integer)
      Me.m_RequestInformation.ContentLanguage = Value
      Me.m_RequestInformation.OriginalLanguageId = Value
    End Set
  End Property

  Public ReadOnly Property OriginalLanguageId() As Integer
    Get
      Return (Me.m_RequestInformation.OriginalLanguageId)
    End Get
  End Property

  Public Property CmsPreview() As Boolean
    Get
      Return (Me.m_RequestInformation.PreviewMode)
    End Get
    Set(ByVal Value As Boolean)
      Me.m_RequestInformation.PreviewMode = Value
    End Set
  End Property

  ''' <summary>
  ''' The getter reads the site_preview cookie while the setter writes PreviewMode, so a value that
  ''' is set is not what the next get reads. Any nonzero value turns preview on.
  ''' </summary>
  Public Property SitePreview() As Integer
    Get
      Return (CInt(GetCookieValue("site_preview")))
    End Get
    Set(ByVal Value As Integer)
      Me.m_RequestInformation.PreviewMode = CBool(Value)
    End Set
  End Property

#End Region

  ''' <summary>
  ''' With no request information, commerce is reported as enabled without asking the license
  ''' manager.
  ''' </summary>
  Protected Function IsCommerceEnabled() As Boolean
    If IsNothing(Me.m_RequestInformation) Then
      Return True
    Else
      Return Jallavik.Cms.DataIO.LicenseManager.LicenseManager.IsFeatureEnable(Me.m_RequestInformation, Jallavik.Cms.DataIO.LicenseManager.Feature.Commerce)
    End If
  End Function
End Class
