' Defines string constants that name cache segments and build per-item cache keys. Names with no
' placeholder and no trailing colon are complete as written. Names ending in a colon expect an
' object id appended. Names with numbered placeholders are filled with String.Format first, and
' some then take an appended id. The module is Partial, so CacheSegmentKeys.vb adds the content
' item key to this same module.
Namespace BusinessObjects.Caching.Settings
    <Serializable()> _
    Partial Public Module CacheSegmentKeys
        ''' <summary>
        ''' Base segment name; most keys below extend this text with a colon and further parts.
        ''' </summary>
        Public Const Jallavik As String = "Segment:Jallavik"
        ''' <summary>
        ''' Unlike its neighbors, this name does not begin with Segment:Jallavik:, so it shares no
        ''' text prefix with the other Jallavik keys.
        ''' </summary>
        Public Const Jallavik_ActivityComment As String = "Segment:ActivityComment"

        'COLLECTIONS
        ' Jallavik:Segment:Collection:<objectid>
        Public Const Jallavik_Collection As String = "Segment:Jallavik:Collection:"

        ' Jallavik:Segment:FolderData:<objectId>
        Public Const Jallavik_FolderData As String = "Segment:Jallavik:FolderData:"

        'URL ALIASING
        ' Jallavik.Cms.itemcache.Jallavik.Segment.Jallavik.UrlAliasing
        Public Const Jallavik_UrlAliasing As String = "Segment:Jallavik:UrlAliasing"
        ' Jallavik.Cms.itemcache.Jallavik.Segment.Jallavik.UrlAliasing.Rule.Id.{ruleId}
        Public Const Jallavik_UrlAliasing_Rule As String = "Segment:Jallavik:UrlAliasing:Rule:ID:{0}"
        ' Jallavik:Segment:Jallavik:UrlAliasing:AliasData:ObjectId:<objectId>:ObjectType:<objtype>:LanguageId:<langId>
        Public Const Jallavik_UrlAliasing_AliasData As String = "Segment:Jallavik:UrlAliasing:AliasData:ObjectId:{0}:ObjectType:{1}:LanguageID:{2}"
        ' Jallavik.Cms.itemcache.Jallavik.Segment.Jallavik.UrlAliasing.NonAlias
        Public Const Jallavik_UrlAliasing_NonAlias As String = "Segment:Jallavik:UrlAliasing:NonAlias"

        'URL REDIRECTS
        ' Jallavik.Cms.itemcache.Jallavik.Segment.Jallavik.UrlRedirects
        Public Const Jallavik_UrlRedirects As String = "Segment:Jallavik:UrlRedirects"

        ' CONTENT
        ' Jallavik.ContentItemCache.Cms.itemcache.Jallavik.Segment.Jallavik.Content
        Public Const Jallavik_Content As String = "Segment:Jallavik:Content"

        '' Library Cache of Items
        Public Const Jallavik_Library As String = "Segment:Jallavik:Library"

        ' MENUS
        ' Jallavik.Cms.itemcache.Jallavik.Segment.Jallavik.Menu
        Public Const Jallavik_Menu As String = "Segment:Jallavik:Menu"

        ''Menus ItemCache
        Public Const Jallavik_Menu_Item As String = "Segment:Jallavik:Menu:Item"

        ' Jallavik.Cms.itemcache.Jallavik.Segment.Jallavik.Rating
        Public Const Jallavik_Rating As String = "Segment:Jallavik:Rating"
        'Jallavik.Cms.itemcache.Jallavik.Segment.Jallavik.User.User.<id>
        Public Const Jallavik_User As String = "Segment:Jallavik:User"
        ''' <summary>
        ''' Ends with a colon so the object id is appended directly. For example, user 42 gives
        ''' Segment:Jallavik:User:ObjectId:42.
        ''' </summary>
        Public Const Jallavik_User_UserItem As String = "Segment:Jallavik:User:ObjectId:"

        'Jallavik.Cms.itemcache.Jallavik.Segment.Jallavik.UserGroups.UserGroup.<id>
        Public Const Jallavik_UserGroup As String = "Segment:Jallavik:UserGroup"
        ''' <summary>
        ''' Built like the user item key: append the group's object id, so id 7 gives
        ''' Segment:Jallavik:UserGroup:ObjectId:7.
        ''' </summary>
        Public Const Jallavik_UserGroup_UserGroupItem As String = "Segment:Jallavik:UserGroup:ObjectId:"

        'Jallavik.Cms.itemcache.Jallavik.Segment.Jallavik.Friends
        Public Const Jallavik_Friends As String = "Segment:Jallavik:Friends"
        'Jallavik.Cms.itemcache.Jallavik.Segment.Jallavik.FriendsTaxonomy
        Public Const Jallavik_FriendsTaxonomy As String = "Segment:Jallavik:Friends:Taxonomy"

        'Segment:Jallavik:SmartFormConfiguration
        Public Const Jallavik_SmartformConfiguration As String = "Segment:Jallavik:SmartformConfiguration"

        'Segment:Jallavik:CommunityGroup
        Public Const Jallavik_CommunityGroup As String = "Segment:Jallavik:CommunityGroup"
        ''' <summary>
        ''' Both community group keys begin with the CommunityGroup segment text and end in
        ''' ObjectId:, so id 12 gives
        ''' Segment:Jallavik:CommunityGroup:CommunityGroupData:ObjectId:12.
        ''' </summary>
        Public Const Jallavik_CommunityGroup_CommunityGroupData As String = "Segment:Jallavik:CommunityGroup:CommunityGroupData:ObjectId:"
        Public Const Jallavik_CommunityGroup_DirectoryUserData As String = "Segment:Jallavik:CommunityGroup:DirectoryUserData:ObjectId:"

        'Segment:Jallavik:Taxonomy
        Public Const Jallavik_Taxonomy As String = "Segment:Jallavik:Taxonomy"
        ''' <summary>
        ''' Takes six placeholders in order: an unlabeled value, language, depth, include-items
        ''' flag, paging info and type, and the result keeps its trailing colon; 5, 2, 3, True, 0, 1
        ''' give Segment:Jallavik:Taxonomy:5:Lang:2:depth:3:includeItems:True:pagingInfo:0:type:1:.
        ''' </summary>
        Public Const Jallavik_Taxonomy_data As String = "Segment:Jallavik:Taxonomy:{0}:Lang:{1}:depth:{2}:includeItems:{3}:pagingInfo:{4}:type:{5}:"

        'Segment:Jallavik:TaxonomyItem
        Public Const Jallavik_TaxonomyItem As String = "Segment:Jallavik:TaxonomyItem:"

        'Segment:Jallavik:TaxonomyCustomProperty
        Public Const Jallavik_TaxonomyCustomProperty As String = "Segment:Jallavik:TaxonomyCustomProperty"
        ''' <summary>
        ''' Begins with the segment name above, with no colon between them, and ends in a colon so
        ''' an id can be appended.
        ''' </summary>
        Public Const Jallavik_TaxonomyCustomPropertyData As String = "Segment:Jallavik:TaxonomyCustomPropertyData:"

        ' Segment:Jallavik:CustomPropertyObject
        Public Const Jallavik_CustomPropertyObject As String = "Segment:Jallavik:CustomPropertyObject"
        Public Const Jallavik_CustomPropertyObjectItem As String = "Segment:Jallavik:CustomPropertyObjectItem:"

        'Segment:Jallavik:PageBuilder
        Public Const Jallavik_PageBuilder As String = "Segment:Jallavik:PageBuilder"
        ''' <summary>
        ''' Format the language into {0}, then append the page id. For example, language 2 and page
        ''' 15 give Segment:Jallavik:PageBuilderAsso:Lang:2:PageId:15.
        ''' </summary>
        Public Const Jallavik_PageBuilder_Asso As String = "Segment:Jallavik:PageBuilderAsso:Lang:{0}:PageId:"

        ''' <summary>
        ''' The model keys here follow the PageBuilderAsso pattern: format the language into {0},
        ''' then append the id, so language 2 and id 9 give Segment:Jallavik:WidgetModel:Lang:2:Id:9
        ''' for the widget key.
        ''' </summary>
        Public Const Jallavik_PageBuilder_Model As String = "Segment:Jallavik:PageBuilderModel:Lang:{0}:PageId:"
        Public Const Jallavik_PageBuilder_Template As String = "Segment:Jallavik:TemplateModel:Lang:{0}:Id:"
        Public Const Jallavik_PageBuilder_WidgetContainer As String = "Segment:Jallavik:WidgetContainer:Lang:{0}:Id:"
        Public Const Jallavik_PageBuilder_WidgetListModel As String = "Segment:Jallavik:WidgetListModel:Lang:{0}:Id:"
        Public Const Jallavik_PageBuilder_WidgetModel As String = "Segment:Jallavik:WidgetModel:Lang:{0}:Id:"
        ''' <summary>
        ''' Takes two placeholders, language in {0} and a key in {1}, then the id is appended; 2,
        ''' abc and 9 give Segment:Jallavik:WidgetSettingsModel:Lang:2:key:abc:Id:9.
        ''' </summary>
        Public Const Jallavik_PageBuilder_WidgetSettingsModel As String = "Segment:Jallavik:WidgetSettingsModel:Lang:{0}:key:{1}:Id:"
        Public Const Jallavik_PageBuilder_WidgetTypeModel As String = "Segment:Jallavik:WidgetTypeModel:Lang:{0}:Id:"
        Public Const Jallavik_PageBuilder_WireframeModel As String = "Segment:Jallavik:WireframeModel:Lang:{0}:Id:"

		'Segment:Jallavik:CampaignManagement
		Public Const Jallavik_CampaignManagement As String = "Segment:Jallavik:CampaignManagement"
		''' <summary>
		''' Fills {0} after Id, {1} after LangID and an unlabeled {2} at the end; 4, 1 and x give
		''' Segment:Jallavik:CampaignManagement:Id:4:LangID:1:x. The ExactItem key differs only by
		''' its extra ET: level.
		''' </summary>
		Public Const Jallavik_CampaignManagement_CTAItem As String = "Segment:Jallavik:CampaignManagement:Id:{0}:LangID:{1}:{2}"
		Public Const Jallavik_CampaignManagement_ExactItem As String = "Segment:Jallavik:CampaignManagement:ET:Id:{0}:LangID:{1}:{2}"
		''' <summary>
		''' Has only two placeholders and no trailing colon, so the formatted text is the whole key.
		''' </summary>
		Public Const Jallavik_CampaignManagement_LandingPageItem As String = "Segment:Jallavik:CampaignManagement:LP:Id:{0}:LangId:{1}"

		' Google analytics custom settings.
		Public Const Jallavik_GoogleAnalyticsV3 As String = "Segment:Jallavik:GoogleAnalyticsV3"


	End Module
End Namespace
