' Stores and queries the search index for XML-configured content: per-field index definitions
' (xpath, value type and display style) with language-specific labels, and the typed field values
' recorded for each content item. The configuration methods use the index_config and index_text
' tables, and labels are written through AddXMlIndexLabel whenever a definition is created.
' IndexDoc and the Remove methods maintain xml_index rows, which ecmXpathContentIDs,
' ecmXpathSearchIO and IndexGetDropDownListIO then query by xpath, language and config id,
' optionally limited to folders. GetAllDocByConfig and its helpers build the set of content that
' uses a config, and GetXmlFieldData turns a designer package into field descriptions through two
' XSLT passes. Every method reads its connection string, language, time zone or app path from the
' request information captured in the constructor.
Imports Jallavik.Cms.DataIO
Imports System.Data.SqlClient
Imports System.Data.Common
Imports System.Runtime.CompilerServices
Imports System.Xml
Imports System.Xml.Xsl

Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Common.EkEnumeration
Imports Jallavik.Cms.Settings.UserInterface.ContentDesigner

Imports AssetManagement

Namespace Global.Jallavik.Cms
    ''' <summary>
    ''' Each method opens and disposes its own connection, and none starts a transaction. A method
    ''' that runs several statements and fails partway therefore leaves the earlier statements
    ''' committed.
    ''' </summary>
    Public Class EkSearchRW
        Inherits EkContentRW

        ''' <summary>
        ''' Shared by every method as the source of the connection string, the current content
        ''' language, the user time zone, the provider name and the physical application path.
        ''' </summary>
        Private m_RequestInfo As EkRequestInformation = Nothing
        Private m_iCallerId As Long = 0
        Private m_strSite As String = ""
        Private m_iContentLanguage As Int32 = 0
        Private m_iFilterByLanguage As Integer = 0
        Private m_intUserLanguage As Int32 = 0
        Private m_intDefaultLang As Int32 = 0
        Private m_intDisplayType As Int32 = 0

        ''' <summary>
        ''' The base constructor receives the request information first. ValidateRI then runs on the
        ''' stored reference before any of its properties are copied into the fields below.
        ''' </summary>
        Public Sub New(ByVal Requestinfo As EkRequestInformation)
            MyBase.New(Requestinfo)
            m_RequestInfo = Requestinfo
            EkRequestInformation.ValidateRI(m_RequestInfo)
            m_iCallerId = m_RequestInfo.CallerId
            m_strSite = m_RequestInfo.SitePath
            m_iContentLanguage = m_RequestInfo.ContentLanguage
            m_iFilterByLanguage = m_RequestInfo.FilterByLanguage
        End Sub
        ''' <summary>
        ''' Writes one language-specific label for an index definition through the
        ''' cms_add_index_text procedure. Data must contain both the "ContentLanguage" and "label"
        ''' keys, or the Collection lookup throws before anything is sent.
        ''' </summary>
        Public Function AddXMlIndexLabel(ByVal XmlIndexID As Long, ByVal Data As Collection) As Boolean
            ' Translate content block to search keywords
            Using conn As New SqlConnection(m_RequestInfo.ConnectionString)
                Using cmdObj As New SqlCommand("cms_add_index_text", conn)
                    cmdObj.CommandType = CommandType.StoredProcedure
                    cmdObj.Parameters.Clear()
                    cmdObj.Parameters.Add("@index_config_id", SqlDbType.BigInt).Value = XmlIndexID
                    ' An empty language falls back to the request's language. AddXmlIndexConfig
                    ' relies on this: when an item has no language, CStr of Nothing is "", so the
                    ' label is stored under the current request language.
                    If CStr(Data("ContentLanguage")) = "" Then
                        cmdObj.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                    Else
                        cmdObj.Parameters.Add("@content_language", SqlDbType.Int).Value = Convert.ToInt32(Data("ContentLanguage").ToString())
                    End If
                    ' The label goes through the same GetDbString(-1, True) preparation as the
                    ' other string writes in this class, then into a 255-character parameter.
                    cmdObj.Parameters.Add("@label", SqlDbType.NVarChar, 255).Value = EkFunctions.GetDbString(Data("label").ToString, -1, True)
                    conn.Open()
                    cmdObj.ExecuteNonQuery()
                End Using
            End Using
        End Function
        ''' <summary>
        ''' Returns the labels of one index definition as a Collection of small Collections, each
        ''' holding "label" and "ContentLanguage".
        ''' </summary>
        Public Function GetXMlIndexLabel(ByVal XmlIndexID As Long) As Collection
            Dim Container As New Collection

            ' Ids below 1 are rejected before any connection is opened, so callers get an
            ' exception rather than an empty result.
            If XmlIndexID < 1 Then
                Throw New Exception("Invalid XML Index Config ID.")
            End If

            Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
                ' Only rows in the current request language are read, so the result normally has
                ' zero or one entry even when other languages have labels.
                Using cmd As New SqlCommand("SELECT label, content_language FROM index_text WHERE index_config_id = @index_config_id AND content_language = @content_language", connection)
                    cmd.CommandType = CommandType.Text
                    cmd.Parameters.Add("@index_config_id", SqlDbType.BigInt).Value = XmlIndexID
                    cmd.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage

                    connection.Open()

                    Using reader As SqlDataReader = cmd.ExecuteReader
                        Dim label As String
                        Dim contlang As Integer

                        While reader.Read
                            Dim ItemValue As New Collection

                            label = EkFunctions.ReadDbString(reader("label"))
                            ItemValue.Add(label, "label")

                            contlang = CType(reader("content_language"), Integer)
                            ItemValue.Add(contlang, "ContentLanguage")

                            ' Each entry is keyed by the language number as text, for example
                            ' "1033". A second row with the same language would make
                            ' Collection.Add throw on the duplicate key.
                            Container.Add(ItemValue, contlang.ToString)
                        End While
                    End Using
                End Using
            End Using

            Return Container
        End Function
        ''' <summary>
        ''' Inserts one index_config row per item of Items and then a label for it. Each item is a
        ''' Collection with "xpath", "type", "style", "label" and "ContentLanguage" keys.
        ''' </summary>
        Public Sub AddXmlIndexConfig(ByVal XmlConfigID As Long, ByVal Items As Collection)
            ' A Nothing or empty Items collection makes the method do nothing and open no
            ' connection.
            If Not (Items Is Nothing) AndAlso Items.Count <> 0 Then
                Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
                    Using cmdObj As New SqlCommand("cms_add_index_config", connection)
                        Dim item As Collection
                        Dim indexConfigID As Long
                        cmdObj.CommandType = CommandType.StoredProcedure
                        connection.Open()

                        For Each item In Items
                            ' The row id comes from GetTableMaxID before the insert, so the same
                            ' value can be passed to AddXMlIndexLabel afterwards without reading
                            ' it back.
                            indexConfigID = GetTableMaxID("index_config", 1)
                            cmdObj.Parameters.Clear()
                            cmdObj.Parameters.Add("@id", SqlDbType.BigInt).Value = indexConfigID
                            cmdObj.Parameters.Add("@xml_config_id", SqlDbType.BigInt).Value = XmlConfigID
                            cmdObj.Parameters.Add("@xpath", SqlDbType.NVarChar, 512).Value = EkFunctions.GetDbString(item("xpath"), -1, True)
                            cmdObj.Parameters.Add("@type", SqlDbType.NVarChar, 50).Value = EkFunctions.GetDbString(item("type"), -1, True)
                            ' Style must convert to Int32. A missing key or non-numeric text
                            ' throws here, ending the loop with earlier items already inserted.
                            cmdObj.Parameters.Add("@display_type", SqlDbType.Int).Value = Convert.ToInt32(item("style").ToString())
                            cmdObj.ExecuteNonQuery()
                            Dim ItemValue As New Collection
                            ' When the label is empty the xpath is stored as the label. For
                            ' example, an item with xpath "/root/price" and label "" gets the
                            ' label "/root/price".
                            If (item.Item("label") = "") Then
                                ItemValue.Add(item.Item("xpath"), "label")
                            Else
                                ItemValue.Add(item.Item("label"), "label")
                            End If
                            ItemValue.Add(item.Item("ContentLanguage"), "ContentLanguage")
                            ' AddXMlIndexLabel opens its own connection, so each item uses two
                            ' connections: this open one for the config row and a fresh one for
                            ' the label.
                            AddXMlIndexLabel(indexConfigID, ItemValue)

                        Next
                    End Using
                End Using
            End If
        End Sub
        ''' <summary>
        ''' Updates the type and style of each existing definition, then its label, using the item's
        ''' "ID", "type", "style" and "label" keys.
        ''' </summary>
        Public Function UpdateXmlIndexConfig(ByVal XmlConfigID As Long, ByVal Items As Collection) As Boolean
            If Not (Items Is Nothing) AndAlso Items.Count <> 0 Then
                Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
                    Using cmdObj As New SqlCommand
                        cmdObj.Connection = connection
                        cmdObj.CommandType = CommandType.StoredProcedure
                        connection.Open()
                        For Each item As Collection In Items
                            ' One command object is reused for both procedures. CommandText is
                            ' switched and the parameters are cleared before each call, so no
                            ' parameter from the first call reaches the second.
                            cmdObj.CommandText = "cms_update_index_config"
                            cmdObj.Parameters.Clear()
                            cmdObj.Parameters.Add("@id", SqlDbType.BigInt).Value = Convert.ToInt64(item.Item("ID"))
                            cmdObj.Parameters.Add("@type", SqlDbType.NVarChar, 50).Value = EkFunctions.GetDbString(item.Item("type"), -1, True)
                            cmdObj.Parameters.Add("@display_type", SqlDbType.Int).Value = CType(item.Item("style"), Integer)
                            cmdObj.ExecuteNonQuery()
                            cmdObj.CommandText = "cms_update_index_text"
                            cmdObj.Parameters.Clear()
                            cmdObj.Parameters.Add("@index_config_id", SqlDbType.BigInt).Value = Convert.ToInt64(item.Item("ID"))
                            ' The label update targets only the current request language. Labels
                            ' stored for other languages stay unchanged.
                            cmdObj.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                            cmdObj.Parameters.Add("@label", SqlDbType.NVarChar, 255).Value = EkFunctions.GetDbString(item.Item("label").ToString, -1, True)
                            cmdObj.ExecuteNonQuery()
                        Next
                    End Using
                End Using
            End If
        End Function
        ''' <summary>
        ''' Deletes the listed definitions and their labels by joining the items' "ID" values into
        ''' one comma-separated string.
        ''' </summary>
        Public Function DeleteXmlIndexConfig(ByVal XmlConfigID As Long, ByVal Items As Collection) As Boolean
            Dim indexConfigIDs As String = ""
            If Not (Items Is Nothing) AndAlso Items.Count <> 0 Then
                ' For items with ID 4 and 9 the loop produces "4,9", which dbo.splitid then
                ' expands back into rows in both DELETE statements.
                For Each item As Collection In Items
                    If (indexConfigIDs = "") Then
                        indexConfigIDs = item("ID")
                    Else
                        indexConfigIDs = indexConfigIDs & "," & item("ID")
                    End If
                Next
                Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
                    Using cmdObj As New SqlCommand
                        cmdObj.Connection = connection
                        connection.Open()
                        ' Delete the labels first
                        cmdObj.CommandText = "DELETE FROM index_text WHERE index_config_id IN (select id from dbo.splitid(@indexConfigIds, ','))"
                        cmdObj.CommandType = CommandType.Text
                        cmdObj.Parameters.Clear()
                        ' Deleting labels before their definitions means no index_text row is ever
                        ' left referring to an index_config id that is already gone.
                        cmdObj.Parameters.Add("@indexConfigIds", SqlDbType.NVarChar).Value = indexConfigIDs
                        cmdObj.ExecuteNonQuery()
                        cmdObj.Parameters.Clear()
                        ' Parameters were cleared, so the same id list is added again for the
                        ' second statement.
                        cmdObj.CommandText = "DELETE FROM index_config WHERE id IN (select id from dbo.splitid(@indexConfigIds, ','))"
                        cmdObj.CommandType = CommandType.Text
                        cmdObj.Parameters.Add("@indexConfigIds", SqlDbType.NVarChar).Value = indexConfigIDs
                        cmdObj.ExecuteNonQuery()
                    End Using
                End Using
            End If
        End Function
        ''' <summary>
        ''' Lists every index definition of one XML config in id order. Each entry carries its
        ''' fields plus a nested "labels" Collection from GetXMlIndexLabel.
        ''' </summary>
        Public Function GetXMLIndexConfig(ByVal XmlConfigID As Long) As Collection
            Dim Container As New Collection

            Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New SqlCommand("SELECT id, xml_config_id, xpath, type, display_type FROM index_config WHERE xml_config_id = @xml_config_id ORDER BY id ASC", connection)
                    cmd.CommandType = CommandType.Text
                    cmd.Parameters.Add("@xml_config_id", SqlDbType.BigInt).Value = XmlConfigID

                    connection.Open()

                    Using reader As SqlDataReader = cmd.ExecuteReader
                        Dim ItemValue As Collection
                        Dim val As String
                        Dim label As String
                        Dim IndexConfigId As Long

                        While reader.Read
                            ItemValue = New Collection
                            ' The caller's XmlConfigID is stored as "XmlConfigID" instead of the
                            ' xml_config_id column, which holds the same value because of the
                            ' WHERE clause.
                            IndexConfigId = Convert.ToInt64(reader("id"))
                            ItemValue.Add(IndexConfigId, "ID")
                            ItemValue.Add(XmlConfigID, "XmlConfigID")
                            label = EkFunctions.ReadDbString(reader("xpath"))
                            ItemValue.Add(label, "xpath")
                            val = EkFunctions.ReadDbString(reader("type"))
                            ItemValue.Add(val, "type")
                            ' A NULL display_type becomes 0. Otherwise the style is stored as a
                            ' Long here, whereas AddXmlIndexConfig reads style back with
                            ' Convert.ToInt32.
                            If Not (IsDBNull(reader("display_type"))) Then
                                ItemValue.Add(Convert.ToInt64(reader("display_type")), "style")
                            Else
                                ItemValue.Add(0, "style")
                            End If
                            ' GetXMlIndexLabel runs on its own connection while this reader is
                            ' still open, so each definition costs one extra query and a second
                            ' simultaneous connection.
                            ItemValue.Add(GetXMlIndexLabel(IndexConfigId), "labels")
                            ' Entries are keyed by xpath. Two definitions with the same xpath in
                            ' one config would make Collection.Add throw and end the read.
                            Container.Add(ItemValue, label)
                        End While
                    End Using
                End Using
            End Using

            Return Container
        End Function
        ''' <summary>
        ''' Loads display data for a comma-separated list of content ids in one language, optionally
        ''' limited to a comma-separated list of folders, and returns one Collection per row in the
        ''' requested order.
        ''' </summary>
        Public Function ecmIndexSearchDisplayIO(ByVal ContentStringIDs As String, ByVal ContentLanguage As Integer, ByVal folderIDs As String, ByVal orderby As String, ByVal OrderByDir As String) As Collection
            Dim container As Collection
            Dim collec As New Collection
            Dim cTitle As String = ""
            Dim sqlOrder As String = ""

            Dim sSQL As String, sFromSql As String, sWhereSql As String
            ' GetContentBaseSelectStr supplies the column list. The reader below expects it to
            ' contain every column read, including content_html and content_teaser.
            sSQL = GetContentBaseSelectStr(True)
            sFromSql = " FROM content c, content_folder_tbl cf"
            ' dbo.splitid turns the comma-separated id string into rows, so the whole list travels
            ' as one NVarChar parameter instead of being pasted into the SQL.
            sWhereSql = " WHERE c.content_id IN (select id from dbo.splitid(@ContentStringIDs, ',')) AND cf.folder_id = c.folder_id AND c.content_language = @content_language "
            ' The folder filter and its parameter are added only for a non-empty folder list. The
            ' same condition guards the parameter below, so the text and the parameters stay in
            ' step.
            If folderIDs <> "" Then
                sWhereSql = sWhereSql & "AND c.folder_id IN (select id from dbo.splitid(@folderIDs, ',')) "
            End If
            ' Only "asc", "ascending" or "1", in any letter case, give ascending order. Any other
            ' value, including empty, gives DESC.
            If LCase(OrderByDir) = "asc" Or LCase(OrderByDir) = "ascending" Or LCase(OrderByDir) = "1" Then
                sqlOrder = "ASC"
            Else
                sqlOrder = "DESC"
            End If
            ' The sort column is picked from a fixed set of names, and anything unrecognised sorts
            ' by title. Only these fixed column names and ASC/DESC are ever concatenated into the
            ' statement.
            Select Case LCase(orderby)
                Case "title"
                    cTitle = "c.content_title"
                Case "datecreated"
                    cTitle = "c.date_created"
                Case "datemodified"
                    cTitle = "c.last_edit_date"
                Case "startdate"
                    cTitle = "c.go_live"
                Case "authorlname"
                    cTitle = "c.last_edit_lname"
                Case "authorfname"
                    cTitle = "c.last_edit_fname"
                Case Else
                    cTitle = "c.content_title"
            End Select
            sSQL = sSQL & sFromSql & sWhereSql
            sSQL = sSQL & " ORDER BY " & cTitle & " " & sqlOrder & " "
            Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New SqlCommand(sSQL, connection)
                    cmd.CommandType = CommandType.Text
                    cmd.Parameters.Add("@content_language", SqlDbType.Int).Value = ContentLanguage
                    cmd.Parameters.Add("@ContentStringIDs", SqlDbType.NVarChar).Value = ContentStringIDs
                    If folderIDs <> "" Then
                        cmd.Parameters.Add("@folderIDs", SqlDbType.NVarChar).Value = folderIDs
                    End If
                    connection.Open()
                    Using dr As SqlDataReader = cmd.ExecuteReader()
                        Do While dr.Read()
                            container = New Collection
                            ' Each row becomes a keyed Collection. The keys are the contract with
                            ' callers, so renaming one breaks whatever reads it.
                            container.Add(Convert.ToInt64(dr("content_id")), "ContentID")
                            container.Add(CInt(dr("content_language")), "ContentLanguage")
                            ' The language is stored twice, under "ContentLanguage" and
                            ' "Language", so callers using either key find it.
                            container.Add(CInt(dr("content_language")), "Language")
                            container.Add(EkFunctions.ReadDbString(dr("content_title")), "ContentTitle")
                            container.Add(EkFunctions.ReadDbString(dr("last_edit_fname")), "EditorFname")
                            container.Add(EkFunctions.ReadDbString(dr("last_edit_lname")), "EditorLname")

                            ' Generates Thumbnail 
                            container.Add(EkFunctions.ReadDbString(dr("image")), "Image")

                            ' The thumbnail is derived from the "Image" value just added, so that
                            ' line must stay before this one.
                            container.Add(EkFunctions.GetThumbnailForContent(container("Image")), "ImageThumbnail")
                            container.Add(EkFunctions.ReadDbString(dr("last_edit_comment")), "Comment")

                            container.Add(EkFunctions.ReadDbDate(dr("last_edit_date")), "DateModified")
                            ' Display dates use GetValidContentLanguage and the user's time zone.
                            ' The raw date is read back from the container, so each raw value must
                            ' be added before its display form.
                            container.Add(EkFunctions.FormatDisplayDate(container("DateModified"), GetValidContentLanguage(), m_RequestInfo.UserTimeZone), "DisplayDateModified")
                            container.Add(EkFunctions.ReadDbDate(dr("date_created")), "DateCreated")
                            container.Add(EkFunctions.FormatDisplayDate(container("DateCreated"), GetValidContentLanguage(), m_RequestInfo.UserTimeZone), "DisplayDateCreated")
                            ' A NULL user id is stored as an empty string, otherwise as a Long, so
                            ' callers must allow for both types under "UserID".
                            If IsDBNull(dr("user_id")) Then
                                container.Add("", "UserID")
                            Else
                                container.Add(CLng(dr("user_id")), "UserID")
                            End If
                            container.Add(Convert.ToInt64(dr("folder_id")), "FolderID")

                            ' 0 = no; 1 = yes
                            container.Add(CInt(dr("inherit_permissions")), "Inherited")
                            container.Add(CLng(dr("inherit_permissions_from")), "InheritedFrom")
                            container.Add(EkFunctions.ReadDbString(dr("content_status")), "ContentStatus")
                            container.Add(CInt(dr("private_content")), "PrivateContent")
                            container.Add(EkFunctions.ReadDbString(dr("published")), "Published")
                            container.Add(CLng(dr("content_type")), "ContentType")
                            container.Add(CInt(dr("folder_private_content")), "FolderPrivateContent")

                            ' 0 = no; 1 = yes
                            container.Add(CInt(dr("inherit_xml")), "XmlInherited")

                            container.Add(CLng(dr("inherit_xml_from")), "XmlInheritedFrom")
                            ' go_live and end_date go through FormatDBDate, while the edit and
                            ' creation dates use ReadDbDate. The display forms are built from
                            ' whatever each of these returns.
                            container.Add(EkFunctions.FormatDBDate(dr("go_live")), "GoLive")
                            container.Add(EkFunctions.FormatDisplayDate(container("GoLive"), GetValidContentLanguage(), m_RequestInfo.UserTimeZone), "DisplayGoLive")
                            container.Add(EkFunctions.FormatDBDate(dr("end_date")), "EndDate")

                            ' A NULL end_date_action is stored as 1.
                            If (IsDBNull(dr("end_date_action"))) Then
                                container.Add(1L, "EndDateAction")
                            Else
                                container.Add(CLng(dr("end_date_action")), "EndDateAction")
                            End If

                            container.Add(EkFunctions.FormatDisplayDate(container("EndDate"), GetValidContentLanguage(), m_RequestInfo.UserTimeZone), "DisplayEndDate")
                            container.Add(EkFunctions.ReadDbString(dr("content_html")), "ContentHtml")
                            container.Add(EkFunctions.ReadDbString(dr("content_teaser")), "ContentTeaser")
                            ' Rows are added without keys, so the returned Collection keeps the
                            ' ORDER BY sequence and accepts duplicate ids.
                            collec.Add(container)
                            container = Nothing
                        Loop
                    End Using
                End Using
            End Using
            Return collec
        End Function
        ''' <summary>
        ''' Returns only the content ids whose indexed value at one xpath matches a typed condition,
        ''' ordered by content id. It is the enum-driven counterpart of ecmXpathSearchIO and does
        ''' not join the content tables.
        ''' </summary>
        Public Function ecmXpathContentIDs(ByVal xpath As String, ByVal ContentLanguage As Integer, ByVal valuetype As XMLDataType, ByVal rangetype As XMLSearchRangeType, ByVal rangevalue1 As String, ByVal rangevalue2 As String, ByVal xml_config_id As Long, ByVal folderIDs As String) As Collection
            Dim container As Collection
            Dim collec As New Collection
            Dim sSQL As String, sFromSql As String, sWhereSql As String
            Dim tempYear As String
            Dim tempMonth As String
            Dim tempDay As String
            Dim tempDate As String
            Dim tempDate1 As String
            Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New SqlCommand
                    cmd.Connection = connection
                    cmd.Parameters.Clear()
                    cmd.CommandType = CommandType.Text
                    sSQL = "SELECT content_id "
                    sFromSql = "FROM xml_index "
                    ' Every search is limited to one xpath, language and XML config. The branches
                    ' below only append value conditions to this base.
                    sWhereSql = " WHERE xpath= @xpath AND content_language = @content_language AND xml_config_id = @xml_config_id "
                    cmd.Parameters.Add("@content_language", SqlDbType.Int).Value = ContentLanguage
                    cmd.Parameters.Add("@xml_config_id", SqlDbType.BigInt).Value = xml_config_id
                    cmd.Parameters.Add("@xpath", SqlDbType.NVarChar, 512).Value = xpath
                    ' Folder text and parameter are added together, so an empty folder list simply
                    ' leaves the filter out.
                    If folderIDs <> "" Then
                        sWhereSql = sWhereSql & "AND folder_id IN (select id from dbo.splitid(@folderIDs, ',')) "
                        cmd.Parameters.Add("@folderIDs", SqlDbType.NVarChar).Value = folderIDs
                    End If
                    ' The value type picks the column compared: value_number, value_date,
                    ' value_bool, or value_string for String and all other types.
                    Select Case valuetype
                        Case XMLDataType.Number
                            Select Case rangetype
                                Case XMLSearchRangeType.Equal
                                    sWhereSql = sWhereSql & " AND value_number = @value_number "
                                    ' The range value stays a string inside a BigInt parameter.
                                    ' SqlClient converts it when the command runs, so non-numeric
                                    ' text fails at execution, not here.
                                    cmd.Parameters.Add("@value_number", SqlDbType.BigInt).Value = rangevalue1
                                Case XMLSearchRangeType.GreaterThan
                                    sWhereSql = sWhereSql & " AND value_number > @value_number "
                                    cmd.Parameters.Add("@value_number", SqlDbType.BigInt).Value = rangevalue1
                                Case XMLSearchRangeType.LessThan
                                    sWhereSql = sWhereSql & " AND value_number < @value_number "
                                    cmd.Parameters.Add("@value_number", SqlDbType.BigInt).Value = rangevalue1
                                Case Else
                                    ' Any range type other than Equal, GreaterThan or LessThan is
                                    ' treated as an exclusive range. With bounds 10 and 20, values
                                    ' 11 to 19 match, but 10 and 20 do not.
                                    sWhereSql = sWhereSql & " AND value_number > @value_number1 AND value_number < @value_number2 "
                                    cmd.Parameters.Add("@value_number1", SqlDbType.BigInt).Value = rangevalue1
                                    cmd.Parameters.Add("@value_number2", SqlDbType.BigInt).Value = rangevalue2
                            End Select
                        Case XMLDataType.DateTime
                            Select Case rangetype
                                Case XMLSearchRangeType.Equal
                                    ' The date text is sliced by position: characters 7-10, 4-5
                                    ' and 1-2, as in a "dd/mm/yyyy" string.
                                    tempYear = Mid(rangevalue1, 7, 4)
                                    tempMonth = Mid(rangevalue1, 4, 2)
                                    tempDay = Mid(rangevalue1, 1, 2)
                                    ' The slices are joined as year, then characters 1-2, then
                                    ' characters 4-5. For example, "05/03/2021" becomes
                                    ' "2021-05-03 00:00:00", which FormatDate then prepares for
                                    ' the provider.
                                    tempDate = tempYear & "-" & tempDay & "-" & tempMonth & " 00:00:00"
                                    sWhereSql = sWhereSql & " AND value_date = @value_date "
                                    ' EkFunctions.FormatDate receives the provider's invariant
                                    ' name, so the parameter value is produced in the form chosen
                                    ' for that database provider.
                                    cmd.Parameters.Add("@value_date", SqlDbType.DateTime).Value = EkFunctions.FormatDate(tempDate, m_RequestInfo.ProviderInvariantName)
                                Case XMLSearchRangeType.GreaterThan
                                    tempYear = Mid(rangevalue1, 7, 4)
                                    tempMonth = Mid(rangevalue1, 4, 2)
                                    tempDay = Mid(rangevalue1, 1, 2)
                                    tempDate = tempYear & "-" & tempDay & "-" & tempMonth & " 00:00:00"
                                    sWhereSql = sWhereSql & " AND value_date > @value_date "
                                    cmd.Parameters.Add("@value_date", SqlDbType.DateTime).Value = EkFunctions.FormatDate(tempDate, m_RequestInfo.ProviderInvariantName)
                                Case XMLSearchRangeType.LessThan
                                    tempYear = Mid(rangevalue1, 7, 4)
                                    tempMonth = Mid(rangevalue1, 4, 2)
                                    tempDay = Mid(rangevalue1, 1, 2)
                                    tempDate = tempYear & "-" & tempDay & "-" & tempMonth & " 00:00:00"
                                    sWhereSql = sWhereSql & " AND value_date < @value_date "
                                    cmd.Parameters.Add("@value_date", SqlDbType.DateTime).Value = EkFunctions.FormatDate(tempDate, m_RequestInfo.ProviderInvariantName)
                                Case Else
                                    tempYear = Mid(rangevalue1, 7, 4)
                                    tempMonth = Mid(rangevalue1, 4, 2)
                                    tempDay = Mid(rangevalue1, 1, 2)
                                    tempDate = tempYear & "-" & tempDay & "-" & tempMonth & " 00:00:00"
                                    ' The second bound is sliced the same way from rangevalue2 and
                                    ' goes into tempDate1. Both bounds are exclusive, as in the
                                    ' numeric range.
                                    tempYear = Mid(rangevalue2, 7, 4)
                                    tempMonth = Mid(rangevalue2, 4, 2)
                                    tempDay = Mid(rangevalue2, 1, 2)
                                    tempDate1 = tempYear & "-" & tempDay & "-" & tempMonth & " 00:00:00"
                                    sWhereSql = sWhereSql & " AND value_date > @value_date1 AND value_date < @value_date2 "
                                    cmd.Parameters.Add("@value_date1", SqlDbType.DateTime).Value = EkFunctions.FormatDate(tempDate, m_RequestInfo.ProviderInvariantName)
                                    cmd.Parameters.Add("@value_date2", SqlDbType.DateTime).Value = EkFunctions.FormatDate(tempDate1, m_RequestInfo.ProviderInvariantName)
                            End Select
                        Case XMLDataType.Boolean
                            ' Only the exact text "True" matches value_bool = 1. "true", "1" or an
                            ' empty string all search for 0. No parameter is needed because the
                            ' literal is fixed.
                            If rangevalue1 = "True" Then
                                sWhereSql = sWhereSql & " AND value_bool =1 "
                            Else
                                sWhereSql = sWhereSql & " AND value_bool =0 "
                            End If
                        Case XMLDataType.String
                            Dim keywordArray() As String
                            ' For the String type, rangevalue1 is treated as a comma-separated
                            ' list of exact values.
                            keywordArray = Split(rangevalue1, ",")
                            ' A value without commas gives a single-element array, so it takes
                            ' this branch. An empty string also gives one element and searches for
                            ' an empty value_string.
                            If keywordArray.Length = 1 Then
                                sWhereSql = sWhereSql & " AND value_string = @value_string "
                                cmd.Parameters.Add("@value_string", SqlDbType.NVarChar, 2000).Value = EkFunctions.GetDbString(rangevalue1, -1, True)
                            Else
                                sWhereSql = sWhereSql & " AND ("
                                ' Each keyword gets its own numbered parameter joined by OR. For
                                ' example, "red,blue" produces "( value_string = @value_string0 OR
                                ' value_string = @value_string1 )".
                                For i As Integer = 0 To UBound(keywordArray)
                                    sWhereSql = sWhereSql & " value_string = @value_string" & i.ToString()
                                    cmd.Parameters.Add("@value_string" & i.ToString(), SqlDbType.NVarChar, 2000).Value = EkFunctions.GetDbString(keywordArray(i), -1, True)
                                    If i <> UBound(keywordArray) Then
                                        sWhereSql = sWhereSql & " OR "
                                    End If
                                Next
                                sWhereSql = sWhereSql & " ) "
                            End If
                        ' Types other than Number, DateTime, Boolean and String compare
                        ' value_string, either exactly or as a substring.
                        Case Else
                            Select Case rangetype
                                Case XMLSearchRangeType.ExactPhrase
                                    sWhereSql = sWhereSql & " AND value_string = @value_string "
                                    cmd.Parameters.Add("@value_string", SqlDbType.NVarChar, 2000).Value = EkFunctions.GetDbString(rangevalue1, -1, True)
                                Case Else
                                    sWhereSql = sWhereSql & " AND (value_string LIKE @value_string) "
                                    ' Any range type other than ExactPhrase wraps the value in %
                                    ' signs. "blue" matches "navy blue shirt", and any % or _
                                    ' inside the value also acts as a LIKE wildcard.
                                    cmd.Parameters.Add("@value_string", SqlDbType.NVarChar, 2000).Value = String.Format("%{0}%", EkFunctions.GetDbString(rangevalue1, -1, True))
                            End Select
                    End Select

                    sSQL = sSQL & sFromSql & sWhereSql
                    ' The statement is assembled only after all branches have added their
                    ' parameters, and the command text is set just before opening the connection.
                    sSQL = sSQL & " ORDER BY content_id"
                    cmd.CommandText = sSQL
                    connection.Open()
                    Using dr As SqlDataReader = cmd.ExecuteReader()
                        Do While dr.Read()
                            container = New Collection
                            container.Add(Convert.ToInt64(dr("content_id")), "ContentID")
                            ' Each id is wrapped in its own Collection under "ContentID", matching
                            ' the key used by the display searches.
                            collec.Add(container)
                            container = Nothing
                        Loop
                    End Using
                End Using
            End Using
            Return collec
        End Function
        ''' <summary>
        ''' Same typed xpath search as ecmXpathContentIDs, but driven by lower-cased strings. It
        ''' joins content and folder data to return full display rows sorted like
        ''' ecmIndexSearchDisplayIO.
        ''' </summary>
        Public Function ecmXpathSearchIO(ByVal xpath As String, ByVal ContentLanguage As Integer, ByVal valuetype As String, ByVal rangetype As String, ByVal rangevalue1 As String, ByVal rangevalue2 As String, ByVal xml_config_id As Long, ByVal folderIDs As String, ByVal orderby As String, ByVal OrderByDir As String) As Collection
            Dim container As Collection
            Dim collec As New Collection
            Dim cTitle As String = ""
            Dim sqlOrder As String = ""

            Dim sSQL As String, sFromSql As String, sWhereSql As String
            Dim tempYear As String
            Dim tempMonth As String
            Dim tempDay As String
            Dim tempDate As String
            Dim tempDate2 As String
            Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
                Using command As New SqlCommand
                    command.Connection = connection
                    command.Parameters.Clear()
                    command.CommandType = CommandType.Text
                    sSQL = GetContentBaseSelectStr(True)
                    ' The comma joins are tied together by the WHERE clause: content to index by
                    ' id and language, and content to its folder row.
                    sFromSql = "FROM content c, xml_index x, content_folder_tbl cf"
                    ' Both x.content_language and c.content_language must equal the requested
                    ' language, so an index row never pairs with another language version of the
                    ' content.
                    sWhereSql = " WHERE c.content_id = x.content_id AND cf.folder_id = c.folder_id AND x.content_language = @content_language AND c.content_language = x.content_language AND x.xml_config_id = @xml_config_id AND x.xpath = @xpath "
                    command.Parameters.Add("@content_language", SqlDbType.Int).Value = ContentLanguage
                    command.Parameters.Add("@xml_config_id", SqlDbType.BigInt).Value = xml_config_id
                    command.Parameters.Add("@xpath", SqlDbType.NVarChar, 512).Value = xpath

                    If folderIDs <> "" Then
                        sWhereSql = sWhereSql & " AND c.folder_id IN (select id from dbo.splitid(@folderIDs, ',')) "
                        command.Parameters.Add("@folderIDs", SqlDbType.NVarChar).Value = folderIDs
                    End If
                    ' Recognised value types are "number", "date" and "boolean". Any other text,
                    ' including "string" or empty, falls through to the string comparison.
                    Select Case LCase(valuetype)
                        Case "number"
                            ' Range type names are "equal", "greater_than" and "less_than".
                            ' Anything else becomes an exclusive between using both range values.
                            Select Case LCase(rangetype)
                                Case "equal"
                                    sWhereSql = sWhereSql & " AND x.value_number = @value_number "
                                    command.Parameters.Add("@value_number", SqlDbType.BigInt).Value = rangevalue1
                                Case "greater_than"
                                    sWhereSql = sWhereSql & " AND x.value_number > @value_number "
                                    command.Parameters.Add("@value_number", SqlDbType.BigInt).Value = rangevalue1

                                Case "less_than"
                                    sWhereSql = sWhereSql & " AND x.value_number < @value_number "
                                    command.Parameters.Add("@value_number", SqlDbType.BigInt).Value = rangevalue1

                                Case Else
                                    sWhereSql = sWhereSql & " AND x.value_number > @value_number1 AND x.value_number < @value_number2 "
                                    command.Parameters.Add("@value_number1", SqlDbType.BigInt).Value = rangevalue1
                                    command.Parameters.Add("@value_number2", SqlDbType.BigInt).Value = rangevalue2
                            End Select

                        ' Dates are sliced and reassembled exactly as in ecmXpathContentIDs, so
                        ' "05/03/2021" becomes "2021-05-03 00:00:00" before FormatDate.
                        Case "date"
                            Select Case LCase(rangetype)
                                Case "equal"
                                    tempYear = Mid(rangevalue1, 7, 4)
                                    tempMonth = Mid(rangevalue1, 4, 2)
                                    tempDay = Mid(rangevalue1, 1, 2)
                                    tempDate = tempYear & "-" & tempDay & "-" & tempMonth & " 00:00:00"
                                    sWhereSql = sWhereSql & " AND x.value_date = @value_date "
                                    command.Parameters.Add("@value_date", SqlDbType.DateTime).Value = EkFunctions.FormatDate(tempDate, m_RequestInfo.ProviderInvariantName)
                                Case "greater_than"
                                    tempYear = Mid(rangevalue1, 7, 4)
                                    tempMonth = Mid(rangevalue1, 4, 2)
                                    tempDay = Mid(rangevalue1, 1, 2)
                                    tempDate = tempYear & "-" & tempDay & "-" & tempMonth & " 00:00:00"
                                    sWhereSql = sWhereSql & " AND x.value_date > @value_date "
                                    command.Parameters.Add("@value_date", SqlDbType.DateTime).Value = EkFunctions.FormatDate(tempDate, m_RequestInfo.ProviderInvariantName)
                                Case "less_than"
                                    tempYear = Mid(rangevalue1, 7, 4)
                                    tempMonth = Mid(rangevalue1, 4, 2)
                                    tempDay = Mid(rangevalue1, 1, 2)
                                    tempDate = tempYear & "-" & tempDay & "-" & tempMonth & " 00:00:00"
                                    sWhereSql = sWhereSql & " AND x.value_date < @value_date "
                                    command.Parameters.Add("@value_date", SqlDbType.DateTime).Value = EkFunctions.FormatDate(tempDate, m_RequestInfo.ProviderInvariantName)
                                Case Else
                                    tempYear = Mid(rangevalue1, 7, 4)
                                    tempMonth = Mid(rangevalue1, 4, 2)
                                    tempDay = Mid(rangevalue1, 1, 2)
                                    tempDate = tempYear & "-" & tempDay & "-" & tempMonth & " 00:00:00"
                                    tempYear = Mid(rangevalue2, 7, 4)
                                    tempMonth = Mid(rangevalue2, 4, 2)
                                    tempDay = Mid(rangevalue2, 1, 2)
                                    tempDate2 = tempYear & "-" & tempDay & "-" & tempMonth & " 00:00:00"
                                    sWhereSql = sWhereSql & " AND x.value_date > @value_date1 AND x.value_date < @value_date2 "
                                    command.Parameters.Add("@value_date1", SqlDbType.DateTime).Value = EkFunctions.FormatDate(tempDate, m_RequestInfo.ProviderInvariantName)
                                    command.Parameters.Add("@value_date2", SqlDbType.DateTime).Value = EkFunctions.FormatDate(tempDate2, m_RequestInfo.ProviderInvariantName)
                            End Select
                        ' As in ecmXpathContentIDs, only the exact text "True" selects value_bool
                        ' = 1.
                        Case "boolean"
                            If rangevalue1 = "True" Then
                                sWhereSql = sWhereSql & " AND x.value_bool =1 "
                            Else
                                sWhereSql = sWhereSql & " AND x.value_bool =0 "
                            End If
                        Case Else
                            Select Case LCase(rangetype)
                                Case "exact_phrase"
                                    sWhereSql = sWhereSql & " AND x.value_string = @value_string "
                                    ' This exact-phrase parameter has no declared size, unlike the
                                    ' 2000-character parameter on the LIKE branch.
                                    command.Parameters.Add("@value_string", SqlDbType.NVarChar).Value = EkFunctions.GetDbString(rangevalue1, -1, True)
                                Case Else
                                    ' Any range type other than "exact_phrase" performs a contains
                                    ' match using % on both sides.
                                    sWhereSql = sWhereSql & " AND ( x.value_string LIKE @value_string )"
                                    command.Parameters.Add("@value_string", SqlDbType.NVarChar, 2000).Value = String.Format("%{0}%", EkFunctions.GetDbString(rangevalue1, -1, True))
                            End Select
                    End Select

                    ' Direction and sort column follow the same rules as ecmIndexSearchDisplayIO:
                    ' ascending only for "asc", "ascending" or "1", and title when the name is
                    ' unknown.
                    If LCase(OrderByDir) = "asc" Or LCase(OrderByDir) = "ascending" Or LCase(OrderByDir) = "1" Then
                        sqlOrder = "ASC"
                    Else
                        sqlOrder = "DESC"
                    End If
                    Select Case LCase(orderby)
                        Case "title"
                            cTitle = "c.content_title"
                        Case "datecreated"
                            cTitle = "c.date_created"
                        Case "datemodified"
                            cTitle = "c.last_edit_date"
                        Case "startdate"
                            cTitle = "c.go_live"
                        Case "authorlname"
                            cTitle = "c.last_edit_lname"
                        Case "authorfname"
                            cTitle = "c.last_edit_fname"
                        Case Else
                            cTitle = "c.content_title"
                    End Select
                    sSQL = sSQL & sFromSql & sWhereSql
                    sSQL = sSQL & " ORDER BY " & cTitle & " " & sqlOrder & " "

                    command.CommandText = sSQL
                    connection.Open()
                    ' Rows are mapped to the same keys as ecmIndexSearchDisplayIO, so callers can
                    ' treat results from either search the same way.
                    Using dr As SqlDataReader = command.ExecuteReader()
                        Do While dr.Read()
                            container = New Collection
                            container.Add(Convert.ToInt64(dr("content_id")), "ContentID")
                            container.Add(CInt(dr("content_language")), "ContentLanguage")
                            container.Add(CInt(dr("content_language")), "Language")
                            container.Add(EkFunctions.ReadDbString(dr("content_title")), "ContentTitle")
                            container.Add(EkFunctions.ReadDbString(dr("last_edit_fname")), "EditorFname")
                            container.Add(EkFunctions.ReadDbString(dr("last_edit_lname")), "EditorLname")

                            ' Generates Thumbnail 
                            container.Add(EkFunctions.ReadDbString(dr("image")), "Image")

                            container.Add(EkFunctions.GetThumbnailForContent(container("Image")), "ImageThumbnail")
                            container.Add(EkFunctions.ReadDbString(dr("last_edit_comment")), "Comment")

                            container.Add(EkFunctions.ReadDbDate(dr("last_edit_date")), "DateModified")
                            container.Add(EkFunctions.FormatDisplayDate(container("DateModified"), GetValidContentLanguage(), m_RequestInfo.UserTimeZone), "DisplayDateModified")
                            container.Add(EkFunctions.ReadDbDate(dr("date_created")), "DateCreated")
                            container.Add(EkFunctions.FormatDisplayDate(container("DateCreated"), GetValidContentLanguage(), m_RequestInfo.UserTimeZone), "DisplayDateCreated")
                            If IsDBNull(dr("user_id")) Then
                                container.Add("", "UserID")
                            Else
                                container.Add(Convert.ToInt64(dr("user_id")), "UserID")
                            End If
                            container.Add(Convert.ToInt64(dr("folder_id")), "FolderID")

                            ' 0 = no; 1 = yes
                            container.Add(CInt(dr("inherit_permissions")), "Inherited")
                            container.Add(CLng(dr("inherit_permissions_from")), "InheritedFrom")
                            container.Add(EkFunctions.ReadDbString(dr("content_status")), "ContentStatus")
                            container.Add(CInt(dr("private_content")), "PrivateContent")
                            container.Add(EkFunctions.ReadDbString(dr("published")), "Published")
                            container.Add(CLng(dr("content_type")), "ContentType")
                            container.Add(CInt(dr("folder_private_content")), "FolderPrivateContent")

                            ' 0 = no; 1 = yes
                            container.Add(CInt(dr("inherit_xml")), "XmlInherited")

                            container.Add(CLng(dr("inherit_xml_from")), "XmlInheritedFrom")
                            container.Add(EkFunctions.FormatDBDate(dr("go_live")), "GoLive")
                            container.Add(EkFunctions.FormatDisplayDate(container("GoLive"), GetValidContentLanguage(), m_RequestInfo.UserTimeZone), "DisplayGoLive")
                            container.Add(EkFunctions.FormatDBDate(dr("end_date")), "EndDate")

                            If (IsDBNull(dr("end_date_action"))) Then
                                container.Add(1L, "EndDateAction")
                            Else
                                container.Add(CLng(dr("end_date_action")), "EndDateAction")
                            End If

                            container.Add(EkFunctions.FormatDisplayDate(container("EndDate"), GetValidContentLanguage(), m_RequestInfo.UserTimeZone), "DisplayEndDate")
                            container.Add(EkFunctions.ReadDbString(dr("content_html")), "ContentHtml")
                            container.Add(EkFunctions.ReadDbString(dr("content_teaser")), "ContentTeaser")
                            ' Entries are unkeyed, so the order of the ORDER BY clause is
                            ' preserved.
                            collec.Add(container)
                            container = Nothing
                        Loop
                    End Using
                End Using
            End Using
            Return collec
        End Function
        ''' <summary>
        ''' Builds the distinct indexed values at one xpath for a language and config, for filling a
        ''' choice list, optionally limited to folders.
        ''' </summary>
        Public Function IndexGetDropDownListIO(ByVal xpath As String, ByVal xml_config_id As Long, ByVal ContentLanguage As Integer, ByVal folderIDs As String) As Collection
            Dim container As Collection
            Dim collec As New Collection
            Dim sSQL As String, sFromSql As String, sWhereSql As String
            ' DISTINCT covers all four value columns together, so one value stored under two
            ' different types appears twice.
            sSQL = "SELECT distinct value_string, value_number, value_date, value_bool "
            sFromSql = " FROM xml_index "
            sWhereSql = " WHERE xpath = @xpath AND content_language = @content_language AND xml_config_id = @xml_config_id "
            If folderIDs <> "" Then
                sWhereSql = sWhereSql & " AND folder_id IN ( select id from dbo.splitid(@folderIDs, ',') ) "
            End If
            sSQL = sSQL & sFromSql & sWhereSql
            ' Rows are sorted by value_string, so rows whose string column is NULL come first
            ' under SQL Server's NULL ordering.
            sSQL = sSQL & " ORDER BY value_string"
            Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New SqlCommand(sSQL, connection)
                    cmd.CommandType = CommandType.Text
                    ' val is declared outside the loop. A row whose four columns are all NULL
                    ' keeps the previous row's text, or "" on the first row.
                    Dim val As String = ""
                    cmd.Parameters.Add("@xml_config_id", SqlDbType.BigInt).Value = xml_config_id
                    cmd.Parameters.Add("@xpath", SqlDbType.NVarChar, 512).Value = xpath
                    cmd.Parameters.Add("@content_language", SqlDbType.Int).Value = ContentLanguage
                    If folderIDs <> "" Then
                        cmd.Parameters.Add("@folderIDs", SqlDbType.NVarChar).Value = folderIDs
                    End If
                    connection.Open()
                    Using dr As SqlDataReader = cmd.ExecuteReader()
                        Do While dr.Read()
                            container = New Collection
                            ' The first non-NULL column wins in the order string, number, date,
                            ' bool, and is converted to text implicitly.
                            If Not (IsDBNull(dr("value_string"))) Then
                                val = dr("value_string")
                            ElseIf Not (IsDBNull(dr("value_number"))) Then
                                val = dr("value_number")
                            ElseIf Not (IsDBNull(dr("value_date"))) Then
                                val = dr("value_date")
                            ElseIf Not (IsDBNull(dr("value_bool"))) Then
                                val = dr("value_bool")
                            End If

                            ' Whatever column it came from, the text is stored under the
                            ' "value_string" key.
                            container.Add(val, "value_string")
                            collec.Add(container)
                            container = Nothing
                        Loop
                    End Using
                End Using
            End Using
            Return collec
        End Function
        ''' <summary>
        ''' Rewrites the label of each listed definition for the current request language through
        ''' cms_update_xpaths. Items must not be Nothing, because the loop has no guard.
        ''' </summary>
        Public Sub SetXpathLabels(ByVal XMLConfigID As Long, ByVal Items As Collection)
            Using connection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using cmdObj As New SqlClient.SqlCommand("cms_update_xpaths", connection)
                    cmdObj.CommandType = CommandType.StoredProcedure
                    connection.Open()

                    Dim item As Collection
                    For Each item In Items
                        cmdObj.Parameters.Clear()
                        ' The ID goes through ToString before conversion, so a numeric or text
                        ' "ID" both work, while a missing key throws.
                        cmdObj.Parameters.Add("@index_config_id", SqlDbType.BigInt).Value = Convert.ToInt64(item("ID").ToString)
                        cmdObj.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                        cmdObj.Parameters.Add("@label", SqlDbType.NVarChar, 255).Value = EkFunctions.GetDbString(item("label"), -1, True)
                        cmdObj.ExecuteNonQuery()
                    Next
                End Using
            End Using
        End Sub
        ''' <summary>
        ''' Replaces the index rows of one content item in the current language: it deletes the old
        ''' rows, then inserts one row per item of cItems.
        ''' </summary>
        Public Sub IndexDoc(ByVal XMLConfigID As Long, ByVal DocID As Long, ByVal FolderID As Long, ByVal cItems As Collection)
            Using connection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                ' The delete runs on its own connection, which is closed before the inserts begin.
                ' If an insert fails later, the item keeps only the rows inserted so far.
                Using updateCmd As New SqlClient.SqlCommand("DELETE FROM xml_index WHERE content_id = @content_id AND content_language = @content_language", connection)
                    updateCmd.CommandType = CommandType.Text
                    updateCmd.Parameters.Add("@content_id", SqlDbType.BigInt).Value = DocID
                    updateCmd.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                    connection.Open()
                    updateCmd.ExecuteNonQuery()
                End Using
            End Using

            ' The inserts use GetDBConnection and GetDBCommand rather than SqlConnection directly.
            ' Both are disposed together at the end of this Using.
            Using connection As DbConnection = GetDBConnection(), command As DbCommand = GetDBCommand(connection, "cms_addxmlindex")
                connection.Open()
                Dim item As Collection

                For Each item In cItems
                    command.Parameters.Clear()
                    ' Parameters are rebuilt for every item. Only one value_* parameter is added
                    ' per item, so the others are not sent at all.
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("xml_config_id", XMLConfigID, DbType.Int64, 8))
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("xpath", EkFunctions.GetDbString(item("xpath"), -1, True), DbType.String, 1024))
                    ' xpath_exp is always sent as an empty string.
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("xpath_exp", "", DbType.String, 1024))
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("content_id", DocID, DbType.Int64, 8))
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("content_language", m_RequestInfo.ContentLanguage, DbType.Int32, 4))
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("folder_id", FolderID, DbType.Int64, 8))

                    ' The item type is matched in lower case. Any type other than "numeric",
                    ' "date" or "boolean" is stored as a string.
                    Select Case item("type").ToString().ToLower()
                        Case "numeric"
                            command.Parameters.Add(SqlDbParameter.SqlInParameter("value_number", Convert.ToDouble(EkFunctions.GetDbString(item("value"), -1, True)), DbType.Double, 8))
                        Case "date"
                            ' Date values go through Convert.ToDateTime, which parses with the
                            ' current culture.
                            command.Parameters.Add(SqlDbParameter.SqlInParameter("value_date", Convert.ToDateTime(item("value")), DbType.DateTime, 8))
                        Case "boolean"
                            ' CBool accepts values such as "True", "False" or numbers, and the
                            ' result is stored as 1 or 0.
                            If CBool(item("value")) Then
                                command.Parameters.Add(SqlDbParameter.SqlInParameter("value_bool", 1, DbType.Int32, 4))
                            Else
                                command.Parameters.Add(SqlDbParameter.SqlInParameter("value_bool", 0, DbType.Int32, 4))
                            End If
                        Case Else
                            ' String values are cut to 2000 characters to fit the parameter size.
                            ' Longer text ends with "...", as TruncateString shows.
                            command.Parameters.Add(SqlDbParameter.SqlInParameter("value_string", TruncateString(EkFunctions.GetDbString(item("value"), -1, True), 2000), DbType.String, 2000))
                    End Select

                    command.ExecuteNonQuery()
                Next

            End Using
        End Sub

        ''' <summary>
        ''' Shortens value to TruncateSize characters, including a trailing "...". For example, a
        ''' 2500-character value with size 2000 keeps its first 1997 characters plus "...", giving
        ''' 2000 in total. A size of 0 or less returns value unchanged.
        ''' </summary>
        Private Function TruncateString(ByVal value As String, ByVal TruncateSize As Int32) As String
            If TruncateSize > 0 AndAlso value.Length > TruncateSize Then
                value = value.Substring(0, TruncateSize - 3) & "..."
            End If
            Return value
        End Function

        ''' <summary>
        ''' Deletes the index rows of one content item, but only in the current request language.
        ''' Other language versions keep their rows.
        ''' </summary>
        Public Sub RemoveIndexDoc(ByVal DocID As Long)
            Using connection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using updateCmd As New SqlClient.SqlCommand("DELETE FROM xml_index WHERE content_id = @content_id AND content_language = @content_language", connection)
                    updateCmd.CommandType = CommandType.Text
                    updateCmd.Parameters.Add("@content_id", SqlDbType.BigInt).Value = DocID
                    updateCmd.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                    connection.Open()
                    updateCmd.ExecuteNonQuery()
                End Using
            End Using
        End Sub
        ''' <summary>
        ''' Deletes every index row of one XML config across all languages and content items.
        ''' </summary>
        Public Sub RemoveAllIndexDoc(ByVal XMLConfigID As Long)
            Using connection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using updateCmd As New SqlClient.SqlCommand("DELETE FROM xml_index WHERE xml_config_id = @xml_config_id", connection)
                    updateCmd.CommandType = CommandType.Text
                    updateCmd.Parameters.Add("@xml_config_id", SqlDbType.BigInt).Value = XMLConfigID
                    connection.Open()
                    updateCmd.ExecuteNonQuery()
                End Using
            End Using
        End Sub
        ''' <summary>
        ''' Gathers the content that uses an XML config, either directly or by XML inheritance from
        ''' those items' folders and subfolders. It returns them through CreateCollectionFromIDnLang
        ''' as id and language pairs.
        ''' </summary>
        Public Function GetAllDocByConfig(ByVal XMLConfigID As Long) As Collection
            Dim collec As New Collection
            Dim coll As New Collection
            Dim itemvalue As New Collection
            Dim result As String = ""
            Dim contentIDs As String = ""
            Dim folderIds() As String
            Dim arPos As Integer = 0
            Dim ContentLanguage As String = ""
            Dim sSQL As String

            ' Content assigned the config directly supplies both the "id:language" pairs and the
            ' starting folder list.
            sSQL = "SELECT content_language, content_id, folder_id FROM content WHERE xml_config_id = @xml_config_id"
            Using connection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New SqlClient.SqlCommand(sSQL, connection)
                    cmd.CommandType = CommandType.Text
                    cmd.Parameters.Add("@xml_config_id", SqlDbType.BigInt).Value = XMLConfigID
                    connection.Open()
                    Using dr As SqlClient.SqlDataReader = cmd.ExecuteReader
                        While dr.Read
                            ContentLanguage = ""
                            If Not (IsDBNull(dr("content_language"))) Then
                                ' The language is kept as text, so an id with a NULL language is
                                ' added without its ":language" suffix.
                                ContentLanguage = dr("content_language")
                            End If
                            If Not (IsDBNull(dr("content_id"))) Then
                                If contentIDs = "" Then
                                    contentIDs = dr("content_id")
                                Else
                                    contentIDs = contentIDs & "," & CStr(dr("content_id"))
                                End If
                                ' Each entry becomes "id:language", for example "10:1033". The
                                ' pieces are joined with commas, so the string matches what
                                ' GetAllContentByFolders returns.
                                If ContentLanguage <> "" Then
                                    contentIDs = contentIDs & ":" & ContentLanguage
                                End If
                            End If

                            ' Folder ids are collected in their own comma list, repeats included,
                            ' one per content row.
                            If Not (IsDBNull(dr("folder_id"))) Then
                                If result = "" Then
                                    result = dr("folder_id")
                                Else
                                    result = result & "," & CStr(dr("folder_id"))
                                End If
                            End If
                        End While
                    End Using
                End Using
            End Using
            ' Folders are only expanded when at least one content row had a folder. Otherwise the
            ' result is just the directly assigned content.
            If result <> "" Then
                folderIds = Split(result, ",")
                result = ""
                For arPos = LBound(folderIds) To UBound(folderIds)
                    If result = "" Then
                        ' Each folder id is expanded by GetAllSubFolderIds, and the results are
                        ' joined with commas into one list for the next query.
                        result = GetAllSubFolderIds(CLng(folderIds(arPos)), "")
                    Else
                        result = result & "," & GetAllSubFolderIds(CLng(folderIds(arPos)), "")
                    End If
                Next
                If contentIDs = "" Then
                    ' Only content in those folders that inherits its XML setting is added. An
                    ' item found both ways appears twice in the string.
                    contentIDs = GetAllContentByFolders(result, "xml")
                Else
                    contentIDs = contentIDs & "," & GetAllContentByFolders(result, "xml")
                End If
            End If
            If contentIDs <> "" Then
                ' CreateCollectionFromIDnLang drops repeated "id:language" keys, so items found
                ' both directly and through a folder appear once.
                collec = CreateCollectionFromIDnLang(contentIDs)
            End If
            Return collec
        End Function
        ''' <summary>
        ''' Returns "id:language" pairs, joined by commas, for content in the given comma-separated
        ''' folders, optionally limited to items that inherit their XML setting, permissions, or
        ''' both.
        ''' </summary>
        Public Function GetAllContentByFolders(ByVal strFolderIds As String, ByVal Inheritance As String) As String
            Dim sql As String = ""
            Dim where As String = ""
            Dim val As String = ""
            where = " WHERE folder_id IN (select id from dbo.splitid(@folderIDs, ',')) "
            ' Only "xml", "permissions" and "xml, permissions" (spacing included, any case) add a
            ' filter. Any other value returns all content in the folders.
            Select Case LCase(Inheritance)
                Case "xml"
                    where = where & " AND inherit_xml  <> 0 "
                Case "permissions"
                    where = where & " AND inherit_permissions  <> 0 "
                Case "xml, permissions"
                    where = where & " AND inherit_xml  <> 0 AND inherit_permissions  <> 0 "
            End Select
            sql = "SELECT content_id, content_language from content " & where
            Using connection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New SqlClient.SqlCommand(sql, connection)
                    cmd.CommandType = CommandType.Text
                    cmd.Parameters.Add("@folderIDs", SqlDbType.NVarChar).Value = strFolderIds
                    connection.Open()
                    Using dr As SqlClient.SqlDataReader = cmd.ExecuteReader()
                        While dr.Read()
                            If (val = "") Then
                                val = dr("content_id")
                            Else
                                val = val & "," & CStr(dr("content_id"))
                            End If
                            ' The language is appended right after the id, so three rows produce,
                            ' for example, "10:1033,12:1033,15:1036".
                            val = val & ":" & CStr(dr("content_language"))
                        End While
                    End Using
                End Using
            End Using
            Return val
        End Function
        ''' <summary>
        ''' Turns an "id:language,id:language" string into a Collection of Collections holding
        ''' "ContentID" and "ContentLanguage" as strings, keyed by "id:language".
        ''' </summary>
        Public Function CreateCollectionFromIDnLang(ByVal strList As String) As Collection
            Dim arItem() As String
            Dim i As Integer
            Dim collec As New Collection
            Dim collec1 As New Collection
            Dim arTemp() As String

            ' With Resume Next, any statement that raises is skipped. A duplicate key leaves out
            ' the repeat, and an entry without a colon fails on arTemp(1), so its entry is never
            ' added.
            On Error Resume Next
            arItem = Split(strList, ",")
            For i = LBound(arItem) To UBound(arItem)
                arTemp = Split(arItem(i), ":")
                collec1 = New Collection()
                collec1.Add(arTemp(0), "ContentID")
                collec1.Add(arTemp(1), "ContentLanguage")
                ' For the input "10:1033,10:1033,12:1033", the second add of key "10:1033" fails
                ' and is skipped, so the result has two entries.
                collec.Add(collec1, arTemp(0) & ":" & arTemp(1))
            Next
            Return collec
        End Function
        ''' <summary>
        ''' Hands a full reindex of one config to AssetManagementService, but only when
        ''' EkFunctions.IsContextValid() returns True. Otherwise the call does nothing.
        ''' </summary>
        Public Sub ReIndexAllDocs(ByVal configID As Long)
            If EkFunctions.IsContextValid() Then
                Dim amService As New AssetManagement.AssetManagementService
                amService.ReIndexAllDocs(configID)
            End If
        End Sub

        ''' <summary>
        ''' Loads the designer package of one config with get_smartformconfig and converts it into
        ''' field descriptions. Any database or conversion error is swallowed, giving an empty list.
        ''' </summary>
        Friend Function GetXmlFieldData(ByVal configId As Long) As List(Of XmlFieldData)
            Dim returnData As New List(Of XmlFieldData)

            Using connection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Try
                    Using cmd As New SqlClient.SqlCommand("get_smartformconfig", connection)
                        cmd.CommandType = CommandType.StoredProcedure
                        cmd.Parameters.Add(New SqlClient.SqlParameter("inXmlColId", DbType.String)).Value = configId
                        connection.Open()
                        Using reader As IDataReader = cmd.ExecuteReader
                            ' Only the first row returned is used, and no row means an empty list.
                            If reader.Read() Then
                                Try
                                    ' The package is read from the second column (ordinal 1). A
                                    ' NULL there makes GetString throw, which the inner Catch
                                    ' swallows.
                                    Dim packageXml As String = reader.GetString(1)
                                    returnData.AddRange(GetXmlFieldData(packageXml))
                                Catch ex As Exception
                                End Try
                            End If
                        End Using
                    End Using
                Catch ex As Exception
                End Try
            End Using

            Return returnData
        End Function

        ''' <summary>
        ''' Converts a designer package into field descriptions by running unpackageDesign.xslt and
        ''' then DesignToFieldList.xslt, both found in the ContentDesigner folder under the physical
        ''' application path.
        ''' </summary>
        Friend Function GetXmlFieldData(ByVal packageXslt As String) As List(Of XmlFieldData)
            Dim returnData As New List(Of XmlFieldData)
            Dim contentDesignerPath As String = EkFunctions.QualifyURL(Me.m_RequestInfo.PhysicalAppPath, "ContentDesigner/")
            ' The first transform is outside any Try, so its errors reach the caller. The configId
            ' overload catches them.
            Dim unpacked As String = EkXml.XSLTransform(packageXslt, EkFunctions.QualifyURL(contentDesignerPath, "unpackageDesign.xslt"), True, False, Nothing, False, Nothing)
            Dim fieldList As String = Nothing
            Try
                ' If the second transform fails, fieldList stays Nothing and the method returns an
                ' empty list.
                fieldList = EkXml.XSLTransform(unpacked, EkFunctions.QualifyURL(contentDesignerPath, "DesignToFieldList.xslt"), True, False, Nothing, False, Nothing)
            Catch ex As Exception
            End Try

            If (Not String.IsNullOrEmpty(fieldList)) Then
                Using reader As XmlReader = XmlReader.Create(New System.IO.StringReader(fieldList))
                    ' ReadToFollowing visits every "field" element in document order, wherever it
                    ' is nested, and each one becomes a single XmlFieldData.
                    While reader.ReadToFollowing("field")
                        Dim fieldData As New XmlFieldData()
                        fieldData.Name = reader.GetAttribute("name")
                        fieldData.DataType = reader.GetAttribute("datatype")
                        fieldData.BaseType = reader.GetAttribute("basetype")
                        fieldData.XPath = reader.GetAttribute("xpath")
                        fieldData.Title = reader.GetAttribute("title")
                        Dim indexed As String = reader.GetAttribute("indexed")
                        ' A missing or blank "indexed" attribute is stored as "False", so Indexed
                        ' always holds text; otherwise the attribute's text is kept as given.
                        If (Not String.IsNullOrWhiteSpace(indexed)) Then
                            fieldData.Indexed = indexed
                        Else
                            fieldData.Indexed = Boolean.FalseString
                        End If
                        returnData.Add(fieldData)
                    End While
                End Using
            End If

            Return returnData
        End Function
    End Class
End Namespace
