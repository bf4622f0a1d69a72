''' <summary>
''' Summary description for LanguageData.
''' </summary>
<Serializable()> _
Public Class LanguageData
    ''' <summary>
    ''' Every field below starts with a value. A new instance reads as Id 0, Activated 0,
    ''' SiteEnabled False, LegacyData Nothing and an empty string for each text property.
    ''' </summary>
    Private m_intId As Integer = 0
    Private m_strName As String = ""
    Private m_strType As String = ""
    ''' <summary>
    ''' Activated is an Integer, not a Boolean. Nothing here limits it to 0 or 1.
    ''' </summary>
    Private m_intActivated As Integer = 0
    Private m_strImagePath As String = ""
    Private m_strCharSet As String = ""
    Private m_strBrowserCode As String = ""
    Private m_strDirection As String = ""
    Private m_strFlagFile As String = ""
    Private m_strXmlLang As String = ""
    Private m_bSiteEnabled As Boolean = False
    Private m_strLocalName As String = ""
    ''' <summary>
    ''' Typed as Object and starts as Nothing. The class is marked Serializable, so binary
    ''' serialisation only succeeds while whatever is stored here is serializable too.
    ''' </summary>
    Private m_objLegacyData As Object = Nothing

    ''' <summary>
    ''' The constructor does nothing itself, but the field initializers above run before its body,
    ''' so a new instance always starts from those defaults. Because it is public and takes no
    ''' arguments, code that must create an object without arguments can build one.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Property Id() As Integer
        Get
            Return m_intId
        End Get
        Set(ByVal value As Integer)
            ' The setters in this class store the value as given, with no check. Id may be zero or
            ' negative, and a text property set to Nothing returns Nothing rather than its
            ' empty-string default.
            m_intId = value
        End Set
    End Property

    Public Property Activated() As Integer
        Get
            Return m_intActivated
        End Get
        Set(ByVal Value As Integer)
            m_intActivated = Value
        End Set
    End Property

    Public Property Type() As String
        Get
            Return m_strType
        End Get
        Set(ByVal value As String)
            m_strType = value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return m_strName
        End Get
        Set(ByVal value As String)
            m_strName = value
        End Set
    End Property

    Public Property ImagePath() As String
        Get
            Return m_strImagePath
        End Get
        Set(ByVal value As String)
            m_strImagePath = value
        End Set
    End Property

    Public Property CharSet() As String
        Get
            Return m_strCharSet
        End Get
        Set(ByVal value As String)
            m_strCharSet = value
        End Set
    End Property

    Public Property BrowserCode() As String
        Get
            Return m_strBrowserCode
        End Get
        Set(ByVal value As String)
            m_strBrowserCode = value
        End Set
    End Property

    ''' <summary>
    ''' Direction is free text. Nothing here limits it to particular values or ties it to CharSet or
    ''' XmlLang.
    ''' </summary>
    Public Property Direction() As String
        Get
            Return m_strDirection
        End Get
        Set(ByVal value As String)
            m_strDirection = value
        End Set
    End Property

    Public Property FlagFile() As String
        Get
            Return m_strFlagFile
        End Get
        Set(ByVal value As String)
            m_strFlagFile = value
        End Set
    End Property

    Public Property XmlLang() As String
        Get
            Return m_strXmlLang
        End Get
        Set(ByVal value As String)
            m_strXmlLang = value
        End Set
    End Property

    ''' <summary>
    ''' SiteEnabled is a Boolean kept apart from Activated. The class never sets one from the other,
    ''' so callers may see any combination.
    ''' </summary>
    Public Property SiteEnabled() As Boolean
        Get
            Return m_bSiteEnabled
        End Get
        Set(ByVal Value As Boolean)
            m_bSiteEnabled = Value
        End Set
    End Property

    Public Property LocalName() As String
        Get
            Return m_strLocalName
        End Get
        Set(ByVal value As String)
            m_strLocalName = value
        End Set
    End Property

    Public Property LegacyData() As Object
        Get
            ' The getter returns the stored reference itself, so a caller that changes a mutable
            ' object read from here changes what this instance holds.
            Return m_objLegacyData
        End Get
        Set(ByVal value As Object)
            ' The setter stores the reference without copying it. A value type assigned here is
            ' boxed into the Object field.
            m_objLegacyData = value
        End Set
    End Property

End Class
