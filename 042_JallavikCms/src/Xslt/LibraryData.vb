' Lets two kinds of XSLT-related data be walked as typed objects. ResultDocuments is a
' string-to-string dictionary whose own enumerator turns each entry into a new ResultDocument,
' with the key as Url and the value as Xml. ArgumentList passes each parameter to the
' XsltArgumentList base and also records it as an Argument in a Hashtable keyed by the expanded
' name "{namespace}name", so the parameters can be enumerated. The Hashtable is kept in step only
' through the Overloads members here; calls made through a base-typed reference reach the base
' methods alone.
Option Infer Off
Imports Jallavik.Cms.Common

Namespace Xslt
    <Serializable()> _
    Public Class ResultDocuments
        Inherits Dictionary(Of String, String)
        Implements IEnumerable(Of ResultDocument)

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Dictionary is ISerializable, so deserializing this Serializable subclass needs this
        ''' constructor to hand the stored entries back to the base.
        ''' </summary>
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' Shadows the dictionary's own GetEnumerator by name, so For Each over a variable of this
        ''' type yields ResultDocument objects rather than KeyValuePair entries.
        ''' </summary>
        Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of ResultDocument) Implements System.Collections.Generic.IEnumerable(Of ResultDocument).GetEnumerator
            Return New ResultDocumentEnum(Me)
        End Function

        Private Class ResultDocumentEnum
            Implements IEnumerator(Of ResultDocument)

            ''' <summary>
            ''' Holds the dictionary's enumerator through the non-generic interface, so Current
            ''' arrives boxed as Object and is converted back to KeyValuePair implicitly.
            ''' </summary>
            Private m_enumerator As IEnumerator

            Public Sub New(ByVal dict As Dictionary(Of String, String))
                m_enumerator = dict.GetEnumerator()
            End Sub

            Public ReadOnly Property Current() As ResultDocument Implements System.Collections.Generic.IEnumerator(Of ResultDocument).Current
                Get
                    ' Each read of Current builds a new ResultDocument from the entry's strings,
                    ' so changing its Url or Xml leaves the dictionary unchanged.
                    Dim de As KeyValuePair(Of String, String) = m_enumerator.Current
                    Return New ResultDocument(de)
                End Get
            End Property

            Private ReadOnly Property ICurrent() As Object Implements System.Collections.IEnumerator.Current
                Get
                    Return Me.Current
                End Get
            End Property

            Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
                ' Changing the dictionary during a walk makes the underlying enumerator throw
                ' InvalidOperationException on the next MoveNext.
                Return m_enumerator.MoveNext()
            End Function

            Public Sub Reset() Implements System.Collections.IEnumerator.Reset
                m_enumerator.Reset()
            End Sub

            Private disposedValue As Boolean = False        ' To detect redundant calls

            ' IDisposable
            Protected Overridable Sub Dispose(ByVal disposing As Boolean)
                If Not Me.disposedValue Then
                    If disposing Then
                        ' With the inner enumerator dropped, any later MoveNext, Reset or Current
                        ' throws NullReferenceException.
                        m_enumerator = Nothing
                    End If
                End If
                Me.disposedValue = True
            End Sub


#Region " IDisposable Support "
            ' Do not change or add Overridable to these methods.
            ' Put cleanup code in Dispose(ByVal disposing As Boolean).
            Public Sub Dispose() Implements System.IDisposable.Dispose
                Dispose(True)
                GC.SuppressFinalize(Me)
            End Sub
