' Maps folder settings into keyed Collections for the content layer, and wraps taxonomy,
' workspace-share and inheritance calls. UpdateFolder(FolderData) copies a FolderData into a
' FolderRequest and joins its XML configuration, taxonomy and flag arrays into comma-separated id
' strings. It then hands the request to UpdateFolder(FolderRequest), which adds library
' directories, subscriptions, publish mode and domain settings before calling EkContentRef.
' UpdateBoardForumFolder builds nearly the same collection for a board folder tied to a group id.
' The other methods forward to EkContentRef, pass any exception to EkException.ThrowException, and
' return a preset default if that call returns.
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Common.EkConstants
Imports Jallavik.Cms.Framework
Imports Jallavik.Cms.Framework.AppCode
Imports Jallavik.Cms.Interfaces.Context
Imports Jallavik.Cms.Settings.System
Imports System.Collections.Generic
Imports Jallavik.Cms.CollectionData.Extensions
Imports Jallavik.Cms.ContentReference.Extensions
Imports Jallavik.Cms.LibraryReference.Extensions
Imports Jallavik.Cms.XmlConfiguration
Imports Jallavik.Cms.Settings.System.PerformanceMonitor
Imports Jallavik.Cms.SettingsManager
Imports Jallavik.Cms.OraBind.LibraryXmlInterface
Imports Jallavik.Cms.Settings.Taxonomy
Imports System.Web
Imports System.Drawing
Imports Jallavik.Cms.DataIO.LicenseManager.JallavikCMS400Element

