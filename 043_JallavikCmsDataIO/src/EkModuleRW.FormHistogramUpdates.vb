' Keeps a per-form, per-language option table (form_histogram_tbl) in step with a form's fields,
' counts submissions against it, and stores submitted form values. UpdateFormHistogram compares a
' FieldList's field names and options with stored rows, using GetAddDeleteList for set differences
' over "{sep}"-joined strings. It writes each missing option through AddSingleHistogramField,
' which reads the current submission count and the next display index (GetNextOptionDisplayIndex)
' before inserting. AddFormData writes each submitted value through the cms_AddFormData stored
' procedure under one new id, while AddFormHistogramInfo raises the stored submission count and
' the hit counter of each chosen option. Most steps open their own connection; the per-row loops
' reuse one command on one open connection.
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports Jallavik.Cms.DataIO.LibraryDataType
Imports Jallavik.Cms
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Common.EkFunctions
Imports Jallavik.Cms.Content
Imports Jallavik.Cms.Content.EkContent
Imports Jallavik.Cms.Workarea
Imports Jallavik.Cms.Workarea.EkWorkarea
Imports Jallavik.Cms.Site
Imports Jallavik.Cms.Site.EkSite
Imports Jallavik.Cms.Settings
Imports Jallavik.Cms.Settings.EkSettings
Imports Jallavik.Cms.Common.EkConstants
Imports Jallavik.Cms.Library.EkLibrary
Imports Jallavik.Cms.Common.EkEnumeration
Imports Jallavik.Cms.DataIO.LibraryData
Imports Jallavik.Cms.User
Imports Jallavik.Cms.Community
Imports Jallavik.Cms.Community.EkComm
Imports Jallavik.Cms.Personalization
Imports Jallavik.Cms.Personalization.EkPersonalization
Imports Jallavik.Cms.Framework.Organization
Imports Jallavik.Cms.Meta
Imports Jallavik.Cms.Organization
Imports Jallavik.Cms.Search
Imports Jallavik.Cms.Framework.Content
Imports Jallavik.Cms.ContentBlock
Imports System.IO
Imports Jallavik.ASM.Core
Imports Jallavik.Cms.Framework.Settings.WorkareaTreeView
Imports Jallavik.Cms.Framework.Settings.YouTube
Imports Jallavik.Cms.Framework.Settings.Twitter
Imports Jallavik.Cms.Framework.Organization.Trash
Imports System.Configuration
Imports Jallavik.Cms.Instrumentation
Imports System.Web
Imports Jallavik.Cms.Framework.Setting
Imports Jallavik.Cms.Framework.Notifications

Partial Public Class EkModuleRW
    Inherits EkLibraryRW

#Region "Form Data"

    'Form data with one function at a time
