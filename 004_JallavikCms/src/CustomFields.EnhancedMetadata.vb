' Builds the HTML for CMS metadata fields on edit and view forms, with most of the work going to
' "enhanced" fields whose values are lists of selected items. RenderMetadataGroup sorts a group of
' ContentMetaData entries into a fieldset table. It numbers each editable field through a ByRef
' counter and appends that field's control name to ByRef required and validation lists. Enhanced
' entries go to WriteAssociatedMetadataTypeForEditEx, which writes the label cell and per-field
' hidden inputs, then calls BuildEnhancedMetadata for the item table, thumbnails, state fields and
' Edit/Clear buttons. Smaller helpers map tag types to names and permission flags, resolve library
' thumbnails, and emit the page-level script tag and overlay iframes.
Imports System.IO
Imports System.Text
Imports System.Web
Imports Jallavik.Cms.Common
Imports System.Text.RegularExpressions

Partial Public Class CustomFields
#Region "Members"

#End Region

#Region "Private Helpers"

    ''' <summary>
    ''' Returns a builder holding one table row for an enhanced metadata field, or an empty builder
    ''' when the field is not editable or its tag type is not enhanced. When bIsDefault is True, the
    ''' row is driven by fixed settings and is marked with DataType. Otherwise the row is driven by
    ''' cMetadataType and numbered by lValidCounter, so its main control is frm_text_N, the same
    ''' name RenderMetadataGroup adds to its required and validation lists. Any failure is rethrown
    ''' as a new exception with a bracketed prefix on the message.
    ''' </summary>
    Public Shared Function WriteAssociatedMetadataTypeForEditEx(ByVal bIsDefault As Boolean, ByVal cMetadataType As ContentMetaData, ByVal DataType As String, ByVal lValidCounter As Integer, ByVal ty As String, ByVal metaPermsObj As Hashtable) As System.Text.StringBuilder
        Try
            Dim controlNameString As String
            Dim recentItemStyle As String
            Dim isFieldEditable As Boolean
            Dim isFieldRequired As Boolean
            Dim metadataValue As String
            Dim associatedMetaData As New StringBuilder
            Dim TagTypeId As Integer
            ' The default variant uses tag type 100, a frm_metadefault_ control name and an id on
            ' the row, and it is always editable and never required.
            If (bIsDefault) Then
                TagTypeId = 100
                controlNameString = "frm_metadefault_" & TagTypeId & "_" & DataType
                recentItemStyle = " id=""idSearchPropStyle_" & DataType & """"
                isFieldEditable = True
                isFieldRequired = False
                metadataValue = "Default"

            Else
                ' The normal variant takes editability, the required flag and the label from the
                ' metadata entry itself.
                TagTypeId = cMetadataType.TagType
                controlNameString = "frm_text_" & lValidCounter
                recentItemStyle = ""
                isFieldEditable = cMetadataType.Editable
                isFieldRequired = cMetadataType.Required
                metadataValue = cMetadataType.TypeName
            End If

            ' Both tests are evaluated, and nothing is appended unless both pass, so callers get
            ' an empty string for read-only or non-enhanced fields.
            If (isFieldEditable And IsEnhancedMetadataType(TagTypeId)) Then
                Dim MetadataTypeID As Long
                Dim MetadataDefaultText As String
                Dim MetadataSeparatorCharacter As String
                Dim MetadataSelectableText As String
                Dim Metadata_Text As String
                Dim Metadata_SelectTxt As String

                MetadataTypeID = cMetadataType.TypeId
                MetadataDefaultText = cMetadataType.DefaultText
                MetadataSeparatorCharacter = cMetadataType.Separator
                MetadataSelectableText = cMetadataType.SelectableText

                ' Only an "update" request shows the stored text; any other value of ty, including
                ' "add" or "", falls back to the default text.
                If ty = "update" Then
                    Metadata_Text = cMetadataType.Text
                Else
                    Metadata_Text = cMetadataType.DefaultText
                End If
                ' The per-field names below all carry the counter as a suffix, so with counter 3
                ' the inputs become frm_meta_type_id_3, MetaSeparator_3 and so on, matching
                ' frm_text_3.
                Metadata_SelectTxt = "frm_text_sel" & lValidCounter
                associatedMetaData.Append("<tr " & recentItemStyle & ">" & ControlChars.NewLine)
                associatedMetaData.Append("<td class=""label"">" & ControlChars.NewLine)

                ' The red span and the asterisk appear only for a required field when a permission
                ' table was passed and the read-only check passes, so view-mode calls with no
                ' table never show the marker.
                If isFieldRequired AndAlso Not Information.IsNothing(metaPermsObj) AndAlso HasReadOnlyPermission(TagTypeId, metaPermsObj) Then
                    associatedMetaData.Append("<span style=""color:red"">" & ControlChars.NewLine)
                End If

                ' The label text is HTML-encoded because it comes from the metadata definition.
                associatedMetaData.Append(HttpContext.Current.Server.HtmlEncode(metadataValue) & ControlChars.NewLine)
                If isFieldRequired AndAlso Not Information.IsNothing(metaPermsObj) AndAlso HasReadOnlyPermission(TagTypeId, metaPermsObj) Then
                    associatedMetaData.Append("*</span>" & ControlChars.NewLine)
                End If
                associatedMetaData.Append("</td>" & ControlChars.NewLine)
                associatedMetaData.Append("<td>" & ControlChars.NewLine)
                associatedMetaData.Append("<input type=""hidden"" name=""frm_meta_type_id_" + lValidCounter.ToString() + """ id=""frm_meta_type_id_" + lValidCounter.ToString() + """ value=""" + MetadataTypeID.ToString() + """ />" + ControlChars.NewLine)
                ' CLng of a Boolean in VB gives -1 for True and 0 for False, so this hidden field
                ' holds "-1" or "0", not "1".
                associatedMetaData.Append("<input type=""hidden"" name=""frm_meta_required_" + lValidCounter.ToString() + """ id=""frm_meta_required_" + lValidCounter.ToString() + """ value=""" + CLng(isFieldRequired).ToString() + """ />" + ControlChars.NewLine)
                ' The default text and separator are HTML-encoded because they are placed inside a
                ' double-quoted attribute value.
                associatedMetaData.Append("<input type=""hidden"" name=""" + controlNameString + "default" + """ id=""" + controlNameString + "default" + """ value=""" + HttpContext.Current.Server.HtmlEncode(MetadataDefaultText) + """ />" + ControlChars.NewLine)
                associatedMetaData.Append("<input type=""hidden"" name=""MetaSeparator_" + lValidCounter.ToString() + """ id=""MetaSeparator_" + lValidCounter.ToString() + """ value=""" + HttpContext.Current.Server.HtmlEncode(MetadataSeparatorCharacter) + """ />" + ControlChars.NewLine)
                ' The selection flag always starts at "0" when the row is rendered.
                associatedMetaData.Append("<input type=""hidden"" name=""MetaSelect_" + lValidCounter.ToString() + """ id=""MetaSelect_" + lValidCounter.ToString() + """ value=""0"" />" + ControlChars.NewLine)
                ' The field's name is passed on so BuildEnhancedMetadata can write a hidden input
                ' with that exact name holding the full value list.
                associatedMetaData.Append(BuildEnhancedMetadata(cMetadataType, controlNameString, lValidCounter, metaPermsObj))
                associatedMetaData.Append("</td>" & ControlChars.NewLine)
                associatedMetaData.Append("</tr>")
            End If

            Return associatedMetaData

        Catch ex As Exception
            Throw (New Exception("[WriteMetadataTypeForEditEx]" + ex.Message))
        End Try
    End Function


    ''' <summary>
    ''' Returns the inner HTML for an enhanced field: a table with one row per separated value, then
    ''' hidden inputs for the collected titles, the folder id, the raw value list, the type name,
    ''' the tag type and the content language. When the permission check passes, Edit and Clear
    ''' buttons follow. The return value is assigned in the Finally block from whatever was built so
    ''' far, and errors are rethrown with a bracketed prefix on the message.
    ''' </summary>
    Private Shared Function BuildEnhancedMetadata(ByVal cMetadataType As ContentMetaData, ByVal strName As String, ByVal lValidCounter As Integer, ByVal metaPermsObj As Hashtable) As String
        Dim colHtml As New StringBuilder
        Dim strTitle As String = ""
        Dim strMetaTitle As String = ""
        Dim strMetaTitleId As String = ""
        Dim strContentID As String
        Dim folderId As Long = 0
        Dim itemValue As String
        Dim strWorkImage As String = ""
        Dim counter As Integer = 0
        Dim imgSrc As String = ""
        Dim MetadataTypeID As Integer = cMetadataType.TagType
        Dim MetadataTypeExtendedID As Long = cMetadataType.TypeId
        Dim MetadataTypeText As String = cMetadataType.Text
        Dim separator As String = cMetadataType.Separator
        ' The localized "none selected" text is used both as the label for empty items and as an
        ' argument to the Clear button's script call.
        Dim CLICKHERETOADDMETANAME As String = m_refMsg.GetMessage("lbl none selected")
        Dim enhMetaTypeName As String = ""
        Try

            ' The folder id comes from the first non-empty query parameter, checked in this order:
            ' folderid, back_folder_id, folder_id, then id. If a value does not parse, TryParse
            ' leaves folderId at 0.
            If EkFunctions.IsContextValid() Then
                If Not String.IsNullOrEmpty(HttpContext.Current.Request.QueryString("folderid")) Then
                    Long.TryParse(HttpContext.Current.Request.QueryString("folderid"), folderId)
                ElseIf Not String.IsNullOrEmpty(HttpContext.Current.Request.QueryString("back_folder_id")) Then
                    Long.TryParse(HttpContext.Current.Request.QueryString("back_folder_id"), folderId)
                ElseIf Not String.IsNullOrEmpty(HttpContext.Current.Request.QueryString("folder_id")) Then
                    Long.TryParse(HttpContext.Current.Request.QueryString("folder_id"), folderId)
                ElseIf Not String.IsNullOrEmpty(HttpContext.Current.Request.QueryString("id")) Then
                    ' In this case we're being called from an edit page, so get the folder id
                    ' for the specified content.
                    Dim contentApi As New CommonApi()
                    ' Here the id parameter is a content id, not a folder id, so it is parsed into
                    ' folderId only long enough to look up the content's folder.
                    Long.TryParse(HttpContext.Current.Request.QueryString("id"), folderId)
                    folderId = contentApi.EkContentRef.GetFolderIDForContent(folderId)
                End If
            End If

            ' For a String, VB treats Nothing and "" as equal, so both of these tests send an
            ' empty separator to the default ";".
            If ((separator = Nothing) OrElse (separator.Length = 0)) Then
                separator = ";"
            End If
            MetadataTypeText = HttpContext.Current.Server.HtmlDecode(MetadataTypeText)
            ' Converting the separator string to Char keeps only its first character, so a
            ' separator such as ";," splits on ";" alone. Trimming it first keeps a leading or
            ' trailing separator from producing an empty first or last item.
            MetadataTypeText = MetadataTypeText.Trim(CType(separator, Char))
            ' Example: stored text "12;34" with separator ";" gives two items and two table rows,
            ' and empty text gives a single empty item that renders as "none selected".
            Dim MetaArray As String() = MetadataTypeText.Split(CType(separator, Char))

            colHtml.Append("<table width=""100%"" border=""1"" bordercolor=""#d8e6ff""   id=" & """" & "EnhancedMetadataMultiContainer" & lValidCounter & """" & " >" & ControlChars.NewLine)
            enhMetaTypeName = GetEnhancedMetadataTypeName(cMetadataType)

            For Each itemValue In MetaArray
                ' Each item is encoded once here, so the ID text written below is already safe for
                ' HTML.
                itemValue = HttpContext.Current.Server.HtmlEncode(itemValue)
                counter = counter + 1
                colHtml.Append("<tr>" & ControlChars.NewLine)

                ' The counter starts at 1, so odd rows (1, 3, ...) get a plain cell and even rows
                ' get the grey background.
                If ((counter And 1) <> 0) Then
                    colHtml.Append("<td>" & ControlChars.NewLine)
                Else
                    colHtml.Append("<td bgcolor=""#eeeeee"">" & ControlChars.NewLine)
                End If

                strWorkImage = itemValue

                ' Remove the website root path from the full path, if in it.
                If (strWorkImage.IndexOf(m_siteRef.AppPath.TrimStart("/"c)) > -1) Then
                    strWorkImage = strWorkImage.Substring(strWorkImage.IndexOf("/", m_siteRef.AppPath.Length - 1))
                End If

                ' remove the path before the known section
                Dim strFamily As String = "/uploadedimages/"
                ' The search runs on a lowercase copy, but the substring is taken from the
                ' original, so the rest of the path keeps its case.
                Dim nPos As Integer = strWorkImage.ToLower().IndexOf(strFamily)
                If (nPos > -1) Then
                    strWorkImage = strWorkImage.Substring(nPos)
                End If

                ' remove the path before the known section
                strFamily = "/uploadedfiles/"
                ' This is applied after the image check, so a path containing both markers ends up
                ' starting at the later-found /uploadedfiles/ segment when that segment comes
                ' after the other.
                nPos = strWorkImage.ToLower().IndexOf(strFamily)
                If (nPos > -1) Then
                    strWorkImage = strWorkImage.Substring(nPos)
                End If

                ' The title lookup uses the trimmed path, while the ID shown to the user is the
                ' encoded item value as stored.
                strMetaTitle = GetEnhancedMetadataObjectTitle(MetadataTypeID, strWorkImage)

                ' An item shows its title and ID only when it is non-empty and a title was found;
                ' otherwise its work path is cleared and the "none selected" label is shown
                ' instead.
                If ((itemValue.Length > 0) And (strMetaTitle <> String.Empty)) Then
                    strTitle = strMetaTitle
                    ' Found titles are joined with the separator, so items titled A and B with ";"
                    ' give "A;B" for the hidden title field written after the loop.
                    If (strMetaTitleId.Length <> 0) AndAlso (strMetaTitle.Length <> 0) Then
                        strMetaTitleId += separator
                    End If
                    strMetaTitleId = strMetaTitleId + strMetaTitle

                    strContentID = itemValue.Trim
                    colHtml.Append(HttpContext.Current.Server.HtmlEncode(strTitle) & ControlChars.NewLine)
                    colHtml.Append("&nbsp;(ID:&nbsp;" & strContentID & ")<br />" & ControlChars.NewLine)
                Else
                    strWorkImage = ""
                    strContentID = ""
                    strMetaTitle = ""
                    strTitle = CLICKHERETOADDMETANAME
                    colHtml.Append(HttpContext.Current.Server.HtmlEncode(strTitle) & ControlChars.NewLine)
                End If

                ' Only image fields get a thumbnail. The cleared work path of an unresolved item
                ' yields an empty result, so no img tag is written for it.
                If (MetadataTypeID = EkEnumeration.CMSContentType.ImageMetadataType) Then
                    ' folderId is passed ByRef, so a found thumbnail can replace it with the
                    ' library item's parent folder. Because of this, the hidden folder field later
                    ' reflects the last image that changed it.
                    imgSrc = GetImageThumbnail(strWorkImage, folderId)
                    If (imgSrc.Length <> 0) Then
                        ' image thumbnail
                        colHtml.Append("<img name=" & """" & "EnhancedMetadataImage" & lValidCounter & "_item_" & counter & """" & " id=" & """" & "EnhancedMetadataImage" & lValidCounter & "_item_" & counter & """" & " src=""" + imgSrc + """ border=""0"" width=""125""/><br />" & ControlChars.NewLine)
                    End If

                Else
                    ' do nothing
                End If
                colHtml.Append("</td></tr>" & ControlChars.NewLine)
            Next

            colHtml.Append("</table>" & ControlChars.NewLine)


            ' A single-content field can carry a folder of its own in DefaultValue. A failed parse
            ' sets the value to 0, which keeps the folder id found earlier, while a parsed
            ' non-zero value replaces it.
            If (MetadataTypeID = EkEnumeration.CMSContentType.SingleContentMetadataType) Then
                Dim defaultFolderId As Long = -1
                Long.TryParse(cMetadataType.DefaultValue, defaultFolderId)
                If (defaultFolderId <> 0) Then
                    folderId = defaultFolderId
                End If
            End If

            ' All of these hidden inputs share the counter suffix used by the row's other inputs
            ' and by the button script calls, so one field's state can be found by its number.
            colHtml.Append("<input type=""hidden"" name=""Hdn_EnhancedMetadataTitle" + lValidCounter.ToString() + """ id=""Hdn_EnhancedMetadataTitle" + lValidCounter.ToString() + """ value=""" + HttpContext.Current.Server.HtmlEncode(strMetaTitleId) + """/>" & ControlChars.NewLine)
            colHtml.Append("<input type=""hidden"" name=""Hdn_EnhancedMetadataFolderId" + lValidCounter.ToString() + """ id=""Hdn_EnhancedMetadataFolderId" + lValidCounter.ToString() + """ value=""" + folderId.ToString() + """/>" & ControlChars.NewLine)
            ' The name is the caller's control name, for example frm_text_3, and its value is the
            ' decoded, trimmed value list encoded again for the attribute.
            colHtml.Append("<input type=""hidden"" name=""" + strName + """ id=""" + strName + """ value=""" + HttpContext.Current.Server.HtmlEncode(MetadataTypeText) + """/>" & ControlChars.NewLine)
            ' The type name is written without encoding because it is always one of the fixed
            ' identifiers returned by GetEnhancedMetadataTypeName, or empty.
            colHtml.Append("<input type=""hidden"" name=""Hdn_EnhancedMetadata_FamilyName" + lValidCounter.ToString() + """ id=""Hdn_EnhancedMetadata_FamilyName" + lValidCounter.ToString() + """ value=""" + enhMetaTypeName + """/>" & ControlChars.NewLine)
            colHtml.Append("<input type=""hidden"" name=""Hdn_EnhancedMetadataTagTypeId" + lValidCounter.ToString() + """ id=""Hdn_EnhancedMetadataTagTypeId" + lValidCounter.ToString() + """ value=""" + MetadataTypeID.ToString() + """/>" & ControlChars.NewLine)
            colHtml.Append("<input type=""hidden"" name=""Hdn_EnhancedMetadataLangTypeId" + lValidCounter.ToString() + """ id=""Hdn_EnhancedMetadataLangTypeId" + lValidCounter.ToString() + """ value=""" + m_siteRef.ContentLanguage.ToString() + """/>" & ControlChars.NewLine)

            ' The buttons are only written when a permission table was supplied, so the view-mode
            ' call with Nothing renders the list without Edit or Clear.
            If Not Information.IsNothing(metaPermsObj) AndAlso HasReadOnlyPermission(MetadataTypeID, metaPermsObj) Then
                colHtml.Append(" <ul class=""buttonWrapper ui-helper-clearfix floatLeft"">" & ControlChars.NewLine)
                colHtml.Append("     <li class=""floatLeft"">" & ControlChars.NewLine)
                ' The Edit button passes the extended type id, the tag type, the field counter and
                ' the application path to the client-side function; return false stops the "#"
                ' link from navigating.
                colHtml.Append("         <a href=""#"" class=""button buttonLeft greenHover buttonChange"" onclick=""ek_ma_LoadMetaChildPage('" & MetadataTypeExtendedID & "', '" & MetadataTypeID & "', '" + lValidCounter.ToString() + "', '" & m_siteRef.AppPath & "');return false;"">" & m_refMsg.GetMessage("generic edit title") & "</a>" & ControlChars.NewLine)
                colHtml.Append("     </li>" & ControlChars.NewLine)
                colHtml.Append("     <li class=""floatLeft"">" & ControlChars.NewLine)
                ' Backslashes are doubled before quotes are escaped so the backslash added for
                ' each quote is not doubled again. The result is then HTML-encoded because it sits
                ' inside a double-quoted onclick attribute.
                colHtml.Append("         <a href=""#"" class=""button buttonLeft redHover buttonClear"" onclick=""ek_ma_ClearSelection('" + lValidCounter.ToString() + "', '" + HttpUtility.HtmlEncode(CLICKHERETOADDMETANAME.Replace("\", "\\").Replace("'", "\'")) + "');return false;"">" & m_refMsg.GetMessage("lbl clear") & "</a>" & ControlChars.NewLine)
                colHtml.Append("     </li>" & ControlChars.NewLine)
                colHtml.Append(" </ul>" & ControlChars.NewLine)
            End If

        Catch ex As Exception
            Throw (New Exception("[BuildEnhancedMetadata]" + ex.Message))
        Finally
            ' Assigning the return value in Finally means a normal exit returns the full markup;
            ' on an exception the new exception still propagates.
            BuildEnhancedMetadata = colHtml.ToString()
            colHtml = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Returns the site-relative path of a library item's thumbnail when the thumbnail file exists
    ''' on disk, or "" otherwise. If the caller passes a non-zero nFolderId, it is overwritten with
    ''' the item's ParentID when a thumbnail is found. An empty PathFileName skips the library
    ''' lookups entirely and returns "".
    ''' </summary>
    Public Shared Function GetImageThumbnail(ByVal PathFileName As String, Optional ByRef nFolderId As Long = 0) As String
        Dim libMgr As Library.EkLibrary = Nothing
        Dim libID As Long = 0
        Dim fldData As Collection = Nothing
        Dim itmData As Collection = Nothing
        Dim strFileName As String = ""
        Dim strThumbPathFileName As String = ""
        Dim thumbPathFI As FileInfo = Nothing
        Dim strResult As String = ""
        Dim strFamily As String = "/assets/"
        Dim PartialAssetPath As String = ""
        Try
            libMgr = m_siteRef.EkLibraryRef
            ' get library id
            If (PathFileName.Length <> 0) Then
                ' The first lookup uses the full path with the current content language.
                libID = libMgr.GetLibraryIdByPathFileName(PathFileName, GetContentLanguage())
                ' If that fails, the text after the first "/assets/" is tried with language 0. For
                ' example, "/x/assets/12/pic.png" is retried as "12/pic.png".
                If (libID = 0) Then
                    ' try to find library with partial path
                    Dim pos As Integer = PathFileName.IndexOf(strFamily)
                    If (pos >= 0) Then
                        PartialAssetPath = PathFileName.Substring(pos + strFamily.Length)
                        libID = libMgr.GetLibraryIdByPathFileName(PartialAssetPath, 0)
                    End If
                End If
                ' The library item is fetched through a collection keyed "LibraryID", which can
                ' still hold 0 when both lookups failed.
                fldData = New Collection
                fldData.Add(libID, "LibraryID")
                itmData = libMgr.GetLibraryItemByIDv4_5(fldData, True, -9999)
            End If

            ' get library file name
            If Not itmData Is Nothing AndAlso itmData.Count <> 0 AndAlso EkFunctions.DoesKeyExist(itmData, "LibraryFilename") Then
                ' Doubled slashes are collapsed before the thumbnail path is derived and mapped to
                ' disk.
                strFileName = itmData("LibraryFilename").ToString().Replace("//", "/")
            End If

            If (strFileName.Length <> 0) Then
                ' get thumbnail
                strThumbPathFileName = EkFunctions.GetThumbnailForContent(strFileName)
                ' The thumbnail path is mapped to a physical file so its existence can be checked;
                ' a path whose file is missing is never returned.
                thumbPathFI = New FileInfo(EkFunctions.TellaraMapPath(strThumbPathFileName))
                If Not (thumbPathFI Is Nothing) AndAlso thumbPathFI.Exists Then
                    strResult = strThumbPathFileName
                    ' This write happens only when the caller's value is non-zero, so passing 0
                    ' (the default) leaves the folder id untouched.
                    If nFolderId <> 0 Then nFolderId = itmData("ParentID")
                End If
            End If

        Catch ex As Exception
            Throw (New Exception("[GetImageThumbnail]" + ex.Message))
        Finally
            GetImageThumbnail = strResult
            thumbPathFI = Nothing
            libMgr = Nothing
            fldData = Nothing
            itmData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Renders one group of metadata entries as a fieldset and table, or returns Nothing when the
    ''' group is empty, since the return value is only set inside the Count check. Editable entries
    ''' increment the shared ByRef lValidCounter. In edit mode, each editable entry also appends
    ''' ",frm_text_N" to strReqFields when required, and ":frm_text_N,Title" to strValidateFields.
    ''' Non-editable entries are written as view labels and do not use a counter value.
    ''' </summary>
    Private Shared Function RenderMetadataGroup(ByVal alMetadataGroup As ArrayList, ByVal strGroupName As String, ByVal bAttributes As Boolean, ByRef lValidCounter As Integer, ByVal ty As String, ByVal editFlag As Boolean, ByVal metaPermsObj As Hashtable, ByVal bEnhanced As Boolean, ByRef strValidateFields As String, ByRef strReqFields As String) As StringBuilder
        Dim result As New StringBuilder()

        If (alMetadataGroup.Count <> 0) Then
            ' The list is sorted in place, so the caller's ArrayList order changes and the counter
            ' numbers follow the sorted order.
            alMetadataGroup.Sort()

            ' The regex strips every character that is not a word character, dot, @ or hyphen, so
            ' a label such as "Search Data" gives the class jallavik_SearchData.
            result.Append("<fieldset  class=""jallavikMetaDataFieldset jallavik_" & Regex.Replace(GetMessage("lbl custom field search data"), "[^\w\.@-]", "") & """>")

            If (Not bAttributes) Then
                ' The legend is omitted for attribute groups, and the group name is HTML-encoded
                ' when it is shown.
                result.Append("<legend><span class=""label"">").Append(HttpUtility.HtmlEncode(strGroupName)).Append("</span></legend>")
            End If

            result.Append("<table width=""100%"" class=""jallavikGrid directContainerMetadataForm"">")
            result.Append("<col width=""5%""><col width=""95%"">")

            Dim i As Integer

            'The total number of metadata should be considered from the metadata arraylist,due to the fact that
            'Writemetadata.. Methods increases the validCounter when a metadata value is entered.
            For i = 0 To alMetadataGroup.Count - 1
                If CBool(alMetadataGroup(i).Editable) Then
                    lValidCounter = lValidCounter + 1
                    ' write edit metadata html
                    If (editFlag) Then
                        If (Not bEnhanced) Then
                            ' For attribute groups, the type string passed on is "attribute"
                            ' followed by ty, for example "attributeupdate".
                            result.Append(WriteMetadataTypeForEdit(CType(alMetadataGroup(i), ContentMetaData), lValidCounter, CStr(IIf(bAttributes, "attribute", "") & ty), metaPermsObj, True))
                        Else
                            ' The entry's Title is passed as DataType, but in this non-default
                            ' call it only marks the row when bIsDefault is True, so it has no
                            ' effect here.
                            result.Append(WriteAssociatedMetadataTypeForEditEx(False, CType(alMetadataGroup(i), ContentMetaData), CStr(alMetadataGroup(i).Title), lValidCounter, ty, metaPermsObj))
                        End If
                        If CBool(alMetadataGroup(i).Required) Then
                            strReqFields = strReqFields & ",frm_text_" & CStr(lValidCounter)
                        End If
                        ' Each validation entry pairs the control name with the field title, and
                        ' entries are joined by ":", for example ":frm_text_3,Author".
                        strValidateFields = CStr(strValidateFields & ":frm_text_" & CStr(lValidCounter) & "," & alMetadataGroup(i).Title)
                    ' write view, template catalog entry xslt
                    Else
                        If Not (bEnhanced) Then
                            result.Append(WriteMetadataTypeForView(CStr(alMetadataGroup(i).Title), CStr(alMetadataGroup(i).TypeName), CStr(alMetadataGroup(i).Text)))
                        Else
                            ' In view mode, enhanced fields reuse the edit renderer with counter
                            ' 0, an empty ty and no permission table. As a result, each one is
                            ' named frm_text_0 and shows neither the required marker nor the Edit
                            ' and Clear buttons.
                            result.Append(WriteAssociatedMetadataTypeForEditEx(False, CType(alMetadataGroup(i), ContentMetaData), CStr(alMetadataGroup(i).Title), 0, "", Nothing))
                        End If
                    End If
                Else
                    ' not editable, create a label
                    result.Append(WriteMetadataTypeForView(CStr(alMetadataGroup(i).Title), CStr(alMetadataGroup(i).TypeName), CStr(IIf(ty.ToString().ToLower() = "add", alMetadataGroup(i).DefaultText, alMetadataGroup(i).Text))))
                End If
            Next

            result.Append("</table></fieldset>")
            ' The lists are built with a leading delimiter, so trimming turns
            ' ",frm_text_3,frm_text_5" into "frm_text_3,frm_text_5". Because the strings are
            ' ByRef, a later group keeps appending to the same lists and is trimmed again.
            strReqFields = strReqFields.TrimStart(","c)
            strValidateFields = strValidateFields.TrimStart(":"c)
            RenderMetadataGroup = result

        End If

    End Function

    '///ENHANCED METADATA
    Private Shared Function GetAssociatedMetadataTitle(ByVal cMetadataType As ContentMetaData) As String
        ' Builds a bold "TypeName:" label, wrapped in a red span with an asterisk when the entry
        ' is required.
        Dim colHtml As New StringBuilder
        Try

            Dim TheReqValue As Boolean
            Dim MetadataTypeName As String

            TheReqValue = cMetadataType.Required
            MetadataTypeName = cMetadataType.TypeName
            ' Required items begin with a red asterisk:
            If (TheReqValue) Then
                colHtml.Append("<span style=""color:red"">" & ControlChars.NewLine)
            End If
            ' The type name is HTML-encoded before it is placed between the bold tags.
            colHtml.Append("<b>" & HttpUtility.HtmlEncode(MetadataTypeName) & ":</b>" & ControlChars.NewLine)
            ' Required items end with a red asterisk:
            If (TheReqValue) Then
                colHtml.Append("*</span>" & ControlChars.NewLine)
            End If

        Catch ex As Exception
            Throw (New Exception("[GetAssociatedMetadataTitle]" + ex.Message))
        Finally
            GetAssociatedMetadataTitle = colHtml.ToString()
        End Try
    End Function

    ''' <summary>
    ''' For collection fields, the result is the "ReadOnly" entry of the permission table, and it is
    ''' False when no table is given. Every other listed enhanced type returns True, as does any
    ''' non-enhanced type. An enhanced type missing from the list keeps the initial False.
    ''' </summary>
    Private Shared Function HasReadOnlyPermission(ByVal MetaTagType As Integer, ByVal metaPermsObj As Hashtable) As Boolean
        Dim hasPermission As Boolean = False
        Try
            If (IsEnhancedMetadataType(MetaTagType)) Then
                Select Case MetaTagType
                    Case EkEnumeration.CMSContentType.CollectionMetadataType
                        If (Information.IsNothing(metaPermsObj)) Then
                            hasPermission = False
                        Else
                            ' If the table has no "ReadOnly" key, the lookup yields Nothing, which
                            ' CType turns into False.
                            hasPermission = CType(metaPermsObj("ReadOnly"), Boolean)
                        End If
                    Case EkEnumeration.CMSContentType.ListSummaryMetadataType
                        hasPermission = True
                    Case EkEnumeration.CMSContentType.ContentMetadataType
                        hasPermission = True
                    Case EkEnumeration.CMSContentType.SingleContentMetadataType
                        hasPermission = True
                    Case EkEnumeration.CMSContentType.CallToActionMetadataType
                        hasPermission = True
                    Case EkEnumeration.CMSContentType.ImageMetadataType
                        hasPermission = True
                    Case EkEnumeration.CMSContentType.HyperlinkMetadataType
                        hasPermission = True
                    Case EkEnumeration.CMSContentType.FileMetadataType
                        hasPermission = True
                    Case EkEnumeration.CMSContentType.MenuMetadataType
                        hasPermission = True
                    Case EkEnumeration.CMSContentType.UserMetadataType
                        hasPermission = True
                End Select
            Else
                ' non enhanced metadata type, this method should not respond to it.
                hasPermission = True
            End If

            Return hasPermission

        Catch ex As Exception
            Throw (New Exception("[HasEditMetaPermission]" + ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Works the same way as HasReadOnlyPermission, except that collection fields read the
    ''' "Collections" entry of the permission table instead of "ReadOnly".
    ''' </summary>
    Private Shared Function HasEditMetaPermission(ByVal MetaTagType As Integer, ByVal metaPermsObj As Hashtable) As Boolean
        Dim hasPermission As Boolean = False
        Try
            If (IsEnhancedMetadataType(MetaTagType)) Then
                Select Case MetaTagType
                    Case EkEnumeration.CMSContentType.CollectionMetadataType
                        If (Information.IsNothing(metaPermsObj)) Then
                            hasPermission = False
                        Else
                            hasPermission = CType(metaPermsObj("Collections"), Boolean)
                        End If
                    Case EkEnumeration.CMSContentType.ListSummaryMetadataType
                        hasPermission = True
                    Case EkEnumeration.CMSContentType.ContentMetadataType, _
                         EkEnumeration.CMSContentType.SingleContentMetadataType, _
                         EkEnumeration.CMSContentType.CallToActionMetadataType
                        hasPermission = True
                    Case EkEnumeration.CMSContentType.ImageMetadataType
                        hasPermission = True
                    Case EkEnumeration.CMSContentType.HyperlinkMetadataType
                        hasPermission = True
                    Case EkEnumeration.CMSContentType.FileMetadataType
                        hasPermission = True
                    Case EkEnumeration.CMSContentType.MenuMetadataType
                        hasPermission = True
                    Case EkEnumeration.CMSContentType.UserMetadataType
                        hasPermission = True
                End Select
            Else
                ' non enhanced metadata type, this method should not respond to it.
                hasPermission = True
            End If

            Return hasPermission

        Catch ex As Exception
            Throw (New Exception("[HasEditMetaPermission]" + ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Maps an enhanced tag type to the fixed identifier written into the
    ''' Hdn_EnhancedMetadata_FamilyName field. Non-enhanced types, and enhanced types missing from
    ''' the list, give "".
    ''' </summary>
    Private Shared Function GetEnhancedMetadataTypeName(ByVal cMetadataType As ContentMetaData) As String
        Dim result As String = ""
        Try

            If IsEnhancedMetadataType(cMetadataType.TagType) Then
                Select Case cMetadataType.TagType

                    Case EkEnumeration.CMSContentType.CollectionMetadataType
                        result = "Collection"
                    Case EkEnumeration.CMSContentType.ListSummaryMetadataType
                        result = "ListSummary"
                    Case EkEnumeration.CMSContentType.ContentMetadataType
                        result = "Content"
                    Case EkEnumeration.CMSContentType.SingleContentMetadataType
                        result = "SingleContent"
                    Case EkEnumeration.CMSContentType.CallToActionMetadataType
                        result = "CallToAction"
                    Case EkEnumeration.CMSContentType.ImageMetadataType
                        result = "Image"
                    Case EkEnumeration.CMSContentType.HyperlinkMetadataType
                        result = "HyperLink"
                    Case EkEnumeration.CMSContentType.FileMetadataType
                        result = "File"
                    Case EkEnumeration.CMSContentType.MenuMetadataType
                        result = "Menu"
                    Case EkEnumeration.CMSContentType.UserMetadataType
                        result = "User"
                End Select
            End If

            Return result

        Catch ex As Exception
            Throw (New Exception("[GetEnhancedMetadataTypeName]" + ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Returns the localized display label for an enhanced type. Content, single-content and
    ''' call-to-action types all share the "content text" message, and any other type gives "".
    ''' </summary>
    Private Shared Function GetDisplayableEnhancedMetadataTypeName(ByVal cMetadataType As ContentMetaData) As String
        Dim result As String
        result = ""
        Try

            If IsEnhancedMetadataType(cMetadataType.TagType) Then
                Select Case cMetadataType.TagType

                    Case EkEnumeration.CMSContentType.CollectionMetadataType
                        result = GetMessage("lbl collection")
                    Case EkEnumeration.CMSContentType.ListSummaryMetadataType
                        result = GetMessage("lbl listsummary")
                    Case EkEnumeration.CMSContentType.ContentMetadataType
                        result = GetMessage("content text")
                    Case EkEnumeration.CMSContentType.ImageMetadataType
                        result = GetMessage("lbl group image")
                    Case EkEnumeration.CMSContentType.HyperlinkMetadataType
                        result = GetMessage("generic hyperlink label")
                    Case EkEnumeration.CMSContentType.FileMetadataType
                        result = GetMessage("lbl generic file")
                    Case EkEnumeration.CMSContentType.MenuMetadataType
                        result = GetMessage("lbl menu")
                    Case EkEnumeration.CMSContentType.UserMetadataType
                        result = GetMessage("generic user")
                    Case EkEnumeration.CMSContentType.SingleContentMetadataType
                        result = GetMessage("content text")
                    Case EkEnumeration.CMSContentType.CallToActionMetadataType
                        result = GetMessage("content text")
                End Select
            End If

            Return result

        Catch ex As Exception
            Throw (New Exception("[GetDisplayableEnhancedMetadataTypeName]" + ex.Message))
        End Try
    End Function


    ' added this method to add the script reference in custom fields page reqd for Custom Fields AJAX call
    Public Shared Function GetEnhancedMetadataScript() As String
        Dim result As New StringBuilder
        ' Trailing slashes are trimmed from the application path before the script path is added,
        ' so "/site/" becomes "/site/java/metadata_associations.js" without a double slash.
        result.Append("    <script type=""text/javascript"" src=""" & m_siteRef.ApplicationPath.TrimEnd("/"c) & "/java/metadata_associations.js""></script>" & ControlChars.NewLine)
        GetEnhancedMetadataScript = result.ToString()
        result = Nothing
        Return GetEnhancedMetadataScript
    End Function

    ''' <summary>
    ''' Returns two hidden, absolutely positioned containers, each holding an iframe: a transparent
    ''' overlay at z-index 1 and a selector page at z-index 2, so the selector page is stacked above
    ''' the overlay. Both start at 1px with display none and use javascript:false as their source,
    ''' so nothing is shown or loaded when the markup is first rendered.
    ''' </summary>
    Public Shared Function GetEnhancedMetadataArea() As String
        Dim result As New StringBuilder
        '<!-- METADATA ASSOCIATION -->
        result.Append("<div allowtransparency=""true"" id=""MetaSelectorAreaOverlay"" style=""POSITION: absolute; TOP: 0px; LEFT: 0px; WIDTH: 1px; HEIGHT: 1px; DISPLAY: none; Z-INDEX: 1; background-color: transparent; "">" & ControlChars.NewLine)
        result.Append(vbTab & "<iframe allowtransparency=""true"" src=""javascript:false;"" id=""MetaSelectorAreaOverlayChildPage"" name=""MetaSelectorAreaOverlayChildPage"" frameborder=""0"" marginheight=""0"" marginwidth=""0"" width=""100%"" height=""100%"" scrolling=""no"" style=""background-color: transparent; background: transparent; FILTER: chroma(color=#FFFFFF)"">" & ControlChars.NewLine)
        result.Append(vbTab & "</iframe>" & ControlChars.NewLine)
        result.Append("</div>" & ControlChars.NewLine)

        result.Append("<div id=""MetaSelectorPageContainer"" style=""POSITION: absolute; TOP: 48px; LEFT: 55px; WIDTH: 1px; HEIGHT: 1px; DISPLAY: none; Z-INDEX: 2; Background-color: transparent; Border-Style: none"">" & ControlChars.NewLine)
        result.Append(vbTab & "<iframe id=""MetaSelectorPage"" src=""javascript:false;"" name=""MetaSelectorPage"" frameborder=""0"" marginheight=""0"" marginwidth=""0"" width=""100%"" height=""100%"" scrolling=""auto"" >" & ControlChars.NewLine)
        result.Append(vbTab & "</iframe>" & ControlChars.NewLine)
        result.Append("</div>" & ControlChars.NewLine)
        Dim value As String = result.ToString()
        Return value
    End Function

#End Region

End Class
