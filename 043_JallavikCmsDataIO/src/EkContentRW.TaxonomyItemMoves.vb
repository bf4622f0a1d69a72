''' <summary>The profile pages' directory moves: an item from one taxonomy node (directory) to another.</summary>
Partial Public Class EkContentRW

    ''' <summary>
    ''' Moves the item (id, language, type) from node oldTaxonomyId to node newTaxonomyId;
    ''' taxonomyLanguage narrows the nodes to one language, 0 takes every language.
    ''' </summary>
    Public Sub MoveTaxonomyItem(ByVal oldTaxonomyId As Long, ByVal newTaxonomyId As Long, ByVal taxonomyLanguage As Integer, ByVal itemId As Long, ByVal itemLanguage As Integer, ByVal itemType As EkEnumeration.TaxonomyItemType)
        ExecLibrarySql("UPDATE taxonomy_item_tbl SET taxonomy_id = @new_id WHERE taxonomy_id = @old_id AND taxonomy_item_id = @item_id AND taxonomy_item_language = @item_language AND taxonomy_item_type = @item_type AND (@taxonomy_language = 0 OR taxonomy_language_id = @taxonomy_language)",
                       "@new_id", newTaxonomyId, "@old_id", oldTaxonomyId, "@item_id", itemId, "@item_language", itemLanguage, "@item_type", CInt(itemType), "@taxonomy_language", taxonomyLanguage)
    End Sub

End Class
