' Assigns the current editor of a content item to a given user, acting as a logged-in
' administrator. The method first checks the caller's rights, then reads the content's status.
' Only when that status is "O" does it load the user's first and last names and write a new edit
' state naming that user with a UTC edit time. Any other status, or missing rights, raises an
' exception. Every exception is logged and rethrown.
Imports Jallavik.Cms
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Common.Interfaces.Content
Imports Jallavik.Cms.Interfaces.Context
Imports System.Data

Namespace Behaviors
    <Serializable()> Public Class TakeOwnershipContentBehavior : Implements Common.Behaviors.Content.ITakeOwnershipBehavior

        Private m_RequestInfo As Common.EkRequestInformation = Nothing
        Public Sub New()

        End Sub
        Public Sub New(ByVal RI As Common.EkRequestInformation)
            MyBase.New()
            m_RequestInfo = RI
            Common.EkRequestInformation.ValidateRI(m_RequestInfo)
        End Sub
        Public Sub TakeOwnershipForAdmin(ByVal id As Long, ByVal userId As Long, ByVal transaction As System.Data.IDbTransaction) Implements Common.Behaviors.Content.ITakeOwnershipBehavior.TakeOwnershipForAdmin
            Dim m_refMsg As Common.EkMessageHelper = New Common.EkMessageHelper(m_RequestInfo)
            Dim m_refContent As EkContent = New EkContent(m_RequestInfo)
            Dim retResult As New Collection
            Dim usr As Collection
            Dim contObj As Cms.DataIO.EkContentRW
            Dim currContentStatus As String

            Try
                ' Both parts must hold, for example an Administrator who fails the IsLoggedIn
                ' check is still refused, while a logged-in caller passes with either the role or
                ' IsAdmin.
                If Not ( _
                    m_refContent.IsAllowed(id, 0, "users", "IsLoggedIn", 0) AndAlso ( _
                        m_refContent.IsARoleMember(EkEnumeration.CmsRoleIds.Administrator, m_RequestInfo.CallerId, False) OrElse _
                        m_refContent.IsAllowed(0, 0, "content", "IsAdmin", 0))) _
                Then
                    If Not (m_refMsg IsNot Nothing) Then
                        m_refMsg = New EkMessageHelper(m_RequestInfo)
                    End If
                    Throw (New Exception(m_refMsg.GetMessage("com: user does not have permission")))
                End If
                contObj = New Cms.DataIO.EkContentRW(m_RequestInfo)
                ' The status is read by the key "ContentStatus"; if that item is Nothing, CStr
                ' yields an empty string, which does not equal "O" and so takes the refusal
                ' branch.
                currContentStatus = CStr(m_refContent.GetContentStatev2_0(id).Item("ContentStatus"))
                If (currContentStatus = "O") Then
                    ' The names come from the target userId, not the caller, so the stored editor
                    ' is the new owner.
                    retResult = New DataIO.EkUserRW(m_RequestInfo).GetUserByID(userId, False, False)
                    'new add for updating last name and first name of last editor
                    usr = New Collection
                    usr.Add(userId, "UserID")
                    usr.Add(CType(retResult.Item("FirstName"), String), "EditorFname")
                    usr.Add(CType(retResult.Item("LastName"), String), "EditorLname")
                    usr.Add(id, "ContentID")
                    ' The status is written back as "O" unchanged; only the editor fields and
                    ' LastEditDate are updated.
                    usr.Add("O", "ContentStatus")
                    usr.Add(System.DateTime.UtcNow, "LastEditDate")
                    contObj.SetEditContentState(usr, Nothing)
                    usr = Nothing
                Else
                    If Not (m_refMsg IsNot Nothing) Then
                        m_refMsg = New EkMessageHelper(m_RequestInfo)
                    End If
                    ' Any status other than "O" ends here with a separate message from the
                    ' permission failure above.
                    Throw (New Exception(m_refMsg.GetMessage("com: user not allowed to edit")))
                End If

            Catch ex As Exception
                EkException.LogException(ex)
                Throw
            Finally
                contObj = Nothing
                usr = Nothing
                retResult = Nothing
            End Try
        End Sub
    End Class

End Namespace
