' Builds query-string fragments for content navigation from the current menu folder: the folder
' id, its URL-encoded path and a tree name. Also checks membership status and opens the product
' content menu.
Imports System.Web

Imports Jallavik.Cms
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Common.EkConstants



Partial Public Class EkWebMenu

#Region "Data Members"

#End Region

	Private Function GetAutoNavString(Optional ByVal treeName As String = "") As String
		Dim Rtn As String = ""

		' An empty tree name falls back to "Content".
		If treeName.Length = 0 Then
			treeName = "Content"
		End If

		' Separators are "&amp;" for use in HTML markup, and the leading one means this is
		' appended to an existing query.
		Rtn = "&amp;folder_id=" & m_menuInformation.FolderId & "&amp;ContentNav=" & GetCurrentFolderPath() & "&amp;TreeVisible=" & treeName
		Return Rtn

	End Function

	Private Function GetCurrentFolderPath() As String
		Dim sec As String = ""

		sec = m_objContRef.GetFolderPath(m_menuInformation.FolderId)
		' Strips one trailing backslash, then doubles each remaining one before encoding, so
		' "A\B\" becomes "A\\B".
		If (Microsoft.VisualBasic.Right(sec, 1) = "\") Then
			sec = Microsoft.VisualBasic.Left(sec, Microsoft.VisualBasic.Len(sec) - 1)
		End If
		sec = Replace(sec, "\", "\\")


		If (Not (sec Is Nothing)) Then
			sec = Jallavik.Cms.Common.EkFunctions.UrlEncode(sec)
		End If

		Return sec
	End Function

	Private Function IsMembershipUser() As Boolean
		' Any value other than 1 counts as not a membership user.
		Return (m_RequestInfo.IsMembershipUser = 1I)
	End Function

	Private Sub EkTbCommerceProduct()
		EkTbContentMenuConfig(ContentMenuType.Product)
	End Sub
End Class
