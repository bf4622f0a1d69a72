' Stores and reads page templates, per-device template variants and new content folders. Most
' methods forward the work to a data-layer object built afresh from m_RequestInfo on each call, so
' no data object is kept between calls. Template and device-template writes first strip the site
' root held in m_strSite from the front of the file name, matching without regard to case, so
' paths are stored relative to the site. Folder creation validates the name, flattens a
' FolderRequest into a string-keyed Collection, hands it to a Collection-based overload and then
' reads the new FolderID back from that collection. A recursive helper pushes an XML configuration
' source down through the content items and subfolders that inherit it.
#Region "Imports"

Imports System.Globalization
Imports Jallavik.Cms
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Community
Imports Jallavik.Cms.DataIO.LicenseManager
Imports Jallavik.Cms.DynamicParameter
Imports Jallavik.Cms.Framework.Settings.Images
Imports Jallavik.Cms.Instrumentation
Imports Jallavik.Cms.Interfaces
Imports Jallavik.Cms.Interfaces.Context
Imports Jallavik.Cms.Measurement
Imports Jallavik.Cms.SettingsConfig
Imports Jallavik.Cms.Site
Imports Jallavik.Cms.Taxonomy
Imports Jallavik.Cms.Workarea

#End Region

Partial Public Class EkContent
    Implements Jallavik.Cms.DataIO.IPermission

    ''' <summary>
    ''' Walks the folder tree below folderID and records InheritedFrom as the XML configuration
    ''' source on each child content item and subfolder whose InheritXML flag is set. A subfolder
    ''' that does not inherit is skipped together with its whole subtree. Level is 1 on the first
    ''' call and grows by one with each recursion.
    ''' </summary>
    Private Function XmlInheritanceRecursion(ByVal folderID As Long, ByRef InheritedFrom As Long, ByVal Level As Long) As Boolean
        Dim AllFolders As New Collection
        Dim FilteredFolders As New Collection
        Dim AllContent As New Collection
        Dim FilteredContent As New Collection
        Dim ThisContent As New Collection
        Dim ContentApi As DataIO.EkContentRW
        Try
            ContentApi = New DataIO.EkContentRW(Me.m_RequestInfo)

            'includes assets
            AllContent = ContentApi.GetAllChildContentInfov2_0(folderID, "title", CType(-1, Jallavik.Cms.Common.EkEnumeration.CMSContentType), False)
            ' Only items whose InheritXML value is true get the new source; items that carry their
            ' own configuration are left as they are.
            For Each ThisContent In AllContent
                If ThisContent.Item("InheritXML") Then
                    ContentApi.SetItemXmlInheritance(CType(ThisContent.Item("ID"), Long), "content", InheritedFrom)
                End If
            Next
            'get all subfolders and loop through
            FilteredFolders = New Collection
            ' The starting folder (Level 1) is not rewritten, only its contents and descendants;
            ' from Level 2 down, each visited folder also gets InheritedFrom. Example: called on
            ' folder 10 at Level 1 with an inheriting subfolder 20, folder 10 keeps its setting
            ' while folder 20 is updated on the Level 2 call.
            If Level <> 1 Then
                ContentApi.SetItemXmlInheritance(folderID, "folder", InheritedFrom)
            End If
            ' The folder listing is reached through the EkLibraryRW type of the same data object.
            ' Recursion happens only for subfolders with InheritXML set, so the walk stops at any
            ' folder that has its own setting.
            AllFolders = CType(ContentApi, DataIO.EkLibraryRW).GetAllChildContentFoldersv2_0(folderID, "FolderID")
            For Each FilteredFolders In AllFolders
                If FilteredFolders.Item("InheritXML") Then
                    XmlInheritanceRecursion(CType(FilteredFolders.Item("ID"), Long), InheritedFrom, Level + 1)
                End If
            Next
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            ' The references are released whether the walk finished or the exception path was
            ' taken.
            AllFolders = Nothing
            FilteredFolders = Nothing
            AllContent = Nothing
            FilteredContent = Nothing
            ThisContent = Nothing
            ContentApi = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the template list sorted by OrderBy, exactly as the data layer supplies it.
    ''' </summary>
    Public Function GetAllTemplatesv2_0(ByVal OrderBy As String) As Collection
        Dim refContent As DataIO.EkContentRW
        Try
            refContent = New DataIO.EkContentRW(Me.m_RequestInfo)
            Return refContent.GetAllTemplatesv2_0(OrderBy)
        Catch ex As Exception
            ' Callers see a plain Exception that carries only the message; the original exception
            ' type and stack trace are not passed on.
            Throw (New Exception(ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Looks up the community templates of the given TemplateType through a per-call data object;
    ''' failures surface the same way as in GetAllTemplatesv2_0.
    ''' </summary>
    Public Function GetCommunityTemplate(ByVal type As Common.EkEnumeration.TemplateType) As TemplateData()
        Try
            Dim contentApi As New DataIO.EkContentRW(Me.m_RequestInfo)
            Return contentApi.GetCommunityTemplate(type)
        Catch ex As Exception
            Throw (New Exception(ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Deletes the template assignment only when the folder currently reports a non-empty
    ''' TemplateFileName, so a folder without its own template is left untouched. The method returns
    ''' False in both cases.
    ''' </summary>
    Private Function DeleteFolderTemplatev2_0(ByVal TemplateID As Long, ByVal folderID As Long) As Boolean

        Dim folderInfo As New Collection
        Try
            Dim refContent As New DataIO.EkContentRW(Me.m_RequestInfo)

            ' Only the TemplateFileName entry of the returned folder record is used.
            folderInfo = refContent.GetFolderInfov2_0(folderID, True, False, False)

            If folderInfo.Item("TemplateFileName") <> "" Then
                refContent.DeleteFolderTemplatev2_0(TemplateID, folderID)
            End If
            Return False
        Catch ex As Exception
            Throw (New Exception(ex.Message))
        End Try

    End Function

    ''' <summary>
    ''' An id of 0 returns Nothing without creating a data object, so callers must treat Nothing as
    ''' not found.
    ''' </summary>
    Public Function GetTemplateInfoByID(ByVal TemplateId As Long) As TemplateData
        Try
            If TemplateId <> 0 Then
                Dim contentApi As New DataIO.EkContentRW(Me.m_RequestInfo)
                Return contentApi.GetTemplateInfoByID(TemplateId)
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Converts the object to the keyed Collection form and reuses the Collection overload, which
    ''' also strips the site prefix. It then writes the new id into the same object it returns, so
    ''' the caller's instance gains its Id.
    ''' </summary>
    Public Function AddTemplatev2_0(ByVal templateData As Jallavik.Cms.TemplateData) As Jallavik.Cms.TemplateData
        Dim collectionData As Collection = TemplateDataIntoCollection(templateData)
        templateData.Id = AddTemplatev2_0(collectionData)
        Return templateData
    End Function
    ''' <summary>
    ''' Builds the keyed Collection that the Collection overload of AddTemplatev2_0 reads. The
    ''' receiver looks items up by key name, not by order, and VB Collection keys ignore case, so
    ''' each key must be distinct regardless of case. MasterLayoutID travels as "layout_id" and
    ''' FileName as "TemplateFileName".
    ''' </summary>
    Private Function TemplateDataIntoCollection(ByVal templateData As Jallavik.Cms.TemplateData) As Collection
        Dim data As Collection = New Collection
        data.Add(templateData.Description, "Description")
        data.Add(templateData.FileName, "TemplateFileName")
        data.Add(templateData.MasterLayoutID, "layout_id")
        data.Add(templateData.TemplateName, "TemplateName")
        data.Add(templateData.Thumbnail, "Thumbnail")
        data.Add(templateData.Type, "type")
        data.Add(templateData.SubType, "SubType")
#Disable Warning BC42016
        ' IsToolbarEnabled is stored as an object under "toolbar_enabled" and is converted by
        ' whatever code reads it.
        data.Add(templateData.IsToolbarEnabled, "toolbar_enabled")
#Enable Warning BC42016
        Return data
    End Function

    ''' <summary>
    ''' Rewrites the TemplateFileName entry so it is relative to the site root, then inserts the
    ''' template and returns the id the data layer assigns.
    ''' </summary>
    Public Function AddTemplatev2_0(ByVal cTemplate As Collection) As Long
        Dim refContent As DataIO.EkContentRW
        Dim strTemplatefileName As String


        Try
            refContent = New DataIO.EkContentRW(Me.m_RequestInfo)
            strTemplatefileName = cTemplate.Item("TemplateFileName")

            ' Case-insensitive prefix test. Example: with m_strSite "/site/" and file name
            ' "/Site/tpl/home.aspx", the first 6 characters lower to "/site/", so Right keeps the
            ' last 19 - 6 = 13 characters, "tpl/home.aspx". Names that do not begin with the site
            ' root pass through unchanged.
            If Left(LCase(strTemplatefileName), Len(m_strSite)) = LCase(m_strSite) Then
                strTemplatefileName = Microsoft.VisualBasic.Right(strTemplatefileName, Len(strTemplatefileName) - Len(m_strSite))
            End If
            ' A VB Collection item cannot be replaced by key, so the entry is removed and added
            ' again. Remove throws if the caller's collection has no TemplateFileName key.
            cTemplate.Remove("TemplateFileName")
            cTemplate.Add(strTemplatefileName, "TemplateFileName")
            Return refContent.AddTemplatev2_0(cTemplate)

        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Reports whether any device configurations exist. The trailing False is reached only if the
    ''' catch block completes without leaving the method.
    ''' </summary>
    Public Function HasDeviceConfigurations() As Boolean
        Try
            Dim contentApi As New DataIO.EkContentRW(Me.m_RequestInfo)
            Return contentApi.HasDeviceConfigurations()
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
        End Try
        Return False
    End Function

    ''' <summary>
    ''' The empty list created up front is returned only when control leaves the catch block. On
    ''' that path callers receive a list object rather than Nothing.
    ''' </summary>
    Public Function GetTemplateDevicesByID(ByVal templateId As Long) As System.Collections.Generic.List(Of Jallavik.Cms.DeviceTemplateData)
        Dim deviceTemplateList As New System.Collections.Generic.List(Of Jallavik.Cms.DeviceTemplateData)
        Try
            Dim contentApi As New DataIO.EkContentRW(Me.m_RequestInfo)
            Return contentApi.GetTemplateDevicesByID(templateId)
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
        End Try
        Return deviceTemplateList
    End Function

    ''' <summary>
    ''' Inserts each device variant in list order through one data object. Before each insert, the
    ''' site root is stripped from the variant's FileName using the same case-insensitive prefix
    ''' rule as AddTemplatev2_0, and the change is made on the template object itself.
    ''' </summary>
    Public Sub AddDeviceTemplate(ByVal cTemplate As System.Collections.Generic.List(Of Jallavik.Cms.DeviceTemplateData))
        Dim refContent As DataIO.EkContentRW
        Dim strTemplateFileName As String

        Try
            refContent = New DataIO.EkContentRW(Me.m_RequestInfo)

            For Each template As DeviceTemplateData In cTemplate
                strTemplateFileName = template.FileName

                If Left(LCase(strTemplateFileName), Len(m_strSite)) = LCase(m_strSite) Then
                    strTemplateFileName = Microsoft.VisualBasic.Right(strTemplateFileName, Len(strTemplateFileName) - Len(m_strSite))
                End If

                template.FileName = strTemplateFileName
                ' An exception stops the loop, so the items after the failing one are not
                ' processed.
                refContent.AddDeviceTemplate(template)
            Next
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            refContent = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Updates every device variant, removes the device mapping for each entry marked disabled, and
    ''' finally sends the enabled device ids as one list for the template. All entries are expected
    ''' to belong to one template, because only the TemplateId of the last entry is kept for the
    ''' final call.
    ''' </summary>
    Public Sub UpdateDeviceTemplate(ByVal cTemplate As System.Collections.Generic.List(Of Jallavik.Cms.DeviceTemplateData))
        Dim refContent As DataIO.EkContentRW
        Dim strTemplateFileName As String
        Dim deviceIds As String = ""
        Dim templateId As Long

        Try
            refContent = New DataIO.EkContentRW(Me.m_RequestInfo)

            For Each template As DeviceTemplateData In cTemplate
                strTemplateFileName = template.FileName

                If Left(LCase(strTemplateFileName), Len(m_strSite)) = LCase(m_strSite) Then
                    strTemplateFileName = Microsoft.VisualBasic.Right(strTemplateFileName, Len(strTemplateFileName) - Len(m_strSite))
                End If

                template.FileName = strTemplateFileName
                refContent.UpdateDeviceTemplate(template)
                ' Overwritten on each pass, so the last entry's TemplateId wins. With an empty
                ' list it stays 0 and deviceIds stays empty.
                templateId = template.TemplateId

                ' Get a comma delimited string of the enabled device Ids
                If template.IsEnabled Then
                    ' Each enabled id is followed by a comma, which leaves a trailing comma.
                    ' Example: devices 3 enabled, 5 disabled and 7 enabled give "3,7," plus one
                    ' DeleteDeviceToTemplate call for device 5.
                    deviceIds = deviceIds & template.DeviceId & ","
                Else
                    refContent.DeleteDeviceToTemplate(template.TemplateId, template.DeviceId)
                End If

            Next

            ' Runs once after the loop, so the enabled list reflects every entry in the input.
            refContent.UpdateEnabledDeviceList(deviceIds, templateId)

        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            refContent = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Direct pass-through for callers that already hold a comma-delimited id string built the way
    ''' UpdateDeviceTemplate builds it.
    ''' </summary>
    Public Sub UpdateEnabledDeviceList(ByVal deviceList As String, ByVal templateId As Long)
        Try

            Dim contentApi As New DataIO.EkContentRW(Me.m_RequestInfo)
            contentApi.UpdateEnabledDeviceList(deviceList, templateId)

        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
        End Try
    End Sub


    ''' <summary>
    ''' Updates a template from a full TemplateData after making its FileName relative to the site
    ''' root. The passed object keeps the shortened FileName afterwards.
    ''' </summary>
    Public Sub UpdateTemplatev2_0(ByVal template As TemplateData)
        Dim refContent As DataIO.EkContentRW
        Dim strTemplateFileName As String = ""

        Try
            refContent = New DataIO.EkContentRW(Me.m_RequestInfo)
            strTemplateFileName = template.FileName
            If Left(LCase(strTemplateFileName), Len(m_strSite)) = LCase(m_strSite) Then
                strTemplateFileName = Microsoft.VisualBasic.Right(strTemplateFileName, Len(strTemplateFileName) - Len(m_strSite))
            End If

            template.FileName = strTemplateFileName

            refContent.UpdateTemplate(template)

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a fresh TemplateData holding only the id, file name, thumbnail and description, so
    ''' every other field is sent at its default value. The template_name argument is stored in
    ''' FileName and does not go through the site-prefix stripping that the other overload applies.
    ''' </summary>
    Public Sub UpdateTemplatev2_0(ByVal template_id As Long, ByVal template_name As String, ByVal thumbnailfile As String, ByVal description As String)
        Try

            Dim contentApi As New DataIO.EkContentRW(Me.m_RequestInfo)
            Dim templateItem As Jallavik.Cms.TemplateData = New Jallavik.Cms.TemplateData()
            templateItem.Id = template_id
            templateItem.FileName = template_name
            templateItem.Thumbnail = thumbnailfile
            templateItem.Description = description

            contentApi.UpdateTemplate(templateItem)
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Shorthand that sends empty thumbnail and description strings to the four-argument overload.
    ''' </summary>
    Public Sub UpdateTemplatev2_0(ByVal template_id As Long, ByVal template_name As String)
        Call UpdateTemplatev2_0(template_id, template_name, "", "")
    End Sub

    ''' <summary>
    ''' True when the parent folder has at least one child folder with this name, as matched by the
    ''' data layer. No exception handling is applied here.
    ''' </summary>
    Public Function DoesFolderExistsWithName(ByVal folderName As String, ByVal parentID As Long) As Boolean

        Dim subFolderInfo As New Collection

        subFolderInfo = (New DataIO.EkContentRW(Me.m_RequestInfo)).GetChildContentFolderByNamev2_0(parentID, folderName)
        Return (subFolderInfo.Count > 0)
    End Function

    ''' <summary>
    ''' Same lookup as the two-argument form, but also copies the match's FolderID into folderID.
    ''' When nothing matches, folderID keeps the value the caller passed in.
    ''' </summary>
    Public Function DoesFolderExistsWithName(ByVal folderName As String, ByVal parentID As Long, ByRef folderID As Long) As Boolean

        Dim subFolderInfo As New Collection
        Dim result As Boolean

        subFolderInfo = (New DataIO.EkContentRW(Me.m_RequestInfo)).GetChildContentFolderByNamev2_0(parentID, folderName)
        ' The Integer count converts to True for any non-zero value.
        If subFolderInfo.Count Then
            folderID = subFolderInfo.Item("FolderID")
            result = True
        Else
            result = False
        End If
        Return result
    End Function

    ''' <summary>
    ''' Rejects names that exactly equal a reserved device name (com1 to com9, lpt1 to lpt9, con,
    ''' nul, prn) or one of the two asset folder names, ignoring case. "COM1" is rejected, while
    ''' "com10" or "com1x" is accepted. A Nothing name throws because ToLower is called on it.
    ''' </summary>
    Public Function ValidateFolderName(ByVal folderName As String) As Boolean
        Dim ValidateFolderList As List(Of String)
        Dim validfolder As Boolean
        Dim filename As String = folderName

        ValidateFolderList = New List(Of String)(New String() {
                                                        "com1",
                                                         "com2",
                                                         "com3",
                                                         "com4",
                                                         "com5",
                                                         "com6",
                                                         "com7",
                                                         "com8",
                                                         "com9",
                                                         "lpt1",
                                                         "lpt2",
                                                         "lpt3",
                                                         "lpt4",
                                                         "lpt5",
                                                         "lpt6",
                                                         "lpt7",
                                                         "lpt8",
                                                         "lpt9",
                                                         "con",
                                                         "nul",
                                                         "prn",
                                                         "assets",
                                                         "privateassets"})


        ' List.Contains compares exactly and with case, so lowering the name first is what makes
        ' the test ignore case.
        If ValidateFolderList.Contains(filename.ToLower) = True Then

            validfolder = False

        Else

            validfolder = True
        End If

        Return validfolder

    End Function

    ''' <summary>
    ''' Validates the requested name, then copies the request fields, load-balancing paths, library
    ''' directories, subscriptions, publish mode, domain settings and inheritance flags into one
    ''' keyed Collection. That collection is passed to the Collection overload. When the call
    ''' returns False, the new folder's inheritance is optionally broken and its id is written back
    ''' to Request.FolderId.
    ''' </summary>
    Public Function AddContentFolderv2_0(ByRef Request As FolderRequest) As Boolean
        Dim cFolderInfo As Collection
        Dim refContent As Library.EkLibrary
        Dim strImageDir, strFileDir As String
        Dim aPaths As Collection
        Dim nImagePathCount, nFilePathCount, i As Integer
        Dim subscribedUsers As Collection
        Dim subscribedGroups As Collection
        Dim ContentSubAssignmentsArray() As String
        Dim strStaging As String
        Dim strProduction As String
        Dim librarySettings As Collection
        ' Validation happens before any data object is built, so a reserved name throws without
        ' touching storage.
        If Not (ValidateFolderName(Request.FolderName)) Then

            Throw New Exception(GetMessage("com: reserved folder name"))
        Else


            cFolderInfo = New Collection
            cFolderInfo.Add(Request.FolderName, "FolderName")
            cFolderInfo.Add(Request.FolderDescription, "FolderDescription")
            cFolderInfo.Add(Request.ParentId, "ParentID")
            cFolderInfo.Add(Request.TemplateFileName, "TemplateFileName")
            cFolderInfo.Add(Request.StyleSheet, "StyleSheet")
            cFolderInfo.Add(Request.SiteMapPathInherit, "SitemapPathInherit")
            cFolderInfo.Add(Request.SiteMapPath, "SitemapPath")
            cFolderInfo.Add(Request.MetaInherited, "InheritMetadata")
            cFolderInfo.Add(Request.MetaInheritedFrom, "InheritMetadataFrom")
            cFolderInfo.Add(Request.ByPassMetadataUpateforFolder, "ByPassMetadataUpateforFolder")
            refContent = New Library.EkLibrary(Me.m_RequestInfo)
            'LoadBalance
            aPaths = refContent.GetAllLBPaths("images")
            nImagePathCount = 0
            nFilePathCount = 0
            ' Each load-balance path is mapped to a physical path and stored under a numbered key
            ' starting at 1, with the total stored under the count key. Example: two image paths
            ' yield LoadBalanceImagePath_1, LoadBalanceImagePath_2 and LoadBalanceImageCount 2,
            ' while no paths yield only a count of 0.
            If aPaths.Count Then
                For Each d As Collection In aPaths
                    nImagePathCount = nImagePathCount + 1
                    cFolderInfo.Add(EkFunctions.TellaraMapPath(CType(d.Item("LoadBalancePath"), String)), "LoadBalanceImagePath_" & nImagePathCount)
                Next
            End If
            cFolderInfo.Add(nImagePathCount, "LoadBalanceImageCount")
            aPaths = Nothing
            ' File paths follow the same numbering with their own counter, so image and file
            ' numbering are independent.
            aPaths = refContent.GetAllLBPaths("files")
            If aPaths.Count Then
                For Each d As Collection In aPaths
                    nFilePathCount = nFilePathCount + 1
                    cFolderInfo.Add(EkFunctions.TellaraMapPath(CType(d.Item("LoadBalancePath"), String)), "LoadBalanceFilePath_" & nFilePathCount)
                Next
            End If
            cFolderInfo.Add(nFilePathCount, "LoadBalanceFileCount")
            'Blog
            If Request.FolderType = EkEnumeration.FolderType.Blog Then
                ' At most one folder-type flag key is added, matching Request.FolderType; for any
                ' other type, none of these keys exists in the collection.
                cFolderInfo.Add(True, "IsBlog")
            ElseIf Request.FolderType = EkEnumeration.FolderType.Community Then
                cFolderInfo.Add(True, "IsCommunityFolder")
            ElseIf Request.FolderType = EkEnumeration.FolderType.DiscussionBoard Then
                cFolderInfo.Add(True, "IsDiscussionBoard")
            ElseIf Request.FolderType = EkEnumeration.FolderType.DiscussionForum Then
                cFolderInfo.Add(True, "IsDiscussionForum")
            ElseIf Request.FolderType = EkEnumeration.FolderType.Domain Then
                cFolderInfo.Add(True, "IsDomain")
            ElseIf Request.FolderType = EkEnumeration.FolderType.Catalog Then
                cFolderInfo.Add(True, "IsCatalog")
            ElseIf Request.FolderType = EkEnumeration.FolderType.Calendar Then
                cFolderInfo.Add(True, "IsCalendar")
            End If
            'DocelDir
            librarySettings = refContent.GetLibrarySettingsv2_0()
            ' The configured image and file directories are stored as absolute paths alongside the
            ' load-balance entries.
            strImageDir = librarySettings.Item("ImageDirectory")
            cFolderInfo.Add(EkFunctions.TellaraMapPath(strImageDir), "AbsImageDirectory")
            strFileDir = librarySettings.Item("FileDirectory")
            cFolderInfo.Add(EkFunctions.TellaraMapPath(strFileDir), "AbsFileDirectory")
            subscribedUsers = New Collection
            subscribedGroups = New Collection

            ' ContentSubAssignments is a space-separated list. For each token, the characters from
            ' position 10 on are parsed as an Int64 id and wrapped in its own one-entry Collection
            ' keyed "ID". Example: a token of nine leading characters followed by 42 yields id 42.
            ' A doubled space produces an empty token, and an empty or non-numeric tail makes
            ' Convert.ToInt64 throw. A blank list leaves subscribedGroups as Nothing.
            If Len(Trim(Request.ContentSubAssignments)) Then
                ContentSubAssignmentsArray = Split(Trim(Request.ContentSubAssignments), " ")


                If ContentSubAssignmentsArray.Length > 0 Then
                    For i = 0 To ContentSubAssignmentsArray.Length - 1
                        subscribedUsers = New Collection()

                        subscribedUsers.Add(Convert.ToInt64(Mid(ContentSubAssignmentsArray(i), 10)), "ID")
                        subscribedGroups.Add(subscribedUsers)
                    Next

                End If
            Else
                subscribedGroups = Nothing
            End If
            ' subscribedUsers served only as a temporary holder for each one-entry collection.
            subscribedUsers = Nothing

            'BreakInheritance
            If (Request.SubscriptionProperties IsNot Nothing) AndAlso (Request.SubscriptionProperties.BreakInheritance = True) Then
                ' Subscription keys are added only when properties are supplied and inheritance is
                ' broken. With suppressNotification, the notification type is switched to
                ' suppressed and Nothing is stored for the subscriber list; otherwise the parsed
                ' list, or Nothing, is stored.
                If Request.suppressNotification Then
                    Request.SubscriptionProperties.NotificationType = EkEnumeration.SubscriptionPropertyNotificationTypes.SubscriptionSuppressed
                    cFolderInfo.Add(Request.SubscriptionProperties, "SubscriptionProperties")
                    cFolderInfo.Add(Nothing, "Subscriptions")
                Else
                    cFolderInfo.Add(Request.SubscriptionProperties, "SubscriptionProperties")
                    cFolderInfo.Add(subscribedGroups, "Subscriptions")
                End If
            End If

            cFolderInfo.Add((Request.XmlInherited), "XmlInherited")
            cFolderInfo.Add((Request.XmlConfiguration), "XmlConfiguration")

            ' PublishActive chooses one publish mode. "PublishPdfActive" or "PublishHtmlActive"
            ' turns that key on and the other off, an empty value turns both off, and any other
            ' non-empty value adds neither key.
            If Request.PublishActive <> "" Then
                If Request.PublishActive = "PublishPdfActive" Then
                    cFolderInfo.Add((True), "PublishPdfActive")
                    cFolderInfo.Add((False), "PublishHtmlActive")

                ElseIf Request.PublishActive = "PublishHtmlActive" Then
                    cFolderInfo.Add((False), "PublishPdfActive")
                    cFolderInfo.Add((True), "PublishHtmlActive")

                End If
            Else
                cFolderInfo.Add((False), "PublishPdfActive")
                cFolderInfo.Add((False), "PublishHtmlActive")

            End If
            cFolderInfo.Add(Request.FolderCfldAssignments, "folder_cfld_assignments")
            ' Domain settings are stored only for a domain folder with a non-empty production
            ' domain. One trailing slash is removed from each domain, and an empty or missing
            ' staging domain falls back to production. Example: production "host/" and staging
            ' Nothing give "host" for both keys.
            If Request.IsDomainFolder AndAlso Not (Request.DomainProduction Is Nothing) _
                AndAlso Request.DomainProduction.Length > 0 Then
                cFolderInfo.Add(True, "IsDomainFolder")
                strStaging = Request.DomainStaging
                strProduction = Request.DomainProduction
                If strStaging Is Nothing Then
                    strStaging = ""
                End If
                If strStaging.EndsWith("/") Then
                    strStaging = strStaging.Substring(0, strStaging.Length - 1)
                End If
                If strProduction.EndsWith("/") Then
                    strProduction = strProduction.Substring(0, strProduction.Length - 1)
                End If
                If strStaging = "" Then
                    strStaging = strProduction
                End If
                cFolderInfo.Add(strStaging, "DomainStaging")
                cFolderInfo.Add(strProduction, "DomainProduction")
            Else
                ' Otherwise only the flag is stored, and it can be True when no production domain
                ' was given.
                cFolderInfo.Add(Request.IsDomainFolder, "IsDomainFolder")
            End If
            cFolderInfo.Add(Request.TaxonomyInherited, "InheritTaxonomy")
            cFolderInfo.Add(Request.TaxonomyInheritedFrom, "InheritTaxonomyFrom")
            cFolderInfo.Add(Request.CategoryRequired, "CategoryRequired")
            cFolderInfo.Add(Request.TaxonomyIdList, "TaxonomyList")
            cFolderInfo.Add(Request.FlagInherited, "InheritFlag")
            cFolderInfo.Add(Request.FlagInheritedFrom, "InheritFlagFrom")
            cFolderInfo.Add(Request.FlagDefIdList, "FlagList")
            cFolderInfo.Add(Request.BreakInheritButton, "break_inherit_button")
            cFolderInfo.Add(Request.AliasRequired, "AliasRequired")
            cFolderInfo.Add(Request.AliasInherited, "InheritAlias")
            cFolderInfo.Add(Request.AliasInheritedFrom, "InheritAliasFrom")
            cFolderInfo.Add(Request.IscontentSearchable, "IscontentSearchable")
            cFolderInfo.Add(Request.IsContentSearchableInherited, "IsContentSearchableInherited")
            cFolderInfo.Add(Request.IsContentSearchableInheritedFrom, "IsContentSearchableInheritedFrom")
            cFolderInfo.Add(Request.DisplaySettings, "DisplaySettings")
            cFolderInfo.Add(Request.IsDisplaySettingsInherited, "IsDisplaySettingsInherited")
            cFolderInfo.Add(Request.DisplaySettingsInheritedFrom, "DisplaySettingsInheritedFrom")
            ' The FolderID entry read afterwards is not added by this method, so those lookups
            ' depend on the collection carrying it once the call returns.
            If (AddContentFolderv2_0(cFolderInfo) = False) Then

                ' Inheritance is broken as a separate step after creation, using the new folder id
                ' and the "folder" request type.
                If Request.BreakInheritButton Then
                    Dim additionalInfo As Collection = New Collection
                    additionalInfo.Add(cFolderInfo.Item("FolderID"), "ItemID")
                    additionalInfo.Add("folder", "RequestType")

                    DisableItemInheritancev2_0(additionalInfo)
                End If

                ' Written back so that the caller holding Request learns the new folder's id.
                Request.FolderId = cFolderInfo("FolderID")

            End If
        End If
    End Function

End Class
