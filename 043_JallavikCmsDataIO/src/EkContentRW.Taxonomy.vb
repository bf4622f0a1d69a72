' Adds library items as content records, rewrites their summary fields and metadata, and runs
' searches over custom metadata properties. AddLibraryItemContent turns a library collection into
' the form-variable collection that AddContentv2_0 expects, then writes the new content ID back
' into the caller's collection. The metadata path reshapes each metadata entry into a keyed
' collection before handing the list to UpdateContentMetadata. The search path builds a grouped
' SQL count over content and metadata tables, chosen by preview mode, and keeps only items that
' satisfied every criterion. FindContentIDsByCustomSearchProperties flattens those hits into a
' comma-separated ID list.
Imports Jallavik.Cms.Common.EkConstants
Imports Jallavik.Cms.Common
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Xml
Imports Jallavik.Cms.DataIO.LibraryData
Imports Jallavik.Cms.Framework.Search
Imports Jallavik.Cms.Content.Search
Imports Jallavik.Cms.SearchIndexEvent
Imports Jallavik.ASM.AssetManager
Imports Jallavik.ASM.Documents
Imports Jallavik.Cms.Core.Asset.Preview
Imports Jallavik.Cms.Interfaces.Context

Partial Public Class EkContentRW
    Inherits EkModuleRW

#Region "Member Variables"

    ''' <summary>
    ''' SQL text appended directly after the content table name in the FROM clause of the
    ''' custom-property search; when it is Nothing the concatenation adds nothing.
    ''' </summary>
    Private m_strTableHint As String

#End Region


