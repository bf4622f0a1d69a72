Imports System.Collections.Specialized
Imports System.IO
Imports System.Text
Imports Jallavik.Cms
Imports Xunit

''' <summary>
''' The facades of src/API (Jallavik.Cms.Api). Each facade hands its calls to a
''' helper of 004's main project that it creates once, under the service caller, with its own
''' language, preview and site path copied on every fetch; what of them runs without SQL Server is the
''' date selector's markup, the user form's custom properties read back and the file facade (form
''' uploads and files).
''' </summary>
Public Class ApiFacadeTests

    ''' <summary>A facade that hands out its content helper, as every facade's members fetch it.</summary>
    Private Class ContentFacade
        Inherits API.Common

        Public Function Helper() As ContentAPI
            Return ContentApiInstance
        End Function
    End Class

    <Fact>
    Public Sub AFacadesHelperRunsAsTheServiceCallerWithTheFacadesLanguage()
        ApiSite.NewApi()
        Dim facade As New ContentFacade()
        ' The facade's own user id is captured before the helper is fetched, so the check further
        ' down shows that fetching the helper leaves the facade's user unchanged.
        Dim requestUser As Long = facade.UserId
        facade.ContentLanguage = 1036
        facade.CmsPreview = True

        ' The helper's request information carries the same fixed id as both caller and user, with
        ' unique id 0. Language 1036 and preview come from the facade.
        Dim helper As ContentAPI = facade.Helper()
        Assert.Equal(18611864L, helper.RequestInformationRef.CallerId)
        Assert.Equal(18611864L, helper.RequestInformationRef.UserId)
        Assert.Equal(0L, helper.RequestInformationRef.UniqueId)
        Assert.Equal(1036, helper.ContentLanguage)
        Assert.True(helper.CmsPreview)
        Assert.Equal(requestUser, facade.UserId)

        ' Changing the language after the first fetch shows two things: the second fetch returns
        ' the very same helper instance, and that instance now has 1031. The copy happens on every
        ' fetch, while the user id stays put.
        facade.ContentLanguage = 1031
        Assert.Same(helper, facade.Helper())
        Assert.Equal(1031, helper.ContentLanguage)
        Assert.Equal(18611864L, helper.RequestInformationRef.UserId)
    End Sub

    <Fact>
    Public Sub TheDateSelectorWritesItsFieldsAndSpanAndThePickerOnlyWhenEditable()
        ApiSite.NewApi()
        Dim selector As New API.DateTimeSelector()
        ' The editable output holds the named field with an empty value, a companion "_iso" field,
        ' a span with the given id and a picker call in 'date' mode. The datetime variant uses
        ' 'datetime' mode instead.
        Dim editable As String = selector.DisplayCultureDate(True, "ekStart", "start_date")
        Assert.Contains("name=""start_date"" id=""start_date"" value=""""", editable)
        Assert.Contains("name=""start_date_iso""", editable)
        Assert.Contains("<span class=""dateClass jallavikTextSmall"" id=""ekStart"">", editable)
        Assert.Contains("openDTselector('date',", editable)
        Assert.Contains("openDTselector('datetime',", selector.DisplayCultureDateTime(True, "ekEnd", "end_date"))

        ' Read-only output keeps the span id but has no picker call at all.
        Dim shown As String = selector.DisplayCultureTime(False, "ekAt", "at_time")
        Assert.Contains("id=""ekAt""", shown)
        Assert.DoesNotContain("openDTselector", shown)
    End Sub

    <Fact>
    Public Sub TheUserFacadeReadsThePostedCustomPropertiesAValueAnItem()
        ApiSite.NewApi()
        Dim facade As New API.User.User()
        facade.ContentLanguage = 1036
        ' The list names two properties, and "__7" is posted twice. The expected result is three
        ' entries in posted order: one for "__3", then "__7" with DataID 1 for "1" and DataID 2
        ' for "4".
        Dim form As New NameValueCollection From {{"__ekListOfCustomProperties", "__3,__7"}, {"__3", "Blue"}, {"__3_id", "3"}, {"__3_type", "0"}, {"__7", "1"}, {"__7", "4"}, {"__7_id", "7"}, {"__7_type", "8"}}

        Dim values As Collection = facade.ReadCustomProperties(form)
        Assert.Equal(3, values.Count)
        ' The Language field comes from the facade's ContentLanguage, not from the form, and Id is
        ' compared as a Long.
        Assert.Equal(New Object() {3L, 0, 1036, "Blue", 1}, Fields(values(1)))
        Assert.Equal(New Object() {7L, 8, 1036, "1", 1}, Fields(values(2)))
        Assert.Equal(New Object() {7L, 8, 1036, "4", 2}, Fields(values(3)))
        ' An empty form yields an empty collection rather than an error.
        Assert.Equal(0, facade.ReadCustomProperties(New NameValueCollection()).Count)
    End Sub

    ''' <summary>
    ''' Pulls five keys in a fixed order so an entry can be compared as one array.
    ''' </summary>
    Private Shared Function Fields(ByVal value As Collection) As Object()
        Return New Object() {value("Id"), value("type"), value("Language"), value("value"), value("DataID")}
    End Function

    ''' <summary>
    ''' A multipart body with boundary "XyZ": a plain "title" field, then an "upload" file part
    ''' whose body "file body" is 9 bytes. Each call returns a new array.
    ''' </summary>
    Private Shared Function PostedForm() As Byte()
        Return Encoding.UTF8.GetBytes(
            "--XyZ" & vbCrLf & "Content-Disposition: form-data; name=""title""" & vbCrLf & vbCrLf & "Minutes" & vbCrLf &
            "--XyZ" & vbCrLf & "Content-Disposition: form-data; name=""upload""; filename=""C:\docs\note.txt""" & vbCrLf & "Content-Type: text/plain" & vbCrLf & vbCrLf & "file body" & vbCrLf &
            "--XyZ--" & vbCrLf)
    End Function

    <Fact>
    Public Sub TheFileFacadeReadsThePostedFieldsAndTheUploadedFilesSize()
        ApiSite.NewApi()
        Dim facade As New API.FileIO()
        Dim errorCode As Object = Nothing

        Assert.Equal("Minutes", facade.GetFormFieldValue(PostedForm(), "title", errorCode))
        Assert.Equal(0, CInt(errorCode))
        ' For a file part, the field value is the filename exactly as posted, path included.
        Assert.Equal("C:\docs\note.txt", facade.GetFormFieldValue(PostedForm(), "upload", errorCode))
        Assert.Equal(9, CInt(facade.GetFileSize(PostedForm(), "upload", errorCode)))
        Assert.Equal(0, CInt(errorCode))

        ' A missing field gives Nothing and a nonzero errorCode, and its file size is 0.
        Assert.Null(facade.GetFormFieldValue(PostedForm(), "missing", errorCode))
        Assert.NotEqual(0, CInt(errorCode))
        Assert.Equal(0, CInt(facade.GetFileSize(PostedForm(), "missing", errorCode)))
    End Sub

    <Fact>
    Public Sub TheFileFacadeSavesExactlyTheUploadedBytesUnderTheirName()
        ApiSite.NewApi()
        Dim facade As New API.FileIO()
        ' These are raw bytes appended without any text encoding, so the saved file must match
        ' them byte for byte.
        Dim body As Byte() = {&H89, &H50, &H4E, &H47, &HD, &HA, &H1A, &HA, &H0, &HFF, &HC3, &HA9}
        ' The file part comes before another field, and its non-ASCII filename is UTF-8 encoded.
        Dim posted As Byte() = Encoding.UTF8.GetBytes("--XyZ" & vbCrLf & "Content-Disposition: form-data; name=""upload""; filename=""C:\docs\Größe.png""" & vbCrLf & "Content-Type: image/png" & vbCrLf & vbCrLf).
            Concat(body).Concat(Encoding.UTF8.GetBytes(vbCrLf & "--XyZ" & vbCrLf & "Content-Disposition: form-data; name=""title""" & vbCrLf & vbCrLf & "Minutes" & vbCrLf & "--XyZ--" & vbCrLf)).ToArray()
        ' A unique temporary folder keeps runs apart, and the Finally block deletes it with its
        ' contents.
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "ekfileio-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Try
            Dim errorCode As Object = Nothing
            ' Each call gets its own clone, so the later SaveFile call starts from the same bytes
            ' as this one.
            Dim data As Object = posted.Clone()
            Assert.Equal(body.Length, CInt(facade.GetFileSize(data, "upload", errorCode)))
            data = posted.Clone()
            ' Only the name part of the posted filename is returned and used under the target
            ' folder.
            Assert.Equal("Größe.png", facade.SaveFile(data, "upload", folder, errorCode))
            Assert.Equal(0, CInt(errorCode))
            Assert.Equal(body, File.ReadAllBytes(IO.Path.Combine(folder, "Größe.png")))
        Finally
            Directory.Delete(folder, True)
        End Try
    End Sub

    <Fact>
    Public Sub TheFileFacadeWritesAFileOverAndReadsItBack()
        ApiSite.NewApi()
        Dim facade As New API.FileIO()
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), "ekfileio-" & Guid.NewGuid().ToString("N") & ".txt")
        Try
            ' A second write replaces the first instead of appending to it, and non-ASCII text
            ' reads back unchanged.
            Assert.True(facade.WriteFile(path, "first"))
            Assert.True(facade.WriteFile(path, "größer"))
            Assert.Equal("größer", facade.GetFileContents(path))
        Finally
            File.Delete(path)
        End Try

        ' By now the file has been deleted, so reading returns an empty string and fills errInfo.
        Dim errInfo As String = ""
        Assert.Equal("", facade.GetFileContents(path, errInfo))
        Assert.NotEqual("", errInfo)
    End Sub

End Class
