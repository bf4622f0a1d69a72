' Wraps calls to the content, module and XML-indexing services (EkContentRef, EkModuleRef,
' EkXmlIndexingRef) in small Result-derived classes marked for XML serialization. Most public
' methods follow one pattern. They create a result, fill Item from a single service call, and set
' Count where the method uses it. On any exception they return a fresh result whose ErrorMessage
' holds the exception text, so callers check ErrorMessage rather than catching. Overloads of
' GetEcmMenu and LoadContentByMetaData fill in defaults and pass down to one full-parameter
' version, while GetXmlString, GetDataClass and ShowContentXML turn ShowContentResult data into
' XML text and back.
Imports System.Data
Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Xml.Serialization

Imports Jallavik.Cms.Common.EkFunctions
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Content

Public Class ApiSupport
    Inherits CommonApi

    #Region "Custom XML object "


    ''' <summary>
    ''' ShowContentResult is the type GetXmlString serializes for dataType "content" and the only
    ''' type GetDataClass deserializes, so renaming its members changes the XML those two methods
    ''' exchange.
    ''' </summary>
    <Xml.Serialization.XmlRoot()> _
    Public Class ShowContentResult
        Inherits Result
		<Xml.Serialization.XmlElement("Item")> _
        Public Item As ShowContentBlock
    End Class

	<Xml.Serialization.XmlRoot()> _
    Public Class SearchContentResult
        Inherits Result
        ''' <summary>
        ''' XmlElement on an array field makes XmlSerializer write each entry as a repeated sibling
        ''' element named after the field, with no wrapping array element; the same holds for the
        ''' other array-valued Item fields below.
        ''' </summary>
        <Xml.Serialization.XmlElement()> _
        Public Item() As SearchContentItem
    End Class

    <Xml.Serialization.XmlRoot()> _
Public Class CollectionItemsResult
    Inherits Result
    <Xml.Serialization.XmlElement()> _
    Public Item() As CollectionItem
