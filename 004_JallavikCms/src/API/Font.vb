Imports Microsoft.VisualBasic

Namespace API
	''' <summary>
	''' API for Jallavik Fonts.
	''' </summary>
	Public Class Font
		Inherits Common

		''' <summary>
		''' Add an existing Font definition to the CMS
		''' </summary>
		''' <param name="data"></param>
		Public Sub AddFont(ByVal data As Collection)
			' The Collection is handed to the service unchanged; none of its keys are read or
			' checked here.
			Try
				contentAPI = ContentApiInstance
				contentAPI.AddFont(data)
			Finally
				restoreActualUserID(CmsApi.InstanceType.Content)
			End Try
		End Sub
		''' <summary>
		''' Get a list of all of the fonts defined in the CMS system samples:  VB,  C#,  Java,).  
		''' </summary>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function GetAllFonts() As FontData()
			Try
				contentAPI = ContentApiInstance
				Return contentAPI.GetAllFonts()
			Finally
				restoreActualUserID(CmsApi.InstanceType.Content)
			End Try
		End Function
		''' <summary>
		''' Gets a specific font entry.
		''' </summary>
		''' <param name="Id">Font ID</param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function GetFont(ByVal Id As Long) As FontData
			Try
				contentAPI = ContentApiInstance
				Return contentAPI.GetFontById(Id)
			Finally
				restoreActualUserID(CmsApi.InstanceType.Content)
			End Try
		End Function
		''' <summary>
		''' Gets the Configuration list.
		''' </summary>
		''' <returns>A list in XML format similar to a <i>select</i> statement in HTML.</returns>
		''' <remarks></remarks>
		Public Function GetFontConfigList() As String
			' The XML list is returned as the service built it, with no parsing here.
			Try
				contentAPI = ContentApiInstance
				Return contentAPI.GetFontConfigList()
			Finally
				restoreActualUserID(CmsApi.InstanceType.Content)
			End Try
		End Function
		''' <summary>
		''' Delete Font Data Type (By FontId)
		''' </summary>
		''' <param name="data">Identification number of the Font to be deleted.</param>
		''' <remarks></remarks>
		Public Sub DeleteFont(ByVal data As Collection)
			' The font to delete is identified only by what the Collection holds. This wrapper
			' takes no separate id.
			Try
				contentAPI = ContentApiInstance
				contentAPI.DeleteFont(data)
			Finally
				restoreActualUserID(CmsApi.InstanceType.Content)
			End Try
		End Sub
		''' <summary>
		''' Update Font
		''' </summary>
		''' <param name="data"></param>
		''' <remarks></remarks>
		Public Sub UpdateFont(ByVal data As Collection)
			Try
				contentAPI = ContentApiInstance
				contentAPI.UpdateFont(data)
			Finally
				restoreActualUserID(CmsApi.InstanceType.Content)
			End Try
		End Sub
	End Class
End Namespace
