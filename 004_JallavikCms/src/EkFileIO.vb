''' <summary>
''' Parses a raw multipart/form-data request body held as a byte array and finds a part by its field
''' name. For that part it can save the file bytes to disk, report their size, or return a plain
''' field's value. The public entry points turn their Object arguments into strings and pass them to
''' pEkFileSave2 or EkFormFieldValue. Those two decode the bytes to a string and walk it with InStr
''' through the private helpers. The Locate helpers return 1-based positions, or 0 when their marker
''' is missing, and the Get helpers read text up to the next double quote. Failures come back
''' through the ByRef ErrorCode, with a message string as the result.
''' </summary>
Public Class EkFileIO
    Private Const CDNAME As String = "Content-Disposition: form-data; name="""
    Private Const MAXFNLENGTH As Integer = 120
    Private Const DBLQOUTE As String = """"
    Private Const HTTPFILENAME As String = "filename="""

    ''' <summary>
    ''' Forwards to EkFileSave2 with no replacement name. An omitted NameConflict reaches
    ''' pEkFileSave2 as an empty string, which it treats as "error", so an existing file is refused
    ''' rather than replaced.
    ''' </summary>
    Public Function EkFileSave(ByRef BinaryFormData As Object, ByVal FormFieldName As Object, ByVal DestinationDir As Object, ByRef ErrorCode As Object, Optional ByVal NameConflict As Object = Nothing, Optional ByVal AcceptType As Object = "", Optional ByVal FilePermissionSetting As Object = "", Optional ByVal FileAttributes As Object = "") As Object
        If IsNothing(NameConflict) Then
            EkFileSave = EkFileSave2(BinaryFormData, FormFieldName, DestinationDir, ErrorCode, Nothing, Nothing, AcceptType, Nothing, Nothing)
        Else
            EkFileSave = EkFileSave2(BinaryFormData, FormFieldName, DestinationDir, ErrorCode, NameConflict, Nothing, AcceptType, Nothing, Nothing)
        End If
    End Function

    ''' <summary>
    ''' Each optional Object becomes a String, with Nothing turned into an empty string, so the
    ''' worker sees "" for every option not given. An empty NewFilename keeps the name the browser
    ''' sent, and GetSizeOnly False means the part is written to DestinationDir.
    ''' </summary>
    Public Function EkFileSave2(ByRef BinaryFormData As Object, ByVal FormFieldName As Object, ByVal DestinationDir As Object, ByRef ErrorCode As Object, Optional ByVal NameConflict As Object = Nothing, Optional ByVal NewFilename As Object = Nothing, Optional ByVal AcceptType As Object = Nothing, Optional ByVal FilePermissionSetting As Object = Nothing, Optional ByVal FileAttributes As Object = Nothing) As Object
        Dim strNameConflict As String
        If Not IsNothing(NameConflict) Then
            strNameConflict = CStr(NameConflict)
        Else
            strNameConflict = ""
        End If
        Dim strNewFilename As String
        If Not IsNothing(NewFilename) Then
            strNewFilename = CStr(NewFilename)
        Else
            strNewFilename = ""
        End If
        Dim strAcceptType As String
        If Not IsNothing(AcceptType) Then
            strAcceptType = CStr(AcceptType)
        Else
            strAcceptType = ""
        End If
        Dim strFilePermission As String
        If Not IsNothing(FilePermissionSetting) Then
            strFilePermission = CStr(FilePermissionSetting)
        Else
            strFilePermission = ""
        End If
        Dim strFileAttributes As String
        If Not IsNothing(FileAttributes) Then
            strFileAttributes = CStr(FileAttributes)
        Else
            strFileAttributes = ""
        End If
        EkFileSave2 = pEkFileSave2(BinaryFormData, CStr(FormFieldName), CStr(DestinationDir), ErrorCode, strNameConflict, strNewFilename, strAcceptType, strFilePermission, strFileAttributes, False)
    End Function

    ''' <summary>
    ''' Runs the same parse with GetSizeOnly True, so nothing is written and no conflict handling
    ''' runs. On any error the message string is replaced by 0, so callers must read ErrorCode to
    ''' tell an empty upload (0 with code 0) from a failure.
    ''' </summary>
    Public Function EkFileSize(ByRef BinaryFormData As Object, ByVal FormFieldName As Object, ByRef ErrorCode As Object) As Object
        EkFileSize = pEkFileSave2(BinaryFormData, CStr(FormFieldName), "", ErrorCode, "", "", "", "", "", True)
        If ErrorCode <> 0 Then
            EkFileSize = 0
        End If
    End Function

    Public Function pEkFileSave2(ByRef BinaryFormData As Object, ByVal FormFieldName As String, ByVal DestinationDir As String, ByRef ErrorCode As Object, ByVal NameConflict As String, ByVal NewFilename As String, ByVal AcceptType As String, ByVal FilePermissionSetting As String, ByVal FileAttributes As String, ByVal GetSizeOnly As Boolean) As Object
        Dim lPosition As Integer
        Dim strHttpHeader As String
        Dim lHeaderEnd As Integer
        Dim strFilename As String
        Dim lEndPosition As Integer
        Dim strHandleConflict As String, strErrorString As String
        Dim lErrorCode As Object = 0
        Dim arrPath As Object
        ' The bytes become a string so that InStr and Mid can search them. The positions found
        ' here are later used as indices into the original byte array, which lines up only if this
        ' encoding gives exactly one character per byte.
        Dim encoder As System.Text.Encoding = System.Text.Encoding.GetEncoding(28591)
        ' BinaryFormData is ByRef and is overwritten with the decoded string below. Only the
        ' successful write path puts this array back, so after an error or a size query the
        ' caller's variable holds the string.
        Dim objOriginalData As Object = BinaryFormData

        pEkFileSave2 = Nothing
        BinaryFormData = Convert.ToBase64String(CType(BinaryFormData, Byte()), 0, BinaryFormData.Length)
        BinaryFormData = encoder.GetString(Convert.FromBase64String(BinaryFormData))

        ' Only "overwrite" and "makeunique" change what GetLocalFilename does. Any other value,
        ' including the default "error", leaves an existing file in place for WriteBinaryFile to
        ' refuse with 106.
        If Len(NameConflict) = 0 Then
            strHandleConflict = "error"
        Else
            strHandleConflict = LCase(NameConflict)
        End If

        ' The body opens with the boundary line, so the text before the first CRLF becomes the
        ' marker every part is found by. InStr is 1-based, so subtracting 1 from the CRLF position
        ' gives the line's length.
        lHeaderEnd = InStr(1, BinaryFormData, StrConv(vbCrLf, VbStrConv.None)) - 1
        strHttpHeader = StrConv(Mid(BinaryFormData, 1, lHeaderEnd), VbStrConv.None)
        ErrorCode = 0
        lPosition = 0
        ' On success this is the position just past the matched field name, at its closing quote.
        ' On failure ErrorCode is set to 101 or 102.
        lPosition = LocateRequestedFormFeild(BinaryFormData, FormFieldName, strHttpHeader, CDNAME, ErrorCode, pEkFileSave2)
        If CBool(ErrorCode) Then
            pEkFileSave2 = ""
        Else
            ' The filename= text must sit on the same header line as the field name; otherwise the
            ' part is not treated as a file and 103 is returned.
            lPosition = LocateFilename(BinaryFormData, HTTPFILENAME, lPosition)
            If lPosition = 0 Then
                ErrorCode = 103
                pEkFileSave2 = "Error: Can not locate filename in form field."
                Exit Function
            End If
            strFilename = GetUploadFilename(BinaryFormData, lPosition)
            If Len(strFilename) = 0 Then
                ErrorCode = 104
                pEkFileSave2 = "Error: Bad Form Filename."
                Exit Function
            End If
            ' Later searches start from the filename's closing quote.
            lPosition = lPosition + Len(strFilename)
            ' The name's characters are turned back into the bytes they came from and read as
            ' UTF-8, so a non-ASCII name the browser sent as UTF-8 comes out as the right
            ' characters.
            strFilename = New System.Text.UTF8Encoding().GetString(encoder.GetBytes(strFilename))
            ' The replacement is applied only after the browser's name was read and checked, so
            ' the part must still carry a non-empty filename. The type check and conflict handling
            ' below use the replacement.
            If Len(NewFilename) > 0 Then
                strFilename = NewFilename
            End If
            ' AcceptType is a comma-separated list of content types ("image/gif, image/*"). The
            ' file's type is the one its name maps to, not the one the browser sent.
            If Len(AcceptType) > 0 AndAlso Not Split(AcceptType, ",").Any(Function(accepted) LCase(System.Web.MimeMapping.GetMimeMapping(strFilename)) Like LCase(Trim(accepted))) Then
                ErrorCode = 107
                pEkFileSave2 = "Error: File type not accepted."
                Exit Function
            End If
            ' A size query writes nothing, so it does not delete the file an overwrite would replace.
            strFilename = GetLocalFilename(DestinationDir, strFilename, If(GetSizeOnly, "", strHandleConflict), lErrorCode)
            ' On failure GetLocalFilename returns the error text in place of the path, and that
            ' text becomes the result.
            If lErrorCode <> 0 Then
                ErrorCode = lErrorCode
                pEkFileSave2 = strFilename
            Else
                ' The file data begins after the blank line that ends the part's headers.
                lPosition = LocateBinaryFileDataStart(BinaryFormData, lPosition)
                If lPosition = 0 Then
                    ErrorCode = 105
                    pEkFileSave2 = "Error: Can not locate binary file data."
                    Exit Function
                End If
                lEndPosition = LocateHttpHeader(BinaryFormData, strHttpHeader, lPosition)
                If lEndPosition = 0 Then
                    lEndPosition = UBound(BinaryFormData, 1)
                Else
                    ' The data is followed by a CRLF and then the boundary. With data starting at
                    ' 100 and the boundary at 110, the CRLF is at 108–109 and the last data byte,
                    ' 110 - 2 - 1, is at 107.
                    lEndPosition = lEndPosition - 2 - 1
                End If
                If GetSizeOnly Then
                    ' This is an inclusive count: 107 - 100 + 1 = 8. When the boundary directly
                    ' follows that CRLF, the end is one before the start and the size is 0.
                    pEkFileSave2 = lEndPosition - 1 - (lPosition - 1) + 1
                Else
                    BinaryFormData = objOriginalData
                    strErrorString = ""
                    ' String positions are 1-based but the array is 0-based, so both ends drop by
                    ' one; the end index stays inclusive, giving bytes 99..106 in the example
                    ' above.
                    lErrorCode = WriteBinaryFile(BinaryFormData, lPosition - 1, lEndPosition - 1, strFilename, strErrorString)
                    If lErrorCode <> 0 Then
                        ErrorCode = lErrorCode
                        pEkFileSave2 = strErrorString
                    Else
                        ' Only the final path segment is returned, which under makeunique can
                        ' differ from the uploaded name.
                        arrPath = Split(strFilename, "\")
                        ErrorCode = 0
                        pEkFileSave2 = arrPath(UBound(arrPath, 1))
                    End If
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Finds the field the same way pEkFileSave2 does but decodes the body as UTF-8, so positions
    ''' here count characters and never index the bytes. For a file input it returns the filename
    ''' text as sent, without stripping any path. For any other field it returns the text between
    ''' the blank line and the CRLF before the next boundary.
    ''' </summary>
    Public Function EkFormFieldValue(ByRef BinaryFormData As Object, ByVal FormFieldName As Object, ByRef ErrorCode As Object) As Object
        Dim lPosition As Integer
        Dim strHttpHeader As String
        Dim lHeaderEnd As Integer
        Dim strFilename As String
        Dim lEndPosition As Integer
        Dim strValue As String
        Dim lFilenamePosition As Integer
        Dim encoder As New System.Text.UTF8Encoding()

        EkFormFieldValue = Nothing
        BinaryFormData = Convert.ToBase64String(CType(BinaryFormData, Byte()), 0, BinaryFormData.Length)
        BinaryFormData = encoder.GetString(Convert.FromBase64String(BinaryFormData))

        lHeaderEnd = InStr(1, BinaryFormData, vbCrLf) - 1
        strHttpHeader = StrConv(Mid(BinaryFormData, 1, lHeaderEnd), VbStrConv.None)
        ErrorCode = 0
        lPosition = 0
        lPosition = LocateRequestedFormFeild(BinaryFormData, CStr(FormFieldName), strHttpHeader, CDNAME, ErrorCode, EkFormFieldValue)
        If CBool(ErrorCode) Then
            EkFormFieldValue = Nothing
        Else
            lFilenamePosition = LocateFilename(BinaryFormData, HTTPFILENAME, lPosition)
            If lFilenamePosition = 0 Then
                lPosition = LocateBinaryFileDataStart(BinaryFormData, lPosition)
                If lPosition = 0 Then
                    ErrorCode = 105
                    EkFormFieldValue = "Error: Can not locate form field data."
                Else
                    lEndPosition = LocateHttpHeader(BinaryFormData, strHttpHeader, lPosition)
                    If lEndPosition = 0 Then
                        lEndPosition = UBound(BinaryFormData, 1)
                    Else
                        ' This stops at the CR before the boundary, so Mid takes lEndPosition -
                        ' lPosition characters. A value starting at 50 with the boundary at 56
                        ' gives an end of 54 and the four characters 50–53.
                        lEndPosition = lEndPosition - 2
                    End If
                    ' An empty value puts the boundary two characters after the start, giving a
                    ' length of 0 and an empty string.
                    If lEndPosition - lPosition > 0 Then
                        strValue = StrConv(Mid(BinaryFormData, lPosition, lEndPosition - lPosition), VbStrConv.None)
                    Else
                        strValue = ""
                    End If
                    ErrorCode = 0
                    EkFormFieldValue = strValue
                End If
            Else
                strFilename = GetUploadFilename(BinaryFormData, lFilenamePosition)
                If Len(strFilename) = 0 Then
                    ErrorCode = 104
                    EkFormFieldValue = "Error: Bad Form Filename."
                Else
                    ErrorCode = 0
                    EkFormFieldValue = strFilename
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Walks the parts in order: it finds the next boundary, then the next Content-Disposition name
    ''' prefix after it, then reads the name up to its quote. On a match it returns the position
    ''' just past the name. Otherwise the next boundary search starts after the Content-Disposition
    ''' text of the part just read.
    ''' </summary>
    Private Function LocateRequestedFormFeild(ByRef BinaryFormData As Object, ByRef strFormFieldName As String, ByRef strHttpHeader As String, ByRef strContentDis As String, ByRef ErrorCode As Object, ByRef ErrString As Object) As Integer
        Dim lPosition As Integer = 1
        Dim lCount As Integer = 0
        Dim strFieldName As String
        Do
            lPosition = LocateHttpHeader(BinaryFormData, strHttpHeader, lPosition)
            ' A missing boundary counts as "not found" only after at least one part has been
            ' compared.
            If lPosition = 0 And lCount > 0 Then
                ErrorCode = 101
                ErrString = "Error: Form Field Name not found."
                LocateRequestedFormFeild = 0
                Exit Function
            End If
            lPosition = lPosition + Len(strHttpHeader)
            ' A body's closing delimiter is the boundary followed by "--", so it is found as one
            ' more boundary. When the requested name is absent, the Content-Disposition search
            ' after that delimiter fails and 102 is returned rather than 101.
            lPosition = LocateContentType(BinaryFormData, strContentDis, lPosition)
            If lPosition = 0 Then
                ErrorCode = 102
                ErrString = "Error: Can not locate 'Content-Disposition' text."
                LocateRequestedFormFeild = 0
                Exit Function
            End If
            lPosition = lPosition + Len(strContentDis)
            strFieldName = GetFormFieldName(BinaryFormData, strFormFieldName, lPosition)
            If strFormFieldName = strFieldName Then
                Exit Do
            End If
            lCount = lCount + 1
        Loop
        lPosition = lPosition + Len(strFieldName)
        LocateRequestedFormFeild = lPosition
    End Function

    Private Function LocateBinaryFileDataStart(ByRef BinaryFormData As Object, ByVal lStartPosition As Integer) As Integer
        ' A blank line found at 40 puts the data at 44, just past its four characters.
        Dim lPosition As Integer = InStr(lStartPosition, BinaryFormData, StrConv(vbCrLf & vbCrLf, VbStrConv.None))
        If lPosition = 0 Then
            LocateBinaryFileDataStart = 0
        Else
            LocateBinaryFileDataStart = lPosition + 4
        End If
    End Function

    Private Function LocateFilename(ByRef BinaryFormData As Object, ByRef FilenameTitle As String, ByVal lStartPosition As Integer) As Integer
        Dim lTitlePosition As Integer
        Dim lLineEnd As Integer = InStr(lStartPosition, BinaryFormData, StrConv(vbCrLf, VbStrConv.None))
        lTitlePosition = InStr(lStartPosition, BinaryFormData, StrConv(FilenameTitle, VbStrConv.None))
        ' If no CRLF follows the start, lLineEnd is 0 and any match is rejected; a match beyond
        ' the line end belongs to a later header and is rejected too.
        If lTitlePosition = 0 Or lTitlePosition > lLineEnd Then
            LocateFilename = 0
        Else
            LocateFilename = lTitlePosition + Len(FilenameTitle)
        End If
    End Function

    Private Function GetUploadFilename(ByRef BinaryFormData As Object, ByVal lStartPosition As Integer) As String
        ' For filename="" the quote is at the start position, so the result is empty and callers
        ' report 104.
        Dim lQuotePosition As Integer = InStr(lStartPosition, BinaryFormData, StrConv(DBLQOUTE, VbStrConv.None))
        GetUploadFilename = StrConv(Mid(BinaryFormData, lStartPosition, lQuotePosition - lStartPosition), VbStrConv.None)
    End Function

    Private Function GetFormFieldName(ByRef BinaryFormData As Object, ByRef FormFieldName As String, ByVal lStartPosition As Integer) As String
        Dim lLength As Integer = InStr(lStartPosition, BinaryFormData, StrConv(DBLQOUTE, VbStrConv.None)) - lStartPosition
        ' A name longer than MAXFNLENGTH is replaced by a lone double quote, so that part is
        ' skipped unless that character is the requested name.
        If lLength > MAXFNLENGTH Then
            GetFormFieldName = DBLQOUTE
        Else
            GetFormFieldName = StrConv(Mid(BinaryFormData, lStartPosition, lLength), VbStrConv.None)
        End If
    End Function

    Private Function LocateContentType(ByRef BinaryFormData As Object, ByRef ContentTypeHeader As String, ByVal lStartPosition As Integer) As Integer
        LocateContentType = InStr(lStartPosition, BinaryFormData, StrConv(ContentTypeHeader, VbStrConv.None))
    End Function

    Private Function LocateHttpHeader(ByRef vBinaryFormData As Object, ByRef strHttpHeader As String, ByVal lStartPosition As Integer) As Integer
        LocateHttpHeader = InStr(lStartPosition, vBinaryFormData, StrConv(strHttpHeader, VbStrConv.None))
    End Function

    Private Function WriteBinaryFile(ByRef Data As Object, ByVal lStartLocation As Integer, ByVal lEndLocation As Integer, ByRef Filename As String, ByRef ErrorString As String) As Integer
        Dim buffer(1023) As Byte
        ' This existence check is what refuses an existing file in "error" mode. Under "overwrite"
        ' the file was already deleted, and under "makeunique" the path was chosen not to exist.
        If Not (New System.IO.FileInfo(Filename)).Exists Then
            Try
                FileOpen(1, Filename, OpenMode.Binary)
                Dim lIndex As Integer
                Dim lPosition As Integer = lStartLocation
                Do
                    lIndex = 0
                    ' Because the end is inclusive, this branch needs at least 1025 bytes left, so
                    ' a full chunk always leaves at least one byte for the tail.
                    If lEndLocation - lPosition >= 1024 Then
                        Do
                            buffer(lIndex) = Data(lPosition + lIndex)
                            lIndex = lIndex + 1
                        Loop While lIndex < 1024
                        lPosition = lPosition + lIndex
                        FilePut(1, buffer)
                    Else
                        ' An empty part has its end one below its start, so the file is created
                        ' with zero length.
                        If lEndLocation + 1 - lPosition <= 0 Then
                            Exit Do
                        End If
                        ' ReDim(n) gives n + 1 elements, matching the inclusive count left. For
                        ' indices 0..2047, one full chunk covers 0..1023, then 2047 - 1024 = 1023
                        ' gives a 1024-element tail.
                        ReDim buffer(lEndLocation - lPosition)
                        Do
                            buffer(lIndex) = Data(lPosition + lIndex)
                            lIndex = lIndex + 1
                        Loop While lIndex <= lEndLocation - lPosition
                        lPosition = lPosition + lIndex
                        FilePut(1, buffer)
                        Exit Do
                    End If
                Loop While lPosition <= lEndLocation
                FileClose(1)
                WriteBinaryFile = 0
                ErrorString = ""
            Catch ex As Exception
                ' The exception's message and number are returned in place of a code of 0, and the
                ' file number is closed so later calls can open it again.
                ErrorString = Err.Description
                WriteBinaryFile = Err.Number
                FileClose(1)
            End Try
        Else
            ErrorString = "Error: File Already Exists."
            WriteBinaryFile = 106
        End If
    End Function

    ''' <summary>
    ''' FileLen throws for a missing path, which is read here as false.
    ''' </summary>
    Private Function FileExists(ByVal Filename As String) As Boolean
        Try
            FileExists = FileLen(Filename) >= 0
        Catch ex As Exception
            FileExists = False
        End Try
    End Function

    ''' <summary>
    ''' Drops any client path and joins the bare name to LocalDirectory, then applies the conflict
    ''' mode. On an exception it returns Err.Description as the "path" and Err.Number as ErrorCode.
    ''' </summary>
    Private Function GetLocalFilename(ByRef LocalDirectory As String, ByRef strFilename As String, ByVal strHandleConflict As String, ByRef ErrorCode As Object) As String
        Dim strFullPath As String
        Dim arrPath() As String, arrNameParts() As String
        Dim lCounter As Integer
        Dim strExtension As String
        Dim strDirectory As String = ""
        Try
            ErrorCode = 0
            ' Forward slashes are unified with backslashes, so "C:/Users/x/a.txt" and
            ' "C:\Users\x\a.txt" both reduce to "a.txt".
            strFilename = Replace(strFilename, "/", "\")
            arrPath = Split(strFilename, "\")
            If Right(LocalDirectory, 1) <> "\" Then
                strDirectory = LocalDirectory & "\"
            Else
                strDirectory = LocalDirectory
            End If
            strFullPath = strDirectory & arrPath(UBound(arrPath, 1))
            If strHandleConflict = "overwrite" Then
                If FileExists(strFullPath) Then
                    ' The existing file is removed here, before the upload is even located, so a
                    ' later failure leaves neither file.
                    Kill(strFullPath)
                End If
                GetLocalFilename = strFullPath
            ElseIf strHandleConflict = "makeunique" Then
                lCounter = 1
                If FileExists(strFullPath) Then
                    ' Only the last dot splits off the extension: "report.v2.pdf" becomes
                    ' "report.v2(1).pdf", then "(2)" and upward until a free name is found.
                    arrNameParts = Split(arrPath(UBound(arrPath, 1)), ".")
                    If UBound(arrNameParts, 1) > 0 Then
                        arrNameParts(0) = Left(arrPath(UBound(arrPath, 1)), Len(arrPath(UBound(arrPath, 1))) - (Len(arrNameParts(UBound(arrNameParts, 1))) + 1))
                        strExtension = arrNameParts(UBound(arrNameParts, 1))
                    Else
                        ' A name without a dot keeps its whole text as the base, so "readme"
                        ' becomes "readme(1)." with a trailing dot.
                        strExtension = ""
                    End If
                    strFullPath = strDirectory & arrNameParts(0) & "(" & CStr(lCounter) & ")." & strExtension
                    Do While FileExists(strFullPath)
                        lCounter = lCounter + 1
                        strFullPath = strDirectory & arrNameParts(0) & "(" & CStr(lCounter) & ")." & strExtension
                    Loop
                End If
                GetLocalFilename = strFullPath
            Else
                GetLocalFilename = strFullPath
            End If
        Catch ex As Exception
            ErrorCode = Err.Number
            GetLocalFilename = Err.Description
        End Try
    End Function

    ''' <summary>
    ''' Passes its arguments unchanged to EkFunctions.CreateThumbnail and returns that result.
    ''' </summary>
    Public Function CreateThumbnail(ByVal FileName As String, ByVal Destination As String, ByVal lnWidth As Integer, ByVal lnHeight As Integer) As Boolean
        Return Jallavik.Cms.Common.EkFunctions.CreateThumbnail(FileName, Destination, lnWidth, lnHeight)
    End Function
End Class
