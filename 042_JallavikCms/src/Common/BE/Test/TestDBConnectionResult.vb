' Carries the outcome of a database connection test as message text plus an integer error number,
' serializable to XML.
Imports System.Xml.Serialization

Namespace Common.BE.Test
	<Serializable()> _
	<XmlRootAttribute()> _
	Public Class TestDBConnectionResult

#Region "Constructor"

		Public Sub New()
		End Sub

#End Region

#Region "Properties"

		<XmlElement()> _
		Public MessageText As String
		<XmlElement()> _
		Public ErrorNumber As Integer

#End Region

	End Class

End Namespace
