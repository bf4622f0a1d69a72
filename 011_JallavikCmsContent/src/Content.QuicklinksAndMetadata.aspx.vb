' Builds link URLs for content items and gathers content lists found by metadata, as part of the
' partial EkContent class. The collection-based GetQuicklink chooses a link by content type: an
' alias or DownloadAsset.aspx for assets, the library file for type 7, or a stored quicklink or
' folder template file for other content. Each link is optionally qualified for a staging or
' production domain, with a LinkIt.aspx URL as the fallback. The string-based overload does the
' same work starting from a link the caller already has. GetContentByMetaData queries matching
' rows, filters them by phrase, applies content rules and attaches each row's quicklink under
' "ContentLinks".
Imports CoreItems = Jallavik.Cms.CommonApi
Imports Jallavik.Cms.DataIO
Imports Jallavik.Cms
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Interfaces.Context
Imports Jallavik.Cms.ContentProxy
Imports Jallavik.Cms.Framework
Imports Jallavik.Cms.Framework.Organization
Imports System.Collections.Generic
Imports Jallavik.Cms.Framework.Context
Imports Jallavik.Cms.Organization
Imports Jallavik.Cms.Settings.UrlAliasing
Imports Jallavik.Cms.Settings.UrlAliasing.DataObjects
Imports Jallavik.Cms.Content.Search
Imports HtmlAgilityPack
Imports Jallavik.Cms.Workarea
Imports System.Security.Cryptography
Imports System

Partial Public Class EkContent
    Implements DataIO.IPermission


