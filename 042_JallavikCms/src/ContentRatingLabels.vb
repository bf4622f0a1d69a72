Imports System.Web
Imports System.Xml.Serialization

''' <summary>
''' container for review rating labels
''' </summary>
<Serializable()> _
Public Class ContentRatingLabels
    ''' <summary>
    ''' Every label starts as a fixed token of the form res_ctrt_* rather than finished wording.
    ''' Whatever displays these gets that token unless a caller replaces it.
    ''' </summary>
    Private _FeedbackHeader As String = "res_ctrt_feed"
    Private _UserCommentsHeader As String = "res_ctrt_cmnt"
    Private _ValidationMessage As String = "res_ctrt_vld"
    Private _ThankYouMessage As String = "res_ctrt_thnk"
    Private _GoodLabel As String = "res_ctrt_good"
    Private _BadLabel As String = "res_ctrt_bad"
    Private _AlreadyRatedMessage As String = "res_ctrt_rated"
    Private _CookiesRequiredMessage As String = "res_ctrt_cook"
    Private _CharsRemainingLabel As String = "res_ctrt_chars"
    Private _RatingLevelLabel As String = "res_ctrt_lvl"
    ''' <summary>
    ''' The eleven tokens share the res_ctrt_ prefix and are all distinct. A label added here
    ''' needs its own token so it does not collide with an existing one.
    ''' </summary>
    Private _TotalRatingsLabel As String = "res_ctrt_ttl"
    ''' <summary>
    ''' Gets or sets the feedback label
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property FeedbackHeader() As String
        Get
            Return _FeedbackHeader
        End Get
        Set(ByVal Value As String)
            ' Setters store the value as given. Assigning Nothing or "" replaces the token,
            ' and the token is not restored afterwards.
            _FeedbackHeader = Value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the usercomment label
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property UserCommentsHeader() As String
        Get
            Return _UserCommentsHeader
        End Get
        Set(ByVal Value As String)
            _UserCommentsHeader = Value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the validation label
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property ValidationMessage() As String
        Get
            Return _ValidationMessage
        End Get
        Set(ByVal Value As String)
            _ValidationMessage = Value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the thankyou label
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property ThankYouMessage() As String
        Get
            Return _ThankYouMessage
        End Get
        Set(ByVal Value As String)
            _ThankYouMessage = Value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the good label
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property GoodLabel() As String
        Get
            Return _GoodLabel
        End Get
        Set(ByVal Value As String)
            _GoodLabel = Value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the bad label
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property BadLabel() As String
        Get
            Return _BadLabel
        End Get
        Set(ByVal Value As String)
            _BadLabel = Value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the alreadyrated label
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property AlreadyRatedMessage() As String
        Get
            Return _AlreadyRatedMessage
        End Get
        Set(ByVal Value As String)
            _AlreadyRatedMessage = Value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the cookierequired label
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property CookiesRequiredMessage() As String
        Get
            Return _CookiesRequiredMessage
        End Get
        Set(ByVal Value As String)
            _CookiesRequiredMessage = Value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the charremaining label
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property CharsRemainingLabel() As String
        Get
            Return _CharsRemainingLabel
        End Get
        Set(ByVal Value As String)
            _CharsRemainingLabel = Value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the ratinglevel label
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property RatingLevelLabel() As String
        Get
            Return _RatingLevelLabel
        End Get
        Set(ByVal Value As String)
            _RatingLevelLabel = Value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the total rating label
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property TotalRatingsLabel() As String
        Get
            Return _TotalRatingsLabel
        End Get
        Set(ByVal Value As String)
            _TotalRatingsLabel = Value
        End Set
    End Property
End Class
