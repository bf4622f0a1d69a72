' Defines plain XML-serializable data classes for content items, page metadata requests and
' replies, asset and analytics details, PDF and notification records, and operation results. Every
' public member is marked as an element, so XmlSerializer writes each one as its own child
' element. ContentBase is the central record and can hold optional AssetData and AnalyticsData
' objects. ContentResult returns an array of ContentBase items and inherits its error, info and
' count fields from Result. None of these types has behaviour; only constructors and field
' initializers set defaults.
Imports System.Xml.Serialization

Namespace Common
    <Serializable()>
    <XmlRoot()>
    Public Class ContentBase

#Region "Constructors"

        ''' <summary>
        ''' Gives every string field an empty string rather than Nothing. XmlSerializer leaves out
        ''' null reference fields, so these fields always produce an element. On deserialization the
        ''' serializer runs this constructor first and then overwrites only the elements it finds,
        ''' so any element missing from the XML keeps the default set here.
        ''' </summary>
        Public Sub New()
            Title = ""
            Id = 0
            Language = 0
            Html = ""
            FolderId = 0
            IsPrivate = False
            ' The date window defaults to the widest range a Date can hold: GoLiveDate and
            ' StartDate use Date.MinValue and EndDate uses Date.MaxValue.
            GoLiveDate = Date.MinValue
            StartDate = Date.MinValue
            ' The Display* strings are not derived from the matching Date fields anywhere here.
            ' Whoever sets a date must also set its display text, or the two will disagree.
            DisplayStartDate = ""
            EndDate = Date.MaxValue
            DisplayGoLiveDate = ""
            DisplayEndDate = ""
            ' A new item has its end-date action preset to Archive_Expire, even though EndDate
            ' defaults to Date.MaxValue.
            EndDateAction = EkEnumeration.CMSEndDateAction.Archive_Expire
            ContentStatus = ""
            Xslt1 = ""
            Xslt2 = ""
            Xslt3 = ""
            Xslt4 = ""
            Xslt5 = ""
            DefaultXslt = 0
            PackageDisplayXslt = ""
            ContentType = EkEnumeration.CMSContentType.Content
            ContentSubType = EkEnumeration.CMSContentSubtype.Content
            ExternalTypeId = 0
            DateCreated = Date.MinValue
            DisplayDateCreated = ""
            DateModified = Date.MinValue
            DisplayDateModified = ""
            LastEditorFname = ""
            LastEditorLname = ""
            UserId = 0
            IsInherited = False
            InheritedFrom = 0
            TemplateLink = ""
            QuickLink = ""
            HyperLink = ""
            Teaser = ""
            ' A freshly constructed item reports Approved status, not an unapproved state, so
            ' callers that build drafts must set Status explicitly.
            Status = EkEnumeration.ItemStatus.Approved
            Comment = ""
            LanguageDescription = ""
            ' AssetInfo and AnalyticsInfo stay Nothing, so their elements are left out of the XML.
            ' Readers must null-check them before using any nested field.
            AssetInfo = Nothing
            StagingDomain = ""
            ProductionDomain = ""
            XMLCollectionID = 0
            FieldList = ""
            Image = ""
            ImageThumbnail = ""
            IsPublished = False
            AnalyticsInfo = Nothing
        End Sub


#End Region

