Imports System.Xml
Imports System.Xml.Xsl
Imports System.Xml.XPath
Imports System.IO
Imports System.Text
Imports System.Collections.Generic
Imports System.Runtime.CompilerServices
Imports System.Web
Imports Jallavik.Cms
Imports Jallavik.Cms.Content
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Workarea
Imports Jallavik.Cms.Framework.Core.Packaging
Imports Jallavik.Cms.Framework.UI
Imports Jallavik.Cms.Common.EkEnumeration
Imports Jallavik.Cms.Framework.Content
Imports Jallavik.Cms.Interfaces.Context
Imports Jallavik.Cms.Framework.Context
Imports Jallavik.Cms.Framework.UI.Controls.ZenteTo

Partial Public Class ApplicationAPI
    Inherits ApiSupport

#Region "XmlIndexing Methods"
    ''' <summary>
    ''' Reads the index settings for XmlConfigID and copies each row into an IndexXmlConfig, one
    ''' entry per row and in row order. An empty row set gives a zero-length array.
    ''' </summary>
    Public Function LoadXMLIndexConfig(ByVal XmlConfigID As Int64) As Jallavik.Cms.Common.IndexXmlConfig()
        Dim config As Collection
        Dim i As Int32
        Dim irow As Collection
        Dim results As Jallavik.Cms.Common.IndexXmlConfig()
        i = 0
        Try
            config = Me.EkXmlIndexingRef.GetXMLIndexConfig(XmlConfigID)
            ReDim results(config.Count - 1)
            For Each irow In config
                results(i) = New Jallavik.Cms.Common.IndexXmlConfig
                results(i).Id = irow("ID")
                results(i).XmlConfigId = irow("XmlConfigID")
                results(i).XPath = irow("xpath")
                results(i).Type = irow("type")
                results(i).DisplayType = irow("style")
                ' The labels column holds one label per language, and the one keyed by the current
                ' ContentLanguage as a string is used. For example, language 1033 reads
                ' labels("1033").
                results(i).Label = CStr(irow("labels")(CStr(Me.ContentLanguage)))
                i = i + 1
            Next
            Return results
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs an XSLT over XML and passes XLIFF details in as stylesheet parameters. ErrorString is
    ''' reset to empty, so a non-empty ErrorString after the call is the only sign of failure,
    ''' because error text comes back as the return value too.
    ''' </summary>
    Public Function XlifTransform(ByVal XML As String, ByVal DisplayXslt As String, ByVal xlifftranslatedfilepath As String, ByVal xfilename As String, ByVal sourcelang As String, ByVal targetlang As String, ByRef ErrorString As String) As String
        Dim sw As New StringWriter
        Dim str As String = ""
        str = ""
        ErrorString = ""
        Dim input As New System.IO.MemoryStream
        Dim output As New System.IO.MemoryStream
        Dim enc As New System.Text.UTF8Encoding
        Dim Args As New XsltArgumentList
        Try
            ' Without a stylesheet the input is returned untouched, before the XML declaration is
            ' stripped.
            If Len(DisplayXslt) = 0 Then
                'no xslt file, no sense to transform.... display warning
                Return XML
            Else
                ' Only this exact declaration text is removed. A declaration that also has an
                ' encoding or standalone attribute stays in place.
                XML = Replace(XML, "<?xml version=""1.0""?>", "")
                Try

                    ' All four parameters go in with an empty namespace URI, so the stylesheet
                    ' must declare them as unqualified top-level params with these names.
                    Args.AddParam("original", "", xfilename)
                    Args.AddParam("xliff-file", "", xlifftranslatedfilepath)
                    Args.AddParam("targetlang", "", targetlang)
                    Args.AddParam("sourcelang", "", sourcelang)

                    ' Any URL that the transform resolves through this resolver is fetched with
                    ' the process's default credentials.
                    Dim Resolve As New XmlUrlResolver
                    Resolve.Credentials = System.Net.CredentialCache.DefaultCredentials
                    str = EkXml.XSLTransform(XML, DisplayXslt, False, False, Args, True, Resolve)
                Catch xmle2 As System.Xml.XmlException
                    ' A malformed stylesheet or document returns an HTML fragment with the line
                    ' and position of the fault. The same text goes into ErrorString.
                    str += "<li>Error: Loading XSL Document" & DisplayXslt & " <BR>"
                    str += "----------------------------<BR>"
                    str += "Error Line:" & xmle2.LineNumber & "<BR>"
                    str += "Error Position:" & xmle2.LinePosition & "<BR>"
                    str += "Error Url:" & xmle2.HelpLink & "<BR><BR>"
                    str += "Error Position:" & xmle2.Message & "<BR><BR>"
                    ErrorString = str
                    Return str
                End Try
            End If
        Catch ex As Exception
            ' Any other failure is reported only through the message text. The method then falls
            ' through to the final Return with this string.
            str = "<li>Error Occured while processing the XML/XSL:<br>" & ex.Message
            ErrorString = str
        End Try
        Return str
    End Function
    ''' <summary>
    ''' Returns True on success. On failure it fills ErrorString and rethrows, so a caller never
    ''' receives False.
    ''' </summary>
    Public Function SetXmlIndexConfig(ByVal XmlConfigID As Int64, ByVal Items As Collection, ByRef ErrorString As String) As Boolean
        Try
            Me.EkXmlIndexingRef.SetXmlIndexConfig(XmlConfigID, Items)
            Return True
        Catch ex As Exception
            ErrorString = ex.Message & " [AppUI SetXMLConfigIndexes]"
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Groups search results by their hit count and renders the groups from most hits to fewest.
    ''' Within a group, items keep the order of the Content collection.
    ''' </summary>
    Public Function ecmIndexSearchCollectionDisplay(ByVal XmlConfigID As Int64, ByVal WeightedResults As Boolean, ByVal folderID As Long, ByVal recursive As Boolean, ByVal ShowSummary As Boolean, ByVal orderby As String, ByVal order As String, ByVal cSearch As Jallavik.Cms.Common.EkAdvanceSearchCol, Optional ByVal label_NoResults As String = "<p>Your search did not match any documents.</p>", Optional ByVal label_hit As String = "* ") As String
        Dim content As New Collection
        Dim contentitem As New Collection
        Dim hits As New Collection
        Dim titles As New Collection
        Dim teasers As New Collection
        Dim Items As Integer
        Dim htmloutput As String
        Dim ytemp As String
        Dim hitsrowid As Integer
        Dim treerow As Integer
        Dim itemscount As Integer
        Dim temp As String
        Dim i, ii As Integer
        Dim results As String(,)
        Dim rowcount As Integer()

        Try
            Dim Collectionreturn As Collection = Me.EkXmlIndexingRef.ecmIndexSearchCollectionDisplay(XmlConfigID, WeightedResults, folderID, recursive, orderby, order, cSearch)
            content = CType(Collectionreturn.Item("Content"), Collection)
            hits = CType(Collectionreturn.Item("hits"), Collection)
            ' Items is used as the highest hit-count row. Each content item's hit value from the
            ' hits collection must fall between 1 and Items + 1 to fit the arrays below.
            Items = Collectionreturn("looplenth")

            itemscount = content.Count
            ' Both a positive row bound and at least one content item are needed. Otherwise only
            ' label_NoResults is returned.
            If Items > 0 And content.Count > 0 Then
                'the array so that you know how tall it need to be
                ReDim results(Items + 1, itemscount)
                ' rowcount(n) counts how many items have n hits, and it is also the next column to
                ' fill in results(n, ...).
                ReDim rowcount(Items + 1)
                For treerow = 1 To Items
                    rowcount(Items) = 0
                Next

                For Each contentitem In content
                    ytemp = ""
                    ' The link and title are inserted without encoding, and so is the teaser
                    ' below.
                    ytemp = ytemp & "<a href=""" & contentitem("ContentLinks") & """>" & contentitem("ContentTitle") & "</a>"
                    If ShowSummary Then
                        ytemp = ytemp & contentitem("ContentTeaser")
                    Else
                        ytemp = ytemp & "<br>"
                    End If
                    ytemp = ytemp & "<br>"
                    ' hits is keyed by ContentID as a string and gives that item's row. For
                    ' example, items A and C with 3 hits and B with 1 hit give rowcount(3) = 2 and
                    ' rowcount(1) = 1.
                    hitsrowid = hits(CStr(contentitem("ContentID")))
                    rowcount(hitsrowid) += 1
                    results(hitsrowid, rowcount(hitsrowid)) = ytemp
                Next
                htmloutput = ""
                'loop through all the hits from the most hits
                For treerow = Items To 1 Step -1
                    'first one is the number of hits
                    If rowcount(treerow) > 0 Then
                        temp = ""
                        ' The weight marker is label_hit repeated once per hit in this row.
                        For ii = 1 To treerow
                            temp = temp & label_hit
                        Next
                        ' With WeightedResults off, the groups are still ordered by hit count, but
                        ' no markers or rules are written between them.
                        If WeightedResults Then htmloutput = htmloutput & temp & "<br>"
                        For i = 1 To rowcount(treerow)
                            htmloutput = htmloutput & results(treerow, i)
                        Next
                        If WeightedResults Then htmloutput = htmloutput & "<hr>"
                    End If
                Next
            Else

                htmloutput = label_NoResults
            End If
            Return htmloutput
        Catch ex As Exception
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Works the same way as ecmIndexSearchCollectionDisplay, but the criteria come from Request
    ''' and an optional XML string, and the breaks are written in self-closing form.
    ''' </summary>
    Public Function ecmIndexSearchDisplay(ByVal XmlConfigID As Int64, ByVal WeightedResults As Boolean, ByVal folderID As Long, ByVal recursive As Boolean, ByVal ShowSummary As Boolean, ByVal orderby As String, ByVal order As String, ByVal Request As Object, Optional ByVal label_NoResults As String = "<p>Your search did not match any documents.</p>", Optional ByVal label_hit As String = "* ", Optional ByVal requestXML As String = "") As String
        Dim content As New Collection
        Dim contentitem As New Collection
        Dim hits As New Collection
        Dim titles As New Collection
        Dim teasers As New Collection
        Dim Items As Integer
        Dim htmloutput As String
        Dim ytemp As String
        Dim hitsrowid As Integer
        Dim treerow As Integer
        Dim itemscount As Integer
        Dim temp As String
        Dim i, ii As Integer
        Dim results As String(,)
        Dim rowcount As Integer()

        Try
            ' requestXML may arrive HTML-encoded, so it is decoded before being passed on. An
            ' empty value is passed through as is.
            If requestXML <> "" Then
                requestXML = System.Web.HttpUtility.HtmlDecode(requestXML)
            End If

            Dim Collectionreturn As Collection = Me.EkXmlIndexingRef.ecmIndexSearchDisplay(XmlConfigID, WeightedResults, folderID, recursive, orderby, order, Request, requestXML)
            content = CType(Collectionreturn.Item("Content"), Collection)
            hits = CType(Collectionreturn.Item("hits"), Collection)
            Items = Collectionreturn("looplenth")

            itemscount = content.Count
            If Items > 0 And content.Count > 0 Then
                'the array so that you know how tall it need to be
                ReDim results(Items + 1, itemscount)
                ReDim rowcount(Items + 1)
                For treerow = 1 To Items
                    rowcount(Items) = 0
                Next

                For Each contentitem In content
                    ytemp = ""
                    ytemp = ytemp & "<a href=""" & contentitem("ContentLinks") & """>" & contentitem("ContentTitle") & "</a>"
                    If ShowSummary Then
                        ytemp = ytemp & contentitem("ContentTeaser")
                    Else
                        ytemp = ytemp & "<br/>"
                    End If
                    ytemp = ytemp & "<br/>"
                    ' Every content item must have an entry in hits under its ContentID, because
                    ' its row comes from that entry.
                    hitsrowid = hits(CStr(contentitem("ContentID")))
                    rowcount(hitsrowid) += 1
                    results(hitsrowid, rowcount(hitsrowid)) = ytemp
                Next
                htmloutput = ""
                'loop through all the hits from the most hits
                For treerow = Items To 1 Step -1
                    'first one is the number of hits
                    If rowcount(treerow) > 0 Then
                        temp = ""
                        For ii = 1 To treerow
                            temp = temp & label_hit
                        Next
                        If WeightedResults Then htmloutput = htmloutput & temp & "<br/>"
                        For i = 1 To rowcount(treerow)
                            htmloutput = htmloutput & results(treerow, i)
                        Next
                        If WeightedResults Then htmloutput = htmloutput & "<hr/>"
                    End If
                Next
            Else

                htmloutput = label_NoResults
            End If
            Return htmloutput
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Collects the values of XPath within the folder, one per row, for use as drop-down options.
    ''' The result always has at least one element.
    ''' </summary>
    Public Function IndexGetDropDownList(ByVal XmlConfigID As Int64, ByVal XPath As String, ByVal FolderID As Long, ByVal Recursive As Boolean) As String()
        Dim config As Collection
        Dim irow As Collection
        Dim values As New List(Of String)
        Try
            config = Me.EkXmlIndexingRef.IndexGetDropDownList(XPath, XmlConfigID, FolderID, Recursive)
            For Each irow In config
                ' Reading stops at the first row that has no columns, and any later rows are
                ' ignored.
                If irow.Count = 0 Then
                    Exit For
                Else
                    ' Empty values before the first non-empty one are dropped.
                    If values.Count = 1 AndAlso values(0) = "" Then values.Clear()
                    ' Only the first column of each row is used, with surrounding spaces trimmed.
                    values.Add(Trim(irow(1)))
                End If
            Next
            ' When nothing was collected, a single empty string is returned, so callers always get
            ' a one-element list at minimum.
            If values.Count = 0 Then values.Add("")
            Return values.ToArray()
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Keeps the shorter signature. It forwards every argument unchanged to the longer overload and
    ''' inserts False right after formname.
    ''' </summary>
    Public Function ecmIndexSearch(ByVal XmlConfigID As Int64, ByVal folderID As Long, ByVal recursive As Boolean, ByVal formname As String, Optional ByVal label_Submit As String = "Submit", Optional ByVal label_Select As String = "No Selection", Optional ByVal label_Equal As String = "Equal", Optional ByVal label_Less_Than As String = "Less Than", Optional ByVal label_Greater_Than As String = "Greater Than", Optional ByVal label_Between As String = "Between", Optional ByVal label_Exact_Phrase As String = "Exact Phrase", Optional ByVal label_Contains As String = "Contains", Optional ByVal label_input_number As String = "Input needs to be a number", Optional ByVal label_input_date As String = "Input needs to be a date", Optional ByVal label_on As String = "On", Optional ByVal label_before As String = "Before", Optional ByVal label_after As String = "After", Optional ByVal label_date_Between As String = "Between", Optional ByVal ButtonImageSrc As String = "") As String

        Return ecmIndexSearch(XmlConfigID, folderID, recursive, formname, False, label_Submit, label_Select, label_Equal, label_Less_Than, label_Greater_Than, label_Between, label_Exact_Phrase, label_Contains, label_input_number, label_input_date, label_on, label_before, label_after, label_date_Between, ButtonImageSrc)
    End Function
#End Region

End Class
