Option Explicit On


Imports Microsoft.VisualBasic
Imports System
Imports System.Collections.Generic
Imports System.Reflection
Imports System.Security
Imports System.Web.HttpContext
Imports System.Xml.XPath

Imports HtmlAgilityPack

Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Common.Calendar
Imports Jallavik.Cms.Common.EkConstants
Imports Jallavik.Cms.Common.EkEnumeration
Imports Jallavik.Cms.Content.EkContentMerged
Imports Jallavik.Cms.Interfaces.Context
Imports Jallavik.Cms.Workarea
Imports Jallavik.Cms.Site
Imports Jallavik.Cms.Localization
Imports Jallavik.Cms.Search
Imports Jallavik.Cms.Search.Lucene2
Imports Jallavik.Cms.Security.EkSecurity

Imports Jallavik.Cms.BusinessObjects.PriceList
Imports Jallavik.Cms.Application

Partial Public Class EkContent
    Implements Jallavik.Cms.DataIO.IPermission

    ''' <summary>
    ''' Writes one user's or group's permissions on a content item or a folder. It first copies the
    ''' caller's loose input into cPerms, a collection with a fixed set of keys, forcing flags to 0
    ''' where a gate flag is off. It then reloads the item to check inheritance and sends cPerms to
    ''' the data layer between the before and after permission events. It returns True on success,
    ''' and any failure, including a denied caller, goes through EkException.ThrowException.
    ''' </summary>
    Function UpdateItemPermissionv2_0(ByVal cPermission As Collection) As Boolean
        Dim cPerms As New Collection
        Dim oReq As Jallavik.Cms.DataIO.EkContentRW
        Dim cItem As New Collection
        Dim sItemType As String
        Dim lItemId As Long
        Dim bAllowed As Boolean = False

        Try
            ' A numeric ContentID above 0 selects the content branch; ContentID 0 or a non-numeric
            ' value falls to the folder branch and uses FolderID. The ContentID key must be
            ' present, since indexing a Collection by a missing key throws.
            If EkFunctions.IsNumeric(cPermission("ContentID")) AndAlso Convert.ToInt64(cPermission("ContentID").ToString()) > 0 Then
                sItemType = "content"
                lItemId = CLng(cPermission("ContentID"))
                ' The unused id key is added as an empty string, so the data layer always receives
                ' both FolderId and ContentId.
                cPerms.Add("", "FolderId")
                cPerms.Add(cPermission("ContentID"), "ContentId")
                ' Site admins pass on every item; anyone else needs the AdminFolderUsers role on
                ' this particular content item for the calling user.
                bAllowed = IsAllowed(0, 0, "users", "IsAdmin", 0) OrElse IsARoleMemberForContent(EkEnumeration.CmsRoleIds.AdminFolderUsers, lItemId, m_RequestInfo.CallerId, False)
            Else
                sItemType = "folder"
                lItemId = CLng(cPermission("FolderID"))
                cPerms.Add(cPermission("FolderID"), "FolderId")
                cPerms.Add("", "ContentId")
                bAllowed = IsAllowed(0, 0, "users", "IsAdmin", 0) OrElse IsARoleMemberForFolder(EkEnumeration.CmsRoleIds.AdminFolderUsers, lItemId, m_RequestInfo.CallerId, False)
            End If

            If (Not bAllowed) Then
                Throw New Exception(GetMessage("com: user does not have permission"))
            End If

            ' From here on, every flag key listed must exist in cPermission, because each one is
            ' read without a DoesKeyExist check.
            cPerms.Add(cPermission("UserID"), "UserID")
            cPerms.Add(cPermission("UserGroupID"), "UserGroupID")
            cPerms.Add(CLng(cPermission("ReadOnly")), "ReadOnly")
            cPerms.Add(CLng(cPermission("TransverseFolder")), "TransverseFolder")

            ' ReadOnly gates the content and folder flags: when it is 0, all nine flags are stored
            ' as 0 whatever the input holds. For example, ReadOnly=0 with Edit=1 is stored as
            ' Edit=0.
            If CBool(cPerms("ReadOnly")) Then
                cPerms.Add(CLng(cPermission("Add")), "Add")
                cPerms.Add(CLng(cPermission("Edit")), "Edit")
                cPerms.Add(CLng(cPermission("Delete")), "Delete")
                cPerms.Add(CLng(cPermission("Restore")), "Restore")
                cPerms.Add(CLng(cPermission("AddFolders")), "AddFolders")
                cPerms.Add(CLng(cPermission("EditFolders")), "EditFolders")
                cPerms.Add(CLng(cPermission("DeleteFolders")), "DeleteFolders")
                cPerms.Add(CLng(cPermission("EditApprovals")), "EditApprovals")
                cPerms.Add(CLng(cPermission("Collections")), "Collections")
            Else
                cPerms.Add(0, "Add")
                cPerms.Add(0, "Edit")
                cPerms.Add(0, "Delete")
                cPerms.Add(0, "Restore")
                cPerms.Add(0, "AddFolders")
                cPerms.Add(0, "EditFolders")
                cPerms.Add(0, "DeleteFolders")
                cPerms.Add(0, "EditApprovals")
                cPerms.Add(0, "Collections")
            End If

            ' ReadOnlyLib is copied as given, not through CLng, and then gates the four library
            ' flags the same way ReadOnly gates the flags above.
            cPerms.Add(cPermission("ReadOnlyLib"), "ReadOnlyLib")
            If CBool(cPerms("ReadOnlyLib")) Then
                cPerms.Add(CLng(cPermission("AddToHyperlinkLib")), "AddToHyperlinkLib")
                cPerms.Add(CLng(cPermission("AddToImageLib")), "AddToImageLib")
                cPerms.Add(CLng(cPermission("AddToFileLib")), "AddToFileLib")
                ' A non-numeric OverwriteLib value, such as an empty string, is stored as 0
                ' instead of failing in CLng.
                If EkFunctions.IsNumeric(cPermission("OverwriteLib")) Then
                    cPerms.Add(CLng(cPermission("OverwriteLib")), "OverwriteLib")
                Else
                    cPerms.Add(0, "OverwriteLib")
                End If
            Else
                cPerms.Add(0, "AddToHyperlinkLib")
                cPerms.Add(0, "AddToImageLib")
                cPerms.Add(0, "AddToFileLib")
                cPerms.Add(0, "OverwriteLib")
            End If

            ' The item is reloaded so its current inheritance state is known before anything is
            ' written.
            oReq = New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)
            If sItemType = "folder" Then
                cItem = oReq.GetFolderInfov2_0(lItemId, True, False, False)
            Else
                cItem = oReq.GetContentByID(lItemId, False, False, True)
            End If

            ' An item that still inherits permissions cannot take explicit ones. Inheritance is
            ' broken first only when the caller supplies an IsInherited key with a false value;
            ' otherwise the update is refused. The Count check short-circuits, so a missing item
            ' reaches the not-found check below.
            If cItem.Count > 0 AndAlso CBool(cItem("Inherited")) Then
                If EkFunctions.DoesKeyExist(cPermission, "IsInherited") AndAlso Not cPermission("IsInherited") Then
                    oReq.DisableItemInheritancev2_0(lItemId, sItemType)
                Else
                    Throw New Exception(GetMessage("com: permissions cannot be updated"))
                End If
            End If

            ' An empty collection from the reload means the item was not found.
            If (cItem.Count = 0) Then
                Throw New Exception(GetMessage("com: does not have updatable permission"))
            End If

            ' ReadOnly is stored as a Long, so 0 compares equal to False. Whenever read access is
            ' 0, cPerms goes to DeleteItemApprovalv2_0 before the permission write.
            If cPerms("ReadOnly") = False Then
                DeleteItemApprovalv2_0(cPerms)
            End If

            ' The write sits between the before and after hooks in this order, so both hooks see
            ' the same normalized cPerms.
            oReq.OnBeforeUpdatePermission(cPerms)
            oReq.UpdateItemPermissionv2_0(cPerms)
            oReq.OnAfterUpdatePermission(cPerms)
            UpdateItemPermissionv2_0 = True

        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        Finally
            ' The locals are released whether the update succeeded or threw.
            oReq = Nothing
            cPerms = Nothing
            cItem = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Collects the filter values for the site activity report and passes them to the data layer.
    ''' StartDate is the only required key; each other key keeps its empty or false default when
    ''' absent.
    ''' </summary>
    Function GetSiteActivityReport(ByVal ReportObj As Collection) As Collection
        Dim sStartDate As String = ""
        Dim sEndDate As String = ""
        Dim sFolderId As String = ""
        Dim sContentType As String = ""
        Dim bSubFolders As Boolean = False
        Dim sExUserIds As String = ""
        Dim bExAllUsers As Boolean = False
        Dim lRootFolder As Long = 0

        GetSiteActivityReport = Nothing

        Try
            ' StartDate is checked up front, before any other key is read.
            If (Not EkFunctions.DoesKeyExist(ReportObj, "StartDate")) Then
                Throw New Exception(GetMessage("com: generic missing parameter"))
            End If
            If EkFunctions.DoesKeyExist(ReportObj, "ExAllUsers") Then
                ' The value goes through CStr before CBool, so strings such as "True", "False" or
                ' "1" are accepted.
                bExAllUsers = CBool(CStr(ReportObj("ExAllUsers")))
            End If
            If EkFunctions.DoesKeyExist(ReportObj, "ExUserIds") Then
                ' ExAllUsers replaces the id list with the marker "TellaraAll", but only when an
                ' ExUserIds key is also present. Without that key, sExUserIds stays empty even if
                ' ExAllUsers is true.
                If bExAllUsers Then
                    sExUserIds = "TellaraAll"
                Else
                    sExUserIds = CStr(ReportObj("ExUserIds"))
                End If
            End If
            If EkFunctions.DoesKeyExist(ReportObj, "StartDate") Then
                sStartDate = CStr(ReportObj("StartDate"))
            End If
            If EkFunctions.DoesKeyExist(ReportObj, "EndDate") Then
                sEndDate = CStr(ReportObj("EndDate"))
            End If
            If EkFunctions.DoesKeyExist(ReportObj, "FolderId") Then
                sFolderId = CStr(ReportObj("FolderId"))
            End If
            If EkFunctions.DoesKeyExist(ReportObj, "RootFolder") Then
                lRootFolder = CLng(ReportObj("RootFolder"))
            End If
            If EkFunctions.DoesKeyExist(ReportObj, "ContentType") Then
                sContentType = CStr(ReportObj("ContentType"))
            End If
            If EkFunctions.DoesKeyExist(ReportObj, "SubFolders") Then
                bSubFolders = CBool(ReportObj("SubFolders"))
            End If

            GetSiteActivityReport = New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo).GetSiteActivityReport(sStartDate, sEndDate, sFolderId, bSubFolders, sContentType, sExUserIds, lRootFolder)

        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        End Try

    End Function
    ''' <summary>
    ''' Convenience overload that runs the paged report with Nothing as the paging info.
    ''' </summary>
    Function GetContentReportv2_0(ByVal ReportObj As Collection) As Collection
        Dim oPaging As Jallavik.Cms.PagingInfo = Nothing
        Dim cReport As New Collection

        Try
            cReport = GetContentReportv2_0(ReportObj, oPaging)
        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        End Try

        Return cReport
    End Function
    ''' <summary>
    ''' Builds a content report. It checks access and the required keys, fetches rows from the data
    ''' layer, and for expired reports keeps only rows already past their end date. It then prunes
    ''' rows by status through pCheckGoLive and pCheckEndDate, and non-admins receive only rows
    ''' whose UserID is their own.
    ''' </summary>
    Function GetContentReportv2_0(ByVal ReportObj As Collection, ByVal pagingInfo As Jallavik.Cms.PagingInfo) As Collection
        Dim lFilterId As Long
        Dim iContentType As Integer
        Dim cReport As Collection
        Dim oReq As Jallavik.Cms.DataIO.EkContentRW
        Dim cUserReport As Collection
        Dim cItem As Collection
        Dim cTemp As Collection
        Dim i As Integer
        Dim bIsAdmin As Boolean
        Dim sStateWanted As String
        Dim sFilterType As String
        Dim sOrderBy As String
        Dim bHasContentType As Boolean = False

        GetContentReportv2_0 = Nothing

        Try
            bIsAdmin = IsAllowed(0, 0, "users", "IsAdmin", 0)
            ' Admins and logged-in users may run the report; anyone else is refused.
            If Not bIsAdmin AndAlso Not IsAllowed(0, 0, "users", "IsLoggedIn", 0) Then
                Throw New Exception(GetMessage("com: user does not have permission"))
            End If

            ' These tests use Or rather than OrElse, so all four keys are checked, and any one
            ' missing key raises the missing-parameter error.
            If Not EkFunctions.DoesKeyExist(ReportObj, "StateWanted") Or Not EkFunctions.DoesKeyExist(ReportObj, "FilterType") Or Not EkFunctions.DoesKeyExist(ReportObj, "FilterID") Or Not EkFunctions.DoesKeyExist(ReportObj, "OrderBy") Then
                Throw New Exception(GetMessage("com: generic missing parameter"))
            End If

            oReq = New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)

            If Not EkFunctions.IsNumeric(ReportObj("FilterID")) Then
                Throw New Exception(GetMessage("com: generic bad parameter value"))
            End If

            sStateWanted = CStr(ReportObj("StateWanted"))
            sFilterType = CStr(ReportObj("FilterType"))
            lFilterId = CLng(ReportObj("FilterID"))
            sOrderBy = CStr(ReportObj("OrderBy"))
            If EkFunctions.DoesKeyExist(ReportObj, "ContentType") Then
                ' When ContentType is absent, iContentType stays 0 and bHasContentType tells the
                ' data layer not to filter on it.
                iContentType = CInt(CLng(ReportObj("ContentType")))
                bHasContentType = True
            End If

            cReport = oReq.GetContentReportsInfo(sOrderBy, sStateWanted, sFilterType, lFilterId, pagingInfo, CType(iContentType, EkEnumeration.CMSContentType), bHasContentType)

            ' For expired reports, a row survives only when it has an EndDate strictly earlier
            ' than the current UTC time. For example, an EndDate of yesterday gives Compare(now,
            ' yesterday) > 0 and the row is kept, while an empty EndDate is dropped.
            If LCase(sStateWanted) = "expiredcontent" Then
                cTemp = New Collection
                For Each cItem In cReport
                    If Len(cItem("EndDate")) <> 0 AndAlso DateTime.Compare(DateTime.UtcNow, EkFunctions.ReadDbDate(cItem("EndDate"))) > 0 Then
                        cTemp.Add(cItem)
                    End If
                Next
                cReport = Nothing
                cReport = cTemp
                cTemp = Nothing
            End If

            If cReport.Count <> 0 Then
                ' The loop walks backward so that Remove(i) shifts only rows it has already
                ' visited.
                For i = cReport.Count To 1 Step -1
                    Dim cRow As New Collection
                    cRow = CType(cReport(i), Collection)
                    ' A row is examined only when pCheckGoLive returns nonzero and its status is
                    ' "P", or "D" in a pending or expired report. The non-short-circuit Or and And
                    ' mean every comparison is evaluated.
                    If (cRow("ContentStatus") = "P" Or (cRow("ContentStatus") = "D" And (LCase(sStateWanted) = "pendingcontent" Or LCase(sStateWanted) = "expiredcontent"))) AndAlso pCheckGoLive(CStr(cRow("ContentStatus")), CLng(cRow("ContentID")), cRow("GoLive")) <> 0 Then
                        ' Matching "D" rows are always dropped. Matching "P" rows are dropped too,
                        ' except in expired reports, where they are rechecked against the stored
                        ' item.
                        If cRow("ContentStatus") = "D" Then
                            cReport.Remove(i)
                        ElseIf LCase(sStateWanted) = "expiredcontent" Then
                            ' The item is re-read, and the row is kept only when pCheckEndDate on
                            ' the stored values returns nonzero.
                            cTemp = oReq.GetContentByID(CLng(cRow("ContentID")), False, False, True)
                            If pCheckEndDate(CStr(cTemp("ContentStatus")), CLng(cTemp("ContentID")), cTemp("EndDate")) = 0 Then
                                cReport.Remove(i)
                            Else
                                ' Collection items cannot be assigned in place, so the title is
                                ' removed and re-added. This moves it to the end of the row's key
                                ' order.
                                cReport(i).Remove("ContentTitle")
                                cReport(i).Add(cTemp("ContentTitle"), "ContentTitle")
                            End If
                            cTemp = Nothing
                        Else
                            cReport.Remove(i)
                        End If
                    End If
                Next

                ' Admins receive every remaining row; other callers receive a new collection
                ' holding only rows whose UserID equals m_iCallerId.
                If bIsAdmin Then
                    GetContentReportv2_0 = cReport
                Else
                    cUserReport = New Collection
                    For i = 1 To cReport.Count
                        If CLng(CType(cReport(i), Collection)("UserID")) = m_iCallerId Then
                            cUserReport.Add(cReport(i))
                        End If
                    Next
                    GetContentReportv2_0 = cUserReport
                End If
            Else
                ' An empty report is returned as is, so the per-user filter is skipped.
                GetContentReportv2_0 = cReport
            End If

        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        Finally
            cReport = Nothing
            oReq = Nothing
            cUserReport = Nothing
            cItem = Nothing
            cTemp = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Pass-through to the data layer; cOptions is passed ByRef and forwarded unchanged.
    ''' </summary>
    Function GetSearchPhraseReport(ByRef cOptions As Collection) As Collection
        GetSearchPhraseReport = Nothing

        Try
            GetSearchPhraseReport = New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo).GetSearchPhraseReport(cOptions)
        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        End Try

    End Function
    ''' <summary>
    ''' Admin-only listing. The result must carry an EndDateAction key, whose text description is
    ''' added under the key "EndDateActionDiscription".
    ''' </summary>
    Function GetAllContentInfov2_0(ByVal OrderBy As String) As Collection
        Dim cContent As Collection

        GetAllContentInfov2_0 = Nothing

        Try
            Dim sEndDateAction As String
            If (Not IsAllowed(0, 0, "users", "IsAdmin", 0)) Then
                Throw New Exception(GetMessage("com: user does not have permission"))
            End If

            cContent = New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo).GetAllContentInfo(OrderBy)
            sEndDateAction = CStr(GetEndDateActionDiscription(cContent("EndDateAction")))
            cContent.Add(sEndDateAction, "EndDateActionDiscription")
            GetAllContentInfov2_0 = cContent

        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        Finally
            cContent = Nothing
        End Try

    End Function

