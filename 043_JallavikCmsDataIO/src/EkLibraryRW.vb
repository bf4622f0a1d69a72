#Region "Imports"

Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Text
Imports Jallavik.Cms.Common

#End Region

''' <summary>
''' Reads and writes the library: its items (table library, typed by libtype), the library
''' settings (the libtype rows of images, 1, and files, 2), the file-system library folders
''' (library_folder_tbl) and the load-balance paths (loadbalance_tbl). It is the base of the
''' chain EkContentRW -> EkModuleRW -> EkLibraryRW -> EkUserRW -> EkDataAccess, so it also holds the
''' helpers that the content and module readers share (the user readers and the provider commands
''' are EkUserRW's). Every value goes into the SQL as a parameter.
''' </summary>
Partial Public Class EkLibraryRW
    Inherits EkUserRW

    ''' <summary>
    ''' These are the libtype_id values of the two rows the settings methods read and write; any
    ''' library type other than these two is reached only by its name or by an id the caller passes.
    ''' </summary>
    Protected Const LIB_TYPE_IMAGES As Integer = 1
    Protected Const LIB_TYPE_FILES As Integer = 2

    ''' <summary>
    ''' The column list must match what ReadLibraryItem reads. The inner join drops items whose
    ''' libtype row is missing. The left joins keep items that have no content or folder row, and
    ''' content is matched on both id and language. The trailing space lets callers append a WHERE
    ''' clause directly.
    ''' </summary>
    Private Const LibraryItemSelect As String = "SELECT l.lib_id, l.libtype_id, t.lib_type, l.lib_title, l.filename, l.content_id, l.content_language, l.parent_id, l.user_id, t.make_relative, l.last_edit_fname, l.last_edit_lname, l.date_created, l.last_edit_date, c.content_type, f.private_content, f.productionhost_domain_name FROM library l INNER JOIN libtype t ON t.libtype_id = l.libtype_id LEFT JOIN content c ON c.content_id = l.content_id AND c.content_language = l.content_language LEFT JOIN content_folder_tbl f ON f.folder_id = l.parent_id "

    ''' <summary>
    ''' MyBase.New must be the first statement of a VB constructor, so the request information is
    ''' validated only after the base constructor has already received it.
    ''' </summary>
    Public Sub New(ByVal RequestInfo As EkRequestInformation)
        MyBase.New(RequestInfo)
        EkRequestInformation.ValidateRI(RequestInfo)
    End Sub

#Region "Connection helpers"

    Private Function NewCommand(ByVal conn As SqlConnection, ByVal sql As String, ByVal ParamArray parameters() As Object) As SqlCommand
        Dim command As New SqlCommand(sql, conn)
        command.CommandType = CommandType.Text
        command.CommandTimeout = Me.CommandTimeout
        For i As Integer = 0 To parameters.Length - 2 Step 2
            ' A Nothing value becomes DBNull.Value so the parameter is still sent and the column
            ' is written as NULL. ADO.NET leaves out a parameter whose value is Nothing, and the
            ' statement would then fail for the missing parameter.
            command.Parameters.AddWithValue(CStr(parameters(i)), If(parameters(i + 1), DBNull.Value))
        Next
        Return command
    End Function

    ''' <summary>Runs a statement with name/value parameter pairs and gives the rows it changed.</summary>
    Protected Function ExecLibrarySql(ByVal sql As String, ByVal ParamArray parameters() As Object) As Integer
        ' Each call opens its own connection, so separate calls never share a transaction. The
        ' Using block disposes the command and then the connection, even when ExecuteNonQuery
        ' throws or returns.
        Using conn As New SqlConnection(m_objRI.ConnectionString), command As SqlCommand = NewCommand(conn, sql, parameters)
            conn.Open()
            Return command.ExecuteNonQuery()
        End Using
    End Function

    ''' <summary>
    ''' ExecuteScalar gives the first column of the first row: Nothing when there are no rows,
    ''' DBNull when the value is NULL. Callers either pass the result to EkFunctions helpers or
    ''' check for both cases, as GetLibraryItemByIDv4_5 does.
    ''' </summary>
    Protected Function ExecLibraryScalar(ByVal sql As String, ByVal ParamArray parameters() As Object) As Object
        Using conn As New SqlConnection(m_objRI.ConnectionString), command As SqlCommand = NewCommand(conn, sql, parameters)
            conn.Open()
            Return command.ExecuteScalar()
        End Using
    End Function

    ''' <summary>Reads every row through reader and gives the collections it made, in order.</summary>
    Protected Function ReadLibraryRows(ByVal reader As Func(Of IDataRecord, Collection), ByVal sql As String, ByVal ParamArray parameters() As Object) As Collection
        ' The reader delegate is called once per row while the data reader is open, so it must
        ' copy the values into its Collection and not keep the record. Rows are added without
        ' keys, in query order, and are indexed from 1.
        Dim rows As New Collection
        Using conn As New SqlConnection(m_objRI.ConnectionString), command As SqlCommand = NewCommand(conn, sql, parameters)
            conn.Open()
            Using dr As SqlDataReader = command.ExecuteReader()
                While dr.Read()
                    rows.Add(reader(dr))
                End While
            End Using
        End Using
        Return rows
    End Function

    ''' <summary>The first row, or an empty Collection when there is none.</summary>
    Protected Function ReadLibraryRow(ByVal reader As Func(Of IDataRecord, Collection), ByVal sql As String, ByVal ParamArray parameters() As Object) As Collection
        ' Every matching row is read and only the first is kept. The query's ORDER BY therefore
        ' decides which row wins when several match, and rows(1) is the first because VB
        ' Collections start at 1.
        Dim rows As Collection = ReadLibraryRows(reader, sql, parameters)
        If rows.Count = 0 Then
            Return New Collection
        End If
        Return CType(rows(1), Collection)
    End Function

    ''' <summary>
    ''' This is a case-insensitive scan of the record's column names. It lets the asset readers
    ''' accept records from queries that may or may not select the asset columns, and a record with
    ''' no columns gives False.
    ''' </summary>
    Protected Shared Function HasColumn(ByVal record As IDataRecord, ByVal name As String) As Boolean
        For i As Integer = 0 To record.FieldCount - 1
            If String.Equals(record.GetName(i), name, StringComparison.OrdinalIgnoreCase) Then
                Return True
            End If
        Next
        Return False
    End Function

#End Region

#Region "Languages"

    ''' <summary>
    ''' A multilingual site needs a content language to read or write: with none (0) this gives
    ''' False and the caller stops. A single-language site always uses its default language.
    ''' </summary>
    Protected Function EnsureValidLanguage() As Boolean
        ' Only the value 1 counts as multilingual. On any other value the shared request object's
        ' ContentLanguage is overwritten with the default, so later reads and writes in the same
        ' request use the default language.
        If m_objRI.EnableMultilingual = 1 Then
            Return m_objRI.ContentLanguage <> EkConstants.CONTENT_LANGUAGES_UNDEFINED
        End If
        m_objRI.ContentLanguage = m_objRI.DefaultContentLanguage
        Return True
    End Function

    ''' <summary>A concrete language for a row: "all" (-1) and "none" (0) become the default language.</summary>
    Protected Function GetValidLanguage(ByVal LanguageId As Integer) As Integer
        ' For example, -1 and 0 both give DefaultContentLanguage, while 5 stays 5.
        If LanguageId = EkConstants.ALL_CONTENT_LANGUAGES OrElse LanguageId = EkConstants.CONTENT_LANGUAGES_UNDEFINED Then
            Return m_objRI.DefaultContentLanguage
        End If
        Return LanguageId
    End Function

#End Region

#Region "Library settings"

    ''' <summary>
    ''' ImageExtensions, ImageDirectory and RelativeImages from the images row of libtype,
    ''' FileExtensions, FileDirectory and RelativeFiles from the files row.
    ''' </summary>
    Public Function GetLibrarySettingsv2_0() As Collection
        ' Each libtype row adds three keys named by its id: row 1 adds ImageExtensions,
        ' ImageDirectory and RelativeImages, and any other returned id uses the File prefix. When
        ' a row is missing, its keys are absent, and UpdateLibrarySettingsv2_0, which reads all
        ' six keys, throws on that Collection.
        Dim settings As New Collection
        Using conn As New SqlConnection(m_objRI.ConnectionString), command As SqlCommand = NewCommand(conn, "SELECT libtype_id, extensions, directory, make_relative FROM libtype WHERE libtype_id IN (@images, @files)", "@images", LIB_TYPE_IMAGES, "@files", LIB_TYPE_FILES)
            conn.Open()
            Using dr As SqlDataReader = command.ExecuteReader()
                While dr.Read()
                    ' The suffix is built as "Relative" & prefix & "s", which gives the keys
                    ' RelativeImages and RelativeFiles.
                    Dim prefix As String = If(CInt(dr("libtype_id")) = LIB_TYPE_IMAGES, "Image", "File")
                    settings.Add(EkFunctions.ReadDbString(dr("extensions")), prefix & "Extensions")
                    settings.Add(EkFunctions.ReadDbString(dr("directory")), prefix & "Directory")
                    settings.Add(EkFunctions.ReadDbLong(dr("make_relative")), "Relative" & prefix & "s")
                End While
            End Using
        End Using
        Return settings
    End Function

    Public Function UpdateLibrarySettingsv2_0(ByVal Settings As Collection) As Boolean
        Const sql As String = "UPDATE libtype SET extensions = @extensions, directory = @directory, make_relative = @make_relative WHERE libtype_id = @libtype_id"
        ' The two updates run on separate connections. If the files update throws, the images
        ' update has already been written. The function gives True whatever row counts the updates
        ' return.
        ExecLibrarySql(sql, "@extensions", CStr(Settings("ImageExtensions")), "@directory", CStr(Settings("ImageDirectory")), "@make_relative", CLng(Settings("RelativeImages")), "@libtype_id", LIB_TYPE_IMAGES)
        ExecLibrarySql(sql, "@extensions", CStr(Settings("FileExtensions")), "@directory", CStr(Settings("FileDirectory")), "@make_relative", CLng(Settings("RelativeFiles")), "@libtype_id", LIB_TYPE_FILES)
        Return True
    End Function

    ''' <summary>One row a library type: LibraryTypeID, LibraryTypeName, LibraryExtensions, RelativeDirectories.</summary>
    Public Function GetLibraryTypes(ByVal OrderBy As String) As Collection
        ' A column name cannot be passed as a parameter, so OrderBy is mapped onto one of two
        ' fixed column names. For example, " Name " is trimmed and lowered to "name" and orders by
        ' lib_type, while Nothing, "" or anything unknown orders by libtype_id.
        Dim orderColumn As String
        Select Case LCase(Trim(If(OrderBy, "")))
            Case "librarytypename", "lib_type", "name"
                orderColumn = "lib_type"
            Case Else
                orderColumn = "libtype_id"
        End Select
        Return ReadLibraryRows(Function(dr)
                                   Dim row As New Collection
                                   row.Add(CLng(dr("libtype_id")), "LibraryTypeID")
                                   row.Add(EkFunctions.ReadDbString(dr("lib_type")), "LibraryTypeName")
                                   row.Add(EkFunctions.ReadDbString(dr("extensions")), "LibraryExtensions")
                                   row.Add(EkFunctions.ReadDbLong(dr("make_relative")), "RelativeDirectories")
                                   Return row
                               End Function, "SELECT libtype_id, lib_type, extensions, make_relative FROM libtype ORDER BY " & orderColumn)
    End Function

    ''' <summary>How many library items of each type a folder holds: the count under each type's name (e.g. "images").</summary>
    Public Function GetLibraryTypeCount(ByVal FolderId As Long) As Collection
        Dim counts As New Collection
        ' Each grouped row becomes one entry keyed by the type name, holding the count. For
        ' example, three image items and one file item give counts("images") = 3 and
        ' counts("files") = 1. A type with no items in the folder has no key, and VB Collection
        ' key lookups ignore case.
        For Each row As Collection In ReadLibraryRows(Function(dr) New Collection From {{EkFunctions.ReadDbString(dr("lib_type")), "Type"}, {EkFunctions.ReadDbLong(dr("item_count")), "Count"}}, "SELECT t.lib_type, COUNT(*) AS item_count FROM library l INNER JOIN libtype t ON t.libtype_id = l.libtype_id WHERE l.parent_id = @parent_id GROUP BY t.lib_type", "@parent_id", FolderId)
            counts.Add(row("Count"), CStr(row("Type")))
        Next
        Return counts
    End Function

#End Region

#Region "File-system library folders"

    ''' <summary>
    ''' folder_id and libtype_id are read with CLng directly, so both must be non-null. The other
    ''' columns go through the EkFunctions helpers, and the column names must match
    ''' FileSysFolderSelect.
    ''' </summary>
    Private Shared Function ReadFileSysFolder(ByVal dr As IDataRecord) As Collection
        Dim row As New Collection
        row.Add(CLng(dr("folder_id")), "FolderID")
        row.Add(EkFunctions.ReadDbLong(dr("parent_id")), "ParentID")
        row.Add(EkFunctions.ReadDbString(dr("folder_name")), "FolderName")
        row.Add(EkFunctions.ReadDbString(dr("cms_folder_name")), "CmsFolderName")
        row.Add(EkFunctions.ReadDbString(dr("sub_folder")), "SubFolder")
        row.Add(EkFunctions.ReadDbString(dr("inherit_list")), "InheritList")
        row.Add(CLng(dr("libtype_id")), "LibTypeID")
        row.Add(EkFunctions.ReadDbString(dr("extensions")), "LibExtensions")
        Return row
    End Function

    Private Const FileSysFolderSelect As String = "SELECT folder_id, parent_id, folder_name, cms_folder_name, sub_folder, inherit_list, libtype_id, extensions FROM library_folder_tbl "

    ''' <summary>The folder's entry of one library type (1 images, 2 files), or an empty Collection.</summary>
    Public Function GetFileSysLibFolder(ByVal FolderID As Long, ByVal LibTypeID As Long) As Collection
        ' An entry is identified by the pair of folder and library type, so one folder can hold
        ' one row per type.
        Return ReadLibraryRow(AddressOf ReadFileSysFolder, FileSysFolderSelect & "WHERE folder_id = @folder_id AND libtype_id = @libtype_id", "@folder_id", FolderID, "@libtype_id", LibTypeID)
    End Function

    Public Function GetAllFileSysLibByType(ByVal LibTypeID As Long) As Collection
        Return ReadLibraryRows(AddressOf ReadFileSysFolder, FileSysFolderSelect & "WHERE libtype_id = @libtype_id ORDER BY folder_id", "@libtype_id", LibTypeID)
    End Function

    ''' <summary>The CMS folder whose file-system folder is pathName, or 0.</summary>
    Public Function GetSysFolderIDFromName(ByVal pathName As String) As Long
        ' When several entries share the sub_folder, for instance the images and files entries of
        ' one folder, ORDER BY folder_id makes the lowest folder id win. No match gives Nothing to
        ' ReadDbLong.
        Return EkFunctions.ReadDbLong(ExecLibraryScalar("SELECT TOP 1 folder_id FROM library_folder_tbl WHERE sub_folder = @sub_folder ORDER BY folder_id", "@sub_folder", pathName))
    End Function

    ''' <summary>Adds the entry; gives False (no error), as the callers read it.</summary>
    Public Function AddFileSysLibFolder(ByVal FolderInfo As Collection) As Boolean
        ' Every key except LibExtensions must be present, because a missing key throws on lookup.
        ' A missing LibExtensions is written as "".
        ExecLibrarySql("INSERT INTO library_folder_tbl (folder_id, parent_id, folder_name, cms_folder_name, sub_folder, inherit_list, libtype_id, extensions) VALUES (@folder_id, @parent_id, @folder_name, @cms_folder_name, @sub_folder, @inherit_list, @libtype_id, @extensions)",
                       "@folder_id", CLng(FolderInfo("FolderID")), "@parent_id", CLng(FolderInfo("ParentID")), "@folder_name", CStr(FolderInfo("FolderName")),
                       "@cms_folder_name", CStr(FolderInfo("CmsFolderName")), "@sub_folder", CStr(FolderInfo("SubFolder")), "@inherit_list", CStr(FolderInfo("InheritList")),
                       "@libtype_id", CLng(FolderInfo("LibTypeID")), "@extensions", If(EkFunctions.DoesKeyExist(FolderInfo, "LibExtensions"), CStr(FolderInfo("LibExtensions")), ""))
        Return False
    End Function

    ''' <summary>Writes back an entry read by GetFileSysLibFolder; gives True when it was found.</summary>
    Public Function updateFileSysLibFolder(ByVal FolderInfo As Collection) As Boolean
        ' The folder and type pair is used only to find the row and cannot be changed here. Unlike
        ' AddFileSysLibFolder, LibExtensions is required, so a Collection read by
        ' GetFileSysLibFolder always has every key this needs.
        Return ExecLibrarySql("UPDATE library_folder_tbl SET parent_id = @parent_id, folder_name = @folder_name, cms_folder_name = @cms_folder_name, sub_folder = @sub_folder, inherit_list = @inherit_list, extensions = @extensions WHERE folder_id = @folder_id AND libtype_id = @libtype_id",
                              "@parent_id", CLng(FolderInfo("ParentID")), "@folder_name", CStr(FolderInfo("FolderName")), "@cms_folder_name", CStr(FolderInfo("CmsFolderName")),
                              "@sub_folder", CStr(FolderInfo("SubFolder")), "@inherit_list", CStr(FolderInfo("InheritList")), "@extensions", CStr(FolderInfo("LibExtensions")),
                              "@folder_id", CLng(FolderInfo("FolderID")), "@libtype_id", CLng(FolderInfo("LibTypeID"))) > 0
    End Function

    Public Function DeleteFileSysFolderItem(ByVal FolderID As Long, ByVal LibTypeID As Long) As Boolean
        ' Only the entry of the given type is removed, so the same folder's entry of the other
        ' type stays.
        ExecLibrarySql("DELETE FROM library_folder_tbl WHERE folder_id = @folder_id AND libtype_id = @libtype_id", "@folder_id", FolderID, "@libtype_id", LibTypeID)
        Return False
    End Function

#End Region

#Region "Load-balance paths"

    ''' <summary>
    ''' LibTypeID is read as Integer here but as Long in ReadFileSysFolder. MakeRelative is also an
    ''' Integer, which MakeRelativeValue keeps to 0 or 1 on write.
    ''' </summary>
    Private Shared Function ReadLBPath(ByVal dr As IDataRecord) As Collection
        Dim row As New Collection
        row.Add(CLng(dr("loadbalance_id")), "LoadBalanceID")
        row.Add(EkFunctions.ReadDbString(dr("loadbalance_path")), "LoadBalancePath")
        row.Add(CInt(dr("libtype_id")), "LibTypeID")
        row.Add(EkFunctions.ReadDbString(dr("lib_type")), "LibType")
        row.Add(CInt(EkFunctions.ReadDbLong(dr("make_relative"))), "MakeRelative")
        Return row
    End Function

    ''' <summary>
    ''' The inner join with libtype supplies the type name, so paths whose libtype row is missing
    ''' are never listed.
    ''' </summary>
    Private Const LBPathSelect As String = "SELECT b.loadbalance_id, b.loadbalance_path, b.libtype_id, t.lib_type, b.make_relative FROM loadbalance_tbl b INNER JOIN libtype t ON t.libtype_id = b.libtype_id "

    ''' <summary>The paths of one library type, named ("images", "files") or by id.</summary>
    Public Function GetAllLBPaths(ByVal LBType As Object) As Collection
        ' IsNumeric also accepts numeric strings. For example, "2" filters by libtype_id = 2,
        ' while "images" filters by lib_type.
        If IsNumeric(LBType) Then
            Return ReadLibraryRows(AddressOf ReadLBPath, LBPathSelect & "WHERE b.libtype_id = @libtype_id ORDER BY b.loadbalance_id", "@libtype_id", CLng(LBType))
        End If
        Return ReadLibraryRows(AddressOf ReadLBPath, LBPathSelect & "WHERE t.lib_type = @lib_type ORDER BY b.loadbalance_id", "@lib_type", CStr(LBType))
    End Function

    Public Function GetLBPathByID(ByVal LbID As Long) As Collection
        Return ReadLibraryRow(AddressOf ReadLBPath, LBPathSelect & "WHERE b.loadbalance_id = @loadbalance_id", "@loadbalance_id", LbID)
    End Function

    ''' <summary>Adds a path for the named library type; gives False (no error).</summary>
    Public Function AddLBPath(ByVal LBType As String, ByVal PathInfo As Collection) As Boolean
        ' The id is taken from GetTableMaxID before the insert. The INSERT ... SELECT from libtype
        ' writes one row for each libtype row whose lib_type equals LBType, and nothing, with no
        ' error, when no type has that name.
        Dim id As Long = GetTableMaxID("loadbalance_tbl")
        ExecLibrarySql("INSERT INTO loadbalance_tbl (loadbalance_id, loadbalance_path, libtype_id, make_relative) SELECT @loadbalance_id, @loadbalance_path, libtype_id, @make_relative FROM libtype WHERE lib_type = @lib_type",
                       "@loadbalance_id", id, "@loadbalance_path", CStr(PathInfo("LoadBalancePath")), "@make_relative", MakeRelativeValue(PathInfo("MakeRelative")), "@lib_type", LBType)
        Return False
    End Function

    Public Function UpdateLBPathByID(ByVal LbID As Long, ByVal PathInfo As Collection) As Boolean
        ' Only the path and the relative flag change. The row keeps its library type, and
        ' MakeRelative goes through the same 0 or 1 mapping as in AddLBPath.
        ExecLibrarySql("UPDATE loadbalance_tbl SET loadbalance_path = @loadbalance_path, make_relative = @make_relative WHERE loadbalance_id = @loadbalance_id",
                       "@loadbalance_path", CStr(PathInfo("LoadBalancePath")), "@make_relative", MakeRelativeValue(PathInfo("MakeRelative")), "@loadbalance_id", LbID)
        Return False
    End Function

    Public Function DeleteLBItemByID(ByVal LbID As Long) As Boolean
        ' The row count is not checked, so deleting an id that does not exist passes silently.
        ExecLibrarySql("DELETE FROM loadbalance_tbl WHERE loadbalance_id = @loadbalance_id", "@loadbalance_id", LbID)
        Return False
    End Function

    ''' <summary>"true"/"on" or a non-zero number is 1; anything else 0.</summary>
    Private Shared Function MakeRelativeValue(ByVal value As Object) As Integer
        ' For example, 5 gives 1 and "0" gives 0, since IsNumeric accepts numeric strings. "On" is
        ' lowered to "on" and gives 1, "yes" gives 0, and Nothing becomes "" through
        ' Convert.ToString and gives 0.
        If IsNumeric(value) Then
            Return If(CLng(value) <> 0, 1, 0)
        End If
        Dim text As String = LCase(Convert.ToString(value))
        Return If(text = "true" OrElse text = "on", 1, 0)
    End Function

#End Region

#Region "Library items"

    ''' <summary>
    ''' One library row as the library API reads it: LibraryID, ParentID (also FolderID),
    ''' LibraryTypeID, LibraryType, LibraryTitle, LibraryFilename, ContentID, ContentLanguage,
    ''' ContentType, UserID, Relative, EditorFname, EditorLname, DateCreated, LastEditDate,
    ''' PrivateContent (IsPrivate) and ProductionDomain.
    ''' </summary>
    Protected Shared Function ReadLibraryItem(ByVal dr As IDataRecord) As Collection
        ' ParentID and FolderID both start from parent_id, and GetLibraryItemByIDv4_5 may replace
        ' FolderID. Relative is a Boolean built from the type's make_relative. The dates are kept
        ' as strings.
        Dim row As New Collection
        row.Add(CLng(dr("lib_id")), "LibraryID")
        row.Add(EkFunctions.ReadDbLong(dr("parent_id")), "ParentID")
        row.Add(EkFunctions.ReadDbLong(dr("parent_id")), "FolderID")
        row.Add(CLng(dr("libtype_id")), "LibraryTypeID")
        row.Add(EkFunctions.ReadDbString(dr("lib_type")), "LibraryType")
        row.Add(EkFunctions.ReadDbString(dr("lib_title")), "LibraryTitle")
        row.Add(EkFunctions.ReadDbString(dr("filename")), "LibraryFilename")
        ' ContentID is kept as a String and is "" when the item has no content link.
        ' GetLibraryItemByIDv4_5 tests for "" before converting it.
        row.Add(If(IsDBNull(dr("content_id")), "", CStr(dr("content_id"))), "ContentID")
        row.Add(EkFunctions.ReadDbLong(dr("content_language")), "ContentLanguage")
        row.Add(EkFunctions.ReadDbLong(dr("content_type")), "ContentType")
        row.Add(EkFunctions.ReadDbLong(dr("user_id")), "UserID")
        row.Add(EkFunctions.ReadDbLong(dr("make_relative")) <> 0, "Relative")
        row.Add(EkFunctions.ReadDbString(dr("last_edit_fname")), "EditorFname")
        row.Add(EkFunctions.ReadDbString(dr("last_edit_lname")), "EditorLname")
        row.Add(EkFunctions.ReadDbString(dr("date_created")), "DateCreated")
        row.Add(EkFunctions.ReadDbString(dr("last_edit_date")), "LastEditDate")
        ' The private flag is read once and stored twice, as a Boolean under PrivateContent and as
        ' the raw Long under IsPrivate.
        Dim isPrivate As Long = EkFunctions.ReadDbLong(dr("private_content"))
        row.Add(isPrivate <> 0, "PrivateContent")
        row.Add(isPrivate, "IsPrivate")
        row.Add(EkFunctions.ReadDbString(dr("productionhost_domain_name")), "ProductionDomain")
        Return row
    End Function

    ''' <summary>The item of LibObj's LibraryID (in its ParentID folder when one is given), or an empty Collection.</summary>
    Public Function GetLibraryItemByIDv2_0(ByVal LibObj As Collection) As Collection
        ' A ParentID of 0, or no ParentID key, means any folder: the SQL pattern (@x = 0 OR col =
        ' @x) makes the filter optional without changing the statement. In the same way, a request
        ' language of -1 matches any language, and items with a NULL language match every request
        ' language.
        Dim parentId As Long = 0
        If EkFunctions.DoesKeyExist(LibObj, "ParentID") Then parentId = CLng(LibObj("ParentID"))
        Return ReadLibraryRow(AddressOf ReadLibraryItem, LibraryItemSelect & "WHERE l.lib_id = @lib_id AND (@parent_id = 0 OR l.parent_id = @parent_id) AND (@content_language = -1 OR l.content_language = @content_language OR l.content_language IS NULL)",
                              "@lib_id", CLng(LibObj("LibraryID")), "@parent_id", parentId, "@content_language", m_objRI.ContentLanguage)
    End Function

    ''' <summary>
    ''' The item found by ContentID, LibraryUrl (its file name) or LibraryID, in languageId (-9999:
    ''' the request's language). With OnlyPrimaryQuicklink only the quicklink (type 4) of the
    ''' content is taken. Extended mode adds the content's folder as FolderID.
    ''' </summary>
    Public Function GetLibraryItemByIDv4_5(ByVal LibObj As Collection, ByVal bExtMode As Boolean, ByVal languageId As Integer, ByVal OnlyPrimaryQuicklink As Boolean) As Collection
        ' -9999 is the marker for "use the request's language". Other values, including -1 for any
        ' language, go to the query unchanged.
        If languageId = -9999 Then languageId = m_objRI.ContentLanguage
        Dim where As String
        Dim key As String
        Dim value As Object
        ' Only one key is used, in this order: ContentID, then LibraryUrl, then LibraryID. When
        ' neither of the first two is present, LibraryID must be, because a missing key throws.
        If EkFunctions.DoesKeyExist(LibObj, "ContentID") Then
            where = "l.content_id = @key"
            key = "@key" : value = CLng(LibObj("ContentID"))
            ' The type-4 filter is added only in the ContentID branch, so OnlyPrimaryQuicklink has
            ' no effect on lookups by file name or id.
            If OnlyPrimaryQuicklink Then where &= " AND l.libtype_id = 4"
        ElseIf EkFunctions.DoesKeyExist(LibObj, "LibraryUrl") Then
            where = "l.filename = @key"
            key = "@key" : value = CStr(LibObj("LibraryUrl"))
        Else
            where = "l.lib_id = @key"
            key = "@key" : value = CLng(LibObj("LibraryID"))
        End If
        ' When several rows match, for instance several items of one content, ORDER BY libtype_id,
        ' lib_id makes ReadLibraryRow return the one with the lowest type id, then the lowest item
        ' id.
        Dim item As Collection = ReadLibraryRow(AddressOf ReadLibraryItem, LibraryItemSelect & "WHERE " & where & " AND (@content_language = -1 OR l.content_language = @content_language OR l.content_language IS NULL) ORDER BY l.libtype_id, l.lib_id",
                                                key, value, "@content_language", languageId)
        ' Extended mode replaces FolderID with the content's own folder, using the item's
        ' ContentLanguage. If the content row is missing or its folder is NULL, FolderID keeps the
        ' library parent_id.
        If bExtMode AndAlso item.Count > 0 AndAlso item("ContentID") <> "" Then
            Dim folderId As Object = ExecLibraryScalar("SELECT folder_id FROM content WHERE content_id = @content_id AND content_language = @content_language", "@content_id", CLng(item("ContentID")), "@content_language", CLng(item("ContentLanguage")))
            If folderId IsNot Nothing AndAlso Not IsDBNull(folderId) Then
                ' A VB Collection has no replace, so the key is removed and added again. That
                ' moves FolderID to the end, which matters only to callers using index access.
                item.Remove("FolderID")
                item.Add(CLng(folderId), "FolderID")
            End If
        End If
        Return item
    End Function

    ''' <summary>The item titled LibraryTitle of LibraryType in ParentID, or an empty Collection.</summary>
    Public Function GetChildLibraryItemByTitlev2_0(ByVal Title As String, ByVal ParentFolderId As Long, ByVal LibraryType As String, Optional ByVal contentType As Integer = -1) As Collection
        ' LibraryType is lowered, as in AddLibraryItemv2_0. A contentType of -1 means no filter.
        ' With any other value, items without content never match, because c.content_type is NULL
        ' for them.
        Return ReadLibraryRow(AddressOf ReadLibraryItem, LibraryItemSelect & "WHERE l.lib_title = @lib_title AND l.parent_id = @parent_id AND t.lib_type = @lib_type AND (@content_language = -1 OR l.content_language = @content_language OR l.content_language IS NULL) AND (@content_type = -1 OR c.content_type = @content_type)",
                              "@lib_title", Title, "@parent_id", ParentFolderId, "@lib_type", LCase(LibraryType), "@content_language", m_objRI.ContentLanguage, "@content_type", contentType)
    End Function

    Public Function GetChildLibraryItemByTitlev2_0(ByVal LibObj As Collection, Optional ByVal CallerId As Long = 0, Optional ByVal contentType As Integer = -1) As Collection
        ' This reads LibraryTitle, ParentID and LibraryType from LibObj, and all three keys must
        ' be present.
        Return GetChildLibraryItemByTitlev2_0(CStr(LibObj("LibraryTitle")), CLng(LibObj("ParentID")), CStr(LibObj("LibraryType")), contentType)
    End Function

    ''' <summary>
    ''' Adds the item LibObj describes (the keys the library API fills: ParentID, LibraryType,
    ''' LibraryTitle, LibraryFilename, ContentID, ContentLanguage, UserID, EditorFname,
    ''' EditorLname). Gives True once the row is written.
    ''' </summary>
    Public Function AddLibraryItemv2_0(ByVal LibObj As Collection, Optional ByVal CallerId As Long = 0, Optional ByVal contentType As Integer = -1) As Boolean
        ' The new lib_id comes from GetTableMaxID before the insert. A ContentID that is absent,
        ' "" or 0 leaves contentId as Nothing, which NewCommand writes as NULL.
        Dim libraryId As Long = GetTableMaxID("library")
        Dim contentId As Object = Nothing
        ' The order of the AndAlso tests matters: the empty-string test runs first, so "" never
        ' reaches CLng, where it would throw.
        If EkFunctions.DoesKeyExist(LibObj, "ContentID") AndAlso Convert.ToString(LibObj("ContentID")) <> "" AndAlso CLng(LibObj("ContentID")) <> 0 Then
            contentId = CLng(LibObj("ContentID"))
        End If
        Dim language As Integer = m_objRI.ContentLanguage
        ' Without a ContentLanguage key the request language is used. GetValidLanguage then turns
        ' -1 or 0 into the default, so a row is never stored with the "all" or "none" language.
        If EkFunctions.DoesKeyExist(LibObj, "ContentLanguage") Then language = CInt(LibObj("ContentLanguage"))
        ' INSERT ... SELECT from libtype resolves the type name to its id on the server. An
        ' unknown LibraryType inserts nothing, so rows is 0 and the result is False. Both dates
        ' are stamped with the server's UTC time.
        Dim rows As Integer = ExecLibrarySql("INSERT INTO library (lib_id, libtype_id, lib_title, filename, content_id, content_language, parent_id, user_id, last_edit_fname, last_edit_lname, date_created, last_edit_date) " &
                       "SELECT @lib_id, libtype_id, @lib_title, @filename, @content_id, @content_language, @parent_id, @user_id, @last_edit_fname, @last_edit_lname, GETUTCDATE(), GETUTCDATE() FROM libtype WHERE lib_type = @lib_type",
                       "@lib_id", libraryId, "@lib_title", CStr(LibObj("LibraryTitle")), "@filename", CStr(LibObj("LibraryFilename")), "@content_id", contentId,
                       "@content_language", GetValidLanguage(language), "@parent_id", CLng(LibObj("ParentID")), "@user_id", EkFunctions.ReadDbLong(LibObj("UserID")),
                       "@last_edit_fname", ValueOrEmpty(LibObj, "EditorFname"), "@last_edit_lname", ValueOrEmpty(LibObj, "EditorLname"), "@lib_type", LCase(CStr(LibObj("LibraryType"))))
        Return rows > 0
    End Function

    ''' <summary>Writes title, file name, content link and editor of LibObj's LibraryID; True when found.</summary>
    Public Function UpdateLibraryItemByIDv2_0(ByVal LibObj As Collection) As Boolean
        ' This uses the same ContentID rule as AddLibraryItemv2_0, so 0, "" or no key clears the
        ' content link. Without a UserID key the request's user is written. The type and language
        ' of the row are not changed.
        Dim contentId As Object = Nothing
        If EkFunctions.DoesKeyExist(LibObj, "ContentID") AndAlso Convert.ToString(LibObj("ContentID")) <> "" AndAlso CLng(LibObj("ContentID")) <> 0 Then
            contentId = CLng(LibObj("ContentID"))
        End If
        Return ExecLibrarySql("UPDATE library SET lib_title = @lib_title, filename = @filename, content_id = @content_id, parent_id = @parent_id, user_id = @user_id, last_edit_fname = @last_edit_fname, last_edit_lname = @last_edit_lname, last_edit_date = GETUTCDATE() WHERE lib_id = @lib_id",
                              "@lib_title", CStr(LibObj("LibraryTitle")), "@filename", CStr(LibObj("LibraryFilename")), "@content_id", contentId, "@parent_id", CLng(LibObj("ParentID")),
                              "@user_id", EkFunctions.ReadDbLong(If(EkFunctions.DoesKeyExist(LibObj, "UserID"), LibObj("UserID"), m_objRI.UserId)),
                              "@last_edit_fname", ValueOrEmpty(LibObj, "EditorFname"), "@last_edit_lname", ValueOrEmpty(LibObj, "EditorLname"), "@lib_id", CLng(LibObj("LibraryID"))) > 0
    End Function

    ''' <summary>Deletes the item (in ParentID when one is given); True when a row went.</summary>
    Public Function DeleteLibraryItemByIDv2_0(ByVal LibraryID As Long, Optional ByVal ParentID As Long = 0) As Boolean
        ' A ParentID of 0 deletes by id in any folder.
        Return ExecLibrarySql("DELETE FROM library WHERE lib_id = @lib_id AND (@parent_id = 0 OR parent_id = @parent_id)", "@lib_id", LibraryID, "@parent_id", ParentID) > 0
    End Function

    ''' <summary>Each library item of the content: Collections keyed "ID".</summary>
    Protected Function GetLibraryIdsByContentID(ByVal ContentID As Long) As Collection
        ' This lists every item linked to the content, in any language and of any type.
        Return ReadLibraryRows(Function(dr)
                                   Dim row As New Collection
                                   row.Add(CLng(dr("lib_id")), "ID")
                                   Return row
                               End Function, "SELECT lib_id FROM library WHERE content_id = @content_id", "@content_id", ContentID)
    End Function

    ''' <summary>An image asset moved to another folder leaves its old image-library entry behind; this removes it.</summary>
    Public Sub DeleteImageAssetLibEntryOnMove(ByVal contentId As Long, ByVal FileLink As String)
        ' The image entry whose filename equals FileLink is kept, and the content's other image
        ' entries go. For example, with a.png and b.png and FileLink b.png, a.png is deleted. Rows
        ' with a NULL filename never satisfy <> and are kept.
        ExecLibrarySql("DELETE FROM library WHERE content_id = @content_id AND libtype_id = @libtype_id AND filename <> @filename", "@content_id", contentId, "@libtype_id", LIB_TYPE_IMAGES, "@filename", If(FileLink, ""))
    End Sub

    Public Function GetLibraryTitleByPathFileName(ByVal PathFileName As String, Optional ByVal SelectContentLanguage As Integer = 0) As String
        ' A SelectContentLanguage of 0 matches any language. When several rows match, the lowest
        ' lib_id wins, and no match gives Nothing to ReadDbString.
        Return EkFunctions.ReadDbString(ExecLibraryScalar("SELECT TOP 1 lib_title FROM library WHERE filename = @filename AND (@content_language = 0 OR content_language = @content_language) ORDER BY lib_id", "@filename", PathFileName, "@content_language", SelectContentLanguage))
    End Function

    ''' <summary>
    ''' ContentId is passed ByRef but is only read here.
    ''' </summary>
    Public Function GetLibraryTitleByContentID(ByRef ContentId As Long, Optional ByVal SelectContentLanguage As Integer = 0) As String
        Return EkFunctions.ReadDbString(ExecLibraryScalar("SELECT TOP 1 lib_title FROM library WHERE content_id = @content_id AND (@content_language = 0 OR content_language = @content_language) ORDER BY lib_id", "@content_id", ContentId, "@content_language", SelectContentLanguage))
    End Function

    Public Function GetLibraryIdByPathFileName(ByVal PathFileName As String, Optional ByVal SelectContentLanguage As Integer = 0) As String
        ' The id is returned as a String through ReadDbString, using the same language and
        ' ordering rules as GetLibraryTitleByPathFileName.
        Return EkFunctions.ReadDbString(ExecLibraryScalar("SELECT TOP 1 lib_id FROM library WHERE filename = @filename AND (@content_language = 0 OR content_language = @content_language) ORDER BY lib_id", "@filename", PathFileName, "@content_language", SelectContentLanguage))
    End Function

    ''' <summary>The image editor saved OldFilename under NewFilename: the image entries follow it.</summary>
    Public Sub AddAssetForImageTool(ByVal OldFilename As String, ByVal NewFilename As String)
        ' Every image row with the old name is renamed, whatever its content or language. Rows of
        ' other library types with the same filename are left alone.
        ExecLibrarySql("UPDATE library SET filename = @new_filename, last_edit_date = GETUTCDATE() WHERE filename = @old_filename AND libtype_id = @libtype_id", "@new_filename", NewFilename, "@old_filename", OldFilename, "@libtype_id", LIB_TYPE_IMAGES)
    End Sub

    Public Sub DeleteAssetForImageTool(ByVal Filename As String)
        ' This removes every image row with that filename, across all contents and languages.
        ExecLibrarySql("DELETE FROM library WHERE filename = @filename AND libtype_id = @libtype_id", "@filename", Filename, "@libtype_id", LIB_TYPE_IMAGES)
    End Sub

    ''' <summary>
    ''' A missing key gives "", and a present value is converted and trimmed, so Nothing also ends
    ''' up as "".
    ''' </summary>
    Protected Shared Function ValueOrEmpty(ByVal values As Collection, ByVal key As String) As String
        If EkFunctions.DoesKeyExist(values, key) Then
            Return Trim(Convert.ToString(values(key)))
        End If
        Return ""
    End Function

#End Region

#Region "Content"

    Public Function ContentExists(ByVal ContentId As Long, ByVal LanguageId As Integer) As Boolean
        ' Here a LanguageId of -1 matches any language, unlike the 0 used by the library title
        ' lookups.
        Return EkFunctions.ReadDbLong(ExecLibraryScalar("SELECT COUNT(*) FROM content WHERE content_id = @content_id AND (@content_language = -1 OR content_language = @content_language)", "@content_id", ContentId, "@content_language", LanguageId)) > 0
    End Function

    Public Function GetContentType(ByVal ContentId As Long, ByVal LanguageId As Integer) As Integer
        ' With a LanguageId of -1 and several language rows, there is no ORDER BY, so which row's
        ' type is returned is left to the server.
        Return CInt(EkFunctions.ReadDbLong(ExecLibraryScalar("SELECT TOP 1 content_type FROM content WHERE content_id = @content_id AND (@content_language = -1 OR content_language = @content_language)", "@content_id", ContentId, "@content_language", LanguageId)))
    End Function

    Public Function GetContentSubType(ByVal ContentId As Long, ByVal LanguageId As Integer) As Integer
        Return CInt(EkFunctions.ReadDbLong(ExecLibraryScalar("SELECT TOP 1 content_subtype FROM content WHERE content_id = @content_id AND (@content_language = -1 OR content_language = @content_language)", "@content_id", ContentId, "@content_language", LanguageId)))
    End Function

    Public Function GetAssetIDForContentID(ByVal ContentId As Long, ByVal LanguageId As Integer) As String
        ' This lookup has no wildcard: the language must match exactly.
        Return EkFunctions.ReadDbString(ExecLibraryScalar("SELECT asset_id FROM content WHERE content_id = @content_id AND content_language = @content_language", "@content_id", ContentId, "@content_language", LanguageId))
    End Function

    ''' <summary>
    ''' Copies the asset columns of a content row (asset_id, asset_version and, where the query
    ''' has it, asset_filename) into AssetID, AssetVersion and AssetFilename. IsAsset tells
    ''' whether the row has an asset.
    ''' </summary>
    Protected Sub ReadAssetFields(ByVal dr As IDataRecord, ByVal values As Collection, ByRef IsAsset As Boolean)
        ' SetKey replaces keys that are already present, so values may come in filled.
        ' AssetFilename is written only when the query selected asset_filename, and otherwise any
        ' earlier value stays.
        Dim assetId As String = ""
        Dim assetVersion As String = ""
        ReadAssetFields(dr, assetId, assetVersion, IsAsset)
        SetKey(values, "AssetID", assetId)
        SetKey(values, "AssetVersion", assetVersion)
        If HasColumn(dr, "asset_filename") Then
            SetKey(values, "AssetFilename", EkFunctions.ReadDbString(dr("asset_filename")))
        End If
    End Sub

    ''' <summary>
    ''' This is the same as the overload above, for callers that do not need IsAsset.
    ''' </summary>
    Protected Sub ReadAssetFields(ByVal dr As IDataRecord, ByVal values As Collection)
        Dim isAsset As Boolean
        ReadAssetFields(dr, values, isAsset)
    End Sub

    ''' <summary>
    ''' This mirrors the Collection overload. FileName is left as it was when the record has no
    ''' asset_filename column.
    ''' </summary>
    Protected Sub ReadAssetFields(ByVal dr As IDataRecord, ByVal asset As AssetData, ByRef IsAsset As Boolean)
        Dim assetId As String = ""
        Dim assetVersion As String = ""
        ReadAssetFields(dr, assetId, assetVersion, IsAsset)
        asset.Id = assetId
        asset.Version = assetVersion
        If HasColumn(dr, "asset_filename") Then
            asset.FileName = EkFunctions.ReadDbString(dr("asset_filename"))
        End If
    End Sub

    ''' <summary>
    ''' The other overloads call this one. Missing columns leave the values "", and IsAsset depends
    ''' only on asset_id being non-empty, so a version without an id still gives False.
    ''' </summary>
    Protected Sub ReadAssetFields(ByVal dr As IDataRecord, ByRef AssetId As String, ByRef AssetVersion As String, ByRef IsAsset As Boolean)
        AssetId = ""
        AssetVersion = ""
        If HasColumn(dr, "asset_id") Then AssetId = EkFunctions.ReadDbString(dr("asset_id"))
        If HasColumn(dr, "asset_version") Then AssetVersion = EkFunctions.ReadDbString(dr("asset_version"))
        IsAsset = (AssetId.Length > 0)
    End Sub

    ''' <summary>
    ''' Collection.Add throws on a key that already exists, so the old entry is removed first. The
    ''' key then moves to the end of the Collection.
    ''' </summary>
    Private Shared Sub SetKey(ByVal values As Collection, ByVal key As String, ByVal value As Object)
        If values.Contains(key) Then
            values.Remove(key)
        End If
        values.Add(value, key)
    End Sub

#End Region

End Class
