' Gives the content class approval-chain actions and form-field extraction. Approving and
' declining both start with an IsAllowed check. Declining also reads the item's status and
' approval state, and confirms that the caller is the current approver, either by user ID or by
' group membership through IsUserInUserGroup. It then records the decline and updates tasks.
' pGetCurrentApprovalInfoByIDv1_1 joins the approval list with the approval state to mark the
' current approver. The form-field methods run form HTML through an XSLT to get field-list XML,
' which is then deserialized into a FormFieldList.
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports System.Xml.Serialization
Imports System.Web
Imports Jallavik.Cms.Content.EkProviderFactory
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Common.EkConstants
Imports Jallavik.Cms.PageBuilder
Imports Jallavik.Cms.ContentAPI
Imports Jallavik.Cms.DataIO
Imports Jallavik.Cms.Interfaces.Context
Imports Jallavik.Cms.Core.Common.SearchIndex
Imports Jallavik.Cms.Search
Imports Jallavik.Cms.Framework.Core.Packaging
Imports Jallavik.Cms.Workarea


Partial Public Class EkContent
	Implements DataIO.IPermission

#Region "Content Approve/Decline"

	'To be used by UpdateItemApprovalsv2_0
	Private Function pGetCurrentApprovalInfoByIDv1_1(ByVal ID As Long) As Collection
		Dim retValue As New Collection
		Dim paramsColl As New Collection
		Dim tempParamsColl As New Collection
		Dim ApprovalStateList As New Collection
		Dim contentStatusAndApprovalsList As New Collection
		Try
			' Each row from pGetItemApprovalsv2_0 describes a single approver. The state
			' collection supplies ChainIndex, CurrentApproverType and CurrentApprover, which are
			' used to decide which row is active.
			contentStatusAndApprovalsList = pGetItemApprovalsv2_0(ID, "content")
			ApprovalStateList = pGetApprovalState(ID)
			For Each tempParamsColl In contentStatusAndApprovalsList
				' A row whose UserID is numeric is read as a user approver. Any other row is read
				' through its UserGroup columns instead.
				If Jallavik.Cms.Common.EkFunctions.IsNumeric(tempParamsColl("UserID")) Then
					paramsColl.Add(CType(tempParamsColl("UserID"), Long), "ID")
					paramsColl.Add(tempParamsColl("UserName"), "Name")
					paramsColl.Add(tempParamsColl("DisplayUserName"), "DisplayName")
					paramsColl.Add("User", "ApproverType")
					' All three conditions must hold. Example: with ChainIndex 2, type "User" and
					' CurrentApprover 15, a user row with UserID 15 gets True. A group row with
					' UserGroupID 15 gets False because the type differs. When ChainIndex is 0, no
					' row is marked.
					If (ApprovalStateList.Item("ChainIndex") > 0 And LCase(ApprovalStateList.Item("CurrentApproverType")) = "user" And CType(tempParamsColl("UserID"), Long) = CType(ApprovalStateList.Item("CurrentApprover"), Long)) Then
						paramsColl.Add(True, "CurrentApprover")
					Else
						paramsColl.Add(False, "CurrentApprover")
					End If
				Else
					paramsColl.Add(CType(tempParamsColl("UserGroupID"), Long), "ID")
					paramsColl.Add(tempParamsColl("UserGroupName"), "Name")
					paramsColl.Add(tempParamsColl("DisplayUserGroupName"), "DisplayName")
					paramsColl.Add("UserGroup", "ApproverType")
					If (ApprovalStateList.Item("ChainIndex") > 0 And LCase(ApprovalStateList.Item("CurrentApproverType")) = "usergroup" And CType(tempParamsColl("UserGroupID"), Long) = CType(ApprovalStateList.Item("CurrentApprover"), Long)) Then
						paramsColl.Add(True, "CurrentApprover")
					Else
						paramsColl.Add(False, "CurrentApprover")
					End If
				End If
				retValue.Add(paramsColl)
				' A new collection is needed for each row because retValue still holds the
				' previous one. Reusing it would make every entry point to the same object.
				paramsColl = Nothing
				paramsColl = New Collection
			Next
			Return retValue
		Catch ex As Exception
			EkException.ThrowException(ex)
		Finally
			contentStatusAndApprovalsList = Nothing
			ApprovalStateList = Nothing
			paramsColl = Nothing
			retValue = Nothing
			tempParamsColl = Nothing
		End Try
	End Function