Partial Public Class ContentAPI
    Inherits Jallavik.Cms.CommonApi


    ''' <summary>
    ''' Updates a folder 
    ''' </summary>
    ''' <param name="request">FolderData class instance</param>
    ''' <remarks>In order to update additional properties not supported yet, 
    ''' you MUST use the other update method utilizing FolderRequest class.</remarks>
    Public Sub UpdateFolder(ByVal request As FolderData)
        ' A Nothing request is ignored without error, and nothing is sent to the content layer.
        If Not request Is Nothing Then
            ' Only the properties copied below are set. Subscriptions, publish mode, custom field
            ' assignments and the notification switch keep the values a new FolderRequest has, so
            ' those are sent as defaults by the overload this method calls.
            Dim myfolder As New FolderRequest()
            Dim xmlconfigstring As String = String.Empty
            ' convert properties  
            myfolder.FolderId = request.Id
            myfolder.FolderName = request.Name
            myfolder.FolderDescription = request.Description
            myfolder.ParentId = request.ParentId
            myfolder.TemplateFileName = request.TemplateFileName
            myfolder.StyleSheet = request.StyleSheet
            myfolder.SiteMapPathInherit = request.SitemapInherited
            myfolder.SiteMapPath = request.SitemapPath
            myfolder.IscontentSearchable = request.IscontentSearchable
            myfolder.IsContentSearchableInherited = request.IsContentSearchableInherited
            myfolder.IsContentSearchableInheritedFrom = request.IsContentSearchableInheritedFrom
            myfolder.MetaInherited = request.MetaInherited
            myfolder.MetaInheritedFrom = request.MetaInheritedFrom
            myfolder.XmlInherited = request.XmlInherited

            ' The XML configuration list always starts with "0". With no configurations it stays
            ' "0", and configurations with ids 5 and 7 give "0,5,7".
            xmlconfigstring = "0"
            If (Not (request.XmlConfiguration Is Nothing)) AndAlso (request.XmlConfiguration.Length > 0) Then
                For ii As Integer = 0 To request.XmlConfiguration.Length - 1

                    xmlconfigstring = xmlconfigstring & "," & request.XmlConfiguration(ii).Id
                Next
                ' Each id is added after its comma, so there is no trailing comma and this trim
                ' leaves the string unchanged.
                xmlconfigstring = xmlconfigstring.TrimEnd(CType(",", Char))
            End If
            myfolder.XmlConfiguration = xmlconfigstring
            ' BreakInheritButton is the inverse of the folder's Inherited value.
            myfolder.BreakInheritButton = Not request.Inherited
            myfolder.IsDomainFolder = request.IsDomainFolder
            myfolder.DomainProduction = request.DomainProduction
            myfolder.DomainStaging = request.DomainStaging

            myfolder.TaxonomyInherited = request.TaxonomyInherited
            myfolder.TaxonomyInheritedFrom = request.TaxonomyInheritedFrom
            myfolder.CategoryRequired = request.CategoryRequired

            ' The same variable is reused for the taxonomy list, which starts empty rather than
            ' with "0".
            xmlconfigstring = String.Empty
            If (Not (request.FolderTaxonomy Is Nothing)) AndAlso (request.FolderTaxonomy.Length > 0) Then
                ' Each id is added after a comma. Taxonomy ids 3 and 9 give ",3,9", and TrimEnd
                ' only touches the end of the string, so the leading separator remains. With no
                ' taxonomies the list is an empty string.
                For ii As Integer = 0 To request.FolderTaxonomy.Length - 1
                    xmlconfigstring = xmlconfigstring & "," & request.FolderTaxonomy(ii).TaxonomyId
                Next
                xmlconfigstring = xmlconfigstring.TrimEnd(CType(",", Char))
            End If
            myfolder.TaxonomyIdList = xmlconfigstring

            myfolder.FlagInherited = request.FlagInherited
            myfolder.FlagInheritedFrom = request.FlagInheritedFrom
            xmlconfigstring = String.Empty
            If (Not (request.FolderFlags Is Nothing)) AndAlso (request.FolderFlags.Length > 0) Then
                For ii As Integer = 0 To request.FolderFlags.Length - 1
                    ' Flag ids are added before their comma. Ids 3 and 9 build "3,9,", and the
                    ' trim below turns that into "3,9".
                    xmlconfigstring = xmlconfigstring + CType(request.FolderFlags(ii).ID, String) + ","
                Next
                xmlconfigstring = xmlconfigstring.TrimEnd(CType(",", Char))
            End If
            myfolder.FlagDefIdList = xmlconfigstring

            ' Hands off to the FolderRequest overload, which does the collection building and the
            ' actual update.
            Me.UpdateFolder(myfolder)
        End If
    End Sub

    ''' <summary>
    ''' There is no Nothing check here, so a Nothing request fails on the first property read. Only
    ''' the folder id and the approval method are sent.
    ''' </summary>
    Public Sub UpdateFolderApprovalMethod(ByVal request As FolderData)
        ' Keys in a VB Collection must be unique, so adding the same key twice raises an
        ' ArgumentException. Each key below is added once.
        Dim properties As New Collection
        ' convert properties
        properties.Add(request.Id, "FolderID", Nothing, Nothing)
        properties.Add(request.ApprovalMethod, "ApprovalMethod", Nothing, Nothing)
        EkContentRef.UpdateFolderApprovalMethod(properties)
    End Sub

    ''' <summary>
    ''' Builds one keyed Collection from the request and sends it to
    ''' EkContentRef.UpdateFolderPropertiesv2_0. The keys are the names the content layer receives,
    ''' so renaming one changes what that layer is given.
    ''' </summary>
    Public Sub UpdateFolder(ByVal request As FolderRequest)
        Dim properties As New Collection
        properties.Add(request.FolderName, "FolderName", Nothing, Nothing)
        properties.Add(request.FolderDescription, "FolderDescription", Nothing, Nothing)
        properties.Add(request.ParentId, "ParentID", Nothing, Nothing)
        properties.Add(request.TemplateFileName, "TemplateFileName", Nothing, Nothing)

        properties.Add(request.StyleSheet, "StyleSheet", Nothing, Nothing)
        properties.Add(request.SiteMapPathInherit, "SitemapPathInherit", Nothing, Nothing)
        properties.Add(request.SiteMapPath, "SitemapPath", Nothing, Nothing)
        properties.Add(request.FolderId, "FolderID", Nothing, Nothing)
        properties.Add(request.MetaInherited, "InheritMetadata", Nothing, Nothing)
        properties.Add(request.MetaInheritedFrom, "InheritMetadataFrom", Nothing, Nothing)
        properties.Add(request.IscontentSearchable, "IscontentSearchable", Nothing, Nothing)
        properties.Add(request.IsContentSearchableInherited, "IsContentSearchableInherited", Nothing, Nothing)
        properties.Add(request.IsContentSearchableInheritedFrom, "IsContentSearchableInheritedFrom", Nothing, Nothing)

        Dim arrColl As Collection
        ' Library settings are read on every call. Their relative image and file directories are
        ' mapped to absolute paths and sent along with the folder.
        arrColl = EkLibraryRef.GetLibrarySettingsv2_0()
        Dim imageDirectory As String = arrColl.Item("ImageDirectory")
        properties.Add(Jallavik.Cms.Common.EkFunctions.TellaraMapPath(imageDirectory), "AbsImageDirectory", Nothing, Nothing)
        Dim fileDirectory As String = arrColl.Item("FileDirectory")
        properties.Add(Jallavik.Cms.Common.EkFunctions.TellaraMapPath(fileDirectory), "AbsFileDirectory", Nothing, Nothing)
        Dim users As New Collection
        Dim sub_collection As New Collection
        Dim tempstr As String
        ' Len returns a number, and any nonzero length counts as True. Trim of Nothing gives an
        ' empty string, so a Nothing or blank assignment string sets users to Nothing.
        If Len(Trim(request.ContentSubAssignments)) Then
            ' Tokens are split on single spaces. Two spaces in a row produce an empty token, which
            ' the CInt below cannot convert.
            Dim subs() As String = Split(Trim(request.ContentSubAssignments), " ")
            If subs.Length > 0 Then
                For loopCounter As Integer = 0 To subs.Length - 1
                    sub_collection = New Collection
                    ' Mid is 1-based, so the first nine characters of each token are dropped and
                    ' the rest must be an integer. For example, "abcdefghi42" yields 42.
                    tempstr = Mid(subs(loopCounter), 10)
                    sub_collection.Add(CInt(tempstr), "ID", Nothing, Nothing)
                    ' Each subscriber becomes its own sub-collection with a single "ID" entry, and
                    ' those sub-collections are gathered into users.
                    users.Add(sub_collection)
                Next
            End If
        Else
            users = Nothing
        End If
        sub_collection = Nothing
        ' When notifications are suppressed, neither the subscription properties nor the
        ' subscriber list is added to the collection.
        If request.suppressNotification = False Then
            properties.Add(request.SubscriptionProperties, "SubscriptionProperties", Nothing, Nothing)
            properties.Add(users, "Subscriptions", Nothing, Nothing)

        End If
        properties.Add(request.XmlInherited, "XmlInherited", Nothing, Nothing)
        properties.Add(request.XmlConfiguration, "XmlConfiguration", Nothing, Nothing)

        ' Nothing, or "false" in any letter case, sends both publish flags as False. A value that
        ' is neither "false" nor one of the two names below adds neither key.
        If Not request.PublishActive Is Nothing AndAlso request.PublishActive.ToLower <> "false" Then
            If request.PublishActive = "PublishPdfActive" Then
                properties.Add(True, "PublishPdfActive", Nothing, Nothing)
                properties.Add(False, "PublishHtmlActive", Nothing, Nothing)
            ElseIf request.PublishActive = "PublishHtmlActive" Then
                properties.Add(False, "PublishPdfActive", Nothing, Nothing)
                properties.Add(True, "PublishHtmlActive", Nothing, Nothing)
            End If
        Else
            properties.Add(False, "PublishPdfActive", Nothing, Nothing)
            properties.Add(False, "PublishHtmlActive", Nothing, Nothing)
        End If


        properties.Add(request.BreakInheritButton, "break_inherit_button", Nothing, Nothing)

        properties.Add(request.FolderCfldAssignments, "folder_cfld_assignments", Nothing, Nothing)
        ' The domain branch runs only for a domain folder with at least one non-empty domain. VB
        ' treats a Nothing string as equal to "", so Nothing counts as empty here.
        If (request.IsDomainFolder) AndAlso (request.DomainProduction <> "" Or request.DomainStaging <> "") Then
            properties.Add(True, "IsDomainFolder", Nothing, Nothing)
            Dim staging As String = request.DomainStaging
            Dim production As String = request.DomainProduction
            If staging Is Nothing Then staging = ""
            If production Is Nothing Then production = ""
            ' Only one trailing slash is removed. For example, production "prod/" becomes "prod".
            If staging.EndsWith("/") Then staging = staging.Substring(0, staging.Length - 1)
            If production.EndsWith("/") Then production = production.Substring(0, production.Length - 1)
            ' An empty staging domain falls back to production. Production "prod/" with an empty
            ' staging value sends "prod" for both.
            If staging = "" Then staging = production
            properties.Add(staging, "DomainStaging", Nothing, Nothing)
            properties.Add(production, "DomainProduction", Nothing, Nothing)
        Else
            ' A domain folder with both domains empty still sends IsDomainFolder as True here, but
            ' no domain keys are added.
            properties.Add(request.IsDomainFolder, "IsDomainFolder", Nothing, Nothing)
        End If
        properties.Add(request.TaxonomyInherited, "InheritTaxonomy", Nothing, Nothing)
        properties.Add(request.TaxonomyInheritedFrom, "InheritTaxonomyFrom", Nothing, Nothing)
        properties.Add(request.CategoryRequired, "CategoryRequired", Nothing, Nothing)
        properties.Add(request.TaxonomyIdList, "TaxonomyList", Nothing, Nothing)

        properties.Add(request.FlagInherited, "InheritFlag", Nothing, Nothing)
        properties.Add(request.FlagInheritedFrom, "InheritFlagFrom", Nothing, Nothing)
        properties.Add(request.FlagDefIdList, "FlagList", Nothing, Nothing)

        EkContentRef.UpdateFolderPropertiesv2_0(properties)

    End Sub

    ''' <summary>
    ''' Updates the Board Forum Folder
    ''' </summary>
    Public Sub UpdateBoardForumFolder(ByVal request As FolderRequest, ByVal groupId As Long)
        ' Mirrors UpdateFolder(FolderRequest) but omits the three content-searchable keys. The
        ' collection goes to UpdateBoardPropertiesv2_0 together with groupId, so changes to the
        ' shared key set need to be made in both methods.
        Dim properties As New Collection
        properties.Add(request.FolderName, "FolderName", Nothing, Nothing)
        properties.Add(request.FolderDescription, "FolderDescription", Nothing, Nothing)
        properties.Add(request.ParentId, "ParentID", Nothing, Nothing)
        properties.Add(request.TemplateFileName, "TemplateFileName", Nothing, Nothing)
        properties.Add(request.StyleSheet, "StyleSheet", Nothing, Nothing)
        properties.Add(request.SiteMapPathInherit, "SitemapPathInherit", Nothing, Nothing)
        properties.Add(request.SiteMapPath, "SitemapPath", Nothing, Nothing)
        properties.Add(request.FolderId, "FolderID", Nothing, Nothing)
        properties.Add(request.MetaInherited, "InheritMetadata", Nothing, Nothing)
        properties.Add(request.MetaInheritedFrom, "InheritMetadataFrom", Nothing, Nothing)

        Dim arrColl As Collection
        arrColl = EkLibraryRef.GetLibrarySettingsv2_0()
        Dim imageDirectory As String = arrColl.Item("ImageDirectory")
        properties.Add(Jallavik.Cms.Common.EkFunctions.TellaraMapPath(imageDirectory), "AbsImageDirectory", Nothing, Nothing)
        Dim fileDirectory As String = arrColl.Item("FileDirectory")
        properties.Add(Jallavik.Cms.Common.EkFunctions.TellaraMapPath(fileDirectory), "AbsFileDirectory", Nothing, Nothing)
        Dim users As New Collection
        Dim sub_collection As New Collection
        Dim tempstr As String
        ' Subscription tokens are parsed as in UpdateFolder: split on single spaces, with the
        ' first nine characters of each dropped before the integer conversion.
        If Len(Trim(request.ContentSubAssignments)) Then
            Dim subs() As String = Split(Trim(request.ContentSubAssignments), " ")
            If subs.Length > 0 Then
                For loopCounter As Integer = 0 To subs.Length - 1
                    sub_collection = New Collection
                    tempstr = Mid(subs(loopCounter), 10)
                    sub_collection.Add(CInt(tempstr), "ID", Nothing, Nothing)
                    users.Add(sub_collection)
                Next
            End If
        Else
            users = Nothing
        End If
        sub_collection = Nothing
        If request.suppressNotification = False Then
            properties.Add(request.SubscriptionProperties, "SubscriptionProperties", Nothing, Nothing)
            properties.Add(users, "Subscriptions", Nothing, Nothing)
        End If
        properties.Add(request.XmlInherited, "XmlInherited", Nothing, Nothing)
        properties.Add(request.XmlConfiguration, "XmlConfiguration", Nothing, Nothing)
        ' Publish mode follows the same rules as in UpdateFolder. Nothing or "false" sends both
        ' flags as False, and any other unmatched value adds neither key.
        If Not request.PublishActive Is Nothing AndAlso request.PublishActive.ToLower <> "false" Then
            If request.PublishActive = "PublishPdfActive" Then
                properties.Add(True, "PublishPdfActive", Nothing, Nothing)
                properties.Add(False, "PublishHtmlActive", Nothing, Nothing)
            ElseIf request.PublishActive = "PublishHtmlActive" Then
                properties.Add(False, "PublishPdfActive", Nothing, Nothing)
                properties.Add(True, "PublishHtmlActive", Nothing, Nothing)
            End If
        Else
            properties.Add(False, "PublishPdfActive", Nothing, Nothing)
            properties.Add(False, "PublishHtmlActive", Nothing, Nothing)
        End If

        properties.Add(request.BreakInheritButton, "break_inherit_button", Nothing, Nothing)
        properties.Add(request.FolderCfldAssignments, "folder_cfld_assignments", Nothing, Nothing)
        ' Domain handling matches UpdateFolder: each domain loses one trailing slash, and staging
        ' falls back to production when it is empty.
        If (request.IsDomainFolder) AndAlso (request.DomainProduction <> "" Or request.DomainStaging <> "") Then
            properties.Add(True, "IsDomainFolder", Nothing, Nothing)
            Dim staging As String = request.DomainStaging
            Dim production As String = request.DomainProduction
            If staging Is Nothing Then staging = ""
            If production Is Nothing Then production = ""
            If staging.EndsWith("/") Then staging = staging.Substring(0, staging.Length - 1)
            If production.EndsWith("/") Then production = production.Substring(0, production.Length - 1)
            If staging = "" Then staging = production
            properties.Add(staging, "DomainStaging", Nothing, Nothing)
            properties.Add(production, "DomainProduction", Nothing, Nothing)
        Else
            properties.Add(request.IsDomainFolder, "IsDomainFolder", Nothing, Nothing)
        End If
        properties.Add(request.TaxonomyInherited, "InheritTaxonomy", Nothing, Nothing)
        properties.Add(request.TaxonomyInheritedFrom, "InheritTaxonomyFrom", Nothing, Nothing)
        properties.Add(request.CategoryRequired, "CategoryRequired", Nothing, Nothing)
        properties.Add(request.TaxonomyIdList, "TaxonomyList", Nothing, Nothing)

        properties.Add(request.FlagInherited, "InheritFlag", Nothing, Nothing)
        properties.Add(request.FlagInheritedFrom, "InheritFlagFrom", Nothing, Nothing)
        properties.Add(request.FlagDefIdList, "FlagList", Nothing, Nothing)


        ' Unlike UpdateFolder, this call also carries the group id alongside the property
        ' collection.
        EkContentRef.UpdateBoardPropertiesv2_0(properties, groupId)
    End Sub
