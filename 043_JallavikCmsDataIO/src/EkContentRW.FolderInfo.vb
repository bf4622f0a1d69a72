' Reads folder settings from the database into string-keyed VB Collection objects, whose key names
' are what callers read back. The main folder lookup runs a stored procedure for one row and maps
' its columns to named entries. It then runs further queries for the XML configuration, the
' inherited approval method, the sitemap path, taxonomy and flag definitions, and reads two output
' parameters once the reader is closed. The preapproval lookup climbs from a folder through its
' parents until a preapproval row is found. The report lists every preapproval row in an order
' picked from a fixed set. The hidden-flag and template lookups are single queries.
Imports System.Xml
Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports System.Data.Common
Imports System.Data.SqlClient
Imports Jallavik.Cms.Common
Imports System.Web
Imports Jallavik.Cms.DataIO.LicenseManager
Imports Jallavik.Cms.ContentAPI
Imports Jallavik.ASM.AssetConfig
Imports Jallavik.Cms.API
Imports Jallavik.Cms.Framework.Content
Imports Jallavik.Cms.Framework.Settings.Workarea
Imports Jallavik.Cms.Interfaces.Context
Imports Jallavik.Cms.Settings
Imports Jallavik.Cms.Workarea
Imports TellaraFilter = Jallavik.Cms.ContentAPI.SearchOptimaEnums.Filter
Imports TellaraSearch = Jallavik.Cms.ContentAPI.SearchOptimaEnums.Search

