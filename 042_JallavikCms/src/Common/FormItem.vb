' Pairs a form field name with its string value in an XML-serializable record.
Imports System.Xml
Imports System.Xml.Serialization

Namespace Common
    <Serializable()> _
    <XmlRootAttribute()> _
    Public Class FormItem

#Region "Constructor"

        Public Sub New()
        End Sub

#End Region

#Region "Members"

        <XmlElement()> Public Name As String
        <XmlElement()> Public Value As String

#End Region

    End Class
End Namespace
