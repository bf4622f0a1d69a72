' Two serializable behaviors check content in or submit it for publishing, acting for the caller
' in the request information passed to the constructor. Each call builds its own EkContent and
' EkMessageHelper. The same permission test gates both: an Administrator role member, or any one
' of three IsAllowed checks. On success the call packs its arguments into a keyed Collection for
' EkContent. Any failure, including a permission denial, is logged and then rethrown to the
' caller.
Imports Jallavik.Cms
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Common.Interfaces.Content
Imports Jallavik.Cms.Interfaces.Context


Namespace Behaviors
    <Serializable()> Public Class CheckInThreadedDiscussionBehavior : Implements Common.Behaviors.Content.ICheckInBehavior

        ''' <summary>
        ''' Request context set only by the second constructor; each call uses it for the caller id
        ''' and to build EkContent and EkMessageHelper.
        ''' </summary>
        Private m_RequestInfo As Common.EkRequestInformation = Nothing
        Public Sub New()

        End Sub
        Public Sub New(ByVal RI As Common.EkRequestInformation)
            MyBase.New()
            m_RequestInfo = RI
            Common.EkRequestInformation.ValidateRI(m_RequestInfo)
        End Sub

        ''' <summary>
        ''' Interface overload that checks the content in with an empty asset file name.
        ''' </summary>
        Public Sub CheckIn(ByVal id As Long, ByVal transaction As System.Data.IDbTransaction) Implements Common.Behaviors.Content.ICheckInBehavior.CheckIn
            CheckIn(id, "", transaction)
        End Sub
        Public Sub CheckIn(ByVal id As Long, ByVal assetFilename As String, ByVal transaction As System.Data.IDbTransaction) Implements Common.Behaviors.Content.ICheckInBehavior.CheckIn
            Dim m_refMsg As Common.EkMessageHelper = New Common.EkMessageHelper(m_RequestInfo)
            Dim m_refContent As EkContent = New EkContent(m_RequestInfo)
            Dim parameters As Collection
            Try
                ' OrElse stops at the first test that passes, so an Administrator role member
                ' never reaches the IsAllowed calls; the Edit and AddToImageLib rights are checked
                ' against this content id.
                If _
                    m_refContent.IsARoleMember(EkEnumeration.CmsRoleIds.Administrator, m_RequestInfo.CallerId, False) OrElse _
                    m_refContent.IsAllowed(0, 0, "content", "IsAdmin", 0) OrElse _
                    m_refContent.IsAllowed(id, 0, "content", "Edit", 0) OrElse _
                    m_refContent.IsAllowed(id, 0, "content", "AddToImageLib", 0) _
                Then
                    ' A VB Collection accepts each key once, so adding a duplicate key here would
                    ' throw instead of overwriting.
                    parameters = New Collection
                    parameters.Add(id, "id")
                    parameters.Add(assetFilename, "asset_assetfilename")
                    m_refContent.pCheckContentIn(parameters)
                Else
                    Throw (New Exception(m_refMsg.GetMessage("com: user does not have permission")))
                End If
            Catch ex As Exception
                ' Bare Throw keeps the original stack trace after logging, so the caller still
                ' sees the permission or EkContent error.
                EkException.LogException(ex)
                Throw
            Finally
                m_refContent = Nothing
                m_refMsg = Nothing
            End Try
        End Sub
    End Class

    <Serializable()> Public Class SubmitThreadedDiscussionBehavior : Implements Common.Behaviors.Content.ISubmitBehavior

        Private m_RequestInfo As Common.EkRequestInformation = Nothing
        Public Sub New()

        End Sub
        Public Sub New(ByVal RI As Common.EkRequestInformation)
            MyBase.New()
            m_RequestInfo = RI
            Common.EkRequestInformation.ValidateRI(m_RequestInfo)
        End Sub

        Public Sub Submit(ByVal id As Long, ByVal folderId As Long, ByVal transaction As System.Data.IDbTransaction) Implements Common.Behaviors.Content.ISubmitBehavior.Submit
            ' Supplies -1 as the original folder and an empty first link, so OriginalFolderID is
            ' -1 for callers of this overload.
            Submit(id, folderId, -1, "", transaction)
        End Sub


        Public Sub Submit(ByVal id As Long, ByVal folderId As Long, ByVal oldFolderId As Long, ByVal firstLink As String, ByVal transaction As System.Data.IDbTransaction) Implements Common.Behaviors.Content.ISubmitBehavior.Submit
            Dim m_refMsg As Common.EkMessageHelper = New Common.EkMessageHelper(m_RequestInfo)
            Dim m_refContent As EkContent = New EkContent(m_RequestInfo)
            Dim parameters As New Collection
            Try
                If _
                    m_refContent.IsARoleMember(EkEnumeration.CmsRoleIds.Administrator, m_RequestInfo.CallerId, False) OrElse _
                    m_refContent.IsAllowed(0, 0, "content", "IsAdmin", 0) OrElse _
                    m_refContent.IsAllowed(id, 0, "content", "Edit", 0) OrElse _
                    m_refContent.IsAllowed(id, 0, "content", "AddToImageLib", 0) _
                Then
                    ' RequestType and BeginningOfChain are fixed, so every submission through this
                    ' class is a "Publish" request with BeginningOfChain False.
                    parameters.Add("Publish", "RequestType")
                    parameters.Add(id, "ContentID")
                    parameters.Add(folderId, "FolderID")
                    parameters.Add(False, "BeginningOfChain")
                    parameters.Add(oldFolderId, "OriginalFolderID")
                    m_refContent.pSubmit(parameters)
                Else
                    Throw (New Exception(m_refMsg.GetMessage("com: user does not have permission")))
                End If
            Catch ex As Exception
                ' Logged and rethrown as in CheckIn, so a denial reaches the caller as an
                ' exception carrying the permission message.
                EkException.LogException(ex)
                Throw
            Finally
                parameters = Nothing
            End Try
        End Sub

    End Class

End Namespace