#End Region

#Region "Content Approve/Decline"

	''' <summary>
	''' Approves the current content item for approval for the current user.
	''' </summary>
	''' <param name="cId">Content Id</param>
	''' <returns>True - Successful, False - Failed</returns>
	''' <remarks></remarks>
	''' <example>
	''' Dim EkObject As New Jallavik.Cms.Content.EkContent
	''' Dim mresult As Boolean
	''' mresult = EkObject.Approvev2_0(27)
	''' </example>
	Public Function Approvev2_0(ByVal cId As Long, Optional ByVal comment As String = "") As Boolean
		Try
			' The caller needs at least the permission checked here before pApprove is called.
			If Not IsAllowed(cId, 0, "content", "ReadOnly", 0) Then
				Throw New Exception(GetMessage("com: user does not have permission"))
			End If
			Return pApprove(cId, "", -1, Nothing, comment)
		Catch ex As Exception
			EkException.ThrowException(ex)
		End Try
	End Function
	Friend Function IsUserInUserGroup(ByVal UserGroupID As Long) As Boolean
		Dim strColumns As String = ""
		Dim _userRW As New EkUserRW(m_RequestInfo)
		Dim RetDT As Collection
		Try
			Dim _contentRW As New EkContentRW(m_RequestInfo)
			' All groups of the calling user are scanned without stopping early. The result is
			' True if any row matches, and any exception yields False.
			RetDT = _userRW.GetGroupsUserIsInv2_0(m_iCallerId, "UserGroupID")
			IsUserInUserGroup = False
			If Len(strColumns) = 0 Then
				For Each dr As Collection In RetDT
					If CType(dr("UserGroupID"), Long) = UserGroupID Then
						IsUserInUserGroup = True
					End If
				Next
			End If
		Catch
			IsUserInUserGroup = False
		Finally
			RetDT = Nothing
		End Try
	End Function

	''' <summary>
	''' Declines the content item for approval for the current user.
	''' </summary>
	''' <param name="cId">Content Id</param>
	''' <returns>True - Successful, False - Failed</returns>
	''' <remarks></remarks>
	''' <example>
	''' Dim EkObject As New Jallavik.Cms.Content.EkContent
	''' Dim mresult As Boolean
	''' mresult = EkObject.DeclineApproval2_0(27)
	''' </example>
	Public Function DeclineApproval2_0(ByVal cId As Long, Optional ByVal decline_reason As String = "") As Boolean
		Dim cdr As Collection
		Dim cdApp As Collection
		Dim contentStatus As String
		Dim cd As EkContentRW = Nothing
		Try
			If Not IsAllowed(cId, 0, "content", "ReadOnly", 0) Then
				Throw New Exception(GetMessage("com: user does not have permission"))
			End If

			cd = New EkContentRW(m_RequestInfo)
			' The status row supplies the ContentStatus code that the next check tests.
			cdr = cd.GetContentStatus(cId)

			Dim UND As Long = CType(cdr("CurrentUserID"), Long)
			contentStatus = CType(cdr("ContentStatus"), String)

			' Only items whose status is "S" or "M" can be declined. Any other status throws the
			' same permission error.
			If (contentStatus = "S") Or (contentStatus = "M") Then
				cdr = Nothing
				cdApp = GetApprovalStatev2_0(cId)
				' The type must match "User" exactly, including case. Any other value is handled
				' as a group, and the caller must belong to that group.
				If CType(cdApp("CurrentApproverType"), String) = "User" Then
					If CType(cdApp("CurrentApprover"), Long) <> m_iCallerId Then
						Throw New Exception("com: caller not approver")
					End If
				Else
					If Not IsUserInUserGroup(CType(cdApp("CurrentApprover"), Long)) Then
						Throw New Exception("com: caller not approver")
					End If
				End If

				'  decline the content item for this user

				cd.DeclineApproval(cId)
				Call pDeclineApprovalRequest(cId, decline_reason.Trim)
				cd.AddDeclinationReason(cId, m_RequestInfo.ContentLanguage, m_RequestInfo.UserId, decline_reason)
			Else
				Throw New Exception("com: user does not have permission")
			End If
			DeclineApproval2_0 = False
			Dim TaskObj As New EkTask(m_RequestInfo)
			' The method returns whatever this task update reports, which overwrites the False set
			' above.
			DeclineApproval2_0 = TaskObj.UpdateStForUsrCntPrevSt(-1, cId, 5, 6, False)
		Catch ex As Exception
			EkException.ThrowException(ex)
		Finally
			cd = Nothing
			cdr = Nothing
		End Try
	End Function
