Namespace Global.Jallavik.Cms.Common

    ''' <summary>
    ''' The kinds of content a list can be narrowed to: forms by their content type, files, PDF
    ''' documents and images by the asset kind (the numbers of the asset supertypes).
    ''' </summary>
    Public Enum ContentType
        Form = EkEnumeration.CMSContentType.Forms
        ManagedFiles = 102
        PDF = 105
        Images = 106
        Assets = EkEnumeration.CMSContentType.Assets
    End Enum

End Namespace
