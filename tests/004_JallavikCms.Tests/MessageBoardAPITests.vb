Imports Jallavik.Cms
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Community
Imports Microsoft.Practices.Unity
Imports Xunit

''' <summary>
''' The message board API hands its calls to the board that ObjectFactory's container gives; here
''' that is the site's board with its deletes recorded instead of run.
''' </summary>
Public Class MessageBoardAPITests

    ''' <summary>
    ''' Replaces the board's delete and moderation members for the interface, so the facades reach
    ''' them through the container. Each delete writes which overload ran into a shared field
    ''' instead of touching data.
    ''' </summary>
    Private Class RecordingBoard
        Inherits Jallavik.Cms.Community.MessageBoard
        Implements IMessageBoard

        ''' <summary>
        ''' Shared, because the container builds its own instance, which the test never holds.
        ''' </summary>
        Public Shared Deleted As String

        Public Overloads Function DeleteMessageBoardRecords(ByVal objectId As Long, ByVal objectType As EkEnumeration.MessageBoardObjectType, ByVal userId As Long, ByVal isModerated As Boolean, ByVal callerUserId As Long) As Boolean Implements IMessageBoard.DeleteMessageBoardRecords
            Deleted = "entries of user " & userId
            Return True
        End Function

        Public Overloads Function DeleteMessageBoardRecords(ByVal objectId As Long, ByVal objectType As EkEnumeration.MessageBoardObjectType, ByVal isModerated As Boolean, ByVal callerUserId As Long) As Boolean Implements IMessageBoard.DeleteMessageBoardRecords
            Deleted = "entries of every user"
            Return True
        End Function

        Public Overloads Function DeleteMessageBoardRecord(ByVal messageId As Long, ByVal objectId As Long, ByVal objectType As EkEnumeration.MessageBoardObjectType, ByVal isModerated As Boolean, ByVal callerUserId As Long) As Boolean Implements IMessageBoard.DeleteMessageBoardRecord
            Deleted = "entry " & messageId & " by caller " & callerUserId & ", moderated " & isModerated
            Return True
        End Function

        ''' <summary>
        ''' Always True, so any caller that asks sees the board as moderated.
        ''' </summary>
        Public Overloads Function IsModerated(ByVal objectId As Long, ByVal objectType As EkEnumeration.MessageBoardObjectType) As Boolean Implements IMessageBoard.IsModerated
            Return True
        End Function
    End Class

    <Fact>
    Public Sub DeletingTheEntriesOfAnObjectDeletesThoseOfEveryUser()
        ApiSite.NewApi()
        ' As the site's Web.config registers them, with the board swapped for the recording one.
        ObjectFactory.Container.UnityContainer.RegisterType(Of IRequestInfoProvider, Jallavik.Cms.BusinessObjects.RequestInformationManager)()
        ' Registered before the facades are created, so each new facade resolves the recording
        ' board.
        ObjectFactory.Container.UnityContainer.RegisterType(Of IMessageBoard, RecordingBoard)()
        ' The call with no user id reaches the overload for every user, as the Deleted text shows.
        Assert.True(New MessageBoardAPI().DeleteMessageBoardEntries(7, EkEnumeration.MessageBoardObjectType.Content, False, 42))
        Assert.Equal("entries of every user", RecordingBoard.Deleted)
        ' The by-user call reaches the overload that takes userId 5.
        Assert.True(New MessageBoardAPI().DeleteMessageBoardEntriesByUser(7, EkEnumeration.MessageBoardObjectType.Content, 5, False, 42))
        Assert.Equal("entries of user 5", RecordingBoard.Deleted)
    End Sub

    <Fact>
    Public Sub AFreshMessageBoardFacadeDeletesAnEntryAsTheServiceCallerAndReadsModeration()
        ApiSite.NewApi()
        ObjectFactory.Container.UnityContainer.RegisterType(Of IRequestInfoProvider, Jallavik.Cms.BusinessObjects.RequestInformationManager)()
        ObjectFactory.Container.UnityContainer.RegisterType(Of IMessageBoard, RecordingBoard)()
        Assert.True(New API.Community.MessageBoard().DeleteMessageBoardEntry(3, 7, EkEnumeration.MessageBoardObjectType.Content))
        ' The delete passes the facade's own caller id, not one from the test. It passes moderated
        ' False, even though the board's IsModerated returns True.
        Assert.Equal("entry 3 by caller 18611864, moderated False", RecordingBoard.Deleted)
        Assert.True(New API.Community.MessageBoard().IsModerated(7, EkEnumeration.MessageBoardObjectType.Content))
    End Sub

End Class
