Imports Jallavik.Cms.Common.EkEnumeration
Imports System.Data.SqlClient
Imports System.Text
Imports System.Web
Imports Jallavik.Cms.API.Settings.Display
Imports Jallavik.Cms.Interfaces.Context
Imports Jallavik.Cms.Content
Imports Jallavik.Cms.Extensions
Imports Jallavik.Cms.Common.Calendar

''' <summary>
''' Server-side helper that renders and saves custom field (folder metadata) assignments and formats
''' related HTML. The two edit builders emit a table of Assigned_/Required_ checkboxes, a
''' break_inherit_button, hidden inherit_meta_from and assignedMetadata inputs, and the client
''' script from GetJavascriptFunctions. On submit that script writes the checked names into
''' folder_cfld_assignments, which ProcessCustomFields parses back into AssignFieldToFolder calls.
''' Data access goes through EkContentRef, inherited from CommonApi.
''' </summary>
Public Class CustomFieldsApi
    Inherits CommonApi
    ''' <summary>
    ''' Shared message helper, created lazily by GetMessage and then reused by every instance.
    ''' GetJavascriptFunctions reads it directly, so GetMessage must have run at least once before
    ''' that script is built; both edit builders call GetMessage before appending the script.
    ''' </summary>
    Private Shared m_refMsg As Cms.Common.EkMessageHelper = Nothing

#Region "Private methods"
    ''' <summary>
    ''' Looks up a localized string by key. On the first call a CommonApi instance supplies the
    ''' helper, which is kept in m_refMsg for all later calls.
    ''' </summary>
    Protected Shared Function GetMessage(ByRef strText As String) As String
        If m_refMsg Is Nothing Then
            ' A new CommonApi is created here only to obtain its message helper.
            m_refMsg = New CommonApi().EkMsgRef
        End If
        Return m_refMsg.GetMessage(strText)
    End Function
#End Region

#Region "Public interface methods"
    ''' <summary>
    ''' Hands one assignment record to the content layer. ProcessCustomFields builds it as a
    ''' Collection keyed FolderID, CustomFieldID, Assigned and Required, with the flags as the
    ''' strings "0" or "1". Failures come back as a new exception whose message is prefixed with the
    ''' class and method name.
    ''' </summary>
    Public Sub AssignFieldToFolder(ByRef colValues As Object)
        Try
            EkContentRef.AssignFieldToFolder(colValues)
        Catch ex As Exception
            Throw New Exception("[CustomFieldsApi->AssignFieldToFolder] : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the fields bound to the folder; FilterFieldsByFolder and ProcessCustomFields read
    ''' CustomFieldID and Required from each item. On failure the wrapped exception propagates, so
    ''' callers get the exception rather than the empty Collection set in the handler.
    ''' </summary>
    Public Function GetFieldsByFolder(ByVal FolderID As Long, ByVal LanguageID As Integer) As Collection
        Dim recordsAffected As Collection = Nothing
        Try
            recordsAffected = EkContentRef.GetFieldsByFolder(FolderID, LanguageID)
        Catch ex As Exception
            recordsAffected = New Collection
            Throw New Exception("[CustomFieldsApi->GetFieldsByFolder] : " & ex.Message)
        Finally
            GetFieldsByFolder = recordsAffected
        End Try
    End Function


    ''' <summary>
    ''' Returns every field for the folder together with its assignment state; the edit builders
    ''' read Assigned, Required, CustomFieldID and CustomFieldName from each 1-based item. Both
    ''' builders pass 0 as the language.
    ''' </summary>
    Public Function GetAllFields(ByVal FolderID As Long, ByVal LanguageID As Long) As Collection
        Dim recordsAffected As Collection = Nothing
        Try
            recordsAffected = EkContentRef.GetAllFields(FolderID, LanguageID)
        Catch ex As Exception
            recordsAffected = New Collection
            Throw New Exception("[CustomFieldsApi->GetAllFields] : " & ex.Message)
        Finally
            GetAllFields = recordsAffected
        End Try
    End Function

    ''' <summary>
    ''' Overload for ordinary content folders.
    ''' </summary>
    Public Function GetEditableCustomFieldAssignments(ByVal folderID As Object, ByVal editMode As Object) As String
        Return GetEditableCustomFieldAssignments(folderID, editMode, FolderType.Content)
    End Function

    ''' <summary>
    ''' Renders the assignment grid for an existing folder. The root folder (ID 0) gets no
    ''' inheritance checkbox and its checkboxes follow editMode directly. Any other folder looks up
    ''' which folder owns its assignments: if it owns them itself it is breaking inheritance and its
    ''' checkboxes are enabled in edit mode; otherwise they stay disabled and the owner's name is
    ''' shown. On any exception the returned HTML is replaced by the exception message.
    ''' </summary>
    Public Function GetEditableCustomFieldAssignments(ByVal folderID As Object, ByVal editMode As Object, ByVal foldertype As Jallavik.Cms.Common.EkEnumeration.FolderType) As String
        Dim folderMetadataArr As Collection = Nothing
        Dim selectStr As StringBuilder = Nothing
        Dim assignedStr As StringBuilder = Nothing
        Dim fId As Long
        ' Message keys for the header and the inherited-from label; the Catalog folder type swaps
        ' both for catalog wording.
        Dim msgId As String = "title metadata"
        Dim msgInheritedFrom As String = "lbl inherited from folder"
        Const tagsTotal As Integer = 4
        Dim nCtr As Integer = 0
        ' Table id that the client script looks up as cfld_folder_assignment; changing it would
        ' stop enableCheckboxes and valAndSaveCFldAssignments from finding the grid.
        Const rowIdStr As String = "cfld_folder_assignment"

        Try

            Select Case foldertype
            Case FolderType.Catalog
                'title catalog metadata
                msgId = "title catalog metadata"
                msgInheritedFrom = "lbl inherited from"
            End Select

            selectStr = New StringBuilder
            assignedStr = New StringBuilder

            ' Build disabled table with current assignments.
            folderMetadataArr = GetAllFields(folderID, 0)

            selectStr.Append("<div class=""jallavikHeader"">")

            selectStr.Append(GetMessage(msgId))
            ' The folder name is HTML-encoded before going into the header.
            selectStr.Append(" '" & HttpUtility.HtmlEncode(GetFolderName(folderID)) & "'")
            selectStr.Append("</div>")

            selectStr.Append("<div class=""jallavikTopSpace""></div>")

            assignedStr.Append("<table class=""jallavikGrid"" id=""")
            assignedStr.Append(rowIdStr)
            assignedStr.Append(""" width=""100%"">")
            assignedStr.Append(" <tr class=""title-header"">")
            assignedStr.Append("     <td width=""10%"" class=""center"">" & GetMessage("lbl assigned") & "</td>")
            assignedStr.Append("     <td width=""10%"" class=""center"">" & GetMessage("generic required") & "</td>")
            assignedStr.Append("     <td>" & GetMessage("generic name") & "</td>")
            assignedStr.Append(" </tr>")

            ' With no fields the grid is replaced by a single "nothing available" row and no
            ' hidden inputs are written.
            If folderMetadataArr.Count <> 0 Then
                Dim bVal As Boolean
                Dim bBreakInherits As Boolean
                ' Root folder: there is nothing to inherit from, so editability is just editMode
                ' and the owner written to inherit_meta_from is 0.
                If 0 = folderID Then
                    ' At root folder, allow modification (no breaking inheriance):
                    bVal = editMode
                    fId = 0
                Else
                    ' Worked case: folder 12 inheriting from folder 3 in edit mode gives owner 3
                    ' and bBreakInherits False; the inherit box is rendered checked and enabled,
                    ' the label names folder 3, and bVal is False so every Assigned_/Required_ box
                    ' is disabled until the user unchecks inheritance.
                    fId = GetCustFieldFolderAssignmentOwner(folderID)
                    bBreakInherits = (CLng(folderID) = fId)
                    ' The inherit box appears when editing, or read-only when the folder already
                    ' breaks inheritance. It is checked when the folder inherits, since checked
                    ' means "inherit parent configuration".
                    If (editMode Or bBreakInherits) Then
                        selectStr.Append(GetBreakInheritButton(Not bBreakInherits, editMode))
                    End If
                    If Not (bBreakInherits) Then
                        ' The inherited-from note is shown whenever the folder does not own its
                        ' assignments, in edit mode or not.
                        selectStr.Append(" (" & GetMessage(msgInheritedFrom) & " '" & HttpUtility.HtmlEncode(GetFolderName(fId)) & "')" & "<br />" & vbCrLf)
                    End If
                    ' Enable from 'breaking inheriance' button or at root folder:
                    bVal = (bBreakInherits And editMode)
                End If
                ' Hidden owner ID posted with the form; it is 0 at the root.
                selectStr.Append("<input type=""hidden"" name=""inherit_meta_from"" id=""inherit_meta_from"" value=""")
                selectStr.Append(fId)
                selectStr.Append(""" />")

                ' Collects "Assigned_<id> " for every field currently assigned, space separated
                ' with a trailing space, e.g. "Assigned_5 Assigned_9 ". It is posted as
                ' assignedMetadata, and its presence in the form is what lets ProcessCustomFields
                ' run.
                Dim assignedMetadataSb As New System.Text.StringBuilder
                Dim rowClass As String
                ' The Collection is 1-based; odd rows get "row" and even rows "evenrow", so the
                ' first data row is "row".
                For nCtr = 1 To folderMetadataArr.Count
                    If (nCtr Mod 2 = 0) Then
                        rowClass = "evenrow"
                    Else
                        rowClass = "row"
                    End If
                    assignedStr.Append(" <tr class=""" & rowClass & """>")
                    If folderMetadataArr(nCtr)("Assigned") Then
                        assignedMetadataSb.Append("Assigned_" & folderMetadataArr(nCtr)("CustomFieldID"))
                        assignedMetadataSb.Append(" ")
                    End If
                    ' Checkbox ids Assigned_<id> and Required_<id> share the same suffix; the
                    ' client script pairs them by the text after the first underscore.
                    assignedStr.Append("     <td nowrap=""true"" class=""center"">" & BuildCheckBox(folderMetadataArr(nCtr)("Assigned"), "Assigned_" & folderMetadataArr(nCtr)("CustomFieldID"), bVal) & "</td>" & vbCrLf)
                    assignedStr.Append("     <td nowrap=""true"" class=""center"">" & BuildCheckBox(folderMetadataArr(nCtr)("Required"), "Required_" & folderMetadataArr(nCtr)("CustomFieldID"), bVal) & "</td>" & vbCrLf)
                    assignedStr.Append("     <td nowrap=""true"" class=""left"">" & HttpUtility.HtmlEncode(folderMetadataArr(nCtr)("CustomFieldName")) & "</td>" & vbCrLf)
                    assignedStr.Append(" </tr>")
                Next
                assignedStr.Append("<input type=""hidden"" name=""assignedMetadata"" id=""assignedMetadata"" value=""").Append(assignedMetadataSb.ToString()).Append(""" />")
                selectStr.Append(assignedStr)
            Else
                selectStr.Append("<table class=""jallavikGrid"" width=""100%""><tr><td>" & GetMessage("msg nothing available") & "</td></tr>")
            End If
            selectStr.Append("</table>")
            ' The script is appended only in edit mode and after the table, because it calls
            ' enableCheckboxes immediately and needs the table and inherit box already in the
            ' page.
            If editMode Then
                selectStr.Append(GetJavascriptFunctions())
            End If

        Catch ex As Exception
            ' Any failure discards the partial HTML and returns the exception message as the
            ' result.
            selectStr.Length = 0
            selectStr.Append(ex.Message)
        Finally
            GetEditableCustomFieldAssignments = selectStr.ToString()
            folderMetadataArr = Nothing
            selectStr = Nothing
            assignedStr = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Overload for ordinary content folders.
    ''' </summary>
    Public Function AddNewEditableCustomFieldAssignments(ByVal parentfolderid As Long) As String
        Return AddNewEditableCustomFieldAssignments(parentfolderid, FolderType.Content)
    End Function

    ''' <summary>
    ''' Renders the assignment grid for a folder that does not exist yet, using the parent's fields.
    ''' It is always in edit mode: the inherit box starts checked and enabled, and the checkboxes
    ''' are rendered enabled, but enableCheckboxes in the appended script disables them on load
    ''' because inheritance is checked. Unchecking the box enables them for a custom set.
    ''' </summary>
    Public Function AddNewEditableCustomFieldAssignments(ByVal parentfolderid As Long, ByVal foldertype As Jallavik.Cms.Common.EkEnumeration.FolderType) As String
        Dim folderMetadataArr As Collection = Nothing
        Dim selectStr As StringBuilder = Nothing
        Dim assignedStr As StringBuilder = Nothing
        Dim fId As Long
        Dim bVal As Boolean = True
        Dim bBreakInherits As Boolean
        Dim bEditMode As Boolean = True
        Dim msgId As String = "title metadata"
        Dim msgInheritedFrom As String = "lbl inherited from folder"
        Const tagsTotal As Integer = 4
        Dim nCtr As Integer = 0
        Const rowIdStr As String = "cfld_folder_assignment"

        Try
            Select Case foldertype
            Case FolderType.Catalog
                'title catalog metadata
                msgId = "title catalog metadata"
                msgInheritedFrom = "lbl inherited from"
            End Select
            selectStr = New StringBuilder
            assignedStr = New StringBuilder

            ' Build disabled table with current assignments.
            folderMetadataArr = GetAllFields(parentfolderid, 0)

            selectStr.Append("<div class=""jallavikHeader"">")
            selectStr.Append(GetMessage(msgId) & vbCrLf)
            selectStr.Append("</div>")

            selectStr.Append("<div class=""jallavikTopSpace""></div>")

            assignedStr.Append("<table class=""jallavikGrid jallavikBorder"" width=""100%"" id=""" & rowIdStr & """>")
            assignedStr.Append("<tr class=""title-header"">")
            assignedStr.Append("<td width=""10%"" class=""center"">" & GetMessage("lbl assigned") & "</td>")
            assignedStr.Append("<td width=""10%"" class=""center"">" & GetMessage("generic required") & "</td>")
            assignedStr.Append("<td>" & GetMessage("generic name") & "</td>")
            assignedStr.Append("</tr>")

            If folderMetadataArr.Count <> 0 Then
                ' Content can only be added from root folder, making this the
                ' folder on which folder metadata assignments are made:
                fId = GetCustFieldFolderAssignmentOwner(parentfolderid)

                selectStr.Append("<input type=""hidden"" name=""inherit_meta_from"" id=""inherit_meta_from"" value=""")
                selectStr.Append(fId)
                selectStr.Append(""" />")

                ' Checked inherit box and bVal True: the server enables every checkbox and leaves
                ' disabling to the client script.
                bBreakInherits = True
                selectStr.Append(GetBreakInheritButton(bBreakInherits, bEditMode))
                selectStr.Append(" (" & GetMessage(msgInheritedFrom) & " '" & HttpUtility.HtmlEncode(GetFolderName(fId)) & "')" & vbCrLf)
                selectStr.Append("<br />" & vbCrLf)
                ' Enable from 'breaking inheriance' button or at root folder:
                bVal = bBreakInherits

                Dim assignedMetadataSb As New System.Text.StringBuilder
                Dim rowClass As String = ""
                For nCtr = 1 To folderMetadataArr.Count
                    If (nCtr Mod 2 = 0) Then
                        rowClass = "evenrow"
                    Else
                        rowClass = "row"
                    End If
                    ' Same assignedMetadata list as the existing-folder grid, built from the
                    ' parent's current assignments.
                    If folderMetadataArr(nCtr)("Assigned") Then
                        assignedMetadataSb.Append("Assigned_" & folderMetadataArr(nCtr)("CustomFieldID"))
                        assignedMetadataSb.Append(" ")
                    End If
                    assignedStr.Append("<tr class=""" & rowClass & """>")
                    assignedStr.Append("<td nowrap=""true"" class=""center"">" & BuildCheckBox(folderMetadataArr(nCtr)("Assigned"), "Assigned_" & folderMetadataArr(nCtr)("CustomFieldID"), bVal) & "</td>" & vbCrLf)
                    assignedStr.Append("<td nowrap=""true"" class=""center"">" & BuildCheckBox(folderMetadataArr(nCtr)("Required"), "Required_" & folderMetadataArr(nCtr)("CustomFieldID"), bVal) & "</td>" & vbCrLf)
                    assignedStr.Append("<td nowrap=""true"" class=""Left"">" & HttpUtility.HtmlEncode(folderMetadataArr(nCtr)("CustomFieldName")) & "</td>" & vbCrLf)
                    assignedStr.Append("</tr>")
                Next
                assignedStr.Append("<input type=""hidden"" name=""assignedMetadata"" id=""assignedMetadata"" value=""").Append(assignedMetadataSb.ToString().TrimEnd(","c)).Append(""" />")
                selectStr.Append(assignedStr)
            Else
                ' The empty case writes a single message row.
                selectStr.Append("<tr class=""title-header""><td>" & GetMessage("msg nothing available") & "</td></tr>")
            End If
            selectStr.Append("</table>")
            ' The script is always appended here since this grid is always editable.
            selectStr.Append(GetJavascriptFunctions())
        Catch ex As Exception
            selectStr.Length = 0
            selectStr.Append(ex.Message)
        Finally
            AddNewEditableCustomFieldAssignments = selectStr.ToString()
            folderMetadataArr = Nothing
            selectStr = Nothing
            assignedStr = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Saves the submitted assignments for a folder. It reads three posted values: assignedMetadata
    ''' (the list written by the grid), break_inherit_button, and folder_cfld_assignments (names of
    ''' checked boxes written by valAndSaveCFldAssignments). It first sets every field bound to the
    ''' folder, and the -1 row, to unassigned, then reassigns the checked ones, and finally updates
    ''' folder metadata through EkContentRef. The declared return type is Object, and it returns
    ''' Nothing both on the early exit and at the end.
    ''' </summary>
    Public Function ProcessCustomFields(ByVal folderID As Long)
        Dim assignedMetadataStr As String = ""
        Dim reqMetadataStr As String = ""
        Dim vallist As Object
        Dim idx As Object
        Dim ctr As Object = Nothing
        Dim reqArr As Object = Nothing
        Dim assignedPrefix As Object
        Dim requiredPrefix As Object
        Dim requiredCfldStr As String = ""
        Dim fieldString As Object = String.Empty
        Dim i As Object
        Dim flds As Object
        Dim fldInfo As Object
        Dim customFields As Collection = Nothing
        Dim data As Collection
        Dim assignedMetadataArr As ArrayList
        Dim unassignedMetadataArr As ArrayList
        Dim metadataByFolderList As List(Of ContentMetaData)
        Dim parentFolder As FolderData

        'IF Assigned in hidden form value is nothing then we do not want to process Content Fields -- return nothing.
        If (Jallavik.Cms.Common.EkFunctions.IsContextValid()) Then
            If (IsNothing(HttpContext.Current.Request.Form("assignedMetadata"))) Then
                Return Nothing
            End If
        End If

        ' Without a valid HTTP context this check and the form reads are skipped, so processing
        ' continues with empty posted strings.
        If (Jallavik.Cms.Common.EkFunctions.IsContextValid()) Then
            ' Trim of a missing form value yields an empty string, which the next step replaces
            ' with "on".
            fieldString = Trim(HttpContext.Current.Request.Form("break_inherit_button"))
        End If

        If fieldString = "" Then
            fieldString = "on"
        End If

        If (Jallavik.Cms.Common.EkFunctions.IsContextValid()) Then
            ' folder_cfld_assignments is the space-separated list of checked Assigned_/Required_
            ' names, e.g. "Assigned_5 Required_5 Assigned_7 "; it is empty when the client left
            ' the folder inheriting.
            assignedMetadataStr = HttpContext.Current.Request.Form("folder_cfld_assignments")
            reqMetadataStr = HttpContext.Current.Request.Form("assignedMetadata")
        End If


        'first turn off all that are currently on.
        flds = GetFieldsByFolder(folderID, 0)

        ' Clears each currently bound field so that anything not re-checked below ends up
        ' unassigned and not required.
        For Each fldInfo In flds
            data = New Collection
            data.Add(CStr(folderID), "FolderID", Nothing, Nothing)
            data.Add(fldInfo("CustomFieldID"), "CustomFieldID", Nothing, Nothing)
            data.Add("0", "Assigned", Nothing, Nothing)
            data.Add("0", "Required", Nothing, Nothing)
            AssignFieldToFolder(data)
            data = Nothing
        Next

        ' Uncheck Create Multiple Content:
        data = New Collection
        ' The -1 CustomFieldID row is also cleared here; it is set again below only when nothing
        ' is checked.
        data.Add(CStr(folderID), "FolderID", Nothing, Nothing)
        data.Add("-1", "CustomFieldID", Nothing, Nothing)
        data.Add("0", "Assigned", Nothing, Nothing)
        data.Add("0", "Required", Nothing, Nothing)
        AssignFieldToFolder(data)
        data = Nothing

        'Now turn on those that are CHECKED
        If ((fieldString <> "") Or (folderID = 0)) Then
            customFields = New Collection
            ctr = 0
            assignedPrefix = "Assigned_"
            requiredPrefix = "Required_"

            ' Parse example: "Assigned_5 Required_5 Assigned_7" splits into three tokens; reqArr
            ' gets "5" and "7" (ctr = 2) and customFields gets key "5". reqArr is sized to the
            ' token count, which always suffices because each token adds at most one entry.
            If Len(assignedMetadataStr) <> 0 Then
                assignedMetadataStr = Trim(assignedMetadataStr)
                vallist = Split(assignedMetadataStr, " ")
                ReDim reqArr(UBound(vallist))

                For idx = LBound(vallist) To UBound(vallist)
                    i = vallist(idx)
                    ' InStr matches the prefix anywhere in the token, not only at its start; Mid
                    ' then drops the first Len(prefix) characters.
                    If (InStr(i, assignedPrefix) > 0) Then
                        reqArr(ctr) = Mid(i, Len(assignedPrefix) + 1)
                        ctr += 1
                    End If
                    If InStr(i, requiredPrefix) > 0 Then
                        requiredCfldStr = Trim(Mid(i, Len(requiredPrefix) + 1))
                        ' Collection.Add raises a duplicate-key error if the same Required_ ID
                        ' appears twice.
                        If Len(requiredCfldStr) <> 0 Then
                            customFields.Add("1", requiredCfldStr, Nothing, Nothing)
                        End If
                    End If
                Next

            End If

            ' Continuing the example: field 5 is saved as Assigned 1, Required 1 and field 7 as
            ' Assigned 1, Required 0.
            If (ctr > 0) Then

                For idx = 0 To ctr - 1
                    data = New Collection
                    data.Add(CStr(folderID), "FolderID", Nothing, Nothing)
                    data.Add(CStr(reqArr(idx)), "CustomFieldID", Nothing, Nothing)
                    data.Add("1", "Assigned", Nothing, Nothing)
                    If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(customFields, CStr(reqArr(idx))) Then
                        data.Add("1", "Required", Nothing, Nothing)
                    Else
                        data.Add("0", "Required", Nothing, Nothing)
                    End If
                    AssignFieldToFolder(data)
                    data = Nothing
                Next

            Else '' In this situation ALL were unchecked, which means we should save the certain assignment on multiply (-1)
                ' With nothing checked, a non-root folder gets the -1 row assigned instead; the
                ' root folder is left with no assignments.
                If folderID <> 0 Then
                    data = New Collection
                    data.Add(CStr(folderID), "FolderID", Nothing, Nothing)
                    data.Add("-1", "CustomFieldID", Nothing, Nothing)
                    data.Add("1", "Assigned", Nothing, Nothing)
                    data.Add("0", "Required", Nothing, Nothing)
                    AssignFieldToFolder(data)
                    data = Nothing
                End If
            End If
        End If

        ' Metadata process

        If ((fieldString <> "") Or (folderID = 0)) Then
            ' Both calls receive the list posted as assignedMetadata and the submitted
            ' folder_cfld_assignments list; the resulting ArrayLists are converted to Int64 arrays
            ' for the folder update calls.
            assignedMetadataArr = EkContentRef.NewAssignedFields(reqMetadataStr, assignedMetadataStr)
            unassignedMetadataArr = EkContentRef.UnAssignedFields(reqMetadataStr, assignedMetadataStr)

            ' Deactivation runs before activation.
            If unassignedMetadataArr.Count > 0 Then
                EkContentRef.DeactivateMetadataToFolder(folderID, unassignedMetadataArr.ToArray(Type.GetType("System.Int64")))
            End If

            ' When no IDs come back as newly assigned, the folder's current metadata IDs are
            ' collected and, if the folder inherits metadata, activated on its parent folder.
            If assignedMetadataArr.Count > 0 Then
                EkContentRef.ActivateMetadataToFolder(folderID, assignedMetadataArr.ToArray(Type.GetType("System.Int64")))
            Else
                'Inherit from parent
                metadataByFolderList = EkContentRef.GetMetadataByFolder(folderID)
                For Each metadataByFolder As ContentMetaData In metadataByFolderList
                    assignedMetadataArr.Add(metadataByFolder.Id)
                Next

                ' GetFolderById is called with the folder's own ID; its ParentId is the target of
                ' the activation.
                parentFolder = EkContentRef.GetFolderById(folderID)
                If parentFolder.IsMetaInherited Then
                    EkContentRef.ActivateMetadataToFolder(parentFolder.ParentId, assignedMetadataArr.ToArray(Type.GetType("System.Int64")))
                End If
            End If
        Else
            EkContentRef.UpdateMetadataToFolder(folderID)
        End If

    End Function

    ''' <summary>
    ''' True when the folder owns its own assignments, i.e. its MetaInheritedFrom equals its ID.
    ''' Example: folder 12 with owner 12 gives True; with owner 3 gives False.
    ''' </summary>
    Public Function IsFolderBreakingCustFieldinheritance(ByVal folderID As Long) As Boolean
        Dim f As Long
        f = GetCustFieldFolderAssignmentOwner(folderID)
        Return (folderID = f)

    End Function

    Public Function GetCustFieldFolderAssignmentOwner(ByVal folderID As Long) As Long
        ' Returns the ID of the folder that an assgined custom meta field is'
        ' inherited-from. If the field is explicitly assigned to the folder,
        ' the folder ID is returned.
        Dim FolderOwner As Long
        Try
            FolderOwner = 0
            ' Any error in the lookup is rethrown with the method name prefixed, so the Finally
            ' assignment does not reach the caller in that case.
            FolderOwner = EkContentRef.GetFolderById(folderID).MetaInheritedFrom
        Catch ex As Exception
            Throw New Exception("[CustomFieldsApi->GetCustFieldFolderAssignmentOwner] : " & ex.Message)
        Finally
            GetCustFieldFolderAssignmentOwner = FolderOwner
        End Try
    End Function

    ''' <summary>
    ''' Keeps only the metadata entries whose TypeID is a field bound to the folder, applying that
    ''' field's Required flag to each kept entry, in input order.
    ''' </summary>
    Public Function FilterFieldsByFolder(ByVal cMetadataTypes() As ContentMetaData, ByVal folderID As Long) As ContentMetaData()
        'Filters custom meta bag assigned to content to only those fields available
        'for the folder the content is in.
        Dim enabledFields As Collection
        Dim enabledFieldHash As Hashtable
        Dim enabledField As Collection
        Dim metaDataFormArr() As ContentMetaData
        Dim idx As Long
        Dim idx2 As Long
        Dim newArrSize As Long
        Try
            idx2 = 0
            enabledFields = EkContentRef.GetFieldsByFolder(folderID, 0)
            ' Keyed by CustomFieldID as a string, since TypeID is converted with CStr for the
            ' lookups. A field ID appearing twice in the folder list makes Hashtable.Add throw,
            ' which surfaces as the wrapped exception.
            enabledFieldHash = New Hashtable
            For Each enabledField In enabledFields
                enabledFieldHash.Add(CStr(enabledField("CustomFieldID")), enabledField("Required"))
            Next
            newArrSize = enabledFieldHash.Count
            ' ReDim takes an upper bound, so this holds one more slot than there are bound fields;
            ' the Finally block trims it to the number actually kept.
            ReDim metaDataFormArr(newArrSize)
            ' Example: bound fields {5: required, 9: not required} and input TypeIDs 3, 5, 9 give
            ' a two-element result [5 required, 9 not required].
            For idx = 0 To (cMetadataTypes.Length() - 1)
                If (enabledFieldHash.Contains(CStr(cMetadataTypes.GetValue(idx).TypeID))) Then
                    cMetadataTypes.GetValue(idx).Required = enabledFieldHash(CStr(cMetadataTypes.GetValue(idx).TypeID))
                    metaDataFormArr.SetValue(cMetadataTypes.GetValue(idx), idx2)
                    idx2 = idx2 + 1
                End If
            Next

        Catch ex As Exception
            Throw New Exception("[CustomFieldsApi->FilterFieldsByFolder] : " & ex.Message)
        Finally
            ' With no matches idx2 is 0, and ReDim Preserve to -1 yields an empty array rather
            ' than Nothing.
            ReDim Preserve metaDataFormArr(idx2 - 1)
            FilterFieldsByFolder = metaDataFormArr
            enabledFields = Nothing
            enabledFieldHash = Nothing
            enabledField = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Turns the product type's attributes into metadata entries for the form, skipping any whose
    ''' status is Disabled. Each entry's value is the entry's current value when attributes holds
    ''' one with the same attribute type ID, otherwise the attribute's default.
    ''' </summary>
    Public Function FilterProductAttributesByType(ByVal attributes As List(Of Commerce.EntryAttributeData), productTypeId As Long, ByVal producttypeAttributeList As List(Of Commerce.ProductTypeAttributeData)) As ContentMetaData()

        Dim productTypeApi As Commerce.ProductType
        Dim productTypeAttributes As New List(Of Commerce.ProductTypeAttributeData)

        Dim cms_metadata As New List(Of ContentMetaData)

        Try
            productTypeApi = New Commerce.ProductType(RequestInformationRef)
            ' A supplied list is used as is; only a null list triggers a lookup by productTypeId.
            If producttypeAttributeList IsNot Nothing Then
                productTypeAttributes = producttypeAttributeList
            Else
                productTypeAttributes = productTypeApi.GetAttributeList(productTypeId)
            End If

            For index As Integer = 0 To productTypeAttributes.Count - 1
                If productTypeAttributes(index).ActiveStatus <> ProductTypeAttributeStatus.Disabled Then
                    Dim metaData As New ContentMetaData
                    Dim pos As Integer = -1

                    metaData.TypeId = productTypeAttributes(index).Id
                    ' Title holds the data type mapped through EkFunctions.attributeTypeMap, while
                    ' TypeName below holds the attribute name.
                    metaData.Title = Jallavik.Cms.Common.EkFunctions.attributeTypeMap(productTypeAttributes(index).DataType)
                    metaData.Required = False
                    metaData.RemoveDuplicate = True

                    ' Boolean defaults become "Yes" or an empty DefaultText, while Text below
                    ' falls back to DefaultValue.ToString, so a false default gives DefaultText ""
                    ' but Text "False".
                    If productTypeAttributes(index).DataType = ProductTypeAttributeDataType.Boolean Then
                        If productTypeAttributes(index).DefaultValue = True Then
                            metaData.DefaultText = "Yes"
                        Else
                            metaData.DefaultText = ""
                        End If
                    Else
                        metaData.DefaultText = productTypeAttributes(index).DefaultValue
                    End If

                    metaData.Editable = True

                    metaData.TagType = "100"
                    metaData.TypeName = productTypeAttributes(index).Name

                    ' Linear lookup by attribute type ID; -1 means the entry has no value for this
                    ' attribute.
                    pos = attributeExists(attributes, productTypeAttributes(index).Id)
                    If (pos > -1) Then
                        metaData.Text = attributes(pos).CurrentValue
                    Else
                        metaData.Text = productTypeAttributes(index).DefaultValue.ToString
                    End If

                    cms_metadata.Add(metaData)
                End If
            Next
        Catch ex As Exception
            ' Logs, then rethrows with the original stack, so the caller receives the exception
            ' and no array.
            EkException.LogException(ex)
            Throw
        Finally
            FilterProductAttributesByType = cms_metadata.ToArray
        End Try
    End Function

    ''' <summary>
    ''' Always looks the attributes up by productTypeId, since it passes a null list.
    ''' </summary>
    Public Function FilterAttributesByType(ByVal attributes As List(Of Commerce.EntryAttributeData), productTypeId As Long) As ContentMetaData()
        Dim productTypeAttributeList As List(Of Commerce.ProductTypeAttributeData) = Nothing
        FilterAttributesByType = FilterProductAttributesByType(attributes, productTypeId, productTypeAttributeList)
    End Function

    ''' <summary>
    ''' Returns the index of the first element whose AttributeTypeId matches, or -1 when none does,
    ''' including for an empty list.
    ''' </summary>
    Private Function attributeExists(ByVal attributes As List(Of Commerce.EntryAttributeData), attributeId As Long) As Integer
        Dim i As Integer
        attributeExists = -1
        For i = 0 To attributes.Count - 1
            If (attributes(i).AttributeTypeId = attributeId) Then
                Return i
            End If
        Next
    End Function

    ''' <summary>
    ''' Reads FolderName from the folder info collection; callers HTML-encode it. Errors are
    ''' rethrown with the method name prefixed.
    ''' </summary>
    Public Function GetFolderName(ByVal folderID As Long) As String
        ' Get selected folder's name:
        Dim folderData As Collection
        Try
            folderData = EkContentRef.GetFolderInfov2_0(folderID)
            GetFolderName = folderData("FolderName")
        Catch ex As Exception
            GetFolderName = ""
            Throw New Exception("[CustomFieldsApi->GetFolderName] : " & ex.Message)
        Finally
            'nothing to do 
        End Try
    End Function

    ''' <summary>
    ''' Renders search results as HTML. Non-image results become rows of one table in result order;
    ''' image library items are held back and emitted afterwards in a second table, separated by
    ''' horizontal rules. An empty result collection returns the plain text "no data.".
    ''' </summary>
    Public Function FormatSearchResults(ByVal results As Collection, ByVal StyleInfo As String) As String
        Const MaxThumbnailsPerRow As String = "5"
        Const DefaultTitle As String = ""
        Const DefaultText As String = ""

        Dim thumbnailUrl As String
        Dim thumbnailImageURL As String = ""
        Dim targetURL As String
        Dim resultsTitle As String
        Dim resultText As String
        Dim anchorInsert As String
        Dim oddRow As Boolean
        Dim addDivider As Boolean

        Dim searchtabletag As System.Text.StringBuilder
        Dim iconHelper As String

        Dim addedImageCount As Long
        Dim arrRes As Collection
        Dim arrImages As Collection
        Dim evenoddstyle As String

        Dim imageCell As String
        Dim servUrl As String

        Dim isImage As Boolean
        Dim isLink As Boolean
        Dim isFile As Boolean
        Dim isDocument As Boolean

        Try
            searchtabletag = New System.Text.StringBuilder()

            FormatSearchResults = ""
            addDivider = False
            addedImageCount = 0
            arrImages = New Collection
            servUrl = ""
            '' Add images at top of table
            If (results.Count) Then
                searchtabletag.Append("<table width=""100%"" " + " class=""jallavikMetadataForm"">")
                searchtabletag.Append("<tr><td width=""20%"">&nbsp;&nbsp;</td><td width=""80%"">&nbsp;</td></tr>")
                oddRow = False
                ' Each result is a Collection read by key; ContentType goes through CInt, so a
                ' missing or non-numeric value raises, and the error is rethrown with the method
                ' name prefixed.
                For Each result As Collection In results
                    targetURL = ""

                    isLink = False
                    isFile = False
                    isImage = False
                    isDocument = False

                    ' For ContentType 7 with a LibraryFilename, leading slashes are removed and
                    ' LibraryTypeID chooses the kind: 1 image, 3 link, 2 no extra flag, 4 or any
                    ' other value document. Without LibraryFilename the item is handled like other
                    ' content.
                    If (CInt(result("ContentType")) = 7) Then

                        If (Jallavik.Cms.Common.EkFunctions.DoesKeyExist(result, "LibraryFilename")) Then
                            thumbnailImageURL = TrimLeadingSlash(result("LibraryFilename"))
                            isFile = True
                            If (result("LibraryTypeID") = 1) Then
                                isImage = True
                            ElseIf (result("LibraryTypeID") = 2) Then
                                'multimedia
                            ElseIf (result("LibraryTypeID") = 3) Then
                                isLink = True
                            ElseIf (result("LibraryTypeID") = 4) Then
                                isDocument = True
                            Else
                                isDocument = True
                            End If

                        End If
                    End If
                    ' collect images
                    If (isDocument = False) Then
                        If (isFile = True) Then
                            If (isImage) Then
                                ' Image items build a cell with the thumbnail linked to the file
                                ' and the teaser beside it; the cell is stored rather than
                                ' appended, keyed by a running count starting at 1.
                                thumbnailUrl = Jallavik.Cms.Common.EkFunctions.GetThumbnailForContent(thumbnailImageURL)
                                Dim thumbNameParts() As String = Split(thumbnailImageURL, "/")
                                resultsTitle = HttpUtility.HtmlEncode(result("Title"))
                                anchorInsert = servUrl & thumbnailImageURL
                                targetURL = " target=""_blank"" "
                                imageCell = "<td class=""search_result_image_cell"" "
                                imageCell = imageCell + "width=""10%"" "
                                imageCell = imageCell + ">"
                                imageCell = imageCell + "<table width=""100%"" class=""jallavikMetadataForm"">"
                                imageCell = imageCell + "<tr><td>"
                                imageCell = imageCell + "<a " & targetURL & "style='" & StyleInfo & "' href='" & anchorInsert & "'>"
                                imageCell = imageCell + "<img src=""" + servUrl + thumbnailUrl + """ & alt=""" + resultsTitle + """ class=""search_result"" >&nbsp;"
                                imageCell = imageCell + "&nbsp;"
                                imageCell = imageCell + "</a></td></tr></table></td>"
                                imageCell = imageCell & "<td class=""Left"" valign=""top"">" & result("ContentTeaser") & "</td>"
                                imageCell = imageCell & "</tr>"

                                addedImageCount = addedImageCount + 1
                                arrImages.Add(imageCell, CStr(addedImageCount), Nothing, Nothing)
                            Else

                                ' oddRow flips once per rendered row and is shared between file
                                ' rows and content rows, so the first row gets
                                ' "search_result_oddrow".
                                oddRow = Not oddRow
                                If (oddRow) Then
                                    evenoddstyle = "search_result_oddrow"
                                    searchtabletag.Append("<tr class=""search_result_oddrow"">")
                                Else
                                    evenoddstyle = "search_result_evenrow"
                                    searchtabletag.Append("<tr class=""search_result_evenrow"">")
                                End If
                                iconHelper = "&nbsp;"

                                ' Icon takes precedence over ImageUrl; an empty ImageUrl leaves
                                ' just the non-breaking space.
                                If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(result, "Icon") Then
                                    iconHelper = result("Icon")
                                ElseIf Jallavik.Cms.Common.EkFunctions.DoesKeyExist(result, "ImageUrl") Then
                                    If result("ImageUrl") <> "" Then
                                        iconHelper = "<img src=""" & result("ImageUrl") & """ alt=""" & result("CommonName") & """>"
                                    End If
                                End If
                                iconHelper = iconHelper + "&nbsp;"

                                ' Links use the stored file name as the href; other files prefix
                                ' servUrl. The replacements swap the generic document icon and
                                ' label for link or library-file ones.
                                If (isLink) Then
                                    anchorInsert = thumbnailImageURL
                                    iconHelper = Replace(iconHelper, "icon_document.gif", "btn_link-nm.gif")
                                    iconHelper = Replace(iconHelper, "HTML Content", "Library Hyperlink")

                                Else
                                    anchorInsert = servUrl & thumbnailImageURL
                                    iconHelper = Replace(iconHelper, "icon_document.gif", "icon_library_item.gif")
                                    iconHelper = Replace(iconHelper, "HTML Content", "Library File")
                                End If

                                resultsTitle = HttpUtility.HtmlEncode(result("Title"))
                                targetURL = " target=""_blank"" "
                                searchtabletag.Append("<td nowrap=""true"" class=""Left"" class=""" & evenoddstyle & """>")
                                searchtabletag.Append(iconHelper + "<a " & targetURL & "style='" & StyleInfo & "' href='" & anchorInsert & "'>")
                                searchtabletag.Append(resultsTitle & "</a></td>")
                                searchtabletag.Append("<td class=""Left"" vclass=""center"" class=""" & evenoddstyle & """>" & result("ContentTeaser") & "</td>")
                                searchtabletag.Append("</tr>")


                            End If
                        Else
                            oddRow = Not oddRow
                            If (oddRow) Then
                                evenoddstyle = "search_result_oddrow"
                                searchtabletag.Append("<tr class=""search_result_oddrow"">")
                            Else
                                evenoddstyle = "search_result_evenrow"
                                searchtabletag.Append("<tr class=""search_result_evenrow"">")
                            End If
                            targetURL = " target=""_blank"" "
                            ' ContentType chooses the link: 2 uses ekfrm, 7 the library view with
                            ' folder and language, everything else id.
                            If (CInt(result("ContentType")) = 2) Then
                                anchorInsert = "index.asp?ekfrm=" & result("ContentId")
                            ElseIf (CInt(result("ContentType")) = 7) Then
                                anchorInsert = "index.asp?parent_id=" & result("FolderID") & "&action=ViewLibraryItem_Anonymous&LangType=" & result("Language") & "&id=" & result("ContentId")
                            Else
                                anchorInsert = "index.asp?id=" & result("ContentId")
                            End If
                            iconHelper = "&nbsp;"
                            If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(result, "Icon") Then
                                iconHelper = result("Icon")
                            ElseIf Jallavik.Cms.Common.EkFunctions.DoesKeyExist(result, "ImageUrl") Then
                                If result("ImageUrl") <> "" Then
                                    iconHelper = "<img src=""" & result("ImageUrl") & """ alt=""" & result("CommonName") & """>"
                                End If
                            End If
                            iconHelper = iconHelper + "&nbsp;"

                            resultsTitle = HttpUtility.HtmlEncode(result("Title"))

                            ' Spaces in the encoded title become &nbsp; so the title cell does not
                            ' wrap.
                            resultsTitle = Replace(resultsTitle, " ", "&nbsp;")

                            resultText = result("ContentTeaser")
                            ' Replaces only spaces outside tags: a space matches when the text
                            ' after it reaches "<" or the end before any ">". Example: "a b <img
                            ' alt=x>" becomes "a&nbsp;b&nbsp;<img alt=x>", leaving the space
                            ' inside the tag.
                            resultText = System.Text.RegularExpressions.Regex.Replace(resultText, " (?=[^>]*(<|$))", "&nbsp;")
                            If (addDivider) Then
                                searchtabletag.Append(MakeSpacedLine(1, 2))
                            End If
                            searchtabletag.Append("<tr><td nowrap=""true"" class=""Left"" vclass=""center"" class=""" + evenoddstyle + """>" + iconHelper + "<a " & targetURL & "style='" & StyleInfo & "' href='" & anchorInsert & "'>" + resultsTitle + "</a>&nbsp;&nbsp;</td>")
                            searchtabletag.Append("<td nowrap=""true"" class=""Left"" vclass=""center"" class=""" + evenoddstyle + """>" + resultText + "</td>")
                            searchtabletag.Append("</tr>")
                        End If
                    End If

                Next result
                searchtabletag.Append("</table>")

                searchtabletag.Append("<table width=""100%"" class=""jallavikMetadataForm"">")
                ' Each stored image cell is preceded by a spaced rule, and one more closes the
                ' list.
                If (arrImages.Count <> 0) Then

                    For Each imgCtrl As Object In arrImages
                        searchtabletag.Append(MakeSpacedHR(1, 2))
                        searchtabletag.Append(imgCtrl)
                    Next
                    searchtabletag.Append(MakeSpacedHR(1, 2))
                End If
                searchtabletag.Append("</table>")

            Else
                searchtabletag.Append("no data.")
            End If
            arrImages = Nothing
            FormatSearchResults = searchtabletag.ToString()

        Catch ex As Exception
            Throw New Exception("[CustomFieldsApi->FormatSearchResults] : " & ex.Message)
        Finally
            searchtabletag = Nothing
            arrRes = Nothing
            arrImages = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds a checkbox for the assignment grid. Example: (True, "Assigned_5", False) gives a
    ''' checked, disabled box with name and id Assigned_5. Every box calls
    ''' assignmentCheckboxClicked, defined in the GetJavascriptFunctions script, so pages using it
    ''' need that script.
    ''' </summary>
    Public Shared Function BuildCheckBox(ByVal checked As Boolean, ByVal elementName As String, ByVal elementEnabled As Boolean) As String
        Dim cb_string As String
        ' create control string:
        cb_string = "<input type=""checkbox"" "
        ' checked:
        If checked Then
            cb_string = cb_string & " checked=""true"" "
        End If
        ' control name/id:
        If Len(elementName) Then
            ' An empty name omits both name and id, and the client script locates boxes by id.
            cb_string = cb_string & " name=""" & elementName & """"
            cb_string = cb_string & " id=""" & elementName & """"
        End If
        If Not (elementEnabled) Then
            cb_string = cb_string & " disabled=""true"" "
        End If
        ' code/end of control string:
        cb_string = cb_string + " onclick=""assignmentCheckboxClicked(this);"" " & " >"

        Return (cb_string)
    End Function

    ''' <summary>
    ''' Removes every leading "/", e.g. "//lib/a.jpg" becomes "lib/a.jpg"; an empty string is
    ''' returned unchanged.
    ''' </summary>
    Public Shared Function TrimLeadingSlash(ByVal inText As String) As String
        'function to remove leading slashes
        Dim RetVal As String
        RetVal = inText
        Do While Left(RetVal, 1) = "/"
            RetVal = Right(RetVal, Len(RetVal) - 1)
        Loop
        TrimLeadingSlash = RetVal
    End Function

    ''' <summary>
    ''' Builds table rows forming a black separator line with wrapCount white spacer rows above and
    ''' below, each in a cell spanning colSpan columns. wrapCount 1 gives three rows; 0 or less
    ''' gives only the black row.
    ''' </summary>
    Public Shared Function MakeSpacedLine(ByVal wrapCount As Long, ByVal colSpan As String) As String
        Dim wrapStr As String = ""
        Dim idx As Long

        For idx = 1 To wrapCount
            wrapStr = wrapStr & "<tr><td colspan=""" & colSpan & """>" + "<table width=""100%"" class=""jallavikMetadataForm"">"
            wrapStr = wrapStr & "<tr><td style=""background-color:white;""></td></tr></table></td></tr>"
        Next

        wrapStr = wrapStr & "<tr><td colspan=""" & colSpan & """>" + "<table width=""100%"" class=""jallavikMetadataForm"">"
        wrapStr = wrapStr & "<tr><td style=""background-color:black;""></td></tr></table></td></tr>"
        For idx = 1 To wrapCount
            wrapStr = wrapStr & "<tr><td colspan=""" & colSpan & """>" + "<table width=""100%"" class=""jallavikMetadataForm"">"
            wrapStr = wrapStr & "<tr><td style=""background-color:white;""></td></tr></table></td></tr>"
        Next


        MakeSpacedLine = wrapStr
    End Function

    ''' <summary>
    ''' Same layout as MakeSpacedLine but with &amp;nbsp; spacer rows around an hr element; (1, 2)
    ''' yields three two-column rows.
    ''' </summary>
    Public Shared Function MakeSpacedHR(ByVal wrapCount As Long, ByVal colSpan As String) As String
        Dim wrapStr As String = ""
        Dim idx As Long

        For idx = 1 To wrapCount
            wrapStr = wrapStr & "<tr><td colspan=""" & colSpan & """>&nbsp;</td></tr>"
        Next

        wrapStr = wrapStr & "<tr><td colspan=""" & colSpan & """><hr></td></tr>"
        For idx = 1 To wrapCount
            wrapStr = wrapStr & "<tr><td colspan=""" & colSpan & """>&nbsp;</td></tr>"
        Next

        MakeSpacedHR = wrapStr
    End Function

    ''' <summary>
    ''' When showFlag is False a hidden input replaces the box, carrying value "on" only if
    ''' checkFlag is set, so the form still posts the field without showing a control.
    ''' </summary>
    Public Shared Function MakeSearchCheckBox(ByVal szName As String, ByVal szLabel As String, ByVal showFlag As Boolean, ByVal checkFlag As Boolean, ByVal formatting As String, Optional ByVal SetDisabled As Boolean = False) As String
        ' Creates HTML for a checkbox to appear on a form.
        Dim returnStr As String
        Dim disabled As String

        If showFlag Then
            If SetDisabled Then
                disabled = " DISABLED "
            Else
                disabled = ""
            End If
            returnStr = "<input type=""checkbox"" name=""" & szName & """ " & MakeCheckedString(checkFlag) & disabled & " />" & "<label for=""" & szName & """>" & szLabel & "</label>" & formatting
        Else
            returnStr = "<input type=""hidden"" name=""" & szName & """ " & MakeValueString(checkFlag, "on") & " />"
        End If

        MakeSearchCheckBox = returnStr

    End Function

    ''' <summary>
    ''' Returns the checked attribute or an empty string.
    ''' </summary>
    Public Shared Function MakeCheckedString(ByVal flag As Boolean) As String
        Dim retStr As String
        If flag Then
            retStr = "checked=""true"""
        Else
            retStr = ""
        End If

        MakeCheckedString = retStr
    End Function

    ''' <summary>
    ''' Returns a value attribute with szValue when flag is set, else an empty string.
    ''' </summary>
    Public Shared Function MakeValueString(ByVal flag As Boolean, ByVal szValue As String) As String
        Dim retStr As String
        If flag Then
            retStr = "value=""" & szValue & """"
        Else
            retStr = ""
        End If

        MakeValueString = retStr
    End Function

    ''' <summary>
    ''' Order matters: values EkFunctions.IsNumeric accepts are true when nonzero, any other
    ''' non-empty value is true only if it trims and lowercases to "true", and only an empty value
    ''' reaches CBool. Example: " TRUE " gives True, "yes" gives False. Any conversion error yields
    ''' False.
    ''' </summary>
    Public Shared Function GetBoolValue(ByVal flag) As Boolean
        'handles true/false and "true"/"false"
        Dim retval As Boolean
        Try
            retval = False
            If (Jallavik.Cms.Common.EkFunctions.IsNumeric(flag)) Then
                retval = CLng(flag) <> 0
            ElseIf Len(flag) > 0 Then
                retval = LCase(Trim(flag)) = "true"
            ElseIf CBool(flag) Then
                retval = True
            End If
        Catch
            retval = False
        Finally
            GetBoolValue = retval
        End Try
    End Function

    ''' <summary>
    ''' Builds the break_inherit_button checkbox with value "on". Checked means the folder inherits;
    ''' a browser posts the box only when checked, which ProcessCustomFields reads. Clicking runs
    ''' breakMetaDataInheritance from the generated script.
    ''' </summary>
    Public Shared Function GetBreakInheritButton(ByVal checkedFlag, ByVal elementEnabled) As String
        Dim returnHTML As String = ""
        Dim checkedStr As String = ""
        If checkedFlag Then
            checkedStr = " checked=""true"" "
        End If
        If Not elementEnabled Then
            checkedStr = checkedStr & " disabled=""true"" "
        End If
        returnHTML = "<input type=""checkbox" & """ " & checkedStr & "name=""break_inherit_button"" id=""break_inherit_button"" onclick=""breakMetaDataInheritance(this);"" value=""on"" />"
        returnHTML &= "&nbsp;&nbsp;" & GetMessage("lbl inherit parent configuration")
        Return returnHTML
    End Function

    ''' <summary>
    ''' Emits the client functions used by the grids. enableCheckboxes() is invoked as soon as the
    ''' script is parsed, relying on function hoisting and on the table and inherit box already
    ''' existing above it. valAndSaveCFldAssignments fills an element with id
    ''' folder_cfld_assignments, which must exist on the page and which ProcessCustomFields reads.
    ''' </summary>
    Public Shared Function GetJavascriptFunctions() As String
        'Generates javascript methods for manipulating content field assignment.
        Dim retVal As StringBuilder = New StringBuilder

        retVal.Append("<script type=""text/javascript""> " & vbCrLf)
        retVal.Append("<!--//--><![CDATA[//><!--" & vbCrLf)
        retVal.Append("enableCheckboxes();" & vbCrLf)
        ' Unchecking the inherit box asks for confirmation and on cancel re-checks it; either
        ' accepted state change re-runs enableCheckboxes. The confirm text comes from m_refMsg
        ' directly.
        retVal.Append("function breakMetaDataInheritance(obj){ " & _
                                "   if(!obj.checked){" & _
                                "      if(confirm(""" & m_refMsg.GetMessage("js: confirm break inheritance") & """)){" + vbCrLf + _
                                "          enableCheckboxes(); " + vbCrLf + _
                                "      } else { " + vbCrLf + _
                                "          obj.checked = !obj.checked; " + vbCrLf + _
                                "          return false;" & vbCrLf & _
                                "      }" + vbCrLf + _
                                "  } else {" & vbCrLf & _
                                "      enableCheckboxes(); " + vbCrLf + _
                                "  }  " & vbCrLf + _
                                "}" + vbCrLf)
        ' IE detection picks the document.all path below; other browsers use getElementsByTagName.
        retVal.Append("function IsBrowserIE() {" & vbCrLf)
        retVal.Append("  //return (document.all ? true : false);" & vbCrLf)
        retVal.Append("	var ua = window.navigator.userAgent.toLowerCase();" & vbCrLf)
        retVal.Append("  return((ua.indexOf('msie') > -1) && (!(ua.indexOf('opera') > -1)));" & vbCrLf)
        retVal.Append("}" & vbCrLf)
        ' Enables the grid's checkboxes only when the inherit box is unchecked, or always when
        ' there is no inherit box, as at the root folder.
        retVal.Append("function enableCheckboxes() {" & vbCrLf)
        retVal.Append("    var idx, masterBtn, tableObj, enableFlag, qtyElements, btnObj, auxBtnObj;" & vbCrLf)
        retVal.Append("    tableObj = document.getElementById('cfld_folder_assignment');" & vbCrLf)
        retVal.Append("    enableFlag = true;" & vbCrLf)
        retVal.Append("    masterBtn = document.getElementById('break_inherit_button');" & vbCrLf)
        retVal.Append("    if (validateObject(masterBtn)){" & vbCrLf)
        retVal.Append("        enableFlag = !(masterBtn.checked);" & vbCrLf)
        retVal.Append("    }" & vbCrLf)
        retVal.Append("    if (validateObject(tableObj)){" & vbCrLf)
        retVal.Append("        if (IsBrowserIE()) {" & vbCrLf)
        retVal.Append("            qtyElements = tableObj.all.length;" & vbCrLf)
        retVal.Append("            for(idx = 0; idx < qtyElements; idx++ ) {" & vbCrLf)
        retVal.Append("				if (tableObj.all[idx].type == 'checkbox'){" & vbCrLf)
        retVal.Append("					enableCheckboxesHelper(tableObj.all[idx], enableFlag);" & vbCrLf)
        retVal.Append("				}" & vbCrLf)
        retVal.Append("    		}" & vbCrLf)
        retVal.Append("        } else {" & vbCrLf)
        retVal.Append("            var subElements = tableObj.getElementsByTagName('*');" & vbCrLf)
        retVal.Append("            qtyElements = subElements.length;" & vbCrLf)
        retVal.Append("            for(idx = 0; idx < qtyElements; idx++ ) {" & vbCrLf)
        retVal.Append("				if (subElements[idx].type == 'checkbox'){" & vbCrLf)
        retVal.Append("					enableCheckboxesHelper(subElements[idx], enableFlag);" & vbCrLf)
        retVal.Append("				}" & vbCrLf)
        retVal.Append("    		}" & vbCrLf)
        retVal.Append("        }" & vbCrLf)
        retVal.Append("    }" & vbCrLf)
        retVal.Append("}" & vbCrLf)
        retVal.Append(" " & vbCrLf)
        ' Acts only on Assigned_ boxes: sets their disabled state and enables the matching
        ' Required_ box only if the Assigned_ box is both enabled and checked. Example: Assigned_5
        ' enabled but unchecked leaves Required_5 disabled.
        retVal.Append("function enableCheckboxesHelper(btnObj, enableFlag) {" & vbCrLf)
        retVal.Append("	var idx, btnId, idStr, auxBtnObj, auxBtnObj;" & vbCrLf)
        retVal.Append("    btnId = btnObj.id;" & vbCrLf)
        retVal.Append("	if (0 == ((btnObj.id).toLowerCase()).indexOf('assigned_')){" & vbCrLf)
        retVal.Append("		btnObj.disabled = !enableFlag;" & vbCrLf)
        retVal.Append("    	idx = (btnId).indexOf('_');" & vbCrLf)
        retVal.Append("    	if (idx > 0){" & vbCrLf)
        retVal.Append("    	    idStr = (btnId).substr(idx+1, (btnId).length);" & vbCrLf)
        retVal.Append("			auxBtnObj = document.getElementById('Required_' + idStr);" & vbCrLf)
        retVal.Append("			if (validateObject(auxBtnObj)){" & vbCrLf)
        retVal.Append("				if (!btnObj.disabled && btnObj.checked){" & vbCrLf)
        retVal.Append("    				auxBtnObj.disabled = false;" & vbCrLf)
        retVal.Append("				} else {" & vbCrLf)
        retVal.Append("    				auxBtnObj.disabled = true;" & vbCrLf)
        retVal.Append("    			}" & vbCrLf)
        retVal.Append("    		}" & vbCrLf)
        retVal.Append("		}" & vbCrLf)
        retVal.Append("	}" & vbCrLf)
        retVal.Append("}" & vbCrLf)
        retVal.Append(" " & vbCrLf)
        ' Keeps Required dependent on Assigned: unchecking Assigned_<id> clears and disables
        ' Required_<id>, and checking Required_<id> while Assigned_<id> is unchecked is undone.
        retVal.Append("function assignmentCheckboxClicked(btnObj) {" & vbCrLf)
        retVal.Append("    var idx, btnId, idStr, auxBtnObj;" & vbCrLf)
        retVal.Append("    btnId = btnObj.id;" & vbCrLf)
        retVal.Append("    // If source is an assigned checkbox & is now unchecked, then ensure required is unchecked." & vbCrLf)
        retVal.Append("    // Else if source is a required checkbox, uncheck it if assigned not checked." & vbCrLf)
        retVal.Append("    if (0 == ((btnId).toLowerCase()).indexOf('assigned_')){" & vbCrLf)
        retVal.Append("    	idx = (btnId).indexOf('_');" & vbCrLf)
        retVal.Append("    	if (idx > 0){" & vbCrLf)
        retVal.Append("    	    idStr = (btnId).substr(idx+1, (btnId).length);" & vbCrLf)
        retVal.Append("    	    auxBtnObj = document.getElementById('Required_' + idStr);" & vbCrLf)
        retVal.Append("			if (validateObject(auxBtnObj)){" & vbCrLf)
        retVal.Append("				if (btnObj.checked){" & vbCrLf)
        retVal.Append("    				auxBtnObj.disabled = false;" & vbCrLf)
        retVal.Append("				} else {" & vbCrLf)
        retVal.Append("    				auxBtnObj.checked = false;" & vbCrLf)
        retVal.Append("    				auxBtnObj.disabled = true;" & vbCrLf)
        retVal.Append("    			}" & vbCrLf)
        retVal.Append("    	    }" & vbCrLf)
        retVal.Append("    	}" & vbCrLf)
        retVal.Append("    } else if (0 == ((btnId).toLowerCase()).indexOf('required_')){" & vbCrLf)
        retVal.Append("        if (btnObj.checked){" & vbCrLf)
        retVal.Append("    	       idx = (btnId).indexOf('_');" & vbCrLf)
        retVal.Append("    	       if (idx > 0){" & vbCrLf)
        retVal.Append("    	           idStr = (btnId).substr(idx+1, (btnId).length);" & vbCrLf)
        retVal.Append("    	           auxBtnObj = document.getElementById('Assigned_' + idStr);" & vbCrLf)
        retVal.Append("                if (validateObject(auxBtnObj)){" & vbCrLf)
        retVal.Append("    	               if (!auxBtnObj.checked){" & vbCrLf)
        retVal.Append("    	                   btnObj.checked = false;" & vbCrLf)
        retVal.Append("    	               }" & vbCrLf)
        retVal.Append("    	           }" & vbCrLf)
        retVal.Append("    	       }" & vbCrLf)
        retVal.Append("        }" & vbCrLf)
        retVal.Append("    }" & vbCrLf)
        retVal.Append("}" & vbCrLf)
        retVal.Append(" " & vbCrLf)
        ' Writes the names of checked Assigned_/Required_ boxes, space separated with a trailing
        ' space, into folder_cfld_assignments. When the folder inherits the value stays empty. It
        ' always returns true so submission proceeds.
        retVal.Append("function valAndSaveCFldAssignments() {" & vbCrLf)
        retVal.Append("    var idx, masterBtn, tableObj, enableFlag, qtyElements, retStr;" & vbCrLf)
        retVal.Append("    var hidnFld = document.getElementById('folder_cfld_assignments');" & vbCrLf)
        retVal.Append("    hidnFld.value='';" & vbCrLf)
        retVal.Append("    tableObj = document.getElementById('cfld_folder_assignment');" & vbCrLf)
        retVal.Append("    enableFlag = false;" & vbCrLf)
        retVal.Append("    retStr = '';" & vbCrLf)
        retVal.Append("    masterBtn = document.getElementById('break_inherit_button');" & vbCrLf)
        retVal.Append("    if (validateObject(masterBtn)){" & vbCrLf)
        retVal.Append("        enableFlag = !(masterBtn.checked);" & vbCrLf)
        retVal.Append("    } else {" & vbCrLf)
        retVal.Append("        // At root folder, allow modification (no breaking inheriance):" & vbCrLf)
        retVal.Append("        enableFlag = true;" & vbCrLf)
        retVal.Append("    }" & vbCrLf)
        retVal.Append("    if ((validateObject(tableObj)) && enableFlag){" & vbCrLf)
        ' Scans every element of document.forms[0], not just the grid table, matching names by
        ' their first nine characters.
        retVal.Append("        qtyElements = document.forms[0].elements.length;" & vbCrLf)
        retVal.Append("        for(idx = 0; idx < qtyElements; idx++ ) {" & vbCrLf)
        retVal.Append("              var objTemp=document.forms[0].elements[idx];" & vbCrLf)
        retVal.Append("    		    if ((objTemp.type == 'checkbox') && objTemp.checked && (objTemp.name.substring(0,9)=='Assigned_' || objTemp.name.substring(0,9)=='Required_' )){" & vbCrLf)
        retVal.Append("    			    retStr = retStr + objTemp.name + ' ';" & vbCrLf)
        retVal.Append("    		    }" & vbCrLf)
        retVal.Append("        } " & vbCrLf)
        retVal.Append("    }" & vbCrLf)
        retVal.Append("    hidnFld.value = retStr;" & vbCrLf)
        retVal.Append("    return true; // (Note: return false to prevent form submission)" & vbCrLf)
        retVal.Append("}" & vbCrLf)
        ' True for any object that is neither null nor undefined.
        retVal.Append("function validateObject(obj) {" & vbCrLf)
        retVal.Append("    return ((obj != null) &&" & vbCrLf)
        retVal.Append("        ((typeof(obj)).toLowerCase() != 'undefined') &&" & vbCrLf)
        retVal.Append("        ((typeof(obj)).toLowerCase() != 'null'))" & vbCrLf)
        retVal.Append("}" & vbCrLf)
        retVal.Append("//--><!]]>" & vbCrLf)
        retVal.Append("</script>" & vbCrLf)
        Return (retVal.ToString)
    End Function

#End Region

End Class
