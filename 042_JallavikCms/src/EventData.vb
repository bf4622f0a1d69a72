''' <summary>
''' Declares serializable data holders that callers fill and pass around for forms, validation,
''' search results, libraries, load balancing, groups, roles, user preferences, subscriptions,
''' content reports and units of measure. Every property except the subscription Subject setter
''' reads or writes one private field unchanged, so the field initializers decide what a new
''' instance reports. The only other logic is the MeasurementData constructor, which starts both
''' unit lists as empty arrays. GroupRequest and RoleRequest inherit PageRequestData and add filter
''' and sort fields. Binary serialization writes the private fields, so any object placed in a field
''' must itself be serializable.
''' </summary>
<Serializable()> _
Public Class FormRequestData
    ''' <summary>
    ''' Id accepts any Long with no range check, so zero and negative identifiers pass through
    ''' unchanged.
    ''' </summary>
    Private m_intId As Long = 0
    ''' <summary>
    ''' Language is an Integer while Id is a Long, which matches the language fields of the other
    ''' holders in this file.
    ''' </summary>
    Private m_intLanguage As Integer = 0
    ''' <summary>
    ''' Starts as Nothing, so code reading PostBackData must handle a missing collection before it
    ''' looks up keys.
    ''' </summary>
    Private m_nvcData As Collections.Specialized.NameValueCollection = Nothing
    Private m_bTagReqd As Boolean = False
    ''' <summary>
    ''' This is a Microsoft.VisualBasic Collection, whose indexes start at one, unlike the
    ''' zero-based array kept in m_fdi.
    ''' </summary>
    Private m_cHighlightParams As Collection = Nothing
    ''' <summary>
    ''' Starts at IsDefault of DefaultOrBool and stays there until a caller assigns another member
    ''' through PostBackType.
    ''' </summary>
    Private m_ePostback As Jallavik.Cms.Common.EkEnumeration.DefaultOrBool = Jallavik.Cms.Common.EkEnumeration.DefaultOrBool.IsDefault
    Private m_bPoll As Boolean = False
    ''' <summary>
    ''' Starts as Nothing rather than an empty array, so a loop over PreFillFielddata needs a
    ''' Nothing test first; an empty array would instead have Length 0.
    ''' </summary>
    Private m_fdi As FormFieldDataItem() = Nothing
    Private m_fl As FormFieldList = Nothing
    ''' <summary>
    ''' Starts as an empty string rather than Nothing, so FieldPost can be compared or concatenated
    ''' without a null test unless a caller assigns Nothing.
    ''' </summary>
    Private m_strFieldPost As String = ""
    ''' <summary>
    ''' AutoFill, IsPoll and TagRequired all start False.
    ''' </summary>
    Private m_bAutoFill As Boolean = False

    Public Property Id() As Long
        Get
            Return m_intId
        End Get
        Set(ByVal Value As Long)
            m_intId = Value
        End Set
    End Property
    Public Property Language() As Integer
        Get
            Return m_intLanguage
        End Get
        Set(ByVal Value As Integer)
            m_intLanguage = Value
        End Set
    End Property
    Public Property TagRequired() As Boolean
        Get
            Return m_bTagReqd
        End Get
        Set(ByVal Value As Boolean)
            m_bTagReqd = Value
        End Set
    End Property
    Public Property PostBackData() As Collections.Specialized.NameValueCollection
        Get
            ' Returns the stored collection reference, not a copy, so changes made through the
            ' returned object alter this request's post-back data.
            Return (m_nvcData)
        End Get
        Set(ByVal Value As Collections.Specialized.NameValueCollection)
            m_nvcData = Value
        End Set
    End Property
    ''' <summary>
    ''' The setter keeps the caller's Collection reference, so items the caller adds to it later
    ''' also appear when this property is read.
    ''' </summary>
    Public Property SearchHighlightParam() As Collection
        Get
            Return m_cHighlightParams
        End Get
        Set(ByVal Value As Collection)
            m_cHighlightParams = Value
        End Set
    End Property

    Public Property PostBackType() As Jallavik.Cms.Common.EkEnumeration.DefaultOrBool
        Get
            Return m_ePostback
        End Get
        Set(ByVal Value As Jallavik.Cms.Common.EkEnumeration.DefaultOrBool)
            m_ePostback = Value
        End Set
    End Property

    Public Property IsPoll() As Boolean
        Get
            Return m_bPoll
        End Get
        Set(ByVal Value As Boolean)
            m_bPoll = Value
        End Set
    End Property

    ''' <summary>
    ''' Stores and returns the array reference as is, so an element replaced through either
    ''' reference shows through both.
    ''' </summary>
    Public Property PreFillFielddata() As FormFieldDataItem()
        Get
            Return m_fdi
        End Get
        Set(ByVal Value As FormFieldDataItem())
            m_fdi = Value
        End Set
    End Property

    ''' <summary>
    ''' FieldList starts as Nothing, like PreFillFielddata, so callers test for Nothing before using
    ''' it.
    ''' </summary>
    Public Property FieldList() As FormFieldList
        Get
            Return m_fl
        End Get
        Set(ByVal Value As FormFieldList)
            m_fl = Value
        End Set
    End Property

    Public Property FieldPost() As String
        Get
            Return m_strFieldPost
        End Get
        Set(ByVal Value As String)
            m_strFieldPost = Value
        End Set
    End Property

    Public Property AutoFill() As Boolean
        Get
            Return m_bAutoFill
        End Get
        Set(ByVal Value As Boolean)
            m_bAutoFill = Value
        End Set
    End Property
End Class

''' <summary>
''' Holds one validation rule. Apart from Id, every field starts as Nothing, and the bounds stay
''' text: nothing here parses them or checks MinVal against MaxVal.
''' </summary>
<Serializable()> _
Public Class FormValidationData
    Private m_intValidationId As Long = 0
    ''' <summary>
    ''' The rule type is free text; nothing here limits it to a fixed set of values.
    ''' </summary>
    Private m_strValidationType As String = Nothing
    Private m_strMinVal As String = Nothing
    Private m_strMaxVal As String = Nothing
    Private m_strMsg As String = Nothing
    Private m_strJsCall As String = Nothing

    Public Property Id() As Long
        Get
            Return m_intValidationId
        End Get
        Set(ByVal Value As Long)
            m_intValidationId = Value
        End Set
    End Property
    Public Property Type() As String
        Get
            Return m_strValidationType
        End Get
        Set(ByVal Value As String)
            m_strValidationType = Value
        End Set
    End Property
    ''' <summary>
    ''' No numeric conversion happens here, so a caller comparing values must parse the text; an
    ''' unset bound reads back as Nothing.
    ''' </summary>
    Public Property MinVal() As String
        Get
            Return m_strMinVal
        End Get
        Set(ByVal Value As String)
            m_strMinVal = Value
        End Set
    End Property
    Public Property MaxVal() As String
        Get
            Return m_strMaxVal
        End Get
        Set(ByVal Value As String)
            m_strMaxVal = Value
        End Set
    End Property
    Public Property Message() As String
        Get
            Return m_strMsg
        End Get
        Set(ByVal Value As String)
            m_strMsg = Value
        End Set
    End Property
    ''' <summary>
    ''' JsCall is stored as given, with no escaping or checking of the text.
    ''' </summary>
    Public Property JsCall() As String
        Get
            Return m_strJsCall
        End Get
        Set(ByVal Value As String)
            m_strJsCall = Value
        End Set
    End Property


End Class

''' <summary>
''' Carries one search hit. Numbers start at 0 and text starts as Nothing, so an unfilled result
''' reports ContentId 0 and a Title of Nothing.
''' </summary>
<Serializable()> _
Public Class SearchResultData
    Private m_intContentId As Long = 0
    Private m_intLibraryId As Long = 0
    Private m_strTitle As String = Nothing
    Private m_intLanguage As Integer = 0
    Private m_intFolderId As Long = 0
    ''' <summary>
    ''' Backs FolderPath, whose name differs from the field name.
    ''' </summary>
    Private m_strPath As String = Nothing
    ''' <summary>
    ''' Backs TypeId as a plain Integer rather than an enumeration, so any integer is accepted.
    ''' </summary>
    Private m_intType As Integer = 0
    Private m_strLink As String = Nothing
    Private m_intParentId As Long = 0
    Private m_strTeaser As String = Nothing

    Public Property ContentId() As Long
        Get
            Return m_intContentId
        End Get
        Set(ByVal Value As Long)
            m_intContentId = Value
        End Set
    End Property
    Public Property LibraryId() As Long
        Get
            Return m_intLibraryId
        End Get
        Set(ByVal Value As Long)
            m_intLibraryId = Value
        End Set
    End Property
    Public Property Language() As Integer
        Get
            Return m_intLanguage
        End Get
        Set(ByVal Value As Integer)
            m_intLanguage = Value
        End Set
    End Property
    Public Property FolderId() As Long
        Get
            Return m_intFolderId
        End Get
        Set(ByVal Value As Long)
            m_intFolderId = Value
        End Set
    End Property
    Public Property Title() As String
        Get
            Return m_strTitle
        End Get
        Set(ByVal Value As String)
            m_strTitle = Value
        End Set
    End Property
    Public Property FolderPath() As String
        Get
            Return m_strPath
        End Get
        Set(ByVal Value As String)
            m_strPath = Value
        End Set
    End Property
    Public Property TypeId() As Integer
        Get
            Return m_intType
        End Get
        Set(ByVal Value As Integer)
            m_intType = Value
        End Set
    End Property
    Public Property Link() As String
        Get
            Return m_strLink
        End Get
        Set(ByVal Value As String)
            m_strLink = Value
        End Set
    End Property
    Public Property ParentId() As Long
        Get
            Return m_intParentId
        End Get
        Set(ByVal Value As Long)
            m_intParentId = Value
        End Set
    End Property
    Public Property Teaser() As String
        Get
            Return m_strTeaser
        End Get
        Set(ByVal Value As String)
            m_strTeaser = Value
        End Set
    End Property

End Class

''' <summary>
''' Groups a library's image and file settings. No field has an initializer, so all six strings are
''' Nothing on a new instance, unlike the empty-string defaults in LoadBalanceData and
''' LibraryTypeData.
''' </summary>
<Serializable()> _
Public Class LibraryConfigData

    Private m_strRelativeImages As String
    Private m_strRelativeFiles As String
    ''' <summary>
    ''' Extensions are kept as one string and never split here, so the separator format is whatever
    ''' the caller stores.
    ''' </summary>
    Private m_strImageExtensions As String
    Private m_strImageDirectory As String
    Private m_strFileExtensions As String
    Private m_strFileDirectory As String

    Public Property RelativeImages() As String
        Get
            Return m_strRelativeImages
        End Get
        Set(ByVal value As String)
            m_strRelativeImages = value
        End Set
    End Property
    Public Property RelativeFiles() As String
        Get
            Return m_strRelativeFiles
        End Get
        Set(ByVal value As String)
            m_strRelativeFiles = value
        End Set
    End Property
    Public Property ImageExtensions() As String
        Get
            Return m_strImageExtensions
        End Get
        Set(ByVal value As String)
            m_strImageExtensions = value
        End Set
    End Property
    Public Property ImageDirectory() As String
        Get
            Return m_strImageDirectory
        End Get
        Set(ByVal value As String)
            m_strImageDirectory = value
        End Set
    End Property
    Public Property FileExtensions() As String
        Get
            Return m_strFileExtensions
        End Get
        Set(ByVal value As String)
            m_strFileExtensions = value
        End Set
    End Property
    Public Property FileDirectory() As String
        Get
            Return m_strFileDirectory
        End Get
        Set(ByVal value As String)
            m_strFileDirectory = value
        End Set
    End Property

