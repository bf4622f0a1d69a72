' Holds four cache key prefixes, each ending in a colon, for URL alias mapping data, alias rules,
' alias settings and alias file extensions.
Namespace BusinessObjects.Caching.Settings

    Public Module CacheKeyPrefixes
        Public Const Jallavik_UrlAliasDataKeyPrefix As String = "urlAliasMappingData:"
        Public Const Jallavik_UrlAliasing_RuleKeyPrefix As String = "urlAliasConfigData:"
        Public Const Jallavik_UrlAliasingSettings As String = "urlAliasSettings:"
        Public Const Jallavik_urlAliasingKeyPrefix_FileExtension As String = "AliasFileExtension:"

    End Module

End Namespace
