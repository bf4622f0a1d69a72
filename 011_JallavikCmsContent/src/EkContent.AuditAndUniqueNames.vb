#Region "Imports"

Imports Jallavik.Cms
Imports Jallavik.Cms.Commerce
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Common.EkConstants
Imports Jallavik.Cms.Content.EkUpdateStrategy
Imports Jallavik.Cms.ContentDnaOptimizerConstants
Imports Jallavik.Cms.DataIO
Imports Jallavik.Cms.DataIO.EkDataProvider
Imports Jallavik.Cms.Extensibility
Imports Jallavik.Cms.Framework.UI
Imports Jallavik.Cms.Framework.UI.Controls.ZenteTo
Imports Jallavik.Cms.Interfaces.Context
Imports Jallavik.Cms.Preserved.Framework.DataAnnotations
Imports Newtonsoft.Json
Imports HtmlAgilityPack
Imports System.Data.Common
Imports System.Runtime.CompilerServices

#End Region

Partial Public Class EkContent
    Implements IPermission

#Region "Members"

#Region "CheckIn Methods"

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    '''   Do the audit trail work for checkin/checkout
    ''' </summary>
    ''' <param name="ID" type="Int64">
    '''   <para>
    '''     content ID
    '''   </para>
    ''' </param>
    ''' <param name="EditCollection"></param>
    Private Function AuditCheckIn(ByVal ID As Int64, Optional ByRef EditCollection As Collection = Nothing) As Boolean
        Dim myContent As EkContentRW
        Dim TmpColl As Collection
        Dim ValColl As Collection

        Dim ContentHistoryValidationItem As Collection
        Dim ModuleData As New EkModuleRW(Me.m_RequestInfo)
        Dim cHistoryID As Int64
        Dim validationResult As Int64

        Try
            ' copy to content_history and return content history ID
            myContent = New EkContentRW(Me.m_RequestInfo)
            ' A collection the caller passes in is changed in place (Approvers is added,
            ' ContentHtml may be replaced). When none is passed, the fetched collection is
            ' handed back through the ByRef parameter.
            If Not (EditCollection Is Nothing) Then
                TmpColl = EditCollection
            Else
                TmpColl = myContent.GetEditContent(ID)
                EditCollection = TmpColl
            End If

            ' add to tmpcoll, approvers
            TmpColl.Add("", "Approvers")

            ' The Approvers key was just added. A caller collection that already holds that
            ' key makes Collection.Add throw, and the exception goes to the Catch below.
            If EkFunctions.DoesKeyExist(TmpColl, "AssetID") Then
                If (Not (IsNothing(TmpColl("AssetID"))) AndAlso TmpColl("AssetID") <> "") Then
                    ' clean asset info if content has been removed
                    If EkFunctions.DoesKeyExist(TmpColl, "ContentHtml") Then
                        ' Type 104 keeps its MediaText as the history HTML, and other asset
                        ' types store empty HTML. The key is removed and then added again
                        ' because a VB Collection item can't be reassigned by key.
                        If (TmpColl("ContentType") = 104) Then ' For ASM Content
                            TmpColl.Remove("ContentHtml")
                            TmpColl.Add(TmpColl("MediaText"), "ContentHtml")
                        Else
                            TmpColl.Remove("ContentHtml")
                            TmpColl.Add("", "ContentHtml")
                        End If
                    End If
                End If
            End If

            'need to re-wite the insert for metadata types to read the HTML data from the edit info
            If (Not (myContent.InsertIntoHistoryTbl(TmpColl))) Then
                ' saved but no history record, therefore use old method
                ValColl = ModuleData.GetEditFormValidations(ID, 0)
                ' This is the fallback path. Validations are attached to the newest history
                ' row for this ID, and when no row exists (ID 0) they are skipped.
                cHistoryID = ModuleData.GetMaxContentHistoryID(ID)
                If (cHistoryID > 0) Then
                    For Each ContentHistoryValidationItem In ValColl
                        validationResult = CLng(ModuleData.AddValidationToHistory(cHistoryID, ContentHistoryValidationItem))

                    Next
                End If
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally

            myContent = Nothing
        End Try
    End Function 'AuditCheckIn
#End Region