End Class

''' <summary>
''' Describes one path entry. Id starts at -1 while Path and Type start empty, so an untouched
''' instance can be told apart from one given identifier 0.
''' </summary>
<Serializable()> _
    Public Class LoadBalanceData

    Private m_strPath As String = ""
    Private m_strType As String = ""
    Private m_intId As Long = -1
    ''' <summary>
    ''' MakeRelative is an Integer, not a Boolean, so values other than 0 and 1 are stored
    ''' unchanged; it starts at 0.
    ''' </summary>
    Private m_intRelative As Integer = 0
    ''' <summary>
    ''' LibTypeID is an Integer while LibraryTypeData.Id is a Long, so assigning one to the other is
    ''' a narrowing conversion that overflows above Integer.MaxValue.
    ''' </summary>
    Private m_intLibTypeID As Integer = 0

    Public Property Path() As String
        Get
            Return (m_strPath)
        End Get
        Set(ByVal Value As String)
            m_strPath = Value
        End Set
    End Property
    Public Property Id() As Long
        Get
            Return (m_intId)
        End Get
        Set(ByVal Value As Long)
            m_intId = Value
        End Set
    End Property
    Public Property Type() As String
        Get
            Return (m_strType)
        End Get
        Set(ByVal Value As String)
            m_strType = Value
        End Set
    End Property
    Public Property MakeRelative() As Integer
        Get
            Return (m_intRelative)
        End Get
        Set(ByVal Value As Integer)
            m_intRelative = Value
        End Set
    End Property
    Public Property LibTypeID() As Integer
        Get
            Return (m_intLibTypeID)
        End Get
        Set(ByVal Value As Integer)
            m_intLibTypeID = Value
        End Set
    End Property