#End Region

#Region "Form Field"
	''' <summary>
	''' Get form field list
	''' </summary>
	''' <param name="FormId"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function GetFormFieldList(ByVal FormId As Long) As FormFieldList
		Try
			' Any failure here, including in fetching or transforming, becomes Nothing. Callers
			' therefore cannot tell a form with no fields apart from an error.
			GetFormFieldList = DeserializeFormFieldList(GetFormFieldListXml(FormId))
		Catch ex As Exception
			GetFormFieldList = Nothing
		End Try
	End Function
	Public Function GetFormFieldList(ByVal Html As String) As FormFieldList
		Try
			' Does the same as the overload above, but works on HTML supplied by the caller
			' instead of a stored form.
			GetFormFieldList = DeserializeFormFieldList(GetFormFieldListXmlFromHtml(Html))
		Catch ex As Exception
			GetFormFieldList = Nothing
		End Try
	End Function
	Private Function DeserializeFormFieldList(ByVal FormFieldListXml As String) As FormFieldList
		Try
			' An empty XML string yields Nothing rather than an attempt to deserialize it.
			If FormFieldListXml.Length > 0 Then
				DeserializeFormFieldList = CType(EkXml.Deserialize(GetType(FormFieldList), FormFieldListXml), FormFieldList)
			Else
				DeserializeFormFieldList = Nothing
			End If
		Catch ex As Exception
			EkException.ThrowException(ex)
			Return Nothing
		End Try
	End Function

	Public Function GetFormFieldListXmlFromHtml(ByVal Html As String) As String
		Dim RetVal As String = ""
		Dim argList As Xslt.ArgumentList
		' The stylesheet is loaded from this physical folder, while the srcPath parameter gives
		' the transform the URL form of the same folder.
		Dim extAppPath As String = EkFunctions.TellaraMapPath(m_RequestInfo.ApplicationPath) & "ContentDesigner\"

		Try
			argList = New Xslt.ArgumentList
			' rootXPath "*" tells the transform to start at any root element of the HTML.
			argList.AddParam("rootXPath", String.Empty, "*")
			argList.AddParam("srcPath", String.Empty, m_RequestInfo.ApplicationPath & "ContentDesigner/")
			RetVal = EkFunctions.XSLTransform(Html, EkFunctions.QualifyURL(extAppPath, "DesignToFieldList.xslt"), True, False, argList, False, Nothing)
		Catch ex As Exception
			RetVal = ""
			EkException.ThrowException(ex)
		End Try

		Return RetVal
	End Function

	Public Function GetFormFieldListXml(ByVal FormId As Long) As String
		Try
			' The form is read in the request's current preview mode, so a form being previewed
			' yields its preview HTML.
			Dim FormContentData As String = ShowContentv2_0(FormId, m_RequestInfo.PreviewMode, False).Html
			Dim FormFieldListXml As String = ""
			Try
				' Can fail for legacy xslt references to inner page functions
				FormFieldListXml = GetFormFieldListXmlFromHtml(FormContentData)
			Catch ex As Exception
				''legacy code. prepare to fail
				FormFieldListXml = ""
			End Try
			GetFormFieldListXml = FormFieldListXml
		Catch ex As Exception
			GetFormFieldListXml = ""
		End Try
	End Function

#End Region

End Class
