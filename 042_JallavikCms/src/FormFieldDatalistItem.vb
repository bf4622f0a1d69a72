' Models one item of a data list for XmlSerializer. It is written as an item element with value,
' default and enabled attributes, and the display text becomes its content.
Imports System.Xml.Serialization

<Serializable()> _
Public Class FormFieldDatalistItem
    Private m_DataValue As String
    Private m_DisplayValue As String
    Private m_IsDefault As Boolean
    Private m_IsEnabled As Boolean

    <XmlAttribute("value")> _
    Public Property DataValue() As String
        Get
            Return m_DataValue
        End Get
        Set(ByVal value As String)
            m_DataValue = value
        End Set
    End Property

    ''' <summary>
    ''' XmlText makes this the element's text. For example, DataValue 1 with DisplayValue One
    ''' serializes as an item element with value="1" and One as its text.
    ''' </summary>
    <XmlText()> _
    Public Property DisplayValue() As String
        Get
            Return m_DisplayValue
        End Get
        Set(ByVal value As String)
            m_DisplayValue = value
        End Set
    End Property

    ''' <summary>
    ''' Boolean attributes are always written, as true or false. When the attribute is absent on
    ''' reading, the property stays False.
    ''' </summary>
    <XmlAttribute("default")> _
    Public Property IsDefault() As Boolean
        Get
            Return m_IsDefault
        End Get
        Set(ByVal value As Boolean)
            m_IsDefault = value
        End Set
    End Property

    <XmlAttribute("enabled")> _
    Public Property IsEnabled() As Boolean
        Get
            Return m_IsEnabled
        End Get
        Set(ByVal value As Boolean)
            m_IsEnabled = value
        End Set
    End Property

End Class
