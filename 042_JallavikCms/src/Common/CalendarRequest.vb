' Gathers the inputs for one calendar view, meaning the calendar ID, year and month, event type
' and display flags, in an XML-serializable record. The constructor sets nothing, so unfilled
' numbers stay zero, flags stay False and strings stay Nothing, and XmlSerializer leaves the
' Nothing strings out.
Imports System.Xml
Imports System.Xml.Serialization

Namespace Common
    <Serializable()> _
    <XmlRootAttribute()> _
	Public Class CalendarRequest

#Region "Constructor"

        Public Sub New()
        End Sub

#End Region

#Region "Members"

        <XmlElement()> Public AbbrevDayNames As Boolean
        <XmlElement()> Public UrlFile As String
        <XmlElement()> Public QueryString As String
        <XmlElement()> Public PreviewMode As Boolean
        <XmlElement()> Public CalendarID As Long
        <XmlElement()> Public CalendarYear As Integer
        <XmlElement()> Public CalendarMonth As Integer
        <XmlElement()> Public EventTypeID As Integer
        <XmlElement()> Public ImagesPath As String
        <XmlElement()> Public IsWorkspace As Boolean
        <XmlElement()> Public ShowEventType As Boolean

#End Region

    End Class
End Namespace
