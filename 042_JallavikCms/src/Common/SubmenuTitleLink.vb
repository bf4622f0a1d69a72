' Pairs a submenu title with its link and content language in a record that XmlSerializer can
' write and read.
Imports System.Xml.Serialization

Namespace Common
	<Serializable()> _
	<XmlRootAttribute()> _
	Public Class SubMenuTitleLink

#Region "Constructor"

		Public Sub New()
		End Sub

#End Region

#Region "Members"

		<XmlElement()> Public MenuTitle As String
		<XmlElement()> Public MenuLink As String
        <XmlElement()> Public ContentLanguage As Long

#End Region

	End Class
End Namespace
