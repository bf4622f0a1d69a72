' Maintains an index of values pulled by XPath from XML content, and searches that index.
' SetXmlIndexConfig reconciles a configuration's XPath rows against the stored rows and splits
' them into delete, update and add batches. IndexDoc applies each configured XPath to one content
' item's XML and stores the values that pass a type check. The search methods run one content-ID
' query per search field, count hits per ID in a shared collection, then fetch the matching items,
' filter them and give each a link. ecmIndexSearchDisplay reads its fields from a posted form or
' an XML fragment, while ecmIndexSearchCollectionDisplay takes typed parameters and feeds
' IndexSearchResults. The data-access objects are built per call from the request information
' captured at construction, and RemoveAllIndexDoc and ReIndexAllDoc restore that object's content
' language afterwards.
#Region "Imports"

Imports System
Imports System.Collections
Imports Jallavik.Cms
Imports Jallavik.Cms.Common
Imports System.Xml
Imports Jallavik.Cms.Search
Imports Jallavik.Cms.Engine
Imports Jallavik.Cms.DataIO

#End Region

#Region "EkXmlindexing"
''' <summary>
''' Methods here read the content language from m_RequestInfo at call time, so a change to that
''' shared object alters every later query made through this instance.
''' </summary>
Public Class EkXmlIndexing

