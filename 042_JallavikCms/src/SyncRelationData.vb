''' <summary>
''' Pairs one Schedule that describes a sync relation with an array of Schedule objects for its
''' profiles. Both start as Nothing.
''' </summary>
<Serializable()> _
Public Class SyncRelationData 'contains class to hold properties, instance level.
    Private _syncRelation As Schedule = Nothing
    ''' <summary>
    ''' This is Nothing rather than an empty array until set, so check it before looping.
    ''' </summary>
    Private _syncProfiles As Schedule() = Nothing

    Public Property SyncRelation() As Schedule
        Get
            Return _syncRelation
        End Get
        Set(ByVal value As Schedule)
            _syncRelation = value
        End Set
    End Property

    Public Property SyncProfiles() As Schedule()
        Get
            Return _syncProfiles
        End Get
        Set(ByVal value As Schedule())
            _syncProfiles = value
        End Set
    End Property
End Class