#Region "GetApprovalStatus"

    ''' <summary>
    ''' Returns the stored approval state without any permission check; the v2_0 form below adds
    ''' one.
    ''' </summary>
    Function GetApprovalState(ByVal cId As Long) As Collection
        Dim oReq As Jallavik.Cms.DataIO.EkContentRW

        Try
            oReq = New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)
            Return oReq.GetApprovalState(cId)
        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
            ' Nothing is returned only if ThrowException returns instead of throwing.
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' The caller needs ReadOnly permission on content ID before the computed approval state is
    ''' built.
    ''' </summary>
    Function GetApprovalStatev2_0(ByVal ID As Long) As Collection
        Dim reqApproval As Collection

        Try
            If (Not (IsAllowed(ID, 0, "content", "ReadOnly", 0))) Then
                Throw New Exception(GetMessage("com: user does not have permission"))
            End If

            reqApproval = pGetApprovalState(ID)

            Return reqApproval
        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Describes where an item stands in its approval chain. The chain comes from GetItemApprovals
    ''' as a 1-based list and the stored state from GetApprovalState. The result always carries the
    ''' keys ApprovalChainSizes, ChainIndex, ApprovedIDs, CurrentApprover, CurrentApproverType,
    ''' NextApprover and NextApproverType.
    ''' </summary>
    Private Function pGetApprovalState(ByVal ID As Long) As Collection
        Dim apa As Collection
        Dim reqApproval As Jallavik.Cms.DataIO.EkContentRW
        Dim iter As Collection
        Dim rslt As Collection
        Dim message As String
        Dim uss As Long
        Dim chainid As Long
        Dim apv_i As Collection

        apa = New Collection
        pGetApprovalState = Nothing

        Try
            reqApproval = New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)
            iter = reqApproval.GetItemApprovals(ID, "Content")
            uss = iter.Count
            apa.Add(uss, "ApprovalChainSizes")

            ' With no chain, every approver field is empty and ChainIndex is 0.
            If (uss = 0) Then
                apa.Add("", "NextApprover")
                apa.Add("", "NextApproverType")
                apa.Add("", "CurrentApprover")
                apa.Add("", "CurrentApproverType")
                apa.Add(0, "ChainIndex")
                apa.Add("", "ApprovedIDs")
            Else
                rslt = reqApproval.GetApprovalState(ID)
                ' With a chain but no stored state, ChainIndex is reported as 0, the first entry
                ' is the current approver and the second entry, if any, is the next one.
                If (0 = rslt.Count) Then

                    apa.Add(0, "ChainIndex")
                    apa.Add("", "ApprovedIDs")
                    apv_i = CType(iter(1), Collection)
                    ' An entry with a non-empty UserGroupID is reported as a group by that id;
                    ' otherwise it is reported as a user by UserID.
                    If (CType(apv_i("UserGroupID"), String).Length = 0) Then
                        apa.Add(CType(apv_i("UserID"), Long), "CurrentApprover")
                        apa.Add("User", "CurrentApproverType")
                    Else
                        apa.Add(CType(apv_i("UserGroupID"), Long), "CurrentApprover")
                        apa.Add("UserGroup", "CurrentApproverType")
                    End If
                    apv_i = Nothing

                    If (iter.Count > 1) Then
                        apv_i = CType(iter(2), Collection)
                        If (CType(apv_i("UserGroupID"), String).Length = 0) Then
                            apa.Add(CType(apv_i("UserID"), Long), "NextApprover")
                            apa.Add("User", "NextApproverType")
                        Else
                            apa.Add(CType(apv_i("UserGroupID"), Long), "NextApprover")
                            apa.Add("UserGroup", "NextApproverType")
                        End If
                    Else
                        apa.Add("", "NextApprover")
                        apa.Add("", "NextApproverType")
                    End If

                Else
                    ' With a stored state, ChainIndex points at the current entry. For example, in
                    ' a chain of 3, index 2 makes entry 2 current and entry 3 next; index 3 leaves
                    ' next empty; index 4 fails the length check below.
                    chainid = CType(rslt("ChainIndex"), Long)

                    apa.Add(rslt("ApprovedIDs"), "ApprovedIDs")
                    apa.Add(chainid, "ChainIndex")

                    If (chainid > uss) Then
                        message = "com: approval chain wrong length; ID: " & ID & "; chain_size: " & uss
                        Throw New Exception(message)
                    End If

                    ' if chain is ok, get current approver type and ID
                    apv_i = CType(iter(chainid), Collection)
                    If (CType(apv_i("UserGroupID"), String).Length = 0) Then
                        apa.Add(CType(apv_i("UserID"), Long), "CurrentApprover")
                        apa.Add("User", "CurrentApproverType")
                    Else
                        apa.Add(CType(apv_i("UserGroupID"), Long), "CurrentApprover")
                        apa.Add("UserGroup", "CurrentApproverType")
                    End If
                    apv_i = Nothing

                    ' The last entry in the chain has no next approver.
                    If (chainid = uss) Then
                        apa.Add("", "NextApprover")
                        apa.Add("", "NextApproverType")
                    Else
                        apv_i = CType(iter(chainid + 1), Collection)
                        If (CType(apv_i("UserGroupID"), String).Length = 0) Then
                            apa.Add(CType(apv_i("UserID"), Long), "NextApprover")
                            apa.Add("User", "NextApproverType")
                        Else
                            apa.Add(CType(apv_i("UserGroupID"), Long), "NextApprover")
                            apa.Add("UserGroup", "NextApproverType")
                        End If
                    End If
                End If
            End If

            ' The result is assigned before the Finally block runs, so clearing apa there does not
            ' clear the returned collection.
            pGetApprovalState = apa

        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        Finally
            reqApproval = Nothing
            apa = Nothing
            iter = Nothing
            rslt = Nothing
            apv_i = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Requires ReadOnly permission on content ID and then returns what
    ''' pGetCurrentApprovalInfoByIDv1_1 builds.
    ''' </summary>
    Function GetCurrentApprovalInfoByIDv1_1(ByVal ID As Long) As Collection
        Dim reqApproval As Collection

        reqApproval = New Collection
        GetCurrentApprovalInfoByIDv1_1 = Nothing

        Try
            If (Not (IsAllowed(ID, 0, "content", "ReadOnly", 0))) Then
                Throw New Exception(GetMessage("com: user does not have permission"))
            Else
                reqApproval = pGetCurrentApprovalInfoByIDv1_1(ID)
                GetCurrentApprovalInfoByIDv1_1 = reqApproval
            End If

        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        Finally
            reqApproval = Nothing
        End Try

    End Function

#End Region
End Class