End Class

''' <summary>
''' Names one library type together with its extension list and relative directory; the strings
''' start empty and Id starts at 0.
''' </summary>
<Serializable()> _
Public Class LibraryTypeData

    Private m_intId As Long = 0
    Private m_strName As String = ""
    ''' <summary>
    ''' Kept as a single unparsed string, so an empty string is simply the unset state.
    ''' </summary>
    Private m_strExtensions As String = ""
    Private m_strRelativeDirectory As String = ""

    Public Property Id() As Long
        Get
            Return m_intId
        End Get
        Set(ByVal Value As Long)
            m_intId = Value
        End Set
    End Property
    Public Property Name() As String
        Get
            Return m_strName
        End Get
        Set(ByVal Value As String)
            m_strName = Value
        End Set
    End Property
    Public Property Extensions() As String
        Get
            Return m_strExtensions
        End Get
        Set(ByVal Value As String)
            m_strExtensions = Value
        End Set
    End Property
    Public Property RelativeDirectory() As String
        Get
            Return m_strRelativeDirectory
        End Get
        Set(ByVal Value As String)
            m_strRelativeDirectory = Value
        End Set
    End Property

End Class

''' <summary>
''' Holds a group under two separate name-and-domain pairs plus a display name. No property derives
''' one value from another, so each must be set on its own.
''' </summary>
<Serializable()> _
Public Class GroupData
    Private m_strGroupName As String = Nothing
    Private m_strGroupDomain As String = Nothing
    Private m_bIsMemberShipGroup As Boolean = False
    ''' <summary>
    ''' GroupId starts at 0, whereas GroupRequest.GroupId starts at -1.
    ''' </summary>
    Private m_intGroupId As Long = 0
    Private m_strAdGroupName As String = Nothing
    Private m_strAdGroupDomain As String = Nothing
    Private m_strDisplayGroupName As String = Nothing
    Private m_strGroupPath As String = Nothing
    ''' <summary>
    ''' GroupType starts as CMSGroup, so a group built without setting it reports that type.
    ''' </summary>
    Private m_enumGroupType As Jallavik.Cms.Common.EkEnumeration.GroupType = Jallavik.Cms.Common.EkEnumeration.GroupType.CMSGroup


    Public Property GroupPath() As String
        Get
            Return m_strGroupPath
        End Get
        Set(ByVal Value As String)
            m_strGroupPath = Value
        End Set
    End Property

    Public Property DisplayGroupName() As String
        Get
            Return m_strDisplayGroupName
        End Get
        Set(ByVal Value As String)
            m_strDisplayGroupName = Value
        End Set
    End Property
    Public Property GroupId() As Long
        Get
            Return m_intGroupId
        End Get
        Set(ByVal Value As Long)
            m_intGroupId = Value
        End Set
    End Property
    Public Property GroupName() As String
        Get
            Return m_strGroupName
        End Get
        Set(ByVal Value As String)
            m_strGroupName = Value
        End Set
    End Property
    Public Property GroupDomain() As String
        Get
            Return m_strGroupDomain
        End Get
        Set(ByVal Value As String)
            m_strGroupDomain = Value
        End Set
    End Property
    Public Property AdGroupName() As String
        Get
            Return m_strAdGroupName
        End Get
        Set(ByVal Value As String)
            m_strAdGroupName = Value
        End Set
    End Property
    Public Property AdGroupDomain() As String
        Get
            Return m_strAdGroupDomain
        End Get
        Set(ByVal Value As String)
            m_strAdGroupDomain = Value
        End Set
    End Property
    Public Property IsMemberShipGroup() As Boolean
        Get
            Return m_bIsMemberShipGroup
        End Get
        Set(ByVal Value As Boolean)
            m_bIsMemberShipGroup = Value
        End Set
    End Property

    Public Property GroupType() As Jallavik.Cms.Common.EkEnumeration.GroupType
        Get
            Return m_enumGroupType
        End Get
        Set(ByVal Value As Jallavik.Cms.Common.EkEnumeration.GroupType)
            m_enumGroupType = Value
        End Set
    End Property
End Class

''' <summary>
''' Adds group filtering and sorting to PageRequestData. GroupId and GroupType start at -1 and the
''' strings start empty, so an untouched request carries -1 in both numeric fields.
''' </summary>
<Serializable()> _
Public Class GroupRequest
    Inherits PageRequestData
    Private m_intGroupId As Long = -1
    ''' <summary>
    ''' This GroupType is a plain Integer, while GroupData.GroupType uses the GroupType enumeration,
    ''' so moving a value between them needs a conversion.
    ''' </summary>
    Private m_intGroupType As Integer = -1
    ''' <summary>
    ''' SortOrder and SortDirection are free text, and nothing here checks them against columns or
    ''' directions.
    ''' </summary>
    Private m_strSortOrder As String = ""
    Private m_strSortDirection As String = ""
    Private m_strSearchText As String = ""

    Public Property GroupId() As Long
        Get
            Return m_intGroupId
        End Get
        Set(ByVal Value As Long)
            m_intGroupId = Value
        End Set
    End Property
    Public Property GroupType() As Integer
        Get
            Return m_intGroupType
        End Get
        Set(ByVal Value As Integer)
            m_intGroupType = Value
        End Set
    End Property
    Public Property SortOrder() As String
        Get
            Return m_strSortOrder
        End Get
        Set(ByVal Value As String)
            m_strSortOrder = Value
        End Set
    End Property
    Public Property SortDirection() As String
        Get
            Return m_strSortDirection
        End Get
        Set(ByVal Value As String)
            m_strSortDirection = Value
        End Set
    End Property
    Public Property SearchText() As String
        Get
            Return m_strSearchText
        End Get
        Set(ByVal Value As String)
            m_strSearchText = Value
        End Set
    End Property
End Class

''' <summary>
''' Adds role filtering and sorting to PageRequestData. Only SearchText has an initializer, so
''' RoleId and RoleType start at 0, IsAssigned at False, and both sort strings as Nothing rather
''' than the empty strings GroupRequest uses.
''' </summary>
<Serializable()> _
Public Class RoleRequest
    Inherits PageRequestData
    Private m_intRoleId As Long
    Private m_bAssigned As Boolean
    Private m_strSortOrder As String
    Private m_strSortDirection As String
    Private m_intRoleType As Integer
    Private m_strSearchText As String = ""

    Public Property RoleType() As Integer
        Get
            Return m_intRoleType
        End Get
        Set(ByVal Value As Integer)
            m_intRoleType = Value
        End Set
    End Property
    Public Property RoleId() As Long
        Get
            Return m_intRoleId
        End Get
        Set(ByVal Value As Long)
            m_intRoleId = Value
        End Set
    End Property
    Public Property IsAssigned() As Boolean
        Get
            Return m_bAssigned
        End Get
        Set(ByVal Value As Boolean)
            m_bAssigned = Value
        End Set
    End Property
    Public Property SortOrder() As String
        Get
            Return m_strSortOrder
        End Get
        Set(ByVal Value As String)
            m_strSortOrder = Value
        End Set
    End Property
    Public Property SortDirection() As String
        Get
            Return m_strSortDirection
        End Get
        Set(ByVal Value As String)
            m_strSortDirection = Value
        End Set
    End Property
    Public Property SearchText() As String
        Get
            Return m_strSearchText
        End Get
        Set(ByVal Value As String)
            m_strSearchText = Value
        End Set
    End Property
