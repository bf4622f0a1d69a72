' Shared helpers that build SQL fragments for content-type filters and content column lists, and
' that write and read the tag-delimited text used for asset information and asset-type subfields.
' The SQL helpers return pieces meant to be joined into larger statements, so the column lists
' begin with a comma and the type filter begins with the caller's prefix operator whenever it is
' not empty. The tag writers emit <Key>value</Key> pairs in the order of key arrays held by
' EkConstants. The parsers find the same tags with InStr, so AddAssetTypeSubfieldsToCollection
' reads back the form that MakeAssetTypeSubfields writes. Every method catches any exception and
' throws a new System.Exception with the old message plus a bracketed method tag, so the original
' exception type and stack are not kept.
Imports System
Imports System.Collections.Generic
Imports Jallavik.Cms.Common
Imports System.Text.RegularExpressions

Namespace Common

''' <summary>
''' Marked serializable though it holds no fields; every member except MakeUniqueSupertypeName is
''' Shared, so callers use the class without an instance.
''' </summary>
<System.Serializable()> _
Public Class EkAssetMgtData

    ''' <summary>
    ''' Returns the sql query set used to retrieve data. This query identifies the asset content
    ''' </summary>
    ''' <param name="PrefixOperator">
    ''' A string placed in front of the query (for example a logical operator) when the query
    ''' is not empty.  Pass an empty string to use no prefix.
    ''' </param>
    ''' <param name="ContentType">
    ''' The content type to use with the query.  If a constant is passed in that contains multiple types
    ''' the contents search on each content type and perform a logical or</param>
    ''' <param name="ExplicitType">
    ''' Search on explicit content type</param>
    ''' <param name="CombineArchive">
    ''' Pools searches on archive and assets content type id's together.
    ''' </param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetContentTypeSqlQuery(ByVal PrefixOperator As String, ByVal ContentType As Long, Optional ExplicitType As Boolean = True, Optional ByVal CombineArchive As Boolean = False, Optional ByVal CombineAssetsWithContent As Boolean = True) As String
        Try
            Dim strArchiveContentType As String
            Dim strAssetsContentType As String
            Dim strQuery As String

            ' Both range fragments are inclusive at each end, so types 100 and 1099 both match the
            ' first range, and 1100 and 2099 both match the second.
            strArchiveContentType = "(" & 100 & " <= content.content_type AND content.content_type <= " & 1099 & ")"
            strAssetsContentType = "(" & 1100 & " <= content.content_type AND content.content_type <= " & 2099 & ")"

            strQuery = ""

            ' ContentType 99 selects plain content, the whole first range, forms and type 3333 in
            ' one parenthesised OR; ExplicitType and both combine flags are ignored in this
            ' branch.
            If (ContentType = 99) Then
                strQuery = strQuery & "(content.content_type = " & EkEnumeration.EkContentType.Content &
                                        " OR " & strArchiveContentType &
                                      " OR content.content_type = " & EkEnumeration.EkContentType.Forms &
                                      " OR content.content_type = " & 3333 & ")"
            ElseIf ContentType = EkEnumeration.EkContentType.Content Or ContentType = EkEnumeration.EkContentType.Archive_Content Then
                ' Example: ContentType Content, CombineArchive False, CombineAssetsWithContent
                ' True gives "(content.content_type = <Content value> OR (100 <=
                ' content.content_type AND content.content_type <= 1099))".
                strQuery = strQuery & "("
                If CombineArchive Then
                    strQuery = strQuery & "content.content_type = " & EkEnumeration.EkContentType.Content & " OR content.content_type = " & EkEnumeration.EkContentType.Archive_Content
                Else
                    strQuery = strQuery & "content.content_type = " & ContentType
                End If
                If CombineAssetsWithContent Then
                    ' With CombineArchive, both ranges are added whichever of the two types was
                    ' passed in.
                    If CombineArchive Then
                        strQuery = strQuery & " OR " & strArchiveContentType & " OR " & strAssetsContentType
                    Else
                        ' Without CombineArchive, Content gains the 100..1099 range and
                        ' Archive_Content gains the 1100..2099 range.
                        If ContentType = EkEnumeration.EkContentType.Content Then
                            strQuery = strQuery & " OR " & strArchiveContentType
                        Else
                            strQuery = strQuery & " OR " & strAssetsContentType
                        End If
                    End If
                End If
                strQuery = strQuery & ")"
            ElseIf ContentType = EkEnumeration.EkContentType.Forms Or ContentType = EkEnumeration.EkContentType.ArchiveForms Then
                ' Only the CombineArchive case is parenthesised; the single comparison needs no
                ' brackets.
                If CombineArchive Then
                    strQuery = strQuery & "(content.content_type = " & EkEnumeration.EkContentType.Forms & " OR content.content_type = " & EkEnumeration.EkContentType.ArchiveForms & ")"
                Else
                    strQuery = strQuery & "content.content_type = " & ContentType
                End If
            ElseIf EkConstants.IsAssetContentType(ContentType, True) Then
                ' ExplicitType matches only the exact type passed; otherwise a whole range is
                ' used, chosen by CombineArchive and then by a second IsAssetContentType call with
                ' False.
                If ExplicitType Then
                    strQuery = strQuery & "content.content_type = " & ContentType
                Else
                    If CombineArchive Then
                        strQuery = strQuery & "(" & strArchiveContentType & " OR " & strAssetsContentType & ")"
                    Else
                        If (EkConstants.IsAssetContentType(ContentType, False)) Then
                            strQuery = strQuery & strArchiveContentType
                        Else
                            strQuery = strQuery & strAssetsContentType
                        End If
                    End If
                End If
            Else
                ' For any other type with ExplicitType False, strQuery stays empty, and the check
                ' below then skips the prefix as well, so the caller gets "" and can append it
                ' without leaving a stray operator.
                If ExplicitType Then
                    strQuery = strQuery & "content.content_type = " & ContentType
                End If
            End If

            ' Example: PrefixOperator "AND" with strQuery "content.content_type = 5" gives " AND
            ' content.content_type = 5", with the leading space needed to join it onto earlier
            ' SQL.
            If Len(strQuery) > 0 And Len(PrefixOperator) > 0 Then
                strQuery = " " & PrefixOperator & " " & strQuery
            End If

            GetContentTypeSqlQuery = strQuery

        Catch ex As Exception
            ' The new exception carries only the message with the method tag appended, not the
            ' original exception object.
            Throw (New System.Exception(ex.Message & "[EkAssetMgtData->GetContentTypeSqlQuery]"))
        End Try
    End Function

    Public Shared Function HtmlEncodedAttribute(ByVal Attrib As String, ByVal Value As String) As String
        Try
            Dim strResult As String

            ' The ampersand is replaced first so that the entities added by the later replacements
            ' are not escaped a second time.
            strResult = Replace(Value, "&", "&amp;")
            strResult = Replace(strResult, "<", "&lt;")
            strResult = Replace(strResult, ">", "&gt;")
            strResult = Replace(strResult, """", "&quot;")

            ' The value is wrapped in double quotes, so only the double quote needs escaping here.
            ' The name is lowercased but not encoded. Attrib "Title" with value a<"b" gives
            ' title="a&lt;&quot;b&quot;".
            HtmlEncodedAttribute = " " & LCase(Attrib) & "=""" & strResult & """"
        Catch ex As Exception
            Throw (New System.Exception(ex.Message & "[EkAssetMgtData->HtmlEncodeAttribute]"))
        End Try
    End Function

    Public Shared Function GetContentSqlSelectFields(ByVal tableName As String, Optional ByVal IncludeHtml As Boolean = True, Optional ByVal IncludeText As Boolean = True, Optional ByVal IncludeTeaser As Boolean = True) As String
        Try
            Dim strPrefix As String
            Dim strQuery As String

            ' An empty tableName leaves the columns unqualified; otherwise each column is prefixed
            ' with the table name and a dot.
            If Len(tableName) > 0 Then
                strPrefix = ", " & tableName & "."
            Else
                strPrefix = ", "
            End If
            strQuery = ""
            If IncludeText Then
                ' Each field starts with its own comma, so the result is appended after an
                ' existing select list. Example: tableName "c" with all flags True gives ",
                ' c.content_text, c.content_html, c.content_teaser "; with all flags False only "
                ' " is returned.
                strQuery = strQuery & strPrefix & "content_text"
            End If
            If IncludeHtml Then
                strQuery = strQuery & strPrefix & "content_html"
            End If
            If IncludeTeaser Then
                strQuery = strQuery & strPrefix & "content_teaser"
            End If
            strQuery = strQuery & " "

            Return strQuery
        Catch ex As Exception
            Throw (New System.Exception(ex.Message & "[EkAssetMgtData->GetContentSqlSelectFields]"))
        End Try
    End Function

    Public Shared Function IsPublishedFromCollection(ByVal cCont As Collection) As Boolean
        Dim bResult As Boolean = False
        Try
            ' A missing ContentStatus key counts as not published; only the exact value "A"
            ' returns True.
            If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(cCont, "ContentStatus") Then
                bResult = (cCont.Item("ContentStatus") = "A")
            End If
        Catch ex As Exception
            Throw (New System.Exception(ex.Message & "[EkAssetMgtData->IsPublishedFromCollection]"))
        End Try

        Return bResult
    End Function

    Public Shared Function GetContentSqlInsertFields(ByVal cCont As Collection, Optional ByVal IncludeContentType As Boolean = False, Optional ByVal IncludeSearchable As Boolean = False) As String
        GetContentSqlInsertFields = ""
        Try
            ' The html and text columns are always listed, while the teaser column is listed only
            ' when the collection holds a ContentTeaser key. The string starts with a comma, so it
            ' continues an existing column list.
            GetContentSqlInsertFields = GetContentSqlInsertFields & ", content_html, content_text"
            If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(cCont, "ContentTeaser") Then
                GetContentSqlInsertFields = GetContentSqlInsertFields & ", content_teaser"
            End If
            If IncludeContentType Then
                GetContentSqlInsertFields = GetContentSqlInsertFields & ", content_type"
            End If
            If IncludeSearchable Then
                GetContentSqlInsertFields = GetContentSqlInsertFields & ", searchable"
            End If
        Catch ex As Exception
            Throw (New System.Exception(ex.Message & "[EkAssetMgtData->GetContentSqlInsertFields]"))
        End Try
    End Function

#Region "Asset Creation Helper Functions"
    '
    '/// --------------------------------------------------------------------------------------------------- ///
    '/// <summary>
    '///  Methods to facilitate asset creation. In particular: MakeAssetInfo, CreateCommonNameFromMime,...
    '/// </summary>
    '/// --------------------------------------------------------------------------------------------------- ///
    Public Shared Function MakeAssetInfo(ByVal cCont As Collection) As String
        Dim i As Integer = 0, strKeyName As String, strResult As String
        Try
            strResult = ""
            strResult = strResult & "<" & "AssetInfo" & ">"
            ' Tags are written in the order of EkConstants.m_AssetInfoKeys, and keys absent from
            ' cCont are left out. A collection with none of the keys gives
            ' "<AssetInfo></AssetInfo>".
            For i = 0 To (EkConstants.m_AssetInfoKeys.Length - 1)
                strKeyName = EkConstants.m_AssetInfoKeys(i)
                If EkFunctions.DoesKeyExist(cCont, strKeyName) Then
                    strResult = strResult & "<" & strKeyName & ">" & cCont.Item(strKeyName) & "</" & strKeyName & ">"
                End If
            Next i
            strResult = strResult & "</" & "AssetInfo" & ">"
            MakeAssetInfo = strResult
        Catch ex As Exception
            Throw (New System.Exception(ex.Message & "[EkAssetMgtData->MakeAssetInfo]"))
        End Try
    End Function

#Region " CreateCommonNameFromMimeType (deprecated)"
    ' ''' <summary> 
    ' ''' Yields a Common Name based on mime type. Any mime type beginning with 'x-' yields a
    ' ''' common name without the 'x-' prefix (e.g. 'video/x-flv' yields a common name of 'flv'.
    ' ''' Any mime type that begins with 'vnd.' yields a common name without 'vnd.' (e.g.
    ' ''' 'parts/vnd.realmedia' yields a common name of 'realmedia'. 
    ' ''' </summary> 
    ' ''' <param name="strMimeType"></param>
    ' ''' <returns></returns> 
    Public Shared Function CreateCommonNameFromMimeType(ByVal strMimeType As String) As String
        Dim strName As String
        Dim intOffset As Long
        Try
            ' InStr is 1-based and returns 0 when there is no slash, in which case the whole
            ' string is returned unchanged.
            intOffset = InStr(strMimeType, "/")
            If intOffset > 0 Then
                strName = Mid(strMimeType, intOffset + 1)
                ' Prefix checks ignore case and only one prefix is removed. Example:
                ' "application/vnd.ms-excel" gives "ms-excel", and "image/png" gives "png".
                If "x-" = LCase(Left(strName, 2)) Then
                    strName = Mid(strName, 3)
                ElseIf "vnd." = LCase(Left(strName, 4)) Then
                    strName = Mid(strName, 5)
                End If
            Else
                strName = strMimeType
            End If
            CreateCommonNameFromMimeType = strName
        Catch ex As Exception
            Throw (New System.Exception(ex.Message & "[EkAssetMgtData->CreateCommonNameFromMimeType]"))
        End Try
    End Function
#End Region

    Private Sub MakeUniqueSupertypeName(ByVal cAssetSupertypeInfo As Collection, ByVal strUID As String)
        Try
            Dim strCommonName As String

            strCommonName = cAssetSupertypeInfo.Item("CommonName")
            strCommonName = strCommonName & " (" & strUID & ")"
            ' A Collection item cannot be replaced in place, so the entry is removed and added
            ' again under the same key, which moves it to the end of the collection. Example:
            ' CommonName "Word" with strUID "7" becomes "Word (7)".
            cAssetSupertypeInfo.Remove("CommonName")
            cAssetSupertypeInfo.Add(strCommonName, "CommonName")
        Catch ex As Exception
            Throw (New System.Exception(ex.Message & "[EkAssetMgtData->MakeUniqueSuperTypeName]"))
        End Try
    End Sub

    Public Shared Function ParseAssetMgtResult(ByVal strResult As String, ByVal GroupTag As String, ByVal ItemTags As String(), ByVal ItemKeys As String()) As Collection
        'ParseAssetMgtResult returns a collection containing a collection for each instance of the
        'group tag found in strResult.  Each subcollection contains the information from each tag in the list contained in
        'ItemTags (keyed on the items corresponding to ItemKeys).

        Dim cGroups As Collection, cItems As Collection
        Dim lItemTagOffset As Long
        Dim strTagName As String, strKeyName As String
        Dim lOffsetStart As Integer, lOffsetEnd As Integer
        Dim strValue As String
        Dim lTagEnd As Integer
        Try
            cGroups = New Collection
            ' lTagEnd is a 1-based search position: it starts at the beginning and, after each
            ' group tag is found, moves just past that opening tag.
            lTagEnd = 1

            Do
                lTagEnd = InStr(lTagEnd, strResult, "<" & GroupTag & ">")
                If lTagEnd > 0 Then
                    ' Skips the "<", the group name and the ">". Example: for
                    ' "<G><A>1</A></G><G><A>2</A></G>" with GroupTag "G", the first "<G>" is at 1,
                    ' so the search resumes at 4. The next pass finds "<G>" at 16, and the pass
                    ' after that finds nothing and ends the loop.
                    lTagEnd = lTagEnd + Len(GroupTag) + 2
                    cItems = New Collection
                    For lItemTagOffset = LBound(ItemTags) To UBound(ItemTags)
                        strTagName = ItemTags(lItemTagOffset)
                        strKeyName = ItemKeys(lItemTagOffset)
                        ' Item tags are searched from the current group start. Continuing the
                        ' example, "<A>" is at 4, so the value starts at 7, "</A>" is at 8, and
                        ' Mid takes one character, giving "1".
                        lOffsetStart = InStr(lTagEnd, strResult, "<" & strTagName & ">")
                        strValue = ""
                        If lOffsetStart > 0 Then
                            lOffsetStart = lOffsetStart + Len(strTagName) + 2
                            lOffsetEnd = InStr(lOffsetStart, strResult, "</" & strTagName & ">")
                            If lOffsetEnd > 0 Then
                                strValue = Mid(strResult, lOffsetStart, lOffsetEnd - lOffsetStart)
                            End If
                        End If
                        ' Every key gets an entry, with "" when its tag or closing tag is missing,
                        ' so each group collection holds one item per ItemTags entry. ItemKeys
                        ' must be at least as long as ItemTags, and a repeated key makes Add
                        ' throw.
                        cItems.Add(strValue, strKeyName)
                    Next

                    cGroups.Add(cItems)
                    cItems = Nothing
                End If
            Loop While 0 <> lTagEnd

            ParseAssetMgtResult = cGroups

        Catch ex As Exception
            Throw (New System.Exception(ex.Message & "[EkAssetMgtData->ParseAssetMgtResult]"))
        End Try
    End Function

    ' Like ParseAssetMgtResult, for lists.  A List is an ordered collection of collections.
    ' The collection returns information for each entry: each outer collection is referred
    ' to by an index (the index of where the code is in the particular list chosen by the code).
    ' For example, this collection has entries for index numbers 0, 1, 4 and 5.  The collections
    ' for each index entry do not have to have the same number of items.
    Public Shared Function ParseAssetMgtResultList(ByVal strResult As String, ByVal ItemTags As String(), ByVal ItemKeys As String(), ByRef ErrString As Object) As Collection
        Dim cGroups As Collection, cItems As Collection
        Dim lItemTagOffset As Long
        Dim strTagName As String, strKeyName As String
        Dim lOffsetStart As Integer, lOffsetEnd As Integer
        Dim strValue As String
        Dim lTagEnd As Integer
        Try
            cGroups = New Collection
            lTagEnd = 1

            Do
                ' nextPos records where the next pass starts: the end of the furthest closing tag
                ' found in this pass. It stays 0 when nothing is found, which ends the loop.
                Dim nextPos As Long = 0
                cItems = New Collection
                Dim foundAnItem As Boolean = False
                For lItemTagOffset = LBound(ItemTags) To UBound(ItemTags)
                    strTagName = ItemTags(lItemTagOffset)
                    strKeyName = ItemKeys(lItemTagOffset)
                    lOffsetStart = InStr(lTagEnd, strResult, "<" & strTagName & ">")
                    strValue = ""
                    If lOffsetStart > 0 Then
                        lOffsetStart = lOffsetStart + Len(strTagName) + 2
                        lOffsetEnd = InStr(lOffsetStart, strResult, "</" & strTagName & ">")
                        If lOffsetEnd > 0 Then
                            strValue = Mid(strResult, lOffsetStart, lOffsetEnd - lOffsetStart)
                            foundAnItem = True
                            If (lOffsetEnd > nextPos) Then
                                ' lOffsetEnd points at "</", so adding 2, the name length and 1
                                ' for ">" gives the first character after the closing tag.
                                ' Example: "<A>1</A><B>x</B><A>2</A>" with tags {A, B} gives A="1"
                                ' and B="x" in the first pass, with nextPos 17. The second pass
                                ' gives A="2" and B="" with nextPos 25, and the third pass finds
                                ' nothing.
                                nextPos = lOffsetEnd + 2 + Len(strTagName) + 1
                            End If
                        End If
                    End If
                    cItems.Add(strValue, strKeyName)
                Next
                ' A pass where no tag matched adds no group, so the result never ends with an
                ' all-empty entry; groups from later passes can still hold "" for tags they lack.
                If foundAnItem Then
                    cGroups.Add(cItems)
                End If
                cItems = Nothing
                lTagEnd = nextPos
            Loop While 0 <> lTagEnd

            ParseAssetMgtResultList = cGroups

        Catch ex As Exception
            Throw (New System.Exception(ex.Message & "[EkAssetMgtData->ParseAssetMgtResultList]"))
        End Try
    End Function

    Public Shared Function MakeAssetTypeSubfields(ByVal cAssetTypeInfo As Collection) As String
        Dim i As Long, strKeyName As String, strResult As String
        Try
            strResult = ""
            strResult = strResult & "<" & "Subfields" & ">"
            ' Mirrors MakeAssetInfo but walks g_AssetTypeSubfieldKeys inside a Subfields wrapper,
            ' which is the same key list and wrapper that AddAssetTypeSubfieldsToCollection
            ' parses.
            For i = LBound(EkConstants.g_AssetTypeSubfieldKeys) To UBound(EkConstants.g_AssetTypeSubfieldKeys)
                strKeyName = EkConstants.g_AssetTypeSubfieldKeys(i)
                If EkFunctions.DoesKeyExist(cAssetTypeInfo, strKeyName) Then
                    strResult = strResult & "<" & strKeyName & ">" & cAssetTypeInfo.Item(strKeyName) & "</" & strKeyName & ">"
                End If
            Next i
            strResult = strResult & "</" & "Subfields" & ">"
            MakeAssetTypeSubfields = strResult
        Catch ex As Exception
            Throw (New System.Exception(ex.Message & "[EkAssetMgtData->MakeAssetTypeSubFields]"))
        End Try
    End Function

    Public Shared Sub AddAssetTypeSubfieldsToCollection(ByRef cAssetTypeInfo As Collection, ByVal SubFieldsData As String)
        Try
            Dim bOkSoFar As Boolean = True
            Dim cAssetTypes As Collection = Nothing
            Dim cGroup As Collection = Nothing
            Dim SubfieldKey As String = ""
            Dim lCounter As Int64 = 0
            Dim i As Integer = 0

            ' The subfield key array serves as both the tag names and the collection keys, so each
            ' parsed value is stored under its own tag name.
            cAssetTypes = EkAssetMgtData.ParseAssetMgtResult(SubFieldsData, "Subfields", EkConstants.g_AssetTypeSubfieldKeys, EkConstants.g_AssetTypeSubfieldKeys)
            If bOkSoFar Then
                ' The data must hold exactly one Subfields group; with none or several, nothing is
                ' added to cAssetTypeInfo and no error is raised.
                bOkSoFar = (1 = cAssetTypes.Count)
            End If
            If bOkSoFar Then
                cGroup = cAssetTypes.Item(1)
                bOkSoFar = 0 < cGroup.Count
            End If
            If bOkSoFar Then
                lCounter = 0
                ' Keys are added in array order, with parsed values that are "" for tags missing
                ' from the data. cAssetTypeInfo must not already hold any of these keys, because
                ' Collection.Add throws on a duplicate key and the error is rewrapped below.
                For i = LBound(EkConstants.g_AssetTypeSubfieldKeys) To UBound(EkConstants.g_AssetTypeSubfieldKeys)
                    SubfieldKey = EkConstants.g_AssetTypeSubfieldKeys(i)
                    If lCounter < cGroup.Count Then
                        cAssetTypeInfo.Add(cGroup.Item(SubfieldKey), SubfieldKey)
                        lCounter += 1
                    Else
                        cAssetTypeInfo.Add("", SubfieldKey)
                    End If
                Next
            End If
        Catch ex As Exception
            Throw (New System.Exception(ex.Message & "[EkAssetMgtData->AddAssetTypeSubfieldsToCollection]"))
        End Try
    End Sub
#End Region
End Class

End Namespace
