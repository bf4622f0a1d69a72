' Declares one method that returns an EkRequestInformation from Cms.Common.
Imports Jallavik.Cms.Common

Public Interface IRequestInfoProvider
    Function GetRequestInformation() As EkRequestInformation
End Interface
