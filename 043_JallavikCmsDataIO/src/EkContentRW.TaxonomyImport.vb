' Copies, imports and edits taxonomy trees in the database, partly through direct SQL and stored
' procedures and partly by walking taxonomy XML. Cloning and both import paths follow one pattern:
' create the top node with CreateTaxonomy, then hand each nested Taxonomy element to ProcessNode.
' ProcessNode builds the children depth-first, and each new id becomes the parent of the next
' level. The XML shape assumed throughout is a TaxonomyData element with name, description and
' optional URL, image and template fields, whose Taxonomy children each hold further TaxonomyData
' elements. Each method opens and disposes its own connection, so no connection is shared between
' calls; user and language defaults come from m_RequestInfo.
Partial Public Class EkContentRW
    Inherits EkModuleRW
#Region "Member variables"

#End Region
#Region "Taxonomy Support"

    ''' <summary>
    ''' Returns the id of the new top node, and stays 0 when the source cannot be loaded. A
    ''' synchronized taxonomy of type 0 or 3 is copied wholly in the database by cms_copytaxonomy;
    ''' any other source is loaded as XML and rebuilt node by node under destinationId. With
    ''' DeleteSource the source is removed afterwards, making the call a move.
    ''' </summary>
    Public Function CloneTaxonomy(ByVal sourceId As Long, ByVal destinationId As Long, ByVal LanguageId As Integer, ByVal Depth As Integer, ByVal WithItems As Boolean, ByVal DeleteSource As Boolean) As Long
        Dim newTaxonomyId_out As Long = 0
        Dim synchronize As Boolean = False
        ' -1 is kept when no taxonomy_tbl row matches sourceId; synchronize then also stays False,
        ' so the XML route is taken.
        Dim taxType As Integer = -1
        Dim req As Jallavik.Cms.TaxonomyRequest
        Using conn As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
            Using cmd As New SqlClient.SqlCommand("select taxonomy_type,synchronize from taxonomy_tbl where taxonomy_id= @taxonomy_id", conn)
                cmd.Parameters.Add("@taxonomy_id", SqlDbType.BigInt).Value = sourceId
                conn.Open()
                Using reader As SqlClient.SqlDataReader = cmd.ExecuteReader()
                    If (reader.Read()) Then
                        taxType = Convert.ToInt32(reader("taxonomy_type"))
                        synchronize = Convert.ToBoolean(reader("synchronize"))
                    End If

                End Using
            End Using
        End Using

        ' Both conditions must hold for the stored-procedure route; for example, type 3 with
        ' synchronize False still goes through XML rebuilding.
        If ((taxType = 0 OrElse 3 = taxType) And synchronize) Then


            Using conn_new As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd_new As New SqlClient.SqlCommand("cms_copytaxonomy", conn_new)
                    cmd_new.CommandType = CommandType.StoredProcedure
                    ' One hour, as the whole tree, and optionally its items, is copied in a single
                    ' call.
                    cmd_new.CommandTimeout = 3600
                    cmd_new.Parameters.Add("@source_taxonomy_id", SqlDbType.BigInt).Value = sourceId
                    cmd_new.Parameters.Add("@target_taxonomy_id", SqlDbType.BigInt).Value = destinationId
                    cmd_new.Parameters.Add("@copyitems", SqlDbType.BigInt).Value = WithItems

                    ' Output parameter through which the procedure reports the id of the copy's
                    ' top node, which becomes the return value.
                    cmd_new.Parameters.Add("@newtaxonomyid", SqlDbType.BigInt).Direction = ParameterDirection.Output
                    conn_new.Open()
                    cmd_new.ExecuteNonQuery()
                    newTaxonomyId_out = Convert.ToInt64(cmd_new.Parameters("@newtaxonomyid").Value)
                End Using
            End Using
        Else

            ' Depth and the type read above are passed to LoadTaxonomy. Items and counts are left
            ' off because items, when wanted, are copied separately by CopyTaxonomyItem.
            req = New Jallavik.Cms.TaxonomyRequest
            req.TaxonomyId = sourceId
            req.TaxonomyLanguage = LanguageId

            req.IncludeItems = False ' False to improve performance
            req.ReadCount = False ' False to improve performance

            req.Depth = Depth
            req.TaxonomyType = taxType
            Dim taxDataObj As Jallavik.Cms.TaxonomyData = Me.LoadTaxonomy(req)
            ' When LoadTaxonomy returns Nothing no copy is made and the result stays 0, which also
            ' skips the deletion below.
            If taxDataObj IsNot Nothing Then
                Dim taxnodes As Xml.XmlNodeList = Nothing
                Dim descXml As String = ""
                Dim imgXml As String = ""
                Dim templateXml As String = ""
                Dim CategoryUrl As String = ""
                Dim taxXml As Xml.XmlDocument
                Dim newTaxdataObj As Jallavik.Cms.TaxonomyData
                ' Any failure here, including reading InnerText of a missing element, is replaced
                ' by the same invalid-XML exception.
                Try
                    taxXml = New Xml.XmlDocument
                    taxXml.LoadXml(taxDataObj.TaxonomyXml)
                    descXml = taxXml.SelectSingleNode("TaxonomyData/TaxonomyDescription").InnerText
                    imgXml = taxXml.SelectSingleNode("TaxonomyData/TaxonomyImage").InnerText
                    templateXml = taxXml.SelectSingleNode("TaxonomyData/TemplateName").InnerText
                    CategoryUrl = taxXml.SelectSingleNode("TaxonomyData/CategoryUrl").InnerText
                Catch ex As Exception
                    Throw New Exception("Invalid Xml specified.  Try again with valid Taxonomy xml.")
                End Try
                ' The copy keeps the source's name, type and presentation fields but takes
                ' LanguageId and is placed under destinationId.
                newTaxdataObj = New Jallavik.Cms.TaxonomyData
                newTaxdataObj.TaxonomyName = taxDataObj.TaxonomyName
                newTaxdataObj.TaxonomyDescription = descXml
                newTaxdataObj.TaxonomyParentId = destinationId
                newTaxdataObj.TaxonomyLanguage = LanguageId
                newTaxdataObj.TaxonomyType = taxDataObj.TaxonomyType
                newTaxdataObj.CategoryUrl = CategoryUrl
                newTaxdataObj.TaxonomyImage = imgXml
                newTaxdataObj.TemplateName = templateXml
                ' A non-positive id returned here stops the child walk below.
                newTaxonomyId_out = Me.CreateTaxonomy(newTaxdataObj)

                ' Add a taxonomy item node to destination taxonomy using source id
                If (WithItems = True) Then
                    ' Items are copied here only for the top node; ProcessNode receives WithItems
                    ' and copies items for each descendant itself.
                    CopyTaxonomyItem(sourceId, newTaxonomyId_out, LanguageId)
                End If
                If newTaxonomyId_out > 0 Then
                    ' Each direct Taxonomy child is processed separately, and ProcessNode recurses
                    ' below each one, so the whole loaded tree is recreated.
                    taxnodes = taxXml.SelectNodes("TaxonomyData/Taxonomy")

                    Dim i As Integer
                    For i = 0 To taxnodes.Count - 1
                        ProcessNode(taxnodes(i), newTaxonomyId_out, LanguageId, WithItems)
                    Next i
                End If
            End If
        End If

        ' Deletion runs after either copy branch, and only when newTaxonomyId_out holds a
        ' positive id.
        If (DeleteSource = True AndAlso newTaxonomyId_out > 0) Then
            ' Mirrors the load request above: same id, language, depth and type.
            Dim req_copy As TaxonomyRequest
            req_copy = New TaxonomyRequest
            req_copy.TaxonomyId = sourceId
            req_copy.TaxonomyLanguage = LanguageId
            req_copy.IncludeItems = False ' False to improve performance
            req_copy.ReadCount = False ' False to improve performance

            req_copy.Depth = Depth
            req_copy.TaxonomyType = taxType
            Me.DeleteTaxonomy(req_copy)
        End If
        Return newTaxonomyId_out
    End Function

    ''' <summary>
    ''' Returns True if the node itself, or any row listed for it in taxonomy_children_tbl, has
    ''' visible=0.
    ''' </summary>
    Public Function DisabledNodeExists(ByVal taxonomyId As Long, ByVal LanguageId As Integer) As Boolean
        ' The union adds the node's own id to its child ids, so a hidden root counts too. The SQL
        ' returns 1 or 0, which Convert.ToBoolean turns into True or False.
        Dim strSql As String = "if(exists(select taxonomy_id from taxonomy_tbl t join (select @taxonomy_id as tid union select taxonomy_child_id as tid from taxonomy_children_tbl where taxonomy_id=@taxonomy_id)d on t.taxonomy_id=d.tid where t.visible=0)) select 1 else select 0"
        Dim nodeExists As Boolean = True

        Using conn As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
            Using cmd As New SqlClient.SqlCommand(strSql, conn)
                cmd.Parameters.Add("@taxonomy_id", SqlDbType.BigInt).Value = taxonomyId
                conn.Open()
                nodeExists = Convert.ToBoolean(cmd.ExecuteScalar())
            End Using
        End Using
        Return nodeExists
    End Function
    ''' <summary>
    ''' Calls cms_copytaxonomyitem to attach the items of sourceId to destinationId in the given
    ''' language, recording the current user.
    ''' </summary>
    Private Sub CopyTaxonomyItem(ByVal sourceId As Long, ByVal destinationId As Long, ByVal LanguageId As Integer)
        Using conn As System.Data.Common.DbConnection = GetDBConnection()

            Using command As System.Data.Common.DbCommand = MyBase.GetDBCommand(conn, "cms_copytaxonomyitem")

                command.Parameters.Add(SqlDbParameter.SqlInParameter("sourceid", sourceId, DbType.Int64, 8))
                command.Parameters.Add(SqlDbParameter.SqlInParameter("destinationid", destinationId, DbType.Int64, 8))
                command.Parameters.Add(SqlDbParameter.SqlInParameter("languageid", LanguageId, DbType.Int32, 4))
                command.Parameters.Add(SqlDbParameter.SqlInParameter("userid", m_RequestInfo.UserId, DbType.Int64, 8))

                conn.Open()
                command.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Imports a taxonomy as a collection from the XML
    ''' Takes in additional arguments in the xml that can be used to specify taxonomy specific details
    ''' </summary>
    ''' <param name="TaxonomyXml"></param>
    ''' <param name="Title"></param>
    ''' <param name="ParentId"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' Important When implementing in any custom client the xml should be formed eterally or it must be ensured the xml has attribute dataType set to Expando
    ''' </remarks>
    Private Function ImportTaxonomyCollection(ByVal TaxonomyXml As String, ByVal Title As String, ByVal ParentId As Long) As Long

        ' Unlike ImportTaxonomy, this path carries translations. For each other activated
        ' language, the root and every created node get the name and description of the XML
        ' TaxonomyData with the same TaxonomyId and that TaxonomyLanguage.
        Dim Taxonomys As Xml.XmlNodeList = Nothing
        Dim TaxonomyDesc As String = ""
        Dim TaxonomyDoc As Xml.XmlDocument
        Dim taxonomyId As Long = 0


        ' Title is replaced by whatever ValidateTaxonomyName returns for parent 0 and the current
        ' content language before it is used.
        Title = CheckTaxonomyTitle(Title, 0)
        Dim langList As New List(Of Integer)
        Try
            TaxonomyDoc = New Xml.XmlDocument
            TaxonomyDoc.LoadXml(TaxonomyXml)
            ' The first TaxonomyData's description and id are read; the id is used later to find
            ' translations of the root in the same document.
            TaxonomyDesc = TaxonomyDoc.SelectNodes("//TaxonomyData")(0).SelectSingleNode("//TaxonomyData/TaxonomyDescription").InnerText
            taxonomyId = Convert.ToInt64(TaxonomyDoc.SelectNodes("//TaxonomyData")(0).SelectSingleNode("//TaxonomyData/TaxonomyId").InnerText)
        Catch ex As Exception
            Throw New Exception("Invalid Xml specified.  Try again with valid Taxonomy xml.")
        End Try

        Using conn As System.Data.Common.DbConnection = GetDBConnection()
            Using command As System.Data.Common.DbCommand = MyBase.GetInitializedDBCommand(conn)
                ' Collects every activated language other than the current content language; these
                ' are the languages whose translations are looked up in the XML.
                command.CommandText = "select language_id from language_type where activated=1 and language_id<>@language_id"
                command.Parameters.Add(SqlDbParameter.SqlInParameter("language_id", m_RequestInfo.ContentLanguage, DbType.Int32, 4))

                conn.Open()

                Using dr As System.Data.Common.DbDataReader = command.ExecuteReader()

                    ' langList is reused unchanged for every node's translation lookup, including
                    ' inside ProcessNode.
                    While dr.Read()
                        langList.Add(Convert.ToInt32(dr("language_id")))
                    End While
                End Using
            End Using
        End Using

        Dim taxData As New TaxonomyData
        taxData.TaxonomyName = Title
        taxData.TaxonomyDescription = TaxonomyDesc
        taxData.TaxonomyParentId = ParentId
        ' A ContentLanguage of -1 falls back to the site default; the chosen language also decides
        ' which TaxonomyData tree is walked below.
        If (m_RequestInfo.ContentLanguage = -1) Then
            taxData.TaxonomyLanguage = m_RequestInfo.DefaultContentLanguage
        Else
            taxData.TaxonomyLanguage = m_RequestInfo.ContentLanguage
        End If

        ' ParentId is reused to hold the new root id, which is the value returned.
        ParentId = Me.CreateTaxonomy(taxData)
        For Each langId As Integer In langList
            ' Example: with taxonomyId 10 and langId 2 the XPath becomes
            ' //TaxonomyData[TaxonomyId=10 and TaxonomyLanguage=2]. Languages without such a node
            ' keep the root's base text.
            Dim taxonomyNode As Xml.XmlNode = TaxonomyDoc.SelectSingleNode("//TaxonomyData[TaxonomyId=" & taxonomyId & " and TaxonomyLanguage=" & langId & "]")
            If taxonomyNode IsNot Nothing Then
                Me.UpdateTaxonomy(ParentId, langId, Title, taxonomyNode.SelectSingleNode("TaxonomyDescription").InnerText)
            End If
        Next

        If ParentId > 0 Then
            ' Only the Taxonomy children of the TaxonomyData in the root's language are matched,
            ' and only the first match is passed on. ProcessNode then creates every TaxonomyData
            ' inside it. No items are copied on import.
            Taxonomys = TaxonomyDoc.SelectNodes("//TaxonomyData[TaxonomyLanguage=" & taxData.TaxonomyLanguage & "]/Taxonomy")

            If Taxonomys.Count > 0 Then
                ProcessNode(TaxonomyDoc, Taxonomys(0), ParentId, taxData.TaxonomyLanguage, langList, False)
            End If
        End If

        Return ParentId

    End Function

    ''' <summary>
    ''' UpdateTaxonomy: update the taxonomy name and description base on taxonomy id and language id
    ''' </summary>
    ''' <param name="taxonomyId"></param>
    ''' <param name="languageId"></param>
    ''' <param name="taxonomyName"></param>
    ''' <param name="taxonomyDesc"></param>
    ''' <remarks></remarks>
    Private Sub UpdateTaxonomy(ByVal taxonomyId As Long, ByVal languageId As Integer, ByVal taxonomyName As String, ByVal taxonomyDesc As String)
        ' Parameters are added after Open; the order does not matter, as nothing runs until
        ' ExecuteNonQuery.
        Using conn As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
            Using command As New SqlClient.SqlCommand("cms_updatetaxonomyxliffstring", conn)
                command.CommandType = CommandType.StoredProcedure
                conn.Open()
                command.Parameters.Add("@taxonomyid", SqlDbType.BigInt).Value = taxonomyId
                command.Parameters.Add("@languageid", SqlDbType.Int).Value = languageId
                command.Parameters.Add("@taxonomyname", SqlDbType.NVarChar).Value = taxonomyName
                command.Parameters.Add("@taxonomydescription", SqlDbType.NVarChar).Value = taxonomyDesc
                command.ExecuteNonQuery()
            End Using

        End Using
    End Sub

    ''' <summary>
    ''' Single-language import: creates a root from the checked Title and the XML's top
    ''' TaxonomyDescription. It then rebuilds each Taxonomy child under that root, with no
    ''' translations and no items.
    ''' </summary>
    Private Function ImportTaxonomy(ByVal TaxonomyXml As String, ByVal Title As String, ByVal ParentId As Long) As Long

        Dim Taxonomys As Xml.XmlNodeList = Nothing
        Dim TaxonomyDesc As String = ""
        Dim TaxonomyDoc As Xml.XmlDocument


        Title = CheckTaxonomyTitle(Title, 0)

        Try
            TaxonomyDoc = New Xml.XmlDocument
            TaxonomyDoc.LoadXml(TaxonomyXml)
            ' This relative XPath is evaluated from the document node, so TaxonomyData must be the
            ' document element here.
            TaxonomyDesc = TaxonomyDoc.SelectSingleNode("TaxonomyData/TaxonomyDescription").InnerText
        Catch ex As Exception
            Throw New Exception("Invalid Xml specified.  Try again with valid Taxonomy xml.")
        End Try

        Dim newTaxdata As New TaxonomyData
        newTaxdata.TaxonomyName = Title
        newTaxdata.TaxonomyDescription = TaxonomyDesc
        newTaxdata.TaxonomyParentId = ParentId
        If (m_RequestInfo.ContentLanguage = -1) Then
            newTaxdata.TaxonomyLanguage = m_RequestInfo.DefaultContentLanguage
        Else
            newTaxdata.TaxonomyLanguage = m_RequestInfo.ContentLanguage
        End If

        ParentId = Me.CreateTaxonomy(newTaxdata)
        If ParentId > 0 Then
            Taxonomys = TaxonomyDoc.SelectNodes("TaxonomyData/Taxonomy")

            Dim i As Integer
            For i = 0 To Taxonomys.Count - 1
                ProcessNode(Taxonomys(i), ParentId, newTaxdata.TaxonomyLanguage, False)
            Next i
        End If
        Return ParentId

    End Function
    ''' <summary>
    ''' Passes the title, ParentId and the current ContentLanguage to the database function
    ''' ValidateTaxonomyName; the returned string replaces the title as-is.
    ''' </summary>
    Private Function CheckTaxonomyTitle(ByVal Title As String, ByVal ParentId As Long) As String
        Dim uniqueTitle As String = Title
        Using conn As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)

            Using cmd As New SqlClient.SqlCommand("select [dbo].[ValidateTaxonomyName](-1,@taxonomy_parent_id ,@taxonomy_language_id ,@taxonomy_name)", conn)
                cmd.Parameters.Add("@taxonomy_parent_id", SqlDbType.BigInt).Value = ParentId
                cmd.Parameters.Add("@taxonomy_language_id", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                cmd.Parameters.Add("@taxonomy_name", SqlDbType.NVarChar).Value = Title
                conn.Open()
                uniqueTitle = Convert.ToString(cmd.ExecuteScalar())
            End Using
        End Using
        Return uniqueTitle
    End Function

    ''' <summary>
    ''' Creates one taxonomy under parentid for each TaxonomyData child of node. It then recurses
    ''' into that child's Taxonomy elements with the new id as parent, so the tree is built
    ''' depth-first in document order.
    ''' </summary>
    Private Overloads Sub ProcessNode(ByVal doc As Xml.XmlDocument, ByVal node As Xml.XmlNode, ByVal parentid As Long, ByVal LanguageId As Integer, ByVal langlist As List(Of Integer), ByVal CreateItems As Boolean)
        Dim subnodes As Xml.XmlNodeList = Nothing
        Dim TaxonomyName As String = ""
        Dim TaxonomyId As Long = 0
        Dim TaxonomyDesc As String = ""

        Dim sourceTaxonomyId As Long = -1
        subnodes = node.SelectNodes("TaxonomyData")
        Dim i As Integer
        For i = 0 To subnodes.Count - 1
            TaxonomyName = subnodes(i).SelectSingleNode("TaxonomyName").InnerText
            ' TaxonomyId is needed only for translation lookups, so it is parsed only when
            ' langlist is given. doc is likewise read only in that case, which lets the short
            ' overload pass Nothing for both.
            If Not langlist Is Nothing Then
                TaxonomyId = Convert.ToInt64(subnodes(i).SelectSingleNode("TaxonomyId").InnerText)
            End If
            TaxonomyDesc = subnodes(i).SelectSingleNode("TaxonomyDescription").InnerText
            Dim newTaxdata As New TaxonomyData
            newTaxdata.TaxonomyName = TaxonomyName
            newTaxdata.TaxonomyDescription = TaxonomyDesc
            newTaxdata.TaxonomyParentId = parentid
            newTaxdata.TaxonomyLanguage = LanguageId

            ' Optional fields are copied only when present; missing ones keep the TaxonomyData
            ' defaults.
            If (Not subnodes(i).SelectSingleNode("CategoryUrl") Is Nothing) Then
                newTaxdata.CategoryUrl = subnodes(i).SelectSingleNode("CategoryUrl").InnerText
            End If
            If (Not subnodes(i).SelectSingleNode("TaxonomyImage") Is Nothing) Then
                newTaxdata.TaxonomyImage = subnodes(i).SelectSingleNode("TaxonomyImage").InnerText
            End If
            If (Not subnodes(i).SelectSingleNode("TemplateName") Is Nothing) Then
                newTaxdata.TemplateName = subnodes(i).SelectSingleNode("TemplateName").InnerText
            End If
            Dim xmlNodeTaxType As Xml.XmlNode
            xmlNodeTaxType = subnodes(i).SelectSingleNode("TaxonomyType")
            ' Enum.Parse with ignoreCase accepts a member name in any case or a numeric string. An
            ' unknown value, like an absent or empty element, falls back to Content.
            If xmlNodeTaxType IsNot Nothing AndAlso Not String.IsNullOrEmpty(xmlNodeTaxType.InnerText) Then
                Try
                    newTaxdata.TaxonomyType = CType([Enum].Parse(GetType(Jallavik.Cms.Common.EkEnumeration.TaxonomyType), xmlNodeTaxType.InnerText, True), Jallavik.Cms.Common.EkEnumeration.TaxonomyType)
                Catch ex As Exception
                    newTaxdata.TaxonomyType = Common.EkEnumeration.TaxonomyType.Content
                End Try
            Else
                newTaxdata.TaxonomyType = Common.EkEnumeration.TaxonomyType.Content
            End If
            ' The new id becomes the parent for this node's children and the target for its
            ' translations and items.
            sourceTaxonomyId = CreateTaxonomy(newTaxdata)
            If langlist IsNot Nothing Then
                For Each langId As Integer In langlist
                    Dim taxonomyNode As Xml.XmlNode = doc.SelectSingleNode("//TaxonomyData[TaxonomyId=" & TaxonomyId & " and TaxonomyLanguage=" & langId & "]")
                    If taxonomyNode IsNot Nothing Then
                        Me.UpdateTaxonomy(sourceTaxonomyId, langId, taxonomyNode.SelectSingleNode("TaxonomyName").InnerText, taxonomyNode.SelectSingleNode("TaxonomyDescription").InnerText)
                    End If
                Next

            End If
            If CreateItems Then
                ' The TaxonomyId in the XML names the source taxonomy whose items are attached to
                ' the new node.
                CopyTaxonomyItem(Convert.ToInt64(subnodes(i).SelectSingleNode("TaxonomyId").InnerText), sourceTaxonomyId, LanguageId)
            End If
            Dim j As Integer
            ' Each recursion passes the same langlist and CreateItems, so translations and item
            ' copying apply at every depth.
            For j = 0 To subnodes(i).SelectNodes("Taxonomy").Count - 1
                ProcessNode(doc, subnodes(i).SelectNodes("Taxonomy")(j), sourceTaxonomyId, LanguageId, langlist, CreateItems)
            Next
        Next

    End Sub

    ''' <summary>
    ''' Short form for callers without translations: no document and no language list.
    ''' </summary>
    Private Overloads Sub ProcessNode(ByVal node As Xml.XmlNode, ByVal parentid As Long, ByVal LanguageId As Integer, ByVal CreateItems As Boolean)
        ProcessNode(Nothing, node, parentid, LanguageId, Nothing, CreateItems)
    End Sub
    ''' <summary>
    ''' Inserts one taxonomy through cms_createtaxonomy and returns the id the procedure writes back
    ''' into dirid.
    ''' </summary>
    Public Function CreateTaxonomy(ByVal request As Jallavik.Cms.TaxonomyData) As Long
        Dim result As Long = request.TaxonomyId
        Dim languageId As Integer = -1

        languageId = request.TaxonomyLanguage
        ' Non-Content types are stored with language 0. A Content taxonomy with no positive
        ' language takes ContentLanguage if that is positive, else DefaultContentLanguage.
        ' Example: TaxonomyLanguage 0, ContentLanguage -1 and DefaultContentLanguage 7 give 7.
        If request.TaxonomyType <> Jallavik.Cms.Common.EkEnumeration.TaxonomyType.Content Then
            languageId = 0
        ElseIf languageId <= 0 Then
            If (m_RequestInfo.ContentLanguage > 0) Then
                languageId = m_RequestInfo.ContentLanguage
            Else
                languageId = m_RequestInfo.DefaultContentLanguage
            End If
        End If
        ' Trimmed before its length is used as the parameter size, so size and value agree.
        request.TaxonomyName = request.TaxonomyName.Trim()
        Using conn As System.Data.Common.DbConnection = GetDBConnection()

            Using command As System.Data.Common.DbCommand = MyBase.GetDBCommand(conn, "cms_createtaxonomy")

                command.Parameters.Add(SqlDbParameter.SqlInParameter("dirname", request.TaxonomyName, DbType.String, request.TaxonomyName.Length))
                command.Parameters.Add(SqlDbParameter.SqlInParameter("dirdesc", request.TaxonomyDescription, DbType.String, request.TaxonomyDescription.Length))
                command.Parameters.Add(SqlDbParameter.SqlInParameter("dirparentid", request.TaxonomyParentId, DbType.Int64, 8))
                command.Parameters.Add(SqlDbParameter.SqlInParameter("languageid", languageId, DbType.Int32, 4))
                command.Parameters.Add(SqlDbParameter.SqlInParameter("dirtype", request.TaxonomyType, DbType.Int32, 4))
                command.Parameters.Add(SqlDbParameter.SqlInParameter("inherittemplate", request.TemplateInherited, DbType.Boolean, 1))
                command.Parameters.Add(SqlDbParameter.SqlInParameter("templateid", request.TemplateId, DbType.Int64, 8))
                command.Parameters.Add(SqlDbParameter.SqlInParameter("communityfolder", request.FolderId, DbType.Int64, 8))
                command.Parameters.Add(SqlDbParameter.SqlInParameter("userid", m_RequestInfo.UserId, DbType.Int64, 8))
                command.Parameters.Add(SqlDbParameter.SqlInParameter("imageurl", request.TaxonomyImage, DbType.String, request.TaxonomyImage.Length))
                command.Parameters.Add(SqlDbParameter.SqlInParameter("categoryurl", request.CategoryUrl, DbType.String, request.CategoryUrl.Length))
                ' The host name of the machine running this code is sent with each created node.
                command.Parameters.Add(SqlDbParameter.SqlInParameter("siteAddress", System.Net.Dns.GetHostName(), DbType.String, 1000))
                command.Parameters.Add(SqlDbParameter.SqlInParameter("visible", request.Visible, DbType.Boolean, 1))

                ' Seeded with request.TaxonomyId and read back after execution, so the return
                ' value is whatever the procedure sets.
                command.Parameters.Add(SqlDbParameter.SqlInOutParameter("dirid", result, DbType.Int64, 8))
                conn.Open()
                command.ExecuteNonQuery()

                result = CLng(command.Parameters("dirid").Value)
            End Using

        End Using
        ' UpdateTaxonomyConfig is called, with the resolved language and "0", only for Content
        ' taxonomies created at the root (parent 0).
        If request.TaxonomyType = Common.EkEnumeration.TaxonomyType.Content AndAlso request.TaxonomyParentId = 0 Then
            Me.UpdateTaxonomyConfig(result, languageId, "0")
        End If

        Return result
    End Function

    ''' <summary>
    ''' Links each id in the comma-separated TaxonomyIdList to request.TaxonomyId. Empty entries,
    ''' such as the middle of "12,,15", are skipped. A non-numeric entry makes Convert.ToInt64 throw
    ''' partway through, after earlier ids were already added.
    ''' </summary>
    Public Sub AddTaxonomyItem(ByVal request As TaxonomyRequest)
        Dim TaxonomyIds() As String = request.TaxonomyIdList.Split(","c)
        Dim procName As String = "cms_addtaxonomyitem"
        Dim takList As New List(Of Int32)

        ' For a synchronized taxonomy each id is added once per translated language through the
        ' all-language procedure. Example: ids "12,15" and languages {1,3} give four calls.
        Dim bSyncronized As Boolean = IsSynchronizedTaxonomy(request.TaxonomyId, request.TaxonomyLanguage)
        If (bSyncronized = True) Then
            takList = GetAllTranslatedTaxonomyLanguages(request.TaxonomyId)
            procName = "cms_addalllanguagetaxonomyitem"
        End If
        If TaxonomyIds.Length > 0 Then

            Using conn As System.Data.Common.DbConnection = GetDBConnection()

                Using command As System.Data.Common.DbCommand = MyBase.GetDBCommand(conn, procName)

                    ' One connection and command serve every call; parameters are cleared each
                    ' time so only the current id and language are bound.
                    conn.Open()
                    If (bSyncronized = True) Then
                        For Each langid As Integer In takList
                            ' Language values of 0 or less from the translated list are skipped.
                            If langid > 0 Then
                                For Each id As String In TaxonomyIds
                                    If (id.Length > 0) Then
                                        command.Parameters.Clear()
                                        command.Parameters.Add(SqlDbParameter.SqlInParameter("taxonomyid", request.TaxonomyId, DbType.Int64, 8))
                                        command.Parameters.Add(SqlDbParameter.SqlInParameter("taxonomylanguageid", langid, DbType.Int32, 4))
                                        command.Parameters.Add(SqlDbParameter.SqlInParameter("taxonomyitemid", Convert.ToInt64(id), DbType.Int64, 8))
                                        command.Parameters.Add(SqlDbParameter.SqlInParameter("taxonomyitemtype", request.TaxonomyItemType, DbType.Int32, 4))
                                        ' In the synchronized loop the item language equals the
                                        ' taxonomy language for each call.
                                        command.Parameters.Add(SqlDbParameter.SqlInParameter("taxonomyitemlanguage", langid, DbType.Int32, 4))
                                        command.Parameters.Add(SqlDbParameter.SqlInParameter("taxonomyitemaddeduser", m_RequestInfo.UserId, DbType.Int64, 8))
                                        command.Parameters.Add(SqlDbParameter.SqlInParameter("siteAddress", System.Net.Dns.GetHostName(), DbType.String, 1000))
                                        command.ExecuteNonQuery()
                                    End If
                                Next id

                            End If
                        Next langid
                    Else
                        For Each id As String In TaxonomyIds
                            If (id.Length > 0) Then
                                command.Parameters.Clear()
                                command.Parameters.Add(SqlDbParameter.SqlInParameter("taxonomyid", request.TaxonomyId, DbType.Int64, 8))
                                command.Parameters.Add(SqlDbParameter.SqlInParameter("taxonomylanguageid", request.TaxonomyLanguage, DbType.Int32, 4))
                                command.Parameters.Add(SqlDbParameter.SqlInParameter("taxonomyitemid", Convert.ToInt64(id), DbType.Int64, 8))
                                ' Unsynchronized path: one call per id, all in
                                ' request.TaxonomyLanguage.
                                command.Parameters.Add(SqlDbParameter.SqlInParameter("taxonomyitemtype", Convert.ToInt32(request.TaxonomyItemType), DbType.Int32, 4))
                                command.Parameters.Add(SqlDbParameter.SqlInParameter("taxonomyitemlanguage", request.TaxonomyLanguage, DbType.Int32, 4))
                                command.Parameters.Add(SqlDbParameter.SqlInParameter("taxonomyitemaddeduser", m_RequestInfo.UserId, DbType.Int64, 8))
                                command.Parameters.Add(SqlDbParameter.SqlInParameter("siteAddress", System.Net.Dns.GetHostName(), DbType.String, 1000))
                                command.ExecuteNonQuery()
                            End If
                        Next id
                    End If
                End Using
            End Using
        End If

    End Sub

#End Region
End Class