#End Region

        End Class

    End Class

    <Serializable()> _
    Public Class ResultDocument

        Private m_Url As String
        Private m_Xml As String

        Public Sub New(ByVal Url As String, ByVal Xml As String)
            m_Url = Url
            m_Xml = Xml
        End Sub

        Public Sub New(ByVal item As System.Collections.Generic.KeyValuePair(Of String, String))
            Me.New(item.Key, item.Value)
        End Sub

        Public Property Url() As String
            Get
                Return m_Url
            End Get
            Set(ByVal value As String)
                m_Url = value
            End Set
        End Property

        Public Property Xml() As String
            Get
                Return m_Xml
            End Get
            Set(ByVal value As String)
                m_Xml = value
            End Set
        End Property
    End Class

    Public Class ArgumentList
        Inherits System.Xml.Xsl.XsltArgumentList
        Implements IEnumerable(Of Argument)

        Private m_list As Hashtable

        Public Sub New()
            MyBase.New()
            m_list = New Hashtable
        End Sub

        ''' <summary>
        ''' The base is called first, so a parameter it rejects, such as a second one with the same
        ''' name and namespace, throws before m_list changes; Hashtable.Add would also throw on a
        ''' duplicate key.
        ''' </summary>
        Public Overloads Sub AddParam(ByVal name As String, ByVal namespaceUri As String, ByVal parameter As Object)
            MyBase.AddParam(name, namespaceUri, parameter)
            Dim arg As New Argument(name, namespaceUri, parameter)
            m_list.Add(arg.ExpandedName, arg)
        End Sub

        Public Overloads Sub Clear()
            MyBase.Clear()
            If Not IsNothing(m_list) Then
                m_list.Clear()
            End If
        End Sub

        Public Overloads Function RemoveParam(ByVal name As String, ByVal namespaceUri As String) As Object
            ' Under Option Infer Off this local is typed Object; it holds the removed parameter,
            ' or Nothing when none matched, and Hashtable.Remove of a missing key does nothing.
            Dim tmpResult = MyBase.RemoveParam(name, namespaceUri)
            If Not IsNothing(m_list) Then
                ' The key comes from the same GetExpandedName used when adding, so it matches the
                ' entry AddParam stored.
                m_list.Remove(Argument.GetExpandedName(name, namespaceUri))
            End If
            Return tmpResult
        End Function

        Public Function GetEnumerator() As IEnumerator(Of Argument) Implements IEnumerable(Of Argument).GetEnumerator
            ' Enumeration follows Hashtable order, not the order in which parameters were added.
            Return New ArgumentEnum(m_list)
        End Function

        Public Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            ' Non-generic callers get the same typed enumerator.
            Return Me.GetEnumerator
        End Function

        Private Class ArgumentEnum
            Implements IEnumerator(Of Argument)

            Private m_enumerator As IEnumerator

            Public Sub New(ByVal list As Hashtable)
                m_enumerator = list.GetEnumerator()
            End Sub

            Public ReadOnly Property Current() As Argument Implements System.Collections.Generic.IEnumerator(Of Argument).Current
                Get
                    Dim de As DictionaryEntry = CType(m_enumerator.Current, DictionaryEntry)
                    ' Returns the stored Argument itself, so setting its Name or Parameter changes
                    ' neither its Hashtable key nor the value held by the base XsltArgumentList.
                    Return CType(de.Value, Argument)
                End Get
            End Property

            Private ReadOnly Property ICurrent() As Object Implements System.Collections.IEnumerator.Current
                Get
                    Return Me.Current
                End Get
            End Property

            Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
                Return m_enumerator.MoveNext()
            End Function

            Public Sub Reset() Implements System.Collections.IEnumerator.Reset
                m_enumerator.Reset()
            End Sub


            Private disposedValue As Boolean = False        ' To detect redundant calls

            ' IDisposable
            Protected Overridable Sub Dispose(ByVal disposing As Boolean)
                If Not Me.disposedValue Then
                    If disposing Then
                        ' After Dispose, MoveNext, Reset and Current throw NullReferenceException.
                        m_enumerator = Nothing
                    End If
                End If
                Me.disposedValue = True
            End Sub


#Region " IDisposable Support "
            ' Do not change or add Overridable to these methods.
            ' Put cleanup code in Dispose(ByVal disposing As Boolean).
            Public Sub Dispose() Implements System.IDisposable.Dispose
                Dispose(True)
                GC.SuppressFinalize(Me)
            End Sub
#End Region

        End Class

    End Class

    <Serializable()> _
    Public Class Argument
        Private m_name As String = ""
        Private m_namespaceUri As String = ""
        Private m_parameter As Object = Nothing

        Public Sub New(ByVal name As String, ByVal namespaceUri As String, ByVal parameter As Object)
            m_name = name
            m_namespaceUri = namespaceUri
            m_parameter = parameter
        End Sub

        Public Property Name() As String
            Get
                Return m_name
            End Get
            Set(ByVal Value As String)
                m_name = Value
            End Set
        End Property

        Public Property NamespaceUri() As String
            Get
                Return m_namespaceUri
            End Get
            Set(ByVal Value As String)
                m_namespaceUri = Value
            End Set
        End Property

        Public Property Parameter() As Object
            Get
                Return m_parameter
            End Get
            Set(ByVal Value As Object)
                m_parameter = Value
            End Set
        End Property

        ''' <summary>
        ''' Computed from the current Name and NamespaceUri each time, so it no longer matches the
        ''' ArgumentList key if either is changed after adding.
        ''' </summary>
        Public ReadOnly Property ExpandedName() As String
            Get
                Return GetExpandedName(m_name, m_namespaceUri)
            End Get
        End Property

        ''' <summary>
        ''' '{{' and '}}' in the format are literal braces, so name 'title' with namespace 'urn:x'
        ''' gives '{urn:x}title'; a Nothing or empty namespace gives the bare name.
        ''' </summary>
        Public Shared Function GetExpandedName(ByVal name As String, ByVal namespaceUri As String) As String
            Dim ret As String
            If Not IsNothing(namespaceUri) AndAlso 0 < namespaceUri.Length Then
                ret = String.Format("{{{0}}}{1}", namespaceUri, name)
            Else
                ret = name
            End If
            Return ret
        End Function

    End Class

End Namespace