#Region "Form Data Individual"
    'All pieces of form data:
    Public Function UpdateFormHistogram(ByVal FormId As Long, ByVal FieldList As Jallavik.Cms.FormFieldList) As Boolean
        'used to determine new items on child form and copy them to the histogram

        Dim newItemsList As New ArrayList
        ' Brings the stored histogram rows of form FormId, in the request's content language, up
        ' to date with FieldList. Fields that already have stored rows get any options they lack,
        ' and fields with no rows get all their datalist options. Only boolean fields and fields
        ' with a DatalistName take part. Nothing here deletes rows, even for options or fields no
        ' longer on the form. It returns False when it completes; an exception is handed to
        ' EkException.ThrowException.
        Dim thisItem As New ArrayList
        Dim iCount, iListCount, jCount As Integer
        Dim strOldTableItems As String
        Dim item As Jallavik.Cms.FormFieldDatalistItem
        Dim strNewItem As String
        Dim strNewTableItem As String = ""
        Dim sVal As String = ""
        Dim strArrOld() As String
        Dim strArrNew() As String
        Dim sAddVal As String = ""
        Dim sNewOptions As String = ""
        Dim sDataValue As String = ""
        Dim sDisplayValue As String = ""
        ' Maps each participating field name to its histogram type: "boolean", "selection", or
        ' "choice" for any other datalist field. It feeds UpdateHistogramDataType and the
        ' sDataType of every new row.
        Dim arCurrFormFields As Hashtable = Nothing

        Try
            strOldTableItems = ""
            arCurrFormFields = New Hashtable
            Dim sTemp As String
            For iCount = 0 To FieldList.Fields.Length - 1

                ' Boolean fields get the fixed pair checked/true and unchecked/false as options,
                ' in the same display<TellaraColon>data form as datalist options. Each
                ' newItemsList entry holds the field name at index 0, followed by its options.
                If "boolean" = FieldList.Fields(iCount).Datatype.ToLower Then
                    strOldTableItems = strOldTableItems & "{sep}" & FieldList.Fields(iCount).FieldName

                    thisItem = New ArrayList
                    thisItem.Add(FieldList.Fields(iCount).FieldName) 'marks type
                    thisItem.Add("checked<TellaraColon>true") 'marks a new item!
                    thisItem.Add("unchecked<TellaraColon>false")

                    ' Hashtable.Add throws on a key already present, so two fields with the same
                    ' FieldName end in the Catch below.
                    arCurrFormFields.Add(FieldList.Fields(iCount).FieldName, FieldList.Fields(iCount).Datatype.ToLowerInvariant)

                    newItemsList.Add(thisItem) 'add it to the new list of items
                    thisItem = Nothing
                    Continue For
                End If

                If FieldList.Fields(iCount).DatalistName IsNot Nothing Then
                    strOldTableItems = strOldTableItems & "{sep}" & FieldList.Fields(iCount).FieldName
                    thisItem = New ArrayList
                    thisItem.Add(FieldList.Fields(iCount).FieldName) 'marks type
                    ' Only the first datalist whose Name equals the field's DatalistName supplies
                    ' options; if none matches, the entry holds just the field name and the field
                    ' gets no options.
                    For iListCount = 0 To FieldList.Datalists.Length - 1
                        If FieldList.Datalists(iListCount).Name = FieldList.Fields(iCount).DatalistName Then 'find the datalist of the field
                            For Each item In FieldList.Datalists(iListCount).DatalistItems
                                sDisplayValue = GetDbString(item.DisplayValue, , True)
                                sDataValue = GetDbString(item.DataValue, , True)
                                ' Each option becomes display and data joined by <TellaraColon>,
                                ' with commas escaped as <TellaraComma>; display "Red, dark" with
                                ' data "1" becomes "Red<TellaraComma> dark<TellaraColon>1".
                                thisItem.Add(sDisplayValue.Replace(",", "<TellaraComma>") & "<TellaraColon>" & sDataValue.Replace(",", "<TellaraComma>"))
                            Next item
                            Exit For 'if we find key, break
                        End If
                    Next iListCount
                    ' A datalist field whose lower-cased Datatype is "selection" keeps that type;
                    ' any other, such as "text", is recorded as "choice".
                    sTemp = FieldList.Fields(iCount).Datatype.ToLowerInvariant
                    If sTemp <> "selection" Then
                        sTemp = "choice"
                    End If
                    arCurrFormFields.Add(FieldList.Fields(iCount).FieldName, sTemp)

                    newItemsList.Add(thisItem) 'add it to the new list of items
                    thisItem = Nothing
                End If
            Next iCount

            UpdateHistogramDataType(FormId, arCurrFormFields)
            ' Each list is built with a "{sep}" before every item, so dropping the first five
            ' characters (the length of "{sep}") turns "{sep}a{sep}b" into "a{sep}b".
            If strOldTableItems.Length > 0 Then
                strOldTableItems = strOldTableItems.Substring(5, strOldTableItems.Length - 5)
            End If

            Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
                ' Reads the field names that already have histogram rows for this form and
                ' language, joined the same way, so they can be compared with the form's names.
                Using command As New SqlCommand("select distinct(form_field_name) from form_histogram_tbl where form_id = @form_id and content_language = @content_language order by form_field_name", connection)

                    command.CommandType = CommandType.Text

                    command.Parameters.Add("@form_id", SqlDbType.BigInt).Value = FormId
                    command.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage

                    connection.Open()
                    Dim datareader As SqlDataReader = command.ExecuteReader()

                    While (datareader.Read()) = True
                        strNewTableItem = strNewTableItem & "{sep}" & datareader("form_field_name")
                    End While
                End Using
            End Using

            If strNewTableItem.Length > 0 Then
                strNewTableItem = strNewTableItem.Substring(5, strNewTableItem.Length - 5)
            End If

            ' The form's names go in as the new list and the stored names as the old. So sAddVal
            ' receives fields on the form with no stored rows, and sVal receives stored fields not
            ' on the form. With form "a{sep}b" and stored "b{sep}c", sAddVal is "a" and sVal is
            ' "c".
            GetAddDeleteList(strOldTableItems, strNewTableItem, sAddVal, sVal)

            'reload the field names
            If sVal.Length > 0 Then
                ' When some stored field is not on the form, the stored names are read again with
                ' the same query before the per-field pass.
                Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
                    Using command As New SqlCommand("select distinct(form_field_name) from form_histogram_tbl where form_id = @form_id and content_language = @content_language order by form_field_name", connection)

                        command.CommandType = CommandType.Text

                        command.Parameters.Add("@form_id", SqlDbType.BigInt).Value = FormId
                        command.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage

                        connection.Open()
                        Dim datareader As SqlDataReader = command.ExecuteReader()

                        strNewTableItem = ""

                        While (datareader.Read()) = True

                            strNewTableItem = strNewTableItem & "{sep}" & datareader("form_field_name")

                        End While
                    End Using
                End Using
                If strNewTableItem.Length > 0 Then
                    strNewTableItem = strNewTableItem.Substring(5, strNewTableItem.Length - 5)
                End If

            End If

            ' For each stored field name, the stored options are compared with the form's options
            ' for that field and only the missing ones are inserted. Fields that have no rows yet
            ' are handled afterwards from sAddVal.
            If strNewTableItem.Length > 0 Then
                strArrOld = Regex.Split(strNewTableItem, "{sep}")

                For iListCount = 0 To strArrOld.Length - 1
                    Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
                        Using command As New SqlCommand("select selection_desc, selection_id from form_histogram_tbl where form_id = @form_id and form_field_name = @form_field_name and content_language = @content_language order by form_field_name", connection)
                            command.CommandType = CommandType.Text

                            command.Parameters.Add("@form_id", SqlDbType.BigInt).Value = FormId
                            command.Parameters.Add("@form_field_name", SqlDbType.NVarChar, 50).Value = strArrOld(iListCount)
                            command.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                            connection.Open()

                            Dim datareader As SqlDataReader = command.ExecuteReader()
                            strNewTableItem = ""

                            While (datareader.Read()) = True
                                ' Stored options are built in the same escaped
                                ' display<TellaraColon>data form as the form's options, so the two
                                ' lists compare as plain strings.
                                strNewTableItem = strNewTableItem & "{sep}" & datareader("selection_desc").ToString.Replace(",", "<TellaraComma>") & "<TellaraColon>" & datareader("selection_id").ToString.Replace(",", "<TellaraComma>")
                            End While
                        End Using
                    End Using

                    If strNewTableItem.Length > 0 Then
                        strNewTableItem = strNewTableItem.Substring(5, strNewTableItem.Length - 5)
                    End If

                    ' Collects the form's options for this stored field from the first
                    ' newItemsList entry whose index 0 matches the name, skipping that name. It
                    ' stays empty for a stored field not on the form, so such a field gets nothing
                    ' added.
                    strNewItem = ""

                    For iCount = 0 To newItemsList.Count - 1
                        If newItemsList.Item(iCount)(0).ToString() = strArrOld(iListCount) Then

                            thisItem = newItemsList.Item(iCount)

                            For jCount = 1 To thisItem.Count - 1
                                strNewItem = strNewItem & "{sep}" & thisItem(jCount)
                            Next jCount

                            Exit For
                        End If
                    Next iCount

                    sNewOptions = ""
                    ' Here the form's options are the new list and the stored options the old, so
                    ' sNewOptions holds options present on the form but not stored. Options are
                    ' compared as whole strings, so a changed display text with an unchanged data
                    ' value also counts as new.
                    If strNewItem.Length > 0 Then
                        sVal = ""

                        strNewItem = strNewItem.Substring(5, strNewItem.Length - 5) 'remove the first {sep}
                        'find the new items
                        GetAddDeleteList(strNewItem, strNewTableItem, sNewOptions, sVal)
                    End If

                    ' Each new option is inserted with the field's type from arCurrFormFields.
                    ' AddSingleHistogramField still skips it when a row with that data value is
                    ' already stored, so a display-only change adds no row.
                    If sNewOptions.Length > 0 Then
                        strArrNew = Regex.Split(sNewOptions, "{sep}")

                        For jCount = 0 To strArrNew.Length - 1
                            ' Splits each "display<TellaraColon>data" entry at the marker; 14 is
                            ' the length of "<TellaraColon>". For "Red<TellaraComma>Dark<TellaraColon>r1"
                            ' the display value is "Red,Dark" and the data value "r1", with
                            ' commas restored.
                            AddSingleHistogramField(FormId, strArrOld(iListCount), strArrNew(jCount).Substring(0, strArrNew(jCount).IndexOf("<TellaraColon>")).Replace("<TellaraComma>", ","), strArrNew(jCount).Substring(strArrNew(jCount).IndexOf("<TellaraColon>") + 14).Replace("<TellaraComma>", ","), arCurrFormFields(strArrOld(iListCount)))
                        Next jCount

                    End If
                Next iListCount
            End If

            'append new items
            If sAddVal.Length > 0 Then
                ' Fields with no stored rows get every option of their datalist, passed through
                ' GetDbString without the comma escaping used above, since these values are not
                ' joined and compared here.
                strArrOld = Regex.Split(sAddVal, "{sep}")

                For iListCount = 0 To strArrOld.Length - 1

                    For iCount = 0 To FieldList.Fields.Length - 1
                        ' iDone stops both the datalist loop and the field loop at the first
                        ' match, so only the first field with this name and the first datalist
                        ' with the matching name are used.
                        Dim iDone As Boolean = False
                        If FieldList.Fields(iCount).FieldName = strArrOld(iListCount) Then

                            For jCount = 0 To FieldList.Datalists.Length - 1
                                If FieldList.Datalists(jCount).Name = FieldList.Fields(iCount).DatalistName Then
                                    iDone = True
                                    For Each item In FieldList.Datalists(jCount).DatalistItems
                                        AddSingleHistogramField(FormId, GetDbString(strArrOld(iListCount), , True), GetDbString(item.DisplayValue, , True), GetDbString(item.DataValue, , True), arCurrFormFields(strArrOld(iListCount)))
                                    Next
                                End If
                                If True = iDone Then
                                    Exit For
                                End If
                            Next jCount
                        End If
                        If True = iDone Then
                            Exit For
                        End If
                    Next iCount
                Next iListCount
            End If
            arCurrFormFields = Nothing
            Return False
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function

    ''' <summary>
    ''' Splits both "{sep}"-joined lists and returns, through the ByRef strings, the items of
    ''' OldTableItem missing from NewTableItem (strDeleteField) and the items of NewTableItem
    ''' missing from OldTableItem (strAddField). Each result is "{sep}"-joined in the original
    ''' order. Every item is checked against the whole other list, and a repeated item appears once
    ''' per occurrence. An empty input splits into one empty item, which yields only a lone "{sep}"
    ''' that the trimming turns back into "".
    ''' </summary>
    Private Sub GetAddDeleteList(ByVal NewTableItem As String, ByVal OldTableItem As String, ByRef strAddField As String, ByRef strDeleteField As String)
        Try

            Dim strArrOld() As String = Regex.Split(OldTableItem, "{sep}")
            Dim strArrNew() As String = Regex.Split(NewTableItem, "{sep}")
            Dim i, j As Integer
            Dim bFound As Boolean
            ' Both outputs are reset first, so any values passed in by the caller are discarded.
            strDeleteField = ""
            strAddField = ""

            'delete removed items first
            For i = 0 To strArrOld.Length - 1
                bFound = False
                For j = 0 To strArrNew.Length - 1
                    If strArrOld(i) = strArrNew(j) Then
                        bFound = True
                        Exit For
                    End If
                Next j
                If Not (bFound) Then
                    strDeleteField = strDeleteField & "{sep}" & strArrOld(i)
                End If
            Next i

            If strDeleteField.Length > 0 Then
                strDeleteField = strDeleteField.Substring(5, strDeleteField.Length - 5)  'remove the first {sep}
            End If

            For i = 0 To strArrNew.Length - 1
                bFound = False
                For j = 0 To strArrOld.Length - 1
                    If strArrOld(j) = strArrNew(i) Then
                        bFound = True
                        Exit For
                    End If
                Next j
                If Not (bFound) Then
                    strAddField = strAddField & "{sep}" & strArrNew(i)
                End If
            Next i

            If strAddField.Length > 0 Then
                strAddField = strAddField.Substring(5, strAddField.Length - 5)   'remove the first {sep}
            End If

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Stores one submission by writing each submitted field as a row through cms_AddFormData, all
    ''' under one id from GetTableMaxID on form_data_tbl, which is returned. When
    ''' EnsureValidLanguage returns False nothing is written and the result is 0. Language starts as
    ''' the default content language. It is replaced by the request's content language unless that
    ''' is -1, and then by sLanguageId when given, which must convert to an Integer.
    ''' </summary>
    Public Function AddFormData(ByVal FormID As Long, ByVal FormKeys As Collection, ByVal FormData As Collection, ByVal UserId As Long, Optional ByVal sLanguageId As String = "") As Long
        'To attach form data to form
        AddFormData = 0
        Dim sSPName As String = "cms_AddFormData"
        Dim fid As Long
        Dim nLanguageId As Integer
        Dim i As Integer

        'setting language
        nLanguageId = m_RequestInfo.DefaultContentLanguage
        If EnsureValidLanguage() Then
            If Not (m_RequestInfo.ContentLanguage = -1) Then
                nLanguageId = m_RequestInfo.ContentLanguage
            End If
            If sLanguageId <> "" Then
                nLanguageId = CType(sLanguageId, Integer)
            End If

            ' Get ID
            fid = MyBase.GetTableMaxID("form_data_tbl", 1)

            ' Run SQL
            Using connection As New SqlConnection(m_RequestInfo.ConnectionString)

                Using command As New SqlCommand(sSPName, connection)

                    command.CommandType = CommandType.StoredProcedure

                    ' Open Connection
                    connection.Open()
                    ' Run SQL
                    Dim loopTo As Integer
                    ' The loop runs to FormData.Count but reads keys from FormKeys by the same
                    ' 1-based position, so FormKeys needs at least as many entries as FormData.
                    ' Each value is then looked up in FormData by its key.
                    loopTo = FormData.Count
                    For i = 1 To loopTo
                        ' IndexOf("__") <> 0 excludes only keys that begin with "__": "__x" is
                        ' skipped while "a__b" is kept.
                        If FormKeys(i) <> "ApplicationAPI" And CStr(FormKeys(i)).IndexOf("__") <> 0 Then 'don't add fields that aren't form fields
                            ' One command on one open connection serves all rows, so parameters
                            ' are cleared before each row is bound.
                            command.Parameters.Clear()
                            command.Parameters.Add("@userid", SqlDbType.BigInt).Value = UserId
                            command.Parameters.Add("@formdataid", SqlDbType.BigInt).Value = fid
                            ' Without a positive FormID the form and language come from the
                            ' "TellaraFormId" and "TellaraFormLang" values, which must then be present
                            ' and numeric.
                            If Not (FormID > 0) Then
                                command.Parameters.Add("@formid", SqlDbType.BigInt).Value = Convert.ToInt64(FormData.Item("TellaraFormId").ToString)
                                command.Parameters.Add("@languageid", SqlDbType.Int).Value = Convert.ToInt32(FormData.Item("TellaraFormLang").ToString)
                            Else
                                command.Parameters.Add("@formid", SqlDbType.BigInt).Value = FormID
                                command.Parameters.Add("@languageid", SqlDbType.Int).Value = nLanguageId
                            End If

                            command.Parameters.Add("@fieldname", SqlDbType.NVarChar).Value = GetDbString(FormKeys(i))
                            command.Parameters.Add("@fieldvalue", SqlDbType.NVarChar).Value = GetDbString(FormData.Item(FormKeys(i)))

                            command.ExecuteNonQuery()
                        End If
                    Next
                End Using
            End Using

            ' Return Field ID
            Return fid
        End If
    End Function

    ''' <summary>
    ''' Inserts one option row for field sQName unless a row with the same form, language, field
    ''' name and data value (selection_id) already exists; the display value plays no part in that
    ''' check. Language is the request's content language when above 0, otherwise the default.
    ''' </summary>
    Private Sub AddSingleHistogramField(ByVal FormId As Long, ByVal sQName As String, ByVal sDisplayValue As String, ByVal DataValue As String, ByVal sDataType As String)
        ' used when calculating old file data and 'rebuilding'
        Dim i As Integer = 0
        Dim nSeq As Integer = 1
        Dim nLanguageId As Integer = m_RequestInfo.DefaultContentLanguage
        Dim value As Boolean = False

        If Not (m_RequestInfo.ContentLanguage <= 0) Then
            nLanguageId = m_RequestInfo.ContentLanguage
        End If

        Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
            Using command As New SqlCommand("SELECT * FROM form_histogram_tbl WHERE form_id=@form_id AND content_language=@content_language AND form_field_name=@form_field_name AND selection_id=@selection_id ", connection)
                command.CommandType = CommandType.Text

                Dim reader As SqlDataReader
                command.Parameters.Add("@form_id", SqlDbType.BigInt).Value = FormId
                command.Parameters.Add("@content_language", SqlDbType.Int).Value = nLanguageId
                command.Parameters.Add("@form_field_name", SqlDbType.NVarChar, 50).Value = sQName
                command.Parameters.Add("@selection_id", SqlDbType.NVarChar, 255).Value = DataValue

                'Open Connection
                connection.Open()
                'Get Readonly Data Reader
                reader = command.ExecuteReader()
                ' value becomes True only when the lookup returned no row, meaning the option is
                ' not yet stored.
                If (reader.Read() = False) Then
                    value = True
                End If
            End Using
        End Using

        If value = True Then
            '-- get form_submission quantity (the max form submission number)
            If Not (Left(sQName, 7) = "ektpoll") Then
                Using connection As New SqlConnection(m_RequestInfo.ConnectionString)

                    ' Sorting by form_submissions descending makes the first row read the highest
                    ' count stored for the form and language. The new row takes that count in i,
                    ' which stays 0 when no rows exist or the field name begins with "ektpoll".
                    Using command As New SqlCommand("SELECT form_submissions FROM form_histogram_tbl WHERE form_id=@form_id AND content_language=@content_language ORDER BY form_submissions DESC", connection)

                        command.CommandType = CommandType.Text

                        Dim reader As SqlDataReader

                        command.Parameters.Add("@form_id", SqlDbType.BigInt).Value = FormId
                        command.Parameters.Add("@content_language", SqlDbType.Int).Value = nLanguageId


                        'Open Connection
                        connection.Open()

                        'Get Readonly Data Reader
                        reader = command.ExecuteReader()

                        If (reader.Read() = True) Then
                            i = Convert.ToInt32(reader("form_submissions"))
                        End If
                    End Using
                End Using
            End If

            ' Limit it to 1500 chars (because some databases have a restriction)
            If Len(sDisplayValue) > 1500 Then
                ' A display value longer than 1500 characters keeps its first 1499, so a
                ' 1600-character value is stored as 1499 characters.
                sDisplayValue = sDisplayValue.Substring(0, 1499)
            End If

            ' The option is placed after the field's current last one, e.g. at 4 when the highest
            ' stored selection_seq is 3, and then written through AddFormHistogramData.
            nSeq = Me.GetNextOptionDisplayIndex(FormId, sQName)
            Call Me.AddFormHistogramData(FormId, nLanguageId, sQName, sDisplayValue, DataValue, 0, i, 0, sDataType, nSeq, "")

        End If
    End Sub

    ''' <summary>
    ''' Returns one more than the highest selection_seq stored for the field in the current
    ''' language, or 1 when the field has no rows; stored values 1, 2 and 5 give 6. When
    ''' EnsureValidLanguage returns False the result is 0, the Integer default. The default language
    ''' is used only when ContentLanguage is -1.
    ''' </summary>
    Private Function GetNextOptionDisplayIndex(ByVal FormId As Long, ByVal FieldName As String) As Integer
        If EnsureValidLanguage() Then
            GetNextOptionDisplayIndex = 1
            Dim seq As Integer
            Dim nLanguageId As Integer
            'setting language
            If (m_RequestInfo.ContentLanguage = -1) Then
                nLanguageId = m_RequestInfo.DefaultContentLanguage
            Else
                nLanguageId = m_RequestInfo.ContentLanguage
            End If

            Using connection As New SqlConnection(m_RequestInfo.ConnectionString)

                Using command As New SqlCommand("SELECT selection_seq FROM form_histogram_tbl WHERE form_id=@form_id AND form_field_name=@form_field_name AND content_language=@content_language ORDER BY selection_seq DESC", connection)
                    command.CommandType = CommandType.Text

                    Dim reader As SqlDataReader

                    command.Parameters.Add("@form_id", SqlDbType.BigInt).Value = FormId
                    command.Parameters.Add("@content_language", SqlDbType.Int).Value = nLanguageId
                    command.Parameters.Add("@form_field_name", SqlDbType.NVarChar, 50).Value = FieldName

                    'Open Connection
                    connection.Open()
                    'Get Readonly Data Reader
                    reader = command.ExecuteReader()

                    If (reader.Read() = True) Then
                        seq = ReadDbWholeNumber(reader("selection_seq"))
                        GetNextOptionDisplayIndex = seq + 1
                    End If
                End Using
            End Using
        End If
    End Function

    ''' <summary>
    ''' Counts one submission of form FormID: every row of the form in the current language gets
    ''' form_submissions set to one more than the value read. Each submitted option then gets 1
    ''' added to its hits. The result is False on every path, as no line assigns True.
    ''' </summary>
    Public Function AddFormHistogramInfo(ByVal FormID As Long, ByVal FormKeys As Collection, ByVal FormData As Collection) As Boolean
        Dim oIsSubmissions As Object
        Dim i As Object
        Dim j As Integer
        Dim nLangId As Integer
        Dim arItem As String()
        Dim nSubmissions As Long = 0

        If EnsureValidLanguage() Then
            nLangId = m_RequestInfo.DefaultContentLanguage
            If Not (m_RequestInfo.ContentLanguage = -1) Then
                nLangId = m_RequestInfo.ContentLanguage
            End If

            Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
                Using command As New SqlCommand("SELECT form_submissions FROM form_histogram_tbl WHERE form_id=@form_id AND content_language=@content_language", connection)
                    command.CommandType = CommandType.Text
                    command.Parameters.Add("@form_id", SqlDbType.BigInt).Value = FormID
                    command.Parameters.Add("@content_language", SqlDbType.Int).Value = nLangId
                    connection.Open()
                    ' ExecuteScalar takes form_submissions from the first row returned. The UPDATE
                    ' below writes one value to every row of this form and language, which keeps
                    ' those rows at the same count.
                    oIsSubmissions = command.ExecuteScalar()
                End Using
            End Using

            ' Only a NULL count returns early. With no matching rows ExecuteScalar gives Nothing,
            ' which IsDBNull does not treat as DBNull; Convert.ToInt32 turns it into 0, so the new
            ' count is 1 and the updates below match no rows.
            If IsDBNull(oIsSubmissions) Then
                Return False
            Else
                nSubmissions = Convert.ToInt32(oIsSubmissions) + 1
                Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
                    Using command As New SqlCommand("UPDATE form_histogram_tbl SET form_submissions=@form_submissions WHERE form_id=@form_id AND content_language=@content_language", connection)
                        command.CommandType = CommandType.Text
                        command.Parameters.Add("@form_submissions", SqlDbType.Int).Value = nSubmissions
                        command.Parameters.Add("@form_id", SqlDbType.BigInt).Value = FormID
                        command.Parameters.Add("@content_language", SqlDbType.Int).Value = nLangId
                        connection.Open()
                        command.ExecuteNonQuery()
                    End Using
                End Using

                Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
                    Using command As New SqlCommand("UPDATE form_histogram_tbl SET hits = hits + 1 WHERE form_id=@form_id And form_field_name=@form_field_name AND selection_id=@selection_id" & " AND content_language=@content_language", connection)

                        command.CommandType = CommandType.Text
                        connection.Open()

                        ' Keys and values are paired by position, so FormKeys and FormData must
                        ' list fields in the same order. A value holding commas, as from a
                        ' multi-select field, is split, so "red,blue" adds a hit to both the "red"
                        ' and "blue" rows. A value with no matching row changes nothing.
                        For i = 1 To FormKeys.Count
                            If GetDbString(FormData.Item(i)).ToString().IndexOf(",") > -1 Then
                                ReDim arItem(GetDbString(FormData.Item(i).ToString()).Length)
                                arItem = GetDbString(FormData.Item(i).ToString()).Split(CChar(","))
                            Else
                                ReDim arItem(0)
                                arItem(0) = CStr(FormData.Item(i))
                            End If

                            For j = 0 To arItem.Length - 1
                                ' One command on one open connection is reused for every value, so
                                ' parameters are cleared before each UPDATE is bound.
                                command.Parameters.Clear()
                                command.Parameters.Add("@form_id", SqlDbType.BigInt).Value = FormID
                                command.Parameters.Add("@content_language", SqlDbType.Int).Value = nLangId
                                command.Parameters.Add("@form_field_name", SqlDbType.NVarChar, 50).Value = GetDbString(FormKeys(i))
                                command.Parameters.Add("@selection_id", SqlDbType.NVarChar, 255).Value = GetDbString(arItem(j), , False)
                                command.ExecuteNonQuery()
                            Next j
                        Next i
                    End Using
                End Using
            End If
        End If
    End Function
#End Region

#End Region

End Class
