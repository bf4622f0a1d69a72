' Turns a posted search form into a SearchAssetRequest, and supplies small HTML fragments for
' drawing that form. Populate_AssetRequestObjectFromForm reads checkboxes, keyword boxes, folder
' selections, date ranges and text filters from the posted name/value collection, falling back to
' the current request's form. It then hands the same collection to GetSearchProperties. That
' method scans for keys shaped like ecm..._datatype and turns each filled-in metadata field into a
' SearchItemCustom, placed in one of two arrays on the request. Both methods wrap any failure in a
' new Exception whose message names the method.
Imports System.Text
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Common.EkEnumeration
Imports System.Web

Partial Public Class CustomFields
#Region "Custom meta form field builders"


    ''' <summary>
    ''' Returns a StringBuilder, typed only as Object, holding a colgroup that splits a two-column
    ''' search table into a 40% label column and a 60% input column; callers append it to their own
    ''' table markup.
    ''' </summary>
    Public Shared Function WriteSearchColumns()
        Dim sContent As New StringBuilder
        sContent.Append("<colgroup span=""2""><col width=""40%""><col width=""60%""></colgroup>")
        Return sContent
    End Function


    ''' <summary>
    ''' Returns a StringBuilder with one table row containing a non-breaking space, giving vertical
    ''' spacing between groups of search fields.
    ''' </summary>
    Public Shared Function WriteSectionSeparator()
        Dim sContent As New StringBuilder
        sContent.Append("<tr><td style=""line-height:1em;"">&nbsp;</td></tr>")
        Return sContent
    End Function
    ''' <summary>
    ''' Reports whether MetaOptions matches any trimmed entry of arrofdata, either as raw text or in
    ''' its HTML-decoded form, so an option written as a &amp;amp; b still matches an entry a &amp;
    ''' b. Every element is checked even after a match, and an empty array (UBound of -1) returns
    ''' False.
    ''' </summary>
    Public Shared Function Testselection(ByRef arrofdata As Object, ByVal MetaOptions As Object) As Boolean
        Dim n As Integer = 0
        Testselection = False
        For n = 0 To UBound(arrofdata)
            If (Trim(arrofdata(n)) = MetaOptions) OrElse (Trim(arrofdata(n)) = EkFunctions.HtmlDecode(MetaOptions)) = True Then
                Testselection = True
            End If
        Next
    End Function

#End Region
    ''' <summary>
    ''' Scans every posted key; each key that starts with ecm and ends with _datatype announces one
    ''' metadata field, and its value names the field's data type. The field's other inputs sit
    ''' under the same prefix with the suffixes _CompareType, _MetaDataLowValue and
    ''' _MetaDataHighValue. Filled-in fields become SearchItemCustom entries appended to CustomProps
    ''' for ecmcustom_ keys or AssetProps for ecmsmd_ keys; empty fields are dropped.
    ''' </summary>
    Public Shared Sub GetSearchProperties(ByVal FormReq As Specialized.NameValueCollection, ByRef CustomProps() As SearchItemCustom, ByRef AssetProps() As SearchItemCustom)
        Dim i As Integer
        Dim sKey As String
        Dim sKeyValue As String
        Dim sTemp As String
        Dim oCustomSearchItem As SearchItemCustom
        Dim bAddCriteria As Boolean
        Dim isCustomProperty As Boolean
        Dim bNumber As Boolean = False

        Dim metadataName As String
        Dim metadataValue As String

        Try
            Dim count As Integer = FormReq.Count - 1
            For i = 0 To count
                ' Keys are lowercased, so sTemp is lowercase while the suffix lookups below use
                ' mixed case; those lookups rely on the collection comparing keys without regard
                ' to case, as a default NameValueCollection does.
                sKey = FormReq.GetKey(i).ToLower
                If (sKey.StartsWith("ecm") And sKey.EndsWith("_datatype")) Then
                    oCustomSearchItem = New SearchItemCustom
                    ' sTemp is the field prefix: key ecmcustom_42_datatype gives ecmcustom_42, and
                    ' that field's inputs are then read as ecmcustom_42_MetaDataLowValue and so
                    ' on.
                    sTemp = sKey.Replace("_datatype", "")
                    If sKey.StartsWith("ecmcustom_") Then
                        ' The display name comes from a companion dmsinfo_<id>_PropertyName input
                        ' when one is posted; otherwise the id text itself serves as the name.
                        metadataName = "dmsinfo_" & sTemp.Replace("ecmcustom_", "") & "_PropertyName"

                        If Not (IsNothing(FormReq(metadataName))) Then
                            metadataValue = FormReq(metadataName)
                        Else
                            metadataValue = sTemp.Replace("ecmcustom_", "")
                        End If

                        oCustomSearchItem.SIC_Name = metadataValue
                        ' The remainder after ecmcustom_ must parse as an Int64; anything else
                        ' makes Convert.ToInt64 throw, which the outer Catch rewraps, ending the
                        ' whole scan.
                        oCustomSearchItem.SIC_Id = Convert.ToInt64(sTemp.Replace("ecmcustom_", ""))
                        isCustomProperty = True
                    ElseIf sKey.StartsWith("ecmsmd_") Then
                        oCustomSearchItem.SIC_Name = sTemp.Replace("ecmsmd_", "")
                        isCustomProperty = False
                    End If

                    ' The criterion is assumed usable; each data type below clears this flag when
                    ' its input is empty.
                    bAddCriteria = True
                    Select Case FormReq.Get(i).ToLowerInvariant()
                        Case "boolean"
                            oCustomSearchItem.SearchStyle = SearchItemStyle.Toggle
                            oCustomSearchItem.SearchType_Compare = SearchTypesCompare.Or
                            ' The toggle value is lowercased; if no _CompareType input exists, Get
                            ' returns Nothing and ToLower throws, which surfaces through the outer
                            ' Catch.
                            oCustomSearchItem.SearchText = FormReq.Get(sTemp & "_CompareType").ToLower
                            If oCustomSearchItem.SearchText = "" Then
                                bAddCriteria = False
                            End If
                        Case "date"
                            ' Worked cases for the two bounds. A valid low with a blank high gives
                            ' min = low and max = DateTime.MaxValue.Date, an open upper bound. A
                            ' blank low with a valid high resets min from the MaxValue.Date marker
                            ' to DateTime.MinValue, an open lower bound. With both blank, min and
                            ' max end at MinValue and the criterion is dropped.
                            oCustomSearchItem.SearchStyle = SearchItemStyle.DateRelative
                            metadataValue = FormReq.Get(sTemp & "_MetaDataLowValue")
                            oCustomSearchItem.SearchStringMin = metadataValue
                            If IsDate(metadataValue) Then
                                oCustomSearchItem.SearchDateMin = Convert.ToDateTime(metadataValue)
                            Else
                                ' DateTime.MaxValue.Date marks a missing low bound, so the
                                ' high-bound branch below can tell whether the low value was
                                ' supplied.
                                oCustomSearchItem.SearchDateMin = DateTime.MaxValue.Date
                            End If
                            metadataValue = FormReq.Get(sTemp & "_MetaDataHighValue")
                            oCustomSearchItem.SearchStringMax = metadataValue
                            If IsDate(metadataValue) Then
                                oCustomSearchItem.SearchDateMax = Convert.ToDateTime(metadataValue)
                                If oCustomSearchItem.SearchDateMin = DateTime.MaxValue.Date Then
                                    oCustomSearchItem.SearchDateMin = DateTime.MinValue
                                End If
                            Else
                                If oCustomSearchItem.SearchDateMin = DateTime.MaxValue.Date Then
                                    oCustomSearchItem.SearchDateMin = DateTime.MinValue
                                    oCustomSearchItem.SearchDateMax = DateTime.MinValue
                                Else
                                    oCustomSearchItem.SearchDateMax = DateTime.MaxValue.Date
                                End If
                            End If

                            ' Only the both-blank case leaves MinValue in both bounds, so this is
                            ' the empty-input test.
                            If oCustomSearchItem.SearchDateMin = DateTime.MinValue And oCustomSearchItem.SearchDateMax = DateTime.MinValue Then
                                oCustomSearchItem.SearchType_MinMax = SearchTypesMinMax.IsNotNull
                                bAddCriteria = False
                            Else
                                oCustomSearchItem.SearchType_MinMax = SearchTypesMinMax.Between
                            End If

                        ' Every numeric type name only sets bNumber; the shared range handling
                        ' runs after the Select.
                        Case "number"
                            bNumber = True
                        Case "byte"
                            bNumber = True
                        Case "double"
                            bNumber = True
                        Case "float"
                            bNumber = True
                        Case "integer"
                            bNumber = True
                        Case "long"
                            bNumber = True
                        Case "short"
                            bNumber = True
                        Case "select"
                            oCustomSearchItem.SearchStyle = SearchItemStyle.SelectCriteria
                            oCustomSearchItem.SearchType_Compare = SearchTypesCompare.Or
                            ' Unlike the boolean case, this text is not lowercased. A missing
                            ' input gives Nothing, which VB's = treats as equal to "", so the
                            ' criterion is simply dropped.
                            oCustomSearchItem.SearchText = FormReq.Get(sTemp & "_CompareType")
                            If oCustomSearchItem.SearchText = "" Then
                                bAddCriteria = False
                            End If
                        Case "select1"
                            oCustomSearchItem.SearchStyle = SearchItemStyle.SelectOne
                            oCustomSearchItem.SearchType_Compare = SearchTypesCompare.Or
                            oCustomSearchItem.SearchText = FormReq.Get(sTemp & "_CompareType")
                            If oCustomSearchItem.SearchText = "" Then
                                bAddCriteria = False
                            End If
                        Case Else
                            ' Any unlisted data type is handled as free text taken from the
                            ' low-value box.
                            oCustomSearchItem.SearchStyle = SearchItemStyle.Text
                            oCustomSearchItem.SearchType_Compare = SearchTypesCompare.Or
                            oCustomSearchItem.SearchType_Text = SearchTypes.Or
                            oCustomSearchItem.SearchText = FormReq.Get(sTemp & "_MetaDataLowValue")
                            If oCustomSearchItem.SearchText = "" Then
                                bAddCriteria = False
                            End If
                    End Select

                    ' Numbers mirror the date logic, with Single.MinValue and Single.MaxValue as
                    ' open-bound markers. A low of 5 with a blank high gives the range 5 to
                    ' Single.MaxValue, while both blank leave the marker pair and drop the
                    ' criterion. Bounds are held as Single, which keeps only about seven
                    ' significant digits.
                    If bNumber Then
                        oCustomSearchItem.SearchStyle = SearchItemStyle.NumberRange
                        metadataValue = FormReq.Get(sTemp & "_MetaDataLowValue")
                        oCustomSearchItem.SearchStringMin = metadataValue
                        If EkFunctions.IsNumeric(metadataValue) Then
                            oCustomSearchItem.SearchNumberMin = Convert.ToSingle(metadataValue)
                        Else
                            oCustomSearchItem.SearchNumberMin = Single.MinValue
                        End If
                        metadataValue = FormReq.Get(sTemp & "_MetaDataHighValue")
                        oCustomSearchItem.SearchStringMax = metadataValue
                        If EkFunctions.IsNumeric(metadataValue) Then
                            oCustomSearchItem.SearchNumberMax = Convert.ToSingle(metadataValue)
                        Else
                            oCustomSearchItem.SearchNumberMax = Single.MaxValue
                        End If
                        If oCustomSearchItem.SearchNumberMin = Single.MinValue And oCustomSearchItem.SearchNumberMax = Single.MaxValue Then
                            oCustomSearchItem.SearchType_MinMax = SearchTypesMinMax.IsNotNull
                            bAddCriteria = False
                        Else
                            oCustomSearchItem.SearchType_MinMax = SearchTypesMinMax.Between
                        End If
                    End If

                    ' Each accepted item grows the target array by one with ReDim Preserve; a
                    ' Nothing array is first created with a single slot, so the new item always
                    ' lands in the last index.
                    If bAddCriteria Then
                        If isCustomProperty Then
                            If CustomProps Is Nothing Then
                                ReDim CustomProps(0)
                            Else
                                ReDim Preserve CustomProps(CustomProps.Length)
                            End If
                            CustomProps(CustomProps.Length - 1) = oCustomSearchItem
                        Else
                            If AssetProps Is Nothing Then
                                ReDim AssetProps(0)
                            Else
                                ReDim Preserve AssetProps(AssetProps.Length)
                            End If
                            AssetProps(AssetProps.Length - 1) = oCustomSearchItem
                        End If
                    End If
                End If
                ' bNumber lives outside the loop, so it is cleared after every key; otherwise one
                ' numeric field would turn every later field into a number range.
                bNumber = False
            Next
        Catch ex As Exception
            ' Rewraps any failure as a plain Exception whose message is prefixed with the method
            ' name; only the original message is carried over.
            Throw New Exception("[CustomFields->GetSearchProperties] " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' HTML checkboxes post the value on when ticked and nothing at all when not, so an absent key
    ''' or any other value reads as unchecked. The comparison ignores case.
    ''' </summary>
    Private Shared Function IsFormCheckboxChecked(ByVal oForm As Specialized.NameValueCollection, ByVal sName As String) As Boolean
        Dim sValue As String = oForm.Get(sName)
        If Not sValue Is Nothing Then
            Return ("on" = sValue.ToLower)
        End If
        Return False
    End Function
    ''' <summary>
    ''' Builds a SearchAssetRequest from posted search-form fields, reading the current request's
    ''' form when no collection is passed and a web context exists. Sections run in order: item
    ''' types and archive flags, library kinds, folder list, fallback content types, keyword text,
    ''' search type, folder and recursion, text and date filters, language, editor and teaser
    ''' filters, status, and finally metadata criteria through GetSearchProperties.
    ''' </summary>
    Public Shared Function Populate_AssetRequestObjectFromForm(Optional ByVal PoastBackData As System.Collections.Specialized.NameValueCollection = Nothing) As Common.SearchAssetRequest
        Dim searchAssetRequest As SearchAssetRequest = New SearchAssetRequest
        Try
            Dim ContentTypes As String
            Dim index As Integer
            Dim query As String
            Dim includedFolders As String() = Nothing
            Dim isArchiveEnabled As Boolean

            ' Without a passed collection and outside a valid context, PoastBackData stays
            ' Nothing; the first checkbox read then throws, and the Catch rewraps it.
            If PoastBackData Is Nothing AndAlso EkFunctions.IsContextValid Then
                PoastBackData = System.Web.HttpContext.Current.Request.Form
            End If
            '' search in arc as well or not
            isArchiveEnabled = IsFormCheckboxChecked(PoastBackData, "ecmIncludeArchived")
            ' Each archived flag is on only when its item type and the ecmIncludeArchived box are
            ' both ticked; ticking archived alone selects nothing here.
            searchAssetRequest.SearchContent = IsFormCheckboxChecked(PoastBackData, "ecmCheckboxDocTypeSelectorIncludeContent")
            searchAssetRequest.SearchContentArchived = searchAssetRequest.SearchContent And isArchiveEnabled
            searchAssetRequest.SearchForms = IsFormCheckboxChecked(PoastBackData, "ecmCheckboxDocTypeSelectorIncludeForms")
            searchAssetRequest.SearchFormsArchived = searchAssetRequest.SearchForms And isArchiveEnabled
            searchAssetRequest.SearchAssets = IsFormCheckboxChecked(PoastBackData, "ecmCheckboxDocTypeSelectorIncludeAssets")
            searchAssetRequest.SearchAssetsArchived = searchAssetRequest.SearchAssets And isArchiveEnabled
            searchAssetRequest.AllowFragments = IsFormCheckboxChecked(PoastBackData, "ecmallowfragments")
            ' The all-library box switches on every library kind at once; otherwise each kind
            ' follows its own box, and SearchLibrary is on when any kind is.
            If (IsFormCheckboxChecked(PoastBackData, "ecmIncludeLibrary")) Then
                ''called from saved search and the checked all meta data
                searchAssetRequest.SearchLibraryImages = True
                searchAssetRequest.SearchLibraryFiles = True
                searchAssetRequest.SearchLibraryHyperlinks = True
                searchAssetRequest.SearchLibrary = True
            Else
                searchAssetRequest.SearchLibraryImages = IsFormCheckboxChecked(PoastBackData, "ecmLibImages")
                searchAssetRequest.SearchLibraryFiles = IsFormCheckboxChecked(PoastBackData, "ecmLibFiles")
                searchAssetRequest.SearchLibraryHyperlinks = IsFormCheckboxChecked(PoastBackData, "ecmLibHyperlinks")
                searchAssetRequest.SearchLibrary = searchAssetRequest.SearchLibraryImages Or searchAssetRequest.SearchLibraryFiles _
                Or searchAssetRequest.SearchLibraryHyperlinks Or IsFormCheckboxChecked(PoastBackData, "ecmIncludeLibrary")
            End If

            ' ecmFolderDesc lists candidate folder names separated by commas, and a name is kept
            ' only when its own checkbox ecm<name>_FolderDesc is on. For Alpha, Beta with only
            ' ecmAlpha_FolderDesc ticked, the result is Alpha. Blank names are skipped, and kept
            ' names are re-joined with commas and no spaces.
            Dim requestedTargetFolders As String = ""
            Dim requestedTargetFolder As String
            Dim value As String = PoastBackData.Item("ecmFolderDesc")
            ' Len returns the length, and VB treats a non-zero length as True, so empty text is
            ' skipped.
            If value IsNot Nothing AndAlso Len(value) Then
                includedFolders = Split(value, ",")
                For index = 0 To UBound(includedFolders)
                    requestedTargetFolder = Trim(includedFolders(index))
                    If Len(requestedTargetFolder) Then
                        query = LCase(PoastBackData.Item("ecm" & requestedTargetFolder & "_FolderDesc"))
                        If query IsNot Nothing AndAlso query = "on" Then
                            If Len(requestedTargetFolders) Then
                                requestedTargetFolders = requestedTargetFolders + "," + requestedTargetFolder
                            Else
                                requestedTargetFolders = requestedTargetFolder
                            End If
                        End If
                    End If
                Next
            End If
            searchAssetRequest.TargetFolderDescriptionList = requestedTargetFolders

            ' The plain ecmContentTypes text is parsed only when no item-type checkbox is ticked,
            ' and it is matched by substring.
            If (searchAssetRequest.SearchContent = False) And (searchAssetRequest.SearchForms = False) And (searchAssetRequest.SearchAssets = False) And (searchAssetRequest.SearchLibrary = False) Then
                ContentTypes = PoastBackData.Item("ecmContentTypes")
                If IsNothing(ContentTypes) Then
                    ContentTypes = ""
                End If

                ContentTypes = ContentTypes.ToLower()

                ' The archived phrase is removed before testing for content, since content is a
                ' substring of archived-content. For archived-content,forms, the archived flag is
                ' set, the text becomes ,forms, SearchContent stays False and SearchForms becomes
                ' True.
                If (ContentTypes.IndexOf("archived-content") >= 0) Then
                    searchAssetRequest.SearchContentArchived = True
                    ContentTypes = ContentTypes.Replace("archived-content", "")
                End If

                If (ContentTypes.IndexOf("content") >= 0) Then
                    searchAssetRequest.SearchContent = True
                End If

                If (ContentTypes.IndexOf("archived-forms") >= 0) Then
                    searchAssetRequest.SearchFormsArchived = True
                    ContentTypes = ContentTypes.Replace("archived-forms", "")
                End If

                If (ContentTypes.IndexOf("forms") >= 0) Then
                    searchAssetRequest.SearchForms = True
                End If
            End If

            '' contains both text
            If PoastBackData.Item("ecmSearchText") <> "" Then
                ' Keyword text comes from the first non-empty of ecmSearchText, ecmBasicKeywords
                ' and ecmKeywords; a missing key compares equal to "" in VB, so it counts as
                ' empty.
                searchAssetRequest.SearchText = PoastBackData.Item("ecmSearchText")
            Else
                searchAssetRequest.SearchText = ""
            End If

            '' only takes basic search value
            If (searchAssetRequest.SearchText = "") Then
                If (PoastBackData.Item("ecmBasicKeywords") <> "") Then
                    ' SearchText is empty here, so this yields a space followed by the trimmed
                    ' keywords, and the Trim after it removes the leading space: a posted value of
                    ' news  becomes news.
                    searchAssetRequest.SearchText = searchAssetRequest.SearchText.Trim() + " " + PoastBackData.Item("ecmBasicKeywords").Trim()
                End If
                searchAssetRequest.SearchText = searchAssetRequest.SearchText.Trim()
            End If


            If (searchAssetRequest.SearchText = "") Then
                If (PoastBackData.Item("ecmKeywords") <> "") Then
                    searchAssetRequest.SearchText = searchAssetRequest.SearchText.Trim() + " " + PoastBackData.Item("ecmKeywords").Trim()
                End If
                searchAssetRequest.SearchText = searchAssetRequest.SearchText.Trim()
            End If


            ' A missing search type leaves the request's own value unchanged; an unrecognised
            ' value maps to NotDefined.
            If PoastBackData.Item("ecmsearchtype") <> "" Then
                Select Case PoastBackData.Item("ecmsearchtype").ToLowerInvariant()
                    Case "and"
                        searchAssetRequest.SearchType = EkEnumeration.SearchTypes.And
                    Case "or"
                        searchAssetRequest.SearchType = EkEnumeration.SearchTypes.Or
                    Case "exactphrase"
                        searchAssetRequest.SearchType = EkEnumeration.SearchTypes.ExactPhrase
                    Case "contentid"
                        searchAssetRequest.SearchType = EkEnumeration.SearchTypes.ContentId
                    Case Else
                        searchAssetRequest.SearchType = EkEnumeration.SearchTypes.NotDefined
                End Select
            End If

            ' Folder id and recursion are assigned from the posted text through VB's implicit
            ' conversion; without ecmrecursive, recursion defaults to True.
            searchAssetRequest.FolderID = PoastBackData.Item("frm_folder_id")

            If PoastBackData.Item("ecmrecursive") <> "" Then
                searchAssetRequest.Recursive = PoastBackData.Item("ecmrecursive")
            Else
                searchAssetRequest.Recursive = True
            End If

            ' Title filtering needs both the logic and the text. Comparing a string with Nothing
            ' in VB treats Nothing as "", so empty values also skip it. Unknown logic words fall
            ' back to Or.
            If (PoastBackData.Item("ecmTitleLogic") <> Nothing And PoastBackData.Item("ecmTitle") <> Nothing) Then
                Select Case PoastBackData.Item("ecmTitleLogic").ToLower()
                    Case "and"
                        searchAssetRequest.Title_SearchType = SearchTypesCompare.And
                    Case "contains"
                        searchAssetRequest.Title_SearchType = SearchTypesCompare.InCriteria
                    Case "exactphrase"
                        searchAssetRequest.Title_SearchType = SearchTypesCompare.Exact
                    Case Else
                        searchAssetRequest.Title_SearchType = SearchTypesCompare.Or
                End Select
                searchAssetRequest.Title_SearchText = PoastBackData.Item("ecmTitle")
            End If
            ' The logic word sets the comparison: lessthan gives Less_Than,
            ' lessthanorgreaterthanequals gives Between, greaterthan gives GreaterThan_Equal, and
            ' anything else gives IsNotNull.
            If (PoastBackData.Item("ecmdatecreatedlogic") <> Nothing) Then
                Dim createdDate As DateTime
                Select Case PoastBackData.Item("ecmdatecreatedlogic").ToLower()
                    Case "lessthan"
                        searchAssetRequest.DateCreated_SearchType = SearchTypesMinMax.Less_Than
                    Case "lessthanorgreaterthanequals"
                        searchAssetRequest.DateCreated_SearchType = SearchTypesMinMax.Between
                    Case "greaterthan"
                        searchAssetRequest.DateCreated_SearchType = SearchTypesMinMax.GreaterThan_Equal
                    Case Else
                        searchAssetRequest.DateCreated_SearchType = SearchTypesMinMax.IsNotNull
                End Select
                ' Dates are parsed in the user's culture taken from m_siteRef, allowing extra
                ' inner spaces. A blank or unparsable value leaves the bound as Nothing, which for
                ' DateTime is DateTime.MinValue.
                If (PoastBackData.Item("ecmDateCreatedMin") <> "" AndAlso DateTime.TryParse(PoastBackData.Item("ecmDateCreatedMin").ToString(), New System.Globalization.CultureInfo(m_siteRef.RequestInformationRef.UserCulture).DateTimeFormat, System.Globalization.DateTimeStyles.AllowInnerWhite, createdDate)) Then
                    searchAssetRequest.DateCreated_MinSearchDate = createdDate
                Else
                    searchAssetRequest.DateCreated_MinSearchDate = Nothing
                End If
                createdDate = Nothing
                If (PoastBackData.Item("ecmDateCreatedMax") <> "" AndAlso DateTime.TryParse(PoastBackData.Item("ecmDateCreatedMax").ToString(), New System.Globalization.CultureInfo(m_siteRef.RequestInformationRef.UserCulture).DateTimeFormat, System.Globalization.DateTimeStyles.AllowInnerWhite, createdDate)) Then
                    searchAssetRequest.DateCreated_MaxSearchDate = createdDate
                Else
                    searchAssetRequest.DateCreated_MaxSearchDate = Nothing
                End If
            End If
            ' Modified-date filtering follows the same logic mapping and culture-based parsing as
            ' the created-date block.
            If (PoastBackData.Item("ecmdatemodifiedlogic") <> "") Then
                Dim modifiedDate As DateTime
                Select Case PoastBackData.Item("ecmdatemodifiedlogic").ToLower()
                    Case "lessthan"
                        searchAssetRequest.DateModified_SearchType = SearchTypesMinMax.Less_Than
                    Case "lessthanorgreaterthanequals"
                        searchAssetRequest.DateModified_SearchType = SearchTypesMinMax.Between
                    Case "greaterthan"
                        searchAssetRequest.DateModified_SearchType = SearchTypesMinMax.GreaterThan_Equal
                    Case Else
                        searchAssetRequest.DateModified_SearchType = SearchTypesMinMax.IsNotNull
                End Select
                If (PoastBackData.Item("ecmDateModifiedMin") <> "" AndAlso DateTime.TryParse(PoastBackData.Item("ecmDateModifiedMin").ToString(), New System.Globalization.CultureInfo(m_siteRef.RequestInformationRef.UserCulture).DateTimeFormat, System.Globalization.DateTimeStyles.AllowInnerWhite, modifiedDate)) Then
                    searchAssetRequest.DateModified_MinSearchDate = modifiedDate
                Else
                    searchAssetRequest.DateModified_MinSearchDate = Nothing
                End If
                modifiedDate = Nothing
                If (PoastBackData.Item("ecmDateModifiedMax") <> "" AndAlso DateTime.TryParse(PoastBackData.Item("ecmDateModifiedMax").ToString(), New System.Globalization.CultureInfo(m_siteRef.RequestInformationRef.UserCulture).DateTimeFormat, System.Globalization.DateTimeStyles.AllowInnerWhite, modifiedDate)) Then
                    searchAssetRequest.DateModified_MaxSearchDate = modifiedDate
                Else
                    searchAssetRequest.DateModified_MaxSearchDate = Nothing
                End If
            End If

            ' The comments filter maps logic words the same way as the title filter, but it
            ' requires only the logic field, so the stored text may still be Nothing.
            If (PoastBackData.Item("ecmCommentsLogic") <> "") Then
                Select Case PoastBackData.Item("ecmCommentsLogic").ToLower()
                    Case "and"
                        searchAssetRequest.Comments_SearchType = SearchTypesCompare.And
                    Case "contains"
                        searchAssetRequest.Comments_SearchType = SearchTypesCompare.InCriteria
                    Case "exactphrase"
                        searchAssetRequest.Comments_SearchType = SearchTypesCompare.Exact
                    Case Else
                        searchAssetRequest.Comments_SearchType = SearchTypesCompare.Or
                End Select
                searchAssetRequest.Comments_SearchText = PoastBackData.Item("ecmComments")
            End If
            ' A posted language id is used as given; without one, the site's default content
            ' language applies.
            If (PoastBackData.Item("ecmSearchLanguage") <> "") Then
                If (PoastBackData.Item("ecmSearchLanguage") <> "") Then
                    searchAssetRequest.ItemLanguageID = PoastBackData.Item("ecmSearchLanguage")
                Else
                    If m_siteRef.ContentLanguage <> -1 Then
                        searchAssetRequest.ItemLanguageID = m_siteRef.ContentLanguage
                    Else
                        searchAssetRequest.ItemLanguageID = m_siteRef.DefaultContentLanguage
                    End If
                End If
            Else
                searchAssetRequest.ItemLanguageID = m_siteRef.DefaultContentLanguage
            End If

            ' The last-editor surname filter uses the same logic words as the title and comments
            ' filters.
            If (PoastBackData.Item("ecmCMSLastEditorsLastNameLogic") <> "") Then
                Select Case PoastBackData.Item("ecmCMSLastEditorsLastNameLogic").ToLower()
                    Case "and"
                        searchAssetRequest.LastEditorsLastName_SearchType = SearchTypesCompare.And
                    Case "contains"
                        searchAssetRequest.LastEditorsLastName_SearchType = SearchTypesCompare.InCriteria
                    Case "exactphrase"
                        searchAssetRequest.LastEditorsLastName_SearchType = SearchTypesCompare.Exact
                    Case Else
                        searchAssetRequest.LastEditorsLastName_SearchType = SearchTypesCompare.Or
                End Select
                searchAssetRequest.LastEditorsLastName_SearchText = PoastBackData.Item("ecmCMSLastEditorsLastName")
            End If

            ' A teaser value is matched with Or; with none, the type is set to Exact and no text
            ' is stored.
            If (PoastBackData.Item("ecmCMSTeaser") <> "") Then
                searchAssetRequest.Teaser_SearchText = PoastBackData.Item("ecmCMSTeaser")
                searchAssetRequest.Teaser_SearchType = SearchTypesCompare.Or
            Else
                searchAssetRequest.Teaser_SearchType = SearchTypesCompare.Exact
            End If

            ' Status text is copied as posted and is Nothing when the field is absent.
            searchAssetRequest.ItemStatus_SearchText = PoastBackData.Item("ecmCMSStatus")

            ' The request's two item arrays are passed ByRef, and VB copies property arguments
            ' back after the call. The arrays grown by GetSearchProperties therefore end up on the
            ' request, with new items after any it already held.
            GetSearchProperties(PoastBackData, searchAssetRequest.CustomSearchItems, searchAssetRequest.AssetSearchItems)
        Catch ex As Exception
            ' Uses the same rewrapping as GetSearchProperties, so a failure inside that method
            ' arrives here with both method prefixes in its message.
            Throw New Exception("[CustomFields->Populate_AssetRequestObjectFromForm] " & ex.Message)
        End Try
        Return searchAssetRequest
    End Function
End Class