#Region "Add Library items"
    Public Function AddLibraryItemContent(ByVal LibObj As Collection) As Int64

        Dim ParentFolderInfo As Collection
        Dim FormVars As Collection
        Dim ContentID As Int64

        Try
            'get the parent folder's info
            ParentFolderInfo = GetFolderInfov2_0(CType(LibObj("ParentID"), Int64), False, False, False)

            'create
            FormVars = New Collection
            ' A caller-supplied ContentID is passed on only when it is present, non-empty and
            ' numeric; otherwise 0 is sent.
            If (EkFunctions.DoesKeyExist(LibObj, "ContentID") AndAlso (LibObj("ContentID").ToString.Length > 0) AndAlso (EkFunctions.IsNumeric(LibObj("ContentID").ToString))) Then
                FormVars.Add(LibObj("ContentID"), "ContentID")
            Else
                FormVars.Add(0, "ContentID")
            End If
            ' The content type is fixed at 7 for every library item added here.
            FormVars.Add(7, "ContentType")
            FormVars.Add(LibObj("LibraryTitle"), "ContentTitle")
            FormVars.Add(LibObj("EditorFname"), "EditorFname")
            FormVars.Add(LibObj("EditorLname"), "EditorLname")
            FormVars.Add("", "Comment")
            FormVars.Add(LibObj("ParentID"), "FolderID")
            ' GoLive and EndDate are added as Nothing, so the new item gets no scheduling dates
            ' from this path.
            FormVars.Add(Nothing, "GoLive")
            FormVars.Add(Nothing, "EndDate")

            'if the parent folder's info is available and the parent folder inherits
            'then store the ancestor folder id else store the parent folder's id.
            If (Not (ParentFolderInfo Is Nothing)) AndAlso (ParentFolderInfo.Count > 0) AndAlso CType(ParentFolderInfo("Inherited"), Boolean) = True Then
                FormVars.Add(ParentFolderInfo("InheritedFrom"), "InheritedFrom")
            Else
                FormVars.Add(LibObj("ParentID"), "InheritedFrom")
            End If
            FormVars.Add(LibObj("UserID"), "UserID")
            FormVars.Add(0, "XmlInheritedFrom")
            FormVars.Add("", "ContentHtml")
            FormVars.Add("", "ContentText")
            FormVars.Add(True, "IsSearchable")
            FormVars.Add("", "ManualAlias")
            FormVars.Add(0, "ManualAliasID")
            ' The value read here is not added to FormVars, so a CallerID key has no effect on the
            ' created content.
            If EkFunctions.DoesKeyExist(LibObj, "CallerID") Then
                Dim callerInfo As Long = CType(LibObj("CallerID"), Long)
            End If
            If EkFunctions.DoesKeyExist(LibObj, "ContentTeaser") Then FormVars.Add(LibObj("ContentTeaser"), "ContentTeaser")
            If EkFunctions.DoesKeyExist(LibObj, "Image") Then
                FormVars.Add(LibObj("Image"), "Image")
            Else
                FormVars.Add("", "Image")
            End If
            ' The new ID comes from AddContentv2_0. The later steps depend on that ID, so they
            ' must stay after this call.
            ContentID = Me.AddContentv2_0(FormVars)
            ' The FolderId key matches the FolderID entry added above because Visual Basic
            ' Collection keys are case-insensitive.
            Me.UpdatePrivateContent(ContentID, CType(FormVars("FolderId"), Int64), m_RequestInfo.ContentLanguage)

            ' A Collection cannot hold a duplicate key, so the old ContentID is removed before the
            ' new ID is written back to the caller's object.
            If EkFunctions.DoesKeyExist(LibObj, "ContentID") Then
                LibObj.Remove("ContentID")
            End If
            LibObj.Add(ContentID, "ContentID", Nothing, Nothing)
            ' ContentLanguage is filled from the request only when the caller did not supply one,
            ' so an explicit language is kept.
            If (Not EkFunctions.DoesKeyExist(LibObj, "ContentLanguage")) Then
                LibObj.Add(m_RequestInfo.ContentLanguage, "ContentLanguage", Nothing, Nothing)
            End If
            ' FormVars is reused for the searchable update, with ContentID replaced by the new ID
            ' as a string.
            If EkFunctions.DoesKeyExist(FormVars, "ContentID") Then
                FormVars.Remove("ContentID")
            End If
            FormVars.Add(ContentID.ToString, "ContentID")
            ' Only the "images" and "files" library types get the searchable update; other types
            ' skip it.
            If LibObj("LibraryType") = "images" Or LibObj("LibraryType") = "files" Then
                Me.UpdateSearchable(FormVars)
            End If
            Return ContentID
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function

    Public Sub UpdateLibraryItemMetadata(ByVal LibObj As Collection, ByVal ContID As Long)
        Dim MetaCollection As Collection
        Try
            ' Each metadata entry is reshaped into a keyed collection first, because
            ' UpdateContentMetadata is fed the reshaped list rather than the raw input.
            MetaCollection = pUpdateMetadataFix(LibObj, ContID)
            UpdateContentMetadata(MetaCollection)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Builds one keyed collection per entry in cMetaObj with MetaTypeID, ContentID,
    ''' ContentLanguage, MetaText and, when found, MetaTypeName. The ContentID and language are the
    ''' same for every entry.
    ''' </summary>
    Private Function pUpdateMetadataFix(ByVal cMetaObj As Collection, ByVal ContID As Long) As Collection
        Dim hasKey As Boolean

        Dim j As Long
        Dim r As Object
        Dim DeleteCollectionTwo As New Collection
        Dim DeleteCollection As New Collection
        Try
            With cMetaObj
                For j = 1 To cMetaObj.Count()
                    r = cMetaObj.Item(CType(j, Object))

                    ' MetaTypeID is always read positionally from index 1 of the entry.
                    DeleteCollectionTwo.Add(CType(r(1), Long), "MetaTypeID")
                    DeleteCollectionTwo.Add(ContID, "ContentID")
                    DeleteCollectionTwo.Add(m_RequestInfo.ContentLanguage, "ContentLanguage")

                    ' A named MetaText key takes priority over the positional value at index 3.
                    ' Either value is trimmed.
                    hasKey = EkFunctions.DoesKeyExist(r, "MetaText")
                    If hasKey Then
                        DeleteCollectionTwo.Add(Trim(CStr(r("MetaText"))), "MetaText")
                    Else
                        DeleteCollectionTwo.Add(Trim(CStr(r(3))), "MetaText")
                    End If

                    hasKey = EkFunctions.DoesKeyExist(r, "MetaTypeName")
                    If hasKey Then
                        DeleteCollectionTwo.Add(CStr(r("MetaTypeName")), "MetaTypeName")
                    Else
                        ' Entries without a MetaTypeName key fall back to index 4, but only when
                        ' the entry exposes Length or Count and that is greater than 4. Otherwise
                        ' MetaTypeName is left out of the result.
                        If Not (r.GetType().GetProperty("Length") Is Nothing) Then
                            If (r.Length > 4) Then
                                DeleteCollectionTwo.Add(CStr(r(4)), "MetaTypeName")
                            End If
                        ElseIf Not (r.GetType().GetProperty("Count") Is Nothing) Then
                            If (r.Count > 4) Then
                                DeleteCollectionTwo.Add(CStr(r(4)), "MetaTypeName")
                            End If
                        End If
                    End If
                    DeleteCollection.Add(DeleteCollectionTwo)
                    ' A fresh collection is started for each entry, because the one just added to
                    ' DeleteCollection must not be modified further.
                    DeleteCollectionTwo = Nothing
                    DeleteCollectionTwo = New Collection
                Next
            End With
            Return DeleteCollection
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return DeleteCollection
        End Try
    End Function

    Function UpdateSummaryForLibraryItemContent(ByVal LibObj As Collection, ByVal ContentId As Long) As Boolean
        Dim cmdText As String = "UPDATE content SET content_teaser = @content_teaser, content_title = @content_title, user_id = @user_id, last_edit_lname = @last_edit_lname, last_edit_fname = @last_edit_fname"

        ' When LibObj has an "Add" key, last_edit_date is left unchanged and LastEditDate is not
        ' read. Both checks must agree so the SQL and its parameters match.
        If Not (EkFunctions.DoesKeyExist(LibObj, "Add")) Then
            cmdText += ", last_edit_date = @last_edit_date"
        End If
        cmdText += " WHERE content_id = @content_id"

        Using connection As New SqlConnection(m_RequestInfo.ConnectionString)

            Using command As New SqlCommand(cmdText.ToString(), connection)
                command.CommandType = CommandType.Text

                ' A size of -1 makes the teaser an NVarChar(max) parameter.
                command.Parameters.Add("@content_teaser", System.Data.SqlDbType.NVarChar, -1).Value = CStr(LibObj("ContentTeaser"))
                command.Parameters.Add("@content_title", System.Data.SqlDbType.NVarChar, 200).Value = CStr(LibObj("LibraryTitle"))
                command.Parameters.Add("@user_id", System.Data.SqlDbType.BigInt).Value = CLng(LibObj("UserID"))
                command.Parameters.Add("@last_edit_lname", System.Data.SqlDbType.NVarChar, 50).Value = CStr(LibObj("EditorLname"))
                command.Parameters.Add("@last_edit_fname", System.Data.SqlDbType.NVarChar, 50).Value = CStr(LibObj("EditorFname"))
                If Not (EkFunctions.DoesKeyExist(LibObj, "Add")) Then
                    command.Parameters.Add("@last_edit_date", System.Data.SqlDbType.DateTime).Value = Convert.ToDateTime(LibObj("LastEditDate"))
                End If
                command.Parameters.Add("@content_id", System.Data.SqlDbType.BigInt).Value = ContentId

                connection.Open()
                command.ExecuteNonQuery()
            End Using
        End Using

        ' The method returns False after the update, whether or not any row was changed.
        Return False
    End Function

    Private Function ParseAMSText(ByVal value As String) As String
        Dim x As New XmlDocument
        Dim data As String = ""

        Try
            x.LoadXml(value)
            ' The result joins the first AssetID and the first AssetVersion element with "v", so
            ' AssetID 42 and version 3 give "42v3".
            data = x.GetElementsByTagName("AssetID").Item(0).InnerText & "v" & x.GetElementsByTagName("AssetVersion").Item(0).InnerText
        Catch ex As Exception
            ' Malformed XML, or a missing element that makes Item(0) return Nothing, both end here
            ' and yield an empty string.
            data = ""
        End Try

        Return data
    End Function

    ''' <summary>
    ''' Used only to convert dataIO version to contentAPI version
    ''' </summary>
    ''' <remarks>THERE SHOULD BE NO OTHER PLACE REFERENCE THIS!!!!!!!!!!!!!!
    ''' THIS IS ONLY USED TO CONVERT DATA IO VERSION TO API VERSION
    ''' </remarks>
    Private Sub pConvertAssetSearchMetaData(ByVal aryIn() As Common.SearchItemCustom, ByRef aryOut() As Jallavik.ASM.AssetConfig.SearchMetaData)
        Dim i As Integer

        Try
            ' On null or empty input aryOut is left exactly as the caller passed it.
            If (aryIn Is Nothing) Then Exit Sub
            Dim last As Integer = aryIn.Length - 1
            If (last < 0) Then Exit Sub
            ReDim aryOut(last)
            For i = 0 To last
                With aryIn(i)
                    aryOut(i) = New Jallavik.ASM.AssetConfig.SearchMetaData
                    aryOut(i).MetaDataName = .SIC_Name

                    ' Search styles not listed below get only MetaDataName. Their compare type and
                    ' values stay at the defaults of a new SearchMetaData.
                    Select Case .SearchStyle
                        Case EkEnumeration.SearchItemStyle.ExactMatchText, EkEnumeration.SearchItemStyle.DropDown, EkEnumeration.SearchItemStyle.CheckBox
                            aryOut(i).CompareType = Jallavik.ASM.AssetConfig.enComparision.isEqual
                            aryOut(i).MetaDataLowValue = .SearchText
                            aryOut(i).MetaDataHighValue = ""
                        Case EkEnumeration.SearchItemStyle.FormInput
                            If (.SearchType_Compare = EkEnumeration.SearchTypesCompare.dbEquals) Then
                                aryOut(i).CompareType = Jallavik.ASM.AssetConfig.enComparision.isEqual
                            Else
                                aryOut(i).CompareType = Jallavik.ASM.AssetConfig.enComparision.Contains
                            End If
                            aryOut(i).MetaDataLowValue = .SearchText
                            aryOut(i).MetaDataHighValue = ""
                        ' The range rules work like this. Min "5" with max "10" gives isBetween 5
                        ' to 10. Min and max both "5" give isEqual 5. Min "5" alone gives
                        ' isGreaterThanOrEqualTo 5. Max "10" alone gives isLessThanOrEqualTo with
                        ' 10 in the low value.
                        Case EkEnumeration.SearchItemStyle.NumberRange, EkEnumeration.SearchItemStyle.NumberLessThan
                            If ((.SearchStringMin <> "") And (.SearchStringMax <> "")) Then
                                If (.SearchStringMin = .SearchStringMax) Then
                                    aryOut(i).CompareType = Jallavik.ASM.AssetConfig.enComparision.isEqual
                                    aryOut(i).MetaDataLowValue = .SearchStringMin
                                    aryOut(i).MetaDataHighValue = ""
                                Else
                                    aryOut(i).CompareType = Jallavik.ASM.AssetConfig.enComparision.isBetween
                                    aryOut(i).MetaDataLowValue = .SearchStringMin
                                    aryOut(i).MetaDataHighValue = .SearchStringMax
                                End If
                            ElseIf ((.SearchStringMin <> "") And (.SearchStringMax = "")) Then
                                aryOut(i).CompareType = Jallavik.ASM.AssetConfig.enComparision.isGreaterThanOrEqualTo
                                aryOut(i).MetaDataLowValue = .SearchStringMin
                                aryOut(i).MetaDataHighValue = ""
                            ElseIf ((.SearchStringMin = "") And (.SearchStringMax <> "")) Then
                                aryOut(i).CompareType = Jallavik.ASM.AssetConfig.enComparision.isLessThanOrEqualTo
                                aryOut(i).MetaDataLowValue = .SearchStringMax
                                aryOut(i).MetaDataHighValue = ""
                            ElseIf ((.SearchDateMax <> Date.MinValue) And (.SearchDateMin <> Date.MinValue)) Then
                                aryOut(i).CompareType = Jallavik.ASM.AssetConfig.enComparision.isBetween
                                aryOut(i).MetaDataLowValue = .SearchDateMin.ToString("yyyy-MM-dd HH:mm:ss")
                                aryOut(i).MetaDataHighValue = .SearchDateMax.ToString("yyyy-MM-dd HH:mm:ss")
                            Else
                                aryOut(i).CompareType = Jallavik.ASM.AssetConfig.enComparision.isEqual
                                aryOut(i).MetaDataLowValue = ""
                                aryOut(i).MetaDataHighValue = ""
                            End If
                    End Select
                End With
            Next i
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

    Public Function FindContentIDsByCustomSearchProperties(ByVal sarO As Common.SearchAssetRequest) As String
        Dim sqlIN_clause As String = ""

        Try
            ' No custom search items returns an empty string, and no search is run.
            If (sarO.CustomSearchItems Is Nothing) Then Return ""
            If (sarO.CustomSearchItems.Length < 1) Then Return ""

            Dim allIDs() As Common.SearchContentItem = pSearchCustomSearchProperties(sarO)
            If (Not (allIDs) Is Nothing) Then
                ' Matching IDs are joined with ", ", so hits 12, 15 and 20 give "12, 15, 20".
                For i As Integer = 0 To allIDs.Length - 1
                    If (sqlIN_clause.Length > 0) Then
                        sqlIN_clause = sqlIN_clause & ", " & allIDs(i).ID
                    Else
                        sqlIN_clause = allIDs(i).ID
                    End If
                Next i
            Else
                ' When the search finds no match, the single value "0" is returned instead of an
                ' empty list.
                sqlIN_clause = "0"
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return sqlIN_clause
    End Function

    ''' <summary>
    ''' Performs the search on custom fields. Qualifies the SQL for exact search operations.
    ''' </summary>
    Private Function pSearchCustomSearchProperties(ByVal sarO As Common.SearchAssetRequest) As Common.SearchContentItem()
        Dim reader As System.Data.Common.DbDataReader = Nothing

        Dim result() As Common.SearchContentItem = Nothing
        Dim folderCriteria As String
        Dim contentTable, metaTable As String
        Dim sql As String
        Dim parameterList As New List(Of System.Data.SqlClient.SqlParameter)
        Dim intFolderCounter As Integer = 0
        Dim strFoldersList As String = ""

        Try
            ' Preview mode searches the edit copies of content and metadata rather than the
            ' published tables.
            If m_RequestInfo.PreviewMode Then
                contentTable = "content_edit"
                metaTable = "edit_meta_tbl"
            Else
                contentTable = "content"
                metaTable = "content_meta_tbl"
            End If

            ' Each leading dot is prefixed with the table name. For example ".content_id" becomes
            ' "content.content_id", or "content_edit.content_id" in preview.
            folderCriteria = Replace(".content_title,.content_id,.content_language,.folder_id", ".", contentTable & ".")

            sql = ""

            ' Rows come from the join built for the custom items and are grouped per content item.
            ' match_count is therefore the number of joined metadata rows for each item.
            sql = sql & "SELECT COUNT(*) AS match_count," & folderCriteria
            sql = sql & " FROM " & contentTable & m_strTableHint
            sql = sql & Me.pBuildSqlJoinForCustomSearchProperties(metaTable, sarO.CustomSearchItems, parameterList)

            If (sarO.FolderIdCSVlist.Trim.Length > 0) Then
                For Each strItem As String In sarO.FolderIdCSVlist.Split(",".ToCharArray())
                    intFolderCounter += 1
                    ' Each folder ID in the CSV list becomes its own parameter. For example "4,9"
                    ' yields @folderId_1 and @folderId_2.
                    parameterList.Add(SqlDbParameter.SqlInParameter("@folderId_" & intFolderCounter, strItem, DbType.Int64, 8))
                    strFoldersList &= "@folderId_" & intFolderCounter & ","
                Next
                If Len(strFoldersList) > 0 Then
                    ' The trailing comma left by the loop is removed before the list goes into the
                    ' IN clause.
                    strFoldersList = Left(strFoldersList, Len(strFoldersList) - 1)
                End If
                sql = sql & " WHERE (" & contentTable & ".folder_id IN (" & strFoldersList & "))"
            End If

            sql = sql & " GROUP BY " & folderCriteria

            sql = sql & " ORDER BY " & contentTable & ".folder_id," & contentTable & ".content_title"

            If (sarO.CustomSearchItems.Length > 0) Then
                reader = ExecSQLReturnDR(sql, parameterList)
                Dim count As Integer = -1
                Do While reader.Read()
                    ' An item is kept only when its row count equals the number of criteria. With
                    ' 3 criteria, an item matching 2 has a count of 2 and is dropped.
                    If CLng(reader("match_count")) = sarO.CustomSearchItems.Length Then
                        count += 1
                        ' count starts at -1, so the first match lands at index 0 and the array
                        ' grows by one per match. With no matches, result stays Nothing.
                        ReDim Preserve result(count)
                        result(count) = New Common.SearchContentItem
                        result(count).ID = Convert.ToInt64(reader("content_id"))
                        result(count).LanguageID = Convert.ToInt32(reader("content_language"))
                        result(count).Title = Convert.ToString(reader("content_title"))
                        result(count).FolderID = Convert.ToInt64(reader("folder_id"))
                    End If
                Loop
            End If

            CloseReader(reader)
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            ' The Finally block closes the reader even when reading throws.
            CloseReader(reader)
        End Try
        Return result
    End Function


#End Region

End Class
