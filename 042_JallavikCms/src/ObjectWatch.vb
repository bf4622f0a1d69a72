''' <summary>
''' Records a watch on one object: the target's id and type, user and group ids, the activity type
''' watched and an existence flag. ID is read-only and is set through SetID.
''' </summary>
<Serializable()> _
Public Class ObjectWatch

    Public Sub New()

    End Sub

    Private m_iID As Long = 0

    Public ReadOnly Property ID() As Long
        Get
            Return m_iID
        End Get
    End Property

    Public Sub SetID(ByVal id As Long)
        m_iID = id
    End Sub

    ''' <summary>
    ''' TargetID, UserID and GroupID start at -1, TargetType at DiscussionBoard and WatchType at
    ''' All, whereas ID starts at 0.
    ''' </summary>
    Public TargetID As Long = -1
    Public TargetType As Jallavik.Cms.Common.EkEnumeration.CMSObjectTypes = Jallavik.Cms.Common.EkEnumeration.CMSObjectTypes.DiscussionBoard
    Public UserID As Long = -1
    Public GroupID As Long = -1
    Public WatchType As Jallavik.Cms.Common.EkEnumeration.ActivityActionType = Jallavik.Cms.Common.EkEnumeration.ActivityActionType.All
    Public DoesExist As Boolean = False
End Class
