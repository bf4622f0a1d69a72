' Declares alias lookups that return strings for content in a given language, for users and for
' groups, plus a cache call keyed by item identifier and community alias type.
Imports Jallavik.Cms.Common

Public Interface IUrlAliasing
    Function GetAliasForContent(ByVal contentId As Long, ByVal languageId As Integer) As String
    Function GetUrlAliasForUser(ByVal UserId As Long) As String
    Function GetUrlAliasForGroup(ByVal GroupId As Long) As String
    Sub DeleteCommunityItemCache(ByVal itemId As Long, ByVal itemType As EkEnumeration.CommunityAliasType)
End Interface