End Class

	<Xml.Serialization.XmlRoot()> _
	Public Class RandomContentResult
		Inherits Result
		<Xml.Serialization.XmlElement()> _
		Public Item As CollectionItem
	End Class


    <Xml.Serialization.XmlRoot()> _
    Public Class TeasersResult
        Inherits Result
        <Xml.Serialization.XmlElement()> _
        Public Item() As TeaserItem
    End Class

    ''' <summary>
    ''' GetPageMetadata fills only Item on this type; Title is not assigned anywhere in this class.
    ''' </summary>
    <Xml.Serialization.XmlRoot()> _
    Public Class PageMetadataItemsResult
        Inherits Result
		<Xml.Serialization.XmlElement()> _
		Public Title As String
        <Xml.Serialization.XmlElement()> _
        Public Item As PageMetadataItems
    End Class

    <Xml.Serialization.XmlRoot()> _
    Public Class CalenderDisplayResult
        Inherits Result
        <Xml.Serialization.XmlElement()> _
        Public Item As CalendarDisplay
    End Class

	''' <summary>
	''' Serialized by GetXmlString when dataType is "menudata", and returned by every GetEcmMenu
	''' overload.
	''' </summary>
	<Xml.Serialization.XmlRoot()> _
    Public Class MenuDataResult
        Inherits Result
		<Xml.Serialization.XmlElement("Item")> _
        Public Item As MenuData
    End Class

    Public Class ContentResult
        Inherits Result
        <Xml.Serialization.XmlElement()> _
        Public Item As ContentBase
    End Class

    Public Class CollectionResult
        Inherits Result
        <Xml.Serialization.XmlElement()> _
        Public Item() As ContentBase
    End Class

    Public Class TeaserResult
        Inherits Result
        <Xml.Serialization.XmlElement()> _
        Public Item() As ContentBase
    End Class

    Public Class SearchResult
        Inherits Result
        <Xml.Serialization.XmlElement()> _
        Public Item() As ContentBase
    End Class

    Public Class IndexSearchResult
        Inherits Result
        <Xml.Serialization.XmlElement()> _
        Public Item() As IndexSearchItems
    End Class
    ' <summary>
    ' Returns the content block for the passed content id
    ' </summary>
    ' <param name="Id"></param>
    ' <param name="Preview"></param>
    ' <returns></returns>
    Public Function ShowContent(ByVal Id As Long, ByVal Preview As Boolean) As ShowContentResult
        ' On failure Item is left unset and only ErrorMessage carries the exception text.
        Try
            Dim result As New ShowContentResult()
            result.Item = EkContentRef.ShowContentv2_0(Id, Preview, False)
            Return result
        Catch ex As Exception
            Dim result As New ShowContentResult()
            result.ErrorMessage = ex.Message
            Return result
        End Try
    End Function

    ''' <summary>
    ''' dataObject must be an instance of the type chosen by dataType, or Serialize throws. On any
    ''' failure, including an unknown dataType, the exception message is returned in place of XML,
    ''' so callers cannot tell the two apart by return type alone.
    ''' </summary>
    Public Function GetXmlString(ByVal dataObject As Object, Optional ByVal dataType As String = "content") As String
        Dim MemStream As New MemoryStream
        Dim XML As String = ""
        Dim buffer() As Byte
        Dim utf8Encoding As Text.UTF8Encoding = New UTF8Encoding
        Dim objType As Type
        Dim SW As StreamWriter
        Try
            If dataType = "content" Then
                objType = GetType(ShowContentResult)
            ElseIf dataType = "menudata" Then
                objType = GetType(MenuDataResult)
            Else
                Throw New Exception("ApiSupport->GetXmlString - Invalid data object type used: " & dataType)
            End If
            ' A StreamWriter built on a stream writes UTF-8, which matches the UTF8Encoding used
            ' to turn the bytes back into text.
            SW = New StreamWriter(MemStream)
            Dim ser As New Xml.Serialization.XmlSerializer(objType)
            ser.Serialize(SW, dataObject)
            buffer = MemStream.ToArray()
            ' Encoding to Base64 and decoding straight back yields the same bytes, so the result
            ' is simply the UTF-8 text of the serialized buffer.
            XML = System.Convert.ToBase64String(buffer, 0, buffer.Length)
            XML = utf8Encoding.GetString(System.Convert.FromBase64String(XML))
            SW.Close()
        Catch ex As Exception
            XML = ex.Message
        Finally
            SW = Nothing
            utf8Encoding = Nothing
            MemStream = Nothing
        End Try
        Return XML
    End Function

    ''' <summary>
    ''' Pairs with GetXmlString for "content" XML: the string is encoded to UTF-8 bytes, read
    ''' through an XmlTextReader and deserialized as ShowContentResult whatever dataType is passed.
    ''' Any parse or type error yields Nothing rather than an exception.
    ''' </summary>
    Public Function GetDataClass(ByVal XmlString As String, Optional ByVal dataType As String = "content") As Object
        Dim objType As Type
        Dim fact As XmlSerializer
        Dim tr As XmlTextReader
        Dim oReturn As Object
        Dim buffer() As Byte
        Dim ms As System.IO.MemoryStream

        Try
            If dataType = "content" Then
                objType = GetType(ShowContentResult)
            Else
                objType = GetType(ShowContentResult)
            End If
            fact = New XmlSerializer(objType)
            buffer = System.Text.Encoding.UTF8.GetBytes(XmlString)
            ms = New System.IO.MemoryStream(buffer)
            ms.Flush()
            ' The reader must start at the beginning of the buffer, so the position is reset
            ' before the XmlTextReader is built.
            ms.Position = 0
            tr = New XmlTextReader(ms)
            If dataType = "content" Then
                oReturn = CType(fact.Deserialize(tr), ShowContentResult)
            Else
                oReturn = CType(fact.Deserialize(tr), ShowContentResult)
            End If
        Catch ex As Exception
            oReturn = Nothing
        Finally
            fact = Nothing
            tr = Nothing
            ms = Nothing
        End Try
        Return oReturn
    End Function


    ' <summary>
    ' Returns the content of the passed content id as a string in XML format.
    ' 
    ' Note: This function handles one content item per request only.
    ' </summary>
    ' <param name="ID"></param>
    ' <param name="Preview"></param>
    ' <returns></returns>
    Public Function ShowContentXML(ByVal ID As Long, ByVal Preview As Boolean) As String
        Dim XmlNode As System.Text.StringBuilder
        Dim ShowConentResult As ApiSupport.ShowContentResult
        Try
            XmlNode = New System.Text.StringBuilder
            ShowConentResult = New ApiSupport.ShowContentResult()
            ShowConentResult.Item = EkContentRef.ShowContentv2_0(ID, Preview, False)

            ' Root
            XmlNode.Append("<ShowConentResult>")

            ' result
            XmlNode.Append("<ErrorCode>" & NormalizeData(ShowConentResult.ErrorCode) & "</ErrorCode>")
            XmlNode.Append("<ErrorMessage>" & NormalizeData(ShowConentResult.ErrorMessage) & "</ErrorMessage>")
            XmlNode.Append("<InfoMessage>" & NormalizeData(ShowConentResult.InfoMessage) & "</InfoMessage>")

            ' Item
            XmlNode.Append("<Item>")
            ' If ShowContentv2_0 returns Nothing, this first Item access throws and the catch
            ' block replaces the output with its error elements.
            XmlNode.Append("<ContentID>" & ShowConentResult.Item.ContentID & "</ContentID>")
            ' Fields written without NormalizeData are inserted as their plain string conversion;
            ' only the text-bearing fields such as Html, Title and the Xslt values pass through
            ' NormalizeData.
            XmlNode.Append("<ContentLanguage>" & ShowConentResult.Item.ContentLanguage & "</ContentLanguage>")
            XmlNode.Append("<ContentStatus>" & ShowConentResult.Item.ContentStatus & "</ContentStatus>")
            XmlNode.Append("<ContentType>" & ShowConentResult.Item.ContentType & "</ContentType>")
            XmlNode.Append("<DefaultXslt>" & ShowConentResult.Item.DefaultXslt & "</DefaultXslt>")
            XmlNode.Append("<DisplayEndDate>" & ShowConentResult.Item.DisplayEndDate & "</DisplayEndDate>")
            XmlNode.Append("<DisplayGoLiveDate>" & ShowConentResult.Item.DisplayGoLiveDate & "</DisplayGoLiveDate>")
            XmlNode.Append("<EndDate>" & ShowConentResult.Item.EndDate & "</EndDate>")
            XmlNode.Append("<EndDateAction>" & ShowConentResult.Item.EndDateAction & "</EndDateAction>")
            XmlNode.Append("<FolderID>" & ShowConentResult.Item.FolderID & "</FolderID>")
            XmlNode.Append("<GoLiveDate>" & ShowConentResult.Item.GoLiveDate & "</GoLiveDate>")
            XmlNode.Append("<Html>" & NormalizeData(ShowConentResult.Item.Html) & "</Html>")
            XmlNode.Append("<PackageDisplayXslt>" & NormalizeData(ShowConentResult.Item.PackageDisplayXslt) & "</PackageDisplayXslt>")
            XmlNode.Append("<PrivateContent>" & ShowConentResult.Item.PrivateContent & "</PrivateContent>")
            XmlNode.Append("<Title>" & NormalizeData(ShowConentResult.Item.Title) & "</Title>")
            XmlNode.Append("<Xslt1>" & NormalizeData(ShowConentResult.Item.Xslt1) & "</Xslt1>")
            XmlNode.Append("<Xslt2>" & NormalizeData(ShowConentResult.Item.Xslt2) & "</Xslt2>")
            XmlNode.Append("<Xslt3>" & NormalizeData(ShowConentResult.Item.Xslt3) & "</Xslt3>")
            XmlNode.Append("<Xslt4>" & NormalizeData(ShowConentResult.Item.Xslt4) & "</Xslt4>")
            XmlNode.Append("<Xslt5>" & NormalizeData(ShowConentResult.Item.Xslt5) & "</Xslt5>")
            ' The FieldList value is emitted under the element name ektdesignpackage_list, not
            ' FieldList.
            XmlNode.Append("<ektdesignpackage_list>" & NormalizeData(ShowConentResult.Item.FieldList) & "</ektdesignpackage_list>")
            XmlNode.Append("</Item>")

            XmlNode.Append("</ShowConentResult>")

        Catch ex As Exception
            ' The error path rebuilds the whole string from scratch, so no partial Item from the
            ' try block leaks into the output, and the message is escaped with
            ' SecurityElement.Escape so characters like < and & do not break the XML.
            ShowConentResult = New ApiSupport.ShowContentResult()
            ShowConentResult.ErrorMessage = ex.Message

            XmlNode = New System.Text.StringBuilder
            XmlNode.Append("<ShowConentResult>")
            XmlNode.Append("<ErrorCode>" & ShowConentResult.ErrorCode & "</ErrorCode>")
            XmlNode.Append("<ErrorMessage>" & System.Security.SecurityElement.Escape(ShowConentResult.ErrorMessage) & "</ErrorMessage>")
            XmlNode.Append("<InfoMessage>" & ShowConentResult.InfoMessage & "</InfoMessage>")
            ' An empty Item element keeps the same shape as the success output, so a reader can
            ' always expect Item under the root.
            XmlNode.Append("<Item>")
            XmlNode.Append("</Item>")
            XmlNode.Append("</ShowConentResult>")

        End Try
        Return XmlNode.ToString()
    End Function

    ' <summary>
    ' Returns the search results for the passed search request
    '</summary>
    '<param name="SearchData"></param>
    ' <returns></returns>
    Public Function SearchContent(ByVal SearchData As SearchContentRequest) As SearchContentResult
        ' On failure Item stays Nothing, unlike the collection methods, which return an empty
        ' array.
        Try
            Dim result As New SearchContentResult()
            result.Item = EkContentRef.SearchContent(SearchData)
            Return result
        Catch ex As Exception
            Dim result As New SearchContentResult()
            result.ErrorMessage = ex.Message
            Return result
        End Try
    End Function

    ' <summary>
    ' Returns a Collection list
    ' </summary>
    ' <param name="Id"></param>
    ' <returns></returns>
    Public Function GetEcmCollectionItems(ByVal Id As Long, ByVal RetrieveHtml As Boolean, ByVal PreviewMode As Boolean) As CollectionItemsResult
        Try
            Dim result As New CollectionItemsResult()
            If (PreviewMode) Then
                result.Item = EkContentRef.GetEcmCollectionItems(Id, RetrieveHtml, PreviewMode, Content.EkContent.ContentResultType.Staged)
            Else
                result.Item = EkContentRef.GetEcmCollectionItems(Id, RetrieveHtml, PreviewMode, Content.EkContent.ContentResultType.Published)
            End If

            Return result
        Catch ex As Exception
            Dim result As New CollectionItemsResult()
            ' New CollectionItem(-1) {} is a zero-length array, so callers can loop over Item on
            ' the error path without a null check.
            result.Item = New CollectionItem(-1) {}
            result.ErrorMessage = ex.Message
            Return result
        Finally

        End Try
    End Function

    ' <summary>
    ' Returns a menu by its id
    ' </summary>
    ' <param name="MenuID"></param>
    ' <returns></returns>
    Public Function GetEcmMenu(ByVal MenuID As Long) As MenuDataResult
        Return GetEcmMenu(MenuID, False)
    End Function

    ' <summary>
    ' Returns a menu by its id
    ' </summary>
    ' <param name="menuID"></param>
    ' <returns></returns>
    Public Function GetEcmMenu(ByVal menuID As Long, ByVal SuppressAddEdit As Boolean) As MenuDataResult
        ' This local is passed ByRef below but never returned, so the caller of this overload
        ' cannot see whether private items exist.
        Dim PrivateExists As Boolean = False
        Return GetEcmMenu(menuID, SuppressAddEdit, 0, PrivateExists)
    End Function

    ' <summary>
    ' Returns a menu by its id
    ' </summary>
    ' <param name="menuID"></param>
    ' <returns></returns>
    Public Function GetEcmMenu(ByVal menuID As Long, ByVal SuppressAddEdit As Boolean, ByRef PrivateExists As Boolean) As MenuDataResult
        Dim CacheInterval As Double = 0
        Return GetEcmMenu(menuID, SuppressAddEdit, CacheInterval, PrivateExists)
    End Function

    ''' <summary>
    ''' All GetEcmMenu overloads end here. Preview mode comes from CmsPreview rather than a
    ''' parameter, and PrivateExists is set by the service call and seen by the caller because it is
    ''' ByRef.
    ''' </summary>
    Public Function GetEcmMenu(ByVal menuID As Long, ByVal SuppressAddEdit As Boolean, ByVal CacheInterval As Double, ByRef PrivateExists As Boolean) As MenuDataResult
        Try
            Dim result As New MenuDataResult()
            result.Item = EkContentRef.GetNextGenMenuDSByID(menuID, CmsPreview, SuppressAddEdit, CacheInterval, PrivateExists)
            ' Count is 0 or 1, because a menu result holds a single MenuData: for example, a
            ' lookup that finds the menu gives Count 1, and a lookup that returns Nothing gives 0.
            If (result.Item Is Nothing) Then
                result.Count = 0
            Else
                result.Count = 1
            End If
            Return result
        Catch ex As Exception
            Dim result As New MenuDataResult()
            result.Count = 0
            result.ErrorMessage = ex.Message
            Return result
        End Try
    End Function


		' <summary>
		' Returns a random item from a collection
		' </summary>
		' <param name="CollectionID"></param>
		' <param name="GetHtml"></param>
		' <param name="PreviewMode"></param>
		' <returns></returns>
		Public Function GetRandomItemByColId(ByVal CollectionID As Long, ByVal GetHtml As Boolean, ByVal PreviewMode As Boolean) As RandomContentResult
			Try
				Dim result As New RandomContentResult()
				' Count follows the same 0-or-1 rule as GetEcmMenu; on an exception Count is not
				' set and only ErrorMessage is filled.
				result.Item = EkContentRef.GetRandomItemByColId(CollectionID, GetHtml, PreviewMode)
				If (result.Item Is Nothing) Then
					result.Count = 0
				Else
					result.Count = 1
				End If
				Return result
			Catch ex As Exception
				Dim result As New RandomContentResult()
				result.ErrorMessage = ex.Message
				Return result
			End Try
		End Function

    ' <summary>
    ' Retrieves Page Metadata data for a metadata request
    ' </summary>
    ' <param name="MetadataRequest"></param>
    ' <returns></returns>
    Public Function GetPageMetadata(ByVal MetadataRequest As PageMDRequest) As PageMetadataItemsResult
        Try
            Dim result As New PageMetadataItemsResult()
            result.Item = EkContentRef.GetPageMetadata(MetadataRequest)
            Return result
        Catch ex As Exception
            Dim result As New PageMetadataItemsResult()
            result.ErrorMessage = ex.Message
            Return result
        End Try
    End Function

    ' <summary>
    ' Returns the calendar display for the passed calendar request
    '</summary>
    '<param name="CalendarData"></param>
    ' <returns></returns>
    Public Function EcmCalendar(ByVal CalendarData As CalendarRequest) As CalenderDisplayResult
        Try
            Dim result As New CalenderDisplayResult()
            ' Calendar data comes from EkModuleRef rather than EkContentRef, unlike the other
            ' wrappers here.
            result.Item = EkModuleRef.ecmCalendar(CalendarData)
            Return result
        Catch ex As Exception
            Dim result As New CalenderDisplayResult()
            result.ErrorMessage = ex.Message
            Return result
        End Try
    End Function

	''' <summary>
	''' Returns a leading space, the name, an equals sign and the quoted value, so calls can be
	''' concatenated directly after a tag name: XmlAttribute("id", "5") gives  id="5".
	''' </summary>
	Protected Function XmlAttribute(ByVal Name As String, ByVal Value As String) As String
		Return " " & Name & "=" & QuotedValue(Value)
	End Function

	''' <summary>
	''' Leaves the value unchanged when its first and last characters are both quote characters; the
	''' two need not be the same kind. Otherwise it picks a delimiter that the content does not
	''' contain. For example, a"b becomes 'a"b', a"b'c becomes "a'b'c" with its double quotes turned
	''' into single ones, and an empty string becomes "".
	''' </summary>
	Private Function QuotedValue(ByVal Value As String) As String
		If (Not IsQuote(Left(Value, 1)) OrElse Not IsQuote(Right(Value, 1))) Then
			If (InStr(Value, """") > 0) Then
				If (InStr(Value, "'") > 0) Then
					Return """" & Replace(Value, """", "'") & """"
				Else
					Return "'" & Value & "'"
				End If
			Else
				Return """" & Value & """"
			End If
		End If

		Return Value
	End Function

	''' <summary>
	''' Left and Right of an empty string return an empty string, which is not a quote, so empty
	''' input counts as unquoted.
	''' </summary>
	Private Function IsQuote(ByVal Character As String) As Boolean
		Return Character = """" OrElse Character = "'"
	End Function


#End Region

#Region " Get Collection Methods"

	''' <summary>
	''' Shorter overload that passes PrivateExists down as a local, so the flag is discarded. If the
	''' call below throws, result stays Nothing and Nothing is returned.
	''' </summary>
	Public Function LoadContentByMetaData(ByVal KeyWordName As String, ByVal KeyWordValue As String, _
										  ByVal exactPhrase As Boolean, ByVal FolderID As Long, ByVal Recursive As Boolean, _
										  ByVal MaxNumber As Integer, ByVal OrderBy As EkEnumeration.ContentOrderBy, _
										  ByVal SortOrder As EkEnumeration.OrderByDirection, _
										  ByVal ContType As EkEnumeration.CMSContentType, _
										  ByVal GetHtml As Boolean, ByVal PreviewMode As Boolean, _
										  ByVal page As System.Web.UI.Page, ByVal EnablePaging As Boolean, _
										  ByRef PagingData As PageRequestData, ByVal MetadataValueSeparator As String, _
										  ByVal MatchAllValues As Boolean) As CollectionResult
		Dim privateExists As Boolean = False
		Dim result As CollectionResult = Nothing
		Try
			result = LoadContentByMetaData(KeyWordName, KeyWordValue, exactPhrase, FolderID, Recursive, MaxNumber, OrderBy, SortOrder, ContType, GetHtml, PreviewMode, page, EnablePaging, PagingData, MetadataValueSeparator, MatchAllValues, privateExists)
		Catch ex As Exception
		End Try
		Return result
	End Function

	Public Function LoadContentByMetaData(ByVal KeyWordName As String, ByVal KeyWordValue As String, _
										  ByVal exactPhrase As Boolean, ByVal FolderID As Long, ByVal Recursive As Boolean, _
										  ByVal MaxNumber As Integer, ByVal OrderBy As EkEnumeration.ContentOrderBy, _
										  ByVal SortOrder As EkEnumeration.OrderByDirection, _
										  ByVal ContType As EkEnumeration.CMSContentType, _
										  ByVal GetHtml As Boolean, ByVal PreviewMode As Boolean, _
										  ByVal page As System.Web.UI.Page, ByVal EnablePaging As Boolean, _
										  ByRef PagingData As PageRequestData, ByVal MetadataValueSeparator As String, _
										  ByVal MatchAllValues As Boolean, ByRef PrivateExists As Boolean) As CollectionResult
		Try
			' Adds GetAnalyticsData False and otherwise passes every argument, including the ByRef
			' PagingData and PrivateExists, straight to the full overload.
			Return LoadContentByMetaData(KeyWordName, KeyWordValue, exactPhrase, FolderID, Recursive, MaxNumber, OrderBy, SortOrder, ContType, GetHtml,
										 PreviewMode, page, EnablePaging, PagingData, MetadataValueSeparator, MatchAllValues, PrivateExists, False)
		Catch ex As Exception
			Dim result As New CollectionResult()
			result.ErrorMessage = ex.Message
			Return result
		End Try
	End Function

	''' <summary>
	''' Full version that every LoadContentByMetaData overload reaches. It validates the keyword
	''' pair, derives the host name from the page when one is given, and returns the items with
	''' Count set to their number. Updates to PagingData and PrivateExists reach the caller through
	''' ByRef.
	''' </summary>
	Public Function LoadContentByMetaData(ByVal KeyWordName As String, ByVal KeyWordValue As String, _
								   ByVal exactPhrase As Boolean, ByVal FolderID As Long, ByVal Recursive As Boolean, _
								   ByVal MaxNumber As Integer, ByVal OrderBy As EkEnumeration.ContentOrderBy, _
								   ByVal SortOrder As EkEnumeration.OrderByDirection, _
								   ByVal ContType As EkEnumeration.CMSContentType, _
                                   ByVal GetHtml As Boolean, ByVal PreviewMode As Boolean, _
								   ByVal page As System.Web.UI.Page, ByVal EnablePaging As Boolean, _
								   ByRef PagingData As PageRequestData, ByVal MetadataValueSeparator As String, _
								   ByVal MatchAllValues As Boolean, ByRef PrivateExists As Boolean, ByVal GetAnalyticsData As Boolean) As CollectionResult
        Dim host As String = ""
        Try

            ' Or evaluates both sides, so a Nothing name or value raises an exception here too.
            ' Either way the catch below turns it into a result with only ErrorMessage set and
            ' Item left Nothing.
            If (KeyWordName.Length = 0 Or KeyWordValue.Length = 0) Then
                Throw New Exception()
            End If
            ' Without a page the host stays an empty string, and that empty string is what the
            ' service receives.
            If (Not page Is Nothing) Then
                host = page.Request.Url.Host.ToString()
            End If

            Dim result As New CollectionResult()
            result.Item = EkContentRef.LoadContentItemsByMetaData(KeyWordName, KeyWordValue, exactPhrase, FolderID, Recursive, MaxNumber, OrderBy, SortOrder, ContType, GetHtml, PreviewMode, GetAnalyticsData, host, EnablePaging, PagingData, MetadataValueSeparator, MatchAllValues, PrivateExists)
            If (result.Item Is Nothing) Then
                result.Count = 0
            Else
                result.Count = result.Item.Length
            End If
            Return result
        Catch ex As Exception
            Dim result As New CollectionResult()
            result.ErrorMessage = ex.Message
            Return result
        End Try
    End Function


	''' <summary>
	''' Convenience overload that uses ";" as the metadata value separator and MatchAllValues False,
	''' and keeps page, paging and paging data optional.
	''' </summary>
	Public Function LoadContentByMetaData(ByVal KeyWordName As String, ByVal KeyWordValue As String, _
										  ByVal exactPhrase As Boolean, ByVal FolderID As Long, _
										  ByVal Recursive As Boolean, ByVal MaxNumber As Integer, _
										  ByVal OrderBy As EkEnumeration.ContentOrderBy, _
										  ByVal SortOrder As EkEnumeration.OrderByDirection, _
										  ByVal ContType As EkEnumeration.CMSContentType, _
										  ByVal GetHtml As Boolean, ByVal PreviewMode As Boolean, _
										  Optional ByVal page As System.Web.UI.Page = Nothing, _
										  Optional ByVal EnablePaging As Boolean = False, _
										  Optional ByRef PagingData As PageRequestData = Nothing) As CollectionResult
		Return LoadContentByMetaData(KeyWordName, KeyWordValue, exactPhrase, FolderID, Recursive, MaxNumber, OrderBy, SortOrder, ContType, GetHtml, _
									 PreviewMode, page, EnablePaging, PagingData, ";", False)
	End Function

	Public Function LoadCollectionItems(ByVal Id As Long, ByVal RetrieveHtml As Boolean, ByVal PreviewMode As Boolean, Optional ByVal page As System.Web.UI.Page = Nothing, Optional ByVal EnablePaging As Boolean = False, Optional ByRef PagingData As PageRequestData = Nothing) As CollectionResult
		' Sets the instance's FilterByLanguage to its ContentLanguage before loading, so the
		' filter stays changed after this call returns.
		Me.FilterByLanguage = Me.ContentLanguage
		Dim domain As String = ""
		Try
			Dim result As New CollectionResult()
			If Not page Is Nothing Then
				domain = page.Request.Url.Host.ToString()
			End If
			' The request host is sent as the domain, and it is an empty string when no page is
			' supplied.
			result.Item = EkContentRef.LoadCollectionItems(Id, RetrieveHtml, PreviewMode, domain, EnablePaging, PagingData)
			If (result.Item Is Nothing) Then
				result.Count = 0
			Else
				result.Count = result.Item.Length
			End If
			Return result
		Catch ex As Exception
			Dim result As New CollectionResult()
			result.Item = New ContentBase(-1) {}
			result.ErrorMessage = ex.Message
			Return result
		Finally

		End Try
	End Function

	''' <summary>
	''' Same flow as the overload above, but the domain is written into the request object before it
	''' is handed to the service, so the caller's request carries the host afterwards. A Nothing
	''' request fails at the Page access and returns the empty-array error result.
	''' </summary>
	Public Function LoadCollectionItems(ByRef request As CollectionRequest) As CollectionResult
		Me.FilterByLanguage = Me.ContentLanguage
		Dim domain As String = ""
		Try
			Dim result As New CollectionResult()
			If Not request.Page Is Nothing Then
				domain = request.Page.Request.Url.Host.ToString()
			End If

			request.Domain = domain

			result.Item = EkContentRef.LoadCollectionItems(request)
			If (result.Item Is Nothing) Then
				result.Count = 0
			Else
				result.Count = result.Item.Length
			End If
			Return result
		Catch ex As Exception
			Dim result As New CollectionResult()
			result.Item = New ContentBase(-1) {}
			result.ErrorMessage = ex.Message
			Return result
		Finally

		End Try
	End Function

#End Region

#Region " Dynamic Teaser and SearchAndReplace Methods"

	Public Function LoadContent(ByVal Id As Long, ByVal Preview As Boolean) As ContentResult
		' Defaults GetAnalyticsData to False.
		Return LoadContent(Id, Preview, False)
	End Function

	Public Function LoadContent(ByVal Id As Long, ByVal Preview As Boolean, ByVal GetAnalyticsData As Boolean) As ContentResult
		Try
			Dim result As New ContentResult()
			' Always requests the Content subtype; Count is 1 when an item comes back and 0 when
			' the service returns Nothing.
			result.Item = EkContentRef.LoadContent(Id, Preview, EkEnumeration.CMSContentSubtype.Content, GetAnalyticsData)
			If (result.Item Is Nothing) Then
				result.Count = 0
			Else
				result.Count = 1
			End If
			Return result
		Catch ex As Exception
			Dim result As New ContentResult()
			result.ErrorMessage = ex.Message
			Return result
		End Try
	End Function

	''' <summary>
	''' Like SearchContent but returns ContentBase items with Count set; on failure Item stays
	''' Nothing.
	''' </summary>
	Public Function LoadSearchResult(ByVal SearchData As SearchContentRequest) As SearchResult
		Try
			Dim result As New SearchResult()
			result.Item = EkContentRef.LoadSearchResult(SearchData)
			If (result.Item Is Nothing) Then
				result.Count = 0
			Else
				result.Count = result.Item.Length
			End If
			Return result
		Catch ex As Exception
			Dim result As New SearchResult()
			result.ErrorMessage = ex.Message
			Return result
		End Try
	End Function

	''' <summary>
	''' TeasersData is ByRef and its Host is overwritten with the page's host name, or an empty
	''' string without a page, before the service call, so the caller sees that change.
	''' </summary>
	Public Function LoadTeasers(ByRef TeasersData As TeasersRequest, Optional ByVal page As System.Web.UI.Page = Nothing) As TeaserResult
		Dim domain As String = ""
		Try
			Dim result As New TeaserResult()
			If Not page Is Nothing Then
				domain = page.Request.Url.Host.ToString()
			End If
			TeasersData.Host = domain
			' The second argument is always passed as an empty string here.
			result.Item = EkContentRef.LoadTeasers(TeasersData, "")
			If (result.Item Is Nothing) Then
				result.Count = 0
			Else
				result.Count = result.Item.Length
			End If
			Return result
		Catch ex As Exception
			Dim result As New TeaserResult()
			result.Item = New ContentBase(-1) {}
			result.ErrorMessage = ex.Message
			Return result
		End Try
	End Function

#End Region

#Region " IndexSearch Methods"

	''' <summary>
	''' The two label defaults are passed through unchanged to the indexing service; on failure Item
	''' becomes a zero-length array so callers can still iterate.
	''' </summary>
	Public Function LoadIndexSearchResults(ByVal XmlConfigID As Long, ByVal WeightedResults As Boolean, ByVal folderID As Long, ByVal recursive As Boolean, ByVal ShowSummary As Boolean, ByVal orderby As String, ByVal order As String, ByVal cSearch As EkAdvanceSearchCol, Optional ByVal label_NoResults As String = "<p>Your search did not match any documents.</p>", Optional ByVal label_hit As String = "* ") As IndexSearchResult
		Try
			Dim result As New IndexSearchResult()
			result.Item = EkXmlIndexingRef.IndexSearchResults(XmlConfigID, WeightedResults, folderID, recursive, ShowSummary, orderby, order, cSearch, label_NoResults, label_hit)
			If (result.Item Is Nothing) Then
				result.Count = 0
			Else
				result.Count = result.Item.Length
			End If
			Return result
		Catch ex As Exception
			Dim result As New IndexSearchResult()
			result.Item = New IndexSearchItems(-1) {}
			result.ErrorMessage = ex.Message
			Return result
		End Try

	End Function


#End Region

#Region " Content Methods"

	''' <summary>
	''' Returns an empty string on any exception, so an empty title can mean either a failed lookup
	''' or a content item whose title is empty.
	''' </summary>
	Public Function GetContentTitle(ByVal contentid As Long) As String
		Dim title As String = ""
		Try
			title = EkContentRef.GetContentTitle(contentid)
			Return title
		Catch ex As Exception
			title = ""
			Return title
		End Try
	End Function

#End Region

End Class
