''' <summary>
''' Implicit values run from 0: CatalogLocation = 0, pdfGenerator = 10. Inserting a member
''' shifts later ones.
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
End Enum