End Class

''' <summary>
''' Holds display preferences: text fields start empty, Width and Height at 0, ForceSetting at False
''' and PageSize at 50.
''' </summary>
<Serializable()> _
Public Class UserPreferenceData

    Private m_strTemplate As String = ""
    ''' <summary>
    ''' FolderId is stored as a string, so a caller that needs a Long must parse it and handle the
    ''' empty default.
    ''' </summary>
    Private m_strFolderId As String = ""
    Private m_intWidth As Integer = 0
    Private m_intHeight As Integer = 0
    Private m_strFolderPath As String = ""
    ''' <summary>
    ''' DisplayBorders and DisplayTitleText are strings, not Booleans, and any text passes through
    ''' unchanged.
    ''' </summary>
    Private m_strDispBorders As String = ""
    Private m_strDispTitleText As String = ""
    Private m_bForce As Boolean = False
    ''' <summary>
    ''' PageSize defaults to 50, and its setter accepts any integer, including 0 or negative values,
    ''' without checking.
    ''' </summary>
    Private m_iPageSize As Integer = 50

    Public Property Template() As String
        Get
            Return (m_strTemplate)
        End Get
        Set(ByVal Value As String)
            m_strTemplate = Value
        End Set
    End Property
    Public Property FolderPath() As String
        Get
            Return (m_strFolderPath)
        End Get
        Set(ByVal Value As String)
            m_strFolderPath = Value
        End Set
    End Property
    Public Property DisplayBorders() As String
        Get
            Return (m_strDispBorders)
        End Get
        Set(ByVal Value As String)
            m_strDispBorders = Value
        End Set
    End Property
    Public Property DisplayTitleText() As String
        Get
            Return (m_strDispTitleText)
        End Get
        Set(ByVal Value As String)
            m_strDispTitleText = Value
        End Set
    End Property
    Public Property FolderId() As String
        Get
            Return (m_strFolderId)
        End Get
        Set(ByVal Value As String)
            m_strFolderId = Value
        End Set
    End Property
    Public Property Width() As Integer
        Get
            Return (m_intWidth)
        End Get
        Set(ByVal Value As Integer)
            m_intWidth = Value
        End Set
    End Property
    Public Property Height() As Integer
        Get
            Return (m_intHeight)
        End Get
        Set(ByVal Value As Integer)
            m_intHeight = Value
        End Set
    End Property
    Public Property ForceSetting() As Boolean
        Get
            Return (m_bForce)
        End Get
        Set(ByVal Value As Boolean)
            m_bForce = Value
        End Set
    End Property
    Public Property PageSize() As Integer
        Get
            Return (m_iPageSize)
        End Get
        Set(ByVal Value As Integer)
            m_iPageSize = Value
        End Set
    End Property