#Region "Constructor/Destructor"
    ''' <summary>
    ''' m_RequestInfo has not been assigned when ValidateRI receives it, so whatever ValidateRI does
    ''' with it determines the request information every later call uses; caller id, site and
    ''' language start at zero or empty.
    ''' </summary>
    Public Sub New()
        EkRequestInformation.ValidateRI(m_RequestInfo)
        m_iCallerId = 0
        m_strSite = ""
        ContentLanguage = 0
    End Sub

    ''' <summary>
    ''' Stores the given request information and copies its caller id and site path into fields; the
    ''' ContentLanguage field keeps its default of zero here.
    ''' </summary>
    Public Sub New(ByVal Requestinfo As EkRequestInformation)
        m_RequestInfo = Requestinfo
        EkRequestInformation.ValidateRI(m_RequestInfo)
        m_iCallerId = m_RequestInfo.CallerId
        m_strSite = m_RequestInfo.SitePath
    End Sub

#End Region

#Region "Methods"

#Region "Public Methods"

    ''' <summary>
    ''' Items must be a Collection of row Collections keyed by their xpath, each row holding "xpath"
    ''' and "type". Stored rows whose xpath is not a key in Items are deleted, rows already stored
    ''' become updates and the rest become adds. Example: stored {a, b} and Items {b, c} delete a,
    ''' update b and add c. The batches run in that order, and the event manager is told last.
    ''' </summary>
    Public Sub SetXmlIndexConfig(ByVal XmlConfigID As Long, ByVal Items As Collection)
        Dim oSearch As EkSearchRW
        Dim row As Collection
        Dim list As Collection
        Dim UpdateList As New Collection
        Dim AddList As New Collection
        Dim DeletedList As New Collection
        Dim xpath As String

        Try
            oSearch = New EkSearchRW(m_RequestInfo)
            list = Me.GetXMLIndexConfig(XmlConfigID)
            For Each row In list
                ' Microsoft.VisualBasic.Collection keys compare case-insensitively, so xpaths
                ' differing only in case count as the same key here and below.
                xpath = row("xpath")
                If Not DoesKeyExist(Items, xpath) Then
                    ' DeletedList is keyed by xpath, so two stored rows with the same xpath would
                    ' make this Add throw.
                    DeletedList.Add(row, xpath)
                End If
            Next

            If DeletedList.Count > 0 Then
                oSearch.DeleteXmlIndexConfig(XmlConfigID, DeletedList)
            End If

            For Each row In Items
                xpath = row("xpath")
                ' String and selection rows must carry a "style" key, because it is read directly.
                ' An empty style becomes "0", and every other type is forced to style "0".
                If row("type") = "string" Or row("type") = "selection" Then
                    'we only use the style parameter for strings. Otheriwse, disregard
                    If (row("style") = "") Then
                        ' A Collection value cannot be replaced in place, so the key is removed
                        ' and added again.
                        row.Remove("style")
                        row.Add("0", "style")
                    End If
                Else
                    If DoesKeyExist(row, "style") Then
                        row.Remove("style")
                    End If
                    row.Add("0", "style")
                End If

                ' A match needs the stored list to be keyed by xpath; if it is not, DoesKeyExist
                ' returns False and the row goes to AddList.
                If DoesKeyExist(list, xpath) Then
                    ' The stored ID is written into the caller's row, so Items is changed by this
                    ' call. A row that already has an "ID" key makes this Add throw.
                    row.Add(list(xpath)("ID"), "ID")
                    UpdateList.Add(row)
                Else
                    AddList.Add(row)
                End If
            Next

            If UpdateList.Count > 0 Then
                oSearch.UpdateXmlIndexConfig(XmlConfigID, UpdateList)
            End If

            If AddList.Count > 0 Then
                oSearch.AddXmlIndexConfig(XmlConfigID, AddList)
            End If

            ' Inform event manager
            Dim fw As New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)
            ' This is reached only after all three batch calls succeed; any earlier exception
            ' skips the notification.
            fw.OnAfterUpdateXmlIndex(XmlConfigID, Nothing)

        Catch ex As Exception
            ' Batches already written before a failure stay written, because nothing here undoes
            ' them.
            EkException.ThrowException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' For a VB Collection the key is probed through the indexer, and a missing key throws and
    ''' becomes False. Any other object gets a late-bound Exists call. A Nothing object, or one
    ''' without Exists, also ends in the Catch and yields False.
    ''' </summary>
    Public Function DoesKeyExist(ByVal obj As Object, ByVal KeyName As String) As Boolean
        Dim tmp As New Collection
        Try
            If LCase(TypeName(obj)) = "collection" Then
                ' Adding the looked-up value to a scratch collection forces the indexer to run;
                ' the value itself is discarded.
                tmp.Add(obj(KeyName))
                Return True
            Else
                Return obj.Exists(KeyName)
            End If
        Catch ex As Exception
            Return False
        Finally
            tmp = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the stored rows for one configuration. The empty Collection is returned only if
    ''' ThrowException comes back instead of throwing.
    ''' </summary>
    Public Function GetXMLIndexConfig(ByVal XmlConfigID As Long) As Collection
        Dim oSearchRW As EkSearchRW

        Try
            oSearchRW = New EkSearchRW(m_RequestInfo)
            Return oSearchRW.GetXMLIndexConfig(XmlConfigID)
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return New Collection
        End Try
    End Function

    ''' <summary>
    ''' Returns the values available for one XPath within a folder scope. With recursive set and a
    ''' nonzero folder, the scope is the id list from GetAllSubFolderIds. Recursive with folder 0
    ''' sends an empty scope. Non-recursive sends the folder id alone as text, e.g. 42 becomes "42".
    ''' </summary>
    Public Function IndexGetDropDownList(ByVal xpath As String, ByVal xml_config_id As Long, ByVal folderID As Long, ByVal recursive As Boolean) As Collection
        ' This local hides the class field of the same name, so the language always comes from
        ' m_RequestInfo.
        Dim ContentLanguage As Integer
        Dim listString As String = ""
        Dim ds As Collection = New Collection
        Dim fo As New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)

        Try
            ContentLanguage = m_RequestInfo.ContentLanguage
            Dim oSearch As New EkSearchRW(m_RequestInfo)

            If recursive = True Then
                If folderID <> 0 Then
                    listString = fo.GetAllSubFolderIds(folderID, "")
                End If
            Else
                listString = folderID
            End If
            ds = oSearch.IndexGetDropDownListIO(xpath, xml_config_id, ContentLanguage, listString)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return ds

    End Function

    ''' <summary>
    ''' Single-field search. The raw rows are filtered through CheckContentRules for the current
    ''' preview mode. Each surviving item gets a "ContentLinks" entry: the library file for forms or
    ''' quick links when one exists, otherwise the folder's template with the content id in the
    ''' query string.
    ''' </summary>
    Public Function ecmXpathSearch(ByVal xpath As String, ByVal valuetype As String, ByVal rangetype As String, ByVal rangevalue1 As String, ByVal rangevalue2 As String, _
                               ByVal xml_config_id As Long, ByVal folderID As Long, ByVal recursive As Boolean, ByVal orderby As String, ByVal order As String) As Collection
        Dim listString As String = ""
        Dim RCollection As Collection
        Dim ds As Collection = New Collection
        Dim result As Collection
        Dim record As Collection
        Dim QLink As String
        Dim ErrorString As String
        Dim oTemplateData As TemplateData = Nothing
        Dim FolderID1 As Long
        Dim Delimiter As String
        Dim fo As New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)
        Dim ContentLanguage As Integer
        Dim o_CEK_cms_proc As EkContent

        Try
            ContentLanguage = m_RequestInfo.ContentLanguage()

            o_CEK_cms_proc = New EkContent(m_RequestInfo)
            Dim oSearch As New EkSearchRW(m_RequestInfo)
            If recursive = True Then
                If folderID <> 0 Then
                    listString = fo.GetAllSubFolderIds(folderID, "")
                End If
            Else
                listString = folderID
            End If
            RCollection = oSearch.ecmXpathSearchIO(xpath, ContentLanguage, valuetype, rangetype, rangevalue1, rangevalue2, xml_config_id, listString, orderby, order)
            ' An empty result skips the loop and returns an empty Collection.
            If RCollection.Count() <> 0 Then
                For Each result In RCollection
                    Dim item As Collection
                    ErrorString = ""
                    ' CheckContentRules returns the item to keep, and an empty collection drops
                    ' it.
                    item = o_CEK_cms_proc.CheckContentRules(result, m_RequestInfo.PreviewMode)
                    ' With late binding, Integer And Boolean is a bitwise And on -1 or 0. For
                    ' example, Count 3 And True gives 3, which is nonzero, so any non-empty item
                    ' is kept while ErrorString stays empty.
                    If item.Count() And ErrorString.Length = 0 Then
                        ' Form content looks up its library entry under "forms" and everything
                        ' else under "quicklinks". The first record's LibraryFilename gets the
                        ' site path prepended.
                        If item("ContentType") = Jallavik.Cms.Common.EkEnumeration.CMSContentType.XmlForms Then
                            record = fo.GetLibItemByContentAndParentv2_0("forms", CType(item("ContentID"), Long), CType(item("FolderID"), Long))

                        Else
                            record = fo.GetLibItemByContentAndParentv2_0("quicklinks", CType(item("ContentID"), Long), CType(item("FolderID"), Long))
                        End If
                        If record.Count <> 0 Then
                            QLink = o_CEK_cms_proc.AppendSitePathToFile(record(1)("LibraryFilename"))
                            item.Add(QLink, "ContentLinks")
                        Else
                            ' With no library entry, the link is built from the template assigned
                            ' to the item's folder.
                            FolderID1 = CType(item("FolderID"), Long)
                            oTemplateData = fo.GetTemplateByFolderId(FolderID1)
                            If ErrorString <> "" Then
                                Err.Raise(1, "", ErrorString)
                            End If
                            QLink = o_CEK_cms_proc.AppendSitePathToFile(oTemplateData.FileName)
                            ' The id is appended with "?" or "&" depending on whether the template
                            ' already has a query. Example for content 57: "product.aspx" becomes
                            ' "product.aspx?id=57", and "page.aspx?x=1" becomes
                            ' "page.aspx?x=1&id=57".
                            If (InStr(QLink, "?") > 0) Then
                                Delimiter = "&"
                            Else
                                Delimiter = "?"
                            End If
                            item.Add(QLink & Delimiter & "id=" & item("ContentID"), "ContentLinks")
                            oTemplateData = Nothing
                        End If

                        ds.Add(item)
                    End If
                Next
            End If
            Return ds
        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
            Return ds
        End Try
    End Function
    ''' <summary>
    ''' Multi-field search driven by EkAdvanceSearchCol. Returns a Collection keyed "Content"
    ''' (filtered items with ContentLinks), "hits" (match count per content id, keyed by the id as
    ''' text) and "looplenth" (number of fields actually queried). IndexSearchResults reads these
    ''' three keys.
    ''' </summary>
    Public Function ecmIndexSearchCollectionDisplay(ByVal xml_config_id As Long, ByVal WeightedResults As Boolean, ByVal folderID As Long, ByVal recursive As Boolean, ByVal orderby As String, ByVal order As String, ByVal cSearch As Common.EkAdvanceSearchCol) As Collection
        Dim listString As String = ""
        Dim ds As New Collection
        Dim finalhits As New Collection
        Dim RCollection1 As New Collection
        Dim result As Collection
        Dim Dataparams As EkAdvanceSearchParm
        Dim RCollection As New Collection
        Dim ErrorString As String
        Dim oTemplateData As TemplateData = Nothing
        Dim item As Collection
        Dim record As Collection
        Dim ReturnCollection As New Collection
        Dim LibraryFileName As String
        Dim ContentID As Long
        Dim QLink As String
        Dim o_CEK_cms_proc As EkContent
        Dim ContentLanguage, Looplength As Integer
        Dim itemindex, VType, RType As String
        Dim DType As Common.EkEnumeration.XMLDataType
        Dim ReturnType As Common.EkEnumeration.XMLSearchRangeType
        Dim WeightedHitList As String = ""
        Dim SingleID As String = ""
        Dim fo As New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)
        Try
            ContentLanguage = m_RequestInfo.ContentLanguage
            o_CEK_cms_proc = New EkContent(m_RequestInfo)
            Dim oSearch As New EkSearchRW(m_RequestInfo)
            If recursive = True Then
                If folderID <> 0 Then
                    listString = fo.GetAllSubFolderIds(folderID, "")
                End If
            Else
                listString = folderID
            End If

            Looplength = 0
            Dim number As Integer = cSearch.Count

            For Each Dataparams In cSearch
                ' The lowercased DataType and SearchType are converted implicitly to the enum
                ' types, so they must hold text that converts to the enum's underlying value.
                itemindex = LCase(Dataparams.XPath)
                DType = LCase(Dataparams.DataType)
                ReturnType = LCase(Dataparams.SearchType)
                ' For data type 0 the search value comes from the search type alone and Value1 is
                ' ignored; every other type sends Value1 as given.
                If DType = 0 Then
                    If ReturnType = 6 Then
                        VType = "True"
                    Else
                        VType = "False"
                    End If
                Else
                    VType = Dataparams.Value1
                End If
                RType = Dataparams.Value2
                ' A field with an empty value is not queried and is not counted in Looplength. For
                ' data type 0 the value is never empty.
                If VType <> "" Then
                    RCollection = oSearch.ecmXpathContentIDs(itemindex, ContentLanguage, DType, ReturnType, VType, RType, xml_config_id, listString)
                    ' SingleID is cleared for each queried field, so it ends up holding only the
                    ' ids that reach the full count on the last queried field. Example with fields
                    ' A returning {5,7} and B returning {7,9}: after B, SingleID is "7," because 7
                    ' has count 2 and Looplength is 2. WeightedHitList is "5,7,9," and the hits
                    ' are 5→1, 7→2, 9→1.
                    SingleID = ""
                    Looplength = Looplength + 1
                    ' If the last queried field returns no rows, SingleID stays empty and a
                    ' non-weighted search finds nothing.
                    If RCollection.Count() <> 0 Then
                        Dim templist As String = ""
                        For Each result In RCollection
                            templist = templist & result("ContentID") & ","
                        Next
                        If Len(templist) Then
                            templist = Mid(templist, 1, Len(templist) - 1)
                        End If
                        ' Joining and splitting turns each ContentID into text, which is the key
                        ' form used in finalhits and later in IndexSearchResults.
                        Dim IDArray() As String = Split(templist, ",")
                        Dim id As String
                        For Each id In IDArray
                            Dim HitValue As Integer
                            ' An id returned twice by one field is counted twice, so its count can
                            ' reach Looplength early.
                            If DoesKeyExist(finalhits, id) Then ' Just increments the value for
                                HitValue = finalhits.Item(id)
                                HitValue = HitValue + 1
                                ' Collection values are read-only, so the count is removed and
                                ' re-added. The re-added key moves to the end of the collection.
                                finalhits.Remove(id)
                                finalhits.Add(HitValue, id)
                                If Looplength = HitValue Then 'Matched All the search fields
                                    SingleID = SingleID & id & ","
                                End If
                            Else
                                ' WeightedHitList records each id once, when it is first seen in
                                ' any field.
                                finalhits.Add(1, id)
                                WeightedHitList = WeightedHitList & id & ","
                                If Looplength = 1 Then 'Matched All the search fields
                                    SingleID = SingleID & id & ","
                                End If
                            End If
                        Next
                    End If
                End If
            Next Dataparams
            If Len(SingleID) > 0 Then
                SingleID = Mid(SingleID, 1, Len(SingleID) - 1)
            End If
            If Len(WeightedHitList) > 0 Then
                WeightedHitList = Mid(WeightedHitList, 1, Len(WeightedHitList) - 1)
            End If
            ' Weighted results keep every id that matched any field, and otherwise only ids that
            ' matched all queried fields.
            If WeightedResults = False Then
                WeightedHitList = SingleID
            End If
            ' An empty id list skips the display query, so "Content" is returned as an empty
            ' collection.
            If Len(WeightedHitList) Then
                ' The comma-separated ids are fetched together with the same folder scope, in the
                ' requested order.
                RCollection1 = oSearch.ecmIndexSearchDisplayIO(WeightedHitList, ContentLanguage, listString, orderby, order)
                If RCollection1.Count() Then
                    For Each result In RCollection1
                        ErrorString = ""
                        item = o_CEK_cms_proc.CheckContentRules(result, m_RequestInfo.PreviewMode)
                        If item.Count() And ErrorString.Length = 0 Then
                            If item("ContentType") = Jallavik.Cms.Common.EkEnumeration.CMSContentType.XmlForms Then
                                record = fo.GetLibItemByContentAndParentv2_0("forms", CType(item("ContentID"), Long), CType(item("FolderID"), Long))
                            Else
                                record = fo.GetLibItemByContentAndParentv2_0("quicklinks", CType(item("ContentID"), Long), CType(item("FolderID"), Long))
                            End If

                            If record.Count <> 0 Then
                                LibraryFileName = o_CEK_cms_proc.AppendSitePathToFile(record(1)("LibraryFilename"))
                                item.Add(LibraryFileName, "ContentLinks")
                            Else
                                ContentID = CType(item("FolderID"), Long)
                                oTemplateData = fo.GetTemplateByFolderId(ContentID)
                                If ErrorString <> "" Then
                                    Err.Raise(1, "", ErrorString)
                                End If
                                LibraryFileName = o_CEK_cms_proc.AppendSitePathToFile(oTemplateData.FileName)
                                If (InStr(LibraryFileName, "?") > 0) Then
                                    QLink = "&"
                                Else
                                    QLink = "?"
                                End If
                                item.Add(LibraryFileName & QLink & "id=" & item("ContentID"), "ContentLinks")
                                oTemplateData = Nothing
                            End If
                            ReturnCollection.Add(item)
                        End If
                    Next
                End If
            End If

            ' The key names, including "looplenth", must match those read in IndexSearchResults.
            ds.Add(ReturnCollection, "Content")
            ds.Add(finalhits, "hits")
            ds.Add(Looplength, "looplenth")

            Return ds
        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
            Return ds
        End Try

    End Function
    ''' <summary>
    ''' Wraps the fragment in a root element so that several top-level elements can be parsed, then
    ''' walks only the root's direct children. An ektitem's child nodes are read by position as
    ''' xpath, type, valuetype, rangevalue1 and rangevalue2, so their order matters, and fewer than
    ''' five children makes the read fail. Other nodes are passed over.
    ''' </summary>
    Private Function ExtractIndexSearch(ByVal requestXML As String) As Hashtable
        Const XML_ROOT_STR As String = "root"

        Dim Doc As New XmlDocument
        ' With no resolver, external DTDs and entities referenced by the fragment are not fetched.
        Doc.XmlResolver = Nothing
        Doc.LoadXml("<" & XML_ROOT_STR & ">" & requestXML & "</" & XML_ROOT_STR & ">")

        ' The document's first child is the added root, because the string built above has no
        ' declaration before it.
        Dim XmlNode = Doc.FirstChild.FirstChild
        Dim object_count As Integer = 1
        Dim prefix As String

        Dim rht As New Hashtable

        Do While XmlNode IsNot Nothing
            If ("ektitem" = XmlNode.Name.ToString.ToLowerInvariant()) Then
                ' Items are numbered in document order as tellara_1_, tellara_2_, and so on. The tellara_list
                ' value must name these prefixes without the trailing underscore, e.g.
                ' "tellara_1,tellara_2", because lookups append "_xpath" and the other suffixes.
                prefix = "tellara_" & object_count & "_" 'set prefix
                object_count = object_count + 1

                rht.Add(prefix & "xpath", XmlNode.ChildNodes(0).InnerText)
                rht.Add(prefix & "type", XmlNode.ChildNodes(1).InnerText)
                rht.Add(prefix & "valuetype", XmlNode.ChildNodes(2).InnerText)
                rht.Add(prefix & "rangevalue1", XmlNode.ChildNodes(3).InnerText)
                rht.Add(prefix & "rangevalue2", XmlNode.ChildNodes(4).InnerText)
            ElseIf ("tellara_list" = XmlNode.Name.ToString.ToLower()) Then

                ' Only the first attribute is read, whatever its name. A second tellara_list element
                ' makes Hashtable.Add throw on the duplicate key.
                rht.Add("tellara_list", XmlNode.Attributes.Item(0).InnerText)

            End If
            XmlNode = XmlNode.NextSibling
        Loop

        XmlNode = Nothing

        Return rht

    End Function
    ''' <summary>
    ''' When no hashtable was parsed, values come from a late-bound Request.Form lookup. A hashtable
    ''' lookup of a missing key returns Nothing, and any exception also yields Nothing.
    ''' </summary>
    Private Function pIndexSearchPullRequest(ByVal key As String, ByVal Request As Object, ByVal requestXML As Hashtable) As String
        'Purpose: Because you have two ways to process this xmlIndexApi.ecmIndexSearchDisplay function
        'This is a generic function to pull from the request object or a hashtable
        'data as string

        Try
            If (requestXML Is Nothing) Then
                Return Request.Form(key)
            Else
                Return requestXML(key)
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Uses the same per-field hit counting as ecmIndexSearchCollectionDisplay. Here the fields are
    ''' named by the prefixes in tellara_list, and their text settings go through ConvertDataType
    ''' and ConvertSearchRangeType. A non-empty RequestXML makes the parsed fragment the only
    ''' source, and Request is not read.
    ''' </summary>
    Public Function ecmIndexSearchDisplay(ByVal xml_config_id As Long, ByVal WeightedResults As Boolean, ByVal folderID As Long, ByVal recursive As Boolean, ByVal orderby As String, ByVal order As String, ByVal Request As Object, Optional ByVal RequestXML As String = "") As Collection
        Dim listString As String = ""
        Dim ds As New Collection
        Dim finalhits As New Collection
        Dim RCollection1 As Collection
        Dim result As Collection
        Dim Dataparams As String
        Dim RCollection As Collection
        Dim ErrorString As String
        Dim oTemplateData As TemplateData = Nothing
        Dim item As Collection
        Dim record As Collection
        Dim ReturnCollection As New Collection
        Dim LibraryFileName As String
        Dim ContentID As Long
        Dim QLink As String
        Dim o_CEK_cms_proc As EkContent
        Dim ContentLanguage, Looplength As Integer
        Dim itemindex, VType, RType As String
        Dim DType, ReturnType As String
        Dim WeightedHitList As String = ""
        Dim SingleID As String = ""
        Dim fo As New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)

        Try
            Dim req As Hashtable = Nothing
            ' An empty RequestXML leaves req as Nothing, which sends every lookup to Request.Form.
            If RequestXML <> "" Then
                req = ExtractIndexSearch(RequestXML)
            End If
            ContentLanguage = m_RequestInfo.ContentLanguage()

            o_CEK_cms_proc = New EkContent(m_RequestInfo)
            Dim oSearch As New EkSearchRW(m_RequestInfo)
            ' Unlike the other search methods, a recursive search here asks for subfolder ids even
            ' when folderID is 0.
            If recursive Then
                listString = fo.GetAllSubFolderIds(folderID, "")
            Else
                listString = folderID
            End If

            Looplength = 0
            ' Each entry of tellara_list is a field prefix. The field count used for matching comes
            ' from the fields with values, not from the length of this list.
            Dim t() As String = Split(pIndexSearchPullRequest("tellara_list", Request, req), ",")
            Dim number As Integer = t.Length
            For Each Dataparams In t

                itemindex = LCase(pIndexSearchPullRequest(Dataparams & "_xpath", Request, req))
                DType = LCase(pIndexSearchPullRequest(Dataparams & "_type", Request, req))
                ReturnType = LCase(pIndexSearchPullRequest(Dataparams & "_valuetype", Request, req))

                ' Boolean fields take their value from valuetype, where "true" gives "True" and
                ' anything else gives "False"; rangevalue1 is ignored for them.
                If DType = "boolean" Then
                    If ReturnType = "true" Then
                        VType = "True"
                    Else
                        VType = "False"
                    End If
                Else
                    VType = pIndexSearchPullRequest(Dataparams & "_rangevalue1", Request, req)
                End If
                RType = pIndexSearchPullRequest(Dataparams & "_rangevalue2", Request, req)

                ' A value type of "jallavik_none" or an empty value skips the field entirely, so
                ' it is not counted in Looplength.
                If Not (ReturnType = "jallavik_none" Or VType = "") Then
                    ' Example: a boolean field with valuetype "true" is sent as data type boolean,
                    ' range type true and value "True".
                    RCollection = oSearch.ecmXpathContentIDs(itemindex, ContentLanguage, ConvertDataType(DType), ConvertSearchRangeType(ReturnType), VType, RType, xml_config_id, listString)
                    SingleID = ""
                    Looplength = Looplength + 1
                    If RCollection.Count() <> 0 Then
                        Dim templist As String = ""
                        For Each result In RCollection
                            templist = templist & result("ContentID") & ","
                        Next
                        If Len(templist) Then
                            templist = Mid(templist, 1, Len(templist) - 1)
                        End If
                        Dim IDArray() As String = Split(templist, ",")
                        Dim id As String
                        For Each id In IDArray
                            Dim HitValue As Integer
                            If DoesKeyExist(finalhits, id) Then 'Just increments the value for
                                HitValue = finalhits.Item(id)
                                HitValue = HitValue + 1
                                finalhits.Remove(id)
                                finalhits.Add(HitValue, id)
                                If Looplength = HitValue Then 'Matched All the search fields
                                    SingleID = SingleID & id & ","
                                End If
                            Else
                                finalhits.Add(1, id)
                                WeightedHitList = WeightedHitList & id & ","
                                If Looplength = 1 Then 'Matched All the search fields
                                    SingleID = SingleID & id & ","
                                End If
                            End If
                        Next
                    End If
                End If
            Next Dataparams
            If Len(SingleID) > 0 Then
                SingleID = Mid(SingleID, 1, Len(SingleID) - 1)
            End If
            If Len(WeightedHitList) > 0 Then
                WeightedHitList = Mid(WeightedHitList, 1, Len(WeightedHitList) - 1)
            End If
            If Not WeightedResults Then
                WeightedHitList = SingleID
            End If
            If Len(WeightedHitList) Then
                RCollection1 = oSearch.ecmIndexSearchDisplayIO(WeightedHitList, ContentLanguage, listString, orderby, order)
                If RCollection1.Count() <> 0 Then
                    For Each result In RCollection1
                        ErrorString = ""
                        item = o_CEK_cms_proc.CheckContentRules(result, m_RequestInfo.PreviewMode)
                        ' The same bitwise test as in ecmXpathSearch keeps every non-empty item
                        ' while ErrorString stays empty.
                        If item.Count() And ErrorString.Length = 0 Then
                            If item("ContentType") = Jallavik.Cms.Common.EkEnumeration.CMSContentType.XmlForms Then
                                record = fo.GetLibItemByContentAndParentv2_0("forms", CType(item("ContentID"), Long), CType(item("FolderID"), Long))

                            Else
                                record = fo.GetLibItemByContentAndParentv2_0("quicklinks", CType(item("ContentID"), Long), CType(item("FolderID"), Long))
                            End If
                            If record.Count <> 0 Then
                                LibraryFileName = o_CEK_cms_proc.AppendSitePathToFile(record(1)("LibraryFilename"))
                                item.Add(LibraryFileName, "ContentLinks")
                            Else
                                ContentID = CType(item("FolderID"), Long)
                                oTemplateData = fo.GetTemplateByFolderId(ContentID)
                                If ErrorString <> "" Then
                                    Err.Raise(1, "", ErrorString)
                                End If
                                LibraryFileName = o_CEK_cms_proc.AppendSitePathToFile(oTemplateData.FileName)
                                If (InStr(LibraryFileName, "?") > 0) Then
                                    QLink = "&"
                                Else
                                    QLink = "?"
                                End If
                                item.Add(LibraryFileName & QLink & "id=" & item("ContentID"), "ContentLinks")
                                oTemplateData = Nothing
                            End If
                            ReturnCollection.Add(item)
                        End If
                    Next
                End If
            End If

            ds.Add(ReturnCollection, "Content")
            ds.Add(finalhits, "hits")
            ds.Add(Looplength, "looplenth")
            Return ds
        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
            Return ds
        End Try
    End Function
    ''' <summary>
    ''' Passes the label rows straight to the data layer, with exceptions going through EkException.
    ''' </summary>
    Public Sub SetXpathLabels(ByVal XMLConfigID As Long, ByVal Items As Collection)
        Dim oRW As EkSearchRW

        Try
            oRW = New EkSearchRW(m_RequestInfo)
            oRW.SetXpathLabels(XMLConfigID, Items)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Passing Nothing makes the full overload load the content by id.
    ''' </summary>
    Public Overloads Sub IndexDoc(ByVal DocId As Long, Optional ByVal ignoreEx As Boolean = False)
        Dim tmp As Collection = Nothing
        IndexDoc(DocId, ignoreEx, tmp)
    End Sub
    ''' <summary>
    ''' Indexes one content item. It returns without writing unless ContentType is 1 or 2 and the
    ''' item has a non-empty XmlConfiguration carrying a CollectionID. ContentHtml is parsed as XML,
    ''' and each configured XPath is applied to it. Values are trimmed, and empty ones are skipped.
    ''' Numeric and date types must pass IsNumeric or IsDate, and an unknown type is skipped. All
    ''' accepted values are sent in one IndexDoc call.
    ''' </summary>
    Public Overloads Sub IndexDoc(ByVal DocId As Long, ByVal ignoreEx As Boolean, ByRef ContentObject As Collection)
        Dim oSearchRW As EkSearchRW
        Dim ContentItem As Collection
        Dim ContentData As Collection = Nothing
        Dim XmlConfig As Collection
        Dim record As Collection
        Dim Paths As New Collection
        Dim Properties As New Collection
        Dim Doc As New XmlDocument
        Dim nav As XPath.XPathNavigator
        Dim iter As XPath.XPathNodeIterator
        Dim CollectionID As Long
        Dim FolderId As Long
        Dim bSave As Boolean = False
        Dim dc As New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)

        Try
            oSearchRW = New EkSearchRW(m_RequestInfo)

            ' A preloaded content collection is used as given and skips the database read.
            If ContentObject IsNot Nothing Then
                ContentItem = ContentObject
            Else
                ContentItem = dc.GetContentByID(DocId, False, True, True)
            End If
            If Not (ContentItem("ContentType") = 1 Or ContentItem("ContentType") = 2) Then
                Exit Sub
            End If

            FolderId = ContentItem("FolderID")

            If DoesKeyExist(ContentItem, "XmlConfiguration") Then
                ContentData = ContentItem("XmlConfiguration")
            End If
            If ContentData Is Nothing Then
                Exit Sub
            End If
            If ContentData.Count = 0 Then
                Exit Sub
            End If
            CollectionID = ContentData("CollectionID")

            Doc.XmlResolver = Nothing
            ' ContentHtml must be well-formed XML; otherwise LoadXml throws and the ignoreEx
            ' handling applies.
            Doc.LoadXml(ContentItem("ContentHtml"))

            nav = Doc.CreateNavigator

            XmlConfig = GetXMLIndexConfig(CollectionID)

            For Each record In XmlConfig
                Dim DataType As String
                DataType = LCase(record("type"))
                ' "XPath" and "xpath" reach the same entry because Collection keys ignore case.
                iter = nav.Select(record("XPath"))
                While iter.MoveNext
                    Properties = New Collection
                    bSave = False
                    Dim Value As String
                    ' The navigator's Value is the node's string value, meaning the concatenated
                    ' text of all its descendants for an element.
                    Value = iter.Current.Value.Trim
                    If Value = "" Then Continue While

                    Select Case DataType
                        Case "nonnegativeinteger"
                            ' Example: "  12 " is trimmed to "12", passes IsNumeric and is stored
                            ' as numeric, while "abc" is skipped.
                            If IsNumeric(Value) Then
                                bSave = True
                                Properties.Add("numeric", "type")
                            End If
                        Case "date"
                            If IsDate(Value) Then
                                bSave = True
                                Properties.Add("date", "type")
                            End If
                        Case "decimal"
                            If IsNumeric(Value) Then
                                bSave = True
                                Properties.Add("numeric", "type")
                            End If
                        Case "boolean"
                            bSave = True
                            Properties.Add("boolean", "type")
                        Case "string"
                            bSave = True
                            Properties.Add("string", "type")
                            ' String values keep their original whitespace, but the empty check
                            ' above ran on the trimmed text, so whitespace-only values are still
                            ' skipped.
                            Value = iter.Current.Value
                        Case "nonnegativeandblank"
                            bSave = True
                            Properties.Add("string", "type")
                        Case "selection"
                            bSave = True
                            Properties.Add("string", "type")
                    End Select
                    If bSave = False Then Continue While
                    Properties.Add(record("xpath"), "xpath")
                    Properties.Add(Value, "value")
                    Paths.Add(Properties)
                End While
            Next

            ' When no value passes, no index call is made for this document.
            If Paths.Count > 0 Then
                oSearchRW.IndexDoc(CollectionID, DocId, FolderId, Paths)
            End If
        Catch ex As Exception

            ' With ignoreEx set, the failure is written to the event log with the content id and
            ' message, and the caller continues.
            If Not ignoreEx Then
                EkException.ThrowException(ex)
            Else
                EkException.WriteToEventLog("Failed to index content with id = " & DocId & " error was " & ex.Message, EventLogEntryType.Error)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Reads the current rows and passes all of them to the same delete call SetXmlIndexConfig
    ''' uses; no event-manager notification follows here.
    ''' </summary>
    Public Sub DeleteXmlIndexConfig(ByVal XmlConfigID As Long)
        Try
            Dim oRW As New EkSearchRW(m_RequestInfo)
            Dim col As Collection = GetXMLIndexConfig(XmlConfigID)

            oRW.DeleteXmlIndexConfig(XmlConfigID, col)

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub
    Public Sub RemoveIndexDoc(ByVal DocId As Long)
        Try
            Dim oRW As New EkSearchRW(m_RequestInfo)
            oRW.RemoveIndexDoc(DocId)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Collects the xml content in the folder and all of its subfolders as id-and-language pairs,
    ''' then removes each one from the index. CInt limits ContentID to the Integer range, and a
    ''' larger id overflows and ends the loop.
    ''' </summary>
    Public Sub RemoveAllIndexDoc(ByVal FolderId As Long)
        Dim folders As String
        Dim x As Collection
        Dim y As Collection
        Dim curlang As Integer = m_RequestInfo.ContentLanguage
        Dim fo As New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)

        Try
            Dim oRW As EkSearchRW = New EkSearchRW(m_RequestInfo)
            folders = fo.GetAllSubFolderIds(FolderId, "")
            folders = oRW.GetAllContentByFolders(folders, "xml")
            x = oRW.CreateCollectionFromIDnLang(folders)
            For Each y In x
                ' must update m_reqinfo so updates use correct language id no matter what langauge is set as current
                m_RequestInfo.ContentLanguage = y("ContentLanguage")
                RemoveIndexDoc(CInt(y("ContentID")))
            Next
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            ' Any failure ends the loop and is raised to the caller. The Finally block still restores
            ' the caller's language.
            m_RequestInfo.ContentLanguage = curlang
        End Try
    End Sub
    Public Sub ReIndexAllDoc(ByVal XMLConfigID As Long)
        ' The language in effect on entry is put back in Finally, whether or not reindexing fails.
        Dim curlang As Integer = m_RequestInfo.ContentLanguage
        Try
            Dim oRW As EkSearchRW
            oRW = New EkSearchRW(m_RequestInfo)
            oRW.ReIndexAllDocs(XMLConfigID)
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            m_RequestInfo.ContentLanguage = curlang
        End Try
    End Sub
#End Region

#Region "Private Methods"


    ''' <summary>
    ''' Maps search-side type names without regard to case. Any unrecognized name, including empty
    ''' or Nothing, becomes string. These names differ from the type names IndexDoc checks.
    ''' </summary>
    Private Function ConvertDataType(ByVal DataType As String) As EkEnumeration.XMLDataType
        Select Case LCase(DataType)
            Case "boolean"
                Return EkEnumeration.XMLDataType.boolean
            Case "date"
                Return EkEnumeration.XMLDataType.date
            Case "multiselection"
                Return EkEnumeration.XMLDataType.multiselection
            Case "number"
                Return EkEnumeration.XMLDataType.number
            Case "selection"
                Return EkEnumeration.XMLDataType.selection
            Case Else
                Return EkEnumeration.XMLDataType.string
        End Select
    End Function
    ''' <summary>
    ''' Maps range names without regard to case, and any unrecognized value, including empty,
    ''' becomes undefined.
    ''' </summary>
    Private Function ConvertSearchRangeType(ByVal RangeType As String) As EkEnumeration.XMLSearchRangeType
        Select Case LCase(RangeType)
            Case "between"
                Return EkEnumeration.XMLSearchRangeType.between
            Case "equal"
                Return EkEnumeration.XMLSearchRangeType.equal
            Case "exact_phrase"
                Return EkEnumeration.XMLSearchRangeType.exact_phrase
            Case "false"
                Return EkEnumeration.XMLSearchRangeType.false
            Case "greater_than"
                Return EkEnumeration.XMLSearchRangeType.greater_than
            Case "less_than"
                Return EkEnumeration.XMLSearchRangeType.less_than
            Case "true"
                Return EkEnumeration.XMLSearchRangeType.true
            Case Else
                Return EkEnumeration.XMLSearchRangeType.undefined
        End Select
    End Function
#End Region

#Region "Display Search Results"
    ''' <summary>
    ''' Runs ecmIndexSearchCollectionDisplay and copies each returned content item, via
    ''' ContentColtoDS, into an IndexSearchItems entry. Hits comes from the per-id count and
    ''' QuickLink from the built ContentLinks. It returns Nothing when no field was queried or no
    ''' content survived.
    ''' </summary>
    Public Function IndexSearchResults(ByVal XmlConfigID As Long, ByVal WeightedResults As Boolean, ByVal folderID As Long, ByVal recursive As Boolean, ByVal ShowSummary As Boolean, ByVal orderby As String, ByVal order As String, _
                                    ByVal cSearch As Common.EkAdvanceSearchCol, _
                                    Optional ByVal label_NoResults As String = "<p>Your search did not match any documents.</p>", _
                                    Optional ByVal label_hit As String = "* ") As Common.IndexSearchItems()
        Dim hitscol As New Collection
        Dim result As New Collection
        Dim RCollection As New Collection
        Dim RCollection1 As New Collection
        Dim o_CEK_cms_proc As EkContent
        Dim Hits As Integer
        Dim linenum As Integer
        Dim da As Common.ContentBase
        Dim LSearchAll As Common.IndexSearchItems()
        Dim Looplength As Integer

        Try
            o_CEK_cms_proc = New EkContent(m_RequestInfo)

            RCollection = ecmIndexSearchCollectionDisplay(XmlConfigID, WeightedResults, folderID, recursive, orderby, order, cSearch)
            RCollection1 = RCollection("Content")
            hitscol = RCollection("hits")
            Looplength = RCollection("looplenth")

            ' The array is sized to the number of items, so index maxresult is the last entry.
            Dim maxresult As Integer = RCollection1.Count() - 1
            ReDim LSearchAll(maxresult)
            If Looplength > 0 And RCollection1.Count() > 0 Then
                linenum = 0
                For Each result In RCollection1
                    ' The id is turned into text so it matches the string keys stored in the hits
                    ' collection. In the earlier two-field example, a weighted search gives item 7
                    ' a Hits value of 2 and item 5 a value of 1.
                    Hits = hitscol(CStr(result("ContentID")))
                    da = o_CEK_cms_proc.ContentColtoDS(result, False)
                    LSearchAll(linenum) = New Common.IndexSearchItems()
                    LSearchAll(linenum).Comment = da.Comment
                    LSearchAll(linenum).ContentStatus = da.ContentStatus
                    LSearchAll(linenum).DateCreated = da.DateCreated
                    LSearchAll(linenum).DateModified = da.DateModified
                    LSearchAll(linenum).DefaultXslt = da.DefaultXslt
                    LSearchAll(linenum).DisplayDateCreated = da.DisplayDateCreated
                    LSearchAll(linenum).DisplayDateModified = da.DisplayDateModified
                    LSearchAll(linenum).DisplayEndDate = da.DisplayEndDate
                    LSearchAll(linenum).DisplayGoLiveDate = da.DisplayGoLiveDate
                    LSearchAll(linenum).DisplayStartDate = da.DisplayStartDate
                    LSearchAll(linenum).EndDate = da.EndDate
                    LSearchAll(linenum).EndDateAction = da.EndDateAction
                    LSearchAll(linenum).FolderId = da.FolderId
                    LSearchAll(linenum).GoLiveDate = da.GoLiveDate
                    LSearchAll(linenum).Hits = Hits
                    LSearchAll(linenum).Html = da.Html
                    LSearchAll(linenum).HyperLink = da.HyperLink
                    LSearchAll(linenum).Id = da.Id
                    LSearchAll(linenum).InheritedFrom = da.InheritedFrom
                    LSearchAll(linenum).IsInherited = da.IsInherited
                    LSearchAll(linenum).IsPrivate = da.IsPrivate
                    LSearchAll(linenum).Language = da.Language
                    LSearchAll(linenum).LanguageDescription = da.LanguageDescription
                    LSearchAll(linenum).LastEditorFname = da.LastEditorFname
                    LSearchAll(linenum).LastEditorLname = da.LastEditorLname
                    LSearchAll(linenum).PackageDisplayXslt = da.PackageDisplayXslt
                    LSearchAll(linenum).QuickLink = result("ContentLinks")
                    LSearchAll(linenum).StartDate = da.StartDate
                    LSearchAll(linenum).Status = da.Status
                    LSearchAll(linenum).Teaser = da.Teaser
                    LSearchAll(linenum).TemplateLink = da.TemplateLink
                    LSearchAll(linenum).Title = da.Title
                    LSearchAll(linenum).UserId = da.UserId
                    LSearchAll(linenum).Xslt1 = da.Xslt1
                    LSearchAll(linenum).Xslt2 = da.Xslt2
                    LSearchAll(linenum).Xslt3 = da.Xslt3
                    LSearchAll(linenum).Xslt4 = da.Xslt4
                    LSearchAll(linenum).Xslt5 = da.Xslt5
                    LSearchAll(linenum).FieldList = da.FieldList
                    LSearchAll(linenum).Image = da.Image
                    LSearchAll(linenum).ImageThumbnail = da.ImageThumbnail
                    linenum = linenum + 1
                Next
            Else
                LSearchAll = Nothing
            End If

        Catch ex As Exception
            Dim str As String = ex.Message & " [AppUI ecmIndexSearchDisplay]"
            Throw ex
        End Try

        Return LSearchAll
    End Function
#End Region

#End Region

#Region "Member Variables"
    ''' <summary>
    ''' The shared request information behind every data-access object this class creates; its
    ''' ContentLanguage decides which language each query uses.
    ''' </summary>
    Private m_RequestInfo As EkRequestInformation

    Private m_iCallerId As Long = 0
    Private m_strSite As String = ""
    Private ContentLanguage As Integer

#End Region

End Class
#End Region
