' Creates a new content item and then runs the steps that follow creation. AddContent checks or
' tidies the body and summary HTML, puts the fields into a string-keyed Collection and passes it
' to AddNewContentv2_0, which returns the new content ID. It then stores metadata and a manual
' alias, checks in or submits the item, and calls TriggerWebAlert when the stored status is "a".
' TriggerWebAlert copies the subscriptions of the folder, or of the folder it inherits from, onto
' the content, and notifies subscribers once the go-live time has been reached.
' GetLibraryTypeCount is a separate wrapper over EkLibraryRW.
Imports System.Data.SqlClient
Imports System.Xml
Imports Jallavik.Cms
Imports Jallavik.Cms.Searchtext
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Collections
Imports Jallavik.Cms.Api
Imports Jallavik.Cms.DataIO
Imports Jallavik.Cms.Xml
Imports Jallavik.Cms.Framework.Organization
Imports Jallavik.Cms.Framework.User

Imports HtmlAgilityPack
Imports Jallavik.Cms.Core.Common
Imports Jallavik.Cms.Common.EkConstants

Partial Public Class EkContent
    Implements DataIO.IPermission

#Region "Add New Content"


    ''' <summary>
    ''' Returns the new content ID. UserName, Password, Domain and Protocol are not read here; the
    ''' acting user comes from m_RequestInfo. XmlID and TemplateID may be changed to the folder
    ''' defaults before they are stored, and MetaInfoXML is expected to hold bare meta elements with
    ''' no XML declaration.
    ''' </summary>
    Public Function AddContent(ByVal UserName As String, ByVal Password As String, ByVal Domain As String, ByVal Protocol As String, ByVal ContentTitle As String, ByVal ContentComment As String, ByVal ContentHtml As String, ByVal SearchText As String, ByVal SummaryHTML As String, ByVal ContentLanguage As String, ByVal folderID As Int64, ByVal GoLive As Object, ByVal EndDate As Object, ByVal MetaInfoXML As Object, ByVal ContentID As Int64, ByVal XmlID As Int64, ByVal TemplateID As Int64, ByVal ContentType As EkEnumeration.CMSContentType, ByVal SubType As EkEnumeration.CMSContentSubtype, ByVal manualAlias As String, ByVal contentAddAction As EkEnumeration.ContentAddAction, ByVal CleanHtml As Boolean, ByVal IsSearchable As Boolean, ByVal DontOverrideCaller As Boolean, Optional ByVal EndDateAction As Int32 = 0, Optional ByVal Image As String = "", Optional ByVal ExternalTypeId As Int64 = 0) As Int64
        Dim iResult As Int64
        Dim hOA As Object
        Dim UserId As String = ""

        Dim sError As String = ""
        Dim colMD As Object = Nothing

        Dim rcContent As New EkContentRW(m_RequestInfo)
        Dim sHTML As String = ""
        Dim sSummaryHTML As String = ""

        Dim result As New Text.StringBuilder
        Dim errMsg As TidyNet.TidyMessageCollection = Nothing

        Try
            'obtain the userid from the requestinformation object if
            'calleridoverride is set then read the calleroverride value
            If DontOverrideCaller = False Then
                m_iCallerId = m_RequestInfo.UserId
                UserId = CType(m_RequestInfo.UserId, String)
                m_RequestInfo.CallerId = CType(UserId, Int64)
            Else
                m_iCallerId = m_RequestInfo.CallerId
                UserId = CType(m_iCallerId, String)
            End If

            hOA = New Collection


            ' Cleaning is skipped for Forms content and when CleanHtml is off; in those cases
            ' ContentHtml is stored as given.
            If (Not (String.IsNullOrEmpty(ContentHtml.ToString()))) Then
                If (CleanHtml AndAlso ContentType <> EkEnumeration.CMSContentType.Forms) Then
                    ' For an XmlID above zero, or equal to -101, the body is treated as XML and is
                    ' only checked for being well formed; it is not rewritten.
                    If (XmlID > 0) Or (XmlID = -101) Then
                        Dim xml As New XmlDocument
                        Try
                            xml.LoadXml(ContentHtml)
                        Catch ex As Exception
                            Throw (New Exception("Invalid Content Html", ex))
                        End Try
                    Else
                        Try
                            HTML2XHTML(ContentHtml, sHTML, errMsg)
                        Catch ex As Exception
                            Throw (New Exception("Invalid Content Html", ex))
                        End Try
                        If Not errMsg Is Nothing Then
                            If errMsg.Errors > 0 Then
                                ' Tidy messages are joined one per line, except the two fixed
                                ' messages compared below, which are ignored. Any other message
                                ' aborts the add, so nothing is created from HTML that tidy
                                ' complained about.
                                For Each tidyError As Object In errMsg
                                    If tidyError.ToString().Trim() <> "line 1 column 1 - Warning: Inserting missing 'title' element" AndAlso tidyError.ToString().Trim() <> "line 1 column 29 - Info: Document content looks like HTML 2.0" Then
                                        result.AppendLine()
                                        result.Append(tidyError)
                                    End If
                                Next
                                If Not String.IsNullOrEmpty(result.ToString()) Then
                                    Throw (New Exception(result.ToString()))
                                End If
                            End If
                        End If
                        ' Only HTML that passed the tidy check replaces the caller's body.
                        ContentHtml = sHTML
                    End If
                End If
            End If

            ' A summary of only whitespace is not cleaned here, but it is still stored as
            ' ContentTeaser below, because that test compares against an empty string without
            ' trimming.
            If (Not (String.IsNullOrEmpty(SummaryHTML.Trim()))) Then
                If (CleanHtml AndAlso ContentType <> EkEnumeration.CMSContentType.Forms) Then
                    Try
                        ' errMsg and result are reset so that messages from cleaning the body
                        ' cannot make the summary check fail.
                        errMsg = Nothing
                        result = New Text.StringBuilder
                        HTML2XHTML(SummaryHTML, sSummaryHTML, errMsg)
                    Catch ex As Exception
                        Throw (New Exception("Invalid Content SummaryHTML", ex))
                    End Try
                    If Not errMsg Is Nothing Then
                        If errMsg.Errors > 0 Then
                            For Each tidyError As Object In errMsg
                                If tidyError.ToString().Trim() <> "line 1 column 1 - Warning: Inserting missing 'title' element" AndAlso tidyError.ToString().Trim() <> "line 1 column 29 - Info: Document content looks like HTML 2.0" Then
                                    result.AppendLine()
                                    result.Append(tidyError)
                                End If
                            Next
                            If Not String.IsNullOrEmpty(result.ToString()) Then
                                Throw (New Exception(result.ToString()))
                            End If
                        End If
                    End If
                    SummaryHTML = sSummaryHTML
                End If
            End If

            ' The keys in hOA are the field names that AddNewContentv2_0 reads. A key may be added
            ' only once, because Collection.Add rejects duplicate keys.
            hOA.Add(ContentHtml, "ContentHtml")
            hOA.Add(IsSearchable, "IsSearchable")
            hOA.Add(ContentTitle, "ContentTitle")
            hOA.Add(ContentComment, "Comment")
            hOA.Add(ContentID, "ContentID")
            hOA.Add(folderID, "FolderID")
            hOA.Add(ContentType, "ContentType")
            hOA.Add(SubType, "ContentSubType")
            hOA.Add(ExternalTypeId, "ExternalTypeId")
            hOA.Add(ContentLanguage, "ContentLanguage")
            ' LanguageExternal is added only when a language is given and it differs from the
            ' request's current content language.
            If ContentLanguage = "" Then
            Else
                If ContentLanguage <> m_RequestInfo.ContentLanguage.ToString Then
                    hOA.Add(ContentLanguage, "LanguageExternal")
                End If
            End If
            hOA.Add(SearchText, "SearchText")
            hOA.Add(GoLive, "GoLive")
            hOA.Add(EndDate, "EndDate")
            hOA.Add(EndDateAction, "EndDateAction")
            hOA.Add(True, "AddToQlink")
            If Image <> "" Then
                hOA.Add(Image, "Image")
            End If
            ' An XmlID of -1 is replaced by the folder's default XML configuration. An XmlID that
            ' the folder does not allow is replaced the same way, except for PageBuilder data
            ' subtypes, which get 0 instead.
            If XmlID = -1 Then
                XmlID = rcContent.GetDefaultXmlConfig(folderID)
            End If
            ' A TemplateID of 0 means the folder's template. Any template the folder does not
            ' allow is also replaced by the folder's template.
            If TemplateID = 0 Then
                TemplateID = rcContent.GetTemplateByFolderId(folderID).Id
            End If
            If Not (XmlConfigAllowedInFolder(folderID, XmlID)) Then
                If SubType = EkEnumeration.CMSContentSubtype.PageBuilderData Or SubType = EkEnumeration.CMSContentSubtype.PageBuilderMasterData Then
                    XmlID = 0
                Else
                    XmlID = rcContent.GetDefaultXmlConfig(folderID)
                End If

            End If
            If Not (TemplateAllowedInFolder(folderID, TemplateID)) Then
                TemplateID = rcContent.GetTemplateByFolderId(folderID).Id
            End If
            ' The template and XML IDs are stored as a pair, and only when the final TemplateID is
            ' positive.
            If 0 < TemplateID Then
                hOA.Add(TemplateID, "MultiTemplateID")
                hOA.Add(XmlID, "MultiXmlID")
            End If

            ' With no summary given and auto-summary enabled, one is built from the body, except
            ' for PageBuilder data. For example, an AutoSummary result of "First words" is stored
            ' as "<p>First words</p>", while an empty result leaves no teaser.
            If (String.IsNullOrEmpty(SummaryHTML) AndAlso EkFunctions.IsContentAutoSummaryEnabled() AndAlso
                SubType <> EkEnumeration.CMSContentSubtype.PageBuilderData AndAlso SubType <> EkEnumeration.CMSContentSubtype.PageBuilderMasterData) Then
                SummaryHTML = EkFunctions.AutoSummary(ContentHtml)
                If Not (String.IsNullOrEmpty(SummaryHTML)) Then
                    SummaryHTML = "<p>" & SummaryHTML & "</p>"
                End If
            End If
            If SummaryHTML <> "" Then
                hOA.Add(SummaryHTML, "ContentTeaser")
            End If

            ' From this point on, ContentID holds the ID of the newly created item, not the
            ' caller's value.
            ContentID = AddNewContentv2_0(hOA)

            If MetaInfoXML <> "" Then
                Dim arrMD(3) As Object
                Dim xMeta As New XmlDocument
                Dim xNode As XmlNode
                Dim i As Integer

                MetaInfoXML = "<?xml version='1.0'?>" & MetaInfoXML
                xMeta.LoadXml(MetaInfoXML)
                i = 1
                colMD = New Collection
                ' arrMD slot 0 is unused; slot 1 is the meta id attribute, slot 2 the content ID
                ' and slot 3 the text. Meta elements with empty text are skipped, and i counts the
                ' stored rows plus one, so i > 1 means at least one value exists.
                For Each xNode In xMeta.GetElementsByTagName("meta")
                    If LCase(xNode.Name) = "meta" Then
                        arrMD = New Object(3) {}
                        arrMD(1) = xNode.Attributes.GetNamedItem("id").Value
                        arrMD(2) = ContentID
                        arrMD(3) = xNode.InnerText
                        If xNode.InnerText <> "" Then
                            colMD.Add(arrMD, i)
                            i = CType(i, Integer) + 1
                        End If
                        arrMD = Nothing
                    End If
                Next

                If i > 1 Then
                    UpdateMetaData(colMD, True)
                    If sError <> "" Then
                        Err.Raise(1, "", sError)
                    End If
                End If
            End If

            'if the content has manual alias 
            If manualAlias <> "" Then
                Dim siteapi As Cms.Settings.ISite = ObjectFactory.GetSite(m_RequestInfo)
                Dim aliasData As New Cms.Settings.UrlAliasing.DataObjects.AliasData
                aliasData.Alias = manualAlias
                aliasData.IsDefault = True
                aliasData.IsEnabled = True

                If Not String.IsNullOrEmpty(ContentLanguage) Then
                    aliasData.LanguageId = ContentLanguage
                Else
                    aliasData.LanguageId = RequestInformation.ContentLanguage
                End If

                aliasData.SiteId = siteapi.GetSiteId(RequestInformation.HostUrl)
                aliasData.TargetType = EkEnumeration.TargetType.Content
                aliasData.Type = EkEnumeration.AliasRuleType.Manual
                aliasData.TargetId = ContentID
                UrlAliasManager.Add(aliasData)
            End If

            ' isPending stays True only when every required custom field of the folder has a
            ' non-empty meta value. For example, with required fields 5 and 7, where meta id 5 has
            ' text and id 7 is empty, field 7 stays False and Publish only checks the item in.
            Dim isPending As Boolean = True
            Dim languageId As Long = 0
            Long.TryParse(CStr(hOA("ContentLanguage")), languageId)
            Dim fields As Collection = GetAllFields(CLng(hOA("FolderID")), languageId)
            Dim checks As New System.Collections.Generic.Dictionary(Of String, Boolean)
            If (fields.Count <> 0) Then
                For Each field As Collection In fields
                    If field("Required") = 1 Then
                        checks.Add(field("CustomFieldID"), False)
                    End If
                Next
            End If


            ' With required fields and no metadata at all, nothing can have been filled in, so
            ' submission is skipped.
            If checks.Count > 0 AndAlso (MetaInfoXML = "") Then
                isPending = False
            ElseIf checks.Count > 0 AndAlso Not colMD Is Nothing Then
                For Each colItem As Object In colMD
                    If colItem(1) IsNot Nothing AndAlso checks.ContainsKey(colItem(1)) Then
                        checks(colItem(1)) = True
                    End If
                Next
            End If

            If checks.ContainsValue(False) Then
                isPending = False
            End If

            ' CheckOut takes no further step after creation. CheckIn and Publish both check the
            ' item in first, and Publish then submits it only when isPending is True.
            Select Case contentAddAction
                Case EkEnumeration.ContentAddAction.CheckOut

                Case EkEnumeration.ContentAddAction.CheckIn, EkEnumeration.ContentAddAction.Publish

                    Call CheckIn(ContentID, "")

            End Select

            If contentAddAction = EkEnumeration.ContentAddAction.Publish Then
                If isPending Then
                    Call SubmitForPublicationv2_0(ContentID, folderID, sError)
                End If
            End If

            ' Errors from the status lookup or from alerting are swallowed here, so that the add
            ' still returns the content ID.
            Try
                If GetContentByIDv2_0(ContentID).Item("ContentStatus").ToLower = "a" Then
                    TriggerWebAlert(folderID, ContentID, GoLive)
                End If
            Catch ex As Exception
                Dim e As Exception = ex
                'This is not mandatory hence should not generate exceptions.
            End Try

            iResult = ContentID
        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        End Try
        Return (iResult)

    End Function

    ''' <summary>
    ''' The folder's own subscriptions are used only when its properties break inheritance. When the
    ''' properties are missing or do not break inheritance, the subscriptions and properties are
    ''' read from the folder it inherits from.
    ''' </summary>
    Public Sub TriggerWebAlert(ByVal folderID As Long, ByVal ContentID As Long, ByVal GoLive As String)

        Dim golivedate As DateTime = DateTime.MinValue
        golivedate = ObtainGoLive(GoLive)

        Dim subscriptiondata As New SubscriptionPropertiesData()
        Dim colSubscribe As Collection
        Dim javalist As New List(Of Long)()

        Dim data As New EkContentRW(m_RequestInfo)
        colSubscribe = data.GetSubscriptionsForFolder(folderID)
        subscriptiondata = GetSubscriptionPropertiesDataForFolder(folderID)
        Dim subscribefolderid As Long = 0
        If subscriptiondata Is Nothing OrElse ((Not subscriptiondata Is Nothing) AndAlso Not subscriptiondata.BreakInheritance) Then
            subscribefolderid = data.GetFolderInheritedFrom(folderID)
            colSubscribe = data.GetSubscriptionsForFolder(subscribefolderid)
            subscriptiondata = GetSubscriptionPropertiesDataForFolder(subscribefolderid)
        Else
            subscribefolderid = folderID
        End If
        ' Nothing happens when no subscriptions are found. Otherwise the properties are copied to
        ' the content with BreakInheritance set, so the content keeps its own subscription list.
        If Not colSubscribe Is Nothing AndAlso colSubscribe.Count > 0 Then
            If Not subscriptiondata Is Nothing Then
                subscriptiondata.BreakInheritance = True
                UpdateSubscriptionPropertiesForContent(ContentID, subscriptiondata)
            End If

            ' colSubscribe is a 1-based Collection, and each entry gives its subscription Id.
            For x As Integer = 1 To colSubscribe.Count
                javalist.Add(colSubscribe(x)("Id"))
            Next
            UpdateSubscriptionsForContent(ContentID, javalist)

            ' Subscribers are notified now only when go-live is not in the future. An empty
            ' go-live counts as now.
            If golivedate <= DateTime.UtcNow Then
                NotifySubscriptionSubsystem(ContentID)
            End If
        End If

    End Sub

    ''' <summary>
    ''' An empty string gives the current UTC time. A non-empty value that cannot be parsed raises
    ''' "Cannot read go live date".
    ''' </summary>
    Private Function ObtainGoLive(ByVal golive As String) As DateTime
        Dim result As DateTime = DateTime.MinValue

        If golive <> String.Empty Then
            Try
                result = Convert.ToDateTime(golive)
            Catch ex As Exception
                Throw (New Exception("Cannot read go live date"))
            End Try
        Else
            result = DateTime.UtcNow
        End If

        Return result
    End Function
#End Region


    ''' <summary>
    ''' Delegates to EkLibraryRW for the folder. Errors are passed to EkException.ThrowException,
    ''' and if no exception reaches the caller, the result stays Nothing.
    ''' </summary>
    Public Function GetLibraryTypeCount(ByVal FolderId As Long) As Collection
        Dim lRet As Collection = Nothing
        Dim libraryRW As DataIO.EkLibraryRW

        Try

            libraryRW = New EkLibraryRW(m_RequestInfo)
            lRet = libraryRW.GetLibraryTypeCount(FolderId)

        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        Finally

        End Try
        Return lRet
    End Function
End Class
