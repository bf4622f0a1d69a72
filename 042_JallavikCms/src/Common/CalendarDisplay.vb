' Wraps the HTML of a rendered calendar in a single-field object that XmlSerializer can write and
' read.
Imports System.Xml
Imports System.Xml.Serialization

Namespace Common
    <Serializable()> _
    <XmlRootAttribute()> _
    Public Class CalendarDisplay

#Region "Constructor"

        Public Sub New()
        End Sub

#End Region

#Region "Members"
        <XmlElement()> Public CalendarHtml As String

#End Region

    End Class
End Namespace
