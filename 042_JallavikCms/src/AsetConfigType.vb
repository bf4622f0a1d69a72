''' <summary>
''' Lists configuration keys with no explicit values, so each member's number is its position
''' counting from zero. CatalogLocation is 0, and inserting a member renumbers every member after
''' it.
''' </summary>
Public Enum AsetConfigType
    CatalogLocation
    CatalogName
    DomainName
    FileTypes
    StorageLocation
    WebShareDir
    UserName
    Password
    ServerName
    LoadBalanced
    pdfGenerator
    ' Names the data layer (043) uses for the asset server's settings.
    AllConfig
    AppConfig
    DocmgtConfig
    FilesConfig
    HtmConfig
    IconConfig
    ImageConfigList
    ImgConfig
    OtherConfig
    ScreenshotConfig
    SlideshowConfig
    VidConfig
    TemporaryDirectoryName
    TempDirectoryUser
    TempDirectoryPassword
    TempDirectoryDomain
    MimeTypes
    DraftDirectoryLocation
    DefaultAppDomain
    Catalog
End Enum
