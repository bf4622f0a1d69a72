' Wraps content-flagging operations as pass-throughs to an inner API from the base class Common.
' It covers assigning flags to content, maintaining flag objects, reading and purging flag
' entries, and rank data. Each method assigns FlaggingAPIInstance to the inherited flaggingAPI
' field, forwards its arguments, and calls restoreActualUserID with CmsApi.InstanceType.Flagging
' from Finally, which runs on return or exception. No exception is caught here.
Imports Jallavik.Cms.BusinessObjects
Imports Jallavik.Cms.Common

Namespace API.Community

    Public Class Flagging
        Inherits Common

        Public Sub AssignFlagToContent(ByVal contentId As Long, ByVal flagId As Long)
            Try
                flaggingAPI = FlaggingAPIInstance
                flaggingAPI.AssignFlagToContent(contentId, flagId)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Flagging)
            End Try
        End Sub

        Public Sub UpdateFlagObject(ByVal objectFlag As ObjectFlagData)
            Try
                flaggingAPI = FlaggingAPIInstance
                flaggingAPI.UpdateFlagObject(objectFlag)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Flagging)
            End Try
        End Sub

        ''' <summary>
        ''' The public name RemoveObjectFlag forwards to the callee's RemoveFlagObject.
        ''' </summary>
        Public Sub RemoveObjectFlag(ByVal flagId As Long)
            Try
                flaggingAPI = FlaggingAPIInstance
                flaggingAPI.RemoveFlagObject(flagId)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Flagging)
            End Try
        End Sub
        ''' <summary>
        ''' The date range is forwarded as given; nothing here checks that startDate precedes
        ''' endDate.
        ''' </summary>
        Public Sub PurgeFlagEntries(ByVal objectId As Long, ByVal startDate As DateTime, ByVal endDate As DateTime)
            Try
                flaggingAPI = FlaggingAPIInstance
                flaggingAPI.PurgeFlagEntries(objectId, startDate, endDate)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Flagging)

            End Try
        End Sub

        ''' <summary>
        ''' Returns the callee's Long unchanged.
        ''' </summary>
        Public Function AddFlagObject(ByVal objectFlag As ObjectFlagData) As Long
            Try
                flaggingAPI = FlaggingAPIInstance
                Return flaggingAPI.AddFlagObject(objectFlag)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Flagging)
            End Try
        End Function

        ''' <summary>
        ''' This overload supplies a user id and fills the visitor slot with String.Empty. The
        ''' overload below does the reverse, so each caller provides exactly one identity.
        ''' </summary>
        Public Function GetContentFlagData(ByVal contentId As Long, ByVal userId As Long) As ContentFlagData
            Try
                flaggingAPI = FlaggingAPIInstance
                Return flaggingAPI.GetContentFlagData(contentId, userId, String.Empty)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Flagging)
            End Try
        End Function

        ''' <summary>
        ''' Passes 0 in the user slot with the visitor string. For example, content 42 and visitor
        ''' "v1" forward (42, 0, "v1").
        ''' </summary>
        Public Function GetContentFlagData(ByVal contentId As Long, ByVal visitorId As String) As ContentFlagData
            Try
                flaggingAPI = FlaggingAPIInstance
                Return flaggingAPI.GetContentFlagData(contentId, 0, visitorId)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Flagging)
            End Try
        End Function

        ''' <summary>
        ''' totalFlags is ByRef and forwarded, so the callee can report the overall count alongside
        ''' the capped array.
        ''' </summary>
        Public Function GetAllFlagEntries(ByVal contentId As Long, ByVal maxResults As Integer, ByVal startDate As DateTime, ByVal endDate As DateTime, ByRef totalFlags As Integer) As ContentFlagData()
            Try
                flaggingAPI = FlaggingAPIInstance
                Return flaggingAPI.GetAllFlagEntries(contentId, maxResults, startDate, endDate, totalFlags)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Flagging)
            End Try
        End Function

        ''' <summary>
        ''' Same as above without a contentId, so the callee's content-independent overload is used.
        ''' </summary>
        Public Function GetAllFlagEntries(ByVal maxResults As Integer, ByVal startDate As DateTime, ByVal endDate As DateTime, ByRef totalFlags As Integer) As ContentFlagData()
            Try
                flaggingAPI = FlaggingAPIInstance
                Return flaggingAPI.GetAllFlagEntries(maxResults, startDate, endDate, totalFlags)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Flagging)
            End Try
        End Function

        Public Function GetFlagDataById(ByVal flagId As Long) As ContentFlagData
            Try
                flaggingAPI = FlaggingAPIInstance
                Return flaggingAPI.GetFlagDataById(flagId)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Flagging)
            End Try
        End Function

        Public Function GetDefaultFolderFlagDef(ByVal folderId As Long) As FolderFlagDefData
            Try
                flaggingAPI = FlaggingAPIInstance
                Return flaggingAPI.GetDefaultFolderFlagDef(folderId)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Flagging)
            End Try
        End Function
        ''' <summary>
        ''' Returns the callee's FlaggedRankData array unchanged.
        ''' </summary>
        Public Function GetFlaggedRank(ByVal ObjectId As Long) As FlaggedRankData()
            Try
                flaggingAPI = FlaggingAPIInstance
                Return flaggingAPI.GetFlaggedRank(ObjectId)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Flagging)
            End Try
        End Function
    End Class

End Namespace
