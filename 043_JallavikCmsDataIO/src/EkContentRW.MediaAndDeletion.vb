' Builds player markup for multimedia assets and removes content items together with the records
' that depend on them. CreateMediaXML asks GetSupportedPlayer which players are configured for the
' asset's MIME type. Both methods read the request's multimedia settings through
' ReadMediaSettings, and CreateMediaXML wraps one MediaPlayer element per player inside a root
' element. DeleteContent leads the deletion side. It stops first when a master layout still has
' dependents, then runs DeleteApprovalStatus and many other cleanup methods in a fixed order.
' After that it removes the content row, tags, subscriptions and ratings, and writes a history
' entry. getApproversList, MakeCopyDMSAsset and DeletePageAssociations are standalone reads,
' copies or deletes, and all database work uses the connection string and content language held in
' m_RequestInfo.
Imports System.Text
Imports System.Xml
Imports System.Data.SqlClient
Imports Jallavik.Cms.Common

Partial Public Class EkContentRW
    Inherits EkModuleRW

    ''' <summary>
    ''' Returns a root-wrapped string of MediaPlayer elements, one per configured player.
    ''' checkInPath overrides where the flash header is read from. AssetHtml, when given, is
    ''' existing flash markup that is rewritten for this asset instead of being generated.
    ''' </summary>
    Public Function CreateMediaXML(ByVal assetData As AssetData, ByVal FolderID As Long, Optional ByVal checkInPath As String = "", Optional ByVal AssetHtml As String = "") As String
        Dim playerList As New Hashtable
        Dim result As New StringBuilder
        Dim player As String = ""
        ' Normalizes the extension to start with a dot, so mp4 becomes .mp4. The asset path and
        ' the real player type checks below both rely on the leading dot.
        If assetData.FileExtension.IndexOf(".") < 0 Then
            assetData.FileExtension = "." & assetData.FileExtension
        End If

        ' Builds the asset URL from the asset root, the folder chain with commas turned into
        ' slashes, and the id plus extension. For example, if the chain came back as 0,12,45 for
        ' asset 987 with .mp4, the path would end in 0/12/45/987.mp4.
        Dim assetPath = m_RequestInfo.AssetPath & Me.GetFolderParentFolderIdRecursive(FolderID).Replace(",", "/") & "/" & assetData.Id & assetData.FileExtension

        Dim strObjectId As String = assetData.Id
        Dim strCodebase As String = ""
        ' Keys are the configured player names plus a default entry. An empty table means nothing
        ' is emitted at all.
        playerList = Me.GetSupportedPlayer(assetData.MimeType)
        Dim wmObject As String = "<MediaPlayer player=""windowsmedia"" "
        Dim quicktimeObject As String = "<MediaPlayer player=""quicktime"" "
        Dim realplayerObject As String = "<MediaPlayer player=""realplayer"" "
        Dim flashObject As String = "<MediaPlayer player=""flash"" "

        ' A Nothing or empty player table leaves result untouched, so the method returns an empty
        ' string rather than an empty root element.
        If (Not (playerList) Is Nothing AndAlso playerList.Count > 0) Then
            result.Append("<root>")
            ' At most one of the four opening tags gets default="true", chosen by a
            ' case-insensitive match against the default entry. If the default names a player
            ' outside these four, none is marked.
            wmObject = CType(IIf(playerList("default").ToString.ToLowerInvariant() = "windowsmedia", wmObject & "default=""true""", wmObject), String)
            quicktimeObject = CType(IIf(playerList("default").ToString.ToLowerInvariant() = "quicktime", quicktimeObject & "default=""true""", quicktimeObject), String)
            realplayerObject = CType(IIf(playerList("default").ToString.ToLowerInvariant() = "realplayer", realplayerObject & "default=""true""", realplayerObject), String)
            flashObject = CType(IIf(playerList("default").ToString.ToLowerInvariant() = "flash", flashObject & "default=""true""", flashObject), String)
            wmObject = wmObject & ">"
            quicktimeObject = quicktimeObject & ">"
            realplayerObject = realplayerObject & ">"
            flashObject = flashObject & ">"
            ' Keys are lowercased here because GetSupportedPlayer stores them trimmed but with
            ' their configured casing. The default key matches no branch and is skipped. Hashtable
            ' enumeration order is not the configured order, so players may be emitted in any
            ' order.
            For Each player In playerList.Keys
                player = player.Trim.ToLowerInvariant()
                If player = "windowsmedia" Then
                    result.Append(wmObject)
                    ' The windows media block nests the plugin object and embed inside an HTML5
                    ' video element, so the same assetPath is written to the source, the URL param
                    ' and the embed url.
                    result.Append("<video style=""width:100px;height:100px"" controls=""controls"" autoplay=""autoplay"">" + vbNewLine)
                    result.Append("<source src=""" & assetPath & """/>" + vbNewLine)
                    ' The class id comes from the WindowsMedia-CLSID setting, falling back to the
                    ' built-in value when that setting is absent.
                    result.Append("<object width=""100px"" height=""100px"" name=""" & strObjectId & """ id=""" & strObjectId & "_windowsmedia"" classid=""CLSID:" & Me.ReadMediaSettings(Me.m_RequestInfo.MultimediaSettings, "WindowsMedia-CLSID", "6BF52A52-394A-11d3-B153-00C04F79FAA6") & """ ")
                    ' A codebase attribute is written only when the setting exists and is
                    ' non-empty. The variable is then cleared so it starts blank for the next
                    ' player.
                    strCodebase = Me.ReadMediaSettings(Me.m_RequestInfo.MultimediaSettings, "WindowsMedia-Codebase", "")
                    If strCodebase <> "" Then
                        result.Append(" codebase=""" & strCodebase & """ ")
                        strCodebase = ""
                    End If
                    result.Append(">" + vbNewLine)
                    result.Append("    <param name=""AutoStart"" value=""True"" />" + vbNewLine)
                    result.Append("    <param name=""uiMode"" value=""none"" />" + vbNewLine)
                    result.Append("    <param name=""URL"" value=""" & assetPath & """ />" + vbNewLine)
                    result.Append("    <param name=""playCount"" value=""1"" />" + vbNewLine)
                    result.Append("    <param name=""ContextMenu"" value=""true"" />" + vbNewLine)
                    result.Append("    <param name=""fullscreen"" value=""false"" />" + vbNewLine)
                    result.Append("    <param name=""enabled"" value=""true"" />" + vbNewLine)
                    result.Append("    <param name=""stretchToFit"" value=""false"" />" + vbNewLine)
                    result.Append("    <param name=""windowlessVideo"" value=""-1"" />" + vbNewLine)
                    result.Append("    <param name=""uimode"" value=""none"" />" + vbNewLine)
                    result.Append("    <param name=""wmode"" value=""transparent"" />" + vbNewLine)
                    ' The embed repeats the object's params as attributes and carries the
                    ' _windowsmedia name, while the object's own name is the bare asset id.
                    result.Append("    <embed width=""100px"" height=""100px"" name=""" & strObjectId & "_windowsmedia"" type=""application/x-mplayer2"" " + vbNewLine)
                    result.Append("    pluginspage = ""http://www.microsoft.com/windows/windowsmedia/download/"" " + vbNewLine)
                    result.Append("    url = """ & assetPath & """ ")
                    result.Append("    uimode=""none"" ")
                    result.Append("    wmode=""transparent"" ")
                    result.Append("    windowlessVideo=""-1"" playCount=""1"" ContextMenu=""true"" fullscreen=""false"" enabled=""true"" sendplaystatechangeevents=""false"" ")
                    result.Append("    autostart=""true"" />" + vbNewLine)
                    result.Append("</object>" + vbNewLine)
                    result.Append("</video>" + vbNewLine)
                    result.Append("</MediaPlayer>" + vbNewLine)
                ElseIf player = "quicktime" Then
                    result.Append(quicktimeObject)
                    result.Append("<video style=""width:100px;height:100px"" controls=""controls"" autoplay=""autoplay"">" + vbNewLine)
                    result.Append("<source src=""" & assetPath & """/>" + vbNewLine)
                    ' QuickTime follows the windows media pattern with its own setting keys and
                    ' fallback class id. Here both name and id carry the _quicktime suffix.
                    result.Append("<object width=""100px"" height=""100px"" name=""" & strObjectId & "_quicktime"" id=""" & strObjectId & "_quicktime"" classid=""clsid:" & Me.ReadMediaSettings(Me.m_RequestInfo.MultimediaSettings, "Quicktime-CLSID", "02BF25D5-8C17-4B23-BC80-D3488ABDDC6B") & """ ")
                    strCodebase = Me.ReadMediaSettings(Me.m_RequestInfo.MultimediaSettings, "Quicktime-Codebase", "")
                    If strCodebase <> "" Then
                        result.Append(" codebase=""" & strCodebase & """ ")
                        strCodebase = ""
                    End If
                    result.Append(">" + vbNewLine)
                    result.Append("<param name=""src"" value=""" & assetPath & """/>" + vbNewLine)
                    result.Append("<param name=""autoplay"" value=""true"" />" + vbNewLine)
                    result.Append("<param name=""controller"" value=""true"" />" + vbNewLine)
                    result.Append("<embed width=""100px"" height=""100px"" name=""" & strObjectId & "_quicktime"" pluginspage=""http://www.apple.com/quicktime/download/"" src=""" & assetPath & """ " + vbNewLine)
                    result.Append("autoplay=""true"" controller=""true"" />" + vbNewLine)
                    result.Append("</object>" + vbNewLine)
                    result.Append("</video>" + vbNewLine)
                    result.Append("</MediaPlayer>" + vbNewLine)
                ElseIf player = "realplayer" Then
                    result.Append(realplayerObject)
                    ' Real player has no video wrapper, only an object and an embed, each typed
                    ' from the extension below.
                    result.Append("<object width=""100px"" height=""100px"" name=""" & strObjectId & """ id=""" & strObjectId & "_realplayer"" classid=""clsid:" & Me.ReadMediaSettings(Me.m_RequestInfo.MultimediaSettings, "Realplayer-CLSID", "CFCDAA03-8BE4-11cf-B84B-0020AFBBCCFA") & """ ")
                    strCodebase = Me.ReadMediaSettings(Me.m_RequestInfo.MultimediaSettings, "Realplayer-Codebase", "")
                    If strCodebase <> "" Then
                        result.Append(" codebase=""" & strCodebase & """ ")
                        strCodebase = ""
                    End If
                    ' Picks the MIME type from the extension. .rv gives the realvideo type, .rm
                    ' and .rpm give the plugin audio type, and anything else gives plain
                    ' realaudio. The same choice is repeated for the embed so both tags agree.
                    result.Append(" type=""")
                    If (assetData.FileExtension.ToLowerInvariant = ".rv") Then
                        result.Append("video/vnd.rn-realvideo")
                    ElseIf (assetData.FileExtension.ToLowerInvariant = ".rm") Then
                        result.Append("audio/x-pn-realaudio-plugin")
                    ElseIf (assetData.FileExtension.ToLowerInvariant = ".rpm") Then
                        result.Append("audio/x-pn-realaudio-plugin")
                    Else
                        result.Append("audio/x-pn-realaudio")
                    End If
                    result.Append("""")
                    result.Append(">" + vbNewLine)
                    result.Append("<param name=""src"" value=""" & assetPath & """ />" + vbNewLine)
                    result.Append("<param name=""autostart"" value=""true"" />" + vbNewLine)
                    result.Append("<param name=""controls"" value=""all"" />" + vbNewLine)
                    result.Append("<embed width=""100px"" height=""100px"" name=""" & strObjectId & "_realplayer"" type=""")
                    If (assetData.FileExtension.ToLowerInvariant = ".rv") Then
                        result.Append("video/vnd.rn-realvideo")
                    ElseIf (assetData.FileExtension.ToLowerInvariant = ".rm") Then
                        result.Append("audio/x-pn-realaudio-plugin")
                    ElseIf (assetData.FileExtension.ToLowerInvariant = ".rpm") Then
                        result.Append("audio/x-pn-realaudio-plugin")
                    Else
                        result.Append("audio/x-pn-realaudio")
                    End If
                    result.Append(""" src=""" & assetPath & """ controls=""all"" nojava=""true"" autostart=""true"" />" + vbNewLine)
                    result.Append("</object>" + vbNewLine)
                    result.Append("</MediaPlayer>" + vbNewLine)
                ElseIf player = "flash" Then
                    Dim flashWidth As String = ""
                    Dim flashHeight As String = ""
                    ' Without supplied markup, the flash block is generated from the movie's own
                    ' header dimensions. With markup, the existing fragment is rewritten instead.
                    If AssetHtml Is String.Empty Then
                        ' Maps the asset URL to a disk path by swapping the site path for the
                        ' physical site path and turning slashes into backslashes. A non-empty
                        ' checkInPath replaces this path entirely.
                        Dim physicalPath As String = assetPath.Replace(m_RequestInfo.SitePath, m_RequestInfo.PhysicalSitePath).Replace("/", "\")
                        If checkInPath <> "" Then physicalPath = checkInPath
                        Dim flashAttributes As New FlashHeader(physicalPath)
                        flashWidth = flashAttributes.Width
                        flashHeight = flashAttributes.Height

                        ' Missing dimensions, or numeric ones below 1, fall back to 100. A header
                        ' reporting width 0 therefore yields a 100px-wide object, while
                        ' non-numeric values pass through unchanged.
                        If flashWidth = "" Then flashWidth = "100"
                        If flashHeight = "" Then flashHeight = "100"

                        If (EkFunctions.IsNumeric(flashWidth) AndAlso Convert.ToDouble(flashWidth) < 1) Then
                            flashWidth = "100"
                        End If
                        If (EkFunctions.IsNumeric(flashHeight) AndAlso Convert.ToDouble(flashHeight) < 1) Then
                            flashHeight = "100"
                        End If
                        result.Append(flashObject)
                        ' The flash object gets the _flash id but the bare asset id as its name,
                        ' as the windows media and real player objects do.
                        result.Append("<object name=""" & strObjectId & """ id=""" & strObjectId & "_flash"" classid=""clsid:" & Me.ReadMediaSettings(Me.m_RequestInfo.MultimediaSettings, "Flash-CLSID", "D27CDB6E-AE6D-11cf-96B8-444553540000") & """ ")

                        strCodebase = Me.ReadMediaSettings(Me.m_RequestInfo.MultimediaSettings, "Flash-Codebase", "")
                        If strCodebase <> "" Then
                            result.Append(" codebase=""" & strCodebase & """ ")
                            strCodebase = ""
                        End If
                        ' Width and height close the object's opening tag after the optional
                        ' codebase, and are repeated on the embed.
                        result.Append("            width=""" & flashWidth & "px"" height=""" & flashHeight & "px"" >" + vbNewLine)
                        result.Append("            <param name=""movie"" value=""" & assetPath & """ />" + vbNewLine)
                        result.Append("            <param name=""quality"" value=""high"" />" + vbNewLine)
                        result.Append("            <param name=""wmode"" value=""Transparent"" />" + vbNewLine)
                        result.Append("            <embed width=""" & flashWidth & "px"" height=""" & flashHeight & "px"" src=""" & assetPath & """ " + vbNewLine)
                        result.Append("                name=""" & strObjectId & "_flash"" quality=""high"" type=""application/x-shockwave-flash"" " + vbNewLine)
                        result.Append("                pluginspace=""http://www.macromedia.com/go/getflashplayer""></embed>" + vbNewLine)
                        result.Append("        </object>" + vbNewLine)
                        result.Append("</MediaPlayer>" + vbNewLine)
                    Else
                        Dim objXmlDoc As New XmlDocument
                        ' Everything after the last closing root tag is cut off and the tag
                        ' re-added, so the fragment parses as one document. The markup must
                        ' contain a closing root tag, because LastIndexOf returning -1 would make
                        ' Substring throw.
                        objXmlDoc.LoadXml(AssetHtml.Substring(0, AssetHtml.LastIndexOf("</root>")) & "</root>")
                        If Not objXmlDoc Is Nothing Then
                            ' Only the first div is touched, and its id becomes the asset id plus
                            ' _Pane, the same id the placeholder pane below uses. Each block here
                            ' reads item zero of its list, so the fragment is expected to contain
                            ' at least one div, object, param and embed.
                            Dim divNodes As XmlNodeList = objXmlDoc.GetElementsByTagName("div")
                            If Not divNodes Is Nothing Then
                                Dim attColl As XmlAttributeCollection = divNodes(0).Attributes
                                For loopIndex As Integer = 0 To attColl.Count - 1 Step 1
                                    Dim attName As String = attColl(loopIndex).Name
                                    Select Case attName
                                        Case "id"
                                            attColl.Item(loopIndex).Value = strObjectId & "_Pane"
                                    End Select
                                Next
                            End If

                            Dim objectNodes As XmlNodeList = objXmlDoc.GetElementsByTagName("object")
                            If Not objectNodes Is Nothing Then
                                ' The first object's id and name are both set to the _flash id,
                                ' matching the id the generated branch writes.
                                Dim attColl As XmlAttributeCollection = objectNodes(0).Attributes
                                For loopIndex As Integer = 0 To attColl.Count - 1 Step 1
                                    Dim attName As String = attColl(loopIndex).Name
                                    Select Case attName
                                        Case "id"
                                            attColl.Item(loopIndex).Value = strObjectId & "_flash"
                                        Case "name"
                                            attColl.Item(loopIndex).Value = strObjectId & "_flash"
                                        Case Else
                                    End Select
                                Next
                            End If

                            Dim paramNodes As XmlNodeList = objXmlDoc.GetElementsByTagName("param")
                            If Not paramNodes Is Nothing Then
                                ' Only the first param's value is replaced with the asset path. In
                                ' the generated branch, that first param is the movie.
                                Dim attColl As XmlAttributeCollection = paramNodes(0).Attributes
                                For loopIndex As Integer = 0 To attColl.Count - 1 Step 1
                                    Dim attName As String = attColl(loopIndex).Name
                                    Select Case attName
                                        Case "value"
                                            attColl.Item(loopIndex).Value = assetPath
                                        Case Else
                                    End Select
                                Next
                            End If

                            Dim embedNodes As XmlNodeList = objXmlDoc.GetElementsByTagName("embed")
                            If Not embedNodes Is Nothing Then
                                ' The first embed gets the asset path as src and the _flash id as
                                ' both id and name.
                                Dim attColl As XmlAttributeCollection = embedNodes(0).Attributes
                                For loopIndex As Integer = 0 To attColl.Count - 1 Step 1
                                    Dim attName As String = attColl(loopIndex).Name
                                    Select Case attName
                                        Case "src"
                                            attColl.Item(loopIndex).Value = assetPath
                                        Case "id"
                                            attColl.Item(loopIndex).Value = strObjectId & "_flash"
                                        Case "name"
                                            attColl.Item(loopIndex).Value = strObjectId & "_flash"
                                        Case Else
                                    End Select
                                Next
                            End If
                            ' The wrapper root is stripped so the rewritten fragment sits directly
                            ' inside the outer root being built.
                            result.Append(objXmlDoc.InnerXml.Replace("<root>", "").Replace("</root>", ""))
                        End If
                    End If
                End If
            Next
            ' The placeholder pane is added only for generated markup when the table has more than
            ' one entry. Because the default entry counts too, a single configured player already
            ' gives a count of 2.
            If playerList.Count > 1 AndAlso AssetHtml Is String.Empty Then
                'insert place holder
                result.Append("<MediaPlayer player=""MediaPlaceholder""><div id=""" & strObjectId & "_Pane"" style=""width:100px;height:100px"" class=""MediaPlayerArea""></div></MediaPlayer>")
            End If
            result.Append("</root>")
        End If
        Return result.ToString
    End Function

    ''' <summary>
    ''' Reads the comma-separated player list stored under the MIME type and returns a table keyed
    ''' and valued by each trimmed name, plus a default entry. The default comes from the
    ''' MimeType-default setting as written, or else the lowercased first listed player. For
    ''' example, a list of "Flash, QuickTime" with no default setting yields Flash, QuickTime and
    ''' default=flash.
    ''' </summary>
    Public Function GetSupportedPlayer(ByVal MimeType As String) As Hashtable
        Dim result As New Hashtable
        Dim players As String = ""
        Dim defaultPlayer As String = ""
        Dim firstPlayer As String = ""
        Dim loopIndex As Int32
        Dim playerSplitList As String()
        Dim nv As Specialized.NameValueCollection = Nothing
        Try
            nv = Me.m_RequestInfo.MultimediaSettings
            ' Missing settings, or a missing or empty player list, both yield an empty table.
            If nv Is Nothing Then
                Return result
            End If
            ' The MIME type itself is the setting key, so each type needs its own entry.
            players = Me.ReadMediaSettings(nv, MimeType, "")
            If players = "" Then
                Return New Hashtable
            End If
            defaultPlayer = Me.ReadMediaSettings(nv, MimeType & "-default", "")
            playerSplitList = players.Split(","c)
            For loopIndex = 0 To playerSplitList.Length - 1 Step 1
                If loopIndex = 0 Then firstPlayer = playerSplitList.GetValue(loopIndex).ToString.Trim
                ' Hashtable.Add throws on a repeated key. A name listed twice, or a player
                ' literally named default, lands in the catch, and the whole result becomes empty.
                result.Add(playerSplitList.GetValue(loopIndex).ToString.Trim, playerSplitList.GetValue(loopIndex).ToString.Trim)
            Next
            If defaultPlayer <> "" Then
                result.Add("default", defaultPlayer)
            Else : result.Add("default", firstPlayer.ToLowerInvariant)
            End If
        Catch ex As Exception
            ' Any failure discards the partially built table rather than returning some of its
            ' entries.
            result = New Hashtable
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Returns the named setting, or defaultValue when the collection is Nothing or the key is
    ''' absent. An absent key makes the indexer return Nothing, and ToString on it raises the
    ''' NullReferenceException caught below. A key present with an empty value returns the empty
    ''' string, not the default.
    ''' </summary>
    Public Function ReadMediaSettings(ByVal nameValueCollection As Specialized.NameValueCollection, ByVal name As String, ByVal defaultValue As String) As String
        Dim result As String = ""
        Try
            If nameValueCollection Is Nothing Then
                Return defaultValue
            End If
            result = nameValueCollection(name).ToString
        Catch e As NullReferenceException
            result = defaultValue
        Catch e As InvalidOperationException
            result = defaultValue
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Asks the asset management service to copy the single asset with pending status, and hands
    ''' back the copy's id and version through the ByRef arguments. Returns False only when the
    ''' request context is invalid. When the service returns no results, it still returns True and
    ''' leaves both arguments unchanged.
    ''' </summary>
    Public Function MakeCopyDMSAsset(ByRef strAssetID As String, ByRef strAssetVersion As String) As Boolean
        Dim DmsAssetArray(0) As String
        Dim resultofCopy(1) As Jallavik.ASM.AssetConfig.CopyMultipleResult
        If EkFunctions.IsContextValid Then
            Dim dmsClient As New AssetManagement.AssetManagementService
            DmsAssetArray(0) = strAssetID
            If Not (dmsClient Is Nothing) Then
                resultofCopy = dmsClient.CopyMultiple(DmsAssetArray, Jallavik.ASM.AssetConfig.AssetStatus.Pending)
                If Not (resultofCopy.Length = 0) Then
                    ' Only the first result is read, matching the one-element input array.
                    strAssetID = resultofCopy(0).AssetID
                    strAssetVersion = resultofCopy(0).Version
                End If
                Return True
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Returns the approved_ids text recorded for the content. It returns an empty string when the
    ''' language check fails, no row exists, or the column is null.
    ''' </summary>
    Public Function getApproversList(ByVal Id As Long) As String
        Dim retVal As String = ""
        Try
            Dim sSql As String

            If (Not EnsureValidLanguage()) Then
                Return retVal
            End If

            sSql = "SELECT approved_ids FROM approval_status_tbl WHERE content_id=@content_id"
            ' A content language of -1 drops the language filter. Rows for every language are then
            ' read, and the value from the last row returned wins.
            If (Me.m_RequestInfo.ContentLanguage <> -1) Then
                sSql &= " AND content_language=@content_language"
            End If
            Using connection As SqlConnection = New SqlConnection(Me.m_RequestInfo.ConnectionString)
                Using command As SqlCommand = New SqlCommand(sSql, connection)
                    command.CommandType = CommandType.Text
                    command.Parameters.Add("@content_id", SqlDbType.BigInt).Value = Id
                    command.Parameters.Add("@content_language", SqlDbType.Int).Value = Me.m_RequestInfo.ContentLanguage
                    connection.Open()
                    Using reader As SqlDataReader = command.ExecuteReader()
                        While (reader.Read())
                            If (Not IsDBNull(reader("approved_ids"))) Then
                                retVal = reader("approved_ids")
                            Else
                                retVal = ""
                            End If
                        End While
                    End Using
                End Using
            End Using

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return retVal
    End Function

    ''' <summary>
    ''' Deletes the approval status rows for the content, limited to the current language unless
    ''' that language is -1. It returns False both after a successful delete and when the language
    ''' check exits early, which lets DeleteContent's chain carry on to its next step.
    ''' </summary>
    Public Function DeleteApprovalStatus(ByVal Id As Long) As Boolean
        Dim bitReturnValue As Boolean
        Dim sSql As String

        Try

            If (Not EnsureValidLanguage()) Then
                Exit Function
            End If

            sSql = "DELETE FROM approval_status_tbl WHERE content_id = @content_id"
            If (Me.m_RequestInfo.ContentLanguage <> -1) Then
                sSql &= " AND content_language=@content_language"
            End If
            Using connection As SqlConnection = New SqlConnection(Me.m_RequestInfo.ConnectionString)
                Using command As SqlCommand = New SqlCommand(sSql, connection)
                    command.CommandType = CommandType.Text
                    command.Parameters.Add("@content_id", SqlDbType.BigInt).Value = Id
                    command.Parameters.Add("@content_language", SqlDbType.Int).Value = Me.m_RequestInfo.ContentLanguage
                    connection.Open()
                    command.ExecuteNonQuery()
                End Using
            End Using
            bitReturnValue = False

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return bitReturnValue
    End Function

    ''' <summary>
    ''' Removes a content item and everything tied to it in a fixed order, returning False on the
    ''' success path. A master layout with dependents stops the deletion before anything is removed,
    ''' and that exception is rethrown unchanged.
    ''' </summary>
    Public Function DeleteContent(ByVal Id As Long, Optional ByVal bSkipPerformActionLog As Boolean = False) As Boolean
        Dim NVC As New Collection()
        Dim sSql As String
        Dim bitReturnValue As Boolean
        Dim sAssetId As String
        Dim oColl As Collection
        Dim nFolderId As Long
        Dim IsForum As Boolean
        Dim forumObj As DiscussionForum
        Dim topicObj As DiscussionTopic
        Dim contentData As New Collection()

        Try
            If (Not EnsureValidLanguage()) Then
                Exit Function
            End If

            Using connection As SqlConnection = New SqlConnection(Me.m_RequestInfo.ConnectionString)
                ' The master-template procedure runs first and reports through @hasDependency
                ' whether content or folders still use this item as a layout. If they do, the
                ' method throws before any other data is touched.
                Using command As SqlCommand = New SqlCommand("usp_CMS_deleteContentMasterTemplate", connection)
                    command.CommandType = CommandType.StoredProcedure
                    command.Parameters.Add("@content_id", SqlDbType.BigInt).Value = Id
                    command.Parameters.Add("@language_id", SqlDbType.Int).Value = Me.m_RequestInfo.ContentLanguage
                    command.Parameters.Add("@hasDependency", SqlDbType.Bit).Direction = ParameterDirection.Output
                    connection.Open()
                    command.ExecuteNonQuery()

                    If CBool(command.Parameters("@hasDependency").Value) Then
                        Throw New Exception("content or folders depend on this master layout")
                    End If
                End Using
            End Using

            ' The content's details are captured before deletion because the history row written
            ' at the end still needs them once the content is gone.
            contentData = Me.GetContentByID(Id, False, False, True)

            OnBeforeDeleteContent(Id)

            sAssetId = ""
            ' An attached asset, identified by the AssetID entry, is deleted before the content
            ' rows. No AssetID means no asset call.
            oColl = Me.GetAssetInfoByID(Id)
            If Not (oColl Is Nothing) AndAlso oColl.Count > 0 Then
                sAssetId = oColl("AssetID")
            End If
            If Len(sAssetId) > 0 Then
                Me.DeleteAsset(sAssetId)
            End If
            bitReturnValue = Me.DeleteAllFormsByContentID(Id)

            ' Permission and approval cleanup take a keyed collection rather than an id. The
            ' content id therefore goes under ContentID, with an empty FolderID.
            NVC.Add(Id, "ContentID", Nothing, Nothing)  'need collection for later code.
            NVC.Add("", "FolderID", Nothing, Nothing)  'need collection for later code.
            bitReturnValue = Me.DeleteAllItemPermissions(NVC)

            ' Each cleanup below runs only while the previous one returned False, which is what
            ' DeleteApprovalStatus returns after its delete. A True result skips the rest of this
            ' chain and the cms_deletecontent call.
            If Not bitReturnValue Then bitReturnValue = Me.DeleteAllItemApprovals(NVC)
            If Not bitReturnValue Then bitReturnValue = Me.DeleteApprovalStatus(Id)
            If Not bitReturnValue Then bitReturnValue = Me.DeleteEditContent(Id)

            If Not bitReturnValue Then bitReturnValue = Me.DeleteContentMetaDataByID(Id)
            If Not bitReturnValue Then bitReturnValue = Me.DeleteContentItemFromAllCollections(Id)
            If Not bitReturnValue Then bitReturnValue = Me.DeleteMenuItemByItemID(1, Id) ' menu_items_tbl
            If Not bitReturnValue Then Me.ClearRelatedMetadata(10, Id, 0)

            If Not bitReturnValue Then Me.DeleteDistributionRelationship(Id, Me.m_RequestInfo.ContentLanguage)

            IsForum = False
            If Not bitReturnValue Then
                Using connection As SqlConnection = New SqlConnection(Me.m_RequestInfo.ConnectionString)
                    ' cms_deletecontent removes the content itself. Its output parameters report
                    ' the containing folder and whether that folder is a forum.
                    Using command As SqlCommand = New SqlCommand("cms_deletecontent", connection)
                        command.CommandType = CommandType.StoredProcedure
                        command.Parameters.Add("@content_id", SqlDbType.BigInt).Value = Id
                        command.Parameters.Add("@language_id", SqlDbType.Int).Value = Me.m_RequestInfo.ContentLanguage
                        command.Parameters.Add("@folder_id", SqlDbType.BigInt).Direction = ParameterDirection.Output
                        command.Parameters.Add("@isforum", SqlDbType.Bit).Direction = ParameterDirection.Output
                        connection.Open()
                        command.ExecuteNonQuery()
                        nFolderId = CLng(command.Parameters("@folder_id").Value)
                        IsForum = CBool(command.Parameters("@isforum").Value)
                    End Using
                End Using
            End If

            'If it is a forum, update the parent forum's statistics
            If IsForum Then
                ' For forum content, the forum's statistics are refreshed and its last-post fields
                ' are reloaded from the most recent active topic, so they reflect the topics that
                ' remain.
                UpdateForumStats(nFolderId)

                forumObj = New DiscussionForum
                topicObj = New DiscussionTopic
                forumObj = GetForumProperties(nFolderId)

                'Get top active topic
                topicObj = GetActiveTopicsForForum(nFolderId, 1).FirstOrDefault
                ' Only one active topic is requested, and FirstOrDefault yields Nothing when the
                ' forum has none.
                If Not topicObj Is Nothing Then
                    forumObj.LastTopicID = topicObj.Id
                    forumObj.LastMessageID = topicObj.LastMessageID
                    forumObj.LastPosted = topicObj.LastPostedDate
                    forumObj.LastUserID = topicObj.UserId
                    forumObj.LastUsername = topicObj.UserName
                    'Updating the last posted value of parent forum
                    UpdateForum(forumObj, True)
                Else
                    ' With no active topic left, the last-post fields are reset to zero, the
                    ' minimum date and an empty name before saving.
                    forumObj.LastTopicID = 0
                    forumObj.LastMessageID = 0
                    forumObj.LastPosted = DateTime.MinValue
                    forumObj.LastUserID = 0
                    forumObj.LastUsername = String.Empty
                    UpdateForum(forumObj, True)
                End If
            End If

            ' Tags are removed for the content in the current language, with the machine's host
            ' name, passed through GetDbString, as the site address. This step and the ones after
            ' it run regardless of the earlier chain's result.
            sSql = String.Format("exec cms_DeleteObjectTags @languageId={0}, @objectId={1}, @objectType={2}, @siteAddress='{3}'", _
                                 m_RequestInfo.ContentLanguage, Id, 0, EkFunctions.GetDbString(Net.Dns.GetHostName(), -1, False))
            MyBase.ExecSQL(sSql, Nothing)

            ' Deletes subscriptions for current id and language if available. Otherwise subscriptions
            ' for id and default language are deleted.
            If (Me.m_RequestInfo.ContentLanguage <> -1) Then
                ' The catalog entry deletion executed after this branch uses the same language as
                ' the subscription call.
                ObjectFactory.GetCatalogEntry(Me.m_RequestInfo).DeleteSubscription(Id, Me.m_RequestInfo.ContentLanguage, Nothing)
                sSql = String.Format("exec ecom_deleteEntry @entryId={0}, @entryLanguageId={1}", Id, Me.m_RequestInfo.ContentLanguage)
            Else
                ObjectFactory.GetCatalogEntry(Me.m_RequestInfo).DeleteSubscription(Id, Me.m_RequestInfo.DefaultContentLanguage, Nothing)
                sSql = String.Format("exec ecom_deleteEntry @entryId={0}, @entryLanguageId={1}", Id, Me.m_RequestInfo.DefaultContentLanguage)
            End If

            MyBase.ExecSQL(sSql, Nothing)
            Me.ClearRelatedMetadata(4, Id, 0)
            ' Passing the full range from MinValue to MaxValue purges every rating for the
            ' content.
            Me.PurgeContentRatings(Id, DateTime.MinValue, DateTime.MaxValue)

            If (contentData.Contains("ContentStatus")) Then
                contentData.Remove("ContentStatus")
            End If
            ' The captured snapshot is re-marked with status X and logged to history. The old
            ' status is removed first so that Add does not hit a duplicate key.
            contentData.Add("X", "ContentStatus", Nothing, Nothing)
            Me.InsertIntoHistoryTbl(contentData)
            OnAfterDeleteContent(Id)
            Return (False)

        Catch ex As Exception
            ' The dependency error is recognized by its message text, so it reaches the caller as
            ' is. Every other exception goes through EkException.ThrowException.
            If ex.Message = "content or folders depend on this master layout" Then
                Throw ex
            Else
                EkException.ThrowException(ex)
            End If
        Finally
            ' The Finally block only clears local references and does not change the returned
            ' value.
            If Not contentData Is Nothing Then
                contentData = Nothing
            End If

            If Not topicObj Is Nothing Then
                topicObj = Nothing
            End If

            If Not forumObj Is Nothing Then
                forumObj = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Removes page-to-object links for the content in the current language. Unlike the approval
    ''' methods, -1 is matched as a literal language value rather than dropping the filter, and
    ''' exceptions are not caught here.
    ''' </summary>
    Public Sub DeletePageAssociations(ByVal contentId As Long)
        Dim sSql As String

        sSql = "delete from page_to_object " & _
               "where object_id = @object_id " & _
               "and object_language = @object_language"

        Using connection As SqlConnection = New SqlConnection(Me.m_RequestInfo.ConnectionString)
            Using command As SqlCommand = New SqlCommand(sSql, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@object_id", SqlDbType.BigInt).Value = contentId
                command.Parameters.Add("@object_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                connection.Open()
                command.ExecuteNonQuery()
            End Using
        End Using

    End Sub

End Class