#Region "Public Properties"

        <XmlElement()>
        Public Title As String
        <XmlElement()>
        Public Id As Long
        <XmlElement()>
        Public Language As Integer
        <XmlElement()>
        Public Html As String
        <XmlElement()>
        Public FolderId As Long
        <XmlElement()>
        Public IsPrivate As Boolean
        <XmlElement()>
        Public GoLiveDate As Date
        <XmlElement()>
        Public StartDate As Date
        <XmlElement()>
        Public DisplayStartDate As String
        <XmlElement()>
        Public EndDate As Date
        <XmlElement()>
        Public DisplayGoLiveDate As String
        <XmlElement()>
        Public DisplayEndDate As String
        <XmlElement()>
        Public EndDateAction As EkEnumeration.CMSEndDateAction
        <XmlElement()>
        Public ContentStatus As String
        <XmlElement()>
        Public Xslt1 As String
        <XmlElement()>
        Public Xslt2 As String
        <XmlElement()>
        Public Xslt3 As String
        <XmlElement()>
        Public Xslt4 As String
        <XmlElement()>
        Public Xslt5 As String
        <XmlElement()>
        Public DefaultXslt As Integer
        <XmlElement()>
        Public PackageDisplayXslt As String
        <XmlElement()>
        Public ContentType As EkEnumeration.CMSContentType
        <XmlElement()>
        Public ContentSubType As EkEnumeration.CMSContentSubtype
        <XmlElement()>
        Public ExternalTypeId As Long
        <XmlElement()>
        Public DateCreated As Date
        <XmlElement()>
        Public DisplayDateCreated As String
        <XmlElement()>
        Public DateModified As Date
        <XmlElement()>
        Public DisplayDateModified As String
        <XmlElement()>
        Public LastEditorFname As String
        <XmlElement()>
        Public LastEditorLname As String
        <XmlElement()>
        Public UserId As Long
        <XmlElement()>
        Public IsInherited As Boolean
        <XmlElement()>
        Public InheritedFrom As Long
        <XmlElement()>
        Public TemplateLink As String
        <XmlElement()>
        Public QuickLink As String
        <XmlElement()>
        Public HyperLink As String
        <XmlElement()>
        Public Teaser As String
        ''' <summary>
        ''' Get or set the Approval Status of the content
        ''' </summary>
        <XmlElement()>
        Public Status As EkEnumeration.ItemStatus
        <XmlElement()>
        Public Comment As String
        <XmlElement()>
        Public LanguageDescription As String
        <XmlElement()>
        Public AssetInfo As AssetData
        <XmlElement()>
        Public StagingDomain As String
        <XmlElement()>
        Public ProductionDomain As String
        <XmlElement()>
        Public XMLCollectionID As Long
        <XmlElement()>
        Public FieldList As String
        <XmlElement()>
        Public Image As String
        <XmlElement()>
        Public ImageThumbnail As String
        <XmlElement()>
        Public IsPublished As Boolean
        <XmlElement()>
        Public AnalyticsInfo As AnalyticsData

#End Region

    End Class

    <Serializable()>
    <XmlRoot()>
    Public Class PageMetadataItems
#Region "Constructors"


#End Region

#Region "Public Properties"


        ''' <summary>
        ''' XmlElement on an array writes each entry as a repeated Items element directly under the
        ''' root, with no wrapper element. A Nothing array writes no Items elements at all.
        ''' </summary>
        <XmlElement()>
        Public Items() As PageMetadataItem

#End Region

#Region "Public Methods"


#End Region
    End Class

    ''' <summary>
    ''' Name, Value and FormattedValue have no initializers, so they are Nothing until set and are
    ''' then omitted from the XML. Value and FormattedValue are stored separately, and nothing here
    ''' keeps them in step.
    ''' </summary>
    <Serializable()>
    Public Class PageMetadataItem

#Region "Constructors"


#End Region

#Region "Public Properties"


        <XmlElement()>
        Public Name As String
        <XmlElement()>
        Public Value As String
        <XmlElement()>
        Public FormattedValue As String