''' <summary>
''' Provides routines to read and write to the data store.
''' </summary>
Partial Public Class EkContentRW
    Inherits EkModuleRW


#Region "Member Variables"


#End Region

#Region "Folder"

    ''' <summary>
    ''' Builds one Collection describing a folder. GetXmlData controls whether the XML configuration
    ''' is read, and ReadTaxonomy and ReadFlags add real lists or Nothing under TaxonomyList and
    ''' FlagDefList. If no row comes back for FolderID, only TemplateID and TemplateFileName (as
    ''' empty strings) and PrivateContent (False) are added. The keys from TotalContent onward are
    ''' added in both cases.
    ''' </summary>
    Public Function GetFolderInfov2_0(ByVal FolderID As Int64, Optional ByVal GetXmlData As Boolean = True, Optional ByVal ReadTaxonomy As Boolean = False, Optional ByVal ReadFlags As Boolean = False) As Collection
        ' Each Add uses a unique string key. Adding a key that already exists raises an
        ' ArgumentException, so any key that is replaced must be removed first.
        Dim _retFolderInfo As New Collection
        Dim _retTemplateInfo As New Collection()
        Dim _DR As DbDataReader = Nothing
        Dim _FolderConfigurationRes As New Collection
        Dim _strSql As String
        Dim _XmlConfigFolderId As Int64
        Dim _readxmldata As Boolean
        Dim _con As DbConnection = Nothing
        Dim _selectSql As String = "cms_getfolderbyid"

        Try
            ' PublishPdfEnabled is added before anything else because the PublishPdfActive and
            ' PublishHtmlActive checks read it back from the collection. When no site variables
            ' come back, it defaults to False.
            Dim SiteApiInterinal As New Jallavik.Cms.DataIO.EkSiteRW(m_RequestInfo)
            Dim _SiteVars As Hashtable = SiteApiInterinal.GetSiteVariables()
            If (Not IsNothing(_SiteVars)) Then
                _retFolderInfo.Add(_SiteVars("PublishPdfEnabled"), "PublishPdfEnabled")
            Else
                _retFolderInfo.Add(False, "PublishPdfEnabled")
            End If

            _readxmldata = GetXmlData
            _con = Provider.CreateConnection()
            _con.ConnectionString = m_RequestInfo.ConnectionString
            ' Command is a class-level field, not a local, so this method overwrites whatever
            ' command it held before. Its parameter collection is read again after the reader is
            ' closed.
            Command = Provider.CreateCommand()
            Command.Connection = _con
            Command.CommandText = _selectSql
            Command.CommandType = CommandType.StoredProcedure
            Command.Parameters.Clear()
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("FolderId", FolderID, DbType.Int64, 8, ParameterDirection.Input))
            ' Total and childrenexists are output parameters. With ADO.NET data readers, their
            ' values are filled in only once the reader is closed, which is why they are read near
            ' the end.
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("Total", 0, DbType.Int32, 4, ParameterDirection.Output))
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("childrenexists", 0, DbType.Boolean, 1, ParameterDirection.Output))
            _con.Open()
            ' CloseConnection ties the connection's lifetime to the reader, so closing _DR also
            ' closes _con.
            _DR = Command.ExecuteReader(CommandBehavior.CloseConnection)
            Command.Dispose()
            If (_DR.Read()) Then
                ' These columns go through Convert.ToInt64 or CType directly. A DBNull in any of
                ' them raises an InvalidCastException, which the Catch below hands on.
                _retFolderInfo.Add(Convert.ToInt64(_DR.Item("folder_id")), "FolderID")
                _retFolderInfo.Add(Convert.ToInt64(_DR.Item("parent_id")), "ParentID")
                _retFolderInfo.Add(EkFunctions.ReadDbString(_DR.Item("folder_name")), "FolderName")
                _retFolderInfo.Add(EkFunctions.ReadDbString(_DR.Item("folder_description")), "FolderDescription")
                _retFolderInfo.Add(EkFunctions.ReadDbString(_DR.Item("style_sheet")), "StyleSheet")
                _retFolderInfo.Add(CType(_DR.Item("inherit_permissions"), Integer), "Inherited")
                _retFolderInfo.Add(EkFunctions.ReadDbString(_DR.Item("FolderPath")), "NameWithPath")
                _retFolderInfo.Add(Convert.ToInt64(_DR.Item("inherit_permissions_from")), "InheritedFrom")
                _retFolderInfo.Add(CType(_DR.Item("private_content"), Integer), "PrivateContent")
                ' A NULL approval_method is stored as 0. This value may be replaced further down
                ' when permissions are inherited.
                If IsDBNull(_DR.Item("approval_method")) Then
                    _retFolderInfo.Add(0, "ApprovalMethod")
                Else
                    _retFolderInfo.Add(CType(_DR.Item("approval_method"), Integer), "ApprovalMethod")
                End If

                ' PublishPdfActive is False whenever site-level PDF publishing is off or
                ' inherit_meta is NULL. Otherwise it comes from EkFunctions.GetBit(inherit_meta,
                ' 1). Or does not short-circuit here, but both operands are only tests, so that is
                ' harmless.
                If (Not _retFolderInfo.Item("PublishPdfEnabled")) Or (IsDBNull(_DR.Item("inherit_meta"))) Then
                    _retFolderInfo.Add(False, "PublishPdfActive")
                Else
                    _retFolderInfo.Add(EkFunctions.GetBit(_DR.Item("inherit_meta"), 1), "PublishPdfActive")
                End If

                ' PublishHtmlActive follows the same gate on PublishPdfEnabled, but takes its bit
                ' from the inherit_meta_from column.
                If (Not _retFolderInfo.Item("PublishPdfEnabled")) Or (IsDBNull(_DR.Item("inherit_meta_from"))) Then
                    _retFolderInfo.Add(False, "PublishHtmlActive")
                Else
                    _retFolderInfo.Add(EkFunctions.GetBit(_DR.Item("inherit_meta_from"), 1), "PublishHtmlActive")
                End If

                _retFolderInfo.Add(EkFunctions.ReadDbWholeNumber(_DR.Item("inherit_taxonomy")), "InheritTaxonomy")
                _retFolderInfo.Add(EkFunctions.ReadDbLongNumber(_DR.Item("inherit_taxonomy_from")), "InheritTaxonomyFrom")

                _retFolderInfo.Add(EkFunctions.ReadDbWholeNumber(_DR.Item("inherit_flag_def")), "InheritFlag")
                _retFolderInfo.Add(EkFunctions.ReadDbLongNumber(_DR.Item("inherit_flag_def_from")), "InheritFlagFrom")

                _retFolderInfo.Add(EkFunctions.ReadDbBool(_DR.Item("hidden")), "IsHidden")
                _retFolderInfo.Add(EkFunctions.ReadDbWholeNumber(_DR.Item("category_required")), "CategoryRequired")

                'Xml Configurations
                _retFolderInfo.Add(CType(_DR.Item("inherit_xml"), Integer), "XmlInherited")
                _retFolderInfo.Add(Convert.ToInt64(_DR.Item("inherit_xml_from")), "XmlInheritedFrom")

                _retFolderInfo.Add(CType(_DR.Item("folder_type"), Integer), "FolderType")
                _retFolderInfo.Add(EkFunctions.ReadDbWholeNumber(_DR.Item("inherit_sitemap"), 1), "InheritSitemap")
                _retFolderInfo.Add(EkFunctions.ReadDbLongNumber(_DR.Item("inherit_sitemap_from")), "InheritSitemapFrom")

                ' A folder counts as a domain folder if it has a production host name, or if it is
                ' type 2 sitting at the root. Example: folder_type 2, parent_id 0, empty host
                ' gives True; folder_type 2, parent_id 15, empty host gives False.
                If EkFunctions.ReadDbString(_DR.Item("productionhost_domain_name")) <> String.Empty Or (EkFunctions.ReadDbWholeNumber(_DR.Item("folder_type")) = 2 AndAlso EkFunctions.ReadDbLongNumber(_DR.Item("parent_id")) = 0) Then
                    _retFolderInfo.Add(True, "IsDomainFolder")
                Else
                    _retFolderInfo.Add(False, "IsDomainFolder")
                End If
                _retFolderInfo.Add(EkFunctions.ReadDbString(_DR.Item("productionhost_domain_name")), "DomainProduction")
                _retFolderInfo.Add(EkFunctions.ReadDbString(_DR.Item("staginghost_domain_name")), "DomainStaging")

                _retFolderInfo.Add(EkFunctions.ReadDbLongNumber(_DR.Item("template_id")), "TemplateID")
                _retFolderInfo.Add(EkFunctions.ReadDbString(_DR.Item("template_filename")), "TemplateFileName")
                _retFolderInfo.Add(EkFunctions.ReadDbWholeNumber(_DR.Item("inherit_template")), "TemplateInherited")

                'Metadata Definition
                _retFolderInfo.Add(EkFunctions.ReadDbWholeNumber(_DR.Item("inherit_metadata")), "InheritMetadata")
                _retFolderInfo.Add(EkFunctions.ReadDbLongNumber(_DR.Item("inherit_metadata_from")), "InheritMetadataFrom")

                _retFolderInfo.Add(EkFunctions.ReadDbLongNumber(_DR.Item("alias_required")), "AliasRequired")
                _retFolderInfo.Add(EkFunctions.ReadDbLongNumber(_DR.Item("inherit_alias")), "InheritAlias")
                _retFolderInfo.Add(EkFunctions.ReadDbLongNumber(_DR.Item("inherit_alias_from")), "InheritAliasFrom")
                _retFolderInfo.Add(EkFunctions.ReadDbLongNumber(_DR.Item("inherit_content_searchable")), "IsContentSearchableInherited")
                _retFolderInfo.Add(EkFunctions.ReadDbLongNumber(_DR.Item("inherit_content_searchable_from")), "IsContentSearchableInheritedFrom")
                _retFolderInfo.Add(EkFunctions.ReadDbLongNumber(_DR.Item("is_content_searchable")), "IscontentSearchable")

                _retFolderInfo.Add(EkFunctions.ReadDbWholeNumber(_DR.Item("display_settings")), "DisplaySettings")
                _retFolderInfo.Add(EkFunctions.ReadDbWholeNumber(_DR.Item("inherit_display_settings")), "IsDisplaySettingsInherited")
                _retFolderInfo.Add(EkFunctions.ReadDbLongNumber(_DR.Item("inherit_display_settings_from")), "DisplaySettingsInheritedFrom")
                ' The reader and connection are closed and set to Nothing before the follow-up
                ' queries run. This way the extra lookups do not overlap with this connection, and
                ' the later cleanup checks find nothing left to close.
                _con.Close()
                _DR.Close()
                _con = Nothing
                _DR = Nothing
                If (_readxmldata) Then
                    ' When XML settings are inherited, the configuration is read from the source
                    ' folder. Example: folder 42 with XmlInheritedFrom 7 calls
                    ' pGetXmlConfiguration(7, 1). Otherwise the folder's own ID is used.
                    If (_retFolderInfo("XmlInherited")) Then
                        _XmlConfigFolderId = _retFolderInfo.Item("XmlInheritedFrom")
                    Else
                        _XmlConfigFolderId = _retFolderInfo.Item("FolderID")
                    End If
                    _FolderConfigurationRes = pGetXmlConfiguration(_XmlConfigFolderId, 1)
                    _retFolderInfo.Add(_FolderConfigurationRes, "XmlConfiguration")
                End If

                ' override inherit approval if it's not turned on
                If (_retFolderInfo.Item("Inherited") = 1) Then
                    ' When Inherited is 1, the folder's own approval method is swapped for the one
                    ' on the InheritedFrom folder. The old key is removed first so that Add does
                    ' not fail on a duplicate key. The new value is a Long, where the original was
                    ' an Integer.
                    _retFolderInfo.Remove("ApprovalMethod")
                    _strSql = "SELECT content_folder_tbl.approval_method FROM content_folder_tbl WHERE content_folder_tbl.folder_id = @inherited_from"
                    Using _scnn As New SqlConnection(m_RequestInfo.ConnectionString)
                        Using _scmd As New SqlCommand(_strSql, _scnn)
                            _scmd.CommandType = CommandType.Text
                            _scmd.Parameters.Add("@inherited_from", SqlDbType.BigInt).Value = CLng(_retFolderInfo.Item("InheritedFrom"))
                            _scnn.Open()
                            Using _sdr As SqlDataReader = _scmd.ExecuteReader()
                                ' A missing row and a NULL approval_method both yield 0.
                                If _sdr.Read() Then
                                    If IsDBNull(_sdr.Item("approval_method")) Then
                                        _retFolderInfo.Add(0L, "ApprovalMethod")
                                    Else
                                        _retFolderInfo.Add(CType(_sdr.Item("approval_method"), Long), "ApprovalMethod")
                                    End If
                                Else
                                    _retFolderInfo.Add(0L, "ApprovalMethod")
                                End If
                            End Using
                        End Using
                    End Using
                End If
            Else
                ' Folder not found: only these placeholder keys are added. Keys such as FolderID,
                ' Inherited and InheritSitemap are absent, so callers must not assume they exist.
                _retFolderInfo.Add("", "TemplateID")
                _retFolderInfo.Add("", "TemplateFileName")
                _retFolderInfo.Add(False, "PrivateContent")
            End If

            ' In the found branch these are already Nothing. They only do work when no row was
            ' read and the reader is still open.
            If Not (IsNothing(_con)) Then
                _con.Close()
            End If

            If Not IsNothing(_DR) Then
                _DR.Close()
                _DR = Nothing
            End If
            ' Read here, after the reader is closed, so that the output values have been filled
            ' in.
            _retFolderInfo.Add(CType(Command.Parameters("Total").Value, Integer), "TotalContent")

            ' HasChildren is stored as an Int32 (0 or 1), not as a Boolean.
            _retFolderInfo.Add(Convert.ToInt32(Command.Parameters("childrenexists").Value), "HasChildren")

            ' DoesKeyExist guards the not-found case, where InheritSitemap was never added; in
            ' that case the sitemap path for FolderID itself is used. Example: InheritSitemap 1
            ' with InheritSitemapFrom 7 gives the sitemap path of folder 7.
            If EkFunctions.DoesKeyExist(_retFolderInfo, "InheritSitemap") AndAlso _retFolderInfo("InheritSitemap") = 1 Then
                _retFolderInfo.Add(GetFolderSitemapPath(_retFolderInfo("InheritSitemapFrom"), m_RequestInfo.ContentLanguage), "SitemapPath")
            Else
                _retFolderInfo.Add(GetFolderSitemapPath(FolderID, m_RequestInfo.ContentLanguage), "SitemapPath")
            End If

            'Taxonomy
            If (ReadTaxonomy = True) Then
                _retFolderInfo.Add(GetAllFolderTaxonomy(FolderID), "TaxonomyList")
            Else
                _retFolderInfo.Add(Nothing, "TaxonomyList")
            End If
            If (ReadFlags = True) Then
                ' FlagDefList always holds an array when requested. It is empty when there is no
                ' default flag definition and has one element otherwise.
                Dim flags As New List(Of FolderFlagDefData)
                Dim flagDef As FolderFlagDefData = GetDefaultFolderFlagDef(FolderID)
                If flagDef IsNot Nothing Then flags.Add(flagDef)
                _retFolderInfo.Add(flags.ToArray, "FlagDefList")
            Else
                _retFolderInfo.Add(Nothing, "FlagDefList")
            End If

        Catch _ex As Exception
            ' Every error from the queries above ends up in EkException.ThrowException.
            Jallavik.Cms.EkException.ThrowException(_ex)
        Finally
            ' Releases the reader and the connection if an exception left either of them open.
            CloseReader(_DR)
            If Not IsNothing(_con) Then
                _con.Close()
            End If
        End Try
        Return _retFolderInfo
    End Function

    ''' <summary>
    ''' Reads the folder's hidden column with one parameterized query.
    ''' </summary>
    Public Function IsFolderHidden (ByVal folderId As Long) As Boolean
        Dim isHidden As Boolean = False
        Try
            Dim _strSql As String = "SELECT content_folder_tbl.hidden FROM content_folder_tbl WHERE content_folder_tbl.folder_id = @folder_id"
            Using _scnn As New SqlConnection(m_RequestInfo.ConnectionString)
                Using _scmd As New SqlCommand(_strSql, _scnn)
                    _scmd.CommandType = CommandType.Text
                    _scmd.Parameters.Add("@folder_id", SqlDbType.BigInt).Value = folderId
                    _scnn.Open()
                    ' If no row matches, ExecuteScalar returns Nothing and Convert.ToBoolean gives
                    ' False. A DBNull value would instead raise an exception.
                    isHidden = Convert.ToBoolean(_scmd.ExecuteScalar())
                End Using
            End Using

            Return isHidden
        Catch ex As Exception
            EkException.LogException (ex)
            ' The exception is logged and then rethrown with Throw, which keeps its original stack
            ' trace.
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Finds the preapproval group that applies to a folder by checking the folder, then its
    ''' parent, and so on up the tree. FolderID, ParentID and FolderName describe the folder where a
    ''' preapproval row was found. UserGroupName and UserGroupID give the group from that row.
    ''' PreApprovalGroup and PreApprovalGroupID describe the requested folder's own setting.
    ''' </summary>
    Public Function GetFolderPreapprovalGroup(ByVal FolderID As Int64) As Collection
        Dim _RetVals As Collection = New Collection
        Dim _GroupInfo As Collection = Nothing
        Dim _DR As DbDataReader = Nothing
        Dim _PreapprovalId As Int64 = 0
        Dim _DefaultGroupId As Int64 = 0
        Dim _ThisFolderId As Int64 = 0
        Dim _ThisParentId As Int64 = 0
        Dim _bLastLoop As Boolean = False
        Dim _strSql As String = ""
        Dim _RetValue As Collection = Nothing

        Try
            ' -1 is the "no preapproval row seen yet" marker. Both IDs start there, and a found
            ' row sets them to the group ID, or to 0 when usergroup_id is NULL.
            _DefaultGroupId = -1
            _PreapprovalId = _DefaultGroupId
            _ThisFolderId = FolderID
            _bLastLoop = False

            Do
                _strSql = "SELECT preapproval_tbl.usergroup_id FROM preapproval_tbl WHERE preapproval_tbl.folder_id = @folder_id"
                Using _scnn As New SqlConnection(m_RequestInfo.ConnectionString)
                    Using _scmd As New SqlCommand(_strSql, _scnn)
                        _scmd.CommandType = CommandType.Text
                        _scmd.Parameters.Add("@folder_id", SqlDbType.BigInt).Value = _ThisFolderId
                        _scnn.Open()
                        Using _sdr As SqlDataReader = _scmd.ExecuteReader()
                            If _sdr.Read() Then
                                If Not IsDBNull(_sdr.Item("usergroup_id")) Then
                                    _DefaultGroupId = Convert.ToInt64(_sdr.Item("usergroup_id"))
                                Else
                                    _DefaultGroupId = 0
                                End If
                                ' _PreapprovalId changes only if the row belongs to the folder
                                ' originally asked for. Rows found on ancestors update only
                                ' _DefaultGroupId.
                                If FolderID = _ThisFolderId Then
                                    _PreapprovalId = _DefaultGroupId
                                End If
                            End If
                        End Using
                    End Using
                End Using
                _strSql = "SELECT content_folder_tbl.parent_id, content_folder_tbl.folder_name FROM content_folder_tbl WHERE content_folder_tbl.folder_id = @folder_id"
                Using _scnn As New SqlConnection(m_RequestInfo.ConnectionString)
                    Using _scmd As New SqlCommand(_strSql, _scnn)
                        _scmd.CommandType = CommandType.Text
                        _scmd.Parameters.Add("@folder_id", SqlDbType.BigInt).Value = _ThisFolderId
                        _scnn.Open()
                        Using _sdr As SqlDataReader = _scmd.ExecuteReader()
                            If _sdr.Read() Then
                                _ThisParentId = Convert.ToInt64(_sdr.Item("parent_id"))
                                ' Once any row has been found, the current folder's details are
                                ' recorded and the loop stops.
                                If _DefaultGroupId >= 0 Then
                                    _RetVals.Add(_ThisFolderId, "FolderID")
                                    _RetVals.Add(_ThisParentId, "ParentID")
                                    _RetVals.Add(EkFunctions.ReadDbString(_sdr.Item("folder_name")), "FolderName")
                                    _bLastLoop = True
                                Else
                                    ' The climb stops at folder 0 or lower, or at a folder that is
                                    ' its own parent, so a self-loop cannot spin forever. It also
                                    ' stops at 308 when the folder row itself is missing.
                                    If (_ThisFolderId <= 0) Or (_ThisParentId = _ThisFolderId) Then
                                        _bLastLoop = True
                                    Else
                                        _ThisFolderId = _ThisParentId
                                    End If
                                End If
                            Else
                                _bLastLoop = True
                            End If
                        End Using
                    End Using
                End Using
            Loop Until _bLastLoop

            ' Example: folder 42 has no row and its parent 7 has group 5. The result is FolderID
            ' 7, UserGroupID 5, and PreApprovalGroupID -1 with an empty PreApprovalGroup name.
            If _DefaultGroupId > 0 Then
                _GroupInfo = GetUserGroupByIDv2_0(_DefaultGroupId)
                _RetVals.Add(_GroupInfo("UserGroupName"), "UserGroupName")
                _RetVals.Add(_DefaultGroupId, "UserGroupID")
            Else
                _RetVals.Add("None", "UserGroupName")
                _RetVals.Add(0, "UserGroupID")
            End If

            If _PreapprovalId > 0 Then
                _GroupInfo = GetUserGroupByIDv2_0(_PreapprovalId)
                _RetVals.Add(_GroupInfo("UserGroupName"), "PreApprovalGroup")
                _RetVals.Add(_PreapprovalId, "PreApprovalGroupID")
            ElseIf (_PreapprovalId = 0) Or (FolderID = 0 And _DefaultGroupId <= 0) Then
                _RetVals.Add("None", "PreApprovalGroup")
                _RetVals.Add(0, "PreApprovalGroupID")
            Else
                _RetVals.Add("", "PreApprovalGroup")
                _RetVals.Add(-1, "PreApprovalGroupID")
            End If
            _RetValue = _RetVals

        Catch _ex As Exception
            Jallavik.Cms.EkException.ThrowException(_ex)
        Finally
            CloseReader(_DR)
            ' Clearing _RetVals does not affect the result, because _RetValue still refers to the
            ' same collection.
            _RetVals = Nothing
            _GroupInfo = Nothing
        End Try
        Return _RetValue
    End Function

    ''' <summary>
    ''' Returns one Collection per preapproval row, holding FolderID, FolderName, PreApprovalGroupID
    ''' and PreApprovalGroup.
    ''' </summary>
    Public Function GetPreapprovalReport(ByVal OrderBy As String) As Collection
        Dim _Results As Collection = New Collection
        Dim _retVals As Collection = New Collection
        Dim _DR As DbDataReader = Nothing
        Dim _strSql As String = ""
        Dim _contentTbl As String = ""
        Dim _preapprovalTbl As String = ""
        Dim _groupTbl As String = ""

        Dim _RetValue As Collection = Nothing

        Try
            ' The first SELECT joins rows to their user group by name. The second covers rows with
            ' usergroup_id 0, labelling them '(None)' because they have no matching usergroups
            ' row.
            _strSql = "SELECT preapproval_tbl.folder_id, preapproval_tbl.usergroup_id, " & _
                            "content_folder_tbl.folder_name, usergroups.usergroup_name FROM preapproval_tbl, " & _
                            "usergroups, content_folder_tbl WHERE content_folder_tbl.folder_id = " & _
                            "preapproval_tbl.folder_id AND usergroups.usergroup_id = preapproval_tbl.usergroup_id UNION " & _
                            "SELECT preapproval_tbl.folder_id, preapproval_tbl.usergroup_id, " & _
                            "content_folder_tbl.folder_name, '(None)' AS usergroup_name " & _
                            "FROM preapproval_tbl, " & _
                            "content_folder_tbl WHERE content_folder_tbl.folder_id = " & _
                            "preapproval_tbl.folder_id AND 0 = preapproval_tbl.usergroup_id"

            _contentTbl = "content_folder_tbl."
            _preapprovalTbl = "preapproval_tbl."
            _groupTbl = "usergroups."

            ' OrderBy is only compared, case-insensitively, against four fixed names and is never
            ' put into the SQL text itself. An empty or unknown value sorts by folder name and
            ' then folder ID.
            If Len(OrderBy) > 0 Then
                Select Case LCase(OrderBy)
                    Case "folder_name"
                        _strSql = _strSql & " ORDER BY " & _contentTbl & "folder_name, " & _preapprovalTbl & "folder_id"
                    Case "folder_id"
                        _strSql = _strSql & " ORDER BY " & _preapprovalTbl & "folder_id"
                    Case "usergroup_name"
                        _strSql = _strSql & " ORDER BY " & _groupTbl & "usergroup_name, " & _contentTbl & "folder_name, " & _preapprovalTbl & "folder_id"
                    Case "usergroup_id"
                        _strSql = _strSql & " ORDER BY " & _preapprovalTbl & "usergroup_id, " & _contentTbl & "folder_name, " & _preapprovalTbl & "folder_id"
                    Case Else
                        _strSql = _strSql & " ORDER BY " & _contentTbl & "folder_name, " & _preapprovalTbl & "folder_id"
                End Select
            Else
                _strSql = _strSql & " ORDER BY " & _contentTbl & "folder_name, " & _preapprovalTbl & "folder_id"
            End If

            _DR = ExecSQLReturnDR(_strSql)

            While _DR.Read
                _retVals.Add(Convert.ToInt64(_DR.Item("folder_id")), "FolderID")
                _retVals.Add(EkFunctions.ReadDbString(_DR.Item("folder_name")), "FolderName")
                If (IsDBNull(_DR.Item("usergroup_id"))) Then
                    _retVals.Add(0, "PreApprovalGroupID")
                Else
                    _retVals.Add(Convert.ToInt64(_DR.Item("usergroup_id")), "PreApprovalGroupID")
                End If
                _retVals.Add(EkFunctions.ReadDbString(_DR.Item("usergroup_name")), "PreApprovalGroup")

                ' Each row is added without a key, in query order. A fresh Collection is then
                ' created so that the next row's keys do not collide with this one's.
                _Results.Add(_retVals, Nothing)
                _retVals = Nothing
                _retVals = New Collection
            End While
            _RetValue = _Results

        Catch _ex As Exception
            Jallavik.Cms.EkException.ThrowException(_ex)
        Finally
            _retVals = Nothing
            _Results = Nothing
            CloseReader(_DR)
            _DR = Nothing
        End Try
        Return _RetValue
    End Function

    ''' <summary>
    '''   Returns the template for the given Folder
    ''' </summary>
    Public Function GetTemplateByFolderId(ByVal Id As Int64) As TemplateData
        ' *** INSTANTIATION *** '
        Dim _ReturnData As TemplateData = Nothing

        Try

            ' The ID is passed as a string to the list loader, and the first template in the
            ' returned array is used.
            Dim _Data As TemplateData() = LoadTemplateByFolderList(Convert.ToString(Id))
            _ReturnData = _Data(0)

            ' *** ERROR HANDLING *** '
        Catch _Exception As Exception
            Jallavik.Cms.EkException.ThrowException(_Exception)
        End Try

        ' *** RETURN DATA *** '
        Return _ReturnData
    End Function
#End Region
End Class
