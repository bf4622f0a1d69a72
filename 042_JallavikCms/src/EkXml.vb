Imports System.Threading
Imports System.Xml
Imports System.Xml.Xsl
Imports System.Xml.Serialization
Imports System.Net
Imports System.Web
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Globalization
Imports System.Configuration
Imports System.Collections.Specialized

Imports Saxon.Api
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Common.EkFunctions

''' <summary>
''' XML and XSLT Processing
''' </summary>
''' <remarks>
'''   caching is utilized when performing an XSL transform, this can be tweaked with web.config key ek_xslCacheTime (in seconds).
'''   Cached XSLT are set to expire and fall out of the cache as they are used. Set the caching time to higher values on a production server.
''' </remarks>
Public Class EkXml
    ''' <summary>
    ''' Stylesheets that may load with document() enabled, relative to the application root with
    ''' backslash separators. Entries are lower-cased before comparison, and repeated entries change
    ''' nothing because matching only counts hits.
    ''' </summary>
    Private Shared whiteList As New List(Of String)(New String() {
        "contentdesigner\compatibilityreport.xslt",
        "contentdesigner\designtoviewxslt.xslt",
        "contentdesigner\deviceconfigstotree.xslt",
        "contentdesigner\presentationtodata.xslt",
        "contentdesigner\template_getdesignname.xslt",
        "contentdesigner\template_xpathliteralstring.xslt",
        "contentdesigner\template_xsltattrval.xslt",
        "controls\forms\template_builddate.xslt",
        "controls\forms\template_getdesignname.xslt",
        "ewebeditpro\template_getdesignname.xslt",
        "ewebeditpro\template_xpathliteralstring.xslt",
        "ewebeditpro\template_xsltattrval.xslt",
        "localization\xliff\extractskltoxliffbase.xslt",
        "localization\xliff\prefilterskl.xslt",
        "calendaradmin\xslt\template_admin_common.xslt",
        "calendaradmin\xslt\template_dtselector_common.xslt",
        "calendaradmin\xslt\template_dtselector_date.xslt",
        "calendaradmin\xslt\template_dtselector_time.xslt",
        "calendaradmin\xslt\template_month.xslt",
        "contentdesigner\choicesfielddataitems.xslt",
        "contentdesigner\choicesfielddataitemsro.xslt",
        "contentdesigner\cmsdatalist.xslt",
        "contentdesigner\contentincoming.xslt",
        "contentdesigner\contentoutgoing.xslt",
        "contentdesigner\copysourcetotarget11.xslt",
        "contentdesigner\datalistspectodatalistcombo.xslt",
        "contentdesigner\datalisttoselectoptions.xslt",
        "contentdesigner\designtoentryxslt.xslt",
        "contentdesigner\designtofieldlist.xslt",
        "contentdesigner\designtofieldlistjs.xslt",
        "contentdesigner\designtofieldtree.xslt",
        "contentdesigner\designtoform.xslt",
        "contentdesigner\designtoindex.xslt",
        "contentdesigner\designtoschema.xslt",
        "contentdesigner\designtoviewpage.xslt",
        "contentdesigner\designtoviewxslt.xslt",
        "contentdesigner\ektaccesseval.xslt",
        "contentdesigner\localizecombobox.xslt",
        "contentdesigner\presentationtodata.xslt",
        "contentdesigner\resxdata.xslt",
        "contentdesigner\selectlistpreview.xslt",
        "contentdesigner\selecttagtochoicesfield.xslt",
        "contentdesigner\template_buildxpath.xslt",
        "contentdesigner\template_copydata.xslt",
        "contentdesigner\template_datalist.xslt",
        "contentdesigner\template_ektdesignns_resource.xslt",
        "contentdesigner\template_getdesignname.xslt",
        "contentdesigner\template_identitytoxslt.xslt",
        "contentdesigner\template_paramdesignto.xslt",
        "contentdesigner\template_richmode.xslt",
        "contentdesigner\template_schemaqname.xslt",
        "contentdesigner\template_schemaroot.xslt",
        "contentdesigner\template_xpathliteralstring.xslt",
        "contentdesigner\template_xsltattrval.xslt",
        "contentdesigner\unpackagedesign.xslt",
        "contentdesigner\unpackagedocument.xslt",
        "contentdesigner\unpackagefieldlist.xslt",
        "contentdesigner\unpackagepresentation.xslt",
        "contentdesigner\unpackageschema.xslt",
        "contentdesigner\unpackageview.xslt",
        "contentdesigner\updatefieldlist.xslt",
        "contentdesigner\validatedesign.xslt",
        "contentdesigner\validatespectodatatypecombo.xslt",
        "contentdesigner\validatespectoexamplescombo.xslt",
        "contentdesigner\validatespectovalidationcombo.xslt",
        "controls\template_copydata.xslt",
        "controls\forms\contactinfo.xslt",
        "controls\forms\defaultformemailbody.xslt",
        "controls\forms\defaultformtaskdescription.xslt",
        "controls\forms\formdataxml.xslt",
        "controls\forms\formreportchoices.xslt",
        "controls\forms\formreportlist.xslt",
        "controls\forms\formreportpoll.xslt",
        "controls\forms\formreporttable.xslt",
        "controls\forms\formreporttotals.xslt",
        "controls\forms\histogramreportpoll.xslt",
        "controls\forms\selectformfield.xslt",
        "controls\forms\selectformreport.xslt",
        "controls\forms\selectinitialform.xslt",
        "controls\forms\template_buildcellcheck.xslt",
        "controls\forms\template_builddatavalue.xslt",
        "controls\forms\template_builddate.xslt",
        "controls\forms\template_buildfooter.xslt",
        "controls\forms\template_buildheader.xslt",
        "controls\forms\template_builduser.xslt",
        "controls\forms\template_copydata.xslt",
        "controls\forms\template_datalist.xslt",
        "controls\forms\template_formdatadisplay.xslt",
        "controls\forms\template_formfieldvalue.xslt",
        "controls\forms\template_getdesignname.xslt",
        "controls\forms\template_identitytoxslt.xslt",
        "controls\forms\template_standardcolumns.xslt",
        "controls\forms\updatefieldlist.xslt",
        "controls\forms\vacationrequest.xslt",
        "dmsmenu\xslt\community.xslt",
        "dmsmenu\xslt\taxonomy.xslt",
        "dmsmenu\xslt\workarea.xslt",
        "ewebeditpro\cmsdatalist.xslt",
        "ewebeditpro\designtoentryxslt.xslt",
        "ewebeditpro\designtofieldlist.xslt",
        "ewebeditpro\ektaccesseval.xslt",
        "ewebeditpro\ektfilter.xslt",
        "ewebeditpro\ektfiltercustom.xslt",
        "ewebeditpro\ektfilterekttags.xslt",
        "ewebeditpro\ektfilterxhtml10.xslt",
        "ewebeditpro\locale1to2.xslt",
        "ewebeditpro\template_buildxpath.xslt",
        "ewebeditpro\template_copydata.xslt",
        "ewebeditpro\template_datalist.xslt",
        "ewebeditpro\template_getdesignname.xslt",
        "ewebeditpro\template_identitytoxslt.xslt",
        "ewebeditpro\template_paramdesignto.xslt",
        "ewebeditpro\template_xpathliteralstring.xslt",
        "ewebeditpro\template_xsltattrval.xslt",
        "ewebeditpro\unpackagedesign.xslt",
        "ewebeditpro\unpackagedocument.xslt",
        "ewebeditpro\unpackagefieldlist.xslt",
        "ewebeditpro\unpackagepresentation.xslt",
        "ewebeditpro\unpackageschema.xslt",
        "localization\includeforlist.xsl",
        "localization\languagelist.xsl",
        "localization\languagesubtagregistry.xsl",
        "localization\scriptlist.xsl",
        "localization\territorylist.xsl",
        "localization\territorytree.xsl",
        "localization\xliff\extractskltoxliff10.xslt",
        "localization\xliff\extractskltoxliff11.xslt",
        "localization\xliff\extractskltoxliff12.xslt",
        "localization\xliff\extractskltoxliff121.xslt",
        "localization\xliff\extractskltoxliffbase.xslt",
        "localization\xliff\matchtrans11.xslt",
        "localization\xliff\matchtrans12.xslt",
        "localization\xliff\matchtrans121.xslt",
        "localization\xliff\mergexliff10.xslt",
        "localization\xliff\mergexliff11.xslt",
        "localization\xliff\mergexliff12.xslt",
        "localization\xliff\mergexliff121.xslt",
        "localization\xliff\mergexliffbase.xslt",
        "localization\xliff\prefilterskl.xslt",
        "localization\xliff\processlocalizedsource10.xslt",
        "localization\xliff\processlocalizedsource11.xslt",
        "localization\xliff\processlocalizedsource12.xslt",
        "localization\xliff\processlocalizedsource121.xslt",
        "webcalendar\xsl\default.xslt",
        "xslt\dmscontentajaxmenu.xslt",
        "xslt\forum.xslt",
        "xslt\forumfilter.xslt",
        "xslt\localizecontent.xslt",
        "xslt\syndicate.xslt"})

    ''' <summary>
    ''' Starts empty and is filled only by IsBlackListFile from
    ''' jallavik.cms.security.xmlblacklist.config. Entries are never removed while the process runs.
    ''' </summary>
    Private Shared blackList As New List(Of String)

    ' Find invalid XML characters. See 4th bullet at
    ' http://msdn.microsoft.com/en-us/library/ms256097.aspx.
    Private Shared _regexIllegalXmlChars As Regex = New Regex( _
        "[^\x09\x0A\x0D\x20-\uD7FF\uE000-\uFFFD]", RegexOptions.Compiled)

    ' Find tag names (<prefix:name) and attribute names (prefix:name=) that carry a namespace prefix.
    ' An attribute must be followed by a closing > with no < or > in between.
    Private Shared _regexTagNamePrefixes As Regex = New Regex( _
        "<(\w+):\w+", _
        RegexOptions.Compiled)
    ''' <summary>
    ''' Both patterns capture only the prefix in group 1. \w matches neither "-" nor ".", so a
    ''' prefix containing them is not collected.
    ''' </summary>
    Private Shared _regexAttributePrefixes As Regex = New Regex( _
        "\s(\w+):\w+=(?=[^<>]*>)", _
        RegexOptions.Compiled)

    ' Extra dashes in comments
    Private Shared _regexOpenComment As Regex = New Regex( _
        "<\!--[\-]+", RegexOptions.Compiled)
    ''' <summary>
    ''' Together with the pattern above, this shortens any run of three or more dashes at a comment
    ''' boundary: "&lt;!-----" becomes "&lt;!--" and "-----&gt;" becomes "--&gt;".
    ''' </summary>
    Private Shared _regexCloseComment As Regex = New Regex( _
        "--[\-]+>", RegexOptions.Compiled)
    ''' <summary>
    ''' Group 2 is the comment body, matched lazily so each comment is handled on its own.
    ''' </summary>
    Private Shared _regexCommentDashes As Regex = New Regex( _
        "(<\!--)([\w\W]*?)(-->)", RegexOptions.Compiled)

    ' Find improperly encoded ampersands
    Private Shared _regexCommentEvaluate As Regex = New Regex( _
        "(<\!--)([\w\W]*?)(-->)", RegexOptions.Compiled)
    ''' <summary>
    ''' An &amp; inside CDATA is literal text and must not become &amp;amp;, so CDATA is protected
    ''' the same way as comments.
    ''' </summary>
    Private Shared _regexCDATA As Regex = New Regex( _
        "(<\!\[CDATA\[)([\w\W]*?)(\]\]>)", RegexOptions.Compiled)
    ''' <summary>
    ''' Matches an &amp; that starts neither "&amp;#" nor one of the five predefined entities. "a
    ''' &amp; b" and "&amp;copy;" get &amp;amp;, while "&amp;#169;" and "&amp;lt;" are left. Any
    ''' "&amp;#" is left even when malformed.
    ''' </summary>
    Private Shared _regexSpecialChars As Regex = New Regex( _
        "&(?!#|amp;|lt;|gt;|quot;|apos;)", RegexOptions.Compiled)

    ''' <summary>
    ''' XsltSettings(True, False) enables the document() function and keeps embedded script off.
    ''' Returning Nothing makes XslCompiledTransform.Load use XsltSettings.Default, where both are
    ''' off.
    ''' </summary>
    Public Shared Function WhiteListFileSettings(ByVal secure As Boolean) As XsltSettings
        If secure Then
            Return New XsltSettings(True, False)
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Decides whether a stylesheet may load with document() enabled. Three forms are accepted: a
    ''' physical path under physicalAppPath, an http or https URL on currentHost, and a
    ''' root-relative path under applicationPath. Any other form returns False. All four arguments
    ''' must be non-Nothing, because each is lower-cased first.
    ''' </summary>
    Public Shared Function IsWhiteListFile(ByVal xslPath As String, ByVal applicationPath As String, ByVal physicalAppPath As String, ByVal currentHost As String) As Boolean
        Dim returnValue = False
        Dim externalList As List(Of String) = Nothing

        ' All comparisons below are exact equality on lower-cased values, so case never matters,
        ' but a different separator or an extra segment fails the match.
        xslPath = xslPath.ToLower()
        currentHost = currentHost.ToLower()
        applicationPath = applicationPath.ToLower()
        physicalAppPath = physicalAppPath.ToLower()

        'GetCache
        externalList = CType(GetCache("externalXsltWhiteList"), List(Of String))
        ' The external list is cached with no file dependency and no expiry, so edits to the
        ' configuration file take effect only after the entry is evicted. An empty result is
        ' cached as well. When PutCache cannot store the list, the file is read again on every
        ' call.
        If externalList Is Nothing Then
            externalList = New List(Of String)()
            externalList = GetExternalAcceptableXsltList(physicalAppPath)
            PutCache("externalXsltWhiteList", externalList, "", -1.0)
        End If

        ' Merges external entries into the shared static list, where they stay for the life of the
        ' process. The whiteList checks below therefore accept external entries in every path
        ' form.
        SyncLock whiteList
        If externalList.Count > 0 Then
            For Each lstItem As String In externalList
                If Not whiteList.Contains(lstItem) Then
                    whiteList.Add(lstItem)
                End If
            Next
        End If

        If Not String.IsNullOrEmpty(xslPath) AndAlso Not String.IsNullOrEmpty(physicalAppPath) AndAlso xslPath.StartsWith(physicalAppPath) Then
            Dim parsinedPhysicalAppPath As String = physicalAppPath
            If Not String.IsNullOrEmpty(applicationPath) Then
                Dim pathParts = applicationPath.Split(New Char() {"/"c})
                ' For applicationPath "/site/" the parts are "", "site", "", so start index and
                ' count are both 1 and extraPath is "site". physicalAppPath then becomes
                ' physicalAppPath & "site\".
                Dim extraPath = String.Join("\", pathParts, pathParts.Length - 2, pathParts.Length - 2)
                physicalAppPath = physicalAppPath & extraPath & IIf(extraPath.Length = 0 OrElse extraPath.EndsWith("\"), "", "\")
                ' physicalAppPath now includes the application folder, while
                ' parsinedPhysicalAppPath keeps the root as passed in.
                returnValue = whiteList.FindAll(Function(whiteListFile) (xslPath = (physicalAppPath & whiteListFile.ToLower()))).Count > 0
            End If

            ' External entries are matched against the unmodified root, not the root plus
            ' application folder used for whiteList above.
            If Not returnValue AndAlso externalList.Count > 0 Then
                returnValue = externalList.FindAll(Function(whiteListFile) (xslPath = (parsinedPhysicalAppPath & whiteListFile.ToLower()))).Count > 0
            End If
        ElseIf xslPath.StartsWith("http://") OrElse xslPath.StartsWith("https://") Then
            ' Matching needs applicationPath to start and end with "/". For example, "/site/"
            ' gives host & "/site/xslt/forum.xslt", with backslashes in entries turned into
            ' slashes.
            Dim urlWithHostAndApp As String = currentHost & applicationPath
            returnValue = whiteList.FindAll(Function(whiteListFile) (xslPath = ("https://" & urlWithHostAndApp & whiteListFile.ToLower().Replace("\", "/")) OrElse xslPath = ("http://" & urlWithHostAndApp & whiteListFile.ToLower().Replace("\", "/")))).Count > 0
        ElseIf xslPath.StartsWith("/") Then
            returnValue = whiteList.FindAll(Function(whiteListFile) (xslPath = (applicationPath & whiteListFile.ToLower().Replace("\", "/")))).Count > 0
        End If
        End SyncLock

        Return returnValue
    End Function

    ''' <summary>
    ''' True when filePath names a blacklisted file. Nothing or empty returns False without loading
    ''' the list. Comparison is exact and case-insensitive, over the same path forms as
    ''' IsWhiteListFile plus a bare relative form.
    ''' </summary>
    Public Shared Function IsBlackListFile(ByVal filePath As String) As Boolean
        If String.IsNullOrEmpty(filePath) Then
            Return False
        End If

        Dim returnValue As Boolean = False
        Dim externalList As List(Of String) = Nothing
        ' Cached with no dependency and no expiry. A missing file yields an empty
        ' list, which is cached too; an unreadable file throws and nothing is cached.
        externalList = CType(GetCache("externalBlackList"), List(Of String))
        If externalList Is Nothing Then
            externalList = GetBlackListFiles()
            PutCache("externalBlackList", externalList, "", -1.0)
        End If

        SyncLock blackList
        If externalList.Count > 0 Then
            For Each lstItem As String In externalList
                If Not blackList.Contains(lstItem) Then
                    blackList.Add(lstItem)
                End If
            Next
        End If

        ' With PhysicalAppPath "C:\site\" and entry "App_Data\a.xml", the path
        ' "c:\site\app_data\a.xml" matches.
        If Not String.IsNullOrEmpty(EkFunctions.PhysicalAppPath) AndAlso filePath.StartsWith(EkFunctions.PhysicalAppPath, StringComparison.OrdinalIgnoreCase) Then
            returnValue = blackList.FindAll(Function(blackListFile) (filePath.Equals((String.Format("{0}{1}", EkFunctions.PhysicalAppPath, blackListFile)), StringComparison.OrdinalIgnoreCase))).Count > 0
        ElseIf filePath.StartsWith("http://", StringComparison.OrdinalIgnoreCase) OrElse filePath.StartsWith("https://", StringComparison.OrdinalIgnoreCase) Then
            returnValue = blackList.FindAll(Function(blackListFile) (filePath.Equals(String.Format("http://{0}{1}", EkFunctions.CurrentHost, blackListFile.Replace("\", "/")), StringComparison.OrdinalIgnoreCase) OrElse filePath.Equals(String.Format("https://{0}{1}", EkFunctions.CurrentHost, blackListFile.Replace("\", "/")), StringComparison.OrdinalIgnoreCase))).Count > 0
        ElseIf filePath.StartsWith("/") Then
            ' The entry gets slashes and a leading "/", with no application path inserted, so
            ' "App_Data\a.xml" matches "/app_data/a.xml".
            returnValue = blackList.FindAll(Function(blackListFile) (filePath.Equals(String.Format("/{0}", blackListFile.Replace("\", "/")), StringComparison.OrdinalIgnoreCase))).Count > 0
        Else
            ' The path must equal an entry exactly, backslashes included.
            returnValue = blackList.FindAll(Function(blackListFile) (filePath.Equals(blackListFile, StringComparison.OrdinalIgnoreCase))).Count > 0
        End If
        End SyncLock

        Return returnValue
    End Function

    ''' <summary>
    ''' Reads &lt;filePath&gt; elements anywhere in the file. Blank entries are skipped. Entries
    ''' that are not URLs have "/" turned into "\" to line up with the physical-path form.
    ''' </summary>
    Private Shared Function GetBlackListFiles() As List(Of String)
        Dim returnValue = New List(Of String)()
        Dim fileName As String = String.Format("{0}jallavik.cms.security.xmlblacklist.config", IIf(EkFunctions.PhysicalAppPath.EndsWith("\"), EkFunctions.PhysicalAppPath, EkFunctions.PhysicalAppPath & "\"))
        ' A missing file is not an error; the result is simply an empty list.
        If Not File.Exists(fileName) Then
            Return returnValue
        End If

        Try
            Dim xmlFile = New XmlDocument()
            xmlFile.Load(fileName)
            Dim nodes = xmlFile.GetElementsByTagName("filePath")
            If nodes.Count > 0 Then
                For i As Integer = 0 To nodes.Count - 1
                    Dim fileEntry = nodes.Item(i).InnerText
                    If Not String.IsNullOrWhiteSpace(fileEntry) Then
                        If Not fileEntry.StartsWith("http://", StringComparison.OrdinalIgnoreCase) And Not fileEntry.StartsWith("https://", StringComparison.OrdinalIgnoreCase) Then
                            fileEntry = fileEntry.Replace("/", "\")
                        End If
                        returnValue.Add(fileEntry)
                    End If
                Next
            End If
        Catch
            ' A read or parse failure throws, so no partial list is returned or cached.
            Throw
        End Try

        Return returnValue
    End Function

    ''' <summary>
    ''' Reads &lt;xslt&gt; elements from the file named by ek_smartformwhitelistconfiguration,
    ''' joined to physicalAppPath by plain concatenation, so the setting must be relative to that
    ''' root. A missing setting gives an empty list, and a load or parse failure gives an empty or
    ''' partial list with no exception.
    ''' </summary>
    Private Shared Function GetExternalAcceptableXsltList(ByVal physicalAppPath As String) As List(Of String)
        Dim returnValue = New List(Of String)()

        Dim fileName As String = ConfigurationManager.AppSettings("ek_smartformwhitelistconfiguration")

        If Not String.IsNullOrWhiteSpace(fileName) Then
            Try
                Dim xmlFile = New XmlDocument()
                xmlFile.Load(physicalAppPath & fileName)
                Dim nodes = xmlFile.GetElementsByTagName("xslt")

                If nodes.Count > 0 Then
                    For i As Integer = 0 To nodes.Count - 1
                        Dim fileEntry = nodes.Item(i).InnerText
                        If fileEntry.Length > 0 Then
                            If Not fileEntry.StartsWith("http://") And Not fileEntry.StartsWith("https://") Then
                                fileEntry = fileEntry.Replace("/", "\")
                            End If
                            returnValue.Add(fileEntry)
                        End If
                    Next
                End If
            Catch
                Return returnValue
            End Try
        End If

        Return returnValue
    End Function

    ''' <summary>
    ''' Transforms XML with an XSLT file, XSLT string or a URL to an XSLT. If an XSL file cannot be accessed a Nothing
    '''  String is returned except when the XSLT is referenced in Web.config and cache item expires.
    ''' </summary>
    ''' <param name="XmlDoc">XML file, string or URL</param>
    ''' <param name="XsltDoc">XSLT file, string or URL</param>
    ''' <param name="XsltAsFile">Set to <B>TRUE</B> if using file instead of string for the XSLT.</param>
    ''' <param name="XmlAsFile">Set to <B>TRUE</B> if using file instead of string for the XML.</param>
    ''' <param name="XsltArgs">Pass parameters to the XSL file or replace a specific string with valid XML.</param>
    ''' <param name="ReturnExceptionMessage">Set to True to return the error's exception instead of a thrown
    '''  error. Returned error will contain both the XMLException and XSLTException details. Details on the
    '''  line and offset of *any* error with the associated XML and XSLT strings will be included in the return Exception string</param>
    ''' <param name="DocumentResolver">A derivation of XmlUrlResolver able to obtain Stream objects containing either
    '''   XML or XSLT documents.</param>
    ''' <returns>XML transformed with XSLT</returns>
    ''' <remarks>
    '''  * Caching is turned on by setting the <i>ek_xslCacheTime</i> in web.config to a number in seconds.
    ''' </remarks>
    Public Overloads Shared Function XSLTransform(ByVal XmlDoc As String, _
                                                  ByVal XsltDoc As String, _
                                                  ByVal XsltAsFile As Boolean, _
                                                  ByVal XmlAsFile As Boolean, _
                                                  ByVal XsltArgs As XsltArgumentList, _
                                                  ByVal ReturnExceptionMessage As Boolean, _
                                                  ByVal DocumentResolver As XmlResolver, _
                                                  ByVal applicationPath As String, _
                                                  ByVal secureOverride As Boolean) As String

        Return XSLTransform(XmlDoc, XsltDoc, XsltAsFile, _
            XmlAsFile, XsltArgs, ReturnExceptionMessage, _
            DocumentResolver, -1.0, applicationPath, secureOverride)
    End Function

    ''' <summary>
    ''' Transforms XML with an XSLT file, string or URL to an XSLT.
    ''' </summary>
    ''' <param name="XmlDoc">XML file, string or URL</param>
    ''' <param name="XsltDoc">XSLT file, string or URL</param>
    ''' <param name="XsltAsFile">Set to <B>TRUE</B> if using file instead of string for the XSLT.</param>
    ''' <param name="XmlAsFile">Set to <B>TRUE</B> if using file instead of string for the XML.</param>
    ''' <param name="XsltArgs">Pass parameters to the XSL file or replace a specific string with valid XML.</param>
    ''' <param name="ReturnExceptionMessage">Set to True to return the error's exception instead of a thrown
    '''  error. Returned error will contain both the XMLException and XSLTException details. Details on the
    '''  line and offset of *any* error with the associated XML and XSLT strings will be included in the return Exception string</param>
    ''' <param name="DocumentResolver">A derivation of XmlUrlResolver able to obtain Stream objects containing either
    '''   XML or XSLT documents.</param>
    ''' <returns>XML transformed with XSLT</returns>
    ''' <remarks>
    ''' </remarks>
    Public Overloads Shared Function XSLTransform(ByVal XmlDoc As String, _
                                                  ByVal XsltDoc As String, _
                                                  Optional ByVal XsltAsFile As Boolean = False, _
                                                  Optional ByVal XmlAsFile As Boolean = False, _
                                                  Optional ByVal XsltArgs As XsltArgumentList = Nothing, _
                                                  Optional ByVal ReturnExceptionMessage As Boolean = False, _
                                                  Optional ByVal DocumentResolver As XmlResolver = Nothing) As String
        Return XSLTransform(XmlDoc, XsltDoc, XsltAsFile, _
            XmlAsFile, XsltArgs, ReturnExceptionMessage, _
            DocumentResolver, -1.0)

    End Function

    ''' <summary>
    ''' Transforms XML with an XSLT file, XSLT string or a URL to an XSLT. If an XSL file cannot be accessed a Nothing
    '''  String is returned except when the XSLT is referenced in Web.config and cache item expires.
    ''' </summary>
    ''' <param name="XmlDoc">XML file, string or URL</param>
    ''' <param name="XsltDoc">XSLT file, string or URL</param>
    ''' <param name="XsltAsFile">Set to <B>TRUE</B> if using file instead of string for the XSLT.</param>
    ''' <param name="XmlAsFile">Set to <B>TRUE</B> if using file instead of string for the XML.</param>
    ''' <param name="XsltArgs">Pass parameters to the XSL file or replace a specific string with valid XML.</param>
    ''' <param name="ReturnExceptionMessage">Set to True to return the error's exception instead of a thrown
    '''  error. Returned error will contain both the XMLException and XSLTException details. Details on the
    '''  line and offset of *any* error with the associated XML and XSLT strings will be included in the return Exception string</param>
    ''' <param name="DocumentResolver">A derivation of XmlUrlResolver able to obtain Stream objects containing either
    '''   XML or XSLT documents.</param>
    ''' <param name="cacheInterval">Number of seconds to cache XSLT</param>
    ''' <returns>XML transformed with XSLT</returns>
    ''' <remarks>
    ''' </remarks>
    Public Overloads Shared Function XSLTransform(ByVal XmlDoc As String, _
                                              ByVal XsltDoc As String, _
                                              ByVal XsltAsFile As Boolean, _
                                              ByVal XmlAsFile As Boolean, _
                                              ByVal XsltArgs As XsltArgumentList, _
                                              ByVal ReturnExceptionMessage As Boolean, _
                                              ByVal DocumentResolver As XmlResolver, _
                                              ByVal cacheInterval As Double) As String

        ' An empty XsltDoc returns XmlDoc untouched. Any XsltDoc containing "/saxon" or "\saxon",
        ' whether a path or inline text, goes to Saxon; everything else goes to
        ' XslCompiledTransform.
        If IsNothing(XsltDoc) OrElse Len(XsltDoc) = 0 Then
            Return XmlDoc
        ElseIf XsltDoc.Contains("/saxon") Or XsltDoc.Contains("\saxon") Then
            ' The Saxon path reads parameters as Xslt.ArgumentList entries, so a plain
            ' XsltArgumentList is rejected here rather than failing at the cast.
            If Not IsNothing(XsltArgs) AndAlso Not TypeOf (XsltArgs) Is Xslt.ArgumentList Then Throw New ArgumentException("XsltArgs must be of type 'Xslt.ArgumentList' to use the Saxon processor.", "XsltArgs")
            Return SaxonTransform( _
                XmlDoc, XsltDoc, XsltAsFile, XmlAsFile, DirectCast(XsltArgs, Xslt.ArgumentList), ReturnExceptionMessage, DocumentResolver, Nothing)
        Else
            Return XSLTransform1(XmlDoc, XsltDoc, XsltAsFile, _
                           XmlAsFile, XsltArgs, ReturnExceptionMessage, _
                           DocumentResolver, cacheInterval)
        End If
    End Function

    ''' <summary>
    ''' Transforms XML with an XSLT file, XSLT string or a URL to an XSLT. If an XSL file cannot be accessed a Nothing
    '''  String is returned except when the XSLT is referenced in Web.config and cache item expires.
    ''' </summary>
    ''' <param name="XmlDoc">XML file, string or URL</param>
    ''' <param name="XsltDoc">XSLT file, string or URL</param>
    ''' <param name="XsltAsFile">DEPRECATED, set to <B>TRUE</B> if using file instead of string for the XSLT.</param>
    ''' <param name="XmlAsFile">DEPRECATED, set to <B>TRUE</B> if using file instead of string for the XML.</param>
    ''' <param name="XsltArgs">Pass parameters to the XSL file or replace a specific string with valid XML.</param>
    ''' <param name="ReturnExceptionMessage">Set to True to return the error's exception instead of a thrown
    '''  error. Returned error will contain both the XMLException and XSLTException details. Details on the
    '''  line and offset of *any* error with the associated XML and XSLT strings will be included in the return Exception string</param>
    ''' <param name="DocumentResolver">A derivation of XmlUrlResolver able to obtain Stream objects containing either
    '''   XML or XSLT documents.</param>
    ''' <returns>XML transformed with XSLT</returns>
    ''' <remarks>
    ''' * Caching is turned on by setting the <i>ek_xslCacheTime</i> in web.config to a number in seconds.
    ''' </remarks>
    Public Overloads Shared Function XSLTransform(ByVal XmlDoc As String, _
                                                  ByVal XsltDoc As String, _
                                                  ByVal XsltAsFile As Boolean, _
                                                  ByVal XmlAsFile As Boolean, _
                                                  ByVal XsltArgs As XsltArgumentList, _
                                                  ByVal ReturnExceptionMessage As Boolean, _
                                                  ByVal DocumentResolver As XmlResolver, _
                                                  ByVal cacheInterval As Double, _
                                                  ByVal applicationPath As String, _
                                                  ByVal secureOverride As Boolean) As String

        If IsNothing(XsltDoc) OrElse Len(XsltDoc) = 0 Then
            Return XmlDoc
        ElseIf XsltDoc.Contains("/saxon") Or XsltDoc.Contains("\saxon") Then
            If Not IsNothing(XsltArgs) AndAlso Not TypeOf (XsltArgs) Is Xslt.ArgumentList Then Throw New ArgumentException("XsltArgs must be of type 'Xslt.ArgumentList' to use the Saxon processor.", "XsltArgs")
            Return SaxonTransform(XmlDoc, XsltDoc, XsltAsFile, XmlAsFile, DirectCast(XsltArgs, Xslt.ArgumentList), ReturnExceptionMessage, DocumentResolver)
        Else
            Return XSLTransform1(XmlDoc, XsltDoc, XsltAsFile, _
                           XmlAsFile, XsltArgs, ReturnExceptionMessage, _
                           DocumentResolver, cacheInterval, applicationPath, secureOverride)
        End If
    End Function

    ''' <summary>
    ''' Transforms XML with an XSLT file, string or URL to an XSLT.
    ''' </summary>
    ''' <param name="XmlDoc">XML file, string or URL</param>
    ''' <param name="XsltDoc">XSLT file, string or URL</param>
    ''' <param name="XsltAsFile">Set to <B>TRUE</B> if using file instead of string for the XSLT.</param>
    ''' <param name="XmlAsFile">Set to <B>TRUE</B> if using file instead of string for the XML.</param>
    ''' <param name="XsltArgs">Pass parameters to the XSL file or replace a specific string with valid XML.</param>
    ''' <param name="ReturnExceptionMessage">Set to True to return the error's exception instead of a thrown
    '''  error. Returned error will contain both the XMLException and XSLTException details. Details on the
    '''  line and offset of *any* error with the associated XML and XSLT strings will be included in the return Exception string</param>
    ''' <param name="DocumentResolver">A derivation of XmlUrlResolver able to obtain Stream objects containing either
    '''   XML or XSLT documents.</param>
    ''' <returns>XML transformed with XSLT</returns>
    ''' <remarks>
    ''' * Caching is turned on by setting the <i>ek_xslCacheTime</i> in web.config to a number in seconds.
    ''' </remarks>
    Public Overloads Shared Function XSLTransform1(ByVal XmlDoc As String, _
                                                   ByVal XsltDoc As String, _
                                                   Optional ByVal XsltAsFile As Boolean = False, _
                                                   Optional ByVal XmlAsFile As Boolean = False, _
                                                   Optional ByVal XsltArgs As XsltArgumentList = Nothing, _
                                                   Optional ByVal ReturnExceptionMessage As Boolean = False, _
                                                   Optional ByVal DocumentResolver As XmlResolver = Nothing) As String
        Return XSLTransform1(XmlDoc, XsltDoc, XsltAsFile, _
            XmlAsFile, XsltArgs, ReturnExceptionMessage, _
            DocumentResolver, -1.0)
    End Function

    ''' <summary>
    ''' Transforms XML with an XSLT file, XSLT string or a URL to an XSLT. If an XSL file cannot be accessed a Nothing
    '''  String is returned except when the XSLT is referenced in Web.config and cache item expires.
    ''' </summary>
    ''' <param name="XmlDoc">XML file, string or URL</param>
    ''' <param name="XsltDoc">XSLT file, string or URL</param>
    ''' <param name="XsltAsFile">Set to <B>TRUE</B> if using file instead of string for the XSLT.</param>
    ''' <param name="XmlAsFile">Set to <B>TRUE</B> if using file instead of string for the XML.</param>
    ''' <param name="XsltArgs">Pass parameters to the XSL file or replace a specific string with valid XML.</param>
    ''' <param name="ReturnExceptionMessage">Set to True to return the error's exception instead of a thrown
    '''  error. Returned error will contain both the XMLException and XSLTException details. Details on the
    '''  line and offset of *any* error with the associated XML and XSLT strings will be included in the return Exception string</param>
    ''' <param name="DocumentResolver">A derivation of XmlUrlResolver able to obtain Stream objects containing either
    '''   XML or XSLT documents.</param>
    ''' <param name="cacheInterval">Number of seconds to cache XSLT</param>
    ''' <returns>XML transformed with XSLT</returns>
    ''' <remarks>
    ''' * Caching is turned on by setting the <i>ek_xslCacheTime</i> in web.config to a number in seconds.
    ''' </remarks>
    Public Overloads Shared Function XSLTransform1(ByVal XmlDoc As String, _
                                                   ByVal XsltDoc As String, _
                                                   ByVal XsltAsFile As Boolean, _
                                                   ByVal XmlAsFile As Boolean, _
                                                   ByVal XsltArgs As XsltArgumentList, _
                                                   ByVal ReturnExceptionMessage As Boolean, _
                                                   ByVal DocumentResolver As XmlResolver, _
                                                   ByVal cacheInterval As Double) As String

        ' Passes an empty application path and no secure override, so document() is enabled only
        ' when IsWhiteListFile accepts the stylesheet without those.
        Return XSLTransform1(XmlDoc, XsltDoc, XsltAsFile, _
            XmlAsFile, XsltArgs, ReturnExceptionMessage, _
            DocumentResolver, cacheInterval, "", False)
    End Function

    ''' <summary>
    ''' Transforms XML with an XSLT file, XSLT string or a URL to an XSLT. If an XSL file cannot be accessed a Nothing
    '''  String is returned except when the XSLT is referenced in Web.config and cache item expires.
    ''' </summary>
    ''' <param name="XmlDoc">XML file, string or URL</param>
    ''' <param name="XsltDoc">XSLT file, string or URL</param>
    ''' <param name="XsltAsFile">Set to <B>TRUE</B> if using file instead of string for the XSLT.</param>
    ''' <param name="XmlAsFile">Set to <B>TRUE</B> if using file instead of string for the XML.</param>
    ''' <param name="XsltArgs">Pass parameters to the XSL file or replace a specific string with valid XML.</param>
    ''' <param name="ReturnExceptionMessage">Set to True to return the error's exception instead of a thrown
    '''  error. Returned error will contain both the XMLException and XSLTException details. Details on the
    '''  line and offset of *any* error with the associated XML and XSLT strings will be included in the return Exception string</param>
    ''' <param name="DocumentResolver">A derivation of XmlUrlResolver able to obtain Stream objects containing either
    '''   XML or XSLT documents.</param>
    ''' <returns>XML transformed with XSLT</returns>
    ''' <remarks>
    ''' * Caching is turned on by setting the <i>ek_xslCacheTime</i> in web.config to a number in seconds.
    ''' </remarks>
    Public Overloads Shared Function XSLTransform1(ByVal XmlDoc As String, _
                                                   ByVal XsltDoc As String, _
                                                   ByVal XsltAsFile As Boolean, _
                                                   ByVal XmlAsFile As Boolean, _
                                                   ByVal XsltArgs As XsltArgumentList, _
                                                   ByVal ReturnExceptionMessage As Boolean, _
                                                   ByVal DocumentResolver As XmlResolver, _
                                                   ByVal cacheInterval As Double, _
                                                   ByVal applicationPath As String, _
                                                   ByVal secureOverride As Boolean) As String

        Dim xpathSiteLocation As String = ""
        Dim xpathHostName As String = ""

        Dim rdXsltFile As IO.StreamReader = Nothing
        Dim rdXslt As XmlTextReader = Nothing
        Dim rdXml As XmlTextReader = Nothing
        Dim sw As XmlTextWriter
        Dim swout As System.IO.StringWriter
        Dim docout As String = ""
        Dim xslt As XslCompiledTransform = Nothing
        Dim errMsg As String = ""
        Dim rdXsltText As XmlTextReader = Nothing

        Try
            ' Outside a valid context both values stay empty, so IsWhiteListFile can match only
            ' the root-relative form.
            If IsContextValid() Then
                xpathSiteLocation = HttpContext.Current.Request.PhysicalApplicationPath
                If DoesKeyExist(HttpContext.Current.Request.ServerVariables, "HTTP_HOST") Then
                    xpathHostName = HttpContext.Current.Request.ServerVariables("HTTP_HOST")
                End If
            End If

            If IsNothing(XsltDoc) OrElse Len(XsltDoc) = 0 Then
                'No XSLT, just return XML as is
                Return XmlDoc
            End If

            ' Empty XML becomes an empty root element, so the stylesheet still runs and can
            ' produce output from its parameters alone.
            If IsNothing(XmlDoc) OrElse Len(XmlDoc) = 0 Then
                XmlDoc = "<root></root>"
                XmlAsFile = False
            End If

            Try
                If Not XmlAsFile AndAlso EkFunctions.IsURL(XmlDoc) Then
                    XmlAsFile = True
                End If

                If XmlAsFile Then
                    rdXml = New XmlTextReader(XmlDoc)
                Else
                    ' Only this exact declaration text is removed; a declaration with encoding or
                    ' standalone attributes stays. A declaration still present when
                    ' FixCommonXmlProblems wraps the text would end up inside <root>, where XML
                    ' does not allow one.
                    XmlDoc = Replace(XmlDoc, "<?xml version=""1.0""?>", "")
                    rdXml = New XmlTextReader(New StringReader(XmlDoc))
                End If
                ' DTDs are skipped and no external entities are fetched while reading the input
                ' XML. document() calls in the stylesheet go through the resolver passed to
                ' Transform instead.
                rdXml.DtdProcessing = DtdProcessing.Ignore
                rdXml.XmlResolver = Nothing
            Catch ex As XmlException
                errMsg = "Error reading XML document."
                If XmlAsFile Then
                    errMsg = errMsg & Environment.NewLine & XmlDoc
                    errMsg = errMsg & Environment.NewLine & "NOTE: the SERVER is accessing this URL."
                End If

                Throw New EkXmlException(ex, errMsg, ex.LineNumber, ex.LinePosition, XmlDoc, "")
            End Try

            ' Back-compat. XsltAsFile deprecated if ValidateXslt is used.
            If Not XsltAsFile AndAlso EkFunctions.IsURL(XsltDoc) Then
                XsltAsFile = True
            End If

            ' Remove leading double slash if Xslt is a file
            If XsltAsFile Then
                ' "//site/x.xslt" becomes "/site/x.xslt", which IsLocalFile and IsWhiteListFile
                ' treat as root-relative.
                XsltDoc = TrimDoubleSlash(XsltDoc)
            End If

            ' URL resolver
            Dim resolver As XmlUrlResolver = Nothing
            ' The built-in resolver takes its base URI from the resolverBaseUri parameter or the
            ' current request. Default credentials are attached only when IsLocalFile accepts the
            ' stylesheet path.
            If IsNothing(DocumentResolver) Then
                resolver = New JallavikXmlUrlResolver(XsltArgs)
                If XsltAsFile Then
                    DirectCast(resolver, EkXml.JallavikXmlUrlResolver).SetCredentials(XsltDoc)
                End If
            Else
                ' A caller resolver must derive from XmlUrlResolver, otherwise this cast throws
                ' and the general handler reports it. Default credentials are set on it for every
                ' host it contacts.
                resolver = DirectCast(DocumentResolver, XmlUrlResolver)
                resolver.Credentials = CredentialCache.DefaultCredentials
            End If

            Try
                If XsltAsFile Then
                    ' File stylesheets are cached under their bare path. SaxonTransform stores
                    ' XsltExecutable objects under the same kind of key, so a path must only ever
                    ' be compiled by one engine, or the CType here or there throws.
                    xslt = CType(GetCache(XsltDoc), Xsl.XslCompiledTransform)
                    'If an JallavikXmlUrlResolver, only re-initialize the XSLT if the file is local
                    If xslt Is Nothing AndAlso (Not resolver.GetType() Is GetType(EkXml.JallavikXmlUrlResolver) OrElse (resolver.GetType() Is GetType(EkXml.JallavikXmlUrlResolver) AndAlso DirectCast(resolver, EkXml.JallavikXmlUrlResolver).IsLocalFile(XsltDoc))) Then

                        ' This runs only on a cache miss. With the built-in resolver it also runs
                        ' only when IsLocalFile accepts the path. A remote stylesheet with the
                        ' built-in resolver is never compiled here, xslt stays Nothing, and the
                        ' Transform call below fails into the general Exception handler.
                        xslt = New XslCompiledTransform()
                        Dim args As New LoadXsltArgs
                        args.rdXsltText = Nothing
                        args.resolver = resolver
                        args.xslt = xslt
                        args.XsltDoc = XsltDoc
                        ' secureOverride or a whitelisted path switches on document(); embedded
                        ' script stays off either way.
                        args.SecureOverride = secureOverride OrElse EkXml.IsWhiteListFile(XsltDoc, applicationPath, xpathSiteLocation, xpathHostName)
                        ' Compilation runs on a dedicated thread with a 1048576-byte stack, and
                        ' this thread waits for it. The worker stores any exception instead of
                        ' throwing it. It is rethrown here so the typed handlers below still see
                        ' it.
                        LoadXsltOnThread(args)
                        If (Not args.LoadXsltException Is Nothing) Then
                            Throw args.LoadXsltException
                        End If

                        ' The entry depends on the stylesheet file when the path is rooted, so
                        ' editing the file evicts it. cacheInterval sets an absolute expiry, and a
                        ' negative value means none.
                        PutCache(XsltDoc, xslt, XsltDoc, cacheInterval)
                    End If
                Else
                    ' The rewrite happens before hashing, so the cache key reflects the rewritten
                    ' text. Identical inline stylesheets share one compiled transform.
                    ReplaceSafeUri(XsltDoc)
                    Dim fragment As String = "jallavik.cms.common.ekxml.xslt_" & EkFunctions.GetComputeHash(XsltDoc)

                    'checking the cache
                    xslt = CType(GetCache(fragment), Xsl.XslCompiledTransform)

                    ' Following line affects overload of Load in LoadXsltOnThread. If you change it, fix that method.
                    rdXsltText = New XmlTextReader(New StringReader(XsltDoc))
                    rdXsltText.DtdProcessing = DtdProcessing.Ignore

                    ' Without a caller resolver, the built-in one answers relative URIs with the
                    ' stylesheet's own text. On a cache miss it gets a separate reader, because
                    ' Load consumes rdXsltText. On a cache hit rdXsltText is not otherwise used
                    ' and can be handed over.
                    If IsNothing(DocumentResolver) Then
                        If xslt Is Nothing Then
                            Dim rdTempXslt As New XmlTextReader(New StringReader(XsltDoc))
                            rdTempXslt.DtdProcessing = DtdProcessing.Ignore
                            resolver = New JallavikXmlUrlResolver(XsltArgs, rdTempXslt)
                        Else
                            resolver = New JallavikXmlUrlResolver(XsltArgs, rdXsltText)
                        End If
                    End If

                    'if the transformation is not on cache
                    If xslt Is Nothing Then
                        xslt = New XslCompiledTransform()

                        Dim args As New LoadXsltArgs
                        args.rdXsltText = rdXsltText
                        args.resolver = resolver
                        args.xslt = xslt
                        args.XsltDoc = "" ' Do not pass XsltDoc here
                        args.SecureOverride = secureOverride OrElse IsWhiteListFile(XsltDoc, applicationPath, xpathSiteLocation, xpathHostName)
                        ' Inline stylesheets under 10000 characters compile on the calling thread,
                        ' and longer ones on the large-stack thread. Both paths apply the same
                        ' XsltSettings.
                        If XsltDoc.Length < 10000 Then
                            xslt.Load(rdXsltText, WhiteListFileSettings(args.SecureOverride), resolver)
                        Else
                            LoadXsltOnThread(args)
                            If (Not args.LoadXsltException Is Nothing) Then
                                Throw args.LoadXsltException
                            End If
                        End If

                        If xslt IsNot Nothing Then
                            ' Inline entries have no file dependency and no expiry.
                            PutCache(fragment, xslt, Nothing)
                        End If
                    End If

                End If
                'handling XML, XSLT, XPath and TransformExceptions
            Catch ex As XmlException
                errMsg = "Error loading XSLT as XML document."
                If XsltAsFile Then
                    errMsg = errMsg & Environment.NewLine & XsltDoc
                End If

                Throw New EkXmlException(ex, errMsg, ex.LineNumber, ex.LinePosition, "", XsltDoc)
            Catch ex As XsltCompileException
                ' XsltCompileException derives from XsltException, so this handler must stay
                ' before the XsltException one.
                errMsg = "Error compiling XSLT document."
                If XsltAsFile Then
                    errMsg = errMsg & Environment.NewLine & XsltDoc
                End If

                Throw New EkXmlException(ex, errMsg, ex.LineNumber, ex.LinePosition, "", XsltDoc)
            Catch ex As XsltException
                errMsg = "Error loading XSLT document."
                If XsltAsFile Then
                    errMsg = errMsg & Environment.NewLine & XsltDoc
                    errMsg = errMsg & Environment.NewLine & "NOTE: the SERVER is accessing this URL."
                End If

                Throw New EkXmlException(ex, errMsg, ex.LineNumber, ex.LinePosition, "", XsltDoc)
            End Try

            ' EkXhtmlTextWriter self-closes only empty XHTML void elements and writes full end
            ' tags for other empty XHTML elements, so the output has <div></div> rather than <div
            ' />.
            swout = New System.IO.StringWriter
            sw = New EkXhtmlTextWriter(swout)
            Try
                Try
                    ' Initialize XsltArguments
                    If (XsltArgs Is Nothing) Then
                        ' The caller's argument list is changed in place. The extension object and
                        ' date parameters added here remain in it after the call.
                        XsltArgs = New XsltArgumentList()
                    End If
                    ' A caller's own object under this namespace is kept, not replaced.
                    If XsltArgs.GetExtensionObject("urn:jallavik:extension-object:common") Is Nothing Then
                        XsltArgs.AddExtensionObject("urn:jallavik:extension-object:common", New EkXsltExtObj)
                    End If

                    ' Supply params for backwards compatibility
                    If XsltArgs.GetParam("currentDate", String.Empty) Is Nothing Then
                        ' Both dates are UTC and are added only when the caller did not supply
                        ' them.
                        XsltArgs.AddParam("currentDate", String.Empty, DateTime.UtcNow.ToString("yyyy-MM-dd"))
                    End If
                    If XsltArgs.GetParam("currentDateTime", String.Empty) Is Nothing Then
                        XsltArgs.AddParam("currentDateTime", String.Empty, DateTime.UtcNow.ToString("yyyy-MM-ddTHH:mm:ssZ"))
                    End If
                    xslt.Transform(rdXml, XsltArgs, sw, resolver)

                Catch exXmlTransIn As XmlException
                    ' Two transforms to accomodate the new FixCommonXmlProblems function.  If the XmlException
                    ' is  thrown for improper attribute or element names, the XmlDoc is passed through this
                    ' FixCommonXmlProblems function to attempt resolution an attribute/element prefix mapping issue.
                    ' the Two passthrous are necessary here to maintain backwards compatibility with all previously
                    ' working applications that are only addressing a returned error message, without accounting for
                    ' all possible errors.  That way upstream processes can either extract the acutal error and use it,
                    ' or the prior process of simply transforming the data Without a thrown error can Then occur.
                    If Not XmlAsFile Then
                        ' The repaired text is wrapped in an extra <root> element that carries the
                        ' added namespace declarations, so the stylesheet sees a different tree on
                        ' this second pass. XML read from a file or URL is not retried, because
                        ' its text is not in hand.
                        rdXml = FixCommonXmlProblems(XmlDoc)
                        xslt.Transform(rdXml, XsltArgs, sw, resolver)
                    Else
                        Throw exXmlTransIn
                    End If
                End Try

            Catch exXml As XmlException
                Throw New EkXmlException( _
                    exXml, "Error parsing XML document.", exXml.LineNumber, _
                    exXml.LinePosition, XmlDoc, XsltDoc)
            Catch exXslC As XsltCompileException
                Throw New EkXmlException( _
                    exXslC, "Error compiling XSLT during transform.", exXslC.LineNumber, _
                    exXslC.LinePosition, XmlDoc, XsltDoc)
            Catch exXslT As XsltException
                Throw New EkXmlException( _
                    exXslT, "Error transforming XML with XSLT.", exXslT.LineNumber, _
                    exXslT.LinePosition, XmlDoc, XsltDoc)
            End Try

            ' The output is read before the writers are closed.
            docout = swout.ToString()

            'closing XhtmlTextWriter
            sw.Close()

            'closing StringWriter
            swout.Close()

            swout.Dispose()

        Catch ex As EkXmlException
            ' EkXmlException is caught before Exception, so errors already wrapped with line,
            ' position and documents are formatted by EkXmlExceptionMessage.
            ' ReturnExceptionMessage chooses between EkException.ThrowException and returning the
            ' HTML text.
            If Not ReturnExceptionMessage Then
                EkException.ThrowException(ex)
            End If

            Return EkXmlExceptionMessage(ex)
        Catch ex As Exception
            If Not ReturnExceptionMessage Then
                EkException.ThrowException(ex)
            End If

            Return XmlExceptionMessage(ex, "Error transforming XML with XSLT.", XmlDoc, XsltDoc)
        Finally
            If Not IsNothing(rdXsltText) Then
                rdXsltText.Close()
                rdXsltText = Nothing
            End If
            If Not IsNothing(rdXsltFile) Then
                rdXsltFile.Close()
                rdXsltFile.Dispose()
                rdXsltFile = Nothing
            End If
            If Not IsNothing(rdXml) Then
                rdXml.Close()
                rdXml = Nothing
            End If
            xslt = Nothing
        End Try

        Return docout
    End Function

    ''' <summary>
    ''' Removes one slash from a value starting with "//". Nothing, empty and other values are
    ''' returned unchanged.
    ''' </summary>
    Private Shared Function TrimDoubleSlash(value As String) As String
        Dim returnValue = value

        If (Not String.IsNullOrEmpty(returnValue)) Then
            If (returnValue.StartsWith("//")) Then
                returnValue = returnValue.Substring(1)
            End If
        End If

        Return returnValue
    End Function

    ''' <summary>
    ''' Carries inputs to the compile thread and the exception back from it, since Thread.Start
    ''' passes a single object.
    ''' </summary>
    Private Class LoadXsltArgs
        Public xslt As XslCompiledTransform
        Public resolver As XmlUrlResolver
        Public rdXsltText As XmlTextReader
        Public XsltDoc As String
        Public SecureOverride As Boolean
        Public LoadXsltException As Exception
    End Class

    Private Shared Sub LoadXsltOnThread(ByVal args As LoadXsltArgs)
        Dim xsltThread As New Thread(AddressOf LoadXslt, 1048576)
        xsltThread.Start(args)
        xsltThread.Join()
    End Sub

    ''' <summary>
    ''' Runs on the worker thread. Every exception is stored rather than thrown, because an
    ''' unhandled exception on a worker thread ends the process.
    ''' </summary>
    Private Shared Sub LoadXslt(ByVal args As Object)
        Dim xsltLoadArgs = CType(args, LoadXsltArgs)
        xsltLoadArgs.LoadXsltException = Nothing
        Dim xslt = xsltLoadArgs.xslt
        Dim resolver = xsltLoadArgs.resolver
        Dim rdXsltText = xsltLoadArgs.rdXsltText
        Dim xsltDoc = xsltLoadArgs.XsltDoc
        Dim secureOverride = xsltLoadArgs.SecureOverride
        Try
            Dim settings As XsltSettings = Nothing
            If secureOverride Then settings = New XsltSettings(True, False)
            ' An empty XsltDoc together with a reader selects the reader overload. XSLTransform1
            ' passes "" for inline stylesheets so their text is never taken as a URI.
            If IsNothing(rdXsltText) Then
                xslt.Load(xsltDoc, settings, resolver)
            Else
                rdXsltText.DtdProcessing = DtdProcessing.Ignore
                xslt.Load(rdXsltText, settings, resolver)
            End If
        Catch ex As Exception
            xsltLoadArgs.LoadXsltException = ex
        End Try

    End Sub


    ''' <summary>
    ''' Collects Saxon xsl:result-document outputs in memory, keyed by the href resolved against the
    ''' base URI.
    ''' </summary>
    Private Class ResultDocumentHandler
        Implements IResultDocumentHandler

        Private m_ResultDocuments As IDictionary

        Public Sub New(ByVal dictionary As IDictionary)
            m_ResultDocuments = dictionary
        End Sub

        Public Function HandleResultDocument(ByVal href As String, ByVal baseUri As Uri) As XmlDestination Implements IResultDocumentHandler.HandleResultDocument
            Dim domDest As New DomDestination
            ' Hashtable.Add throws on a duplicate key, so two result documents that resolve to the
            ' same URI fail the transform.
            m_ResultDocuments.Add(New Uri(baseUri, href), domDest)
            Return domDest
        End Function

    End Class

#Region "XSLTransform with Saxon"

    ''' <summary>
    ''' Transforms XML with an XSLT file, XSLT string or a URL to an XSLT, using the Saxon processor. If an XSL file 
    ''' cannot be accessed a Nothing string is returned.
    ''' </summary>
    ''' <param name="XmlDoc">XML file, string or URL</param>
    ''' <param name="XsltDoc">XSLT file, string or URL</param>
    ''' <param name="XsltAsFile">Set to <B>TRUE</B> if using file instead of string for the XSLT.</param>
    ''' <param name="XmlAsFile">Set to <B>TRUE</B> if using file instead of string for the XML.</param>
    ''' <param name="XsltArgs">Pass parameters to the XSL file or replace a specific string with valid XML.</param>
    ''' <param name="ReturnExceptionMessage">Set to True to return the error's exception instead of a thrown
    '''  error. Returned error will contain both the XMLException and XSLTException details. Details on the
    '''  line and offset of *any* error with the associated XML and XSLT strings will be included in the return Exception string</param>
    ''' <param name="DocumentResolver">An XmlResolver implementation to be used to return a Stream object containing
    '''   either an XML or XSLT document given a URL.</param>
    ''' <param name="ResultDocuments">Container to hold Saxon result-document output.</param>
    ''' <param name="InitialMode">Optional initial mode to signal at the start.</param>
    ''' <param name="InitialNamedTemplate">Optional initial named template to call.</param>
    ''' <returns>XML transformed with XSLT</returns>
    Public Shared Function SaxonTransform(ByVal XmlDoc As String, ByVal XsltDoc As String, Optional ByVal XsltAsFile As Boolean = False, Optional ByVal XmlAsFile As Boolean = False, Optional ByVal XsltArgs As Jallavik.Cms.Xslt.ArgumentList = Nothing, Optional ByVal ReturnExceptionMessage As Boolean = False, Optional ByVal DocumentResolver As XmlResolver = Nothing, Optional ByVal ResultDocuments As Xslt.ResultDocuments = Nothing, Optional ByVal InitialMode As String = "", Optional ByVal InitialNamedTemplate As String = "") As String

        Dim xmlNode As XdmNode = Nothing
        Dim rdXml As XmlTextReader = Nothing
        Dim rdXsltText As XmlTextReader = Nothing
        Dim docout As String = ""
        Dim compiledXslt As XsltExecutable = Nothing

        Try

            If IsNothing(XsltDoc) OrElse Len(XsltDoc) = 0 Then
                'No XSLT, just return XML as is
                Return XmlDoc
            End If

            If IsNothing(XmlDoc) OrElse Len(XmlDoc) = 0 Then
                XmlDoc = "<root></root>"
                XmlAsFile = False
            End If

            ' Initialize a string writer that supports UTF-8 encoding.
            Dim currentWriter As New EkXhtmlStringWriter

            Dim saxonProcessor As New Processor()
            Dim compiler As XsltCompiler = Nothing
            Dim currentTransform As XsltTransformer

            Dim resolver As XmlUrlResolver = Nothing

            Try
                If Not XmlAsFile AndAlso EkFunctions.IsURL(XmlDoc) Then
                    XmlAsFile = True
                End If

                ' A relative path fails the Uri constructor and is reported as a build error.
                If XmlAsFile Then
                    'Back-compat: The following line introduced the following limitation if not using a custom resolver:
                    'Saxon does not use the safeUri template and cannot resolve relative URLs within the XML document.
                    xmlNode = saxonProcessor.NewDocumentBuilder().Build(New Uri(XmlDoc))
                Else
                    XmlDoc = Replace(XmlDoc, "<?xml version=""1.0""?>", "")
                    rdXml = New XmlTextReader(New StringReader(XmlDoc))
                    rdXml.DtdProcessing = DtdProcessing.Ignore
                    rdXml.XmlResolver = Nothing

                    ' Any failure, not only XmlException, triggers a second attempt with the
                    ' repaired text, which is wrapped in an extra <root> element.
                    Try
                        xmlNode = saxonProcessor.NewDocumentBuilder().Build(rdXml)
                    Catch ex As Exception
                        rdXml = FixCommonXmlProblems(XmlDoc)
                        ' The reader from FixCommonXmlProblems does not clear its resolver, so
                        ' external resolution is switched off again here.
                        rdXml.XmlResolver = Nothing
                        xmlNode = saxonProcessor.NewDocumentBuilder().Build(rdXml)
                    End Try
                End If
            Catch ex As Exception
                ' A generic exception carries no line or position, so both are 0.
                Throw New EkXmlException(ex, "Error building XML document.", 0, 0, XmlDoc, "")
            End Try

            Try
                ' Backwards compatibility for if XsltAsFile is set false
                If Not XsltAsFile AndAlso EkFunctions.IsURL(XsltDoc) Then
                    XsltAsFile = True
                End If

                If XsltAsFile Then
                    ' Keyed by the bare path, the same key XSLTransform1 uses for
                    ' XslCompiledTransform entries. Stored with a file dependency and no expiry.
                    compiledXslt = CType(GetCache(XsltDoc), XsltExecutable)
                    If compiledXslt Is Nothing Then
                        compiler = saxonProcessor.NewXsltCompiler()
                        compiler.ErrorList = New ArrayList()

                        compiledXslt = compiler.Compile(New Uri(XsltDoc))

                        PutCache(XsltDoc, compiledXslt, XsltDoc)
                    End If
                Else
                    ' Inline stylesheets are compiled on every call on this path; only file
                    ' stylesheets are cached.
                    ReplaceSafeUri(XsltDoc)
                    rdXsltText = New XmlTextReader(New StringReader(XsltDoc))
                    rdXsltText.DtdProcessing = DtdProcessing.Ignore

                    compiler = saxonProcessor.NewXsltCompiler()
                    compiler.ErrorList = New ArrayList()
                    ' urn:string is the base URI that JallavikXmlUrlResolver.GetEntity answers
                    ' with the stylesheet text.
                    compiler.BaseUri = New Uri("urn:string")
                    compiledXslt = compiler.Compile(rdXsltText)
                End If
            Catch ex As Exception
                Dim lineNumber As Integer = 0
                Dim errMessage As String = ""

                ' Only the first static error is reported.
                For Each err As StaticError In compiler.ErrorList
                    lineNumber = err.LineNumber
                    errMessage = err.Message
                    Exit For
                Next

                Throw New EkXmlException(ex, "Error compiling XSLT." & Environment.NewLine & errMessage, lineNumber, 0, "", XsltDoc)
            End Try

            currentTransform = compiledXslt.Load

            ' The caller's resolver is probed once for the stylesheet URI, first as a Stream and
            ' then as a TextReader. One that can supply neither is rejected with ArgumentException
            ' before the transform runs. For an inline stylesheet the probe URI is urn:string.
            If Not IsNothing(DocumentResolver) Then
                resolver = DirectCast(DocumentResolver, XmlUrlResolver)
                Dim resolvedEntity As Object = Nothing
                Dim assemblyPath As System.Uri = Nothing
                If XsltAsFile Then
                    assemblyPath = New Uri(XsltDoc)
                Else
                    assemblyPath = compiler.BaseUri
                End If

                Try
                    resolvedEntity = resolver.GetEntity(assemblyPath, String.Empty, GetType(System.IO.Stream))
                Catch ex As Exception
                    resolvedEntity = Nothing
                End Try

                If Not TypeOf resolvedEntity Is Stream Then
                    Try
                        resolvedEntity = resolver.GetEntity(assemblyPath, String.Empty, GetType(TextReader))
                    Catch ex As Exception
                        resolvedEntity = Nothing
                    End Try

                    If Not TypeOf resolvedEntity Is TextReader Then
                        If IsNothing(resolvedEntity) Then
                            Throw New ArgumentException("Resolver must return System.IO.Stream or System.IO.TextReader", "DocumentResolver")
                        Else
                            Throw New ArgumentException(String.Format("Resolver returned an object of type '{0}'. It must return System.IO.Stream or System.IO.TextReader", resolvedEntity.GetType().ToString()), "DocumentResolver")
                        End If

                    End If

                End If
                If XsltAsFile Then DirectCast(resolvedEntity, IDisposable).Dispose()
                ' Default credentials go with every request this resolver makes.
                resolver.Credentials = CredentialCache.DefaultCredentials
            Else
                ' The built-in resolver gets a StringReader only for inline stylesheets.
                If XsltAsFile Then
                    resolver = New EkXml.JallavikXmlUrlResolver(DirectCast(XsltArgs, XsltArgumentList))
                Else
                    resolver = New EkXml.JallavikXmlUrlResolver(DirectCast(XsltArgs, XsltArgumentList), New StringReader(XsltDoc))
                End If
            End If

            currentTransform.InputXmlResolver = resolver
            Dim resultDocs As New Hashtable()
            currentTransform.ResultDocumentHandler = New ResultDocumentHandler(resultDocs)

            If Not IsNothing(XsltArgs) Then
                For Each arg As Xslt.Argument In XsltArgs
                    Dim qualifiedName As New XmlQualifiedName(arg.Name, arg.NamespaceUri)
                    Dim parameter As XdmAtomicValue
                    ' Matching is on the exact runtime type name. Int32 is widened to a 64-bit
                    ' integer. Int16, Byte, DateTime and every other type throw ArgumentException
                    ' naming the parameter.
                    Select Case arg.Parameter.GetType.ToString
                        Case GetType(String).ToString
                            parameter = New XdmAtomicValue(Convert.ToString(arg.Parameter))
                        Case GetType(Int64).ToString, GetType(Int32).ToString
                            parameter = New XdmAtomicValue(Convert.ToInt64(arg.Parameter))
                        Case GetType(Decimal).ToString
                            parameter = New XdmAtomicValue(Convert.ToDecimal(arg.Parameter))
                        Case GetType(Single).ToString
                            parameter = New XdmAtomicValue(Convert.ToSingle(arg.Parameter))
                        Case GetType(Double).ToString
                            parameter = New XdmAtomicValue(Convert.ToDouble(arg.Parameter))
                        Case GetType(Boolean).ToString
                            parameter = New XdmAtomicValue(Convert.ToBoolean(arg.Parameter))
                        Case Else
                            Throw New ArgumentException(String.Format("Xslt.Argument '{0}' is an unsupported type: {1}. Arguments must be one of the following types: String, Integer, Long, Decimal, Single, Double, or Boolean.", qualifiedName.ToString, arg.Parameter.GetType.ToString), "XsltArgs")
                    End Select
                    currentTransform.SetParameter(New QName(qualifiedName), parameter)
                Next
            End If

            currentTransform.InitialContextNode = xmlNode

            ' Both names are taken in no namespace, so a prefixed mode or template name is not
            ' resolved against the stylesheet's prefixes.
            If Not IsNothing(InitialMode) AndAlso (InitialMode.Length > 0) Then
                currentTransform.InitialMode = New QName(New XmlQualifiedName(InitialMode))
            End If

            If Not IsNothing(InitialNamedTemplate) AndAlso (InitialNamedTemplate.Length > 0) Then
                currentTransform.InitialTemplate = New QName(New XmlQualifiedName(InitialNamedTemplate))
            End If

            Dim outputDestinationSaxon As Serializer = New Serializer()
            outputDestinationSaxon.SetOutputWriter(currentWriter)

            Try
                currentTransform.Run(outputDestinationSaxon)
            Catch ex As Exception
                Dim lineNumber As Integer = 0
                Dim errMessage As String = ""

                ' compiler is Nothing when the stylesheet came from the cache; then only the
                ' exception message is reported.
                If compiler IsNot Nothing Then
                    For Each err As DynamicError In compiler.ErrorList
                        lineNumber = err.LineNumber
                        errMessage = err.Message
                        Exit For
                    Next
                End If

                Throw New EkXmlException(ex, "Error running transformation." & Environment.NewLine & errMessage, lineNumber, 0, XmlDoc, XsltDoc)
            End Try

            docout = currentWriter.ToString()

            outputDestinationSaxon.Close()
            currentWriter.Close()
            currentWriter.Dispose()

            ' Result documents are serialized only when the caller passes a container; otherwise
            ' they are discarded. Each is written through XmlSerializer for XmlDocument into an
            ' EkXhtmlTextWriter and keyed by its absolute URI.
            If Not IsNothing(ResultDocuments) Then
                For Each entry As DictionaryEntry In resultDocs
                    Dim swOut As New StringWriter
                    Dim writer As XmlTextWriter = New EkXhtmlTextWriter(swOut)
                    Dim docSerializer As XmlSerializer = New XmlSerializer(GetType(XmlDocument))
                    Dim domDest As DomDestination = CType(entry.Value, DomDestination)
                    docSerializer.Serialize(writer, domDest.XmlDocument)
                    ResultDocuments.Add(entry.Key.ToString(), swOut.ToString)
                    writer.Close()
                    swOut.Close()
                    swOut.Dispose()
                Next
            End If

        Catch ex As Exception
            If Not ReturnExceptionMessage Then
                EkException.ThrowException(ex)
            End If

            Return XmlExceptionMessage(ex, "Error transforming XML with XSLT using Saxon processor.", XmlDoc, XsltDoc)
        Finally

            If Not IsNothing(xmlNode) Then
                xmlNode = Nothing
            End If

            If Not IsNothing(rdXsltText) Then
                rdXsltText.Close()
                rdXsltText = Nothing
            End If

            If Not IsNothing(rdXml) Then
                rdXml.Close()
                rdXml = Nothing
            End If

            compiledXslt = Nothing

        End Try

        Return docout
    End Function

    ''' <summary>
    ''' Returns the current version of the Saxon processor in use.
    ''' </summary>
    Public Shared Function SaxonVersion() As String
        Dim saxonProcessor As New Processor
        Return saxonProcessor.ProductVersion
    End Function

#End Region

    ''' <summary>
    ''' Returns a reader over "&lt;root" &amp; declarations &amp; "&gt;" &amp; text &amp;
    ''' "&lt;/root&gt;". The steps run in order: characters outside the XML 1.0 ranges are removed,
    ''' then undeclared prefixes are declared on the wrapper, comment dashes are tidied, &amp;nbsp;
    ''' is replaced, and stray ampersands outside comments and CDATA are escaped. The first step
    ''' also removes both halves of any surrogate pair, so characters above U+FFFF are dropped. The
    ''' reader ignores DTDs, and callers set XmlResolver.
    ''' </summary>
    Private Shared Function FixCommonXmlProblems(ByVal XmlDoc As String) As XmlTextReader
        Dim namespaces As StringCollection
        Dim prefixMatch As Match
        Dim s As String
        Dim i As MatchEvaluator
        Dim a As MatchEvaluator

        Dim reader As XmlTextReader
        Dim nslist As New StringBuilder

        'remove invalid XML
        XmlDoc = _regexIllegalXmlChars.Replace(XmlDoc, "")
        namespaces = New StringCollection

        'find unmatched namespaces
        For Each prefixMatch In _regexTagNamePrefixes.Matches(XmlDoc)
            s = prefixMatch.Groups(1).Value
            If Not namespaces.Contains(s) Then namespaces.Add(s)
        Next
        For Each prefixMatch In _regexAttributePrefixes.Matches(XmlDoc)
            s = prefixMatch.Groups(1).Value
            If Not namespaces.Contains(s) Then namespaces.Add(s)
        Next

        'get namespace info
        For Each s In namespaces
            ' "xml" and "xmlns" are reserved and never declared.
            Select Case s
                Case "xml", "xmlns"
                    ' No rewrite
                Case Else
                    ' A prefix counts as declared if "xmlns:prefix=" appears anywhere in the text,
                    ' even on an element that does not enclose its uses. The prefix is \w+, so it
                    ' can go into the pattern unescaped.
                    If Not (New Regex("xmlns:" & s & "=").IsMatch(XmlDoc)) Then
                        nslist.Append(" xmlns:")
                        nslist.Append(s)
                        nslist.Append("=""")
                        Select Case s
                            Case "asp"
                                nslist.Append("http://schemas.microsoft.com/ASPNET/20")
                            Case "cms"
                                nslist.Append("urn:Jallavik.Cms.Controls")
                            Case "admin"
                                nslist.Append("http://webns.net/mvcb/")
                            Case "atom"
                                nslist.Append("http://www.w3.org/2005/Atom")
                            Case "content"
                                nslist.Append("http://purl.org/rss/1.0/modules/content/")
                            Case "dc"
                                nslist.Append("http://purl.org/dc/elements/1.1/")
                            Case "foaf"
                                nslist.Append("http://xmlns.com/foaf/0.1/")
                            Case "opml"
                                nslist.Append("http://www.opml.org/spec2")
                            Case "rdf"
                                nslist.Append("http://www.w3.org/1999/02/22-rdf-syntax-ns#")
                            Case "rdfs"
                                nslist.Append("http://www.w3.org/2000/01/rdf-schema#")
                            Case "msxsl"
                                nslist.Append("urn:schemas-microsoft-com:xslt")
                            Case "math"
                                nslist.Append("http://www.w3.org/1998/Math/MathML")
                            Case "svg"
                                nslist.Append("http://www.w3.org/2000/svg")
                            Case "its"
                                nslist.Append("http://www.w3.org/2005/11/its")
                            Case "itsx"
                                nslist.Append("http://www.w3.org/2008/12/its-extensions")
                            Case "htm"
                                nslist.Append("http://www.w3.org/1999/xhtml")
                            Case "html"
                                nslist.Append("http://www.w3.org/1999/xhtml")
                            Case "xhtml"
                                nslist.Append("http://www.w3.org/1999/xhtml")
                            Case "xlink"
                                nslist.Append("http://www.w3.org/1999/xlink")
                            Case "xforms"
                                nslist.Append("http://www.w3.org/2002/xforms")
                            Case "xs"
                                nslist.Append("http://www.w3.org/2001/XMLSchema")
                            Case "xsd"
                                nslist.Append("http://www.w3.org/2001/XMLSchema")
                            Case "xsi"
                                nslist.Append("http://www.w3.org/2001/XMLSchema-instance")
                            Case "xsl"
                                nslist.Append("http://www.w3.org/1999/XSL/Transform")
                            ' Unknown prefixes get a placeholder namespace so the text parses. For
                            ' example, <foo:bar> with no declaration gets
                            ' xmlns:foo="urn:unknown:foo" on the wrapper.
                            Case Else
                                nslist.Append("urn:unknown:")
                                nslist.Append(s)
                        End Select
                        nslist.Append("""")
                    End If
            End Select
        Next

        ' <!---->
        XmlDoc = _regexOpenComment.Replace(XmlDoc, "<!--")
        ' This runs before the dash repair, so an overlong run at a delimiter is shortened rather
        ' than turned into "=" characters.
        XmlDoc = _regexCloseComment.Replace(XmlDoc, "-->")

        ' Inside comment bodies every run of two or more dashes becomes the same number of "=",
        ' since XML forbids "--" in a comment. "<!-- a -- b -->" becomes "<!-- a == b -->".
        i = AddressOf FixDashes
        XmlDoc = _regexCommentDashes.Replace(XmlDoc, i)

        a = AddressOf ProtectAmp

        'some specific replacements
        XmlDoc = XmlDoc.Replace("&nbsp;", "&#160;")

        ' &nbsp; is rewritten above before escaping, since otherwise it would become "&amp;nbsp;";
        ' XML predefines only five named entities. Ampersands inside comments and CDATA are
        ' swapped for the tellaraTempAmp placeholder so the next step leaves them alone.
        XmlDoc = _regexCommentEvaluate.Replace(XmlDoc, a)
        XmlDoc = _regexCDATA.Replace(XmlDoc, a)
        XmlDoc = _regexSpecialChars.Replace(XmlDoc, "&amp;")
        ' This restores the placeholder. Any literal "tellaraTempAmp" already in the input also
        ' becomes "&".
        XmlDoc = XmlDoc.Replace("tellaraTempAmp", "&")
        reader = New XmlTextReader(New StringReader("<root" & nslist.ToString & ">" & XmlDoc & "</root>"))
        reader.DtdProcessing = DtdProcessing.Ignore
        Return reader
    End Function

    Private Shared Function FixDashes(ByVal commentMatch As Match) As String
        Dim x As MatchEvaluator
        Try
            x = AddressOf ReplaceDashes
            Return commentMatch.Groups(1).Value & Regex.Replace(commentMatch.Groups(2).Value, "-{2,}", x) & commentMatch.Groups(3).Value
        Catch ex As Exception
        End Try
        Return commentMatch.Value
    End Function

    Private Shared Function ReplaceDashes(ByVal dashMatch As Match) As String
        Try
            Return dashMatch.Groups(0).Value.Replace("-", "=")
        Catch ex As Exception
        End Try
        Return dashMatch.Value
    End Function

    Private Shared Function ProtectAmp(ByVal ampMatch As Match) As String
        Try
            Return ampMatch.Groups(1).Value & ampMatch.Groups(2).Value.Replace("&", "tellaraTempAmp") & ampMatch.Groups(3).Value
        Catch ex As Exception
        End Try
        Return ampMatch.Value
    End Function

    ''' <summary>
    ''' An item is stored only when IsContextValid is true; otherwise nothing is cached and later
    ''' lookups miss. A rooted dependency path adds a file dependency through TellaraMapPath, and if
    ''' that fails the item is stored without one. A cacheInterval of zero or more gives an absolute
    ''' UTC expiry that many seconds ahead, so 0 expires at once. A negative value stores with no
    ''' expiry. Every error is swallowed, so a caching failure never fails the caller.
    ''' </summary>
    Private Shared Sub PutCache(ByVal identifier As String, _
                               ByVal cacheitem As Object, _
                               ByVal dependency As String, _
                               Optional ByVal cacheInterval As Double = -1)

        Try
            If IsContextValid() Then


                Dim cacheDepend As System.Web.Caching.CacheDependency = Nothing
                If System.IO.Path.IsPathRooted(dependency) Then

                    Try
                        cacheDepend = New System.Web.Caching.CacheDependency(TellaraMapPath(dependency))
                    Catch ex As Exception

                    End Try
                End If

                If cacheInterval >= 0.0 Then
                    HttpContext.Current.Cache.Insert(identifier, cacheitem, cacheDepend, DateTime.UtcNow.AddSeconds(cacheInterval), System.Web.Caching.Cache.NoSlidingExpiration)
                Else
                    HttpContext.Current.Cache.Insert(identifier, cacheitem, cacheDepend)
                End If
            End If
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Returns Nothing outside a valid context or on any error; callers treat Nothing as a cache
    ''' miss.
    ''' </summary>
    Private Shared Function GetCache(ByVal identifier As String) As Object
        Dim currentObject As Object = Nothing
        Try
            If IsContextValid() Then
                currentObject = HttpContext.Current.Cache.Get(identifier)
            End If
        Catch ex As Exception
            currentObject = Nothing
        End Try
        Return currentObject
    End Function

    ''' <summary>
    ''' For inline stylesheets that define a safeUri script function, the safeUri template is
    ''' replaced with a pure XSLT template, since the settings used in this class never enable
    ''' script. Text matching is exact and case-sensitive. On any error the stylesheet is left as
    ''' is.
    ''' </summary>
    Private Shared Sub ReplaceSafeUri(ByRef XsltDoc As String)
        Try
            ' The greedy (.|\n)+ runs to the last </msxsl:script> in the text, so anything between
            ' the safeUri template and that tag is replaced too.
            If XsltDoc.Contains("function safeUri(base, uri") Then
                ' This variant also rewrites "&LangType=-1" in the URI. With a non-empty $LangType
                ' it becomes "&LangType=" & $LangType; otherwise it is removed. The stylesheet
                ' must declare $LangType and $baseURL.
                If XsltDoc.Contains("function safeUri(base, uri, langType") Then
                    'Call safeUri template with langType variable for xslt localization
                    XsltDoc = System.Text.RegularExpressions.Regex.Replace(XsltDoc, "\<xsl\:template name=\""safeUri\""\>(.|\n)+\<\/msxsl\:script\>", "<xsl:template name=""safeUri""><xsl:param name=""uri"" select=""''""/><xsl:variable name=""uri-lang""><xsl:choose><xsl:when test=""string-length($LangType) &gt; 0 and contains($uri,'&amp;LangType=-1')""><xsl:value-of select=""substring-before($uri,'&amp;LangType=-1')""/><xsl:value-of select=""concat('&amp;LangType=',$LangType)""/><xsl:value-of select=""substring-after($uri,'&amp;LangType=-1')""/></xsl:when><xsl:when test=""contains($uri,'&amp;LangType=-1')""><xsl:value-of select=""substring-before($uri,'&amp;LangType=-1')""/><xsl:value-of select=""substring-after($uri,'&amp;LangType=-1')""/></xsl:when><xsl:otherwise><xsl:value-of select=""$uri""/></xsl:otherwise></xsl:choose></xsl:variable><xsl:choose><xsl:when test=""starts-with($uri-lang,'//') or contains($uri-lang,':')""><xsl:value-of select=""$uri-lang""/></xsl:when><xsl:when test=""starts-with($uri-lang,'/') or substring($baseURL,string-length($baseURL),1)='/'""><xsl:value-of select=""concat($baseURL,$uri-lang)""/></xsl:when><xsl:otherwise><xsl:value-of select=""concat($baseURL,'/',$uri-lang)""/></xsl:otherwise></xsl:choose></xsl:template>")
                Else
                    ' A URI starting with "//" or containing ":" is returned as is. Otherwise
                    ' $baseURL is prefixed, with "/" inserted only when neither side supplies one.
                    ' For example, baseURL "/site" with "page.aspx" or "/page.aspx" gives
                    ' "/site/page.aspx".
                    XsltDoc = System.Text.RegularExpressions.Regex.Replace(XsltDoc, "\<xsl\:template name=\""safeUri\""\>(.|\n)+\<\/msxsl\:script\>", "<xsl:template name=""safeUri""><xsl:param name=""uri"" select=""''""/><xsl:choose><xsl:when test=""starts-with($uri,'//') or contains($uri,':')""><xsl:value-of select=""$uri""/></xsl:when><xsl:when test=""starts-with($uri,'/') or substring($baseURL,string-length($baseURL),1)='/'""><xsl:value-of select=""concat($baseURL,$uri)""/></xsl:when><xsl:otherwise><xsl:value-of select=""concat($baseURL,'/',$uri)""/></xsl:otherwise></xsl:choose></xsl:template>")
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

#Region "Serialization and Deserialization"
    ''' <summary>
    ''' Returns an <B>XML</B> serialized string from an XML ready object.
    ''' </summary>
    ''' <param name="type">Object type</param>
    ''' <param name="o">Object to serialize</param>
    ''' <returns>String: Serialized XML object</returns>
    ''' <remarks>
    ''' <example>
    ''' Dim o As Object = 'Your object
    ''' Dim s as String = EkXml.Serialize(o.GetType, o)
    ''' </example>
    ''' </remarks>
    Public Shared Function Serialize(ByVal type As Type, ByVal o As Object) As String
        ' Returns "" when o is Nothing.
        Dim sb As StringBuilder = New StringBuilder

        Serialize(sb, type, o)

        Return sb.ToString
    End Function 'Serialize

    ''' <summary>
    ''' Serializes <B>XML</B> to a StringBuilder object.
    ''' </summary>
    ''' <param name="sb">StringBuilder to serialize XML to.</param>
    ''' <param name="type">Object type</param>
    ''' <param name="obj">Object to serialize</param>
    ''' <remarks>
    ''' <example>
    ''' Dim sb as System.Text.StringBuilder = New System.Text.StringBuilder
    ''' Dim o as Object = 'Your object
    ''' EkXml.Serialize(sb, o.GetType, o)
    ''' </example>
    ''' </remarks>
    Public Shared Sub Serialize(ByVal sb As StringBuilder, ByVal type As Type, ByVal obj As Object)
        ' EkXmlTextWriter omits the XML declaration, so the output starts at the root element.
        Try
            If Not IsNothing(obj) Then
                Dim writer As XmlTextWriter
                writer = New EkXmlTextWriter(sb)

                Dim s As XmlSerializer = New XmlSerializer(type)
                s.Serialize(writer, obj)
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub 'Serialize

    ''' <summary>
    ''' Loads an XML ready object from an XML serialized string.
    ''' </summary>
    ''' <param name="type">Object type</param>
    ''' <param name="xml">Serialized XML as a String</param>
    ''' <returns>Object deserialized from XML</returns>
    ''' <remarks>
    ''' <example>
    ''' Dim s as String = 'Your serialized data
    ''' Dim o as MyObject
    ''' o = EkXml.Deserialize(o.GetType, s)
    ''' </example>
    ''' </remarks>
    Public Shared Function Deserialize(ByVal type As Type, ByVal xml As String) As Object
        Dim deser As Object = Nothing

        Try
            ' Nothing or empty text returns Nothing without creating a serializer. Malformed XML
            ' goes to EkException.ThrowException.
            If Len(xml) > 0 Then
                Dim ser As XmlSerializer = New XmlSerializer(type)
                Dim xmlTextReader As New StringReader(xml)
                deser = ser.Deserialize(xmlTextReader)
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try


        Return deser
    End Function 'Deserialize

    ''' <summary>
    ''' The URI and message are HTML-encoded so markup characters in them cannot break the element.
    ''' </summary>
    Private Shared Function CreateGetEntityExceptionObject(ByVal ex As Exception, ByVal absoluteUri As Uri) As Object
        Return New MemoryStream(Encoding.UTF8.GetBytes("<EkXmlGetEntityException uri=""" & _
            EkFunctions.HtmlEncode(absoluteUri.AbsoluteUri) & """>" & _
            EkFunctions.HtmlEncode(ex.Message) & "</EkXmlGetEntityException>"))
    End Function

    ''' <summary>
    ''' Builds the HTML error text returned when ReturnExceptionMessage is True. AppendDoc encodes
    ''' the documents.
    ''' </summary>
    Private Shared Function XmlExceptionMessage(ByVal ex As Exception, ByVal Message As String, ByVal XmlDoc As String, ByVal XsltDoc As String) As String
        Dim sb As StringBuilder = New StringBuilder

        If Len(Message) > 0 Then
            sb.Append(Message & "<br /><hr /><br />")
        End If
        sb.Append("Error: " & ex.Message & "<br />")
        sb.Append(EkException.ErrorLine(ex) & "<br /><br />")
        AppendDoc(sb, "XML", XmlDoc)
        AppendDoc(sb, "XSLT", XsltDoc)
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Same layout for EkXmlException, plus line and position. The documents come from the "XML"
    ''' and "XSLT" Data entries set by its constructor.
    ''' </summary>
    Private Shared Function EkXmlExceptionMessage(ByVal ex As EkXmlException) As String
        Dim sb As StringBuilder = New StringBuilder
        Dim XmlDoc As String = ""
        Dim XsltDoc As String = ""

        If Not IsNothing(ex.Data) Then
            XmlDoc = ex.Data.Item("XML")
            XsltDoc = ex.Data.Item("XSLT")
        End If

        sb.Append("Error: " & ex.Message & "<br />")
        sb.Append("Line: " & ex.LineNumber & "<br />")
        sb.Append("Position: " & ex.LinePosition & "<br /><br />")
        sb.Append(EkException.ErrorLine(ex) & "<br /><br />")
        AppendDoc(sb, "XML", XmlDoc)
        AppendDoc(sb, "XSLT", XsltDoc)
        Return sb.ToString()
    End Function

    Private Shared Sub AppendDoc(ByVal sb As StringBuilder, ByVal Caption As String, ByVal Doc As String)
        If Not IsNothing(Doc) AndAlso Len(Doc) > 0 Then
            sb.Append("<br />")
            sb.Append(Caption)
            sb.Append(": ")
            ' A URL is shown inline. Document text goes in a scrolling box 30ex high so a large
            ' document does not flood the page.
            If EkFunctions.IsURL(Doc) Then
                sb.Append(EkFunctions.HtmlEncode(Doc))
            Else
                sb.Append("<div class=""XmlExceptionMessage"" style=""height:30ex; overflow:scroll;"">")
                sb.Append(EkFunctions.HtmlEncode(Doc))
                sb.Append("</div>")
            End If
            sb.Append("<br /><br />")
        End If
    End Sub

#Region "Classes"
    ''' <summary>
    ''' Methods exposed to stylesheets under urn:jallavik:extension-object:common. Some swallow
    ''' errors and return an empty or unchanged value; the rest pass the exception to
    ''' EkException.ThrowException.
    ''' </summary>
    Private Class EkXsltExtObj

        ''' <summary>
        ''' dt must be in the sortable "s" format, yyyy-MM-ddTHH:mm:ss, and any other input is
        ''' formatted as DateTime.MinValue. culture is a numeric culture identifier; a non-numeric
        ''' or unknown value gives "".
        ''' </summary>
        Public Function formatDateTime(dt As String, culture As String, format As String) As String
            Dim dFormat As String = ""
            Try
                Dim parsedDate As DateTime = DateTime.MinValue
                Dim dateFormat As String = "s"

                If Not DateTime.TryParseExact(dt, dateFormat, CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.AdjustToUniversal, parsedDate) Then
                    'try parsing as is for other date forms
                    parsedDate = DateTime.MinValue
                End If

                Dim targetCulture As System.Globalization.CultureInfo = System.Globalization.CultureInfo.GetCultureInfo(Int32.Parse(culture))

                dFormat = parsedDate.ToString(format, targetCulture)
            Catch ex As Exception
            End Try
            Return dFormat
        End Function

        ''' <summary>
        ''' startutc is read in "s" format, and an unparsable value counts as DateTime.MinValue. The
        ''' result is in "s" format, or "" on any error.
        ''' </summary>
        Public Function convertUTCtoLocal(startutc As String, userTimeZone As String) As String
            Dim dTime As String = ""
            Try
                Dim parsedDate As DateTime = DateTime.MinValue
                Dim dateFormat As String = "s"
                Dim parsedTimeZone As System.TimeZoneInfo = Nothing

                If Not DateTime.TryParseExact(startutc, dateFormat, CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.AdjustToUniversal, parsedDate) Then
                    'try parsing as is for other date forms
                    parsedDate = DateTime.MinValue
                End If

                ' userTimeZone is tried first as a system time zone Id.
                If userTimeZone <> String.Empty Then
                    Try
                        parsedTimeZone = System.TimeZoneInfo.FindSystemTimeZoneById(userTimeZone)
                    Catch ex As Exception
                    End Try
                End If

                ' The fallback compares userTimeZone with each zone's standard, daylight and
                ' display names, also reading "UTC" as "GMT", and the first match wins.
                If parsedTimeZone Is Nothing Then
                    For Each tzi As System.TimeZoneInfo In System.TimeZoneInfo.GetSystemTimeZones
                        If tzi.StandardName = userTimeZone _
                            Or tzi.StandardName.Replace("UTC", "GMT") = userTimeZone _
                            Or tzi.DaylightName = userTimeZone _
                            Or tzi.DaylightName.Replace("UTC", "GMT") = userTimeZone _
                            Or tzi.DisplayName = userTimeZone _
                            Or tzi.DisplayName.Replace("UTC", "GMT") = userTimeZone Then
                            parsedTimeZone = tzi
                            Exit For
                        End If
                    Next
                End If

                ' With no match the server's local zone is used.
                If parsedTimeZone Is Nothing Then
                    parsedTimeZone = System.TimeZoneInfo.Local
                End If

                Dim localDateTime As DateTime = System.TimeZoneInfo.ConvertTimeFromUtc(parsedDate, parsedTimeZone)

                dTime = localDateTime.ToString(dateFormat)
            Catch ex As Exception
            End Try
            Return dTime
        End Function

        Public Function formatISO8601Date(ByVal isoDate As String) As String
            Dim localDate As String = isoDate
            Try
                Dim targetCulture As System.Globalization.CultureInfo = Nothing

                Try
                    ' ek_DefaultContentLanguage is read as a numeric culture identifier. If it is
                    ' missing or invalid, the current culture's long date pattern "D" is used.
                    targetCulture = System.Globalization.CultureInfo.GetCultureInfo(Convert.ToInt32(System.Configuration.ConfigurationManager.AppSettings("ek_DefaultContentLanguage")))
                Catch ex As Exception
                End Try

                ' Parsed by the current culture's rules; a failure goes to
                ' EkException.ThrowException.
                Dim theDate As DateTime = Convert.ToDateTime(isoDate)

                If Not (targetCulture Is Nothing) Then
                    localDate = theDate.ToString("D", targetCulture)
                Else
                    localDate = theDate.ToString("D")
                End If
            Catch ex As Exception
                EkException.ThrowException(ex)
            End Try

            Return localDate
        End Function

        Public Function extractName(ByVal path As String) As String
            Dim name As String = path
            Try
                Dim i As Integer = name.LastIndexOf("/")
                If (i >= 0) Then
                    name = name.Substring(i + 1)
                End If
                If ("@" = name.Substring(0, 1)) Then
                    name = name.Substring(1)
                End If
            Catch ex As Exception
                EkException.ThrowException(ex)
            End Try

            Return name
        End Function

        ''' <summary>
        ''' Builds an XPath string literal, because XPath 1.0 literals cannot escape their own
        ''' quote. "abc" gives 'abc', and O'Brien gives concat('O',"'",'Brien').
        ''' </summary>
        Public Function xpathLiteralString(s As String) As String
            Try
                If s.IndexOf("'") >= 0 Then
                    Return "concat('" & s.Replace("'", "',""'"",'") & "')"
                Else
                    Return "'" & s & "'"
                End If
            Catch ex As Exception
                EkException.ThrowException(ex)
            End Try

            Return s
        End Function

        ''' <summary>
        ''' Doubles braces so the text is literal inside an attribute value template: "{x}" becomes
        ''' "{{x}}".
        ''' </summary>
        Public Function escapeCurly(ByVal s As String) As String
            Try
                Return s.Replace("{", "{{").Replace("}", "}}")
            Catch ex As Exception
                EkException.ThrowException(ex)
            End Try

            Return s
        End Function

        Public Function uniqueValue() As String
            Dim s As String
            Try
                ' A new Random, seeded from the clock, is created on each call, so calls close
                ' together can return the same value.
                Dim r = New Random
                s = String.Format(New RadixFormatter(36), "{0:36}", r.Next(1679616))
            Catch ex As Exception
                EkException.ThrowException(ex)
                s = "1234"
            End Try

            Return s
        End Function

        ''' <summary>
        ''' Keeps only declarations with exactly one ":" whose name matches background*, color,
        ''' font*, text* or word*. The match is not anchored, so names such as border-color also
        ''' pass. "color:red; margin:0; font-size:12px" gives "color:red; font-size:12px;".
        ''' </summary>
        Public Function getTextStyleProperties(ByVal style As String) As String
            Dim outStyle As String = ""
            Try
                Dim styleExp As Regex = New Regex("\s*((background[\S]*)|color|(font[\S]*)|(text[\S]*)|(word[\S]*))\s*", RegexOptions.IgnoreCase)
                Dim properties() As String = style.Split(New Char() {";"c})
                Dim p() As String
                For i As Integer = 0 To properties.Length - 1
                    p = properties(i).Split(New Char() {":"c})
                    If 2 = p.Length Then
                        If styleExp.IsMatch(p(0)) Then
                            outStyle += properties(i) & ";"
                        End If
                    End If
                Next
            Catch ex As Exception
                EkException.ThrowException(ex)
            End Try

            Return outStyle
        End Function

        Public Function countWords(text As String) As Integer
            Return EkFunctions.CountWords(text)
        End Function

    End Class

    ''' <summary>
    ''' Fetches through WebRequest within fixed limits. Loopback URIs return Nothing, request and
    ''' reads time out after 10000 ms, and a response larger than 1048576 bytes throws XmlException.
    ''' It always returns a MemoryStream, whatever type is asked for.
    ''' </summary>
    Public Class JallavikXmlSafeUrlResolver
        Inherits XmlUrlResolver
        Const TIMEOUT = 10000
        Const BUFFER_SIZE = 1024
        Const MAX_RESPONSE_SIZE = 1024 * 1024

        Public Overrides Function GetEntity( _
            ByVal absoluteUri As Uri, _
            ByVal role As String, _
            ByVal ofObjectToReturn As Type) _
        As Object

            'prevent using the loopback as proxy
            If absoluteUri.IsLoopback Then
                Return Nothing
            End If

            'create request
            Dim request As WebRequest = WebRequest.Create(absoluteUri)
            request.Timeout = TIMEOUT

            'get response
            Dim response As WebResponse = request.GetResponse()
            If response Is Nothing Then
                Throw New XmlException("Could not resolve external entity")
            End If
            Try

            'read the response and copy

            Dim responseStream As Stream = response.GetResponseStream()
            If responseStream Is Nothing Then
                Throw New XmlException("Could not resolve external entity")
            End If

            'response timeout
            responseStream.ReadTimeout = TIMEOUT
            Dim responseCopy As New MemoryStream()
            Dim buffer(BUFFER_SIZE - 1) As Byte

            'copy stream
            Dim read As Integer = 0
            Dim total As Integer = 0
            Do
                read = responseStream.Read(buffer, 0, buffer.Length)
                total = total + read

                'enforcement, limits the size of the response to prevent DoS
                If total > MAX_RESPONSE_SIZE Then
                    ' total is checked after each read, so a response of exactly MAX_RESPONSE_SIZE
                    ' bytes is accepted.
                    Throw New XmlException("Could not resolve external entity")
                End If

                responseCopy.Write(buffer, 0, read)
            Loop While read > 0

            ' Rewound so the caller reads from the start.
            responseCopy.Seek(0, SeekOrigin.Begin)

            Return responseCopy
            Finally
                response.Close()
            End Try
        End Function
    End Class

    Private Class JallavikXmlUrlResolver
        Inherits XmlUrlResolver

        Private m_xmlReader As XmlReader = Nothing
        Private m_stringReader As StringReader = Nothing
        Private m_baseUri As Uri = Nothing

        Public Sub New(ByVal xsltArgs As XsltArgumentList)
            Init(xsltArgs)
        End Sub

        ''' <summary>
        ''' Reader mode: relative URIs resolve against the site base, and GetEntity returns this
        ''' reader for them.
        ''' </summary>
        Public Sub New(ByVal xsltArgs As XsltArgumentList, ByVal reader As XmlReader)
            Init(xsltArgs)
            m_xmlReader = reader
        End Sub

        ''' <summary>
        ''' String mode: GetEntity returns this reader for urn:string.
        ''' </summary>
        Public Sub New(ByVal xsltArgs As XsltArgumentList, ByVal reader As StringReader)
            Init(xsltArgs)
            m_stringReader = reader
        End Sub

        Private Sub Init(ByVal xsltArgs As XsltArgumentList)
            m_baseUri = GetBaseUri(xsltArgs)
        End Sub

        Public Sub SetCredentials(ByVal xslPath As String)
            If Me.IsLocalFile(xslPath) Then
                Credentials = CredentialCache.DefaultCredentials
            End If
        End Sub

        ''' <summary>
        ''' True for drive paths ("c:\..." or "c:/..."), root-relative paths, and absolute URIs
        ''' whose host equals the base URI host. xslPath must not be empty, since Substring(1)
        ''' throws on "". Any other string must parse as an absolute URI, and that comparison needs
        ''' a known base URI.
        ''' </summary>
        Default Public ReadOnly Property IsLocalFile(ByVal xslPath As String) As Boolean
            Get
                Dim returnValue = False
                Dim pathUri As Uri = Nothing
                xslPath = xslPath.ToLower()
                If xslPath.Substring(1).StartsWith(":\") OrElse xslPath.Substring(1).StartsWith(":/") Then
                    returnValue = True
                ElseIf xslPath.StartsWith("/") Then
                    returnValue = True
                Else
                    pathUri = New Uri(xslPath)
                    If (pathUri IsNot Nothing) Then
                        returnValue = (pathUri.Host = m_baseUri.Host)
                    End If
                End If

                Return returnValue
            End Get
        End Property

        ''' <summary>
        ''' The resolverBaseUri parameter wins. Otherwise the request URL is cut to scheme, host and
        ''' port with a trailing "/", so a request for ".../a/b.aspx?x=1" gives the site root.
        ''' Returns Nothing when neither source is available.
        ''' </summary>
        Private Function GetBaseUri(ByVal xsltArgs As XsltArgumentList) As Uri
            Dim returnValue As Uri = Nothing
            Dim baseUri As String = ""

            ' Try to get the base URI from the XsltArgumentList
            If Not IsNothing(xsltArgs) Then
                baseUri = xsltArgs.GetParam("resolverBaseUri", "")
            End If

            ' If the baseUri was not found in the XsltArgumentList...
            If (String.IsNullOrEmpty(baseUri) AndAlso Not IsNothing(HttpContext.Current) AndAlso Not IsNothing(HttpContext.Current.Request)) Then
                ' ...try to get a value from the current request
                Dim myUri As Uri = HttpContext.Current.Request.Url
                baseUri = myUri.AbsoluteUri.Replace(myUri.PathAndQuery, "/")
            End If

            ' If we either found the baseUri in the xsltArgs or from the current request,
            ' return it as a System.Uri. Otherwise null is returned.
            If Not String.IsNullOrEmpty(baseUri) Then
                returnValue = New Uri(baseUri)
            End If
            Return returnValue
        End Function

        ''' <summary>
        ''' URIs are adjusted only when the URI is non-empty and a site base is known. In reader
        ''' mode a missing base is replaced by the site base. With neither reader, a root-relative
        ''' URI with no base or a file base resolves against the site, so "/xslt/a.xsl" becomes a
        ''' site URL rather than a path on the current drive. In string mode resolution is left to
        ''' XmlUrlResolver.
        ''' </summary>
        Public Overrides Function ResolveUri(ByVal baseUri As System.Uri, ByVal relativeUri As String) As System.Uri
            If (Not String.IsNullOrEmpty(relativeUri) AndAlso _
                Not IsNothing(m_baseUri)) Then
                If Not IsNothing(m_xmlReader) Then
                    ' Document is being loaded from an existing XmlReader

                    ' Note: this currently assumes that any relative Uri will attempt
                    ' to be resolved.  If this becomes an issue, an else if
                    ' condition could be added to check for a certain format of relative
                    ' relativeUri.
                    If IsNothing(baseUri) Then
                        baseUri = m_baseUri
                    End If
                ElseIf IsNothing(m_stringReader) AndAlso _
                    relativeUri.StartsWith("/") Then

                    If IsNothing(baseUri) OrElse baseUri.Scheme = "file" Then
                        'back compat: make uri absolute when the Load method cannot resolve the uri
                        baseUri = m_baseUri
                    End If
                End If
            End If
            Return MyBase.ResolveUri(baseUri, relativeUri)
        End Function

        Public Overrides Function GetEntity( _
            ByVal absoluteUri As Uri, _
            ByVal role As String, _
            ByVal ofObjectToReturn As Type) _
        As Object
            ' In reader mode every relative URI is answered with the stylesheet reader itself. In
            ' string mode only the literal urn:string, the base URI SaxonTransform gives the
            ' compiler, gets the StringReader. Either reader can be consumed only once.
            If Not IsNothing(m_xmlReader) AndAlso Not absoluteUri.IsAbsoluteUri Then
                Return m_xmlReader
            ElseIf Not IsNothing(m_stringReader) AndAlso _
                "urn:string" = absoluteUri.ToString Then
                Return m_stringReader
            End If

            Try

                ' Only file URIs are checked here, by LocalPath. Any file ending in .config, or
                ' any path IsBlackListFile accepts, is refused.
                If absoluteUri.IsFile Then
                    ' if a file and ends with .config, return an exception
                    If absoluteUri.LocalPath.EndsWith(".config", StringComparison.OrdinalIgnoreCase) OrElse IsBlackListFile(absoluteUri.LocalPath) Then
                        Throw New Exception("Access attempted to invalid file")
                    End If
                End If

                ' an http request to port 443 is sent over https
                If absoluteUri.Scheme.Equals(Uri.UriSchemeHttp, StringComparison.CurrentCultureIgnoreCase) AndAlso absoluteUri.Port = 443 Then
                    ' An http URI on port 443 is switched to https, keeping port 443.
                    absoluteUri = (New UriBuilder(absoluteUri) With {.Scheme = Uri.UriSchemeHttps, .Port = 443}).Uri
                End If

                Return MyBase.GetEntity(absoluteUri, role, ofObjectToReturn)
            Catch ex As Exception
                ' Any failure, including the refusal above, is returned as a small
                ' EkXmlGetEntityException document instead of being thrown. A failing document()
                ' call therefore yields that element and the transform continues.
                Return CreateGetEntityExceptionObject(ex, absoluteUri)
            End Try
        End Function
    End Class

    ''' <summary>
    ''' Carries line, position, and the XML and XSLT text for error reporting. The message joins the
    ''' caller's text and the wrapped exception's message with an HTML &lt;hr /&gt;. Only the
    ''' wrapped exception's InnerException is chained, not the exception itself.
    ''' </summary>
    Private Class EkXmlException
        Inherits System.Xml.XmlException

        Public Sub New(ByVal ex As Exception, ByVal Message As String, _
            ByVal LineNumber As Integer, ByVal LinePosition As Integer, _
            ByVal XmlDoc As String, ByVal XsltDoc As String)
            MyBase.New(XmlExceptionShortMessage(ex, Message), ex.InnerException, LineNumber, LinePosition)
            Data.Item("XML") = XmlDoc
            Data.Item("XSLT") = XsltDoc
        End Sub

        Private Shared Function XmlExceptionShortMessage(ByVal ex As Exception, ByVal Message As String) As String
            Dim sb As StringBuilder = New StringBuilder
            Dim exMsg As String = ex.Message

            ' The message is cut at "See InnerException" because the inner message is appended
            ' right after it.
            Dim start As Integer = exMsg.IndexOf("See InnerException")
            If start >= 0 Then
                exMsg = exMsg.Substring(0, start)
            End If


            If Len(Message) > 0 Then
                sb.Append(Message)
                sb.Append("<hr />")
            End If
            sb.Append(exMsg)
            If Not IsNothing(ex.InnerException) Then
                sb.Append(ex.InnerException.Message)
            End If

            Return sb.ToString()
        End Function
    End Class    '//End Class XmlException

    ''' <summary>
    ''' Class overrides of System.Xml.XmlTextWriter to prevent prepending <?xml?> string to serialized XML.
    ''' </summary>
    Private Class EkXmlTextWriter
        Inherits XmlTextWriter

        Sub New(ByVal sb As StringBuilder)
            MyBase.New(New System.IO.StringWriter(sb))
        End Sub

        Sub New(ByVal w As TextWriter)
            MyBase.New(w)
        End Sub

        ''' <summary>
        ''' Both overloads write nothing, so no &lt;?xml ...?&gt; declaration is emitted.
        ''' </summary>
        Public Overrides Sub WriteStartDocument()

        End Sub

        Public Overrides Sub WriteStartDocument(ByVal standalone As Boolean)

        End Sub

    End Class    '//End Class EkXmlTextWriter

    ''' <summary>
    ''' Class overrides of the StringWriter to write self-closing XHTML tags.
    ''' </summary>
    Private Class EkXhtmlStringWriter
        Inherits StringWriter

        Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Only a single Write of exactly "&gt;&lt;/tag&gt;" for a listed lower-case void element
        ''' becomes " /&gt;".
        ''' </summary>
        Public Overrides Sub Write(ByVal value As String)
            Dim bComplete As Boolean = False

            Select Case value
                Case "></area>"
                    bComplete = True
                Case "></base>"
                    bComplete = True
                Case "></basefont>"
                    bComplete = True
                Case "></bgsound>"
                    bComplete = True
                Case "></br>"
                    bComplete = True
                Case "></col>"
                    bComplete = True
                Case "></frame>"
                    bComplete = True
                Case "></hr>"
                    bComplete = True
                Case "></img>"
                    bComplete = True
                Case "></input>"
                    bComplete = True
                Case "></isindex>"
                    bComplete = True
                Case "></keygen>"
                    bComplete = True
                Case "></link>"
                    bComplete = True
                Case "></meta>"
                    bComplete = True
                Case "></param>"
                    bComplete = True
            End Select

            If bComplete Then MyBase.Write(" />") Else MyBase.Write(value)

        End Sub
    End Class    '//End Class EkXhtmlStringWriter

    ''' <summary>
    ''' Class overrides of EkXmlTextWriter to write self-closing XHTML tags.
    ''' </summary>
    Private Class EkXhtmlTextWriter
        Inherits EkXmlTextWriter

        Private m_strTagName As String = ""
        Private m_strNamespace As String = ""

        Sub New(ByVal w As TextWriter)
            MyBase.New(w)
        End Sub

        ''' <summary>
        ''' Only the most recently started element is tracked. That is enough because
        ''' XmlTextWriter.WriteEndElement self-closes only an element with no content, and that
        ''' element is always the last one started. Elements in any other namespace keep the default
        ''' behaviour and self-close when empty.
        ''' </summary>
        Public Overrides Sub WriteEndElement()
            Dim bComplete As Boolean = True

            If m_strNamespace = "" OrElse (m_strNamespace.Contains("www.w3.org") AndAlso m_strNamespace.Contains("xhtml")) Then

                Select Case m_strTagName
                    Case "area"
                        bComplete = True
                    Case "base"
                        bComplete = True
                    Case "basefont"
                        bComplete = True
                    Case "bgsound"
                        bComplete = True
                    Case "br"
                        bComplete = True
                    Case "col"
                        bComplete = True
                    Case "frame"
                        bComplete = True
                    Case "hr"
                        bComplete = True
                    Case "img"
                        bComplete = True
                    Case "input"
                        bComplete = True
                    Case "isindex"
                        bComplete = True
                    Case "keygen"
                        bComplete = True
                    Case "link"
                        bComplete = True
                    Case "meta"
                        bComplete = True
                    Case "param"
                        bComplete = True
                    Case Else
                        bComplete = False
                End Select
            End If

            If bComplete Then MyBase.WriteEndElement() Else MyBase.WriteFullEndElement()
        End Sub

        Public Overrides Sub WriteStartElement(ByVal prefix As String, ByVal localName As String, ByVal ns As String)
            m_strTagName = localName.ToLower
            m_strNamespace = ns
            MyBase.WriteStartElement(prefix, localName, ns)
        End Sub

    End Class    '//End Class EkXhtmlTextWriter

    ''' <summary>
    ''' Custom formatter for integers in radix 2 to 36, with digits 0-9 then A-Z. When a format
    ''' string is given, it is the radix.
    ''' </summary>
    Private Class RadixFormatter
        Implements ICustomFormatter
        Implements IFormatProvider

        Private Shared rDigits() As Char = New Char() _
            {"0"c, "1"c, "2"c, "3"c, "4"c, "5"c, "6"c, "7"c, "8"c, "9"c, _
             "A"c, "B"c, "C"c, "D"c, "E"c, "F"c, "G"c, "H"c, "I"c, "J"c, _
             "K"c, "L"c, "M"c, "N"c, "O"c, "P"c, "Q"c, "R"c, "S"c, "T"c, _
             "U"c, "V"c, "W"c, "X"c, "Y"c, "Z"c}
        Private m_Radix As Long = 10L

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal Radix As Long)
            MyBase.New()
            If Radix < 2 OrElse Radix > 36 Then
                Throw New ArgumentException(String.Format("The radix ""{0}"" is not in the range 2..36.", Radix.ToString))
            End If
            m_Radix = Radix
        End Sub

        Public Function GetFormat(ByVal argType As System.Type) As Object Implements System.IFormatProvider.GetFormat
            If argType Is GetType(ICustomFormatter) Then
                Return Me
            End If
            Return Nothing
        End Function

        Public Function Format(ByVal formatString As String, ByVal argToBeFormatted As Object, ByVal provider As System.IFormatProvider) As String Implements System.ICustomFormatter.Format
            ' Without a format string an IFormattable argument gets its standard formatting;
            ' m_Radix applies only to arguments that are not IFormattable.
            If formatString Is Nothing AndAlso TypeOf argToBeFormatted Is IFormattable Then
                Return DirectCast(argToBeFormatted, IFormattable).ToString(formatString, provider)
            End If
            Dim Radix As Long
            Dim i As Integer
            Dim x As Long
            Dim x2 As Long
            Dim FormattedOutput(63) As Char
            If formatString Is Nothing Then
                Radix = m_Radix
            Else
                Try
                    Radix = Convert.ToInt64(formatString)
                Catch ex As Exception
                    Throw New ArgumentException(String.Format("The radix ""{0}"" is invalid.", formatString), ex)
                End Try
            End If

            If Radix < 2 OrElse Radix > 36 Then
                Throw New ArgumentException(String.Format("The radix ""{0}"" is not in the range 2..36.", formatString))
            End If

            Try
                x = CType(argToBeFormatted, Long)
            Catch ex As Exception
                Throw New ArgumentException(String.Format("The argument ""{0}"" cannot be converted to an integer value.", argToBeFormatted), ex)
            End Try
            x2 = Math.Abs(x)
            i = 0
            ' Digits fill the 64-character buffer from the end, so the 63 binary digits of
            ' Long.MaxValue plus a sign fit exactly. In radix 36, 35 gives "Z", 36 gives "10" and
            ' -37 gives "-11"; a format string of "16" turns 255 into "FF".
            Do
                If x2 = 0 Then Exit Do
                FormattedOutput((FormattedOutput.Length - i) - 1) = rDigits(CInt(x2 Mod Radix))
                x2 = x2 \ Radix
                i += 1
            Loop While i <= 64

            If x < 0 Then
                FormattedOutput((FormattedOutput.Length - i) - 1) = "-"c
                i += 1
            End If
            Return New String(FormattedOutput, FormattedOutput.Length - i, i)
        End Function
    End Class

#End Region
#End Region
End Class 'EkXml