End Class

''' <summary>
''' Links a content item and a language to an XML identifier and a template identifier; its
''' underscore-prefixed fields behave like the m_ fields elsewhere in this file.
''' </summary>
<Serializable()> _
Public Class MultiConfigData
    Private _ContentID As Long = 0
    Private _LanguageID As Integer = 0
    Private _XmlID As Long = 0
    ''' <summary>
    ''' TemplateID starts at -1 while the other three start at 0, so an untouched instance reports
    ''' -1 for the template.
    ''' </summary>
    Private _TemplateID As Long = -1

    Public Property ContentID() As Long
        Get
            Return _ContentID
        End Get
        Set(ByVal value As Long)
            _ContentID = value
        End Set
    End Property
    Public Property LanguageID() As Integer
        Get
            Return _LanguageID
        End Get
        Set(ByVal value As Integer)
            _LanguageID = value
        End Set
    End Property
    Public Property XmlID() As Long
        Get
            Return _XmlID
        End Get
        Set(ByVal value As Long)
            _XmlID = value
        End Set
    End Property
    Public Property TemplateID() As Long
        Get
            Return _TemplateID
        End Get
        Set(ByVal value As Long)
            _TemplateID = value
        End Set
    End Property
End Class

''' <summary>
''' Describes one subscription: Id and LanguageId start at 0, Name as Nothing and Enable as False.
''' </summary>
<Serializable()> _
Public Class SubscriptionData

    Private m_intId As Long = 0
    Private m_strName As String = Nothing
    Private m_bEnable As Boolean = False
    Private m_intLanguageId As Integer = 0

    Public Property Id() As Long
        Get
            Return m_intId
        End Get
        Set(ByVal value As Long)
            m_intId = value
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
    Public Property Enable() As Boolean
        Get
            Return m_bEnable
        End Get
        Set(ByVal value As Boolean)
            m_bEnable = value
        End Set
    End Property
    Public Property LanguageId() As Integer
        Get
            Return m_intLanguageId
        End Get
        Set(ByVal value As Integer)
            m_intLanguageId = value
        End Set
    End Property

End Class

''' <summary>
''' Holds notification settings. Every string starts empty and every identifier at 0, except
''' NotificationType, which has no initializer and so starts at its enumeration's zero value whether
''' or not a member is defined for it.
''' </summary>
<Serializable()> _
Public Class SubscriptionPropertiesData
    Private m_bBreakInheritance As Boolean = False
    Private m_eNotify As Jallavik.Cms.Common.EkEnumeration.SubscriptionPropertyNotificationTypes
    Private m_bSuspend As Boolean = False
    Private m_bSend As Boolean = False
    Private m_sSubject As String = ""
    Private m_sURL As String = ""
    Private m_sEmailFrom As String = ""
    Private m_sFileLocation As String = ""
    Private m_sWebLocation As String = ""
    Private m_iOptOutID As Long = 0
    Private m_iDefaultMessageID As Long = 0
    Private m_iSummaryID As Long = 0
    Private m_iContentID As Long = 0
    ''' <summary>
    ''' UseContentTitle is a string and UseContentLink an Integer; neither is a Boolean, and both
    ''' pass through unchanged.
    ''' </summary>
    Private m_sUseContentTitle As String = ""
    Private m_iUnsubscribeID As Long = 0
    Private m_iUseContentLink As Integer = 0

    Public Property BreakInheritance() As Boolean
        Get
            Return m_bBreakInheritance
        End Get
        Set(ByVal Value As Boolean)
            m_bBreakInheritance = Value
        End Set
    End Property
    Public Property NotificationType() As Jallavik.Cms.Common.EkEnumeration.SubscriptionPropertyNotificationTypes
        Get
            Return m_eNotify
        End Get
        Set(ByVal Value As Jallavik.Cms.Common.EkEnumeration.SubscriptionPropertyNotificationTypes)
            m_eNotify = Value
        End Set
    End Property
    Public Property SuspendNextNotification() As Boolean
        Get
            Return m_bSuspend
        End Get
        Set(ByVal value As Boolean)
            m_bSuspend = value
        End Set
    End Property
    Public Property SendNextNotification() As Boolean
        Get
            Return m_bSend
        End Get
        Set(ByVal Value As Boolean)
            m_bSend = Value
        End Set
    End Property
    Public Property Subject() As String
        Get
            Return m_sSubject
        End Get
        Set(ByVal Value As String)
            ' Each semicolon becomes a space, so "News; weekly" is stored as "News  weekly" with
            ' two spaces; text set through this setter therefore reads back without semicolons.
            m_sSubject = Replace(Value, ";", " ")
        End Set
    End Property
    Public Property URL() As String
        Get
            Return m_sURL
        End Get
        Set(ByVal Value As String)
            m_sURL = Value
        End Set
    End Property
    Public Property EmailFrom() As String
        Get
            Return m_sEmailFrom
        End Get
        Set(ByVal Value As String)
            m_sEmailFrom = Value
        End Set
    End Property
    Public Property FileLocation() As String
        Get
            Return m_sFileLocation
        End Get
        Set(ByVal Value As String)
            m_sFileLocation = Value
        End Set
    End Property
    Public Property WebLocation() As String
        Get
            Return m_sWebLocation
        End Get
        Set(ByVal Value As String)
            m_sWebLocation = Value
        End Set
    End Property
    Public Property OptOutID() As Long
        Get
            Return m_iOptOutID
        End Get
        Set(ByVal Value As Long)
            m_iOptOutID = Value
        End Set
    End Property
    Public Property DefaultMessageID() As Long
        Get
            Return m_iDefaultMessageID
        End Get
        Set(ByVal Value As Long)
            m_iDefaultMessageID = Value
        End Set
    End Property
    Public Property SummaryID() As Long
        Get
            Return m_iSummaryID
        End Get
        Set(ByVal Value As Long)
            m_iSummaryID = Value
        End Set
    End Property
    Public Property ContentID() As Long
        Get
            Return m_iContentID
        End Get
        Set(ByVal Value As Long)
            m_iContentID = Value
        End Set
    End Property
    Public Property UseContentTitle() As String
        Get
            Return m_sUseContentTitle
        End Get
        Set(ByVal Value As String)
            m_sUseContentTitle = Value
        End Set
    End Property
    Public Property UnsubscribeID() As Long
        Get
            Return m_iUnsubscribeID
        End Get
        Set(ByVal Value As Long)
            m_iUnsubscribeID = Value
        End Set
    End Property
    Public Property UseContentLink() As Integer
        Get
            Return m_iUseContentLink
        End Get
        Set(ByVal Value As Integer)
            m_iUseContentLink = Value
        End Set
    End Property
