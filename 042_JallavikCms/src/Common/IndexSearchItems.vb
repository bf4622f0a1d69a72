' Defines two XML-serializable records. IndexSearchItems extends ContentBase with a hit count, and
' IndexXmlConfig describes one indexed XPath entry with its type, display type and label.
Imports System.Xml.Serialization
Namespace Common
	<Serializable()> _
	<XmlRootAttribute()> _
	Public Class IndexSearchItems
		Inherits ContentBase

#Region "Constructor"

        Public Sub New()
            Me.Hits = 0
        End Sub

#End Region

#Region "Members And Methods"
        <XmlElement()> _
         Public Hits As Integer
#End Region
	End Class

    <Serializable()> _
   <XmlRootAttribute()> _
    Public Class IndexXmlConfig

#Region "Constructor"

        Public Sub New()
        End Sub

#End Region

#Region "Members And Methods"
        ''' <summary>
        ''' Field initializers run on each construction, so these strings start as String.Empty
        ''' rather than Nothing and serialize as empty elements while unset.
        ''' </summary>
        <XmlElement()> Public Id As Long = 0
        <XmlElement()> Public XmlConfigId As Long = 0
        <XmlElement()> Public XPath As String = String.Empty
        <XmlElement()> Public Type As String = String.Empty
        <XmlElement()> Public DisplayType As Integer = 0
        <XmlElement()> Public Label As String = String.Empty
#End Region
    End Class
End Namespace