#Region " Taxonomy"
    ''' <summary>
    ''' Every wrapper in this region follows the same pattern. Any exception goes to
    ''' EkException.ThrowException, and if that call returns, the caller gets the initial value:
    ''' Nothing here.
    ''' </summary>
    Public Function LoadTaxonomy(ByRef request As Jallavik.Cms.TaxonomyRequest) As TaxonomyData
        Dim retData As TaxonomyData = Nothing
        Try
            retData = EkContentRef.LoadTaxonomy(request)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return retData
    End Function
    ''' <summary>
    ''' Takes a workspace user request and returns Nothing on the exception path.
    ''' </summary>
    Public Function LoadTaxonomy(ByRef request As Jallavik.Cms.WorkSpaceUserRequest) As TaxonomyData
        Dim retData As TaxonomyData = Nothing
        Try
            retData = EkContentRef.LoadTaxonomy(request)
        Catch ex As Exception
            EkException.ThrowException(ex)
            retData = Nothing
        End Try
        Return retData
    End Function
    ''' <summary>
    ''' Takes a workspace group request and returns Nothing on the exception path.
    ''' </summary>
    Public Function LoadTaxonomy(ByRef request As Jallavik.Cms.WorkSpaceGroupRequest) As TaxonomyData
        Dim retData As TaxonomyData = Nothing
        Try
            retData = EkContentRef.LoadTaxonomy(request)
        Catch ex As Exception
            EkException.ThrowException(ex)
            retData = Nothing
        End Try
        Return retData
    End Function
    ''' <summary>
    ''' Returns Nothing on the exception path. Otherwise it returns whatever array the content layer
    ''' gives back for this item id and type.
    ''' </summary>
    Public Function GetAllAssignedDirectory(ByVal itemid As Long, ByVal itemtype As Integer) As Jallavik.Cms.DirectoryData()
        Dim retData As Jallavik.Cms.DirectoryData() = Nothing
        Try
            retData = EkContentRef.GetAllAssignedDirectory(itemid, itemtype)
        Catch ex As Exception
            EkException.ThrowException(ex)
            retData = Nothing
        End Try
        Return retData
    End Function
    Public Sub SetWorkSpaceShare(ByVal id As Long, ByVal type As Common.EkEnumeration.WorkSpace, ByVal param As System.Collections.Generic.List(Of String))
        Try
            EkContentRef.SetWorkSpaceShare(id, type, param)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub
    ''' <summary>
    ''' The empty list made here is replaced by the content layer's result. A new empty list is
    ''' returned only on the exception path.
    ''' </summary>
    Public Function GetWorkSpaceShare(ByVal id As Long, ByVal type As Common.EkEnumeration.WorkSpace) As System.Collections.Generic.List(Of String)
        Dim retList As System.Collections.Generic.List(Of String) = New System.Collections.Generic.List(Of String)
        Try
            retList = EkContentRef.GetWorkSpaceShare(id, type)
        Catch ex As Exception
            EkException.ThrowException(ex)
            retList = New System.Collections.Generic.List(Of String)
        End Try
        Return retList
    End Function
    Public Function CreateTaxonomy(ByVal request As TaxonomyData) As Long
        ' Stays 0 unless the create call succeeds, so 0 is the result the caller sees on the
        ' exception path.
        Dim retId As Long = 0
        Try
            retId = EkContentRef.CreateTaxonomy(request)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return retId
    End Function

    Public Function ImportTaxonomy(ByVal TaxonomyXml As String, ByVal Title As String) As Long
        ' Stays -1 unless the import call succeeds, so -1 is returned on the exception path.
        Dim retId As Long = -1
        Try
            retId = EkContentRef.ImportTaxonomy(TaxonomyXml, Title)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return retId
    End Function
    ''' <summary>
    ''' All six arguments are passed unchanged to the content layer, and -1 is returned on the
    ''' exception path.
    ''' </summary>
    Public Function CloneTaxonomy(ByVal sourceId As Long, ByVal destinationId As Long, ByVal LanguageId As Integer, ByVal Depth As Integer, ByVal WithItems As Boolean, ByVal DeleteSource As Boolean) As Long
        Dim retId As Long = -1
        Try
            retId = EkContentRef.CloneTaxonomy(sourceId, destinationId, LanguageId, Depth, WithItems, DeleteSource)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return retId
    End Function
    ''' <summary>
    ''' Same as the two-argument import, but it also passes the list of taxonomy types. The
    ''' exception-path result is again -1.
    ''' </summary>
    Public Function ImportTaxonomy(ByVal TaxonomyXml As String, ByVal Title As String, ByVal config As List(Of Jallavik.Cms.Common.EkEnumeration.TaxonomyType)) As Long
        Dim retId As Long = -1
        Try
            retId = EkContentRef.ImportTaxonomy(TaxonomyXml, Title, config)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return retId
    End Function
    Public Sub UpdateTaxonomy(ByVal request As TaxonomyData)
        Try
            EkContentRef.UpdateTaxonomy(request)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub
    ''' <summary>
    ''' The request is passed straight through. Nothing is checked here before the delete call.
    ''' </summary>
    Public Sub DeleteTaxonomy(ByVal request As TaxonomyRequest)
        Try
            EkContentRef.DeleteTaxonomy(request)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Returns Nothing on the exception path.
    ''' </summary>
    Public Function ReadTaxonomy(ByRef request As TaxonomyRequest) As TaxonomyData
        Dim retData As TaxonomyData = Nothing
        Try
            retData = EkContentRef.ReadTaxonomy(request)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return retData
    End Function
    Public Sub AddTaxonomyItem(ByVal request As TaxonomyRequest)
        Try
            EkContentRef.AddTaxonomyItem(request)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub
    Public Sub RemoveTaxonomyItem(ByVal request As TaxonomyRequest)
        Try
            EkContentRef.RemoveTaxonomyItem(request)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub
    Public Sub AddTaxonomySyncFolder(ByVal request As TaxonomySyncRequest)
        Try
            EkContentRef.AddTaxonomySyncFolder(request)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub
    Public Sub RemoveTaxonomyFolder(ByVal request As TaxonomySyncRequest)
        Try
            EkContentRef.RemoveTaxonomyFolder(request)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Returns Nothing on the exception path, and otherwise the content layer's category array for
    ''' the given content id.
    ''' </summary>
    Public Function ReadAllAssignedCategory(ByVal contentid As Long) As TaxonomyBaseData()
        Dim retData() As TaxonomyBaseData = Nothing
        Try
            retData = EkContentRef.ReadAllAssignedCategory(contentid)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return retData
    End Function
    ''' <summary>
    ''' This overload takes a TaxonomyContentRequest. The other AddTaxonomyItem overload takes a
    ''' TaxonomyRequest.
    ''' </summary>
    Public Sub AddTaxonomyItem(ByVal request As TaxonomyContentRequest)
        Try
            EkContentRef.AddTaxonomyItem(request)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub
    Public Sub ReOrderTaxonomyItems(ByVal request As TaxonomyRequest)
        Try
            EkContentRef.ReOrderTaxonomyItems(request)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub
    ''' <summary>
    ''' No exception is raised for these results.
    ''' </summary>
    Public Function GetTaxonomyIdByPath(ByVal path As String) As Long
        Dim retId As Long = 0
        Try
            ' A path whose trimmed length is 0 or 1, such as "" or "/", returns 0 without any
            ' lookup. The lookup gets the untrimmed path, and a Nothing path fails inside the Try
            ' and goes to ThrowException.
            If path.Trim.Length > 1 Then
                retId = EkContentRef.GetTaxonomyIdByPath(path)
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return retId
    End Function
    Public Function GetTaxonomyIdByPath(ByVal path As String, ByVal type As Jallavik.Cms.Common.EkEnumeration.TaxonomyItemType) As Long
        Dim retId As Long = 0
        Try
            ' Same length guard as the one-argument overload, with the item type also passed to
            ' the lookup.
            If path.Trim.Length > 1 Then
                retId = EkContentRef.GetTaxonomyIdByPath(path, type)
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return retId
    End Function
