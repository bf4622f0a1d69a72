' Provides EkContent operations for updating sub-menus, changing folder and content approval
' methods, checking for tasks, listing content due to expire, saving the site's language set and
' mapping end-date actions. Most public methods follow the same path: check the caller with
' IsAllowed or a role-membership test, build a new EkContentRW from m_RequestInfo, hand the work
' to it, and pass any exception to EkException.ThrowException. UpdateSubMenu packs the caller's
' object into a keyed Collection and raises OnBeforeUpdateSubMenu and OnAfterUpdateSubMenu around
' the write. SaveAllSystemLanguages runs before and after strategy passes around the language
' save. The end-date helpers turn raw values into CMSEndDateAction, falling back to
' ArchiveAndExpire.
#Region "Imports"

Imports Jallavik.Cms.Common
Imports Jallavik.Cms.DataIO
Imports Jallavik.Cms.Workarea.HelperFunctions
Imports Jallavik.Cms.Workarea
Imports Jallavik.Cms.Common.EkConstants
Imports Jallavik.Cms.Interfaces.Context
Imports Jallavik.Cms.Localization
#End Region

''' <summary>
''' EkContent class is used to work with the Jallavik CMS API
''' </summary>
Partial Public Class EkContent
    Implements Cms.DataIO.IPermission

    ''' <summary>
    ''' Updates a sub-menu from a keyed object and returns the EkContentRW result. The check refuses
    ''' the call only when all four grants are missing, so any single one is enough. The sibling
    ''' title check runs only when the title changes, compared without case: renaming "News" to
    ''' "NEWS" gives "news" on both sides, so the check is skipped. Otherwise the new title is
    ''' looked up among the children of the menu's parent menu.
    ''' </summary>
    Public Function UpdateSubMenu(ByVal MenuObj As Object) As Boolean
        Dim bRetVal As Boolean
        Dim ContentRW As DataIO.EkContentRW
        Dim scolMenu As New Collection
        Dim UserRW As New DataIO.EkUserRW(m_RequestInfo)
        Try
            ContentRW = New DataIO.EkContentRW(m_RequestInfo)
            If ((Not IsAllowed(CLng(MenuObj("FolderID")), 0, "Folder", "Collections", 0)) AndAlso (Not IsARoleMemberForFolder(EkEnumeration.CmsRoleIds.EditTasks, CLng(MenuObj("FolderID")), m_RequestInfo.CallerId)) AndAlso (Not IsARoleMember(EkEnumeration.CmsRoleIds.UpdateCollections, m_RequestInfo.CallerId))) AndAlso (Not IsARoleMember(EkEnumeration.CmsRoleIds.UpdateSMTPConfiguration, m_RequestInfo.CallerId)) Then
                Throw New Exception(GetMessage("com: user does not have permission"))
            End If
            If GetMenuDataByID(CLng(MenuObj("MenuID"))).Title.ToLower <> MenuObj("MenuTitle").ToString.ToLower Then
                If ContentRW.IsSubmenuTitleExists(ContentRW.GetParentMenu(CLng(MenuObj("MenuID"))), CStr(MenuObj("MenuTitle"))) Then
                    Throw New Exception(GetMessage("com: Menu Title Exists"))
                End If
            End If
            UserRW.GetUserByID(m_iCallerId)
            scolMenu = New Collection
            ' Each value goes through CLng or CStr, so a non-numeric ID fails the conversion here
            ' and ends in the Catch. UserID comes from the caller, never from MenuObj.
            scolMenu.Add(CLng(MenuObj("ID")), "ID")
            scolMenu.Add(CLng(MenuObj("MenuID")), "MenuID")
            scolMenu.Add(CLng(MenuObj("ItemID")), "ItemID")
            scolMenu.Add(CLng(MenuObj("MenuParentID")), "MenuParentID")
            scolMenu.Add(CLng(MenuObj("MenuAncestorID")), "MenuAncestorID")
            scolMenu.Add(CLng(MenuObj("FolderID")), "FolderID")
            scolMenu.Add(CStr(MenuObj("MenuTitle")), "MenuTitle")
            scolMenu.Add(CStr(MenuObj("MenuLink")), "MenuLink")
            scolMenu.Add(CStr(MenuObj("MenuTemplate")), "MenuTemplate")
            scolMenu.Add(CStr(MenuObj("MenuDescription")), "MenuDescription")
            scolMenu.Add(CLng(m_iCallerId), "UserID")
            scolMenu.Add(CStr(MenuObj("MenuImage")), "MenuImage")
            scolMenu.Add(CStr(MenuObj("ImageOverride")), "ImageOverride")
            ' The two association keys are optional, and the collection passed on carries them
            ' only when the caller supplied them.
            If EkFunctions.DoesKeyExist(MenuObj, "AssociatedFolderIdList") Then
                scolMenu.Add(CStr(MenuObj("AssociatedFolderIdList")), "AssociatedFolderIdList")
            End If
            If EkFunctions.DoesKeyExist(MenuObj, "AssociatedTemplates") Then
                scolMenu.Add(CStr(MenuObj("AssociatedTemplates")), "AssociatedTemplates")
            End If
            scolMenu.Add(CStr(MenuObj("ItemTarget")), "ItemTarget")
            ContentRW.GetMenuByID("", "", CLng(MenuObj("MenuID")), 0, 0, True)


            ' Id, ItemId and Target are set directly on the converted data before the
            ' before-event, so handlers see them and may change them.
            Dim menuData = ContentRW.ConvertCollectionToSubMenuData(scolMenu)
            menuData.Id = MenuObj("ID")
            menuData.ItemId = MenuObj("ItemID")
            menuData.Target = MenuObj("ItemTarget")
            OnBeforeUpdateSubMenu(menuData)
            'set attributes value to changed menudata values
            ContentRW.PopulateExistingCollectionFromSubMenuData(scolMenu, menuData)

            ' A Collection cannot replace an entry under an existing key; adding "ItemTarget"
            ' again without removing it would raise an error. Remove-then-add stores the handler's
            ' Target.
            scolMenu.Remove("ItemTarget")
            scolMenu.Add(menuData.Target, "ItemTarget")

            bRetVal = ContentRW.UpdateSubMenu(scolMenu)
            menuData = Nothing
            ' Reloads the stored menu after the write, so OnAfterUpdateSubMenu sees saved state,
            ' then reapplies ItemId and Target from scolMenu.
            menuData = ContentRW.ConvertCollectionToSubMenuData(GetMenuByID(CLng(scolMenu("ID")), False, True))
            menuData.ItemId = scolMenu("ItemID")
            menuData.Target = scolMenu("ItemTarget")
            OnAfterUpdateSubMenu(menuData)

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return bRetVal
    End Function

    ''' <summary>
    ''' Returns a one-entry Collection keyed "IsAllowed" holding the caller's "collections"
    ''' permission on the folder. Clearing tcol in Finally drops only the local reference; the
    ''' returned value already holds the collection.
    ''' </summary>
    Public Function MenuPermissions(ByVal FolderId As Object) As Collection
        Dim bIsAllowed As Boolean
        Dim tcol As New Collection
        MenuPermissions = Nothing
        Try
            bIsAllowed = IsAllowed(CLng(FolderId), 0, "Folder", "collections", 0)
            tcol.Add(bIsAllowed, "IsAllowed")
            MenuPermissions = tcol
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            tcol = Nothing
        End Try
    End Function

    ''' <summary>
    ''' The return value is set in Finally, so it is assigned whichever way the Try ends; it starts
    ''' as an empty string.
    ''' </summary>
    Public Function GetMenuAssociatedTemplates(ByVal submenuId As Long) As String
        Dim retval As String = ""
        Dim ContentRW As DataIO.EkContentRW

        Try
            ContentRW = New DataIO.EkContentRW(m_RequestInfo)
            retval = ContentRW.GetMenuAssociatedTemplates(submenuId)

        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            GetMenuAssociatedTemplates = retval
        End Try
    End Function

    ''' <summary>
    ''' Caller needs EditFolders on the folder or the EditTasks role for it. ApprovalMethod is cast
    ''' to Integer before it is passed on.
    ''' </summary>
    Public Function UpdateFolderApprovalMethod(ByVal cFolder As Collection) As Boolean
        Dim bRetVal As Boolean
        Dim folderId As Long
        Dim ScollectionRW As DataIO.EkContentRW
        Try
            folderId = CLng(cFolder("FolderID"))
            If ((Not IsAllowed(folderId, 0, "folder", "EditFolders", 0)) AndAlso (Not IsARoleMemberForFolder(EkEnumeration.CmsRoleIds.EditTasks, folderId, m_RequestInfo.CallerId))) Then
                Throw New Exception(GetMessage("com: user does not have permission"))
            End If

            ScollectionRW = New DataIO.EkContentRW(m_RequestInfo)
            bRetVal = ScollectionRW.UpdateFolderApprovalMethod(CType(cFolder("FolderID"), Long), CType(cFolder("ApprovalMethod"), Integer))

        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
        End Try
        Return bRetVal
    End Function

    ''' <summary>
    ''' Caller must pass the IsAdmin check or hold EditTasks on this content item.
    ''' </summary>
    Public Function UpdateContentApprovalMethod(ByVal cContent As Collection) As Boolean
        Dim bRetVal As Boolean
        Dim contentId As Long
        Dim ScollectionRW As DataIO.EkContentRW
        Try
            contentId = CLng(cContent("ContentID"))
            If ((Not IsAllowed(0, 0, "folder", "IsAdmin", 0)) AndAlso (Not IsARoleMemberForContent(EkEnumeration.CmsRoleIds.EditTasks, contentId, m_RequestInfo.CallerId))) Then
                Throw New Exception(GetMessage("com: user does not have permission"))
            End If

            ScollectionRW = New DataIO.EkContentRW(m_RequestInfo)
            bRetVal = ScollectionRW.UpdateContentApprovalMethod(CType(cContent("ContentID"), Long), CType(cContent("ApprovalMethod"), Integer))

        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
        End Try
        Return bRetVal
    End Function
    ''' <summary>
    ''' Returns True when GetTasks finds at least one task for the content, using -1 for its two
    ''' middle arguments and segment paging.
    ''' </summary>
    Public Function DoesTaskExistForContent(ByVal ContentID As Long) As Boolean
        Dim bRetVal As Boolean
        Dim colTasks As EkTasks
        Dim cTasks As EkTasks
        Dim cTask As New EkTask(m_RequestInfo)

        Try
            cTasks = New EkTasks(m_RequestInfo)
            colTasks = (cTask.GetTasks(ContentID, -1, -1, EkEnumeration.PagingTypes.segment))
            If colTasks.Count <> 0 Then
                bRetVal = True
            Else
                bRetVal = False
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally

        End Try
        Return bRetVal
    End Function

    ''' <summary>
    ''' Returns the content due to expire, filtered by cInfo. An anonymous caller gets Nothing,
    ''' because nothing is queried.
    ''' </summary>
    Public Function GetContentToExpire(ByVal cInfo As Collection) As Collection
        Dim ContentRW As DataIO.EkContentRW = Nothing
        Dim cEnds As Collection = Nothing
        Dim colExpire As New Collection
        Dim lFilterID As Long = 0
        Dim sFilterType As String = ""
        GetContentToExpire = Nothing

        Try
            If EkFunctions.DoesKeyExist(cInfo, "FilterType") Then
                sFilterType = CStr(cInfo("FilterType"))
            End If

            ' A non-empty FilterType counts as True. "user" and any other type read FilterID;
            ' "path" leaves lFilterID at 0, so it resolves below like an unfiltered call.
            If Len(sFilterType) Then
                Select Case LCase(sFilterType)

                    Case "user"
                        lFilterID = CLng(cInfo("FilterID"))


                    Case "path"
                        Dim iFolder As Long = CLng(cInfo("FilterID"))

                    Case Else
                        lFilterID = CLng(cInfo("FilterID"))
                End Select
            End If

            ContentRW = New DataIO.EkContentRW(m_RequestInfo)

            If m_iCallerId <> EkEnumeration.CmsUserIds.Anonymous Then


                ' Interval may be missing or empty; when present and not empty it must be numeric,
                ' or the call fails with a bad-parameter message.
                If (EkFunctions.DoesKeyExist(cInfo, "Interval")) AndAlso _
                   (cInfo("Interval") <> "") AndAlso _
                   (Not Jallavik.Cms.Common.EkFunctions.IsNumeric(cInfo("Interval"))) Then

                    Throw (New Exception(GetMessage("com: generic bad parameter value") & " Interval"))
                End If
                ' An unset filter means -1 for administrators and the caller's own ID for everyone
                ' else. For example, a non-admin caller 42 with no FilterType queries with 42.
                If IsAllowed(EkEnumeration.CmsUserIds.Administrator, 0, "users", "IsAdmin", 0) Then
                    If lFilterID = 0 Then
                        lFilterID = -1
                    End If
                Else
                    If lFilterID = 0 Then
                        lFilterID = m_iCallerId
                    End If
                End If

                cEnds = ContentRW.GetContentToExpire(lFilterID, cInfo)
            End If
            GetContentToExpire = cEnds
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            ContentRW = Nothing
            cEnds = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Hands the language ID straight to the data layer.
    ''' </summary>
    Public Sub CleanLanguageItems(ByVal languageId As Integer)
        Dim contentRW As DataIO.EkContentRW
        Try
            contentRW = New DataIO.EkContentRW(m_RequestInfo)
            contentRW.CleanLanguageItems(languageId)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Saves the comma-separated language IDs as the site's enabled set. Entries that
    ''' ReadIntegerValue yields as 0 or below are dropped, as are repeats: "5,0,5,-2,7" gives [5,
    ''' 7].
    ''' </summary>
    Public Function SaveAllSystemLanguages(ByVal colLang As String) As Boolean
        Dim bRetVal As Boolean = False
        Dim lDefaultLanguageId As Long
        Dim aLang As List(Of Integer) = New List(Of Integer)
        Dim aBlogMetaDataLang As Integer() = New Integer() {}

        Try
            Dim arrayItems As String() = Split(colLang, ",")
            Dim i As Integer

            If (Not (arrayItems Is Nothing)) Then
                For i = 0 To arrayItems.Count - 1
                    Dim newValue As String = arrayItems(i)
                    Dim nValue As Integer = EkFunctions.ReadIntegerValue(newValue, 0)
                    If (nValue > 0) Then
                        If (Not aLang.Contains(nValue)) Then
                            aLang.Add(nValue)
                        End If
                    End If
                Next
            End If

            ' Admin only. The empty-list check comes before the default language is added, so
            ' input with no positive IDs is refused even though the default would be kept.
            If ((Me.IsAllowed(0, 0, "users", "IsAdmin", 0)) = False) Then
                Throw New Exception(GetMessage("com: user does not have permission"))
            Else
                If aLang.Count = 0 Then
                    Throw New Exception("You can not delselect all languages for this site")
                End If

                'Disable change for default language
                lDefaultLanguageId = m_RequestInfo.DefaultContentLanguage
                ' The default content language is always part of the saved set, so it cannot be
                ' switched off here.
                If (Not aLang.Contains(lDefaultLanguageId)) Then
                    aLang.Add(lDefaultLanguageId)
                End If

                ' The newly enabled and newly disabled lists are taken against the currently
                ' enabled locales before the save writes aLang. The same two lists go to both
                ' strategy passes, which run on either side of the save.
                Dim enabledLangs = getEnabledSystemLocales()
                Dim newlyEnabledLangs = getNewlyEnabledList(aLang, enabledLangs)
                Dim newlyDisabledLangs = getNewlyDisabledList(aLang, enabledLangs)
                processBeforeStrategies(newlyEnabledLangs, newlyDisabledLangs)
                bRetVal = ContentRW.SaveAllSystemLanguages(aLang)
                processAfterStrategies(newlyEnabledLangs, newlyDisabledLangs)
                ContentRW.UpdateTaxonomyLanguageMapping()

                ' Finds which saved languages already have blog metadata and adds it for each one
                ' that lacks it.
                aBlogMetaDataLang = ContentRW.FindBlogMetaData(aLang)
                For i = 0 To aLang.Count - 1
                    If Not aBlogMetaDataLang.Contains(aLang(i)) Then
                        ContentRW.AddBlogMetaDataForLang(aLang(i))
                    End If
                Next

                Return bRetVal
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's collection for the content's add/view-language display.
    ''' </summary>
    Public Function DisplayAddViewLanguage(ByVal ContentId As Long) As Collection
        Dim output As Collection
        Dim ContentRW As DataIO.EkContentRW
        Try
            ContentRW = New DataIO.EkContentRW(m_RequestInfo)
            output = ContentRW.DisplayAddViewLanguage(ContentId)
        Catch ex As Exception
            ' Any failure is passed on to the exception handler, the same as the other calls.
            EkException.ThrowException(ex)
        Finally
        End Try
        Return output
    End Function


    ''' <summary>
    ''' Maps a raw value to an end-date action. 1, 2 and 3 stand for ArchiveAndExpire,
    ''' ArchiveAndDisplay and RefreshReport in the selection list below. A value that fails CLng, or
    ''' any unmatched number, gives ArchiveAndExpire, so this never throws.
    ''' </summary>
    Private Function pGetEndDateActionEnum(ByVal action As Object) As Jallavik.Cms.Common.EkEnumeration.CMSEndDateAction
        Dim enumItem As Jallavik.Cms.Common.EkEnumeration.CMSEndDateAction

        Try
            Dim intAction As Long

            intAction = CLng(action)
            If Len(intAction) = 0 Then
                enumItem = Common.EkEnumeration.CMSEndDateAction.ArchiveAndExpire
            Else
                If intAction = EkEnumeration.CMSEndDateAction.ArchiveAndDisplay Then
                    enumItem = Common.EkEnumeration.CMSEndDateAction.ArchiveAndDisplay

                ElseIf intAction = EkEnumeration.CMSEndDateAction.RefreshReport Then
                    enumItem = Common.EkEnumeration.CMSEndDateAction.RefreshReport

                ElseIf intAction = EkEnumeration.CMSEndDateAction.ArchiveAndExpire Then
                    enumItem = Common.EkEnumeration.CMSEndDateAction.ArchiveAndExpire

                Else
                    enumItem = Common.EkEnumeration.CMSEndDateAction.ArchiveAndExpire
                End If
            End If
        Catch
            enumItem = Common.EkEnumeration.CMSEndDateAction.ArchiveAndExpire
        End Try
        Return (enumItem)
    End Function

    ''' <summary>
    ''' Because the helper always yields one of the three actions, actionDisc always gets one of the
    ''' three labels. The Catch text is returned only if something else in the Try fails.
    ''' </summary>
    Public Function GetEndDateActionDiscription(ByVal EnumValue) As Object
        Dim output As Object
        Dim action As Long = 0
        Dim actionDisc As String = ""

        Try
            action = pGetEndDateActionEnum(EnumValue)
            If action = EkEnumeration.CMSEndDateAction.ArchiveAndExpire Then
                actionDisc = "Archive and expire"
            ElseIf action = EkEnumeration.CMSEndDateAction.ArchiveAndDisplay Then
                actionDisc = "Archive and Display"
            ElseIf action = EkEnumeration.CMSEndDateAction.RefreshReport Then
                actionDisc = "Add to Refresh Report"
            End If
            output = actionDisc
        Catch
            output = "Unkown Action"
        End Try
        Return output
    End Function

    ''' <summary>
    ''' Builds the ContentID/ContentStatus/UserID collection the data layer expects, with an empty
    ''' UserID. The object's MultiProcessed flag is copied onto the EkContentRW before the call.
    ''' </summary>
    Public Function SetContentState(ByVal cId As Long, ByVal cState As Object) As Boolean
        Dim bResult As Boolean
        Dim cCollection As New Collection
        Dim ScollectionRW As DataIO.EkContentRW
        Try
            ScollectionRW = New DataIO.EkContentRW(m_RequestInfo)
            cCollection.Add(cId, "ContentID")
            cCollection.Add(cState, "ContentStatus")
            cCollection.Add("", "UserID")
            ScollectionRW.MultiProcessed = MultiProcessed
            bResult = ScollectionRW.SetContentState(CType(cCollection, Collection), Nothing)
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            cCollection = Nothing
            bResult = True
        End Try
        Return bResult
    End Function
    ''' <summary>
    ''' Returns the end-date choices as a Collection. Its string keys "1" to "3" are separate from
    ''' positional indexes: aSelection("1") gives "Archive and Expire", while aSelection(1) by
    ''' position gives 3, the SelectionSize entry.
    ''' </summary>
    Public Function GetEndDateActionSelectionV4_7()
        Dim output As Object
        Dim aSelection As New Collection
        output = Nothing
        Try
            aSelection.Add(3, "SelectionSize")
            aSelection.Add("Archive and Expire", "1")
            aSelection.Add("Archive and Display", "2")
            aSelection.Add("Add to Refresh Report", "3")
            output = aSelection
            aSelection = Nothing
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return output
    End Function
    ''' <summary>
    ''' Moves approved content between a live type and its archived pair: Content and
    ''' Archive_Content, Forms and Archive_Forms, and asset and archive-asset types. The type is
    ''' rewritten only when the stored type is the opposite member of the pair.
    ''' </summary>
    Private Sub SetContentType(ByVal ContentID As Long, ByVal lType As Jallavik.Cms.Common.EkEnumeration.CMSContentType, Optional ByVal lEndDateAction As Long = EkEnumeration.CMSEndDateAction.ArchiveAndExpire)
        Dim ContentRW As DataIO.EkContentRW
        Dim tmpCol As Collection
        Try
            ContentRW = New DataIO.EkContentRW(m_RequestInfo)
            tmpCol = ContentRW.GetContentByID(ContentID, False, False, True)
            ' A non-zero Count converts to True, so an empty lookup result skips the block before
            ' ContentStatus is read. Only status "A" is changed.
            If tmpCol.Count AndAlso CStr(tmpCol("ContentStatus")) = "A" Then
                If lType = EkEnumeration.CMSContentType.Archive_Content Then
                    If tmpCol("ContentType") = EkEnumeration.CMSContentType.Content Then
                        tmpCol.Remove("ContentType")
                        tmpCol.Add(EkEnumeration.CMSContentType.Archive_Content, "ContentType")
                        ContentRW.UpdateContent(tmpCol)
                    End If
                ElseIf lType = EkEnumeration.CMSContentType.Content Then
                    If tmpCol("ContentType") = EkEnumeration.CMSContentType.Archive_Content Then
                        tmpCol.Remove("ContentType")
                        tmpCol.Add(EkEnumeration.CMSContentType.Content, "ContentType")
                        ContentRW.UpdateContent(tmpCol)
                    End If
                ElseIf lType = EkEnumeration.CMSContentType.Archive_Forms Then
                    If tmpCol("ContentType") = EkEnumeration.CMSContentType.Forms Then
                        tmpCol.Remove("ContentType")
                        tmpCol.Add(EkEnumeration.CMSContentType.Archive_Forms, "ContentType")
                        ContentRW.UpdateContent(tmpCol)
                    End If
                ElseIf lType = EkEnumeration.CMSContentType.Forms Then
                    If tmpCol("ContentType") = EkEnumeration.CMSContentType.Archive_Forms Then
                        tmpCol.Remove("ContentType")
                        tmpCol.Add(EkEnumeration.CMSContentType.Forms, "ContentType")
                        ContentRW.UpdateContent(tmpCol)
                    End If
                ElseIf IsArchiveAssetContentType(lType) Then
                    If IsAssetContentType(CLng(tmpCol("ContentType")), False) Then
                        tmpCol.Remove("ContentType")
                        tmpCol.Add(lType, "ContentType")
                        ContentRW.UpdateContent(tmpCol)
                    End If
                ElseIf IsAssetContentType(lType, False) Then
                    If IsArchiveAssetContentType(CLng(tmpCol("ContentType"))) Then
                        tmpCol.Remove("ContentType")
                        tmpCol.Add(lType, "ContentType")
                        ContentRW.UpdateContent(tmpCol)
                    End If
                End If
                ' History and the after-update event run for every approved item that reaches
                ' here, whether or not its type was changed.
                ContentRW.InsertIntoHistoryTbl(tmpCol)
                ContentRW.OnAfterUpdateContent(ContentRW.ConvertCollectionToContentData(tmpCol))

            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            ContentRW = Nothing
            tmpCol = Nothing
        End Try
    End Sub

End Class