#End Region

    End Class

    <Serializable()>
    <XmlRoot()>
    Public Class PageMDRequestItem
        <XmlElement()>
        Public ID As Long
        ''' <summary>
        ''' Each exclusion string becomes its own repeated ExclusionList element under the item.
        ''' </summary>
        <XmlElement()>
        Public ExclusionList() As String
    End Class

    <Serializable()>
    <XmlRoot()>
    Public Class PageMDRequest
        ''' <summary>
        ''' PreviewMode is a single flag for the whole request and applies alongside every entry in
        ''' Items.
        ''' </summary>
        <XmlElement()>
        Public PreviewMode As Boolean
        <XmlElement()>
        Public Items() As PageMDRequestItem
    End Class

    <Serializable()>
    <XmlRoot()>
    Public Class AssetData
        ''' <summary>
        ''' AssetData uses auto-properties whose string values start as empty strings. Language and
        ''' Type are Integers with no initializer, so they default to 0.
        ''' </summary>
        <XmlElement()>
        Public Property Id() As String = ""
        <XmlElement()>
        Public Property Version() As String = ""
        <XmlElement()>
        Public Property MimeType() As String = ""
        <XmlElement()>
        Public Property MimeName() As String = ""
        <XmlElement()>
        Public Property FileName() As String = ""
        <XmlElement()>
        Public Property FileExtension() As String = ""
        <XmlElement()>
        Public Property ImageUrl() As String = ""
        <XmlElement()>
        Public Property Icon() As String = ""
        <XmlElement()>
        Public Property Status() As String = ""
        <XmlElement()>
        Public Property Language() As Integer
        <XmlElement()>
        Public Property Type() As Integer
        <XmlElement()>
        Public Property PluginType() As String = ""
        <XmlElement()>
        Public Property PublishPdfActive() As Boolean = False

#Region "Constructors"
#End Region
    End Class

    <Serializable()>
    <XmlRoot()>
    Public Class AnalyticsData
        <XmlElement()>
        Public ContentViewCount As Integer
        ''' <summary>
        ''' The average is a Decimal and is kept next to its count. Neither value is computed from
        ''' the other here.
        ''' </summary>
        <XmlElement()>
        Public ContentRatingAverage As Decimal
        <XmlElement()>
        Public ContentRatingCount As Integer
    End Class

    <Serializable()>
    <XmlRoot()>
    Public Class PdfStatusInfo
        ''' <summary>
        ''' StatusCode defaults to 0 and ErrorMessage to an empty string, so a new instance carries
        ''' no error details.
        ''' </summary>
        <XmlElement()>
        Public AssetId As String = ""
        <XmlElement()>
        Public StatusCode As Integer = 0
        <XmlElement()>
        Public ErrorMessage As String = ""

    End Class

    <Serializable()>
    <XmlRoot()>
    Public Class ContentResponseData
        ''' <summary>
        ''' Every field has an initializer, so a new response has no version, no message, a zero
        ''' error code and a zero content id.
        ''' </summary>
        <XmlElement()>
        Public AssetVersion As String = ""
        <XmlElement()>
        Public ErrorMessage As String = ""
        <XmlElement()>
        Public ErrorCode As Integer = 0
        <XmlElement()>
        Public ContentId As Long = 0
    End Class

    <Serializable()>
    <XmlRoot()>
    Public Class NotificationData
        <XmlElement()>
        Public ContentId As Long = 0
        <XmlElement()>
        Public ContentTitle As String = ""
        <XmlElement()>
        Public EmailAddress As String = ""
    End Class

    ''' <summary>
    ''' Result has no XmlRoot of its own, so it is mainly a base class. Its fields default to code
    ''' 0, empty messages and a count of 0.
    ''' </summary>
    <Serializable()>
    Public Class Result
        <XmlElement()>
        Public ErrorCode As Integer = 0
        <XmlElement()>
        Public ErrorMessage As String = ""
        <XmlElement()>
        Public InfoMessage As String = ""
        <XmlElement()>
        Public Count As Integer = 0
    End Class

    ''' <summary>
    ''' XmlSerializer writes inherited Result members before this class's own Item elements. Count
    ''' is not tied to the length of Item by any code here.
    ''' </summary>
    <Serializable()>
    <XmlRoot()>
    Public Class ContentResult
        Inherits Result
        ''' <summary>
        ''' Each ContentBase is written as a repeated Item element under the result root, with no
        ''' wrapper element.
        ''' </summary>
        <XmlElement()>
        Public Item() As ContentBase
    End Class


End Namespace