#End Region

    ''' <summary>
    ''' Sends the item id and a "folder" request type as a keyed collection.
    ''' </summary>
    Public Function DisableFolderInheritance(ByVal id As Long) As Boolean
        Dim retBool As Boolean
        Dim request As Collection = New Collection
        Try
            ' retBool is set to True before the call and is overwritten only when the call
            ' succeeds, so it is True on the exception path.
            retBool = True
            request.Add(id, "ItemID", Nothing, Nothing)
            request.Add("folder", "RequestType", Nothing, Nothing)
            retBool = EkContentRef.DisableItemInheritancev2_0(request)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return retBool
    End Function
    ''' <summary>
    ''' Uses the same collection shape as DisableFolderInheritance, but calls the enable routine.
    ''' </summary>
    Public Function EnableFolderInheritance(ByVal id As Long) As Boolean
        Dim retBool As Boolean
        Dim request As Collection = New Collection
        Try
            retBool = True
            request.Add(id, "ItemID", Nothing, Nothing)
            request.Add("folder", "RequestType", Nothing, Nothing)
            retBool = EkContentRef.EnableItemInheritancev2_0(request)
        Catch ex As Exception
            ' Setting True here matches the value already preset before the call, so the
            ' exception-path result is True.
            retBool = True
            EkException.ThrowException(ex)
        End Try
        Return retBool
    End Function
    ''' <summary>
    ''' Identical to DisableFolderInheritance except that the request type is "content".
    ''' </summary>
    Public Function DisableContentInheritance(ByVal id As Long) As Boolean
        Dim retBool As Boolean
        Dim request As Collection = New Collection
        Try
            retBool = True
            request.Add(id, "ItemID", Nothing, Nothing)
            request.Add("content", "RequestType", Nothing, Nothing)
            retBool = EkContentRef.DisableItemInheritancev2_0(request)
        Catch ex As Exception
            retBool = True
            EkException.ThrowException(ex)
        End Try
        Return retBool
    End Function
    ''' <summary>
    ''' Identical to EnableFolderInheritance except that the request type is "content". On the
    ''' exception path it returns True.
    ''' </summary>
    Public Function EnableContentInheritance(ByVal id As Long) As Boolean
        Dim retBool As Boolean
        Dim request As Collection = New Collection
        Try
            retBool = True
            request.Add(id, "ItemID", Nothing, Nothing)
            request.Add("content", "RequestType", Nothing, Nothing)
            retBool = EkContentRef.EnableItemInheritancev2_0(request)
        Catch ex As Exception
            retBool = True
            EkException.ThrowException(ex)
        End Try
        Return retBool
    End Function
End Class