#Region " Quicklinks "

    ''' <summary>
    ''' Use this function to add stagingdomain and productiondomain
    ''' </summary>
    ''' <param name="cCont"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetQuicklink(ByVal cCont As Collection, ByVal host As String) As String

        ' sQL holds the link being built. It stays empty if no branch sets it, for example a
        ' library item whose LibraryTypeID is not 1, 2 or 3, and the caller then receives the
        ' empty string.
        Dim sQL As String = ""
        Dim tCont As Collection
        Dim tObj As Jallavik.Cms.TemplateData = Nothing
        Dim qcont As DataIO.EkContentRW
        ' seperator is used only in the template branch. It decides whether "id" starts a new
        ' query string or is added as an extra parameter.
        Dim seperator As String = "?"
        Dim aliasPath As String = String.Empty

        ' Assets other than multimedia go through their alias or DownloadAsset.aspx. Both sides of
        ' the And are evaluated, so cCont must hold a ContentType that CLng can convert.
        If (Jallavik.Cms.Common.EkConstants.IsAssetContentType(CLng(cCont("ContentType")), True) And (cCont.Item("ContentType") <> EkEnumeration.CMSContentType.Multimedia)) Then
            If (UrlAliasSettings.IsAliasingEnabled) Then
                ' The alias is looked up only when aliasing is enabled. Otherwise aliasPath stays
                ' empty and the download-page URL is used.
                aliasPath = UrlAliasManager.GetAlias(CType(cCont("ContentID"), Long), CInt(cCont("Language")), EkEnumeration.TargetType.Content).Alias
            End If

            If (aliasPath <> String.Empty) Then
                ' We need to include the "SitePath" here so that we create a proper URL on 
                ' the server that sends the file data.
                sQL = QualifyForDomainURL(host, cCont("StagingDomain").ToString(), cCont("ProductionDomain").ToString(), m_RequestInfo.SitePath, aliasPath)
            Else
                ' For example, ContentID 42 gives the relative part "DownloadAsset.aspx?id=42",
                ' rooted at ApplicationPath rather than SitePath.
                sQL = QualifyForDomainURL(host, cCont("StagingDomain").ToString(), cCont("ProductionDomain").ToString(), m_RequestInfo.ApplicationPath, "DownloadAsset.aspx?id=" & cCont("ContentID"))
            End If


        ElseIf (cCont.Item("ContentType") = 7) Then
            tCont = (New Library.EkLibrary(m_RequestInfo)).GetLibraryItemByContentID(cCont.Item("ContentID"), -9999, False)
            If (UrlAliasSettings.IsAliasingEnabled) Then
                aliasPath = UrlAliasManager.GetAlias(CType(cCont("ContentID"), Long), CInt(cCont("Language")), EkEnumeration.TargetType.Content).Alias
            End If

            ' Collection values cannot be reassigned by key, so the alias replaces LibraryFilename
            ' by removing it and adding it again. This happens only when the library lookup
            ' returned a record.
            If (aliasPath <> String.Empty AndAlso Not tCont Is Nothing AndAlso tCont.Count > 0) Then
                tCont.Remove("LibraryFilename")
                tCont.Add(aliasPath, "LibraryFilename")
            End If

            If (Not tCont Is Nothing AndAlso tCont.Count > 0) Then
                If (tCont("LibraryTypeID") = 1 Or tCont("LibraryTypeID") = 2) Then
                    ' For example, SitePath "/site/" and file "/uploads/a.jpg" give
                    ' "/site/uploads/a.jpg" instead of "/site//uploads/a.jpg". When the file has
                    ' no leading slash, the plain join already yields a single slash.
                    If ((m_RequestInfo.SitePath.EndsWith("/")) And (tCont("LibraryFilename").ToString().StartsWith("/"))) Then
                        sQL = m_RequestInfo.SitePath.TrimEnd("/"c) & tCont("LibraryFilename")
                    Else
                        sQL = m_RequestInfo.SitePath & tCont("LibraryFilename")
                    End If
                ElseIf (tCont("LibraryTypeID") = 3) Then
                    ' LibraryTypeID 3 uses the stored file name unchanged, without the site path.
                    ' Any other type ID leaves sQL empty.
                    sQL = tCont("LibraryFilename")
                End If
            Else
                ' With no library record, the link falls back to linkit.aspx under
                ' ApplicationPath, for example "linkit.aspx?id=42&LinkIdentifier=id".
                sQL = m_RequestInfo.ApplicationPath & "linkit.aspx?id=" & cCont("ContentID") & "&LinkIdentifier=id"
            End If
        Else
            qcont = New DataIO.EkContentRW(m_RequestInfo)
            If (cCont.Item("ContentType") = EkEnumeration.CMSContentType.Forms) Then
                ' Forms are looked up in the "forms" category. All other content, page builder or
                ' not, is looked up in "quicklinks", scoped to the item's folder.
                tCont = qcont.GetLibItemByContentAndParentv2_0("forms", CType(cCont.Item("ContentID"), Long), CType(cCont.Item("FolderID"), Long))
            ElseIf (EkFunctions.DoesKeyExist(cCont, "ContentSubtype") AndAlso _
                       (cCont.Item("ContentSubtype") = EkEnumeration.CMSContentSubtype.PageBuilderData Or cCont.Item("ContentSubtype") = EkEnumeration.CMSContentSubtype.PageBuilderMasterData)) Then
                tCont = qcont.GetLibItemByContentAndParentv2_0("quicklinks", CType(cCont.Item("ContentID"), Long), CType(cCont.Item("FolderID"), Long))
            Else
                tCont = qcont.GetLibItemByContentAndParentv2_0("quicklinks", CType(cCont.Item("ContentID"), Long), CType(cCont.Item("FolderID"), Long))
            End If
            ' Count is converted to Boolean, so any nonzero count selects the stored quicklink. A
            ' count of zero falls back to the folder's template.
            If tCont.Count Then

                If (UrlAliasSettings.IsAliasingEnabled) Then
                    aliasPath = UrlAliasManager.GetAlias(CType(cCont("ContentID"), Long), CInt(cCont("Language")), EkEnumeration.TargetType.Content).Alias
                End If

                If (aliasPath <> String.Empty) Then
                    ' tCont holds rows and only the first row is used. Its LibraryFilename is
                    ' swapped for the alias by the same remove-and-add step.
                    tCont(1).Remove("LibraryFilename")
                    tCont(1).Add(aliasPath, "LibraryFilename")
                End If

                ' When both domain keys exist with non-empty values, the bare file name is kept
                ' for the later QualifyForDomainURL call. Otherwise AppendSitePathToFile prefixes
                ' it with the site path.
                If (EkFunctions.DoesKeyExist(cCont, "StagingDomain") AndAlso cCont("StagingDomain") <> "" AndAlso EkFunctions.DoesKeyExist(cCont, "ProductionDomain") AndAlso cCont("ProductionDomain") <> "") Then
                    sQL = tCont(1).Item("LibraryFilename")
                Else
                    sQL = AppendSitePathToFile(tCont(1).Item("LibraryFilename"))
                End If
            Else
                ' With no stored quicklink, the folder template's file name is used and the
                ' content ID is passed to it as the id parameter.
                tObj = qcont.GetTemplateByFolderId(CType(cCont.Item("FolderID"), Long))
                If (EkFunctions.DoesKeyExist(cCont, "StagingDomain") AndAlso cCont("StagingDomain") <> "" AndAlso EkFunctions.DoesKeyExist(cCont, "ProductionDomain") AndAlso cCont("ProductionDomain") <> "") Then
                    sQL = tObj.FileName
                Else
                    sQL = AppendSitePathToFile(tObj.FileName)
                End If
                ' For example, "product.aspx?cat=2" becomes "product.aspx?cat=2&id=42", and
                ' "product.aspx" becomes "product.aspx?id=42".
                If InStr(sQL, "?") > 0 Then
                    seperator = "&"
                Else
                    seperator = "?"
                End If

                sQL = sQL & seperator & "id=" & cCont.Item("ContentID")
                tObj = Nothing
            End If

            ' The path is forced to start with "/" before domain qualification, so sQL is never
            ' empty at that point.
            If (Not sQL.StartsWith("/")) Then
                sQL = "/" & sQL
            End If

            ' Both keys must exist, and And evaluates both calls, though their values may be empty
            ' here. Without either key the link is cleared, which forces the LinkIt fallback
            ' below.
            If (EkFunctions.DoesKeyExist(cCont, "StagingDomain") And EkFunctions.DoesKeyExist(cCont, "ProductionDomain")) Then
                sQL = QualifyForDomainURL(host, cCont("StagingDomain").ToString(), cCont("ProductionDomain").ToString(), "", sQL)
            Else
                sQL = ""
            End If

            ' This fallback runs when the domain step produced nothing. It uses LinkIt.aspx with
            ' LinkIdentifier ekfrm for forms, pageid for page builder subtypes and id otherwise,
            ' for example ApplicationPath + "LinkIt.aspx?ItemID=42&LinkIdentifier=id".
            If sQL = "" Then
                sQL = "LinkIt.aspx?ItemID=" & cCont.Item("ContentID")
                If (cCont.Item("ContentType") = EkEnumeration.CMSContentType.Forms) Then
                    sQL = m_RequestInfo.ApplicationPath & sQL & "&LinkIdentifier=ekfrm"
                Else
                    If (EkFunctions.DoesKeyExist(cCont, "ContentSubtype") AndAlso (cCont.Item("ContentSubtype") = EkEnumeration.CMSContentSubtype.PageBuilderData Or cCont.Item("ContentSubtype") = EkEnumeration.CMSContentSubtype.PageBuilderMasterData)) Then
                        sQL = sQL & "&LinkIdentifier=pageid"
                    Else
                        sQL = sQL & "&LinkIdentifier=id"
                    End If
                    sQL = m_RequestInfo.ApplicationPath & sQL
                End If
            End If
        End If

        Return sQL
    End Function

    ''' <summary>
    ''' Use this function to add stagingdomain and productiondomain as parameters 
    ''' </summary>
    ''' <param name="link"></param>
    ''' <param name="contentid"></param>
    ''' <param name="contentlanguage"></param>
    ''' <param name="contenttype"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetQuicklink(ByVal link As String, ByVal contentid As Long, ByVal contentlanguage As Integer, ByVal contenttype As Integer, ByVal host As String, ByVal stagingdomain As String, ByVal productiondomain As String, Optional ByVal IsPrivate As Boolean = False) As String

        Dim l As String = ""
        Dim aliasPath As String = String.Empty

        If (UrlAliasSettings.IsAliasingEnabled) Then
            aliasPath = UrlAliasManager.GetAlias(contentid, contentlanguage, EkEnumeration.TargetType.Content).Alias
        End If

        ' An alias overrides the caller's link. Later checks test aliasPath so that the asset
        ' folder prefixes are applied only to unaliased file paths.
        If (aliasPath <> String.Empty) Then
            link = aliasPath
        End If

        ' An empty link with no alias produces a LinkIt.aspx URL instead.
        If (link <> "") Then
            ' Asset types other than 104 get asset-folder handling. All other content goes to the
            ' site-path branch.
            If ((Jallavik.Cms.Common.EkConstants.IsAssetContentType(contenttype, True)) And (contenttype <> 104)) Then
                ' Links that already contain window.open or point at DownloadAsset.aspx (matched
                ' case-insensitively) skip prefixing and domain qualification.
                If ((link.IndexOf("window.open") = -1) AndAlso (link.ToLower().IndexOf("downloadasset.aspx") = -1)) Then
                    ' For example, the private file "/docs/a.pdf" becomes
                    ' "privateassets//docs/a.pdf" and then "privateassets/docs/a.pdf". Replace
                    ' collapses every "//" in the string.
                    If (IsPrivate) And (aliasPath = String.Empty) Then
                        link = "privateassets/" + link
                        link = link.Replace("//", "/")
                    Else
                        ' Non-private, unaliased assets of types 102, 106 and 103 get the
                        ' "assets/" prefix in the same way. Other asset types keep the link as it
                        ' is.
                        If (aliasPath = String.Empty) And ((contenttype = 102) OrElse (contenttype = 106) OrElse (contenttype = 103)) Then
                            link = "assets/" + link
                            link = link.Replace("//", "/")
                        End If
                    End If
                    ' The site path is prepended when the site is the root "/" or when the link
                    ' begins with neither m_strSite nor "/" plus m_strSite. A link already under
                    ' the site is therefore not prefixed twice.
                    If m_strSite = "/" OrElse _
                    ((Not link.StartsWith(m_strSite)) AndAlso (Not link.StartsWith("/" & m_strSite))) Then
                        link = AppendSitePathToFile(link)
                    End If
                    ' Asset links reaching this point are always passed to QualifyForDomainURL,
                    ' even when both domains are empty.
                    l = QualifyForDomainURL(host, stagingdomain, productiondomain, "", link)
                Else
                    ' DownloadAsset links are made relative to ApplicationPath. window.open links
                    ' are returned untouched.
                    If (link.ToLower().IndexOf("downloadasset.aspx") > -1) Then
                        l = m_RequestInfo.ApplicationPath + link
                    Else
                        l = link
                    End If
                End If
            Else
                If m_strSite = "/" OrElse _
                    ((Not link.StartsWith(m_strSite)) AndAlso (Not link.StartsWith("/" & m_strSite))) Then
                    l = AppendSitePathToFile(link)

                Else
                    l = link
                End If
                ' Non-asset links are domain-qualified only when at least one of the two domains
                ' is non-empty.
                If stagingdomain <> "" Or productiondomain <> "" Then
                    l = QualifyForDomainURL(host, stagingdomain, productiondomain, "", l)
                End If
            End If
        Else
            ' For example, contentid 42 of an ordinary type gives ApplicationPath +
            ' "LinkIt.aspx?ItemID=42&LinkIdentifier=id", while type 1111 adds
            ' "&g=posts&LinkIdentifier=t" instead.
            l = "LinkIt.aspx?ItemID=" & contentid
            If contenttype = EkEnumeration.CMSContentType.Forms Then
                l = l & "&LinkIdentifier=ekfrm"
            ElseIf contenttype = 1111 Then
                l = l & "&g=posts&LinkIdentifier=t"
            Else
                l = l & "&LinkIdentifier=id"
            End If
            l = m_RequestInfo.ApplicationPath & l
        End If

        Return l
    End Function

#End Region

#Region "Get Content Methods on Metadata Info"

    ''' <summary>
    '''Creates a Collection of arrays from the IDs of metatdata types which are restricted. 
    '''
    ''' </summary>
    ''' <param name="KeyWordName">metadata type names 
    ''' <param name="KeyWordValue">values of the metadata type
    ''' <param name="exactPhrase">True: The metadata search will only return results matching the sequence of words entered <FALSE: The metadata search will return results that include the one or more words entered.
    ''' <param name="FolderID">Folder Id 
    ''' <param name="Recursive"> Search recursively from the specified FolderID.
    '''        MaxNumber Maximum number of IDs in the array.
    ''' <param name="OrderBy">Order by
    ''' <param name="SortOrder">Sort order for each column.
    ''' <param name="contType"> content type.
    ''' <param name="GetHtml">unused
    ''' <param name="PreviewMode">used internally by API's
    ''' <param name="EnablePaging">enable paging
    ''' 
    ''' </returns><Returns>Returns a Collection of arrays from the IDs of content items which are restricted.
    ''' </returns>
    ''' <remarks>
    ''' Check access rights, set the values (ContentID,MetaDataTypeID.MetadataText, etc) in the pCollection by looping and returns the content collection
    ''' </remarks>
    ''' <usage>Usage For Looping definition see the Usage </usage>
    Public Function GetContentByMetaData(ByVal KeyWordName As String, ByVal KeyWordValue As String, ByVal exactPhrase As Boolean, ByVal FolderID As Long, ByVal Recursive As Boolean, ByVal MaxNumber As Integer, ByVal OrderBy As Common.EkEnumeration.ContentOrderBy, ByVal SortOrder As Common.EkEnumeration.OrderByDirection, ByVal contType As Common.EkEnumeration.CMSContentType, ByVal GetHtml As Boolean, ByVal PreviewMode As Boolean, Optional ByVal host As String = "", Optional ByVal EnablePaging As Boolean = False, Optional ByRef PagingData As Jallavik.Cms.PageRequestData = Nothing, Optional ByVal MetadataValueSeparator As String = ";", Optional ByVal MatchAllValues As Boolean = False, Optional ByRef PrivateExists As Boolean = False) As Collection
        ' This overload forwards to the full overload with GetAnalyticsData set to False.
        ' PagingData and PrivateExists are passed through ByRef unchanged.
        Return GetContentByMetaData(KeyWordName, KeyWordValue, exactPhrase, FolderID, Recursive, MaxNumber, OrderBy, SortOrder, contType, GetHtml, PreviewMode, False, host, EnablePaging, PagingData, MetadataValueSeparator, MatchAllValues, PrivateExists)
    End Function

    Public Function GetContentByMetaData(ByVal KeyWordName As String, ByVal KeyWordValue As String, ByVal exactPhrase As Boolean, ByVal FolderID As Long, ByVal Recursive As Boolean, ByVal MaxNumber As Integer, ByVal OrderBy As Common.EkEnumeration.ContentOrderBy, ByVal SortOrder As Common.EkEnumeration.OrderByDirection, ByVal contType As Common.EkEnumeration.CMSContentType, ByVal GetHtml As Boolean, ByVal PreviewMode As Boolean, ByVal GetAnalyticsData As Boolean, Optional ByVal host As String = "", Optional ByVal EnablePaging As Boolean = False, Optional ByRef PagingData As Jallavik.Cms.PageRequestData = Nothing, Optional ByVal MetadataValueSeparator As String = ";", Optional ByVal MatchAllValues As Boolean = False, Optional ByRef PrivateExists As Boolean = False) As Collection

        Dim cInfo As Collection
        Dim LinkDetails As Collection
        Dim tCont As Collection
        Dim pCollection As Collection = New Collection
        Dim sQL As String = ""

        Try

            Dim currentItem As Integer = 0
            Dim additem As Boolean

            ' The query runs in m_RequestInfo.ContentLanguage with the paging and matching
            ' options. The rows it returns are then filtered again below against KeyWordValue.
            cInfo = (New DataIO.EkContentRW(m_RequestInfo)).GetContentByMetaDateInfo(KeyWordName, KeyWordValue, exactPhrase, FolderID, Recursive, OrderBy, SortOrder, contType, GetHtml, GetAnalyticsData, m_RequestInfo.ContentLanguage, EnablePaging, PagingData, MetadataValueSeparator, MatchAllValues, PrivateExists)

            If cInfo.Count Then

                For Each LinkDetails In cInfo
                    additem = True

                    ' exactPhrase selects checkforExactPhase, and otherwise checkForInPhrase is
                    ' used. Both receive the value separator (";" by default) and MatchAllValues.
                    If (exactPhrase) Then
                        additem = checkforExactPhase(LinkDetails, KeyWordValue, MetadataValueSeparator, MatchAllValues)
                    Else
                        additem = checkForInPhrase(LinkDetails, KeyWordValue, MetadataValueSeparator, MatchAllValues)
                    End If

                    If (additem) Then

                        ' CheckContentRules receives the row and PreviewMode. An empty result
                        ' drops the row.
                        tCont = CheckContentRules(LinkDetails, PreviewMode)

                        If (tCont.Count) Then
                            sQL = GetQuicklink(tCont, host)
                            ' The link is added to the same collection under the key
                            ' "ContentLinks", so each returned item carries its own URL.
                            tCont.Add(sQL, "ContentLinks")

                            ' MaxNumber is tested as a Boolean, and any nonzero value caps the
                            ' result. For example, MaxNumber 5 keeps the first five rows that
                            ' pass, though links are still built for later rows, and a negative
                            ' value keeps none. Zero means no cap.
                            If MaxNumber Then

                                If currentItem < MaxNumber Then
                                    pCollection.Add(tCont)
                                    currentItem = currentItem + 1
                                End If

                            Else
                                If tCont.Count > 1 Then
                                    pCollection.Add(tCont)
                                End If
                            End If
                        End If
                    End If
                Next

            End If


            Return pCollection

        Catch ex As Exception
            ' Errors are handed to EkException.ThrowException. The Return after the Try runs only
            ' if that call returns, and it hands back the rows collected so far.
            Jallavik.Cms.EkException.ThrowException(ex)
        End Try

        Return pCollection

    End Function

#End Region

#Region "EcmTreeViewWithRelativePath "

    ''' <summary>
    ''' Forwards to the overload that takes one more Boolean. It passes False in third position,
    ''' right after GetHTML, and every other argument in its original order.
    ''' </summary>
    Private Function pGetEcmCollection(ByVal nID As Long, ByVal GetHTML As Boolean, ByVal ColPreviewMode As Boolean, ByVal ReturnOutOfDateItems As Boolean, ByVal GetContents As Boolean, ByVal type As ContentResultType, Optional ByVal AdministrateMode As Boolean = False, Optional ByVal host As String = "", Optional ByVal EnablePaging As Boolean = False, Optional ByRef PagingData As Jallavik.Cms.PageRequestData = Nothing, Optional ByVal cInfo As Collection = Nothing, Optional ByVal OrderDirection As String = "", Optional ByVal OrderBy As String = "") As Collection
        Return pGetEcmCollection(nID, GetHTML, False, ColPreviewMode, ReturnOutOfDateItems, GetContents, type, AdministrateMode, host, _
            EnablePaging, PagingData, cInfo, OrderDirection, OrderBy)
    End Function

#End Region

End Class
