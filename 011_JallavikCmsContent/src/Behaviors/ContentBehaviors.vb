Imports Jallavik.Cms.Common.Behaviors.Content

Namespace Behaviors
    ''' <summary>
    ''' The check-in, submit, delete and move behaviors of ordinary content (EkContent's defaults;
    ''' threaded discussions have their own). Each checks the caller's rights, then hands on to
    ''' EkContent or the data layer; failures are logged and rethrown.
    ''' </summary>
    Public MustInherit Class ContentBehaviorBase
        ''' <summary>
        ''' Set only by the constructor that takes a request; every permission check and data call
        ''' in these behaviors reads it.
        ''' </summary>
        Protected m_RequestInfo As EkRequestInformation = Nothing

        Protected Sub New()
        End Sub

        Protected Sub New(ByVal RI As EkRequestInformation)
            m_RequestInfo = RI
            ' The request is stored before it is validated, so the field already holds it when
            ' ValidateRI runs.
            EkRequestInformation.ValidateRI(m_RequestInfo)
        End Sub

        ''' <summary>Throws the permission error unless the caller is an administrator or holds the right on the item.</summary>
        Protected Function Demand(ByVal id As Long, ByVal requestType As String, ByVal permission As String) As EkContent
            ' This EkContent is built on the caller's request and returned, so the calling
            ' behavior performs its action on the same instance that passed the check.
            Dim content As New EkContent(m_RequestInfo)
            ' Three checks joined by OrElse, tried in order and stopping at the first success: the
            ' Administrator role, then the general IsAdmin right on content (id 0), then the named
            ' right on this item. A user outside the role who holds Edit on item 42 fails the
            ' first two checks and passes on the third.
            If Not (content.IsARoleMember(EkEnumeration.CmsRoleIds.Administrator, m_RequestInfo.CallerId, False) OrElse
                    content.IsAllowed(0, 0, "content", "IsAdmin", 0) OrElse
                    content.IsAllowed(id, 0, requestType, permission, 0)) Then
                ' The exception text is the localized message that EkMessageHelper looks up by
                ' this key.
                Throw New Exception(New EkMessageHelper(m_RequestInfo).GetMessage("com: user does not have permission"))
            End If
            Return content
        End Function
    End Class

    <Serializable()> Public Class CheckInContentBehavior
        Inherits ContentBehaviorBase
        Implements ICheckInBehavior

        Public Sub New()
        End Sub
        Public Sub New(ByVal RI As EkRequestInformation)
            MyBase.New(RI)
        End Sub

        Public Sub CheckIn(ByVal id As Long, ByVal transaction As System.Data.IDbTransaction) Implements ICheckInBehavior.CheckIn
            ' This overload has no asset, so it passes an empty file name.
            CheckIn(id, "", transaction)
        End Sub

        Public Sub CheckIn(ByVal id As Long, ByVal assetFilename As String, ByVal transaction As System.Data.IDbTransaction) Implements ICheckInBehavior.CheckIn
            Try
                Dim content As EkContent = Demand(id, "content", "Edit")
                ' Collection entries are written as {value, key}; a Nothing asset file name is
                ' sent as an empty string.
                content.pCheckContentIn(New Collection From {{id, "id"}, {If(assetFilename, ""), "asset_assetfilename"}})
            Catch ex As Exception
                ' The error is logged here and then rethrown with Throw, which keeps its original
                ' stack; the other behaviors do the same.
                EkException.LogException(ex)
                Throw
            End Try
        End Sub
    End Class

    <Serializable()> Public Class SubmitContentBehavior
        Inherits ContentBehaviorBase
        Implements ISubmitBehavior

        Public Sub New()
        End Sub
        Public Sub New(ByVal RI As EkRequestInformation)
            MyBase.New(RI)
        End Sub

        Public Sub Submit(ByVal id As Long, ByVal folderId As Long, ByVal transaction As System.Data.IDbTransaction) Implements ISubmitBehavior.Submit
            ' The short overload has no previous folder or first link, so it passes -1 and an
            ' empty string.
            Submit(id, folderId, -1, "", transaction)
        End Sub

        ''' <summary>Starts the item on its approval chain (publishing it when the chain is empty).</summary>
        Public Sub Submit(ByVal id As Long, ByVal folderId As Long, ByVal oldFolderId As Long, ByVal firstLink As String, ByVal transaction As System.Data.IDbTransaction) Implements ISubmitBehavior.Submit
            Try
                ' Submitting checks the Edit right; there is no separate submit right.
                Dim content As EkContent = Demand(id, "content", "Edit")
                ' RequestType "Publish" together with BeginningOfChain True starts the item at the
                ' first step of its chain.
                content.pSubmit(New Collection From {{"Publish", "RequestType"}, {id, "ContentID"}, {folderId, "FolderID"}, {True, "BeginningOfChain"}, {oldFolderId, "OriginalFolderID"}, {If(firstLink, ""), "FirstLink"}})
            Catch ex As Exception
                EkException.LogException(ex)
                Throw
            End Try
        End Sub
    End Class

    <Serializable()> Public Class DeleteContentBehavior
        Inherits ContentBehaviorBase
        Implements IDeleteBehavior

        Public Sub New()
        End Sub
        Public Sub New(ByVal RI As EkRequestInformation)
            MyBase.New(RI)
        End Sub

        ''' <summary>Deletes the item outside a transaction (030's events).</summary>
        Public Sub Delete(ByVal id As Long)
            Delete(id, Nothing)
        End Sub

        Public Sub Delete(ByVal id As Long, ByVal transaction As System.Data.IDbTransaction) Implements IDeleteBehavior.Delete
            Try
                ' Deleting needs the Delete right on the item itself.
                Dim content As EkContent = Demand(id, "content", "Delete")
                ' Override True is always sent to DeleteContentv2_0.
                content.DeleteContentv2_0(New Collection From {{id, "ContentID"}, {True, "Override"}})
            Catch ex As Exception
                EkException.LogException(ex)
                Throw
            End Try
        End Sub
    End Class

    <Serializable()> Public Class MoveContentBehavior
        Inherits ContentBehaviorBase
        Implements IMoveBehavior

        Public Sub New()
        End Sub
        Public Sub New(ByVal RI As EkRequestInformation)
            MyBase.New(RI)
        End Sub

        Public Sub Move(ByVal id As Long, ByVal folderId As Long, ByVal transaction As System.Data.IDbTransaction) Implements IMoveBehavior.Move
            ' The short overload always checks rights and leaves the original folder unset.
            Move(id, folderId, transaction, False, False)
        End Sub

        ''' <summary>
        ''' Moves the item (all its languages, with its library entry) to the folder; the caller
        ''' needs delete on the item and add on the folder unless communityOverride.
        ''' </summary>
        Public Sub Move(ByVal id As Long, ByVal folderId As Long, ByVal transaction As System.Data.IDbTransaction, ByVal bCommunityOverride As Boolean, ByVal bSetOriginalFolder As Boolean) Implements IMoveBehavior.Move
            Try
                ' When bCommunityOverride is True, both checks are skipped and the move goes ahead
                ' with no rights test at all.
                If Not bCommunityOverride Then
                    ' The EkContent returned by Demand is not used here. The item is checked
                    ' first, so a caller without Delete fails before the folder is looked at.
                    Demand(id, "content", "Delete")
                    Demand(folderId, "folder", "Add")
                End If
                ' The move goes through EkContentRW rather than EkContent, and bSetOriginalFolder
                ' is passed through unchanged.
                Call New EkContentRW(m_RequestInfo).MoveContentToFolder(id, folderId, bSetOriginalFolder)
            Catch ex As Exception
                EkException.LogException(ex)
                Throw
            End Try
        End Sub
    End Class
End Namespace
