Imports System.IO
Imports System.Xml
Imports Jallavik.Cms
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Modules
Imports Xunit

''' <summary>
''' The form results that SerializeFormData and CreateHistogramFormDataXml write, from a field
''' list, submissions and histogram rows handed in, and the mail that SubmitFormFieldData makes
''' of a submission to a form handed in, with no notice sent, so no database is reached.
''' </summary>
Public Class FormResultsTests

    Private Shared Function Field(ByVal name As String, ByVal type As String, Optional ByVal datalist As String = Nothing) As FormFieldDefinition
        Dim definition As New FormFieldDefinition()
        definition.FieldName = name
        definition.Datatype = type
        definition.DatalistName = datalist
        Return definition
    End Function

    Private Shared Function Answer(ByVal name As String, ByVal value As String) As FormFieldDataItem
        Dim item As New FormFieldDataItem()
        item.FieldName = name
        item.DataValue = value
        Return item
    End Function

    ''' <summary>A histogram row: the field name, then "value" plus five characters, "," and "hits/total" for each answer.</summary>
    Private Shared Function Histogram(ByVal ParamArray entries() As String) As ArrayList
        Return New ArrayList() From {New ArrayList(entries)}
    End Function

    Private Shared Function Form() As FormData
        Dim data As New FormData()
        data.Title = "Survey"
        data.Description = "Tell us"
        Return data
    End Function

    ''' <summary>A form that mails its answers to the address its author set.</summary>
    Private Shared Function MailForm() As FormData
        Dim data As FormData = Form()
        data.Id = 5
        data.Html = "<p><input name=""Comments"" /></p>"
        data.StoreDataTo = "mail"
        data.MailTo = "owner@example.com"
        data.MailSubject = "Feedback"
        Return data
    End Function

    ''' <summary>
    ''' Submits the answers to the form without sending the notice; the site's field-list
    ''' stylesheet finds no field definitions in the form. Returns the submitted data XML.
    ''' </summary>
    Private Shared Function Submit(ByVal target As FormData, ByVal ParamArray answers() As FormFieldDataItem) As String
        Dim submission As New FormSubmittedData()
        submission.DateSubmitted = New DateTime(2024, 3, 1)
        submission.DataItems = answers
        Dim site As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(site, "ContentDesigner"))
        File.WriteAllText(Path.Combine(site, "ContentDesigner", "DesignToFieldList.xslt"), "<xsl:stylesheet version=""1.0"" xmlns:xsl=""http://www.w3.org/1999/XSL/Transform""><xsl:template match=""/""/></xsl:stylesheet>")
        Dim appPath As String = EkFunctions.PhysicalAppPath
        Dim packet As String = ""
        Try
            EkFunctions.PhysicalAppPath = site & "/"
            Call New EkModule(New EkRequestInformation() With {.ApplicationPath = "/"}).SubmitFormFieldData(target.Id, submission, False, packet, target)
        Finally
            EkFunctions.PhysicalAppPath = appPath
            Directory.Delete(site, True)
        End Try
        Return packet
    End Function

    <Fact>
    Public Sub SubmissionsAreWrittenOneElementAnAnswerWithTheFieldList()
        Dim fields As New FormFieldList()
        fields.Fields = New FormFieldDefinition() {Field("Colors", "choice"), Field("Name", "string")}
        Dim submission As New FormSubmittedData()
        submission.FormDataID = 7
        submission.DateSubmitted = New DateTime(2024, 3, 1)
        submission.DataItems = New FormFieldDataItem() {Answer("Colors", "red,blue"), Answer("Name", "Ann & Bob")}

        Dim xml As New XmlDocument()
        xml.LoadXml(New EkModule(New EkRequestInformation()).SerializeFormData(Form(), New FormSubmittedData() {submission}, fields))

        Assert.Equal("Survey", xml.SelectSingleNode("/Form/Title").InnerText)
        Dim data As XmlNode = xml.SelectSingleNode("/Form/SubmittedData/Data[@form_data_id='7']")
        ' A choice field's answers are split on commas, one element each; other values stay whole.
        Assert.Equal(2, data.SelectNodes("Colors").Count)
        Assert.Equal("blue", data.SelectNodes("Colors")(1).InnerText)
        Assert.Equal("Ann & Bob", data.SelectSingleNode("Name").InnerText)
        Assert.NotNull(xml.SelectSingleNode("/Form/ektdesignpackage_list/fieldlist/field[@name='Colors']"))
    End Sub

    <Fact>
    Public Sub NumberFieldStatisticsListEveryOptionOfItsDatalist()
        Dim fields As New FormFieldList()
        fields.Fields = New FormFieldDefinition() {Field("Rating", "number", "stars"), Field("Other", "number", "other")}
        Dim stars As New FormFieldDatalist()
        stars.Name = "stars"
        Dim one As New FormFieldDatalistItem()
        one.DataValue = "1"
        Dim two As New FormFieldDatalistItem()
        two.DataValue = "2"
        stars.DatalistItems = New FormFieldDatalistItem() {one, two}
        Dim other As New FormFieldDatalist()
        other.Name = "other"
        fields.Datalists = New FormFieldDatalist() {other, stars}

        Dim xml As New XmlDocument()
        xml.LoadXml(New EkModule(New EkRequestInformation()).SerializeFormData(Form(), Nothing, fields, Histogram("rating", "200001,3/10"), Nothing))

        ' The histogram row is matched to the field whatever its case, the field to its own
        ' datalist by name, and an option no one chose is listed with zero counts.
        Dim items As XmlNodeList = xml.SelectNodes("/Form/StatsData/Rating/item")
        Assert.Equal(2, items.Count)
        Assert.Equal("1", items(0).Attributes("value").Value)
        Assert.Equal("0", items(0).Attributes("hitCount").Value)
        Assert.Equal("2", items(1).Attributes("value").Value)
        Assert.Equal("3", items(1).Attributes("hitCount").Value)
        Assert.Equal("10", items(1).Attributes("totalCount").Value)
    End Sub

    <Fact>
    Public Sub PollReportCountsEachAnswerAndTheRespondentsWhoChoseNone()
        Dim poll As New Collection()
        poll.Add(12L, "FormID")
        poll.Add("Favourite", "FormTitle")
        poll.Add("", "FormDescription")
        poll.Add("2024-03-01", "LastEditDate")
        Dim questions As New Hashtable()
        questions("Color") = "Which color?"

        Dim xml As New XmlDocument()
        xml.LoadXml(New EkModule(New EkRequestInformation()).CreateHistogramFormDataXml(poll, 0, Histogram("Color", "Red00001,3/10", "Blue00002,5/10"), questions))

        Dim data As XmlNode = xml.SelectSingleNode("/Form/SubmittedData/Data")
        Assert.Equal("10", data.Attributes("totalCount").Value)
        Dim items As XmlNodeList = data.SelectNodes("Color/item")
        Assert.Equal(3, items.Count)
        Assert.Equal("Red", items(0).Attributes("value").Value)
        Assert.Equal("5", items(1).Attributes("totalCount").Value)
        ' Ten responded and eight chose a color: two chose none.
        Assert.Equal("2", items(2).Attributes("totalCount").Value)
        Assert.Equal("Which color?", xml.SelectSingleNode("/Form/ektdesignpackage_list/fieldlist/field[@name='Color']/@title").Value)
    End Sub

    <Fact>
    Public Sub PollReportKeepsMarkupCharactersOfTitleAndQuestionAsText()
        Dim poll As New Collection()
        poll.Add(12L, "FormID")
        poll.Add("Q&A <2024>", "FormTitle")
        poll.Add("Fish & chips", "FormDescription")
        poll.Add("2024-03-01", "LastEditDate")
        Dim questions As New Hashtable()
        questions("Color") = "Your ""best"" color?"

        Dim xml As New XmlDocument()
        xml.LoadXml(New EkModule(New EkRequestInformation()).CreateHistogramFormDataXml(poll, 0, Histogram("Color", "Red00001,3/10"), questions))

        Assert.Equal("Q&A <2024>", xml.SelectSingleNode("/Form/Title").InnerText)
        Assert.Equal("Fish & chips", xml.SelectSingleNode("/Form/Description").InnerText)
        Assert.Equal("Your ""best"" color?", xml.SelectSingleNode("/Form/ektdesignpackage_list/fieldlist/field[@name='Color']/@title").Value)
    End Sub

    <Fact>
    Public Sub PostedRecipientFieldDoesNotRedirectTheFormMail()
        Dim xml As New XmlDocument()
        xml.LoadXml(Submit(MailForm(), Answer("Comments", "Nice site"), Answer("send_email", "someone@example.org")))

        Assert.Equal("owner@example.com", xml.SelectSingleNode("/SubmittedData/Mail/To").InnerText)
    End Sub

    <Fact>
    Public Sub PostedRecipientFieldDoesNotRedirectTheXmlPacketMail()
        Dim packetForm As FormData = MailForm()
        packetForm.SendXmlPacket = True
        Submit(packetForm, Answer("Comments", "Nice site"), Answer("send_email", "someone@example.org"))

        ' The packet is mailed with the form's settings as the submission leaves them.
        Assert.Equal("owner@example.com", packetForm.MailTo)
    End Sub

End Class
