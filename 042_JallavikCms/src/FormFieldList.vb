' Serves as the root object for XmlSerializer. It is written as a fieldlist element that holds
' field definitions and data lists.
Imports System.Xml.Serialization

<Serializable()> _
<XmlRoot("fieldlist")> _
Public Class FormFieldList
    Private m_Fields As FormFieldDefinition()
    Private m_Datalists As FormFieldDatalist()

    ''' <summary>
    ''' Both arrays are written as repeated field and datalist children with no wrapper element.
    ''' Each array starts as Nothing.
    ''' </summary>
    <XmlElement("field")> _
    Public Property Fields() As FormFieldDefinition()
        Get
            Return m_Fields
        End Get
        Set(ByVal value As FormFieldDefinition())
            m_Fields = value
        End Set
    End Property

    <XmlElement("datalist")> _
    Public Property Datalists() As FormFieldDatalist()
        Get
            Return m_Datalists
        End Get
        Set(ByVal value As FormFieldDatalist())
            m_Datalists = value
        End Set
    End Property

End Class