End Class

''' <summary>
''' Bundles report filter settings. FilterID starts at 0 and the three enumeration fields have no
''' initializers, so each starts at its enumeration's zero value.
''' </summary>
<Serializable()> _
Public Class ContentReportData
    Private m_FilterID As Integer = 0
    Private m_FilterType As Jallavik.Cms.Common.EkEnumeration.FilterType
    Private m_OrderBy As Jallavik.Cms.Common.EkEnumeration.ContentReportsOrderBy
    Private m_StateWanted As Jallavik.Cms.Common.EkEnumeration.StateWanted

    Public Property FilterID() As Integer
        Get
            Return m_FilterID
        End Get
        Set(ByVal Value As Integer)
            m_FilterID = Value
        End Set
    End Property

    Public Property FilterType() As Jallavik.Cms.Common.EkEnumeration.FilterType
        Get
            Return Me.m_FilterType
        End Get
        Set(ByVal Value As Jallavik.Cms.Common.EkEnumeration.FilterType)
            m_FilterType = Value
        End Set
    End Property

    Public Property OrderBy() As Jallavik.Cms.Common.EkEnumeration.ContentReportsOrderBy
        Get
            Return Me.m_OrderBy
        End Get
        Set(ByVal Value As Jallavik.Cms.Common.EkEnumeration.ContentReportsOrderBy)
            m_OrderBy = Value
        End Set
    End Property

    Public Property StateWanted() As Jallavik.Cms.Common.EkEnumeration.StateWanted
        Get
            Return Me.m_StateWanted
        End Get
        Set(ByVal Value As Jallavik.Cms.Common.EkEnumeration.StateWanted)
            m_StateWanted = Value
        End Set
    End Property
