Namespace Global.Jallavik.Cms.Common

    ''' <summary>
    ''' On a staging server, points the links a content item makes to a site's production domain at
    ''' that site's staging domain instead, so previews stay on the staging server.
    ''' </summary>
    Public Class ReplaceDomainsLinks

        Private ReadOnly m_Sites As List(Of FolderDomainData)

        Public Sub New(ByVal Sites As List(Of FolderDomainData))
            m_Sites = If(Sites, New List(Of FolderDomainData))
        End Sub

        Public Sub ReplaceProductionLinks(ByRef ContentHtml As String, ByRef ContentTeaser As String)
            ContentHtml = Replace(ContentHtml)
            ContentTeaser = Replace(ContentTeaser)
        End Sub

        Private Function Replace(ByVal text As String) As String
            If String.IsNullOrEmpty(text) Then Return text
            For Each site As FolderDomainData In m_Sites
                If String.IsNullOrEmpty(site.DomainProduction) OrElse String.IsNullOrEmpty(site.DomainStaging) Then Continue For
                text = System.Text.RegularExpressions.Regex.Replace(text, "(?<=//)" & System.Text.RegularExpressions.Regex.Escape(site.DomainProduction) & "(?=[/""'?#:]|$)", site.DomainStaging.Replace("$", "$$"), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            Next
            Return text
        End Function

    End Class

End Namespace
