' Carries the criteria for a content and asset search on top of PageRequestData. These cover where
' to look, what text to match and how, result ordering and count, which item kinds and archives to
' include, and per-field advanced criteria. The advanced criteria cover title, dates, comments,
' editor, teaser, status, language, asset types and custom items. Each advanced criterion pairs a
' _SearchType enum with its text or date bounds, and the constructor starts every such enum at
' None.
Imports System.Xml
Imports System.Xml.Serialization

Namespace Common
	<Serializable()> _
    <XmlRootAttribute()> _
	Public Class SearchAssetRequest
		Inherits PageRequestData

#Region "Constructor"

		''' <summary>
		''' The implicit PageRequestData constructor runs first, and then defaults are set field by
		''' field: MaxNumber 0, FolderPath "/", recursion and fragments on, ordering by Title
		''' ascending, and no search type.
		''' </summary>
		Public Sub New()
			Me.MaxNumber = 0
			Me.FolderPath = "/"
			' FolderID, and further down ItemLanguageID, start at -1 rather than the numeric
			' default of 0, and FolderIdCSVlist starts empty.
			Me.FolderID = -1
			Me.FolderIdCSVlist = ""
			Me.Recursive = True
			Me.SearchType = EkEnumeration.SearchTypes.None
			Me.SearchText = ""
			Me.AllowFragments = True
			Me.OrderByDirection = EkEnumeration.OrderByDirection.Ascending
			Me.OrderBy = EkEnumeration.SearchOrderBy.Title

            ' AdvancedSearch starts True, while each SearchForms, SearchContent, SearchAssets and
            ' SearchLibrary flag, archived or not, starts False. A new request therefore has each
            ' item kind switched off until a caller sets it.
            Me.AdvancedSearch = True
            Me.SearchForms = False
            Me.SearchFormsArchived = False
			Me.SearchContent = False
            Me.SearchContentArchived = False
			Me.SearchAssets = False
			Me.SearchAssetsArchived = False
			Me.SearchLibrary = False
            Me.SearchLibraryImages = False
            Me.SearchLibraryFiles = False
            Me.SearchLibraryHyperlinks = False 
            Me.TargetFolderDescriptionList = ""
            Me.KeyWord_SearchType = EkEnumeration.SearchTypes.None
            Me.Title_SearchType = EkEnumeration.SearchTypesCompare.None
            Me.Title_SearchText = ""
            Me.DateCreated_SearchType = EkEnumeration.SearchTypesMinMax.None
            ' Both bounds of each date range start at Date.MinValue, the same value an unset
            ' DateTime holds, and the matching _SearchType stays None.
            Me.DateCreated_MinSearchDate = Date.MinValue
            Me.DateCreated_MaxSearchDate = Date.MinValue
            Me.DateModified_SearchType = EkEnumeration.SearchTypesMinMax.None
            Me.DateModified_MinSearchDate = Date.MinValue
            Me.DateModified_MaxSearchDate = Date.MinValue
            Me.Comments_SearchType = EkEnumeration.SearchTypesCompare.None
            Me.Comments_SearchText = ""
            Me.LastEditorsLastName_SearchType = EkEnumeration.SearchTypesCompare.None
            Me.LastEditorsLastName_SearchText = ""
            Me.Teaser_SearchType = EkEnumeration.SearchTypesCompare.None
            Me.Teaser_SearchText = ""
            Me.ItemStatus_SearchText = ""
            Me.ItemLanguageID = -1
            Me.isWorkareaSearch = False
            Me.SearchInHTML = False
            Me.SearchCatalog = False

		End Sub

#End Region

#Region "Members And Methods"

        <XmlElement()> Public MaxNumber As Integer
        <XmlElement()> Public FolderPath As String
        <XmlElement()> Public FolderID As Long
        <XmlElement()> Public FolderIdCSVlist As String
        <XmlElement()> Public Recursive As Boolean
        <XmlElement()> Public SearchType As EkEnumeration.SearchTypes
        <XmlElement()> Public SearchText As String
        <XmlElement()> Public AllowFragments As Boolean
        <XmlElement()> Public OrderByDirection As EkEnumeration.OrderByDirection
        <XmlElement()> Public OrderBy As EkEnumeration.SearchOrderBy

        'Adv Search
        <XmlElement()> Public AdvancedSearch As Boolean
        <XmlElement()> Public SearchForms As Boolean
        <XmlElement()> Public SearchFormsArchived As Boolean
        <XmlElement()> Public SearchContent As Boolean
        <XmlElement()> Public SearchContentArchived As Boolean
        <XmlElement()> Public SearchAssets As Boolean
        <XmlElement()> Public SearchAssetsArchived As Boolean
        <XmlElement()> Public SearchLibrary As Boolean
        <XmlElement()> Public SearchLibraryImages As Boolean
        <XmlElement()> Public SearchLibraryFiles As Boolean
        <XmlElement()> Public SearchLibraryHyperlinks As Boolean
        <XmlElement()> Public TargetFolderDescriptionList As String

        ''' <summary>
        ''' KeyWord_SearchType uses the plain SearchTypes enum. The title, comment, editor and
        ''' teaser criteria use SearchTypesCompare, and the date criteria use SearchTypesMinMax.
        ''' </summary>
        <XmlElement()> Public KeyWord_SearchType As EkEnumeration.SearchTypes
        <XmlElement()> Public Title_SearchType As EkEnumeration.SearchTypesCompare
        <XmlElement()> Public Title_SearchText As String
        <XmlElement()> Public DateCreated_SearchType As EkEnumeration.SearchTypesMinMax
        <XmlElement()> Public DateCreated_MinSearchDate As DateTime
        <XmlElement()> Public DateCreated_MaxSearchDate As DateTime
        <XmlElement()> Public DateModified_SearchType As EkEnumeration.SearchTypesMinMax
        <XmlElement()> Public DateModified_MinSearchDate As DateTime
        <XmlElement()> Public DateModified_MaxSearchDate As DateTime
        <XmlElement()> Public Comments_SearchType As EkEnumeration.SearchTypesCompare
        <XmlElement()> Public Comments_SearchText As String
        <XmlElement()> Public LastEditorsLastName_SearchType As EkEnumeration.SearchTypesCompare
        <XmlElement()> Public LastEditorsLastName_SearchText As String
        <XmlElement()> Public Teaser_SearchType As EkEnumeration.SearchTypesCompare
        <XmlElement()> Public Teaser_SearchText As String
        <XmlElement()> Public ItemStatus_SearchText As String
        <XmlElement()> Public ItemLanguageID As Integer

        ''' <summary>
        ''' The three array fields are not set in the constructor and stay Nothing, which
        ''' XmlSerializer writes as no elements. Once filled, each entry becomes one repeated
        ''' element named after the field, with no wrapper.
        ''' </summary>
        <XmlElement()> Public AssetType_Search() As AssetTypeData
        <XmlElement()> Public AssetSearchItems As SearchItemCustom()
        <XmlElement()> Public CustomSearchItems As SearchItemCustom()
        <XmlElement()> Public isWorkareaSearch As Boolean
        <XmlElement()> Public SearchInHTML As Boolean
         
        <XmlElement()> Public SearchCatalog As Boolean

#End Region

	End Class
End Namespace
