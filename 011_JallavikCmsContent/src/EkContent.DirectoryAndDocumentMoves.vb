Imports Jallavik.Cms.DataIO

''' <summary>EkContent members the profile pages' utilities (013's Jallavik.Profile.Utilities) call.</summary>
Partial Public Class EkContent

    ''' <summary>Moves a directory item between two nodes: see EkContentRW.MoveTaxonomyItem.</summary>
    Public Sub MoveTaxonomyItem(ByVal oldTaxonomyId As Long, ByVal newTaxonomyId As Long, ByVal taxonomyLanguage As Integer, ByVal itemId As Long, ByVal itemLanguage As Integer, ByVal itemType As EkEnumeration.TaxonomyItemType)
        Call New EkContentRW(m_RequestInfo).MoveTaxonomyItem(oldTaxonomyId, newTaxonomyId, taxonomyLanguage, itemId, itemLanguage, itemType)
    End Sub

    ''' <summary>
    ''' Moves a community document into folder folderId of the profile (user or group profileId)
    ''' that owns it; the document's language versions move with it.
    ''' </summary>
    Public Sub MoveContentCommunityDocument(ByVal contentId As Long, ByVal languageId As Integer, ByVal folderId As Long, ByVal profileId As Long, ByVal profileType As EkEnumeration.ProfileType)
        Call New EkContentRW(m_RequestInfo).MoveContentToFolder(contentId, folderId, False)
    End Sub

End Class
