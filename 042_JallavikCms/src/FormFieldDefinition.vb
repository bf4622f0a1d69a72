' Models one field entry for XmlSerializer. The field name, data type, base type, content kind,
' XPath, data list name and language are written as attributes, and the display name as element
' text. FormFieldList writes each of these as a field child element.
Imports System.Xml.Serialization

<Serializable()> _
Public Class FormFieldDefinition
    ''' <summary>
    ''' All fields start as Nothing, so XmlSerializer leaves out any attribute that was never set.
    ''' Reading a document that lacks an attribute leaves the matching property Nothing.
    ''' </summary>
    Private m_FieldName As String
    Private m_DisplayName As String
    Private m_Datatype As String
    Private m_Basetype As String
    Private m_ContentType As String
    Private m_XPath As String
    Private m_DatalistName As String
    Private m_Language As String

    <XmlAttribute("name")> _
    Public Property FieldName() As String
        Get
            Return m_FieldName
        End Get
        Set(ByVal value As String)
            m_FieldName = value
        End Set
    End Property

    ''' <summary>
    ''' Because it is XmlText, DisplayName is the content of the field element rather than an
    ''' attribute.
    ''' </summary>
    <XmlText()> _
    Public Property DisplayName() As String
        Get
            Return m_DisplayName
        End Get
        Set(ByVal value As String)
            m_DisplayName = value
        End Set
    End Property


    <XmlAttribute("datatype")> _
    Public Property Datatype() As String
        Get
            Return m_Datatype
        End Get
        Set(ByVal value As String)
            m_Datatype = value
        End Set
    End Property

    <XmlAttribute("basetype")> _
    Public Property Basetype() As String
        Get
            Return m_Basetype
        End Get
        Set(ByVal value As String)
            m_Basetype = value
        End Set
    End Property

    <XmlAttribute("content")> _
    Public Property ContentType() As String
        Get
            Return m_ContentType
        End Get
        Set(ByVal value As String)
            m_ContentType = value
        End Set
    End Property

    <XmlAttribute("xpath")> _
    Public Property XPath() As String
        Get
            Return m_XPath
        End Get
        Set(ByVal value As String)
            m_XPath = value
        End Set
    End Property

    ''' <summary>
    ''' Only a name is stored here. Nothing checks that a FormFieldDatalist with that Name exists in
    ''' the same FormFieldList.
    ''' </summary>
    <XmlAttribute("datalist")> _
    Public Property DatalistName() As String
        Get
            Return m_DatalistName
        End Get
        Set(ByVal value As String)
            m_DatalistName = value
        End Set
    End Property

    <XmlAttribute("xml:lang")> _
    Public Property Language() As String
        Get
            Return m_Language
        End Get
        Set(ByVal value As String)
            m_Language = value
        End Set
    End Property

End Class