End Class

''' <summary>
''' Keeps separate lists for size units and weight units; both start as zero-length arrays rather
''' than Nothing.
''' </summary>
<Serializable()> _
Public Class MeasurementData
    Private m_aSizeUnits As UnitMeasureData()
    Private m_aWeightUnits As UnitMeasureData()
    Public Sub New()
        ' An upper bound of -1 yields an array of Length 0, so For Each loops and Length checks
        ' work on a new instance without a Nothing test.
        m_aSizeUnits = New UnitMeasureData(-1) {}
        m_aWeightUnits = New UnitMeasureData(-1) {}
    End Sub
    ''' <summary>
    ''' The setter takes any array, including Nothing, so the empty-array start holds only until a
    ''' caller assigns Nothing; the same applies to the weight list.
    ''' </summary>
    Public Property SizeMeasurements() As UnitMeasureData()
        Get
            Return m_aSizeUnits
        End Get
        Set(ByVal value As UnitMeasureData())
            m_aSizeUnits = value
        End Set
    End Property
    Public Property WieghtMeasurements() As UnitMeasureData()
        Get
            Return m_aWeightUnits
        End Get
        Set(ByVal value As UnitMeasureData())
            m_aWeightUnits = value
        End Set
    End Property
End Class

''' <summary>
''' Describes one unit. A new instance defaults to the English measurement system and the Size
''' measurement type, so any other system or type must be set explicitly.
''' </summary>
<Serializable()> _
Public Class UnitMeasureData
    Private m_intId As Integer = 0
    ''' <summary>
    ''' Code and Text start empty and Id starts at 0; nothing here checks that codes are unique.
    ''' </summary>
    Private m_sUnitCode As String = ""
    Private m_sUnitText As String = ""
    Private m_eMeasurementSystem As Jallavik.Cms.Common.EkEnumeration.MeasurementSystem = Jallavik.Cms.Common.EkEnumeration.MeasurementSystem.English
    Private m_eMeasureType As Jallavik.Cms.Common.EkEnumeration.MeasurementType = Jallavik.Cms.Common.EkEnumeration.MeasurementType.Size
    Public Property Id() As Integer
        Get
            Return m_intId
        End Get
        Set(ByVal value As Integer)
            m_intId = value
        End Set
    End Property
    Public Property Code() As String
        Get
            Return m_sUnitCode
        End Get
        Set(ByVal value As String)
            m_sUnitCode = value
        End Set
    End Property
    Public Property Text() As String
        Get
            Return m_sUnitText
        End Get
        Set(ByVal value As String)
            m_sUnitText = value
        End Set
    End Property
    Public Property MeasurementSystemType() As Jallavik.Cms.Common.EkEnumeration.MeasurementSystem
        Get
            Return m_eMeasurementSystem
        End Get
        Set(ByVal value As Jallavik.Cms.Common.EkEnumeration.MeasurementSystem)
            m_eMeasurementSystem = value
        End Set
    End Property
    Public Property MeasurementType() As Jallavik.Cms.Common.EkEnumeration.MeasurementType
        Get
            Return m_eMeasureType
        End Get
        Set(ByVal value As Jallavik.Cms.Common.EkEnumeration.MeasurementType)
            m_eMeasureType = value
        End Set
    End Property
End Class
