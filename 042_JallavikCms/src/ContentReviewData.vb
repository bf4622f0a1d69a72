Imports System.Web
Imports System.Xml.Serialization

Imports Jallavik.Cms.Common.EkEnumeration
Imports Jallavik.Cms.Common


''' <summary>
''' Contains members which required for a review data
''' </summary>
<Serializable()> _
Public Class ContentReviewData

    ''' <summary>
    ''' A new review starts with a rating of 1, not 0.
    ''' </summary>
    Private m_iRating As Integer = 1

    Public ID As Int64 = 0
    Public UserID As Int64 = 0
    ''' <summary>
    ''' Username defaults to "Anonymous", while the other user fields default to "".
    ''' </summary>
    Public Username As String = "Anonymous"
    ''' <summary>
    ''' Gets or sets the reviewer's avatar
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public UserAvatar As String = ""
    ''' <summary>
    ''' Gets or sets the reviewer's firstname
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public UserFirstName As String = ""
    ''' <summary>
    ''' Gets or sets the reviewer's displayname
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public UserDisplayName As String = ""
    ''' <summary>
    ''' Gets or sets the reviewer's lastname
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public UserLastName As String = ""
    Public ContentID As Int64 = 0
    Public VisitorID As String = ""
    ''' <summary>
    ''' Evaluated once per instance at construction, in local server time. Set it explicitly
    ''' when the rating happened at another time.
    ''' </summary>
    Public RatingDate As DateTime = Now
    Public UserComments As String = ""
    ''' <summary>
    ''' New reviews start in the Approved state.
    ''' </summary>
    Public State As ContentReviewState = ContentReviewState.Approved
    Public ContentTitle As String = ""
    Public ContentLanguage As Int32 = 1033
    Public ContentHTML As String = ""
    Public AverageRating As Decimal = 0
    Public NumberofRatings As Int32 = 0
    Public AssetID As String = ""
    Public AssetVersion As String = ""
    ''' <summary>
    ''' Each review gets its own AssetData instance, so AssetData is not Nothing unless it is
    ''' reassigned.
    ''' </summary>
    Public AssetData As New AssetData


    ''' <summary>
    ''' Contains url for Quicklink
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private m_sQuickLink As String = ""
    Public Property ContentQuickLink() As String
        Get
            Return (m_sQuickLink)
        End Get
        Set(ByVal Value As String)
            m_sQuickLink = Value
        End Set
    End Property
    ''' <summary>
    ''' content types
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private m_inttype As Integer = 1
    Public Property ContentType() As Integer
        Get
            Return (m_inttype)
        End Get
        Set(ByVal Value As Integer)
            m_inttype = Value
        End Set
    End Property

    ''' <summary>
    ''' Review Rating
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Rating() As Integer
        Get
            Return m_iRating
        End Get
        Set(ByVal Value As Integer)
            ' Only 0 through 10 are accepted. Any other value is ignored without error and the
            ' previous rating stays, so setting 11 on a new review leaves it at 1.
            If Value > -1 And Value < 11 Then
                m_iRating = Value
            End If
        End Set
    End Property

End Class