#Region "AddContent methods"

    ''' <summary>
    ''' Strips invalid characters from the content title.
    ''' Then appends/increments counter at end of value if necessary to resolve potential unique constraint violations.
    ''' Script limits title to 196 characters.
    ''' </summary>
    ''' <param name="FolderID"></param>
    ''' <returns>a unique CONTENT_TITLE value for the given folder</returns>
    ''' <remarks></remarks>
    Private Function pMakeContentTitleUnique(ByVal FolderID As Int64, ByVal ContentID As Int64, ByVal Title As String, Optional ByVal ContentType As EkEnumeration.CMSContentType = EkEnumeration.CMSContentType.Content) As String

        Dim TmpTitleBase As String
        Dim TmpTitle As String
        Dim parenStart As Integer
        Dim parenEnd As Integer
        Dim Counter As Int64

        ' Nothing or "" throws here. A whitespace-only title passes this check and is trimmed
        ' to "".
        If String.IsNullOrEmpty(Title) Then
            Throw New Exception("com: title required for update")
        End If
        Dim S As String = Trim(Title)

        TmpTitleBase = S
        If (Len(TmpTitleBase) > 196) Then
            TmpTitleBase = TmpTitleBase.Substring(0, 196)
        End If

        If S.Length <> 0 Then
            'while we don't like the (X) that is added to the end of title when there is a dupe, it's very important that
            'we respect it when we detect it now.  Otherwise we promote the start of a Title to look like a dupe and
            'eventually the intended (X) may end up at the tail end of the title in a wild goose chase!
            parenStart = S.IndexOf("(")
            If parenStart >= 0 Then
                parenEnd = S.IndexOf(")") - 1
                If parenEnd > parenStart Then
                    If EkFunctions.IsNumeric(S.Substring(parenStart + 1, parenEnd - parenStart)) Then
                        Counter = CLng(S.Substring(parenStart + 1, parenEnd - parenStart))
                        TmpTitleBase = TmpTitleBase.Substring(0, parenStart)
                    End If
                End If
            End If
        End If

        ' The trimmed, full-length title S is what gets validated, and its result is returned
        ' as is.
        TmpTitle = (New EkContentRW(Me.m_RequestInfo)).ValidateContentTitle(FolderID, ContentID, S, ContentType)

        Return (TmpTitle)

    End Function

    ''' <summary>
    ''' Strips invalid characters from the asset name.
    ''' Then appends/increments counter at end of value if necessary to resolve potential unique constraint violations.
    ''' </summary>
    ''' <param name="assetId">content ID</param>
    ''' <param name="FolderID">Target folder ID containing that Content</param>
    ''' <returns>True when a change is made</returns>
    ''' <remarks></remarks>
    Private Function pMakeAssetHandleUnique(ByVal FolderID As Int64, ByVal assetId As String) As Boolean
        Dim DB As EkContentRW

        Dim bIncrementNecessary As Boolean
        Dim Counter As Int64 = 1
        Dim AssertHandle As String
        Dim AssertHandleNoCount As String
        Dim parenStart As Integer
        Dim parenEnd As Integer
        Dim bHasBeenModified As Boolean = False
        Dim AssertHandlePostfix As String = ""

        Try
            pMakeAssetHandleUnique = False
            DB = New EkContentRW(Me.m_RequestInfo)
            AssertHandle = Trim(DB.GetAssetFileName(assetId))
            ' A missing or whitespace-only file name throws before any lookup.
            If (Len(AssertHandle) = 0) Then
                Throw New Exception("com: fileName Required")
            End If

            'find and extension if it exists
            If (AssertHandle.LastIndexOf(".") > 0) Then
                AssertHandlePostfix = AssertHandle.Substring(AssertHandle.LastIndexOf("."))
                AssertHandle = AssertHandle.Substring(0, AssertHandle.LastIndexOf("."))
            End If

            AssertHandleNoCount = AssertHandle


            If AssertHandle.Length <> 0 Then
                'while we don't like the (X) that is added to the end of file name when there is a dupe, it's very important that
                'we respect it when we detect it now.  Otherwise we promote the start of a file name to look like a dupe and
                'eventually the intended (X) may end up at the tail end of the file name in a wild goose chase!
                parenStart = AssertHandle.IndexOf("(")
                ' Only the first "(" and first ")" are used. For "photo(12)": parenStart=5,
                ' ")" is at 8, parenEnd=7, Substring(6,2)="12", Counter=12, base "photo". With
                ' "()" parenEnd equals parenStart, so the counter is not read.
                If parenStart >= 0 Then
                    parenEnd = AssertHandle.IndexOf(")") - 1
                    If parenEnd > parenStart Then
                        If EkFunctions.IsNumeric(AssertHandle.Substring(parenStart + 1, parenEnd - parenStart)) Then
                            Counter = CLng(AssertHandle.Substring(parenStart + 1, parenEnd - parenStart))
                            AssertHandleNoCount = AssertHandleNoCount.Substring(0, parenStart)
                        End If
                    End If
                End If
            End If

            ' The first check uses the name unchanged. Each clash raises Counter and rebuilds
            ' the name as base(Counter)+extension. If "photo.jpg" is taken, the next try is
            ' "photo(2).jpg". If "photo(3).jpg" is taken, the next try is "photo(4).jpg".
            Do
                bIncrementNecessary = DB.DoesContentHandleExistinFolder(FolderID, AssertHandle & AssertHandlePostfix, assetId)
                If bIncrementNecessary = False Then
                    Exit Do
                End If
                bHasBeenModified = True
                Counter += 1
                AssertHandle = AssertHandleNoCount & "(" & Counter.ToString & ")"
            Loop While bIncrementNecessary

            ' The asset is written only when a different name was chosen.
            If bHasBeenModified = True Then
                DB.UpdateAssetHandle(assetId, AssertHandle & AssertHandlePostfix)
                pMakeAssetHandleUnique = True
            End If

        Catch ex As Exception
            EkException.ThrowException(ex)
            Return False
        Finally
            DB = Nothing
        End Try
    End Function

#End Region

#End Region


    Public Function UpdateContentDate(contentData As ContentData) As Boolean

        Try

            ' Declared As Object, this call is late-bound and resolved at runtime. Any
            ' failure, including a Nothing contentData, returns False instead of throwing.
            Dim contentRW As Object = New EkContentRW(m_RequestInfo)
            contentRW.UpdateContentDates(contentData.Id, contentData.DateCreated, contentData.DateModified, contentData.LanguageId)
            Return True

        Catch ex As Exception
            Return False
        End Try


    End Function

End Class 'EkContent
