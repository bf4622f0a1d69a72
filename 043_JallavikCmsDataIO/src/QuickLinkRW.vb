' Reads quick link rows from QuickLinkView and turns each into a usable URL, and captures web
' pages as images. GetItem and GetList open their own connections and copy reader columns into
' QuickLinkData. They also copy SitePath, ApplicationPath and HostUrl from the request, and only
' then replace Link with the result of BuildQuicklink, which depends on those values.
' ThumbnailGenerator sets URL, size and target on a nested doScreenShot through public fields.
' Capture saves a file later, when the library raises its result event. CaptureImageAsBase64
' returns a base64 JPEG built through BitmapExtensions.
Imports Jallavik.Cms
Imports Jallavik.Cms.Common
Imports System.Data.SqlClient

Public Class QuickLinkRW

    ' Fields
    Private _RequestInfo As EkRequestInformation

    ' Constants
    Private Const SELECT_SQL = " Select OriginalLink, content_id, content_language" _
        & ", libtype_id,content_type,StatingHostName,ProductionHostName,AliasLink,Link,Private from QuickLinkView"
    ' Methods
    Public Sub New(ByVal requestInfo As EkRequestInformation)
        MyBase.New
        Me._RequestInfo = requestInfo
    End Sub

    ''' <summary>
    ''' Looks up by lib_id. Every row read overwrites the same object, so when several rows match,
    ''' the last one wins. When no row matches, an empty QuickLinkData is returned and
    ''' BuildQuicklink never runs.
    ''' </summary>
    Public Shared Function GetItem(ByVal requestInfo As EkRequestInformation, ByVal libraryId As Long) As QuickLinkData
        Dim x As New QuickLinkData
        Using con As New SqlConnection(requestInfo.ConnectionString)
            con.Open()
            Using cmd As SqlCommand = con.CreateCommand
                Dim sql = " Select OriginalLink, content_id, content_language" _
                    & ", libtype_id,content_type,StatingHostName,ProductionHostName,AliasLink,Link,Private from QuickLinkView where lib_id  = @libraryId"
                cmd.CommandText = sql
                cmd.Parameters.Add("@libraryId", SqlDbType.BigInt).Value = libraryId
                Using reader As SqlDataReader = cmd.ExecuteReader()
                    Do While reader.Read()
                        x.OriginalLink = EkFunctions.ReadDbString(reader.Item(0))
                        x.ContentId = EkFunctions.ReadDbLong(reader.Item(1))
                        ' The language is read as a Long and narrowed with CInt, which throws
                        ' OverflowException for values outside the Integer range.
                        x.ContentLanguage = CInt(EkFunctions.ReadDbLong(reader.Item(2)))
                        ' The stored number is cast straight to CMSContentType without checking
                        ' that it is a defined member.
                        x.ContentType = CType(EkFunctions.ReadDbLong(reader.Item(4)), EkEnumeration.CMSContentType)
                        x.StagingHostName = EkFunctions.ReadDbString(reader.Item(5))
                        x.ProductionHostName = EkFunctions.ReadDbString(reader.Item(6))
                        x.AliasLink = EkFunctions.ReadDbString(reader.Item(7))
                        x.Link = EkFunctions.ReadDbString(reader.Item(8))
                        x.IsPrivate = EkFunctions.ReadDbBool(reader.Item(9))
                        x.SitePath = requestInfo.SitePath
                        x.ApplicationPath = requestInfo.ApplicationPath
                        x.Host = requestInfo.HostUrl
                        ' Link is overwritten with the built URL, so the raw column value is no
                        ' longer available on the returned object.
                        x.Link = BuildQuicklink(x)
                    Loop
                End Using
            End Using
        End Using
        Return x
    End Function
    ''' <summary>
    ''' Returns one fresh QuickLinkData per row, in reader order, for the given content id and
    ''' language, skipping rows whose content_type is 7. When no rows match, the result is an empty
    ''' list rather than Nothing.
    ''' </summary>
    Public Shared Function GetList(ByVal requestInfo As EkRequestInformation, ByVal contentId As Long, ByVal contentlanguage As Integer) As List(Of QuickLinkData)
        Dim links As New List(Of QuickLinkData)
        Using con As New SqlConnection(requestInfo.ConnectionString)
            con.Open()
            Using cmd As SqlCommand = con.CreateCommand
                Dim sql = " Select OriginalLink, content_id, content_language" _
                    & ", libtype_id,content_type,StatingHostName,ProductionHostName,AliasLink,Link,Private from QuickLinkView where content_id  = @contentId " _
                    & " and content_language = @ContentLanguage " _
                    & " and content_type != 7"
                cmd.CommandText = sql
                cmd.Parameters.Add("@contentId", SqlDbType.BigInt).Value = contentId
                cmd.Parameters.Add("@ContentLanguage", SqlDbType.Int).Value = contentlanguage
                Using reader As SqlDataReader = cmd.ExecuteReader()
                    Do While reader.Read()
                        Dim data As New QuickLinkData
                        data.OriginalLink = EkFunctions.ReadDbString(reader.Item(0))
                        data.ContentId = EkFunctions.ReadDbLong(reader.Item(1))
                        data.ContentLanguage = CInt(EkFunctions.ReadDbLong(reader.Item(2)))
                        data.ContentType = CType(EkFunctions.ReadDbLong(reader.Item(4)), EkEnumeration.CMSContentType)
                        data.StagingHostName = EkFunctions.ReadDbString(reader.Item(5))
                        data.ProductionHostName = EkFunctions.ReadDbString(reader.Item(6))
                        data.AliasLink = EkFunctions.ReadDbString(reader.Item(7))
                        data.Link = EkFunctions.ReadDbString(reader.Item(8))
                        data.IsPrivate = EkFunctions.ReadDbBool(reader.Item(9))
                        data.SitePath = requestInfo.SitePath
                        data.ApplicationPath = requestInfo.ApplicationPath
                        data.Host = requestInfo.HostUrl
                        data.Link = BuildQuicklink(data)
                        links.Add(data)
                    Loop
                End Using
            End Using
        End Using

        Return links
    End Function

    ''' <summary>
    ''' A Link that is empty or Nothing yields an application-relative LinkIt.aspx URL. For example,
    ''' ContentId 42 of type Forms gives ApplicationPath &amp;
    ''' "LinkIt.aspx?ItemID=42&amp;LinkIdentifier=ekfrm". Non-asset types, and Multimedia, get the
    ''' site path and are domain-qualified when either host name is set. Other asset links get the
    ''' folder prefix and staging host, unless they already contain window.open or
    ''' downloadasset.aspx.
    ''' </summary>
    Public Shared Function BuildQuicklink(ByVal data As QuickLinkData) As String
        Dim url As String = ""
        'Set quicklink URL
        If data.Link <> "" Then
            'Allow for vanity urls.
            'Asset Profiling
            If EkConstants.IsAssetContentType(CLng(data.ContentType), True) And data.ContentType <> EkEnumeration.CMSContentType.Multimedia Then
                ' The window.open test is case-sensitive, while the downloadasset.aspx test
                ' lowercases Link first.
                If (data.Link.IndexOf("window.open") = -1) AndAlso (data.Link.ToLower.IndexOf("downloadasset.aspx") = -1) Then
                    'we don't need to change the URL if it is an absolute URL already, used Asset Link
                    'window.open("+link.href+",0,\"channelmode,fullscreen\"); file is inside of link tag.
                    If Not data.IsAliased Then
                        If data.IsPrivate Then
                            ' This writes back into data.Link, so calling BuildQuicklink twice on
                            ' the same non-aliased asset adds the prefix twice.
                            data.Link = "privateassets/" & data.Link
                        Else
                            data.Link = "assets/" & data.Link
                        End If
                    End If
                    url = EkFunctions.QualifyForDomainURL(data.Host, data.StagingHostName, data.SitePath, data.Link)
                Else
                    url = data.Link
                End If
                ' For example, a Link of "DownloadAsset.aspx?id=5" skips the prefix and is
                ' returned as ApplicationPath & "DownloadAsset.aspx?id=5".
                If data.Link.ToLower.IndexOf("downloadasset.aspx") > -1 Then
                    url = data.ApplicationPath & url
                End If
            Else
                url = EkFunctions.AppendSitePathToFile(data.Link, data.SitePath)
                If data.StagingHostName <> "" Or data.ProductionHostName <> "" Then
                    ' This replaces the value from the previous line and passes the raw Link with
                    ' SitePath separately, not the site-path URL built above.
                    url = EkFunctions.QualifyForDomainURL(data.Host, data.ProductionHostName, data.SitePath, data.Link)
                End If
            End If
        Else
            url = "LinkIt.aspx?ItemID=" & CStr(data.ContentId)
            If data.ContentType = EkEnumeration.CMSContentType.Forms Then
                url &= "&LinkIdentifier=ekfrm"
            Else
                url &= "&LinkIdentifier=id"
            End If
            url = data.ApplicationPath & url
        End If
        Return url
    End Function
