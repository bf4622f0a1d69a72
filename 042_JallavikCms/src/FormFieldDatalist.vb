' Models one named data list for XmlSerializer: a name and an xml:lang attribute, item elements,
' and attributes for a data source, a selection, caption and value XPaths, and namespaces.
' FormFieldList holds these alongside its field definitions, and FormFieldDefinition refers to one
' by name. The properties only store values, and XmlSerializer does the reading and writing as
' directed by the attributes.
Imports System.Xml.Serialization

<Serializable()> _
Public Class FormFieldDatalist
    Private m_Name As String
    Private m_DatalistItems As FormFieldDatalistItem()
    Private m_Language As String
    Private m_DataSrc As String
    Private m_DataSelect As String
    Private m_CaptionXPath As String
    Private m_ValueXPath As String
    ''' <summary>
    ''' DataNamespaces starts as an empty string, while the other strings start as Nothing.
    ''' XmlSerializer skips an attribute whose value is Nothing but writes an empty one, so this
    ''' attribute is emitted even when it was never set.
    ''' </summary>
    Private m_DataNamespaces As String = ""

    <XmlAttribute("name")> _
    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal value As String)
            m_Name = value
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

    ''' <summary>
    ''' Each array entry becomes its own item child element with no wrapping element. A Nothing
    ''' array writes no items.
    ''' </summary>
    <XmlElement("item")> _
    Public Property DatalistItems() As FormFieldDatalistItem()
        Get
            Return m_DatalistItems
        End Get
        Set(ByVal value As FormFieldDatalistItem())
            m_DatalistItems = value
        End Set
    End Property

    ' Smart Form datalist node:
    <XmlAttribute("ektdesignns_datasrc")> _
    Public Property DataSrc() As String
        Get
            Return m_DataSrc
        End Get
        Set(ByVal value As String)
            m_DataSrc = value
        End Set
    End Property
    <XmlAttribute("ektdesignns_dataselect")> _
    Public Property DataSelect() As String
        Get
            Return m_DataSelect
        End Get
        Set(ByVal value As String)
            m_DataSelect = value
        End Set
    End Property
    <XmlAttribute("ektdesignns_captionxpath")> _
    Public Property CaptionXPath() As String
        Get
            Return m_CaptionXPath
        End Get
        Set(ByVal value As String)
            m_CaptionXPath = value
        End Set
    End Property
    <XmlAttribute("ektdesignns_valuexpath")> _
    Public Property ValueXPath() As String
        Get
            Return m_ValueXPath
        End Get
        Set(ByVal value As String)
            m_ValueXPath = value
        End Set
    End Property
    <XmlAttribute("ektdesignns_datanamespaces")> _
    Public Property DataNamespaces() As String
        Get
            Return m_DataNamespaces
        End Get
        Set(ByVal value As String)
            m_DataNamespaces = value
        End Set
    End Property

End Class
