' Two helpers for configuring a web editing menu. EkWebMenuButtonIcons turns a base image path,
' fixed in its constructor, into full icon file paths; each property joins that prefix to a fixed
' file name every time it is read. It also holds a settable member flag. EkWebMenuTypes stores a
' menu type checked against four integer constants, exposes those constants, and reports whether
' the UX menu is selected. The two classes share no state.
#Region "Imports"
Imports System
Imports System.Drawing
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.SessionState
Imports System.Web.HttpApplication
Imports System.Web.HttpRequest
Imports System.Web.HttpResponse
Imports System.Web.UI.HtmlControls
Imports System.Configuration
Imports System.Text.RegularExpressions.Regex
#End Region

#Region "Configuration Settings"
''' <summary>
''' Allows easy access to the Button Icons setting in web.config. Not intended to actually be used in the menu code.
''' </summary>
''' <remarks></remarks>
Public Class EkWebMenuButtonIcons
    Private m_edit As String = ""
    Private m_properties As String = ""
    Private m_delete As String = ""
    Private m_history As String = ""
    Private m_task As String = ""
    Private m_approval As String = ""
    Private m_logout As String = ""
    Private m_workarea As String = ""
    Private m_preview As String = ""
    Private m_addItem As String = ""
    Private m_docDiff As String = ""
    ''' <summary>
    ''' Prefix for every icon path, set only by the constructor. It is joined to file names with no
    ''' separator, so it needs its own trailing slash: "images/" gives "images/pencil.png", while
    ''' "images" would give "imagespencil.png".
    ''' </summary>
    Private _ImgPath As String = ""
    Private m_isMember As Boolean = False
    ''' <summary>
    ''' With the default empty argument, each property returns the bare file name, for example
    ''' "delete.png".
    ''' </summary>
    Public Sub New(Optional ByVal ImgPath As String = "")
        _ImgPath = ImgPath

    End Sub
    Public ReadOnly Property Add() As String
        Get
            ' Add, NewPoll and AddItem all return the same "contentAdd.png" path, so changing one
            ' of these file names does not change the others.
            Add = _ImgPath & "contentAdd.png"
        End Get
    End Property


    Public ReadOnly Property Edit() As String
        Get
            Edit = _ImgPath & "pencil.png"
        End Get
    End Property

    Public ReadOnly Property EditInContext() As String
        Get
            EditInContext = _ImgPath & "contentEdit.png"
        End Get
    End Property

    Public ReadOnly Property NewPoll() As String
        Get
            NewPoll = _ImgPath & "contentAdd.png"
        End Get
    End Property

    Public ReadOnly Property Analytics() As String
        Get
            ' Analytics and ContentRating both resolve to "chartBar.png".
            Analytics = _ImgPath & "chartBar.png"
        End Get
    End Property

    Public ReadOnly Property BlogPost() As String
        Get
            BlogPost = _ImgPath & "blogPost.png"
        End Get
    End Property

    Public ReadOnly Property BusinessRule() As String
        Get
            BusinessRule = _ImgPath & "cog.png"
        End Get
    End Property

    Public ReadOnly Property Bundle() As String
        Get
            Bundle = _ImgPath & "package.png"
        End Get
    End Property

    Public ReadOnly Property ComplexProduct() As String
        Get
            ComplexProduct = _ImgPath & "bricks.png"
        End Get
    End Property

    Public ReadOnly Property Kit() As String
        Get
            Kit = _ImgPath & "box.png"
        End Get
    End Property

    Public ReadOnly Property Product() As String
        Get
            Product = _ImgPath & "brick.png"
        End Get
    End Property

    Public ReadOnly Property SubscriptionProduct() As String
        Get
            SubscriptionProduct = _ImgPath & "bookGreen.png"
        End Get
    End Property

    Public ReadOnly Property ContentRating() As String
        Get
            ContentRating = _ImgPath & "chartBar.png"
        End Get
    End Property

    Public ReadOnly Property Properties() As String
        Get
            Properties = _ImgPath & "properties.png"
        End Get
    End Property

    Public ReadOnly Property Delete() As String
        Get
            Delete = _ImgPath & "delete.png"
        End Get
    End Property

    Public ReadOnly Property History() As String
        Get
            History = _ImgPath & "history.png"
        End Get
    End Property

    Public ReadOnly Property Task() As String
        Get
            Task = _ImgPath & "task.png"
        End Get
    End Property

    Public ReadOnly Property Approval() As String
        Get
            Approval = _ImgPath & "approvalApproveItem.png"
        End Get
    End Property

    Public ReadOnly Property Logout() As String
        Get
            Logout = _ImgPath & "lockGo.png"
        End Get
    End Property

    Public ReadOnly Property Workarea() As String
        Get
            Workarea = _ImgPath & "wrenchOrange.png"
        End Get
    End Property

    Public ReadOnly Property Preview() As String
        Get
            Preview = _ImgPath & "magnifier.png"
        End Get
    End Property

    Public ReadOnly Property AddItem() As String
        Get
            AddItem = _ImgPath & "contentAdd.png"
        End Get
    End Property

    Public ReadOnly Property DocDiff() As String
        Get
            DocDiff = _ImgPath & "contentViewDifferences.png"
        End Get
    End Property

    Public ReadOnly Property ContentList() As String
        Get
            ContentList = _ImgPath & "listBullet.png"
        End Get
    End Property

    Public ReadOnly Property AddToCollection() As String
        Get
            AddToCollection = _ImgPath & "noteAdd.png"
        End Get
    End Property


    ''' <summary>
    ''' ShowBorders and HideBorders are separate on and off images, so a border toggle would pick
    ''' between the two properties.
    ''' </summary>
    Public ReadOnly Property ShowBorders() As String
        Get
            ShowBorders = _ImgPath & "bordersOn.png"
        End Get
    End Property

    Public ReadOnly Property HideBorders() As String
        Get
            HideBorders = _ImgPath & "bordersOff.png"
        End Get
    End Property


    'the following should NOT be set by the user.
    'It is actually set in the co.intf.events.js methods.
    'It is intended to know whether the menu is being rendered for a 
    'member.  If so, we need to use the quick change approach (no page refresh) when approving content.
    'This is a global value set in siteVars, siteAPI, menuAPI, and bordersAPI.
    Public Property IsMember() As Boolean
        Get
            ' Plain stored flag that starts False. Nothing in this class sets it or reads it apart
            ' from this property.
            Return m_isMember
        End Get
        Set(ByVal value As Boolean)
            m_isMember = value
        End Set
    End Property

End Class

''' <summary>
''' Allows easy access to the web.config setting and ensures it is always checked against valid constants
''' </summary>
''' <remarks></remarks>
Public Class EkWebMenuTypes
    ''' <summary>
    ''' -1 means no type has been chosen yet. The setter never stores -1, so the field holds -1 only
    ''' until a valid value is assigned.
    ''' </summary>
    Private m_menuType As Integer = -1
    Private Const m_EditorsMenu As Integer = 2
    Private Const m_UXMenu As Integer = 3
    Private Const m_legacyTableMenu As Integer = 1
    Private Const m_dynamicMenuFull As Integer = 0

    Public Property MenuType() As Integer
        Get
            Return (m_menuType)

        End Get
        Set(ByVal value As Integer)
            ' Both Throw statements are caught by the empty Catch below, so a rejected value
            ' changes nothing and raises no error. Starting from the default, setting 5 leaves
            ' MenuType at -1, setting 3 stores 3, and setting -1 afterwards keeps 3.
            Try
                If (value = -1) Then
                    Throw New Exception("No menu type specified. [EkWebMenuTypes->MenuType]")
                End If
                ' Only 0, 1, 2 and 3 pass this check. The non-short-circuit And evaluates all four
                ' comparisons, which is harmless here because none of them has side effects.
                If (value <> m_dynamicMenuFull And value <> m_legacyTableMenu And value <> m_EditorsMenu And value <> m_UXMenu) Then
                    Throw New Exception("Illegal MenuType specified. [EkWebMenuTypes->MenuType]")
                End If
                ' Reached only when both checks pass, so the field only ever moves from one valid
                ' value to another.
                m_menuType = value
            Catch ex As Exception
            End Try
        End Set
    End Property


    ''' <summary>
    ''' These four properties return the integer constants through a String return type, so callers
    ''' get text such as "1" or "0". Comparing them with MenuType relies on Visual Basic's implicit
    ''' conversion between String and Integer.
    ''' </summary>
    Public ReadOnly Property LegacyTableMenu() As String
        Get
            LegacyTableMenu = m_legacyTableMenu
        End Get
    End Property
    Public ReadOnly Property DynamicMenuFull() As String
        Get
            Return (m_dynamicMenuFull)
        End Get
    End Property
    Public ReadOnly Property EditorsMenu() As String
        Get
            Return (m_EditorsMenu)
        End Get
    End Property
    Public ReadOnly Property UXMenu() As String
        Get
            Return (m_UXMenu)
        End Get
    End Property
    ''' <summary>
    ''' True for the UX menu, whose buttons carry links and scripts in place of popup commands.
    ''' </summary>
    Public ReadOnly Property Awesomizer() As Boolean
        Get
            ' True only when the stored type is 3. It stays False both before any valid type is
            ' set and after a rejected assignment, because neither changes m_menuType.
            Return m_menuType = m_UXMenu
        End Get
    End Property
End Class
#End Region