End Class

''' <summary>
''' Generate returns as soon as the asynchronous capture has started, before ResultHandler writes
''' the file.
''' </summary>
Public Class ThumbnailGenerator
    Public Shared Function Generate(ByVal saveTo As String, ByVal url As String, ByVal width As Integer, ByVal height As Integer) As Boolean
        Dim success As Boolean = True

        Dim doScreenShot1 As New doScreenShot
        doScreenShot1.height = height
        doScreenShot1.width = width
        doScreenShot1.url = url
        doScreenShot1.saveTo = saveTo
        doScreenShot1.Capture()

        Return success
    End Function
    Public Shared Function GenerateBase64(ByVal url As String, ByVal width As Integer, ByVal height As Integer) As String
        Dim doScreenShot1 As New doScreenShot
        doScreenShot1.height = height
        doScreenShot1.width = width
        doScreenShot1.url = url
        Return doScreenShot1.CaptureImageAsBase64()
    End Function
    Public Class doScreenShot
        Public saveTo As String
        Public url As String
        Public width As Integer
        Public height As Integer

        ''' <summary>
        ''' WithEvents lets ResultHandler's Handles clause follow whichever instance is assigned
        ''' here. Setting the field to Nothing detaches it again.
        ''' </summary>
        WithEvents obj As WebsitesScreenshot.WebsitesScreenshot
        WithEvents screenshotAPI As WebsitesScreenshot.WebsitesScreenshot

        Public Sub Capture()
            obj = New WebsitesScreenshot.WebsitesScreenshot("YOUR-LICENSE-KEY")

            ' Appending a random query value makes each requested URL differ. For example,
            ' "page.aspx?a=1" becomes "page.aspx?a=1&rand=123". The url field itself is changed,
            ' so a second call on the same object appends again. The seed is the current
            ' millisecond, so only 1000 distinct values are possible.
            If url.Contains("?") Then
                url &= "&rand=" & (New Random(DateTime.UtcNow.Millisecond)).Next().ToString
            Else
                url &= "?rand=" & (New Random(DateTime.UtcNow.Millisecond)).Next().ToString
            End If

            obj.CaptureWebpageAsync(url)
        End Sub

        ''' <summary>
        ''' Width and height are set before the capture runs. The bitmap returned by GetImage is
        ''' disposed by Using after it has been converted to base64 JPEG text.
        ''' </summary>
        Public Function CaptureImageAsBase64() As String
            screenshotAPI = New WebsitesScreenshot.WebsitesScreenshot("YOUR-LICENSE-KEY")
            If url.Contains("?") Then
                url &= "&rand=" & (New Random(DateTime.UtcNow.Millisecond)).Next().ToString
            Else
                url &= "?rand=" & (New Random(DateTime.UtcNow.Millisecond)).Next().ToString
            End If
            screenshotAPI.ImageWidth = width
            screenshotAPI.ImageHeight = height
            screenshotAPI.CaptureWebpage(url)
            screenshotAPI.PreserveAspectRatio = True
            screenshotAPI.ImageFormat = WebsitesScreenshot.WebsitesScreenshot.ImageFormats.JPEG

            Using bmp As System.Drawing.Bitmap = screenshotAPI.GetImage()
                Return BitmapExtensions.ToBase64String(bmp, System.Drawing.Imaging.ImageFormat.Jpeg)
            End Using
        End Function

        ''' <summary>
        ''' The image is saved to saveTo only when the result equals 0. In every case obj is
        ''' released afterwards.
        ''' </summary>
        Public Sub ResultHandler(ByVal pResult As WebsitesScreenshot.WebsitesScreenshot.Result) Handles obj.CaptureResult
            If pResult = 0 Then
                obj.ImageWidth = width
                obj.ImageHeight = height
                obj.ImageFormat = WebsitesScreenshot.WebsitesScreenshot.ImageFormats.JPEG
                Using img As System.Drawing.Bitmap = obj.GetImage()
                    obj.SaveImage(saveTo)
                End Using
            End If
            obj = Nothing
        End Sub
    End Class
End Class

''' <summary>
''' ToArray returns the whole buffer regardless of Position. The base64 text has four characters for
''' every three bytes, padded with "=", so a 10-byte image gives 16 characters.
''' </summary>
Friend Module BitmapExtensions
    Public Function ToBase64String(ByVal bmp As System.Drawing.Bitmap, _
          ByVal imageFormat As System.Drawing.Imaging.ImageFormat) As String
        Dim base64String As String = String.Empty
        Dim memoryStream As New IO.MemoryStream()

        'Save the bitmap to the memory stream.
        bmp.Save(memoryStream, imageFormat)

        'reset the stream position to 0.
        memoryStream.Position = 0

        'read all bytes in the memory stream.
        Dim byteBuffer() As Byte = memoryStream.ToArray()

        'close now that we no longer need it.
        memoryStream.Close()

        'get our base64 string from our byte buffer.
        base64String = Convert.ToBase64String(byteBuffer)

        Return base64String
    End Function
End Module
