Namespace BusinessObjects.Caching.Settings
    Partial Public Module CacheSegmentKeys
        ' Content Item Cache Segment Key
        ' Jallavik:Segment:Content:Lang:<langId>:<objectId>
        Public Const Jallavik_Content_ContentItem As String = "Segment:Jallavik:Content:Lang:{0}:ObjectId:"
    End Module
End Namespace
