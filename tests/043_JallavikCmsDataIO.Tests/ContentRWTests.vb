Imports Jallavik.Cms
Imports Jallavik.Cms.DataIO
Imports Xunit

''' <summary>
''' The first test needs no connection; the other tests use Writer, whose connection points at a
''' host that cannot be reached.
''' </summary>
Public Class ContentRWTests

    ''' <summary>
    ''' The site's name equals its production host; an empty staging host stands for a site with no
    ''' staging host.
    ''' </summary>
    Private Shared Function Site(ByVal production As String, ByVal staging As String) As FolderDomainData
        Dim data As New FolderDomainData()
        data.Name = production
        data.DomainProduction = production
        data.DomainStaging = staging
        Return data
    End Function

    <Fact>
    Public Sub StagingPreviewsPointProductionLinksAtTheStagingHost()
        Dim sites As New List(Of FolderDomainData) From {Site("www.example.org", "staging.example.org"), Site("shop.example.org", "")}
        Dim html As String = "<a href=""http://WWW.example.org/about.aspx"">About</a> <a href=""https://shop.example.org/"">Shop</a> <a href=""http://www.example.org.evil.test/"">x</a>"
        ' The teaser's link has no scheme, so a host right after "//" must match too.
        Dim teaser As String = "<img src=""//www.example.org"" />"
        ' Both html and teaser are rewritten in place; the asserts read the same variables
        ' afterwards.
        EkContentRW.ReplaceLinks(html, teaser, sites)
        Assert.Contains("http://staging.example.org/about.aspx", html)
        ' A site without a staging host keeps its links, and a longer host that only starts
        ' with the production name is not touched.
        Assert.Contains("https://shop.example.org/", html)
        Assert.Contains("http://www.example.org.evil.test/", html)
        Assert.Equal("<img src=""//staging.example.org"" />", teaser)
    End Sub

    <Fact>
    Public Sub UpdateWithAnEndDateButNoContentTypeSavesPlainContent()
        Dim content As New Collection()
        content.Add("<p>a</p>", "ContentHtml")
        ' The sortable "s" format one day ahead gives an end date in the future.
        content.Add(DateTime.UtcNow.AddDays(1).ToString("s"), "EndDate")
        Dim update As Hashtable = Nothing
        ' The update table starts as Nothing and comes back through the last argument.
        Writer().GetContentSqlUpdate(content, True, True, True, True, False, update)
        ' With an end date but no content type, the type written is "1" and the HTML is kept as
        ' given.
        Assert.Equal("1", update("content_type"))
        Assert.Equal("<p>a</p>", update("content_html"))
    End Sub

    Private Shared Function Writer() As EkContentRW
        Dim ri As New Jallavik.Cms.Common.EkRequestInformation()
        ' The ".invalid" host never resolves and Connect Timeout=1 bounds any attempt, so a call
        ' that does reach for the database fails quickly instead of hanging.
        ri.SetConnectionStringSettings(New System.Configuration.ConnectionStringSettings("Jallavik.DbConnection", "Data Source=nohost.invalid;Connect Timeout=1", "System.Data.SqlClient"))
        Return New EkContentRW(ri)
    End Function

    <Fact>
    Public Sub PermissionRowsKeepTheirOwnDeleteAndTraverseRights()
        ' A user's folder permission row as the permission list reads it: delete and traverse
        ' granted, decline not.
        Dim row As New Collection
        row.Add("12", "FolderID")
        row.Add("7", "UserID")
        row.Add(0, "CanIDecline")
        row.Add(1, "Delete")
        row.Add(1, "TransverseFolder")
        ' These are the same permissions as a Hashtable, with integer rights and string ids.
        Dim table As New Hashtable From {{"FolderId", "12"}, {"UserID", "7"}, {"CanIDecline", 0}, {"Delete", 1}, {"TransverseFolder", 1}}
        ' Both input shapes go through the same conversion: decline 0 must become False, and
        ' delete and traverse 1 must become True.
        For Each permission As PermissionData In {Writer().ConvertCollectionToPermissionData(row), Writer().ConvertCollectionToPermissionData(table)}
            Assert.False(permission.CanDecline)
            Assert.True(permission.CanDelete)
            Assert.True(permission.CanTraverseFolders)
        Next
    End Sub

    <Fact>
    Public Sub AFolderThatInheritsDoesNotBreakInheritanceWhenItsCollectionIsUpdated()
        Dim folder As New FolderData()
        folder.Inherited = True
        Dim stored As New Collection
        ' Filling one collection twice shows that the key is replaced each time and follows
        ' Inherited: True gives False, then False gives True.
        Writer().ConvertFolderDataToCollection(stored, folder)
        Assert.False(CBool(stored("break_inherit_button")))
        folder.Inherited = False
        Writer().ConvertFolderDataToCollection(stored, folder)
        Assert.True(CBool(stored("break_inherit_button")))
    End Sub

End Class
