' Describes one entry of an action bar: its display text, tooltip and image, navigation templates,
' and the page link, title, object id and type those templates are filled from. Constructors only
' copy their arguments into protected fields, and the properties read and write those fields
' directly. FormatNavAttributes must be called after the navigation values are set; it fills
' NavURL and NavOnClick in place, treating each one as a String.Format template.
Option Strict On
Option Explicit On
Option Infer Off

Imports Jallavik.Cms.Common

#Region "Social Bar Item data object"

''' <summary>
''' Social bar item used for our Actions social bar data object
''' </summary>
''' <remarks>
''' If a change is made to the navigation properties (NavUrl, NavOnClick) a call must be made to FormatNavAttributes to have the changes take affect
''' </remarks>
<Serializable()> _
Public Class SocialBarItem

#Region "Constructors"

    ''' <summary>
    ''' Leaves every string empty, ObjectID at 0 and ObjectType at Content.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Leaves NavOnClick, NavClass, PageLink and PageTitle empty; with no PageLink,
    ''' FormatNavAttributes changes nothing.
    ''' </summary>
    Public Sub New(ByVal Text As String, ByVal ToolTip As String, ByVal ImageURL As String, ByVal NavURL As String)
        m_text = Text
        m_tooltip = ToolTip
        m_imageurl = ImageURL
        m_navurl = NavURL
    End Sub

    ''' <summary>
    ''' MyLink is stored as PageLink and MyTitle as PageTitle, the two values FormatNavAttributes
    ''' encodes.
    ''' </summary>
    Public Sub New(ByVal Text As String, ByVal ToolTip As String, ByVal ImageURL As String, ByVal NavURL As String, ByVal NavOnClick As String, ByVal MyLink As String, ByVal MyTitle As String)
        m_text = Text
        m_tooltip = ToolTip
        m_imageurl = ImageURL
        m_navurl = NavURL
        m_navonclick = NavOnClick
        m_mylink = MyLink
        m_mypagetitle = MyTitle
    End Sub

    ''' <summary>
    ''' Differs from the seven-argument overload only by NavClass in sixth position; the number of
    ''' arguments alone picks which overload runs.
    ''' </summary>
    Public Sub New(ByVal Text As String, ByVal ToolTip As String, ByVal ImageURL As String, ByVal NavURL As String, ByVal NavOnClick As String, ByVal NavClass As String, ByVal MyLink As String, ByVal MyTitle As String)
        m_text = Text
        m_tooltip = ToolTip
        m_imageurl = ImageURL
        m_navurl = NavURL
        m_navonclick = NavOnClick
        m_navclass = NavClass
        m_mylink = MyLink
        m_mypagetitle = MyTitle
    End Sub

#End Region

#Region "Management Properties"

    Public Property Text() As String
        Get
            Return m_text
        End Get
        Set(ByVal Value As String)
            m_text = Value
        End Set
    End Property
    ''' <summary>
    ''' Protected, so subclasses can set values directly without going through the properties.
    ''' </summary>
    Protected m_text As String = String.Empty

    Public Property ToolTip() As String
        Get
            Return m_tooltip
        End Get
        Set(ByVal Value As String)
            m_tooltip = Value
        End Set
    End Property
    Protected m_tooltip As String = String.Empty

    Public Property ImageURL() As String
        Get
            Return m_imageurl
        End Get
        Set(ByVal Value As String)
            m_imageurl = Value
        End Set
    End Property
    Protected m_imageurl As String = String.Empty

    Public Property NavURL() As String
        Get
            Return m_navurl
        End Get
        Set(ByVal Value As String)
            m_navurl = Value
        End Set
    End Property
    Protected m_navurl As String = String.Empty

    Public Property NavClass() As String
        Get
            Return m_navclass
        End Get
        Set(ByVal Value As String)
            m_navclass = Value
        End Set
    End Property
    Protected m_navclass As String = String.Empty

    ''' <summary>
    ''' No constructor sets NavTarget, so it stays empty unless assigned.
    ''' </summary>
    Public Property NavTarget() As String
        Get
            Return m_navtarget
        End Get
        Set(ByVal Value As String)
            m_navtarget = Value
        End Set
    End Property
    Protected m_navtarget As String = String.Empty

    Public Property NavOnClick() As String
        Get
            Return m_navonclick
        End Get
        Set(ByVal Value As String)
            m_navonclick = Value
        End Set
    End Property
    Protected m_navonclick As String = String.Empty

    Public Property PageLink() As String
        Get
            Return m_mylink
        End Get
        Set(ByVal Value As String)
            m_mylink = Value
        End Set
    End Property
    Protected m_mylink As String = String.Empty

    Public Property PageTitle() As String
        Get
            Return m_mypagetitle
        End Get
        Set(ByVal Value As String)
            m_mypagetitle = Value
        End Set
    End Property
    Protected m_mypagetitle As String = String.Empty


    Public Property ObjectID() As Long
        Get
            Return m_objectid
        End Get
        Set(ByVal Value As Long)
            m_objectid = Value
        End Set
    End Property
    Protected m_objectid As Long = 0

    Public Property ObjectType() As Jallavik.Cms.Common.EkEnumeration.CMSSocialBarTypes
        Get
            Return m_objecttype
        End Get
        Set(ByVal Value As Jallavik.Cms.Common.EkEnumeration.CMSSocialBarTypes)
            m_objecttype = Value
        End Set
    End Property
    ''' <summary>
    ''' The default type is Content, so FormatNavAttributes passes Content's hash code as its fourth
    ''' value unless ObjectType is set.
    ''' </summary>
    Protected m_objecttype As Jallavik.Cms.Common.EkEnumeration.CMSSocialBarTypes = EkEnumeration.CMSSocialBarTypes.Content



#End Region

#Region "Formating"
    ''' <summary>
    ''' The templates may use {0} for the encoded PageLink, {1} for the encoded PageTitle, {2} for
    ''' ObjectID and {3} for ObjectType's hash code; for example, NavURL "go?id={2}" with ObjectID 5
    ''' becomes "go?id=5". The results overwrite the templates, so a second call formats the
    ''' finished text again, and leftover literal braces or a placeholder above {3} make
    ''' String.Format throw FormatException.
    ''' </summary>
    Public Sub FormatNavAttributes()

        ' VB string comparison treats Nothing as "", so a PageLink of Nothing also skips
        ' formatting and leaves the templates as they were.
        If (Me.PageLink <> "") Then
            ' Link and title are URL-encoded for both NavURL and NavOnClick. UrlEncode keeps "'",
            ' which would end a quoted script string, so NavOnClick also gets it as %27.
            Me.NavURL = String.Format(Me.NavURL, EkFunctions.UrlEncode(Me.PageLink), EkFunctions.UrlEncode(Me.PageTitle), Me.ObjectID, Me.ObjectType.GetHashCode())
            Me.NavOnClick = String.Format(Me.NavOnClick, EkFunctions.UrlEncode(Me.PageLink).Replace("'", "%27"), EkFunctions.UrlEncode(Me.PageTitle).Replace("'", "%27"), Me.ObjectID, Me.ObjectType.GetHashCode())
        End If

    End Sub

#End Region

End Class

#End Region
