Imports Jallavik.Cms.Common
Imports Jallavik.Cms.DataIO
Imports Jallavik.Cms

''' <summary>
''' Library operations for a CMS: reading and writing library settings, adding, updating, looking up
''' and deleting library items, and managing load-balance paths and the per-folder file-system
''' records. Public methods check the caller's rights through IsAllowed and then hand storage to
''' EkLibraryRW or EkContentRW. On the way in and out they rewrite stored paths into site-relative
''' or absolute form. Error messages come from an EkMessageHelper created on first need. The class
''' also implements IPermission; the members here that implement it are IsAllowed and the two
''' image-tool asset calls.
''' </summary>
Public NotInheritable Class EkLibrary
    Implements Cms.DataIO.IPermission
    ''' <summary>
    ''' Request context handed to every EkLibraryRW, EkContentRW, EkSite and EkMessageHelper built
    ''' in this class; only the constructor taking RI sets it.
    ''' </summary>
    Private m_RequestInfo As Jallavik.Cms.Common.EkRequestInformation = Nothing

    ''' <summary>
    ''' Caller id that IsAllowed falls back to when no explicit caller is given.
    ''' UpdateLibraryItemByIDv2_0 overwrites it when passed a nonzero CallerID, so later permission
    ''' checks on the same instance use that caller.
    ''' </summary>
    Private m_iCallerId As Int64 = 0
    ''' <summary>
    ''' Site path from the request. It is put in front of stored relative paths when items and
    ''' settings are read, and cut from the front of incoming relative paths before they are saved.
    ''' </summary>
    Private m_strSite As String = ""
    ''' <summary>
    ''' Each error branch creates this on first need and later branches reuse it, so messages are
    ''' loaded only once an error is actually raised.
    ''' </summary>
    Private m_refMsg As EkMessageHelper = Nothing

    ''' <summary>
    ''' Leaves m_RequestInfo as Nothing, so every data-layer object and message helper built
    ''' afterwards receives Nothing as its request context; the caller id stays 0.
    ''' </summary>
    Public Sub New()
    End Sub
    Public Sub New(ByVal RI As Jallavik.Cms.Common.EkRequestInformation)
        Me.m_RequestInfo = RI
        ' Validation runs before CallerId and SitePath are copied into fields; they are cached
        ' there and not re-read from RI afterwards.
        EkRequestInformation.ValidateRI(Me.m_RequestInfo)
        Me.m_iCallerId = Me.m_RequestInfo.CallerId
        Me.m_strSite = Me.m_RequestInfo.SitePath
    End Sub
    ''' <summary>
    ''' Saves the global library settings. Extension lists, directories and relative flags from
    ''' Settings are normalized into colData; directories get forward slashes and one leading and
    ''' trailing slash. When AbsImageDirectory is present, the physical image and file folders are
    ''' tested for write and delete access and image subfolders are built first. File subfolders are
    ''' then built under AbsFileDirectory. Only after all of that does colData go to
    ''' EkLibraryRW.UpdateLibrarySettingsv2_0, whose result is returned.
    ''' </summary>
    Private Function UpdateLibrarySettingsv2_2(ByVal Settings As Collection) As Boolean
        Dim bOk As Boolean
        Dim colData As New Collection
        Dim iCallerId As Long = Me.m_iCallerId
        Dim objLibrary As Jallavik.Cms.DataIO.EkLibraryRW
        Dim Root As String
        Dim Dir As String
        Dim Ir As Int64
        Dim Id As Int64
        Dim Af As Int64
        Dim OtherStr As String
        Dim Temp As Boolean
        ' Local markers that only choose which branch runs below; iType is compared with them and
        ' is not passed on.
        Const LIB_TYPE_ID_IMAGE As Integer = 22
        Const LIB_TYPE_ID_FILE As Integer = 20

        Try
            Dim iType As Long
            ' The presence of the AbsImageDirectory key, not its value, selects the branch that
            ' runs the physical folder checks.
            If (EkFunctions.DoesKeyExist(Settings, "AbsImageDirectory")) Then
                iType = LIB_TYPE_ID_IMAGE
            Else
                iType = LIB_TYPE_ID_FILE
            End If
            colData.Add(Settings("FileExtensions"), "FileExtensions")
            ' Worked example: FileDirectory 'uploads\files' becomes '/uploads\files/', then
            ' '/uploads/files/'. A value already wrapped in slashes, such as '/uploads/', becomes
            ' '//uploads//', and the single pass of Replace turns each pair into one, giving
            ' '/uploads/'.
            Dir = "/" & Settings("FileDirectory") & "/"
            Dir = Replace(Dir, "\", "/")
            Dir = Replace(Dir, "//", "/")
            colData.Add(Settings("ImageExtensions"), "ImageExtensions")
            Root = "/" & Settings("ImageDirectory") & "/"
            Root = Replace(Root, "\", "/")
            Root = Replace(Root, "//", "/")
            ' Accepts either a number, used as is, or a checkbox-style string in which only 'true'
            ' or 'on' give 1 and any other text gives 0.
            If (Not (EkFunctions.IsNumeric(Settings("RelativeImages")))) Then
                If (Settings("RelativeImages") = "true") Or (Settings("RelativeImages") = "on") Then
                    Ir = 1
                    Id = 1
                    Af = 0
                Else
                    Ir = 0
                End If
            Else
                Ir = Settings("RelativeImages")
            End If

            OtherStr = Settings("AbsImageDirectory")
            If (iType = LIB_TYPE_ID_IMAGE) Then
                ' CHECK FOLDER EXISTS AND RETURN ANY ERRORS
                If (Not (pIsFolderIO_OK(OtherStr))) Then
                    If (Me.m_refMsg Is Nothing) Then
                        Me.m_refMsg = New EkMessageHelper(Me.m_RequestInfo)
                    End If
                    Throw (New System.Exception(Me.m_refMsg.GetMessage("generic failed to r/w to filesystem w/loc prompt") & OtherStr))
                End If

                'CREATE SUBFOLDER
                Temp = updateLBwithSubFolders("images", OtherStr)
                ' updateLBwithSubFolders returns True when building any subfolder failed. True is
                ' therefore an error here and stops the save before any setting is written.
                If (Temp) Then
                    If (Me.m_refMsg Is Nothing) Then
                        Me.m_refMsg = New EkMessageHelper(Me.m_RequestInfo)
                    End If
                    Throw (New System.Exception(Me.m_refMsg.GetMessage("generic subfolder creation failure w/loc prompt") & OtherStr))
                End If
            End If
            ' RelativeImages is stored as the 0/1 or numeric value worked out above.
            ' ImageDirectory is the normalized root from Settings, not the absolute physical path
            ' that was tested.
            colData.Add(Ir, "RelativeImages")
            colData.Add(Root, "ImageDirectory")

            ' Same number-or-'true'/'on' rule as for RelativeImages.
            If (Not (EkFunctions.IsNumeric(Settings("RelativeFiles")))) Then
                If (Settings("RelativeFiles") = "true") Or (Settings("RelativeFiles") = "on") Then
                    Ir = 1
                Else
                    Ir = 0
                End If
            Else
                Ir = Settings("RelativeFiles")
            End If
            OtherStr = Settings("AbsFileDirectory")
            colData.Add(Ir, "RelativeFiles")
            colData.Add(Dir, "FileDirectory")
            ' The file folder gets the same write-and-delete test, and the same messages, only in
            ' the image branch.
            If (iType = LIB_TYPE_ID_IMAGE) Then
                ' CHECK FOLDER EXISTS AND RETURN ANY ERRORS
                If (Not (pIsFolderIO_OK(OtherStr))) Then
                    If (Me.m_refMsg Is Nothing) Then
                        Me.m_refMsg = New EkMessageHelper(Me.m_RequestInfo)
                    End If
                    Throw (New System.Exception(Me.m_refMsg.GetMessage("generic failed to r/w to filesystem w/loc prompt") & OtherStr))
                End If

                If Temp Then
                    If (Me.m_refMsg Is Nothing) Then
                        Me.m_refMsg = New EkMessageHelper(Me.m_RequestInfo)
                    End If
                    Throw (New System.Exception(Me.m_refMsg.GetMessage("generic subfolder creation failure w/loc prompt") & OtherStr))
                End If
            End If

            ' Builds the subfolder of every library folder registered under type 2 beneath the
            ' absolute file directory; the order keeps this after both folder tests.
            Temp = updateLBwithSubFolders("files", OtherStr)

            ' Settings reach the data layer only after every physical-folder step above completed
            ' without throwing.
            objLibrary = New Jallavik.Cms.DataIO.EkLibraryRW(Me.m_RequestInfo)
            bOk = objLibrary.UpdateLibrarySettingsv2_0(colData)
            UpdateLibrarySettingsv2_2 = bOk
        Catch ex As Exception
            ' Any failure, including the localized errors above, reaches the caller as a plain
            ' Exception carrying the same message; the original exception type is not kept.
            Throw (New Exception(ex.Message))
        Finally
            colData = Nothing
            objLibrary = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Applies changed extension lists to one folder's file-system library records. The folder's
    ''' current effective settings come from GetLibrarySettingsv2_2. Only when ImageExtensions or
    ''' FileExtensions in Settings differ from those is the matching record fetched, its
    ''' LibExtensions swapped and the record written back. Directories and relative flags in
    ''' Settings are not used here.
    ''' </summary>
    Private Function UpdateSubLibSettingsv2_2(ByVal Settings As Collection) As Boolean
        Dim FolderId As String = Me.m_strSite
        Dim FolderValues As Collection
        Dim tmpFolderInfo As Collection
        Dim objLibrary As Jallavik.Cms.DataIO.EkLibraryRW
        Dim bOk As Boolean

        Try
            ' Settings doubles as the request for GetLibrarySettingsv2_2, so it must contain
            ' FolderID as well as both extension lists.
            FolderValues = GetLibrarySettingsv2_2(Settings)
            If (FolderValues.Count() <> 0) Then
                objLibrary = New Jallavik.Cms.DataIO.EkLibraryRW(Me.m_RequestInfo)
                'IMAGE EXTENSIONS HAS CHANGED
                If (CType(Settings("ImageExtensions"), String) <> CType(FolderValues("ImageExtensions"), String)) Then
                    ' Record type 1 holds the image extensions, matching how
                    ' GetLibrarySettingsv2_2 reads type 1 into the image keys.
                    tmpFolderInfo = objLibrary.GetFileSysLibFolder(CType(Settings("FolderID"), Long), 1)
                    ' An empty record means the folder has no image entry of its own. Nothing is
                    ' written then, and GetLibrarySettingsv2_2 keeps reporting the global list for
                    ' it.
                    If (tmpFolderInfo.Count <> 0) Then
                        ' Collection items cannot be reassigned by key, so the old value is
                        ' removed and the new one added under the same key.
                        tmpFolderInfo.Remove("LibExtensions")
                        tmpFolderInfo.Add(Settings("ImageExtensions"), "LibExtensions")
                        bOk = objLibrary.updateFileSysLibFolder(tmpFolderInfo)
                    End If
                    tmpFolderInfo = Nothing
                End If

                'FILE EXTENSIONS HAS CHANGED
                If (CType(Settings("FileExtensions"), String) <> CType(FolderValues("FileExtensions"), String)) Then
                    ' Type 2 is the file counterpart, read by GetLibrarySettingsv2_2 into the file
                    ' keys.
                    tmpFolderInfo = objLibrary.GetFileSysLibFolder(CType(Settings("FolderID"), Long), 2)
                    If (tmpFolderInfo.Count <> 0) Then
                        tmpFolderInfo.Remove("LibExtensions")
                        tmpFolderInfo.Add(Settings("FileExtensions"), "LibExtensions")
                        bOk = objLibrary.updateFileSysLibFolder(tmpFolderInfo)
                    End If
                    tmpFolderInfo = Nothing
                End If
                objLibrary = Nothing
            End If
            Return False
        Catch ex As Exception
            Throw (New Exception(ex.Message))
        Finally
            FolderValues = Nothing
            objLibrary = Nothing
            tmpFolderInfo = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads the global settings and adds ImageRoot and FileRoot holding the stored directories.
    ''' Then, for each relative flag that is set, it replaces the matching directory with one that
    ''' starts with the site path. GetLibrarySettingsv2_2 builds folder paths from the unprefixed
    ''' roots, so the roots must be added before the directories are rewritten.
    ''' </summary>
    Private Function pGetLibrarySettings() As Collection
        Dim DirStr As String
        Dim LibSettings As New Collection
        Dim objLibrary As New EkLibraryRW(Me.m_RequestInfo)

        LibSettings = objLibrary.GetLibrarySettingsv2_0
        LibSettings.Add(LibSettings("ImageDirectory"), "ImageRoot")
        LibSettings.Add(LibSettings("FileDirectory"), "FileRoot")
        ' Used as a Boolean; if the flag is stored as a number, any nonzero value counts as set.
        If (LibSettings("RelativeImages")) Then
            DirStr = LibSettings("ImageDirectory")
            LibSettings.Remove("ImageDirectory")
            ' Replace with a start position returns only the text from that position on, so Left
            ' puts the first character back. Example: site '/cms/' and directory
            ' '/uploads/images/' give '/cms//uploads/images/'. From position 2 that is
            ' 'cms//uploads/images/', which becomes 'cms/uploads/images/', and the restored '/'
            ' yields '/cms/uploads/images/'. The outer Replace repeats the collapse over the whole
            ' result.
            LibSettings.Add((Left(Me.m_strSite, 1) & Replace(Me.m_strSite & DirStr, "//", "/", 2)).Replace("//", "/"), "ImageDirectory")

        End If
        If (LibSettings("RelativeFiles")) Then
            DirStr = LibSettings("FileDirectory")
            LibSettings.Remove("FileDirectory")
            ' Same site-prefix construction as for the image directory.
            LibSettings.Add((Left(Me.m_strSite, 1) & Replace(Me.m_strSite & DirStr, "//", "/", 2)).Replace("//", "/"), "FileDirectory")
        End If

        pGetLibrarySettings = LibSettings
        LibSettings = Nothing
        objLibrary = Nothing
    End Function

    ''' <summary>
    ''' Proves that a folder can be written to and cleaned up by creating test.txt in it and
    ''' deleting it again. It returns True or throws. An empty path, a failed write and a failed
    ''' delete each raise a localized message, the last two naming the folder, and the outer handler
    ''' rewraps all of them as plain Exceptions with that message.
    ''' </summary>
    Private Function pIsFolderIO_OK(ByVal Folder As String) As Boolean
        Dim FileName As String
        Dim Retval As Boolean
        Dim Ser As String
        Dim Temp As String = ""

        Try
            If (Len(Folder) = 0) Then
                If (Me.m_refMsg Is Nothing) Then
                    Me.m_refMsg = New EkMessageHelper(Me.m_RequestInfo)
                End If
                Throw New Exception(Me.m_refMsg.GetMessage("com: undefined folder path"))
            End If

            ' Appends a backslash only when it is missing, so 'D:\lib' and 'D:\lib\' both probe
            ' 'D:\lib\test.txt'.
            Ser = Right(Folder, 1)
            If (Ser <> "\") Then
                Folder = Folder & "\"
            End If

            FileName = Folder & "test.txt"

            Try
                ' Binary mode creates test.txt when it is absent. Any exception while opening,
                ' writing or closing, such as denied access, is reported as the cannot-write
                ' message.
                FileOpen(1, FileName, OpenMode.Binary)
                FilePut(1, "CMS IO Test")
                FileClose(1)
            Catch e As Exception
                If (Me.m_refMsg Is Nothing) Then
                    Me.m_refMsg = New EkMessageHelper(Me.m_RequestInfo)
                End If
                Throw New Exception(Me.m_refMsg.GetMessage("com: error cannot write to fs") & "  Folder:" & Folder)
            End Try

            Try
                ' Deleting the probe tests delete rights separately and, on success, leaves
                ' nothing behind; if Kill fails, test.txt stays in the folder.
                Kill(FileName)
            Catch ex As Exception
                If (Me.m_refMsg Is Nothing) Then
                    Me.m_refMsg = New EkMessageHelper(Me.m_RequestInfo)
                End If

                Throw New Exception(Me.m_refMsg.GetMessage("com: error cannot remove files from fs") & "  Folder:" & Folder)
            End Try
            Retval = True
        Catch ex As Exception
            Throw (New Exception(ex.Message))
        End Try
        Return (Retval)
    End Function


    ''' <summary>
    ''' Mirrors the registered file-system library folders of one type onto a physical root.
    ''' 'images' in any case selects type 1 and any other LBType selects type 2. For each record,
    ''' CreateLoadBalancefolders builds its SubFolder under absPath. The result is an error flag:
    ''' False when there are no records or all folders were built, True as soon as one build fails,
    ''' which also ends the loop.
    ''' </summary>
    Private Function updateLBwithSubFolders(ByVal LBType As String, ByVal absPath As String) As Boolean
        Dim tmpFolder As Collection
        Dim objLibrary As Jallavik.Cms.DataIO.EkLibraryRW
        Dim allfolders As Collection
        Dim LBTypeID As Long
        Dim temp As Boolean

        Try
            objLibrary = New Jallavik.Cms.DataIO.EkLibraryRW(Me.m_RequestInfo)
            If (LCase(LBType) = "images") Then
                LBTypeID = 1
            Else
                LBTypeID = 2
            End If

            ' Read through EkLibraryRW with no permission check of its own; the public callers of
            ' this method check IsAdmin first.
            allfolders = objLibrary.GetAllFileSysLibByType(LBTypeID)
            If allfolders.Count() <> 0 Then
                For Each tmpFolder In allfolders
                    ' tmpFolder is one record collection. Its SubFolder may hold several
                    ' backslash-separated levels, and pBuildFilesystemFolder creates each of them
                    ' in turn.
                    temp = CreateLoadBalancefolders(absPath, tmpFolder("SubFolder"))
                    If (temp = True) Then
                        Exit For
                    End If
                Next
            End If
            Return temp

        Catch ex As Exception
            Throw (New Exception(ex.Message))
        Finally
            objLibrary = Nothing
            allfolders = Nothing
            tmpFolder = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the cached site path; GetLBPathByID and GetAllLBPaths use it to prefix relative
    ''' load-balance paths.
    ''' </summary>
    Private Function GetSitePath() As String
        Return Me.m_strSite
    End Function

    Private Function pGetSitePath() As String
        Return Me.m_strSite
    End Function

    ''' <summary>
    ''' Returns the last segment after converting '/' to '\'. Example: '/uploads/images/logo.png'
    ''' gives 'logo.png'. A path that ends in a separator gives an empty string, and a path with no
    ''' separator is returned whole.
    ''' </summary>
    Private Function pExtractFilenameFromPath(ByVal Path As String) As String
        Dim temp As String
        Dim Part As String()

        Path = Replace(Path, "/", "\")
        Part = Split(Path, "\")
        temp = Part(UBound(Part))

        Return (temp)
    End Function

    ''' <summary>
    ''' Checks the text after the last dot of Path against the comma-separated extension list of the
    ''' library type whose LibraryTypeID equals libTypeID. The comparison trims spaces and ignores
    ''' case, so 'photo.JPG' matches the list 'gif, jpg'. A type that is not found, or that has an
    ''' empty list, returns False. A path without a dot is compared whole.
    ''' </summary>
    Private Function pIsExtensionCorrect(ByVal Path As String, ByVal libTypeID As Long) As Boolean
        Dim Retval As Boolean
        Dim T As String
        Dim Ext As String()
        Dim Filename As String
        Dim objLibrary As Jallavik.Cms.DataIO.EkLibraryRW
        Dim allTypes As Collection
        Dim tmpType As Collection

        Try
            Retval = False
            T = ""
            objLibrary = New Jallavik.Cms.DataIO.EkLibraryRW(Me.m_RequestInfo)
            allTypes = objLibrary.GetLibraryTypes("")
            If allTypes.Count() <> 0 Then
                For Each tmpType In allTypes
                    If CLng(tmpType("LibraryTypeID")) = libTypeID Then
                        T = tmpType("LibraryExtensions")
                        Exit For
                    End If
                Next
            End If
            objLibrary = Nothing
            If (Len(T) = 0) Then
                Return False
            End If

            Ext = Split(Path, ".")
            ' Despite its name, Filename here holds the extension: the last piece of Path after
            ' splitting on '.'.
            Filename = Ext(UBound(Ext))
            Ext = Split(T, ",")
            For i As Long = LBound(Ext) To UBound(Ext)
                If (LCase(Trim(Filename)) = LCase(Trim(Ext(i)))) Then
                    Retval = True
                    Exit For
                End If
            Next
            Return Retval
        Catch ex As Exception

        Finally
            objLibrary = Nothing
            allTypes = Nothing
            tmpType = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Makes no permission check; every caller in this class checks delete rights on the parent
    ''' folder first. LibObj must contain LibraryID and ParentID.
    ''' </summary>
    Private Function pDeleteLibraryItemByID(ByVal LibObj As Collection) As Boolean
        Dim Retval As Boolean
        Dim objData As New Collection
        Dim objLibrary As New EkLibraryRW(Me.m_RequestInfo)

        Retval = objLibrary.DeleteLibraryItemByIDv2_0(LibObj("LibraryID"), LibObj("ParentID"))
        pDeleteLibraryItemByID = Retval
        objLibrary = Nothing
        objData = Nothing
    End Function

    ''' <summary>
    ''' Creates rootFolder\subFolder one level at a time, creating each missing directory. Example:
    ''' root 'D:\lib' and 'a\b' create 'D:\lib\a' and then 'D:\lib\a\b'. The result is an error
    ''' flag: False on success, True if any step throws. Levels created before the failure stay in
    ''' place.
    ''' </summary>
    Private Function pBuildFilesystemFolder(ByVal rootFolder As String, ByVal subFolder As String) As Boolean
        Dim DirList As String()
        Dim bError As Boolean
        Dim fullPath As String

        Try
            DirList = Split(subFolder, "\")
            fullPath = rootFolder
            For i As Integer = LBound(DirList) To UBound(DirList)
                If DirList(i) <> "\" Then
                    ' Adds a separator only when neither side supplies one, so a root that already
                    ' ends in '\' is not doubled.
                    If Right(fullPath, 1) <> "\" And Left(DirList(i), 1) <> "\" Then
                        fullPath = fullPath & "\"
                    End If
                    fullPath = fullPath & DirList(i)
                    If (Not IO.Directory.Exists(fullPath)) Then
                        IO.Directory.CreateDirectory(fullPath)
                    End If
                End If
            Next
            bError = False
        Catch ex As Exception
            bError = True
        End Try
        Return bError
    End Function

    ''' <summary>
    ''' Returns obj's value under key, converted to match the type of the default, or the default
    ''' itself when obj is Nothing, lacks the key or the conversion fails. A Nothing default returns
    ''' the raw item. A numeric default returns CLng of a numeric item and keeps the default for a
    ''' non-numeric one. Any other default returns CStr of the item. obj must be a Collection; any
    ''' other type makes the cast throw, which is caught and yields the default.
    ''' </summary>
    Private Function GetValue(ByRef obj As Object, ByVal key As String, ByVal value As Object) As Object
        Dim returnValue As Object = value

        Try
            If (Not IsNothing(obj)) Then
                If CType(obj, Collection).Contains(key) Then
                    If (value Is Nothing) Then
                        returnValue = obj.item(key)
                    ElseIf EkFunctions.IsNumeric(value) Then
                        If EkFunctions.IsNumeric(obj.item(key)) Then
                            returnValue = CLng(obj.item(key))
                        End If
                    Else
                        returnValue = CStr(obj.item(key))
                    End If
                End If
            End If
        Catch ex As Exception
        End Try

        Return returnValue
    End Function

    ''' <summary>
    ''' Turns each ContentMetaData into a small collection with MetaTypeID and MetaText and adds it
    ''' to the result without a key, in array order. Both callers pass only non-empty arrays; a
    ''' Nothing array would make For Each throw.
    ''' </summary>
    Private Function GetMetadataCollection(ByVal metadataList As ContentMetaData()) As Collection
        Dim tmpMetadataCol As Collection
        Dim results As Collection = New Collection
        For Each metadata As ContentMetaData In metadataList
            tmpMetadataCol = New Collection
            tmpMetadataCol.Add(metadata.TypeId, "MetaTypeID")
            tmpMetadataCol.Add(metadata.Text, "MetaText")
            results.Add(tmpMetadataCol)
        Next

        Return results
    End Function

    ''' <summary>
    ''' Same as the overload below with languageFallback False; totalPages is filled through the
    ''' ByRef chain.
    ''' </summary>
    Public Function GetAllChildLibItemsByTypev5_0(ByVal Type As String, ByVal ParentId As Long, ByVal OrderBy As String, ByVal currentPageNum As Integer, ByVal pageSize As Integer, ByRef totalPages As Integer, Optional ByVal OrderByDirection As String = "") As LibraryData()
        Return GetAllChildLibItemsByTypev5_0(Type, ParentId, OrderBy, currentPageNum, pageSize, False, totalPages, OrderByDirection)
    End Function

    ''' <summary>
    ''' Returns one page of library items of the given Type under ParentId, after a ReadOnlyLib
    ''' check on the parent folder. Paging, ordering and the total page count come from EkLibraryRW.
    ''' This method only copies the returned ArrayList into a typed array.
    ''' </summary>
    Public Function GetAllChildLibItemsByTypev5_0(ByVal Type As String, ByVal ParentId As Long, ByVal OrderBy As String, ByVal currentPageNum As Integer, ByVal pageSize As Integer, ByVal languageFallback As Boolean, ByRef totalPages As Integer, Optional ByVal OrderByDirection As String = "") As LibraryData()

        Dim ReturnCollection As Collection = New Collection
        Dim iCallerId As Int64 = Me.m_iCallerId
        Dim objLibrary As Jallavik.Cms.DataIO.EkLibraryRW
        Dim RetCount As Integer
        Dim CollectionList As ArrayList
        Dim ReturnArray As LibraryData()

        Try
            If (Not (IsAllowed(ParentId, 0, "folder", "ReadOnlyLib"))) Then
                If (Me.m_refMsg Is Nothing) Then
                    Me.m_refMsg = New EkMessageHelper(Me.m_RequestInfo)
                End If
                EkException.ThrowException(New Exception(Me.m_refMsg.GetMessage("com: user does not have permission")))
            End If
            objLibrary = New Jallavik.Cms.DataIO.EkLibraryRW(Me.m_RequestInfo)
            CollectionList = objLibrary.GetAllChildLibItemsByTypev5_0(Type, ParentId, OrderBy, currentPageNum, pageSize, languageFallback, totalPages, OrderByDirection)
            ' ReDim to Count - 1 gives a zero-length array when the list is empty, so callers get
            ' an empty array rather than Nothing.
            ReDim ReturnArray(CollectionList.Count - 1)
            For RetCount = 0 To CollectionList.Count - 1
                ' Each element is assigned to LibraryData by implicit conversion, so the list must
                ' hold LibraryData items.
                ReturnArray(RetCount) = CollectionList(RetCount)
            Next

            Return ReturnArray
        Catch ex As Exception
            Throw (New Exception(ex.Message))
        Finally
            objLibrary = Nothing
            ReturnCollection = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Entry point for saving library settings. It requires IsAdmin on 'library'. It sends the
    ''' request to the global save when FolderID is absent or 0, and to the per-folder extension
    ''' update for any other FolderID.
    ''' </summary>
    Public Function UpdateLibrarySettingsv2_0(ByVal Settings As Collection) As Boolean
        Dim iCallerId As Int64 = Me.m_iCallerId               'caller id

        Try
            If Not IsAllowed(0, 0, "library", "IsAdmin") Then
                If (Me.m_refMsg Is Nothing) Then
                    Me.m_refMsg = New EkMessageHelper(Me.m_RequestInfo)
                End If
                EkException.ThrowException(New Exception(Me.m_refMsg.GetMessage("com: user does not have permission")))
            End If

            If (EkFunctions.DoesKeyExist(Settings, "FolderID")) Then
                If Settings("FolderID") = 0 Then
                    Return UpdateLibrarySettingsv2_2(Settings)
                Else
                    Return UpdateSubLibSettingsv2_2(Settings)
                End If
            Else
                Return UpdateLibrarySettingsv2_2(Settings)
            End If
        Catch ex As Exception
            Throw (New Exception(ex.Message))
        Finally
        End Try
    End Function


    ''' <summary>
    ''' Computes the effective settings for one folder. Global settings from pGetLibrarySettings
    ''' supply the relative flags, the roots and the default extension lists. For each library type,
    ''' 1 for images and 2 for files, the folder's own file-system record, when it exists, overrides
    ''' the directory with root plus SubFolder and overrides the extensions with its own
    ''' LibExtensions if that list is not empty. On success the result holds RelativeImages,
    ''' ImageDirectory, ImageExtensions, RelativeFiles, FileDirectory and FileExtensions.
    ''' </summary>
    Public Function GetLibrarySettingsv2_2(ByVal cObj1 As Collection) As Collection
        Dim i As Long
        Dim Result As New Collection
        Dim iCallerId As Int64 = Me.m_iCallerId
        Dim FolderID As Long
        Dim tmpSettings1 As Collection
        Dim tmpSettings2 As Collection
        Dim LibObj1 As Jallavik.Cms.DataIO.EkLibraryRW
        Dim DirName As String

        Try
            If (Not IsAllowed(0, 0, "users", "IsLoggedIn") AndAlso EkFunctions.DoesKeyExist(cObj1, "Override") AndAlso cObj1("Override") = False) Then
                If (Me.m_refMsg Is Nothing) Then
                    Me.m_refMsg = New EkMessageHelper(Me.m_RequestInfo)
                End If
                EkException.ThrowException(New Exception(Me.m_refMsg.GetMessage("com: user does not have permission")))
            End If

            ' cObj1 must carry FolderID; it selects the file-system records read in the loop.
            FolderID = cObj1("FolderID")

            tmpSettings1 = pGetLibrarySettings()
            LibObj1 = New Jallavik.Cms.DataIO.EkLibraryRW(Me.m_RequestInfo)
            For i = 1 To 2
                tmpSettings2 = LibObj1.GetFileSysLibFolder(FolderID, i)
                If (i = 1) Then
                    ' Converted with CLng so the result holds a number whatever type the stored
                    ' flag has.
                    Result.Add(CLng(tmpSettings1("RelativeImages")), "RelativeImages")
                    If (tmpSettings2.Count() <> 0) Then
                        DirName = tmpSettings2("SubFolder")
                        ' Stored subfolders use backslashes; they are turned into URL slashes
                        ' before being joined to the root.
                        DirName = Replace(DirName, "\", "/")

                        If tmpSettings1("RelativeImages") Then
                            ' Worked example: site '/cms/', ImageRoot '/uploads/images/' and
                            ' SubFolder 'marketing/logos' give
                            ' '//cms//uploads/images/marketing/logos/'. The leading '/' added here
                            ' is the character Replace drops when starting at position 2, so the
                            ' result is '/cms/uploads/images/marketing/logos/', still beginning
                            ' with a single slash.
                            DirName = "/" & Me.m_strSite & tmpSettings1("ImageRoot") & DirName & "/"
                            DirName = Replace(DirName, "//", "/", 2)
                        Else
                            ' Example: ImageRoot '/uploads/images/' and SubFolder 'logos' give
                            ' '//uploads/images/logos/', which becomes '/uploads/images/logos/'
                            ' from position 2.
                            DirName = "/" & tmpSettings1("ImageRoot") & DirName & "/"
                            DirName = Replace(DirName, "//", "/", 2)
                        End If

                        Result.Add(DirName, "ImageDirectory")
                        ' An empty folder list falls back to the global list, so a folder record
                        ' never leaves the extensions blank when a global list exists.
                        If (Len(tmpSettings2("LibExtensions")) <> 0) Then
                            Result.Add(CStr(tmpSettings2("LibExtensions")), "ImageExtensions")
                        Else
                            Result.Add(CStr(tmpSettings1("ImageExtensions")), "ImageExtensions")
                        End If
                    Else
                        Result.Add(CStr(tmpSettings1("ImageExtensions")), "ImageExtensions")
                        ' This is the global value, already site-prefixed by pGetLibrarySettings
                        ' when RelativeImages is set.
                        Result.Add(CStr(tmpSettings1("ImageDirectory")), "ImageDirectory")
                    End If
                    tmpSettings2 = Nothing
                Else
                    Result.Add(CLng(tmpSettings1("RelativeFiles")), "RelativeFiles")
                    If (tmpSettings2.Count() <> 0) Then
                        DirName = tmpSettings2("SubFolder")
                        DirName = Replace(DirName, "\", "/")

                        If tmpSettings1("RelativeFiles") Then
                            ' Same construction as for images, using FileRoot and RelativeFiles.
                            DirName = "/" & Me.m_strSite & tmpSettings1("FileRoot") & DirName & "/"
                            DirName = Replace(DirName, "//", "/", 2)
                        Else
                            DirName = "/" & tmpSettings1("FileRoot") & DirName & "/"
                            DirName = Replace(DirName, "//", "/", 2)
                        End If

                        Result.Add(DirName, "FileDirectory")
                        If (Len(tmpSettings2("LibExtensions")) <> 0) Then
                            Result.Add(CStr(tmpSettings2("LibExtensions")), "FileExtensions")
                        Else
                            Result.Add(CStr(tmpSettings1("FileExtensions")), "FileExtensions")
                        End If
                    Else
                        Result.Add(CStr(tmpSettings1("FileExtensions")), "FileExtensions")
                        ' Global file directory, site-prefixed when RelativeFiles is set.
                        Result.Add(CStr(tmpSettings1("FileDirectory")), "FileDirectory")
                    End If
                    tmpSettings2 = Nothing
                End If
            Next i
            Return Result
        Catch ex As Exception
            Throw (New Exception(ex.Message))
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Global settings for any caller logged in on 'folder'. Directories come back site-prefixed
    ''' when their relative flag is set, and the raw values are under ImageRoot and FileRoot.
    ''' </summary>
    Public Function GetLibrarySettingsv2_0() As Collection
        Dim iCallerId As Int64 = Me.m_iCallerId

        Try
            If Not IsAllowed(0, 0, "folder", "IsLoggedIn") Then
                If (Me.m_refMsg Is Nothing) Then
                    Me.m_refMsg = New EkMessageHelper(Me.m_RequestInfo)
                End If
                EkException.ThrowException(New Exception(Me.m_refMsg.GetMessage("com: user does not have permission")))
            End If
            Return (pGetLibrarySettings)
        Catch ex As Exception
            Throw (New Exception(ex.Message))
        Finally
        End Try
    End Function

    <Obsolete("Method signature is inaccurate, please use GetQuicklinksForContent(long ContentId, int LanguageId)")>
    Public Function GetQuicklinksForContent(ByVal ContentId As Long, ByVal LanguageId As Long) As List(Of LibraryData)
        Try
            ' CInt narrows LanguageId. A value outside the Integer range raises OverflowException,
            ' which reaches the caller rewrapped as a plain Exception.
            Return GetQuicklinksForContent(ContentId, CInt(LanguageId))
        Catch ex As Exception
            Throw (New Exception(ex.Message))
        End Try

    End Function

    ''' <summary>
    ''' Pass-through to EkLibraryRW with no permission check of its own.
    ''' </summary>
    Public Function GetQuicklinksForContent(ByVal ContentId As Long, ByVal LanguageId As Integer) As List(Of LibraryData)
        Try
            Dim objLibrary As EkLibraryRW = New EkLibraryRW(Me.m_RequestInfo)
            Return objLibrary.GetQuicklinksForContent(ContentId, LanguageId)
        Catch ex As Exception
            Throw (New Exception(ex.Message))
        End Try

    End Function

    ''' <summary>
    ''' Lists the child folders of ParentID in OrderBy order and tags each one with a ReadOnlyLib
    ''' Boolean for the current caller. Every folder is returned, whether or not the flag is set.
    ''' </summary>
    Public Function GetAllViewableChildLibFoldersv2_0(ByVal folderObj As Collection) As Collection
        Dim retVal As Boolean
        Dim CollectionObj As New Collection
        Dim tmpObj As New Collection
        Dim ReturnCollection As New Collection
        Dim objLibrary As Jallavik.Cms.DataIO.EkLibraryRW
        Try
            Dim ParentFolderId As Long = folderObj("ParentID")
            Dim OrderBy As String = folderObj("OrderBy")
            objLibrary = New Jallavik.Cms.DataIO.EkLibraryRW(Me.m_RequestInfo)

            CollectionObj = objLibrary.GetAllChildContentFoldersv2_0(ParentFolderId, OrderBy)
            ' The folder collections from the data layer are changed in place, and the same
            ' objects go into the result.
            For Each tmpObj In CollectionObj
                'Check if the current user is a viewer
                retVal = IsAllowed(tmpObj("ID"), 0, "folder", "ReadOnlyLib")
                If retVal = True Then
                    tmpObj.Add(True, "ReadOnlyLib")
                Else
                    tmpObj.Add(False, "ReadOnlyLib")
                End If
                ReturnCollection.Add(tmpObj)
            Next
            Return ReturnCollection
        Catch ex As Exception
            Throw (New Exception(ex.Message))
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Fetches one library item by ParentID and LibraryID after a ReadOnlyLib check on the parent
    ''' folder, then turns LibraryFilename into a URL. Quicklinks, forms and relative images or
    ''' files outside the asset branch get the site path in front, or a production domain. Images of
    ''' asset content types get the asset or private-asset path, optionally behind the production
    ''' domain. All other items keep the stored filename.
    ''' </summary>
    Public Function GetLibraryItemByIDv2_0(ByVal LibObj As Collection) As Collection
        Dim ReturnCollection As New Collection
        Dim RCol As New Collection
        Dim iCallerId As Int64 = Me.m_iCallerId
        Dim objLibrary As Jallavik.Cms.DataIO.EkLibraryRW
        Dim objContent As Jallavik.Cms.DataIO.EkContentRW
        Dim Temp As String
        Dim privateContent As Boolean = False
        Dim LibraryID As Long
        Dim ParentID As Long
        Dim HttpType As String = String.Empty
        Dim ProductionDomain As String = ""

        Try
            ParentID = LibObj("ParentID")
            LibraryID = LibObj("LibraryID")
            ' HttpType is put in front of a differing production domain in the first branch below.
            HttpType = EkFunctions.TellaraGetHttpType(Me.m_RequestInfo)

            If Not IsAllowed(ParentID, 0, "folder", "ReadOnlyLib") Then
                If (Me.m_refMsg Is Nothing) Then
                    Me.m_refMsg = New EkMessageHelper(Me.m_RequestInfo)
                End If
                EkException.ThrowException(New Exception(Me.m_refMsg.GetMessage("com: user does not have permission")))
            End If

            RCol.Add(ParentID, "ParentID")
            RCol.Add(LibraryID, "LibraryID")
            objLibrary = New Jallavik.Cms.DataIO.EkLibraryRW(Me.m_RequestInfo)
            objContent = New Jallavik.Cms.DataIO.EkContentRW(Me.m_RequestInfo)
            ReturnCollection = objLibrary.GetLibraryItemByIDv2_0(RCol)
            privateContent = objContent.GetFolderInfov2_0(ParentID, True, False, False)("PrivateContent")
            ' Count is used as a condition, so any found item enters the rewriting.
            If (ReturnCollection.Count) Then
                ' Local copies that the branches below may shorten or replace for this item only.
                Dim appthPath As String = Me.m_RequestInfo.AssetPath
                Dim sitePath As String = Me.m_RequestInfo.SitePath
                ' Return the filename relative to the site unless the item is an asset
                If Not (EkFunctions.DoesKeyExist(ReturnCollection, "ContentType") AndAlso (ReturnCollection.Item("ContentType") >= 100 And ReturnCollection.Item("ContentType") <= 2099) AndAlso ReturnCollection.Item("ContentType") <> 104 AndAlso ReturnCollection.Item("ContentType") <> 1111) Then
                    ' Reached when ContentType is missing, outside 100 to 2099, or equal to 104 or
                    ' 1111. Only quicklinks, forms in any case, and images or files with Relative
                    ' set are rewritten; hyperlinks keep their stored URL.
                    If (ReturnCollection.Item("LibraryType") = "quicklinks" Or LCase(ReturnCollection.Item("LibraryType")) = "forms" Or (ReturnCollection.Item("LibraryType") = "images" And ReturnCollection.Item("Relative")) Or (ReturnCollection.Item("LibraryType") = "files" And ReturnCollection.Item("Relative"))) Then
                        Temp = ReturnCollection("LibraryFilename")
                        ReturnCollection.Remove("LibraryFilename")
                        ' The leading slash is dropped so that joining with a sitePath that ends
                        ' in '/' does not produce '//'.
                        If Strings.Left(Temp, 1) = "/" Then Temp = Strings.Right(Temp, Len(Temp) - 1)
                        ' A production domain is used only when the item has one and it differs
                        ' from the current host URL; otherwise the URL stays relative to the
                        ' current host.
                        If ReturnCollection("ProductionDomain") <> "" AndAlso ReturnCollection("ProductionDomain") <> Me.m_RequestInfo.HostUrl Then
                            ProductionDomain = HttpType & ReturnCollection("ProductionDomain")
                        End If

                        If ProductionDomain <> "" Then
                            ' Looks at the character before the last '/'. When that character is
                            ' also '/', the last slash belongs to the scheme separator and the
                            ' domain has no path, so sitePath is kept. Otherwise sitePath becomes
                            ' '/'. A value whose last '/' is its first character, or that has no
                            ' '/', makes Substring throw.
                            If ProductionDomain.Substring(ProductionDomain.LastIndexOf("/") - 1, 1) <> "/" Then
                                If appthPath.StartsWith(sitePath, StringComparison.CurrentCultureIgnoreCase) Then
                                    appthPath = appthPath.Substring(sitePath.Length - 1)
                                End If

                                sitePath = "/"
                            End If
                        End If

                        'if content is a document and path has relative url navigate to one level up.
                        If Temp.ToLower().Contains("downloadasset.aspx") Then
                            ' Default helper downloadasset.aspx exists on webroot
                            sitePath = "/"
                        End If

                        ' Example: sitePath '/cms/' and Temp 'uploads/a.pdf' give
                        ' '/cms/uploads/a.pdf'. When a production domain switched sitePath to '/',
                        ' the domain is followed by '/uploads/a.pdf'.
                        ReturnCollection.Add(ProductionDomain & sitePath & Temp, "LibraryFilename")
                    End If
                ElseIf (EkFunctions.DoesKeyExist(ReturnCollection, "ContentType") AndAlso (ReturnCollection.Item("ContentType") >= 100 And ReturnCollection.Item("ContentType") <= 2099)) Then
                    ' File lib will take the Full URL instead of relative url of a page.
                    If ReturnCollection.Item("LibraryType") = "images" Then
                        ' Reached only for ContentType 100 to 2099 other than 104 and 1111. Only
                        ' images are rewritten here; files in that range keep the stored filename.
                        Temp = ReturnCollection("LibraryFilename")
                        ReturnCollection.Remove("LibraryFilename")
                        If Strings.Left(Temp, 1) = "/" Then Temp = Strings.Right(Temp, Len(Temp) - 1)
                        If ReturnCollection("ProductionDomain") <> "" AndAlso ReturnCollection("ProductionDomain") <> Me.m_RequestInfo.HostUrl Then
                            ProductionDomain = "http://" & ReturnCollection("ProductionDomain")
                        End If

                        If ProductionDomain <> "" Then
                            If ProductionDomain.Substring(ProductionDomain.LastIndexOf("/") - 1, 1) <> "/" Then
                                ' Cuts the site path from the front of the asset path but keeps
                                ' its last '/'. Example: AssetPath '/cms/assets/' with SitePath
                                ' '/cms/' becomes '/assets/', which then follows the production
                                ' domain.
                                If appthPath.StartsWith(sitePath, StringComparison.CurrentCultureIgnoreCase) Then
                                    appthPath = appthPath.Substring(sitePath.Length - 1)
                                End If

                                sitePath = "/"
                            End If
                        End If

                        ' PrivateContent is read from the item itself. Private images are served
                        ' from sitePath plus 'privateassets/' and others from the request's asset
                        ' path, each joined to the file name by EkFunctions.QualifyURL.
                        If CType(ReturnCollection("PrivateContent"), Boolean) Then
                            ReturnCollection.Add(ProductionDomain & EkFunctions.QualifyURL(sitePath & "privateassets/", Temp), "LibraryFilename")
                        Else
                            ReturnCollection.Add(ProductionDomain & EkFunctions.QualifyURL(appthPath, Temp), "LibraryFilename")
                        End If
                    End If
                End If

            End If
            Return ReturnCollection
        Catch ex As Exception
            Throw (New Exception(ex.Message))
        Finally
            ' Clearing the local after Return does not affect the collection already handed back.
            ReturnCollection = Nothing
            objLibrary = Nothing
            RCol = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Looks an item up by ContentID through EkLibraryRW.GetLibraryItemByIDv4_5 with extended mode
    ''' on. It makes no permission check and does not rewrite the filename, and its return type is
    ''' Object.
    ''' </summary>
    Public Function GetLibraryItemByContentID(ByVal ContentID As Object, Optional ByVal contLanguage As Integer = -9999, Optional ByVal bOnlyPrimaryQuicklink As Boolean = False)
        Dim ReturnCollection As New Collection
        Dim RCol As New Collection
        Try
            Dim objLibrary As New EkLibraryRW(Me.m_RequestInfo)
            RCol.Add(ContentID, "ContentID")
            ReturnCollection = objLibrary.GetLibraryItemByIDv4_5(RCol, True, contLanguage, bOnlyPrimaryQuicklink)
            Return (ReturnCollection)
        Catch ex As Exception
            Throw (New Exception(ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Looks an item up by ContentID, else by LibraryUrl, else by LibraryID, in that order of
    ''' priority. It then rewrites LibraryFilename: asset images go under the site's 'assets' or
    ''' 'privateassets' folder, while quicklinks, forms and relative images or files get the site
    ''' path in front. No permission check is made.
    ''' </summary>
    Public Function GetLibraryItemByIDv4_5(ByVal LibObj As Object, Optional ByVal bExtMode As Boolean = True, Optional ByVal languageId As Int32 = -9999) As Collection
        Dim ReturnCollection As New Collection
        Dim RCol As New Collection
        Dim iCallerId As Int64 = Me.m_iCallerId
        Dim objLibrary As EkLibraryRW
        Dim ContentID As Long
        Dim Temp As String

        Try
            If (Common.EkFunctions.DoesKeyExist(LibObj, "ContentID")) Then
                ContentID = LibObj("ContentID")
                RCol.Add(ContentID, "ContentID")
            ElseIf (Common.EkFunctions.DoesKeyExist(LibObj, "LibraryUrl")) Then
                RCol.Add(LibObj("LibraryUrl"), "LibraryUrl")
            Else
                ' With neither ContentID nor LibraryUrl present, LibObj must supply LibraryID.
                ContentID = LibObj("LibraryID")
                RCol.Add(ContentID, "LibraryID")
            End If

            objLibrary = New EkLibraryRW(Me.m_RequestInfo)
            ReturnCollection = objLibrary.GetLibraryItemByIDv4_5(RCol, bExtMode, languageId, False)

            If ReturnCollection.Count <> 0 Then
                ' Only images among asset content types get an asset URL; other asset types fall
                ' to the relative-path branch below.
                If (Jallavik.Cms.Common.EkConstants.IsAssetContentType(Convert.ToInt32(ReturnCollection("ContentType")), True) And ReturnCollection("LibraryType") = "images") Then

                    Temp = ReturnCollection("LibraryFilename")
                    ReturnCollection.Remove("LibraryFilename")

                    If (Left(Temp, 1) = "/") Then
                        Temp = Right(Temp, Len(Temp) - 1)
                    End If
                    If EkFunctions.DoesKeyExist(ReturnCollection, "IsPrivate") Then
                        ' IsPrivate equal to 1 selects privateassets. Example: site '/cms/' and
                        ' Temp '12/logo.png' give '/cms//privateassets/12/logo.png', collapsed to
                        ' '/cms/privateassets/12/logo.png'.
                        If ReturnCollection.Item("IsPrivate") = 1 Then
                            ReturnCollection.Add((Me.m_strSite & "/privateassets/" & Temp).Replace("//", "/"), "LibraryFilename")
                        Else
                            ReturnCollection.Add(Me.m_strSite & "/assets/" & Temp, "LibraryFilename")
                        End If
                    Else
                        ' Without an IsPrivate key the item goes under assets, with the same '//'
                        ' collapse.
                        ReturnCollection.Add((Me.m_strSite & "/assets/" & Temp).Replace("//", "/"), "LibraryFilename")
                    End If
                Else
                    If (ReturnCollection("LibraryType") = "quicklinks" Or LCase(ReturnCollection("LibraryType")) = "forms" Or (ReturnCollection("LibraryType") = "images" And ReturnCollection("Relative")) Or (ReturnCollection("LibraryType") = "files" And ReturnCollection("Relative"))) Then
                        Temp = ReturnCollection("LibraryFilename")
                        ReturnCollection.Remove("LibraryFilename")

                        If (Left(Temp, 1) = "/") Then
                            Temp = Right(Temp, Len(Temp) - 1)
                        End If
                        ' Temp has lost its leading '/', so site '/cms/' and a stored
                        ' '/uploads/a.pdf' give '/cms/uploads/a.pdf'.
                        ReturnCollection.Add((Me.m_strSite & Temp), "LibraryFilename")
                    End If
                End If
            End If
            Return ReturnCollection
        Catch ex As Exception
            Throw (New Exception(ex.Message))
        Finally
            ReturnCollection = Nothing
            objLibrary = Nothing
            RCol = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Checks delete rights on the parent folder and then deletes through pDeleteLibraryItemByID.
    ''' Unlike DeleteLibraryItemByIDExt, it does not remove physical files itself.
    ''' </summary>
    Public Function DeleteLibraryItemByIDv2_0(ByVal parentID As Long, ByVal libraryID As Long) As Boolean
        Dim RCol As New Collection
        Dim retVal As Boolean
        If Not IsAllowed(parentID, 0, "folder", "delete") Then
            If (Me.m_refMsg Is Nothing) Then
                Me.m_refMsg = New EkMessageHelper(Me.m_RequestInfo)
            End If
            EkException.ThrowException(New Exception(Me.m_refMsg.GetMessage("com: user does not have permission")))
        End If
        RCol.Add(parentID, "ParentID")
        RCol.Add(libraryID, "LibraryID")
        retVal = pDeleteLibraryItemByID(RCol)
        Return retVal
    End Function

    ''' <summary>
    ''' Same delete as the id overload, reading ParentID and LibraryID from LibObj.
    ''' </summary>
    Public Function DeleteLibraryItemByIDv2_0(ByVal LibObj As Collection) As Boolean
        Dim Result As Collection
        Dim RCol As New Collection
        Dim iCallerId As Int64 = Me.m_iCallerId

        Try
            Dim parentID As Long = LibObj("ParentID")
            If Not IsAllowed(parentID, 0, "folder", "delete") Then
                If (Me.m_refMsg Is Nothing) Then
                    Me.m_refMsg = New EkMessageHelper(Me.m_RequestInfo)
                End If
                EkException.ThrowException(New Exception(Me.m_refMsg.GetMessage("com: user does not have permission")))
            End If

            RCol.Add(LibObj("ParentID"), "ParentID")
            RCol.Add(LibObj("LibraryID"), "LibraryID")
            DeleteLibraryItemByIDv2_0 = pDeleteLibraryItemByID(RCol)
        Catch ex As Jallavik.Cms.Exceptions.EventCancelledException
            Throw
        Catch ex As Exception
            Throw (New Exception(ex.Message))
        Finally
            Result = Nothing
            RCol = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Translates a LibraryData into the keyed collection that UpdateLibraryItemByIDv2_0 expects
    ''' and returns its result. Collection keys are case-insensitive, so 'ContentMetadata' here and
    ''' 'ContentMetaData' there name the same entry, as do 'EditFname' and 'EditFName'.
    ''' </summary>
    Public Function UpadateLibraryItem(ByVal libraryData As LibraryData) As Boolean
        Dim RCol As New Collection
        Dim results As Boolean
        RCol.Add((libraryData).Id, "LibraryID")
        RCol.Add(libraryData.ParentID, "ParentID")
        RCol.Add((libraryData).Type, "LibraryType")
        RCol.Add((libraryData).Title, "LibraryTitle")
        RCol.Add((libraryData).FileName, "LibraryFilename")
        RCol.Add((libraryData).ContentId, "ContentID")
        RCol.Add((libraryData).LanguageId, "ContentLanguage")
        If ((libraryData).MetaData IsNot Nothing AndAlso (libraryData).MetaData.Length > 0) Then
            RCol.Add(GetMetadataCollection((libraryData).MetaData), "ContentMetadata")
        End If

        ' Quicklinks carry no taxonomy. For other types the ids are joined with commas: ids 5 and
        ' 9 give '5,9,' and then '5,9'.
        If (libraryData).Type.ToLower <> "quicklinks" Then
            If (libraryData).Taxonomies IsNot Nothing AndAlso (libraryData).Taxonomies.Length > 0 Then
                Dim TaxonomyIds As String = ""
                For Each Taxonomy As TaxonomyBaseData In (libraryData).Taxonomies
                    TaxonomyIds = TaxonomyIds + Taxonomy.Id.ToString() + ","
                Next
                TaxonomyIds = TaxonomyIds.TrimEnd(",")
                RCol.Add(TaxonomyIds, "Taxonomy")
            End If
        End If

        RCol.Add((libraryData).ContentType, "ContentType")
        RCol.Add((libraryData).UserId, "UserID")
        RCol.Add((libraryData).EditorFirstName, "EditFname")
        RCol.Add((libraryData).EditorLastName, "EditLname")
        RCol.Add(libraryData.Teaser, "ContentTeaser")
        results = UpdateLibraryItemByIDv2_0(RCol)
        Return results
    End Function

    ''' <summary>
    ''' Validates and saves changes to an existing library item. It copies the needed keys from
    ''' LibObj and maps the library type to the permission checked on the parent folder. It requires
    ''' a title and a filename and rejects a title already used by another item in the folder. It
    ''' normalizes the filename into a stored path and fills in the editor details. It creates or
    ''' updates the item's content for metadata, teaser and taxonomy, and finally writes through
    ''' EkContentRW.UpdateLibraryItemByIDv2_0.
    ''' </summary>
    Public Function UpdateLibraryItemByIDv2_0(ByVal LibObj As Collection, Optional ByVal CallerID As Int64 = 0, Optional ByVal contentType As Integer = -1) As Boolean
        Dim ObjLib As New Collection
        Dim objLibItem As New Collection
        Dim objEditor As New Collection
        Dim ObjSettings As New Collection
        Dim tcol1 As New Collection
        Dim objUser As New Collection
        Dim objContent As Jallavik.Cms.DataIO.EkContentRW
        Dim objLinkContent As Jallavik.Cms.DataIO.EkContentRW
        Dim Retval As Boolean

        ' A nonzero CallerID is also stored in m_iCallerId. It then stays in effect for later
        ' calls on this instance, including IsAllowed checks that pass no caller.
        If CallerID = 0 Then
            CallerID = Me.m_iCallerId
        Else
            Me.m_iCallerId = CallerID
        End If

        Try
            Dim tempPath As String
            Dim pHead As String

            ObjLib.Add(CLng(LibObj.Item("LibraryID")), "LibraryID")
            ObjLib.Add(CLng(LibObj.Item("ParentID")), "ParentID")
            ' The type is lower-cased here, so the comparisons below match whatever case the
            ' caller used.
            ObjLib.Add(LCase(CStr(LibObj.Item("LibraryType"))), "LibraryType")
            ObjLib.Add(CStr(LibObj.Item("LibraryTitle")), "LibraryTitle")
            ObjLib.Add(CStr(LibObj.Item("LibraryFilename")), "LibraryFilename")
            ObjLib.Add(LibObj.Item("ContentID"), "ContentID")
            If (EkFunctions.DoesKeyExist(LibObj, "Taxonomy")) Then
                ObjLib.Add(LibObj.Item("Taxonomy"), "Taxonomy")
            End If

            If (EkFunctions.DoesKeyExist(LibObj, "ContentLanguage")) Then
                ObjLib.Add(LibObj.Item("ContentLanguage"), "ContentLanguage")
            End If

            If (EkFunctions.DoesKeyExist(LibObj, "ContentMetaData")) Then
                ObjLib.Add(LibObj.Item("ContentMetaData"), "ContentMetaData")
            End If
            If (EkFunctions.DoesKeyExist(LibObj, "ContentType")) Then
                ObjLib.Add(LibObj.Item("ContentType"), "ContentType")
            Else
                ObjLib.Add(CType(7, Jallavik.Cms.Common.EkEnumeration.CMSContentType), "ContentType")
            End If

            Dim updateType As String
            ' Each type maps to a permission name that IsAllowed understands. Forms use
            ' AddToQuicklinkLib, and any other type is rejected with a localized error.
            If (ObjLib("LibraryType") = "hyperlinks") Then
                updateType = "AddToHyperlinkLib"
            ElseIf (ObjLib("LibraryType") = "forms") Then
                updateType = "AddToQuicklinkLib"
            ElseIf (ObjLib("LibraryType") = "quicklinks") Then
                updateType = "AddToQuicklinkLib"
            ElseIf (ObjLib("LibraryType") = "files") Then
                updateType = "AddToFileLib"
            ElseIf (ObjLib("LibraryType") = "images") Then
                updateType = "AddToImageLib"
            Else
                If (Me.m_refMsg Is Nothing) Then
                    Me.m_refMsg = New EkMessageHelper(Me.m_RequestInfo)
                End If
                Throw New Exception(Me.m_refMsg.GetMessage("com: unknown library type"))
            End If
            ' UpdateLibData switches the check to OverwriteLib and is also passed on to the data
            ' layer.
            If (EkFunctions.DoesKeyExist(LibObj, "UpdateLibData")) Then
                updateType = "OverwriteLib"
                ObjLib.Add(LibObj.Item("UpdateLibData"), "UpdateLibData")
            End If

            'Check permissions for adding/editing folder/content
            If Not IsAllowed(ObjLib("ParentID"), 0, "folder", updateType) Then
                If (Me.m_refMsg Is Nothing) Then
                    Me.m_refMsg = New EkMessageHelper(Me.m_RequestInfo)
                End If
                EkException.ThrowException(New Exception(Me.m_refMsg.GetMessage("com: user does not have permission")))
            End If
            If (EkFunctions.DoesKeyExist(LibObj, "ContentTeaser")) Then
                ObjLib.Add(LibObj.Item("ContentTeaser"), "ContentTeaser")
            End If

            ' A missing title is reported before a missing filename, so only the first of the two
            ' errors is raised.
            If ObjLib("LibraryTitle") = "" Then
                If (Me.m_refMsg Is Nothing) Then
                    Me.m_refMsg = New EkMessageHelper(Me.m_RequestInfo)
                End If
                Throw (New System.Exception(Me.m_refMsg.GetMessage("com: library title required")))
            ElseIf ObjLib("LibraryFilename") = "" Then
                If (Me.m_refMsg Is Nothing) Then
                    Me.m_refMsg = New EkMessageHelper(Me.m_RequestInfo)
                End If
                Throw (New System.Exception(Me.m_refMsg.GetMessage("com: filename or url link required")))
            End If

            ' The lookup uses the same folder, title and type. GetChildLibraryItemByTitlev2_0
            ' repeats the permission check with CallerID.
            objEditor = GetChildLibraryItemByTitlev2_0(ObjLib, CallerID, contentType)
            If (updateType <> "UpdateLib") Then
                'This is an UPDATE request
                If (objEditor.Count()) Then
                    ' A match with a different LibraryID means the title is already taken; a match
                    ' with this item's own id is allowed.
                    If objEditor("LibraryID") <> ObjLib("LibraryID") Then
                        If (Me.m_refMsg Is Nothing) Then
                            Me.m_refMsg = New EkMessageHelper(Me.m_RequestInfo)
                        End If
                        Throw (New System.Exception(Me.m_refMsg.GetMessage("com: library entry already exists")))
                    End If
                End If
            Else
                If (objEditor.Count() > 0) Then
                    If objEditor("LibraryID") <> ObjLib("LibraryID") Then
                        If (Me.m_refMsg Is Nothing) Then
                            Me.m_refMsg = New EkMessageHelper(Me.m_RequestInfo)
                        End If
                        Throw (New System.Exception(Me.m_refMsg.GetMessage("com: lib title cannot change")))
                    Else
                        If (LCase(objEditor("LibraryFilename")) <> LCase(ObjLib("LibraryFilename"))) Then
                            If (Me.m_refMsg Is Nothing) Then
                                Me.m_refMsg = New EkMessageHelper(Me.m_RequestInfo)
                            End If
                            Throw (New System.Exception(Me.m_refMsg.GetMessage("com: lib filename cannot change")))
                        End If
                    End If
                Else
                    If (Me.m_refMsg Is Nothing) Then
                        Me.m_refMsg = New EkMessageHelper(Me.m_RequestInfo)
                    End If
                    Throw (New System.Exception(Me.m_refMsg.GetMessage("com: lib title cannot change")))
                End If
            End If
            ' All later content and user calls, and the final save, go through this single
            ' EkContentRW.
            objContent = New Jallavik.Cms.DataIO.EkContentRW(Me.m_RequestInfo)

            tempPath = Replace(ObjLib("LibraryFilename"), "\", "/")
            ' For asset content types 100 to 1099 other than 104, passed as ContentContentType,
            ' the stored link is a DownloadAsset.aspx link built from the item's ContentID instead
            ' of the given filename.
            If (EkFunctions.DoesKeyExist(LibObj, "ContentContentType") AndAlso LibObj("ContentContentType") IsNot Nothing AndAlso (Convert.ToInt32(LibObj("ContentContentType")) >= 100 And Convert.ToInt32(LibObj("ContentContentType")) <= 1099 And Convert.ToInt32(LibObj("ContentContentType")) <> 104)) Then
                tempPath = "DownloadAsset.aspx?id=" & ObjLib("ContentId")
            End If

            If (ObjLib("LibraryType") <> "hyperlinks") Then
                pHead = ""
                If (tempPath.IndexOf("http://") = 0) Then
                    pHead = "http://"
                    tempPath = tempPath.Replace("http://", "")
                ElseIf (tempPath.IndexOf("https://") = 0) Then
                    pHead = "https://"
                    tempPath = tempPath.Replace("https://", "")
                End If
                tempPath = Replace(tempPath, "//", "/")
                tempPath = pHead & tempPath
            End If

            If (ObjLib("LibraryType") = "images" Or (ObjLib("LibraryType") = "files") Or ObjLib("LibraryType") = "quicklinks" Or ObjLib("LibraryType") = "forms") Then
                ObjSettings = objContent.GetLibrarySettingsv2_0()
                If (Not EkFunctions.DoesKeyExist(LibObj, "PublishProcess")) Then
                    objLibItem = objContent.GetLibraryItemByIDv4_5(ObjLib, False, -9999, False)
                    If (Not EkFunctions.DoesKeyExist(objLibItem, "FolderID")) Then
                        objLibItem.Add(ObjLib.Item("ParentID"), "FolderID")
                    End If
                End If
                ' Relative images and files, and all quicklinks, lose the site prefix, compared
                ' case-insensitively. Example: site '/cms/' and '/CMS/uploads/a.png' give
                ' '/uploads/a.png'.
                If (((ObjLib("LibraryType") = "images") And (ObjSettings("RelativeImages"))) Or ((ObjLib("LibraryType") = "files") And (ObjSettings("RelativeFiles"))) Or (ObjLib("LibraryType") = "quicklinks")) Then
                    If (Strings.Left(LCase(tempPath), Strings.Len(Me.m_strSite)) = LCase(Me.m_strSite)) Then
                        tempPath = "/" & Strings.Right(tempPath, Strings.Len(tempPath) - Strings.Len(Me.m_strSite))
                    End If
                End If
            End If

            If (ObjLib("LibraryType") = "quicklinks") Then
                objLinkContent = New Jallavik.Cms.DataIO.EkContentRW(Me.m_RequestInfo)
                ' The linked content must exist; an empty result from GetContentByID stops the
                ' update with the quicklink error.
                tcol1 = objLinkContent.GetContentByID(LibObj("ContentID"), False, False, True)
                If (tcol1.Count = 0) Then
                    If (Me.m_refMsg Is Nothing) Then
                        Me.m_refMsg = New EkMessageHelper(Me.m_RequestInfo)
                    End If
                    Throw (New System.Exception(Me.m_refMsg.GetMessage("com: quicklink can not be added")))
                Else
                    If EkFunctions.DoesKeyExist(LibObj, "LockedContentLink") Then
                        ObjLib.Add(LibObj.Item("LockedContentLink"), "LockedContentLink")
                    Else
                        ' LockedContentLink defaults to False when the caller does not supply it.
                        ObjLib.Add(False, "LockedContentLink")
                    End If
                End If
            End If

            ' The normalized path replaces the caller's filename only now, and the edit time is
            ' stamped in UTC.
            ObjLib.Remove("LibraryFilename")
            ObjLib.Add(tempPath, "LibraryFilename")
            ObjLib.Add(DateTime.UtcNow, "LastEditDate")
            ' The internal admin may save an item under the UserID and editor names supplied in
            ' LibObj; when no UserID is given, its own user record supplies the names. Any other
            ' caller is recorded as the request's UserId, with names from its own user record;
            ' names in LibObj are ignored.
            If (CallerID = EkConstants.InternalAdmin) Then
                If (EkFunctions.DoesKeyExist(LibObj, "UserID")) Then
                    ObjLib.Add(CLng(LibObj("UserID")), "UserID")
                    ObjLib.Add(Trim(LibObj("EditFName")), "EditorFname")
                    ObjLib.Add(Trim(LibObj("EditLName")), "EditorLname")
                Else
                    objUser = objContent.GetUserByID(CallerID, True, False)
                    ObjLib.Add(Trim(objUser("FirstName")), "EditorFname")
                    ObjLib.Add(Trim(objUser("LastName")), "EditorLname")
                End If
            Else
                ObjLib.Add(Me.m_RequestInfo.UserId, "UserID")
                objUser = objContent.GetUserByID(CallerID, False, False)
                ObjLib.Add(Trim(objUser("FirstName")), "EditorFname")
                ObjLib.Add(Trim(objUser("LastName")), "EditorLname")
            End If

            ' Content bookkeeping runs only when metadata or a teaser is present; a taxonomy alone
            ' does not start it.
            If (EkFunctions.DoesKeyExist(ObjLib, "ContentMetadata") Or EkFunctions.DoesKeyExist(ObjLib, "ContentTeaser")) Then
                Dim bGetContentID = False
                Dim contentID As Long = 0
                Dim bUpdateDImage As Boolean = False
                Dim libItem As Collection
                ' Uses the public lookup, which repeats the ReadOnlyLib check and rewrites the
                ' filename; only its ContentID is used.
                libItem = GetLibraryItemByIDv2_0(ObjLib)
                If (libItem.Count = 0) Then
                    bGetContentID = True
                Else
                    ' True when the stored ContentID converts to an empty string, as it does for
                    ' Nothing or DBNull.
                    bGetContentID = "" = Convert.ToString(libItem("ContentID"))
                End If

                ' If content does not exist
                If (bGetContentID) Then
                    ' The new content is created from ObjLib. ObjLib then carries the new
                    ' ContentID and IncludeContentID into the final update.
                    contentID = objContent.AddLibraryItemContent(ObjLib)
                    bUpdateDImage = True
                    ObjLib.Add(True, "IncludeContentID")
                    If (EkFunctions.DoesKeyExist(ObjLib, "ContentID")) Then
                        ObjLib.Remove("ContentID")
                        ObjLib.Add(contentID, "ContentID")
                    Else
                        ObjLib.Add(contentID, "ContentID")
                    End If
                Else
                    contentID = libItem("ContentID")
                End If

                ' Taxonomy is attached only once a positive content id is known, whether reused or
                ' just created.
                If (EkFunctions.DoesKeyExist(ObjLib, "Taxonomy") AndAlso contentID > 0) Then
                    Dim objContentTaxonomy1 As EkContentRW = New EkContentRW(Me.m_RequestInfo)
                    objContentTaxonomy1.AddDirectoryItem(ObjLib("Taxonomy"), contentID, CType(0, EkEnumeration.TaxonomyItemType))
                End If
                If (EkFunctions.DoesKeyExist(ObjLib, "ContentMetadata")) Then
                    objContent.UpdateLibraryItemMetadata(ObjLib("ContentMetadata"), contentID)
                End If
                ' The teaser is updated separately only for content that already existed; content
                ' created in this call skips this step.
                If (EkFunctions.DoesKeyExist(ObjLib, "ContentTeaser") And Not bUpdateDImage) Then
                    objContent.UpdateSummaryForLibraryItemContent(ObjLib, contentID)
                End If
            End If
            Retval = objContent.UpdateLibraryItemByIDv2_0(ObjLib)
            UpdateLibraryItemByIDv2_0 = Retval
        Catch ex As Jallavik.Cms.Exceptions.EventCancelledException
            ' Rethrown unchanged so an event cancellation keeps its type; other failures are
            ' rewrapped below.
            Throw
        Catch ex As Exception
            Throw (New Exception(ex.Message))
        Finally
            objContent = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds the collection that AddLibraryItemv2_0 expects from a LibraryData. TitleConflict is
    ''' set to 'makeunique', so a clashing title is renamed rather than rejected. libraryData is
    ''' ByRef: its Type name is set, and on the path that reads it back, its new Id is set too.
    ''' </summary>
    Public Function AddLibraryItem(ByRef libraryData As LibraryData) As Long
        Dim retVal As Boolean = True
        Dim objID As Long = 0
        Dim RCol As New Collection
        RCol.Add((libraryData).ParentID, "ParentID")
        RCol.Add(libraryData.ContentType, "ContentType")
        RCol.Add((libraryData).Title, "LibraryTitle")
        RCol.Add((libraryData).FileName, "LibraryFilename")
        RCol.Add(libraryData.OriginalLibraryId, "OriginalLibraryId")
        ' TypeID 1 to 5 select the five type names; any other TypeID leaves Type as the caller set
        ' it.
        Select Case (libraryData).TypeID
            Case 1
                libraryData.Type = "images"
            Case 2
                libraryData.Type = "files"
            Case 3
                libraryData.Type = "hyperlinks"
            Case 4
                libraryData.Type = "quicklinks"
            Case 5
                libraryData.Type = "forms"
        End Select
        RCol.Add((libraryData).Type, "LibraryType")

        ' Only quicklinks and forms point at existing content; other types send ContentID 0. Type
        ' must be set by now, because ToLower on Nothing throws.
        If (libraryData.Type.ToLower = "quicklinks" Or libraryData.Type.ToLower = "forms") Then
            RCol.Add(libraryData.ContentId, "ContentID")
        Else
            RCol.Add(0, "ContentID")
        End If

        RCol.Add((libraryData).LanguageId, "ContentLanguage")
        ' The request's caller is recorded as the user; AddLibraryItemv2_0 looks up the editor
        ' names from this id.
        RCol.Add(m_RequestInfo.CallerID, "UserID")
        RCol.Add("makeunique", "TitleConflict")
        ' Teaser and metadata are not sent for quicklinks and forms.
        If (libraryData).Type.ToLower <> "quicklinks" And libraryData.Type.ToLower <> "forms" Then
            RCol.Add((libraryData).Teaser, "ContentTeaser")
            If ((libraryData).MetaData IsNot Nothing AndAlso (libraryData).MetaData.Length > 0) Then
                RCol.Add(GetMetadataCollection((libraryData).MetaData), "ContentMetadata")
            End If
        End If
        If (libraryData).Type.ToLower <> "quicklinks" Then
            If (libraryData).Taxonomies IsNot Nothing AndAlso (libraryData).Taxonomies.Length > 0 Then
                Dim TaxonomyIds As String = ""
                For Each Taxonomy As TaxonomyBaseData In (libraryData).Taxonomies
                    TaxonomyIds = TaxonomyIds + Taxonomy.Id.ToString() + ","
                Next
                TaxonomyIds = TaxonomyIds.TrimEnd(",")
                RCol.Add(TaxonomyIds, "Taxonomy")
            End If
        End If
        Try
            retVal = AddLibraryItemv2_0(RCol)
            If (Not (retVal)) Then
                ' AddLibraryItemv2_0 writes the new LibraryID into RCol itself, the same
                ' collection instance passed in, so it can be read back here.
                If (EkFunctions.DoesKeyExist(RCol, "LibraryID")) Then
                    libraryData.Id = RCol.Item("LibraryID")
                    Return libraryData.Id
                End If
            Else
                libraryData.Id = objID
                Return objID
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function

    ''' <summary>
    ''' Validates and adds a library item. It copies LibObj into tObj1 with defaults, maps the type
    ''' to a permission checked on the parent folder for CallerId, and requires a title and, except
    ''' for image uploads, a filename. It resolves title clashes according to TitleConflict,
    ''' normalizes the path and fills in editor names. It creates content for metadata or a teaser,
    ''' attaches taxonomy and adds the item through EkContentRW.AddLibraryItemv2_0. The new
    ''' LibraryID is copied back into LibObj.
    ''' </summary>
    Public Function AddLibraryItemv2_0(ByVal LibObj As Collection, Optional ByVal CallerId As Long = 0, Optional ByVal contentType As Integer = -1) As Boolean
        Dim tObj1 As New Collection
        Dim RetVal As Boolean
        Dim col1 As New Collection
        Dim tempSettings As New Collection
        Dim objUser As New Collection
        Dim objContent As Jallavik.Cms.DataIO.EkContentRW
        Dim objLinkContent As Jallavik.Cms.DataIO.EkContentRW
        Dim CContent As Collection
        Dim Count As Integer = 1
        Dim Good As Boolean
        Dim tString As String
        Dim Temp As String
        Dim ContentPath As String
        Dim NewTitle As String
        Dim tempPath As String
        Dim Head As String
        Dim ContentID As Long
        Dim LowType As String
        Dim TypeOfAction As String
        Dim i As Long
        Dim Temp2 As Long
        Dim objContentTaxonomy As EkContentRW

        Try
            If (CallerId = 0) Then
                CallerId = Me.m_iCallerId
            End If

            tObj1.Add(CLng(LibObj.Item("ParentID")), "ParentID")

            If (EkFunctions.DoesKeyExist(LibObj, "OriginalLibraryId")) Then
                tObj1.Add(CLng(LibObj.Item("OriginalLibraryId")), "OriginalLibraryId")
            Else
                tObj1.Add(0, "OriginalLibraryId")
            End If
            tObj1.Add(LCase(CStr(LibObj.Item("LibraryType"))), "LibraryType")

            If (EkFunctions.DoesKeyExist(LibObj, "ContentType")) Then
                ' Despite its name, Count holds the ContentType value from here on.
                Count = LibObj.Item("ContentType")
                tObj1.Add(CStr(LibObj.Item("ContentType")), "ContentType")
            Else
                tObj1.Add(CType(7, Jallavik.Cms.Common.EkEnumeration.CMSContentType), "ContentType")
            End If

            tObj1.Add(CStr(LibObj.Item("LibraryTitle")), "LibraryTitle")
            tObj1.Add(CStr(LibObj.Item("LibraryFilename")), "LibraryFilename")
            If (EkFunctions.DoesKeyExist(LibObj, "ContentID")) Then
                tObj1.Add(LibObj.Item("ContentID"), "ContentID")
            End If

            If (EkFunctions.DoesKeyExist(LibObj, "ContentLanguage")) Then
                tObj1.Add(LibObj.Item("ContentLanguage"), "ContentLanguage")
            End If

            ' LibObj must contain UserID; the editor names are looked up from it further down.
            tObj1.Add(LibObj.Item("UserID"), "UserID")

            If (EkFunctions.DoesKeyExist(LibObj, "ContentMetadata")) Then

                tObj1.Add(LibObj.Item("ContentMetadata"), "ContentMetadata")
            End If

            If (EkFunctions.DoesKeyExist(LibObj, "TitleConflict")) Then
                tObj1.Add(CStr(LibObj.Item("TitleConflict")), "TitleConflict")
            Else
                ' Without TitleConflict, a title clash is treated as an error.
                tObj1.Add("error", "TitleConflict")
            End If

            If (EkFunctions.DoesKeyExist(LibObj, "ContentTeaser")) Then
                tObj1.Add(LibObj.Item("ContentTeaser"), "ContentTeaser")
            End If
            If (EkFunctions.DoesKeyExist(LibObj, "Taxonomy")) Then
                tObj1.Add(LibObj.Item("Taxonomy"), "Taxonomy")
            End If
            If (EkFunctions.DoesKeyExist(LibObj, "Image")) Then
                tObj1.Add(LibObj.Item("Image"), "Image")
            Else
                ' Image defaults to an empty string, so the key is always present for the data
                ' layer.
                tObj1.Add("", "Image")
            End If

            If (tObj1("LibraryType") = "hyperlinks") Then
                TypeOfAction = "AddToHyperlinkLib"
            ElseIf (tObj1("LibraryType") = "quicklinks") Then
                TypeOfAction = "AddToQuicklinkLib"
            ElseIf (tObj1("LibraryType") = "files") Then
                TypeOfAction = "AddToFileLib"
            ElseIf (tObj1("LibraryType") = "images") Then
                TypeOfAction = "AddToImageLib"
            ElseIf LCase(tObj1("LibraryType")) = "forms" Then
                TypeOfAction = "AddToFormLib"
            Else
                If (Me.m_refMsg Is Nothing) Then
                    Me.m_refMsg = New EkMessageHelper(Me.m_RequestInfo)
                End If
                Throw New Exception(Me.m_refMsg.GetMessage("com: unknown library type"))
            End If

            If (Count <> 1111) Then
                If Not (IsAllowed(tObj1("ParentID"), 0, "folder", TypeOfAction, CallerId)) Then
                    If (Me.m_refMsg Is Nothing) Then
                        Me.m_refMsg = New EkMessageHelper(Me.m_RequestInfo)
                    End If
                    EkException.ThrowException(New Exception(Me.m_refMsg.GetMessage("com: user does not have permission")))
                End If
            End If

            If (tObj1("LibraryTitle") = "") Then
                If (Me.m_refMsg Is Nothing) Then
                    Me.m_refMsg = New EkMessageHelper(Me.m_RequestInfo)
                End If
                Throw (New System.Exception(Me.m_refMsg.GetMessage("com: library title required")))
            ElseIf tObj1("LibraryFilename") = "" Then
                ' An empty filename is accepted only when LibObj has a MimeType containing
                ' 'image'.
                If Not (EkFunctions.DoesKeyExist(LibObj, "MimeType")) OrElse Convert.ToString(LibObj("MimeType")).IndexOf("image") = -1 Then
                    If (Me.m_refMsg Is Nothing) Then
                        Me.m_refMsg = New EkMessageHelper(Me.m_RequestInfo)
                    End If
                    Throw (New System.Exception(Me.m_refMsg.GetMessage("com: filename or url link required")))
                End If
            End If
            col1 = GetChildLibraryItemByTitlev2_0(tObj1, CallerId, contentType)
            ' With TitleConflict 'error', a clash counts only when the existing item's
            ' ContentLanguage equals the request's content language, so a same-titled item in
            ' another language does not block the add.
            If ((col1.Count > 0) AndAlso (tObj1("TitleConflict") = "error") AndAlso (col1("ContentLanguage") = Me.m_RequestInfo.ContentLanguage)) Then
                If (Me.m_refMsg Is Nothing) Then
                    Me.m_refMsg = New EkMessageHelper(Me.m_RequestInfo)
                End If
                Throw (New System.Exception("'" + tObj1("LibraryTitle") + "' " + Me.m_refMsg.GetMessage("com: library entry already exists")))
            End If

            ' With 'makeunique', the title is renamed until no item in the folder has it. Example:
            ' 'Logo' becomes 'Logo(1)', 'Logo(1)' becomes 'Logo(2)', and 'Logo(a)' becomes
            ' 'Logo(a)(1)' because the text in the last parentheses is not numeric. Any other
            ' TitleConflict value lets the add go ahead despite a clash.
            If (col1.Count > 0) And tObj1("TitleConflict") = "makeunique" Then
                Good = False
                While (Not (Good))
                    col1 = Nothing
                    tString = tObj1("LibraryTitle")
                    i = Len(tString)
                    If (Mid(tString, i, 1) = ")") Then
                        Temp2 = InStrRev(tString, "(")
                        ' Temp is the text between the last '(' and the final ')'. It is
                        ' incremented through CDbl, so '(9)' becomes '(10)'.
                        Temp = Mid(tString, Temp2 + 1, i - Temp2 - 1)
                        If Common.EkFunctions.IsNumeric(Temp) Then
                            ContentPath = CStr(CDbl(Temp) + 1)
                            NewTitle = Replace(tString, Temp, ContentPath)
                        Else
                            NewTitle = tString & "(1)"
                        End If
                    Else
                        NewTitle = tString & "(1)"
                    End If
                    tObj1.Remove("LibraryTitle")
                    tObj1.Add(NewTitle, "LibraryTitle")
                    col1 = GetChildLibraryItemByTitlev2_0(tObj1, CallerId)
                    If (col1.Count = 0) Then
                        Good = True
                    End If
                End While
            End If

            objContent = New Jallavik.Cms.DataIO.EkContentRW(Me.m_RequestInfo)
            tempPath = Replace(tObj1.Item("LibraryFilename"), "\", "/")
            ' Same scheme-preserving '//' collapse as in UpdateLibraryItemByIDv2_0.
            If (tObj1("LibraryType") <> "hyperlinks") Then
                Head = ""

                If (tempPath.IndexOf("http://") = 0) Then
                    Head = "http://"
                    tempPath = tempPath.Replace("http://", "")
                ElseIf (tempPath.IndexOf("https://") = 0) Then
                    Head = "https://"
                    tempPath = tempPath.Replace("https://", "")
                End If
                tempPath = Replace(tempPath, "//", "/")
                tempPath = Head & tempPath
            End If

            If (tObj1("LibraryType") = "images") Or (tObj1("LibraryType") = "files") Or (tObj1("LibraryType") = "quicklinks") Or LCase(tObj1("LibraryType")) = "forms" Then
                tempSettings = objContent.GetLibrarySettingsv2_0
                ' And binds more tightly than Or, so each type test pairs with its own flag.
                ' Relative images and files, quicklinks and forms lose the site prefix, leaving a
                ' path that starts with '/' below the site.
                If (tObj1("LibraryType") = "images") And (tempSettings("RelativeImages")) Or (tObj1("LibraryType") = "files") And (tempSettings("RelativeFiles")) Or (tObj1("LibraryType") = "quicklinks") Or LCase(tObj1("LibraryType")) = "forms" Then
                    If (Strings.Left(Strings.LCase(tempPath), Strings.Len(Me.m_strSite)) = Strings.LCase(Me.m_strSite)) Then
                        tempPath = "/" & Right(tempPath, Len(tempPath) - Len(Me.m_strSite))
                    End If
                End If
            End If

            If (tObj1("LibraryType") = "quicklinks") Or (tObj1("LibraryType") = "forms") Then
                objLinkContent = New Jallavik.Cms.DataIO.EkContentRW(Me.m_RequestInfo)

                ' LibObj must carry ContentID for quicklinks and forms, and that content must
                ' exist.
                CContent = objLinkContent.GetContentByID(LibObj("ContentID"), False, False, True)
                If (CContent.Count = 0) Then
                    If (Me.m_refMsg Is Nothing) Then
                        Me.m_refMsg = New EkMessageHelper(Me.m_RequestInfo)
                    End If
                    Throw (New System.Exception(Me.m_refMsg.GetMessage("com: quicklink can not be added")))
                Else
                    If EkFunctions.DoesKeyExist(LibObj, "MimeType") Then
                        ' With a MimeType, the stored link comes from AssetUrl. Without one, asset
                        ' content of type 100 to 1099 other than 104 is linked through
                        ' DownloadAsset.aspx, and anything else keeps the normalized path.
                        tempPath = LibObj.Item("AssetUrl")
                    Else
                        If (Convert.ToInt32(CContent.Item("ContentType")) >= 100 And Convert.ToInt32(CContent.Item("ContentType")) <= 1099 And Convert.ToInt32(CContent.Item("ContentType")) <> 104) Then
                            tempPath = "DownloadAsset.aspx?id=" & CContent.Item("ContentId")
                        End If
                    End If
                End If
            End If

            tObj1.Remove("LibraryFilename")
            tObj1.Add(tempPath, "LibraryFilename")
            ' The flag passed to GetUserByID depends on whether the request's caller is the
            ' internal admin, not on CallerId.
            If (Me.m_RequestInfo.CallerId = EkConstants.InternalAdmin) Then
                objUser = objContent.GetUserByID(tObj1.Item("UserID"), True, False)
            Else
                objUser = objContent.GetUserByID(tObj1.Item("UserID"), False, False)
            End If

            ' Missing names become empty strings, so EditorFname and EditorLname are always
            ' present.
            If (EkFunctions.DoesKeyExist(objUser, "FirstName")) Then
                tObj1.Add(Trim(objUser("FirstName")), "EditorFname")
            Else
                tObj1.Add("", "EditorFname")
            End If
            If (EkFunctions.DoesKeyExist(objUser, "LastName")) Then
                tObj1.Add(Trim(objUser("LastName")), "EditorLname")
            Else
                tObj1.Add("", "EditorLname")
            End If
            LowType = System.Convert.ToString(LibObj("LibraryType")).ToLower()
            ContentID = 0
            If (EkFunctions.DoesKeyExist(tObj1, "ContentMetadata") Or EkFunctions.DoesKeyExist(tObj1, "ContentTeaser")) AndAlso EkFunctions.DoesKeyExist(tObj1, "ContentType") Then
                ' Content types above 100 reuse the ContentID supplied, which must then be
                ' present; for others new content is created for the item.
                If (tObj1("ContentType") > 100) Then
                    ContentID = tObj1("ContentID")
                Else
                    ContentID = objContent.AddLibraryItemContent(tObj1)
                End If

                If (EkFunctions.DoesKeyExist(tObj1, "ContentMetadata")) Then
                    objContent.UpdateLibraryItemMetadata(tObj1("ContentMetadata"), ContentID)
                End If
                If (EkFunctions.DoesKeyExist(tObj1, "ContentID")) Then
                    tObj1.Remove("ContentID")
                    tObj1.Add(ContentID, "ContentID")
                Else
                    tObj1.Add(ContentID, "ContentID")
                End If
            End If
            ' Taxonomy is attached only for types other than quicklinks, with a positive ContentID
            ' and a non-empty id list.
            If (EkFunctions.DoesKeyExist(tObj1, "Taxonomy") AndAlso EkFunctions.DoesKeyExist(tObj1, "ContentID") AndAlso tObj1("LibraryType") <> "quicklinks" AndAlso tObj1("ContentID") > 0 AndAlso Not String.IsNullOrEmpty(tObj1("Taxonomy"))) Then
                objContentTaxonomy = New EkContentRW(Me.m_RequestInfo)
                objContentTaxonomy.AddDirectoryItem(tObj1("Taxonomy"), tObj1("ContentID"), CType(0, EkEnumeration.TaxonomyItemType))
            End If
            ' LibObj must contain ContentID, since it is read here for every type. An empty or
            ' zero id skips the existence check; any other id must exist in the request's content
            ' language, or the add fails.
            If (System.Convert.ToString(LibObj("ContentID")) = "" OrElse CLng(LibObj("ContentID")) = 0 OrElse objContent.ContentExists(LibObj("ContentID"), Me.m_RequestInfo.ContentLanguage)) Then
                RetVal = objContent.AddLibraryItemv2_0(tObj1)
                If (EkFunctions.DoesKeyExist(LibObj, "LibraryID")) Then
                    LibObj.Remove("LibraryID")
                End If
                ' The data-layer add places LibraryID in tObj1. Copying it into the caller's
                ' LibObj is how AddLibraryItem learns the new id.
                LibObj.Add(tObj1("LibraryID"), "LibraryID")
            Else
                If (Me.m_refMsg Is Nothing) Then
                    Me.m_refMsg = New EkMessageHelper(Me.m_RequestInfo)
                End If
                Throw (New System.Exception(Me.m_refMsg.GetMessage("quicklink error: content does not exists")))
            End If
            Return RetVal
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Pass-through to EkLibraryRW with no permission check. Any exception is caught and not
    ''' rethrown, so the method returns normally either way.
    ''' </summary>
    Public Sub DeleteImageAssetLibEntryOnMove(ByVal contentId As Long, ByVal FileLink As String)
        Dim objLibrary As Jallavik.Cms.DataIO.EkLibraryRW = Nothing
        Try
            objLibrary = New Jallavik.Cms.DataIO.EkLibraryRW(Me.m_RequestInfo)
            objLibrary.DeleteImageAssetLibEntryOnMove(contentId, FileLink)
        Catch ex As Exception
        Finally
            objLibrary = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Finds the item with a given title in a folder and type, after checking the same add
    ''' permission that the add and update paths use, or OverwriteLib when UpdateLibData is present.
    ''' For quicklinks, forms and relative images or files, the returned LibraryFilename gets the
    ''' site path in front, as in GetLibraryItemByIDv4_5. An empty collection means no item has that
    ''' title.
    ''' </summary>
    Public Function GetChildLibraryItemByTitlev2_0(ByVal LibObj As Collection, Optional ByVal CallerId As Long = 0, Optional ByVal contentType As Integer = -1) As Collection
        Dim returnObj As New Collection
        Dim tempSettings As New Collection
        Dim objLibrary As Jallavik.Cms.DataIO.EkLibraryRW
        Dim Count As Integer = 1
        Dim Path As String
        Try
            If (CallerId = 0) Then
                CallerId = Me.m_iCallerId
            End If

            If (EkFunctions.DoesKeyExist(LibObj, "ContentType")) Then
                Count = CInt(LibObj.Item("ContentType"))
            End If
            Dim ParentFolderId As Long = LibObj.Item("ParentID")
            Dim Title As String = LibObj.Item("LibraryTitle")
            Dim temp As String = Strings.LCase(LibObj.Item("LibraryType"))
            Dim typeOfAction As String
            If temp = "hyperlinks" Then
                typeOfAction = "AddToHyperlinkLib"
            ElseIf temp = "quicklinks" Then
                typeOfAction = "AddToQuicklinkLib"
            ElseIf temp = "files" Then
                typeOfAction = "AddToFileLib"
            ElseIf temp = "images" Then
                typeOfAction = "AddToImageLib"
            ElseIf Strings.LCase(temp) = "forms" Then
                typeOfAction = "AddToFormLib"
            Else
                ' This message text is thrown as is, not looked up through EkMessageHelper.
                Throw New Exception("com: unknown library type")
            End If

            If (EkFunctions.DoesKeyExist(LibObj, "UpdateLibData")) Then
                typeOfAction = "OverwriteLib"
            End If

            If Count <> 1111 Then
                If Not IsAllowed(ParentFolderId, 0, "folder", typeOfAction, CallerId) Then
                    If (Me.m_refMsg Is Nothing) Then
                        Me.m_refMsg = New EkMessageHelper(Me.m_RequestInfo)
                    End If
                    EkException.ThrowException(New Exception(Me.m_refMsg.GetMessage("com: user does not have permission")))
                End If
            End If

            objLibrary = New Jallavik.Cms.DataIO.EkLibraryRW(Me.m_RequestInfo)
            tempSettings = objLibrary.GetLibrarySettingsv2_0()
            ' contentType is forwarded to the data-layer lookup; callers that omit it pass -1.
            returnObj = objLibrary.GetChildLibraryItemByTitlev2_0(Title, ParentFolderId, temp, contentType)

            If (returnObj.Count()) Then
                If (returnObj("LibraryType") = "quicklinks" Or LCase(returnObj("LibraryType")) = "forms" Or (returnObj("LibraryType") = "images" And tempSettings("RelativeImages")) Or (returnObj("LibraryType") = "files" And tempSettings("RelativeFiles"))) Then
                    Path = returnObj.Item("LibraryFilename")
                    returnObj.Remove("LibraryFilename")

                    If Strings.Left(Path, 1) = "/" Then
                        Path = Strings.Right(Path, Strings.Len(Path) - 1)
                    End If
                    ' Example: site '/cms/' and a stored '/uploads/a.png' give
                    ' '/cms/uploads/a.png'.
                    returnObj.Add(Me.m_strSite & Path, "LibraryFilename")
                End If
            End If

            Return (returnObj)
        Catch ex As Exception
            Throw (New Exception(ex.Message))
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Pass-through to EkLibraryRW with no permission check; SelectContentLanguage defaults to 0.
    ''' </summary>
    Public Function GetLibraryTitleByPathFileName(ByVal PathFileName As String, Optional ByVal SelectContentLanguage As Integer = 0) As String
        Dim objLib As Jallavik.Cms.DataIO.EkLibraryRW
        Dim RetString As String = ""
        Try
            objLib = New Jallavik.Cms.DataIO.EkLibraryRW(Me.m_RequestInfo)
            RetString = objLib.GetLibraryTitleByPathFileName(PathFileName, SelectContentLanguage)
            GetLibraryTitleByPathFileName = RetString
        Catch ex As Exception
            Throw (New Exception(ex.Message))
        Finally
            objLib = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same pass-through pattern as the lookup by path, keyed by content id.
    ''' </summary>
    Public Function GetLibraryTitleByContentID(ByRef ContentId As Long, Optional ByVal SelectContentLanguage As Integer = 0) As String
        Dim objLib As Jallavik.Cms.DataIO.EkLibraryRW
        Dim RetString As String = ""
        Try
            objLib = New Jallavik.Cms.DataIO.EkLibraryRW(Me.m_RequestInfo)
            RetString = objLib.GetLibraryTitleByContentID(ContentId, SelectContentLanguage)
            GetLibraryTitleByContentID = RetString
        Catch ex As Exception
            Throw (New Exception(ex.Message))
        Finally
            objLib = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Pass-through returning the id as a String, with no permission check.
    ''' </summary>
    Public Function GetLibraryIdByPathFileName(ByVal PathFileName As String, Optional ByVal SelectContentLanguage As Integer = 0) As String
        Dim objLib As Jallavik.Cms.DataIO.EkLibraryRW
        Dim RetString As String = ""
        Try
            objLib = New Jallavik.Cms.DataIO.EkLibraryRW(Me.m_RequestInfo)
            RetString = objLib.GetLibraryIdByPathFileName(PathFileName, SelectContentLanguage)
            GetLibraryIdByPathFileName = RetString
        Catch ex As Exception
            Throw (New Exception(ex.Message))
        Finally
            objLib = Nothing
        End Try
    End Function


    ''' <summary>
    ''' LibObj must provide FolderID, which is checked for ReadOnlyLib, and OrderBy, which is passed
    ''' to the data layer. The return type is Object.
    ''' </summary>
    Public Function GetLibraryTypes(ByVal LibObj As Object)
        Dim iCallerId As Int64 = Me.m_iCallerId
        Dim objLibrary As Jallavik.Cms.DataIO.EkLibraryRW
        Try
            If (Not (IsAllowed(LibObj("FolderID"), 0, "folder", "ReadOnlyLib"))) Then
                If (Me.m_refMsg Is Nothing) Then
                    Me.m_refMsg = New EkMessageHelper(Me.m_RequestInfo)
                End If
                EkException.ThrowException(New Exception(Me.m_refMsg.GetMessage("com: user does not have permission")))
            End If

            objLibrary = New EkLibraryRW(Me.m_RequestInfo)
            Return (objLibrary.GetLibraryTypes(LibObj("OrderBy")))
        Catch ex As Exception
            Throw (New Exception(ex.Message))
        Finally
            objLibrary = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Admin-only front for pIsFolderIO_OK. Any exception raised in the Try yields False, so this
    ''' method reports failure by value where pIsFolderIO_OK throws.
    ''' </summary>
    Public Function IsFolderIO_OK(ByVal Path As String) As Boolean
        Dim iCallerId As Int64 = Me.m_iCallerId

        Try
            If Not IsAllowed(0, 0, "users", "IsAdmin") Then
                If (Me.m_refMsg Is Nothing) Then
                    Me.m_refMsg = New EkMessageHelper(Me.m_RequestInfo)
                End If
                EkException.ThrowException(New Exception(Me.m_refMsg.GetMessage("com: user does not have permission")))
            End If
            IsFolderIO_OK = pIsFolderIO_OK(Path)
        Catch ex As Exception
            IsFolderIO_OK = False
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Registers a new load-balance path for 'images' or 'files', compared with exact case. The
    ''' path is normalized to forward slashes with a trailing slash, and it is rejected if an
    ''' existing path of that type matches it ignoring case. The physical folder in MapPathValue is
    ''' then write-tested. When file-system folders are supported, it is given every registered
    ''' subfolder of that type before EkLibraryRW.AddLBPath stores the path.
    ''' </summary>
    Public Function AddLBItem(ByVal LBType As String, ByVal lbObj As Collection) As Boolean
        Dim Temp As String
        Dim AddColl As New Collection
        Dim iCallerId As Int64 = Me.m_iCallerId
        Dim objLibrary As Jallavik.Cms.DataIO.EkLibraryRW
        Dim retCol As Collection
        Dim lineitem As Collection
        Dim tCol As Collection
        Dim addStatus As Boolean

        Try
            If Not IsAllowed(0, 0, "users", "IsAdmin") Then
                If (Me.m_refMsg Is Nothing) Then
                    Me.m_refMsg = New EkMessageHelper(Me.m_RequestInfo)
                End If
                EkException.ThrowException(New Exception(Me.m_refMsg.GetMessage("com: user does not have permission")))
            End If

            If Not (LBType = "images") And Not (LBType = "files") Then
                If (Me.m_refMsg Is Nothing) Then
                    Me.m_refMsg = New EkMessageHelper(Me.m_RequestInfo)
                End If
                Throw (New Exception(Me.m_refMsg.GetMessage("com: incorrect asset type (" & LBType & ")")))
            End If

            objLibrary = New Jallavik.Cms.DataIO.EkLibraryRW(Me.m_RequestInfo)
            ' Example: '/lb\images' becomes '/lb\images/', then '/lb/images/'.
            Temp = lbObj("LoadBalancePath") & "/"

            Temp = Replace(Temp, "\", "/")
            Temp = Replace(Temp, "//", "/")
            ' Compares against the data layer's stored paths, not the site-prefixed ones that the
            ' public GetAllLBPaths returns.
            retCol = objLibrary.GetAllLBPaths(LBType)
            If retCol.Count() <> 0 Then
                For Each lineitem In retCol
                    If (Strings.LCase(lineitem("LoadBalancePath")) = Strings.LCase(Temp)) Then
                        If (Me.m_refMsg Is Nothing) Then
                            Me.m_refMsg = New EkMessageHelper(Me.m_RequestInfo)
                        End If
                        Throw (New Exception(Me.m_refMsg.GetMessage("com: lbpath already exists")))
                    End If
                Next
            End If

            AddColl.Add(Temp, "LoadBalancePath")
            AddColl.Add(lbObj("MakeRelative"), "MakeRelative")

            ' The physical folder uses backslashes, so '/' in MapPathValue is converted before the
            ' write test.
            Dim MapPathValue As String = lbObj("MapPathValue")
            ' CHECK FOLDER EXISTS AND RETURN ANY ERRORS
            MapPathValue = Replace(MapPathValue, "/", "\")
            If (pIsFolderIO_OK(MapPathValue)) Then
                addStatus = False
                'CREATE SUBFOLDER
                If IsFileSyetemFolderSupported() Then
                    ' True from updateLBwithSubFolders means a subfolder could not be built; the
                    ' path is then not stored, and the error below is raised.
                    addStatus = updateLBwithSubFolders(LBType, MapPathValue)
                End If
                If Not addStatus Then
                    addStatus = objLibrary.AddLBPath(LBType, AddColl)
                Else
                    If (Me.m_refMsg Is Nothing) Then
                        Me.m_refMsg = New EkMessageHelper(Me.m_RequestInfo)
                    End If
                    Throw (New Exception(Me.m_refMsg.GetMessage("com: Failed to create the subfolders under the virtual load balance drive") & "<br>"))
                End If
            Else
                addStatus = True
            End If
            Return addStatus
        Catch ex As Exception
            Throw (New Exception(ex.Message))
        Finally
            retCol = Nothing
            lineitem = Nothing
            objLibrary = Nothing
            AddColl = Nothing
            tCol = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Updates an existing load-balance path by id. The stored record must exist and supplies the
    ''' library type. LoadBalancePath is normalized as in AddLBItem, and MakeRelative accepts a
    ''' number or 'true'/'on'. The physical folder is write-tested and, when supported, given the
    ''' registered subfolders. The record is updated only if that step reported no error; otherwise
    ''' its True flag is returned.
    ''' </summary>
    Public Function UpdateLBSettingsByID(ByVal LbID As Long, ByVal LbUpdate As Collection) As Boolean
        Dim retVal As Boolean
        Dim RetColl As New Collection
        Dim iCallerId As Int64 = Me.m_iCallerId
        Dim tLB As Collection
        Dim objLibrary As Jallavik.Cms.DataIO.EkLibraryRW
        Dim LBType As String

        Try
            If Not IsAllowed(0, 0, "library", "IsAdmin") Then
                If (Me.m_refMsg Is Nothing) Then
                    Me.m_refMsg = New EkMessageHelper(Me.m_RequestInfo)
                End If
                EkException.ThrowException(New Exception(Me.m_refMsg.GetMessage("com: user does not have permission")))
            End If

            objLibrary = New Jallavik.Cms.DataIO.EkLibraryRW(Me.m_RequestInfo)
            tLB = objLibrary.GetLBPathByID(LbID)
            If (tLB.Count = 0) Then
                If (Me.m_refMsg Is Nothing) Then
                    Me.m_refMsg = New EkMessageHelper(Me.m_RequestInfo)
                End If
                Throw (New System.Exception(Me.m_refMsg.GetMessage("com: lbpath does not exist")))
            End If
            ' The subfolder type comes from the stored record, not from anything in LbUpdate.
            LBType = tLB("LibType")


            Dim value As Long
            Dim valuestr As String = LbUpdate("LoadBalancePath") & "/"
            valuestr = Replace(valuestr, "\", "/")
            valuestr = Replace(valuestr, "//", "/")
            RetColl.Add(valuestr, "LoadBalancePath")
            ' A numeric MakeRelative is stored as given; otherwise only 'true' or 'on' give 1.
            If (EkFunctions.IsNumeric(LbUpdate("MakeRelative"))) Then
                RetColl.Add(LbUpdate("MakeRelative"), "MakeRelative")
                value = LbUpdate("MakeRelative")
            Else
                If LbUpdate("MakeRelative") = "true" Or LbUpdate("MakeRelative") = "on" Then
                    RetColl.Add(1, "MakeRelative")
                Else
                    RetColl.Add(0, "MakeRelative")
                End If
            End If

            ' CHECK FOLDER EXISTS AND RETURN ANY ERRORS
            valuestr = LbUpdate("MapPathValue")
            ' Unlike AddLBItem, MapPathValue is used as given, without converting slashes.
            If (pIsFolderIO_OK(valuestr)) Then
                'CREATE SUBFOLDER
                If (IsFileSyetemFolderSupported) Then
                    retVal = updateLBwithSubFolders(LBType, valuestr)
                Else
                    retVal = False
                End If

                If Not (retVal) Then
                    retVal = objLibrary.UpdateLBPathByID(LbID, RetColl)
                End If
            Else
                retVal = True
            End If

            Return retVal
        Catch ex As Exception
            Throw (New Exception(ex.Message))
        Finally
            RetColl = Nothing
            objLibrary = Nothing
            tLB = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns a load-balance path record to any logged-in caller; when MakeRelative is 1, the path
    ''' is prefixed with the site path.
    ''' </summary>
    Public Function GetLBPathByID(ByVal LbID As Long) As Collection
        Dim iCallerId As Int64 = Me.m_iCallerId
        Dim RetVal As Collection
        Dim objLibrary As Jallavik.Cms.DataIO.EkLibraryRW
        Dim tempStr As String
        Try
            If Not IsAllowed(0, 0, "users", "IsLoggedIn") Then
                If (Me.m_refMsg Is Nothing) Then
                    Me.m_refMsg = New EkMessageHelper(Me.m_RequestInfo)
                End If
                EkException.ThrowException(New Exception(Me.m_refMsg.GetMessage("com: user does not have permission")))
            End If
            objLibrary = New Jallavik.Cms.DataIO.EkLibraryRW(Me.m_RequestInfo)
            RetVal = objLibrary.GetLBPathByID(LbID)

            If RetVal.Item("MakeRelative") = 1 Then
                tempStr = RetVal.Item("LoadBalancePath")
                RetVal.Remove("LoadBalancePath")
                ' Same restore-the-first-character Replace as in pGetLibrarySettings. Example:
                ' site '/cms/' and '/lb/images/' give '/cms//lb/images/'; from position 2 that is
                ' 'cms/lb/images/', and the restored '/' yields '/cms/lb/images/'.
                RetVal.Add(Strings.Left(Me.GetSitePath() & tempStr, 1) & Replace(Me.GetSitePath() & tempStr, "//", "/", 2), "LoadBalancePath")
            End If

            Return RetVal
        Catch ex As Exception
            Throw (New Exception(ex.Message))
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Returns the load-balance paths of LibType, each extended by the folder's SubFolder. Any
    ''' LibType other than 'images' reads the type 2 folder record. Without a folder record, the
    ''' paths are returned as GetAllLBPaths gave them, and that call also performs the login check.
    ''' </summary>
    Public Function GetAllLBPathsExt(ByVal cObj1 As Collection) As Collection
        Dim objLibrary As Jallavik.Cms.DataIO.EkLibraryRW
        Dim folderInfo As Collection
        Dim FolderID As Long
        Dim RetCol As Collection
        Dim allLBPaths As Collection
        Dim lineitem As Collection
        Dim lbDir As String
        Dim FileSysLibType As Long

        Try
            FolderID = cObj1("FolderID")
            Dim libType As String = cObj1("LibType")
            If (libType = "images") Then
                FileSysLibType = 1
            Else
                FileSysLibType = 2
            End If

            allLBPaths = GetAllLBPaths(libType)
            If (allLBPaths.Count() <> 0) Then
                objLibrary = New Jallavik.Cms.DataIO.EkLibraryRW(Me.m_RequestInfo)
                folderInfo = objLibrary.GetFileSysLibFolder(FolderID, FileSysLibType)

                If folderInfo.Count() Then
                    For Each lineitem In allLBPaths
                        lbDir = lineitem("LoadBalancePath")
                        objLibrary = New Jallavik.Cms.DataIO.EkLibraryRW(Me.m_RequestInfo)
                        ' Example: '/cms/lb/images/' and SubFolder 'marketing\logos' give
                        ' '/cms/lb/images/marketing/logos'; no trailing slash is added.
                        lbDir = lbDir & Replace(folderInfo("SubFolder"), "\", "/")
                        lineitem.Remove("LoadBalancePath")
                        lineitem.Add(lbDir, "LoadBalancePath")
                    Next
                End If
                objLibrary = Nothing
            End If
            RetCol = allLBPaths
            Return RetCol
        Catch ex As Exception
            Throw (New Exception(ex.Message))
        Finally
            objLibrary = Nothing
            allLBPaths = Nothing
            lineitem = Nothing
            folderInfo = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns all load-balance paths of PathType to a caller logged in on 'folder'. Entries with
    ''' MakeRelative 1 get the site path in front through the same Replace construction as
    ''' GetLBPathByID, and they are changed in place.
    ''' </summary>
    Public Function GetAllLBPaths(ByVal PathType As Object) As Collection
        Dim iCallerId As Int64 = Me.m_iCallerId
        Dim objLibrary As EkLibraryRW
        Dim retCollection As Collection
        Dim tLB As Collection
        Dim tempStr As String

        Try
            If Not IsAllowed(0, 0, "folder", "IsLoggedIn") Then
                If (Me.m_refMsg Is Nothing) Then
                    Me.m_refMsg = New EkMessageHelper(Me.m_RequestInfo)
                End If
                EkException.ThrowException(New Exception(Me.m_refMsg.GetMessage("com: user does not have permission")))
            End If
            objLibrary = New EkLibraryRW(Me.m_RequestInfo)
            retCollection = objLibrary.GetAllLBPaths(PathType)

            If retCollection.Count() <> 0 Then
                For Each tLB In retCollection
                    If tLB("MakeRelative") = 1 Then
                        tempStr = tLB("LoadBalancePath")
                        tLB.Remove("LoadBalancePath")
                        tLB.Add(Strings.Left(Me.GetSitePath() & tempStr, 1) & Replace(Me.GetSitePath() & tempStr, "//", "/", 2), "LoadBalancePath")
                    End If
                Next
            End If

            Return (retCollection)
        Catch ex As Exception
            Throw (New Exception(ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Admin-only pass-through to the data layer.
    ''' </summary>
    Public Function DeleteLBItemByID(ByVal LbID As Long) As Boolean
        Dim iCallerId As Int64 = Me.m_iCallerId
        Dim objLibrary As Jallavik.Cms.DataIO.EkLibraryRW

        Try
            If Not IsAllowed(0, 0, "users", "IsAdmin") Then
                If (Me.m_refMsg Is Nothing) Then
                    Me.m_refMsg = New EkMessageHelper(Me.m_RequestInfo)
                End If
                EkException.ThrowException(New Exception(Me.m_refMsg.GetMessage("com: user does not have permission")))
            End If

            objLibrary = New Jallavik.Cms.DataIO.EkLibraryRW(Me.m_RequestInfo)
            Return (objLibrary.DeleteLBItemByID(LbID))
        Catch ex As Exception
            Throw (New Exception(ex.Message))
        Finally
            objLibrary = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Deletes a library item and, on request, its physical files. After a delete check on the
    ''' parent folder, the item is fetched to learn its type and filename. The physical path is
    ''' PhysicalImagePath or PhysicalFilePath plus that file name, unless MappedFilePath is given.
    ''' The record is removed through pDeleteLibraryItemByID. When that returns False and
    ''' RemoveFromServer is 1, the main file and each load-balance copy are deleted, with retries on
    ''' IOException. Temp records the current stage so the handler can choose a message.
    ''' </summary>
    Public Function DeleteLibraryItemByIDExt(ByVal LibObj As Collection) As Boolean
        Dim tempPath As String = ""
        Dim RetVal As Boolean
        Dim RCol As New Collection
        Dim iCallerId As Int64 = Me.m_iCallerId
        Dim tObj1 As Collection
        Dim objLibrary As Jallavik.Cms.DataIO.EkLibraryRW
        Dim Temp As String = ""
        Dim ParentID As Long

        Try

            Dim LibraryID As Long
            ParentID = LibObj("ParentID")
            LibraryID = LibObj("LibraryID")
            If Not IsAllowed(ParentID, 0, "folder", "delete") Then
                If (Me.m_refMsg Is Nothing) Then
                    Me.m_refMsg = New EkMessageHelper(Me.m_RequestInfo)
                End If
                EkException.ThrowException(New Exception(Me.m_refMsg.GetMessage("com: user does not have permission")))
            End If

            objLibrary = New Jallavik.Cms.DataIO.EkLibraryRW(Me.m_RequestInfo)
            RCol = New Collection
            RCol.Add(ParentID, "ParentID")
            RCol.Add(LibraryID, "LibraryID")
            tObj1 = objLibrary.GetLibraryItemByIDv2_0(RCol)
            tObj1.Add("False", "IsManagedAsset")
            RCol = Nothing

            If (tObj1.Count() = 0) Then
                If (Me.m_refMsg Is Nothing) Then
                    Me.m_refMsg = New EkMessageHelper(Me.m_RequestInfo)
                End If
                Throw (New System.Exception(Me.m_refMsg.GetMessage("com: lib item does not exist")))
            End If
            objLibrary = Nothing

            ' LibObj must also carry RemoveFromServer and MapPathValue; both are read here even
            ' when no file is removed.
            Dim LibType As String = tObj1("LibraryType")
            Dim LibTypeID As Long = tObj1("LibraryTypeID")
            Dim removeFromServer As Long = LibObj("RemoveFromServer")
            Dim MapPathValue As String = LibObj("MapPathValue")

            If LibType = "images" Then
                tempPath = LibObj("PhysicalImagePath")
            Else
                tempPath = LibObj("PhysicalFilePath")
            End If

            Dim FileName As String
            ' Only the file name is kept, so the folder part of the stored LibraryFilename plays
            ' no role in the physical path.
            FileName = pExtractFilenameFromPath(tObj1("LibraryFilename"))

            If (EkFunctions.DoesKeyExist(LibObj, "MappedFilePath")) Then
                tempPath = LibObj.Item("MappedFilePath")
            Else
                tempPath = tempPath & "\" & FileName
            End If
            RetVal = True

            If (RetVal = False) Then
                If (Me.m_refMsg Is Nothing) Then
                    Me.m_refMsg = New EkMessageHelper(Me.m_RequestInfo)
                End If
                Throw (New System.Exception(Me.m_refMsg.GetMessage("com: com: can not remove lib item")))
            End If
            RetVal = pDeleteLibraryItemByID(tObj1)
            If (RetVal = False) Then
                If (LibObj("RemoveFromServer") = 1) Then
                    Temp = "MainFolder_Error"
                    ' Doubled backslashes are collapsed and HTML entities decoded before the
                    ' existence test.
                    tempPath = tempPath.Replace("\\", "\")
                    Dim tempPathModified As String = EkFunctions.HtmlDecode(tempPath)
                    Dim loopCounter As Integer = 5
                    ' When an IOException occurs, up to five attempts are made one second apart.
                    ' Each attempt repeats the main file and every load-balance copy, and
                    ' File.Exists makes that harmless for files already gone.
                    Do While loopCounter > 0
                        Try
                            If (System.IO.File.Exists(tempPathModified)) Then
                                Kill(tempPathModified)
                            End If
                            Temp = "DeleteLibraryItemByIDExt_Error"
                            Dim FileSysLBPathStr As String
                            ' LoadBalanceCount gives the number of entries named LoadBalancePath_1
                            ' to LoadBalancePath_N in LibObj; a count of 0 skips the loop.
                            If (LibObj("LoadBalanceCount")) Then
                                For i As Long = 1 To LibObj("LoadBalanceCount")
                                    FileSysLBPathStr = "LoadBalancePath_" & i
                                    tempPath = LibObj.Item(FileSysLBPathStr)
                                    tempPath = tempPath & "\" & FileName
                                    Temp = "LoadBalance_Error"
                                    ' Paths starting with '\\' keep their doubled prefix so that a
                                    ' network path survives; other paths have doubled backslashes
                                    ' collapsed.
                                    If Not tempPath.StartsWith("\\") Then
                                        tempPathModified = EkFunctions.HtmlDecode(tempPath.Replace("\\", "\"))
                                    Else
                                        tempPathModified = EkFunctions.HtmlDecode(tempPath)
                                    End If
                                    If (System.IO.File.Exists(tempPathModified)) Then
                                        Kill(tempPathModified)
                                    End If
                                Next
                            End If
                            ' Setting the counter to 0 ends the retry loop after a full pass
                            ' without an IOException.
                            loopCounter = 0
                        Catch e As IO.IOException
                            loopCounter = loopCounter - 1
                            If loopCounter <> 0 Then Threading.Thread.Sleep(1000)
                        End Try
                    Loop
                End If
            End If
            tObj1 = Nothing
            Return False
        Catch ex As Jallavik.Cms.Exceptions.EventCancelledException
            Throw
        Catch ex As Exception
            ' Other exceptions are logged as warnings. A failure during main-file or load-balance
            ' removal is rethrown with a stage-specific message, and any other failure, including
            ' one before file removal starts, returns True.
            EkException.LogException(ex, System.Diagnostics.EventLogEntryType.Warning)
            If (Temp = "MainFolder_Error") Then
                If (Me.m_refMsg Is Nothing) Then
                    Me.m_refMsg = New EkMessageHelper(Me.m_RequestInfo)
                End If
                Throw (New System.Exception(Me.m_refMsg.GetMessage("com: remove file from main path failed") & "<br>" & tempPath & "<br>"))
            ElseIf (Temp = "LoadBalance_Error") Then
                If (Me.m_refMsg Is Nothing) Then
                    Me.m_refMsg = New EkMessageHelper(Me.m_RequestInfo)
                End If
                Throw (New System.Exception(Me.m_refMsg.GetMessage("com: remove file from lbpath failed")))
            End If
            Return True
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Error-flag wrapper: True when building subFolder under rootPath failed, False when every
    ''' level exists.
    ''' </summary>
    Public Function CreateLoadBalancefolders(ByVal rootPath As String, ByVal subFolder As String) As Boolean
        CreateLoadBalancefolders = pBuildFilesystemFolder(rootPath, subFolder)
    End Function

    ''' <summary>
    ''' Returns 0 when the lookup throws, because the handler neither returns nor rethrows and the
    ''' Long result keeps its default.
    ''' </summary>
    Public Function GetSysFolderIDFromName(ByVal pathName As String) As Long
        Dim objLibrary As Jallavik.Cms.DataIO.EkLibraryRW
        Dim sysFolderId As Long = 0

        Try
            objLibrary = New Jallavik.Cms.DataIO.EkLibraryRW(Me.m_RequestInfo)
            sysFolderId = objLibrary.GetSysFolderIDFromName(pathName)
            Return sysFolderId
        Catch ex As Exception
        Finally
            objLibrary = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Removes the folder's type 1 and type 2 file-system records; the value returned is the result
    ''' of the type 2 call.
    ''' </summary>
    Public Function DeleteFSlibFolder(ByVal folderID As Long) As Boolean
        Dim objLibrary As Jallavik.Cms.DataIO.EkLibraryRW

        Try
            objLibrary = New Jallavik.Cms.DataIO.EkLibraryRW(Me.m_RequestInfo)
            DeleteFSlibFolder = objLibrary.DeleteFileSysFolderItem(folderID, 1)
            DeleteFSlibFolder = objLibrary.DeleteFileSysFolderItem(folderID, 2)
            Return (DeleteFSlibFolder)
        Catch ex As Exception
            Throw (New Exception(ex.Message))
        Finally
            objLibrary = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Creates a folder's SubFolder under the absolute image and file directories given in infoObj.
    ''' For each root where that succeeded, it stores a file-system library record, type 1 for
    ''' images and type 2 for files, with an empty inherit list. It returns False when it runs
    ''' through and True when an exception occurs.
    ''' </summary>
    Public Function CreateFSlibFolders(ByVal infoObj As Collection) As Boolean
        Dim objLibrary As Jallavik.Cms.DataIO.EkLibraryRW
        Dim Settings As Collection
        Dim RelImage As Long
        Dim Dir As String
        Dim Out2 As String
        Dim Rel2 As Long
        Dim retVal As Boolean
        Dim tempFolderInfo As Collection

        Try
            objLibrary = New Jallavik.Cms.DataIO.EkLibraryRW(Me.m_RequestInfo)
            Settings = objLibrary.GetLibrarySettingsv2_0()
            RelImage = Settings("RelativeImages")
            Dir = Settings("ImageDirectory")
            Rel2 = Settings("RelativeFiles")
            Out2 = Settings("FileDirectory")
            Dir = infoObj("AbsImageDirectory")
            Out2 = infoObj("AbsFileDirectory")
            Dim subfolder As String = infoObj("SubFolder")
            ' A leading backslash is removed, so the stored SubFolder begins with its first name;
            ' GetAllLBPathsExt and GetLibrarySettingsv2_2 append it to roots that end in '/'.
            If (Strings.Left(subfolder, 1) = "\") Then
                subfolder = Strings.Right(subfolder, Len(subfolder) - 1)
            End If

            ' False from pBuildFilesystemFolder means every level exists, so the image record is
            ' added only then.
            retVal = pBuildFilesystemFolder(Dir, subfolder)
            If (Not (retVal)) Then
                tempFolderInfo = New Collection
                tempFolderInfo.Add(infoObj("FolderID"), "FolderID")
                tempFolderInfo.Add(infoObj("FolderName"), "FolderName")
                tempFolderInfo.Add(infoObj("FolderName"), "CmsFolderName")
                tempFolderInfo.Add(infoObj("ParentID"), "ParentID")
                tempFolderInfo.Add(subfolder, "SubFolder")
                tempFolderInfo.Add("", "InheritList")
                tempFolderInfo.Add(1L, "LibTypeID")
                retVal = objLibrary.AddFileSysLibFolder(tempFolderInfo)
                tempFolderInfo = Nothing
            End If

            ' The file record follows the same rule, with the type 2 id.
            retVal = pBuildFilesystemFolder(Out2, subfolder)
            If (Not (retVal)) Then
                tempFolderInfo = New Collection
                tempFolderInfo.Add(infoObj("FolderID"), "FolderID")
                tempFolderInfo.Add(infoObj("ParentID"), "ParentID")
                tempFolderInfo.Add(infoObj("FolderName"), "FolderName")
                tempFolderInfo.Add(infoObj("FolderName"), "CmsFolderName")
                tempFolderInfo.Add(subfolder, "SubFolder")
                tempFolderInfo.Add("", "InheritList")
                tempFolderInfo.Add(2L, "LibTypeID")
                retVal = objLibrary.AddFileSysLibFolder(tempFolderInfo)
                tempFolderInfo = Nothing
            End If
            Return False
        Catch ex As Exception
            Return True
        Finally
            tempFolderInfo = Nothing
            objLibrary = Nothing
            Settings = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads FileSystemSupport from the site variables. A missing entry yields Nothing, which
    ''' converts to False.
    ''' </summary>
    Public Function IsFileSyetemFolderSupported() As Boolean
        Dim SiteSetting As Hashtable
        Dim objSite As New Jallavik.Cms.Site.EkSite(Me.m_RequestInfo)
        SiteSetting = objSite.GetSiteVariables()
        IsFileSyetemFolderSupported = SiteSetting.Item("FileSystemSupport")
        SiteSetting = Nothing
        objSite = Nothing
    End Function

    ''' <summary>
    ''' Rewrites the stored link of each listed library item. LibIDs is a comma-separated list of
    ''' library ids under ParentID, and in each link the first occurrence of TemplateFrom is
    ''' replaced by TemplateTo, ignoring case. With FixLinks set, the query separators are repaired.
    ''' Each item is saved with the caller as editor and a UTC edit time, and the result returned is
    ''' that of the last save.
    ''' </summary>
    Public Function UpdateQlinkTemplates(ByVal LibObj As Collection) As Boolean
        Dim ReturnCollection As New Collection
        Dim ObjLib As New Collection
        Dim tCol As New Collection
        Dim iCallerId As Int64 = Me.m_iCallerId
        Dim objContent As New Jallavik.Cms.DataIO.EkContentRW(Me.m_RequestInfo)
        Dim objLibrary As Jallavik.Cms.DataIO.EkLibraryRW
        Dim i As Long
        Dim TempString As String
        Dim QIndex As Long
        Dim Retval As Boolean
        Dim FixLinks As Boolean
        Dim LinkArray As String()
        Dim Test As String()

        Try
            If Not IsAllowed(0, 0, "users", "IsLoggedIn") Then
                If (Me.m_refMsg Is Nothing) Then
                    Me.m_refMsg = New EkMessageHelper(Me.m_RequestInfo)
                End If
                EkException.ThrowException(New Exception(Me.m_refMsg.GetMessage("com: user does not have permission")))
            End If

            objLibrary = New Jallavik.Cms.DataIO.EkLibraryRW(Me.m_RequestInfo)
            FixLinks = LibObj("FixLinks")
            LinkArray = Split(LibObj("LibIDs"), ",")
            ObjLib.Add(LibObj("ParentID"), "ParentID")

            ' The caller's names are read once and reused for every item.
            Dim tempCollection As Collection = objLibrary.GetUserByID(iCallerId, False, False)
            For i = LBound(LinkArray) To UBound(LinkArray)
                ' LibraryID is added for each item and removed after the save, so the key can be
                ' added again on the next pass.
                ObjLib.Add(LinkArray(i), "LibraryID")
                ReturnCollection = objLibrary.GetLibraryItemByIDv2_0(ObjLib)
                TempString = ReturnCollection("LibraryFilename")
                ' Every occurrence of the application path becomes '/', and a leading '/' is then
                ' dropped, so the template match works on the path relative to the application.
                TempString = TempString.Replace(Me.m_RequestInfo.ApplicationPath, "/")
                If (TempString.IndexOf("/") = 0) Then
                    TempString = TempString.Substring(1)
                End If
                ' Start 1 and count 1 replace only the first occurrence; CompareMethod.Text
                ' ignores case.
                TempString = Replace(TempString, LibObj("TemplateFrom"), LibObj("TemplateTo"), 1, 1, CompareMethod.Text)
                QIndex = InStr(1, TempString, "?", CompareMethod.Text)
                ' FixLinks examples: 'page.aspx&id=5' has no '?', so its first '&' becomes '?',
                ' giving 'page.aspx?id=5'. 'page.aspx?id=5?x=1' has two, so QIndex is 10. The text
                ' up to it is kept, and Replace starting at 11 returns only 'id=5&x=1', giving
                ' 'page.aspx?id=5&x=1'.
                If (FixLinks) Then
                    If (QIndex <= 0) Then
                        TempString = Replace(TempString, "&", "?", 1, 1, CompareMethod.Text)
                    Else
                        Test = Split(TempString, "?")
                        If (UBound(Test) > 1) Then
                            TempString = Left(TempString, QIndex) & Replace(TempString, "?", "&", QIndex + 1, , CompareMethod.Text)
                        End If
                    End If
                End If
                ReturnCollection.Remove("LibraryFilename")
                ReturnCollection.Add(TempString, "LibraryFilename")
                ReturnCollection.Remove("LastEditDate")
                ReturnCollection.Add(DateTime.UtcNow, "LastEditDate")
                ' The stored editor keys EditFname and EditLname are replaced by EditorFname and
                ' EditorLname for the update call.
                ReturnCollection.Remove("UserID")
                ReturnCollection.Add(iCallerId, "UserID")
                ReturnCollection.Remove("EditFname")
                ReturnCollection.Remove("EditLname")
                ReturnCollection.Add(Trim(tempCollection.Item("FirstName")), "EditorFname")
                ReturnCollection.Add(Trim(tempCollection.Item("LastName")), "EditorLname")
                Retval = objLibrary.UpdateLibraryItemByIDv2_0(ReturnCollection)
                ObjLib.Remove("LibraryID")
                tCol = objLibrary.GetLibraryItemByIDv4_5(ReturnCollection, False, -9999, False)
                If (Not (EkFunctions.DoesKeyExist(tCol, "FolderID"))) Then
                    tCol.Add(ReturnCollection("ParentID"), "FolderID")
                End If
                ReturnCollection = Nothing
                ReturnCollection = New Collection
            Next i
            Return Retval
        Catch ex As Exception
            Throw (New Exception(ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' IPermission member that passes straight through to EkLibraryRW with no check of its own.
    ''' </summary>
    Public Sub AddAssetForImageTool(ByVal OldFilename As String, ByVal NewFilename As String) Implements Cms.DataIO.IPermission.AddAssetForImageTool
        Dim objContent As New EkLibraryRW(Me.m_RequestInfo)
        objContent.AddAssetForImageTool(OldFilename, NewFilename)
    End Sub

    ''' <summary>
    ''' IPermission member that passes straight through to EkLibraryRW with no check of its own.
    ''' </summary>
    Public Sub DeleteAssetForImageTool(ByVal Filename As String) Implements Cms.DataIO.IPermission.DeleteAssetForImageTool
        Dim objContent As New EkLibraryRW(Me.m_RequestInfo)
        objContent.DeleteAssetForImageTool(Filename)
    End Sub

    ''' <summary>
    ''' Typed view of the library settings. Id -1 gives the global settings through
    ''' GetLibrarySettingsv2_0, and any other id gives the folder's effective settings through
    ''' GetLibrarySettingsv2_2. Each field is read through GetValue with an empty-string default.
    ''' Returns Nothing when the settings collection is empty.
    ''' </summary>
    Public Function GetLibrarySettings(Optional ByVal Id As Long = -1) As LibraryConfigData
        Dim settingsCollection As Collection
        Dim folderCollection As Collection
        Dim results As LibraryConfigData = Nothing

        Try

            If (Id = -1) Then
                settingsCollection = GetLibrarySettingsv2_0()
            Else
                folderCollection = New Collection
                folderCollection.Add(Id, "FolderID")
                settingsCollection = GetLibrarySettingsv2_2(folderCollection)
            End If

            If settingsCollection.Count > 0 Then
                results = New LibraryConfigData
                With results
                    .FileDirectory = GetValue(settingsCollection, "FileDirectory", "")
                    .FileExtensions = GetValue(settingsCollection, "FileExtensions", "")
                    .ImageDirectory = GetValue(settingsCollection, "ImageDirectory", "")
                    .ImageExtensions = GetValue(settingsCollection, "ImageExtensions", "")
                    .RelativeFiles = GetValue(settingsCollection, "RelativeFiles", "")
                    .RelativeImages = GetValue(settingsCollection, "RelativeImages", "")
                End With
            End If

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return results
    End Function

    ''' <summary>
    ''' Maps a permission name to the matching flag returned by EkSite.GetPermissions for the
    ''' object, language and request type. CallerId 0 means this instance's caller, and the internal
    ''' admin is allowed everything without a lookup. Names are matched ignoring case; addtoformlib
    ''' reads the AddToQuicklinkLib flag, and any unknown name returns False.
    ''' </summary>
    Public Function IsAllowed(ByVal ObjectId As Long, ByVal ObjectLanguage As Integer, ByVal RequestType As String, ByVal PermisionType As String, Optional ByVal CallerId As Long = 0) As Boolean Implements Cms.DataIO.IPermission.IsAllowed
        Dim Perms As Hashtable
        Dim RetVal1 As Boolean
        Dim site As String = Me.m_strSite
        Dim objSite As Jallavik.Cms.Site.EkSite

        Try
            If (CallerId = 0) Then
                CallerId = Me.m_iCallerId
            End If

            'Always allow CMS User access to everything
            If (CallerId = EkConstants.InternalAdmin) Then
                Return (True)
            End If

            objSite = New Jallavik.Cms.Site.EkSite(Me.m_RequestInfo)
            Perms = objSite.GetPermissions(CallerId, ObjectId, ObjectLanguage, RequestType, Nothing)

            ' Lower-casing with the en-US culture keeps names such as 'IsAdmin' and 'IsLoggedIn'
            ' matching under cultures with other casing rules for I, such as Turkish.
            Select Case PermisionType.ToLower(New System.Globalization.CultureInfo("en-US"))
                Case "add"
                    ' A flag missing from the table reads as Nothing and converts to False.
                    RetVal1 = Perms.Item("Add")
                Case "edit"
                    RetVal1 = Perms.Item("Edit")
                Case "delete"
                    RetVal1 = Perms.Item("Delete")
                Case "restore"
                    RetVal1 = Perms.Item("Restore")
                Case "readonly"
                    RetVal1 = Perms.Item("ReadOnly")
                Case "readonlylib"
                    RetVal1 = Perms.Item("ReadOnlyLib")
                Case "addtoimagelib"
                    RetVal1 = Perms.Item("AddToImageLib")
                Case "addtofilelib"
                    RetVal1 = Perms.Item("AddToFileLib")
                Case "addtohyperlinklib"
                    RetVal1 = Perms.Item("AddToHyperlinkLib")
                Case "addtoquicklinklib"
                    RetVal1 = Perms.Item("AddToQuicklinkLib")
                Case "addtoformlib"
                    RetVal1 = Perms.Item("AddToQuicklinkLib")
                Case "isloggedin"
                    RetVal1 = Perms.Item("IsLoggedIn")
                Case "isadmin"
                    RetVal1 = Perms.Item("IsAdmin")
                Case "overwritelib"
                    RetVal1 = Perms.Item("OverwriteLib")
                Case Else
                    RetVal1 = False
            End Select
            Return (RetVal1)
        Catch ex As Exception
            ' Permission lookup failures reach the caller as a plain Exception carrying the
            ' original message.
            Throw (New Exception(ex.Message))
        Finally
            objSite = Nothing
            Perms = Nothing
        End Try
    End Function
End Class
