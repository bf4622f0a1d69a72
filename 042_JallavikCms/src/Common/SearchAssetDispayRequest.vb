' Holds the display settings for a search box: text box size, button text or image, layout, fonts,
' which CMS and asset types to include, and which options and links to show. The constructor gives
' nearly every field an explicit default, so a new request already carries a full set of settings.
Imports System.Xml
Imports System.Xml.Serialization

Namespace Common
	<Serializable()> _
	<XmlRootAttribute()> _
	Public Class SearchAssetDispayRequest

#Region "Constructor"

		''' <summary>
		''' Strings start empty rather than Nothing, so XmlSerializer writes each as an empty
		''' element instead of leaving it out. The search also starts recursive and public, with the
		''' search options, searchable properties, library, archive and both search links all turned
		''' on.
		''' </summary>
		Public Sub New()
            Me.Recursive = True
            Me.StartingFolder = ""
            Me.StartingFolderID = 0
            ' The text box defaults to a size of 30 with at most 200 characters, and the button
            ' defaults to the text Search with no image source.
            Me.TextBoxSize = 30
            Me.TextBoxMaxChars = 200
            Me.ButtonImageSrc = ""
            Me.ButtonText = "Search"
            Me.Horizontal = False
            Me.PublicSearch = True
            Me.styleText = ""
            Me.className = ""
            Me.LangugeID = 0
            Me.ShowSearchOptions = True
            Me.BeginFontInfo = ""
            Me.EndFontInfo = ""
            Me.FontFace = ""
            Me.FontColor = ""
            Me.FontSize = ""
            Me.TargetPage = ""
            ' Both Dynamic include flags start False with empty CmsTypes and AssetTypes lists, and
            ' CustomSearchId starts at zero like StartingFolderID.
            Me.DynamicIncludeCmsTypes = False
            Me.CmsTypes = ""
            Me.DynamicIncludeAssetTypes = False
            Me.AssetTypes = ""
            Me.FormMode = ""
            Me.CustomSearchId = 0
            Me.IncludeFile = ""
            Me.SearchInstance = ""
            Me.ShowSearchableProperties = True
            Me.SearchHeaderText = "Search Text:"
            Me.EnableShowLibrary = True
            Me.EnableShowArchived = True
            Me.EnableAdvancedSearchLink = True
            Me.EnableBasicSearchLink = True
		End Sub

#End Region

#Region "Members"

        <XmlElement()> Public Recursive As Boolean
        <XmlElement()> Public StartingFolder As String
        <XmlElement()> Public StartingFolderID As Long
        <XmlElement()> Public TextBoxSize As Integer
        <XmlElement()> Public TextBoxMaxChars As Integer
        <XmlElement()> Public ButtonImageSrc As String
        <XmlElement()> Public ButtonText As String
        <XmlElement()> Public Horizontal As Boolean
        <XmlElement()> Public PublicSearch As Boolean
        <XmlElement()> Public styleText As String
        <XmlElement()> Public className As String
        <XmlElement()> Public LangugeID As Integer
        <XmlElement()> Public ShowSearchOptions As Boolean
        <XmlElement()> Public BeginFontInfo As String
        <XmlElement()> Public EndFontInfo As String
        <XmlElement()> Public FontFace As String
        <XmlElement()> Public FontColor As String
        <XmlElement()> Public FontSize As String
        <XmlElement()> Public TargetPage As String
        <XmlElement()> Public DynamicIncludeCmsTypes As Boolean
        <XmlElement()> Public CmsTypes As String
        <XmlElement()> Public DynamicIncludeAssetTypes As Boolean
        <XmlElement()> Public AssetTypes As String
        ''' <summary>
        ''' AddFormTag is the one field the constructor leaves unset, so it starts False from the
        ''' Boolean default.
        ''' </summary>
        <XmlElement()> Public AddFormTag As Boolean
        <XmlElement()> Public FormMode As String
        <XmlElement()> Public CustomSearchId As Long
        <XmlElement()> Public IncludeFile As String
        <XmlElement()> Public SearchInstance As String
        <XmlElement()> Public ShowSearchableProperties As Boolean
        <XmlElement()> Public SearchHeaderText As String
        <XmlElement()> Public EnableShowLibrary As Boolean
        <XmlElement()> Public EnableShowArchived As Boolean
        <XmlElement()> Public EnableAdvancedSearchLink As Boolean
        <XmlElement()> Public EnableBasicSearchLink As Boolean

#End Region

	End Class
End Namespace
