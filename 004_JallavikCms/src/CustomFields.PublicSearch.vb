' Builds the HTML for a public search form and returns it in a StringBuilder. WritePublicSearch
' passes a fixed set of options to WritePublicSearchEx. That method writes, in order: client
' script, hidden search fields, a hidden advanced panel of document-type and folder checkboxes,
' then a basic keyword panel laid out horizontally or vertically. When the request asks for
' searchable properties, WritePublicSearchEx sets sadReq.PublicSearch to True and then calls
' WriteSearchProperties, which uses that flag to keep only properties marked MetaAllowSearch. Both
' methods assign the shared fields m_Lang and m_refMsg, so their values stay visible to later
' calls on the class.
Imports System.Web
Imports System.Text
Imports Jallavik.Cms.Common

Partial Public Class CustomFields

	#Region "Member Variables"
    #End Region

	#Region "User Settings"

    ''' <summary>
    ''' Resolves the folder and fetches its custom search properties. It writes them as one table,
    ''' with one WriteSearchProp block per property. When the folder has no properties, the returned
    ''' builder is empty rather than Nothing.
    ''' </summary>
    Public Shared Function WriteSearchProperties(ByVal sadReq As Jallavik.Cms.Common.SearchAssetDispayRequest) As System.Text.StringBuilder

		Dim folderId As Long 
		Dim fontInfoStart As String 
		Dim fontInfoEnd As String 
		Dim align As String = "" 
		Dim eRef As Jallavik.Cms.Content.EkContent 
		Dim sb As StringBuilder 
		Dim data As Object 
		Dim _obj As Object 

        Try

			' The numeric id is only a fallback: any non-empty StartingFolder path replaces it
			' below. For example, id 5 with path "\News" searches the folder found for "\News".
			folderId = sadReq.StartingFolderID 
			fontInfoStart = sadReq.BeginFontInfo 
			fontInfoEnd = sadReq.EndFontInfo 
			eRef = m_SiteRef.EkContentRef 
			sb = New StringBuilder 
            ' m_Lang is shared, so the language set here also applies to any later call that reads
            ' it, and not just to this request.
            m_Lang = sadReq.LangugeID
            SetContentLanguage()

            ' This cell alignment is passed to every WriteSearchProp call: "right" for horizontal
            ' forms and "left" for vertical ones.
            If sadReq.Horizontal = True Then
                align = "right"
            Else
                align = "left"
            End If

            'Get starting folder value
			If sadReq.StartingFolder.Length <> 0 Then 
				folderId = eRef.GetFolderID(sadReq.StartingFolder) 'get folder id by folder path 
			End If

			' data is late-bound, so Count, For Each and the string-keyed lookups such as
			' _obj("DataType") are resolved at run time. Wrapping folderId in parentheses passes a
			' copy, so the callee cannot change the local value even through a ByRef parameter.
			data = eRef.GetCustomSearchProperties((folderId), Nothing, True) 
			If (data.Count > 0) Then 
				sb.Append("<table width=""100%"" id=""custom_group"" class=""jallavikMetadataForm"" >") 
				sb.Append(WriteSearchColumns()) 
				sb.Append("<tbody>") 
				sb.Append(WriteSectionSeparator()) 
				If (data.Count > 0) Then 
					' Each property's field name is "ecmCustom_" plus its ID. For example, ID 12
					' gives "ecmCustom_12", which is the name the posted value arrives under.
					For Each _obj In data 'iterate custom properties
						' When PublicSearch is False, every property is written. When it is True,
						' only properties whose MetaAllowSearch converts to True are written.
						' WritePublicSearchEx always sets True before calling this method.
						If sadReq.PublicSearch = False Then 
							sb.Append(WriteSearchProp(2, _obj("DataType"), _obj("Caption"), "ecmCustom_" & _obj("ID"), _obj("Items"), align, fontInfoStart, fontInfoEnd)) 
						Else 
							If CBool(_obj("MetaAllowSearch")) = True Then 
								sb.Append(WriteSearchProp(2, _obj("DataType"), _obj("Caption"), "ecmCustom_" & _obj("ID"), _obj("Items"), align, fontInfoStart, fontInfoEnd)) 
							End If 
						End If 
					Next 
				End If 
				sb.Append("</tbody>") 
				sb.Append("</table>") 

			End If
            Return sb

        Catch ex As Exception
            ' Any failure, including a Nothing StartingFolder reaching .Length, is raised again as
            ' a plain Exception. Its message is prefixed with the method name, so callers see
            ' "[CustomFields->WriteSearchProperties] " followed by the original message.
            Throw New Exception("[CustomFields->WriteSearchProperties] " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Default form: all fourteen leading flags are True, so every checkbox is shown and checked
    ''' except Include Archived, which is shown unchecked. No folder list, no fieldsets and no
    ''' callback mode are used, and the keyword box posts the page normally.
    ''' </summary>
    Public Shared Function WritePublicSearch(ByVal sadReq As Jallavik.Cms.Common.SearchAssetDispayRequest) As System.Text.StringBuilder
        Return WritePublicSearchEx(sadReq, True, True, True, True, True, True, True, True, True, True, True, True, True, True, False, "", False, "", False, "", False, "", False, True)
    End Function
	''' <summary>
	''' Each XxxBtn/Xxx pair is passed together to MakeSearchCheckBox. TargetFolderDescriptionList
	''' adds folder checkboxes, the Enable*Fieldset flags group checkboxes under optional legends,
	''' and EnableCallBack switches the keyword box and button from page posting to
	''' __LoadSearchResult.
	''' </summary>
	Public Shared Function WritePublicSearchEx(ByVal sadReq As Jallavik.Cms.Common.SearchAssetDispayRequest, ByVal EnableAdvancedLink As Boolean, ByVal EnableContentBtn As Boolean, ByVal EnableContent As Boolean, ByVal EnableFormsBtn As Boolean, ByVal EnableForms As Boolean, ByVal EnableDMSAssetsBtn As Boolean, ByVal EnableDMSAssets As Boolean, ByVal EnableLibImagesBtn As Boolean, ByVal EnableLibImages As Boolean, ByVal EnableLibFilesBtn As Boolean, ByVal EnableLibFiles As Boolean, ByVal EnableLibHyperlinksBtn As Boolean, ByVal EnableLibHyperlinks As Boolean, ByVal EnableArchivedBtn As Boolean, ByVal EnableArchived As Boolean, ByVal TargetFolderDescriptionList As String, Optional ByVal EnableContentFieldset As Boolean = False, Optional ByVal ContentFieldsetLegend As String = "", Optional ByVal EnableLibraryFieldset As Boolean = False, Optional ByVal LibraryFieldsetLegend As String = "", Optional ByVal EnableFolderFieldset As Boolean = False, Optional ByVal FolderFieldsetLegend As String = "", Optional ByVal EnableCallBack As Boolean = False, Optional ByVal RemoveTeaserHtml As Boolean = True, Optional ByVal MaxTeaserLength As Integer = 100, Optional ByVal FormName As String = "") As System.Text.StringBuilder

        ' The shared message reference is created on first use and then reused. It must exist
        ' before the localized labels further down are read.
        If m_refMsg Is Nothing Then
            Dim common As New CommonApi
            m_refMsg = common.EkMsgRef
        End If


		' StartingFolderID wins when it is non-zero. The path is looked up only when the id is 0
		' and the path is neither blank nor "\". So "\" keeps id 0, while "\News" with id 0 is
		' resolved. WriteSearchProperties uses a different rule: any non-empty path overrides the
		' id there.
		Dim folderId As Long = sadReq.StartingFolderID 
		Dim buttonText As String = sadReq.ButtonText 
        Dim buttonImageSrc As String = sadReq.ButtonImageSrc
		Dim fontInfoStart As String = sadReq.BeginFontInfo 
		Dim fontInfoEnd As String = sadReq.EndFontInfo 
		Dim searchableProperties As Boolean = sadReq.ShowSearchableProperties 
		Dim textBoxSize As Integer = 30 
		Dim textBoxMax As Integer = 50 
		Dim sb As StringBuilder = New StringBuilder 
		Dim foldersString As String 
		Dim i As Integer 
		Dim folderElement As String 
		Dim folderSelectText As String 
		Dim folderName As String 
		Dim showDMSAssets As Boolean = True 
		Dim advancedLinkStart As String 
		Dim advancedLinkEnd As String 
		Dim align As String 
		Dim specialText As String 
		Dim betweenLiteral As String 
		Dim breakLiteral As String 
		Dim headerSearchText As String 
		Dim spaceWrapStart As String 
		Dim spaceWrapEnd As String 
		Dim rowStart As String 
		Dim rowEnd As String 
		Dim propertiesStart As String 
		Dim propertiesEnd As String 

        If folderId = 0 Then
            If (sadReq.StartingFolder.Trim() <> "") And (sadReq.StartingFolder <> "\") Then
                Dim contentApi As ContentAPI = New ContentAPI
                folderId = contentApi.EkContentRef.GetFolderID(sadReq.StartingFolder)  'get folder id by folder path 
            End If
        End If

        ' When no asset super types exist, the DMS Assets checkbox is left out entirely. This
        ' happens through showDMSAssets, not through its checked state.
        If EnableDMSAssets Then
            Dim cmsapi As New CommonApi
            Dim assetSuperTypes() As Jallavik.Cms.AssetInfoData = cmsapi.EkContentRef.GetAssetSuperTypes
            If (assetSuperTypes Is Nothing) OrElse (assetSuperTypes.Length = 0) Then
                EnableDMSAssets = False
				showDMSAssets = False 
            End If
        End If

        ' A zero in the request keeps the defaults. For example, TextBoxSize 0 with
        ' TextBoxMaxChars 80 gives a box of size 30 and max 80.
        If sadReq.TextBoxSize <> 0 Then
            textBoxSize = sadReq.TextBoxSize
        End If

        If sadReq.TextBoxMaxChars <> 0 Then
            textBoxMax = sadReq.TextBoxMaxChars
        End If

        ' This must run before the WriteSearchProperties call near the end, so that only
        ' searchable properties appear on this form.
        sadReq.PublicSearch = True


        ' Only non-callback forms get this script. MarkPostBack sets __ekSearchPost (written
        ' further down) to "1". EkMarkPostOnEnter calls it for keyCode 13, which is Enter, and
        ' always returns true so the key press still goes through.
        If EnableCallBack = False Then
            sb.Append("<script type=""text/javascript"">" & ControlChars.NewLine)
            sb.Append("// <!-- " & ControlChars.NewLine)
            sb.Append("var g_AdvancedGroupSelected = true ; " & ControlChars.NewLine)
            sb.Append("var g_enableCmsConstraints = false ; " & ControlChars.NewLine)
            sb.Append("var g_enableAssetConstraints = false ; " & ControlChars.NewLine)
            sb.Append("var g_enableFormReInitializing = false ; " & ControlChars.NewLine)
            sb.Append(" function MarkPostBack() { " & ControlChars.NewLine)
            ' A blank FormName targets the first form on the page. Otherwise the form is found by
            ' that element id.
            If FormName.Trim.Length = 0 Then
                sb.Append("     var activeForm = document.forms[0];")
            Else
                sb.Append("     var activeForm = document.getElementById('" & FormName & "');")
            End If
            sb.Append("     if (typeof activeForm.__ekSearchPost == ""object"") {" & ControlChars.NewLine)
            sb.Append("         activeForm.__ekSearchPost.value = ""1""" & ControlChars.NewLine)
            ' "#" means post back to the same page. Any other target changes the form action and
            ' empties __VIEWSTATE, so the target page does not receive this page's view state.
            If sadReq.TargetPage <> "#" Then
                sb.Append("         activeForm.action = '" & sadReq.TargetPage & "';" & ControlChars.NewLine)
                sb.Append("         var viewstate = document.getElementById('__VIEWSTATE');" & ControlChars.NewLine)
                sb.Append("         if( viewstate != null ) {" & ControlChars.NewLine)
                sb.Append("             viewstate.value = '';" & ControlChars.NewLine)
                sb.Append("         }" & ControlChars.NewLine)
            End If
            sb.Append("     }" & ControlChars.NewLine)
            sb.Append(" }" & ControlChars.NewLine)
            sb.Append("function EkMarkPostOnEnter(item, keys) {" & ControlChars.NewLine)
            sb.Append(" if (item.keyCode==13){MarkPostBack();}" & ControlChars.NewLine)
            sb.Append(" return true;" & ControlChars.NewLine)
            sb.Append("}" & ControlChars.NewLine)
            sb.Append("// -->")
            sb.Append("</script>")
        End If


        ' Both script files are included in both modes. The paths are built from the site's
        ' AppPath.
        sb.Append("<script type=""text/javascript"" src=""" & m_siteRef.AppPath & "java/searchfuncsupport.js""></script>") 'server side
        sb.Append("<script type=""text/javascript"" src=""" & m_siteRef.AppPath & "java/internCalendarDisplayFuncs.js""></script>") 'server side
        sb.Append(fontInfoStart)
        ' The ObjectType query value is HTML-encoded before it is echoed into the attribute.
        ' Without a valid HTTP context, the field is left empty.
        If EkFunctions.IsContextValid Then
            sb.Append("<input type=""hidden"" name=""frm_object_type"" value=""" & HttpUtility.HtmlEncode(System.Web.HttpContext.Current.Request.QueryString("ObjectType")) & """ size=""30"" maxlength=""255"" ID=""frm_object_type"" />")
        Else
            sb.Append("<input type=""hidden"" name=""frm_object_type"" value="""" size=""30"" maxlength=""255"" ID=""frm_object_type"" />")

        End If

        ' These hidden fields carry the fixed search settings: recursive "1", mode "advanced",
        ' asset types "document,unknown", and the folder id resolved above.
        sb.Append("<input type=""hidden"" name=""ecmsearchtext"" size=""30"" maxlength=""255"" />")
        sb.Append("<input type=""hidden"" name=""ecmstartingfolder"" id=""ecmstartingfolder"" value=""" & folderId & """ size=""30"" maxlength=""255"" />")
        sb.Append("<input type=""hidden"" name=""ecmrecursive"" id=""ecmrecursive"" value=""1"" size=""30"" maxlength=""255"" />")
        sb.Append("<input type=""hidden"" name=""ecmsearchmode"" id=""ecmsearchmode"" value=""advanced"" size=""30"" maxlength=""32"" />")
        sb.Append("<input type=""hidden"" name=""ecmContentTypes"" id=""ecmContentTypes"" value="""" size=""30"" maxlength=""32"" />" & ControlChars.NewLine)
        sb.Append("<input type=""hidden"" name=""ecmAssetTypes"" id=""ecmAssetTypes"" value=""document,unknown"" size=""30"" maxlength=""32"" />" & ControlChars.NewLine)

        ' The panel starts hidden. The Advanced link written further down calls
        ' showAdvancedOptionsPanel(true).
        sb.Append("<div id=""advanced_options_panel"" name=""advanced_options_panel"" style=""display:none;"" >" & ControlChars.NewLine)
        ' Mac with IE gets a full-width table, and every fieldset below is skipped for that
        ' combination.
        If IsMac() And IsIE() Then
            sb.Append("<table width=""100%"" class=""center"" class=""jallavikMetadataForm"" >" & ControlChars.NewLine)
        Else
            sb.Append("<table width=""1%"" class=""center"" class=""jallavikMetadataForm"" >" & ControlChars.NewLine)
        End If
        sb.Append("<tbody>" & ControlChars.NewLine)
        sb.Append("<tr>" & ControlChars.NewLine)
        sb.Append("<td>" & ControlChars.NewLine)
        sb.Append("<table width=""100%"" name=""checkbox_document_type_selectors"" class=""jallavikMetadataForm"" >" & ControlChars.NewLine)
        sb.Append("<tbody>" & ControlChars.NewLine)
        sb.Append("<tr>" & ControlChars.NewLine)
        sb.Append("<td nowrap=""nowrap"" class=""center"">" & ControlChars.NewLine)
        ' A fieldset opens only when it is requested, the browser is not Mac IE, and at least one
        ' content checkbox button is enabled. The closing test below must stay identical, or the
        ' markup is left unbalanced.
        If Not (IsMac() And IsIE()) And EnableContentFieldset And (EnableContentBtn Or EnableFormsBtn Or EnableDMSAssetsBtn) Then
            sb.Append("<fieldset>" & ControlChars.NewLine)
            If ContentFieldsetLegend.Length <> 0 Then
                sb.Append("<legend>" & ControlChars.NewLine)
                sb.Append(ContentFieldsetLegend & ControlChars.NewLine)
                sb.Append("</legend>" & ControlChars.NewLine)
            End If
        End If
        ' Values to include
        sb.Append(CustomFieldsApi.MakeSearchCheckBox("ecmCheckboxDocTypeSelectorIncludeContent", "Content", EnableContentBtn, EnableContent, "&nbsp;", False))
        sb.Append(CustomFieldsApi.MakeSearchCheckBox("ecmCheckboxDocTypeSelectorIncludeForms", "Forms", EnableFormsBtn, EnableForms, "&nbsp;", False))
        If showDMSAssets Then
            ' On a Mac, the DMS Assets checkbox is passed False for both flags, whatever the
            ' caller asked for.
            sb.Append(CustomFieldsApi.MakeSearchCheckBox("ecmCheckboxDocTypeSelectorIncludeAssets", "DMS&nbsp;Assets", EnableDMSAssetsBtn And Not IsMac(), EnableDMSAssets And Not IsMac(), "", False))
        End If
        If Not (IsMac() And IsIE()) And EnableContentFieldset And (EnableContentBtn Or EnableFormsBtn Or EnableDMSAssetsBtn) Then
            sb.Append("</fieldset>" & ControlChars.NewLine)
        End If
        ' A separate row for the library checkboxes starts only when a content checkbox row
        ' exists. Otherwise both groups share one cell.
        If EnableContentBtn Or EnableFormsBtn Or EnableDMSAssetsBtn Then
            sb.Append("</td>" & ControlChars.NewLine)
            sb.Append("</tr>" & ControlChars.NewLine)
            sb.Append("<tr>" & ControlChars.NewLine)
            sb.Append("<td nowrap=""nowrap"" class=""center"">" & ControlChars.NewLine)
        End If
        ' The library is always included through this hidden "on" value. Only its images, files
        ' and hyperlinks are offered as choices.
        sb.Append("<input type=""hidden"" name=""ecmCheckboxDocTypeSelectorIncludeLibrary"" value=""on"" />" & ControlChars.NewLine)
        If Not (IsMac() And IsIE()) And EnableLibraryFieldset And (EnableLibImagesBtn Or EnableLibFilesBtn Or EnableLibHyperlinksBtn) Then
            sb.Append("<fieldset>" & ControlChars.NewLine)
            If LibraryFieldsetLegend.Length <> 0 Then
                sb.Append("<legend>" & ControlChars.NewLine)
                sb.Append(LibraryFieldsetLegend & ControlChars.NewLine)
                sb.Append("</legend>" & ControlChars.NewLine)
            End If
        End If
        sb.Append(CustomFieldsApi.MakeSearchCheckBox("ecmLibImages", "Images", EnableLibImagesBtn, EnableLibImages, "&nbsp;&nbsp;", False))
        sb.Append(CustomFieldsApi.MakeSearchCheckBox("ecmLibFiles", "Files", EnableLibFilesBtn, EnableLibFiles, "&nbsp;&nbsp;&nbsp;", False))
        sb.Append(CustomFieldsApi.MakeSearchCheckBox("ecmLibHyperlinks", "Hyperlinks", EnableLibHyperlinksBtn, EnableLibHyperlinks, "&nbsp;", False))
        If Not (IsMac() And IsIE()) And EnableLibraryFieldset And (EnableLibImagesBtn Or EnableLibFilesBtn Or EnableLibHyperlinksBtn) Then
            sb.Append("</fieldset>" & ControlChars.NewLine)
        End If
        sb.Append("</td>" & ControlChars.NewLine)
        sb.Append("</tr>" & ControlChars.NewLine)
        foldersString = "" 'container for folders affected by TargetFolderDescriptionList
        ' The list is comma-separated, with entries of the form "Name" or "Name=bool". For
        ' example, "Events=true, News" renders Events checked and News unchecked, and
        ' foldersString becomes "Events,News". A value that CBool cannot convert, such as "yes",
        ' throws, and nothing here catches it.
        If Len(TargetFolderDescriptionList) <> 0 Then
            Dim folderArray() As String = Split(TargetFolderDescriptionList, ",")
            Dim pos As Integer
            Dim checkedString As String
            Dim folderText As String
            If EnableFolderFieldset And Not (IsMac() And IsIE()) Then
                sb.Append("<tr><td class=""center""><fieldset>" & ControlChars.NewLine)
                If FolderFieldsetLegend.Length <> 0 Then
                    sb.Append("<legend>" & ControlChars.NewLine)
                    sb.Append(FolderFieldsetLegend & ControlChars.NewLine)
                    sb.Append("</legend>" & ControlChars.NewLine)
                End If
                sb.Append("<table width=""100%"" class=""jallavikMetadataForm"" >" & ControlChars.NewLine)
            End If
            For i = 0 To UBound(folderArray)

                checkedString = ""
                folderText = Trim(folderArray(i))
                pos = InStr(folderText, "=")
                If pos > 0 Then 'there are checked= attrib we need to get
                    folderName = Left(folderText, pos - 1)
                    ' "News=" has nothing after the equals sign, so it stays unchecked instead of
                    ' reaching CBool.
                    If Len(folderText) > pos Then
                        checkedString = CustomFieldsApi.MakeCheckedString(CBool(Right(folderText, Len(folderText) - pos)))
                    End If
                Else
                    folderName = folderText
                End If
                ' Empty names are still joined into the list but get no checkbox. For example,
                ' "A," gives foldersString "A," and only one checkbox.
                If Len(foldersString) <> 0 Then
                    foldersString = foldersString & "," & folderName
                Else
                    foldersString = folderName
                End If
                If Len(folderName) <> 0 Then
                    ' The checkbox is named "ecm" + name + "_FolderDesc", so "Events" posts as
                    ' ecmEvents_FolderDesc.
                    sb.Append("<tr><td class=""center""><input type=""checkbox"" name=""ecm" & folderName & "_FolderDesc"" " & checkedString & " /><label for=""ecm" & folderName & "_FolderDesc"" >" & folderName & "&nbsp;Folders&nbsp;Only</label></td></tr>" & ControlChars.NewLine)

                End If
            Next
            If EnableFolderFieldset And Not (IsMac() And IsIE()) Then
                sb.Append("</table>" & ControlChars.NewLine)
                sb.Append("</fieldset></td></tr>" & ControlChars.NewLine)
            End If
        End If
        ' This field lists every parsed folder name, whether or not its checkbox is checked.
        sb.Append("<input type=""hidden"" name=""ecmFolderDesc"" value=""" & foldersString & """ size=""30"" maxlength=""255"" />")
        If EnableArchivedBtn Then
            sb.Append("<tr><td class=""center"">" & ControlChars.NewLine)
            sb.Append(CustomFieldsApi.MakeSearchCheckBox("ecmIncludeArchived", "Include&nbsp;Archived", EnableArchivedBtn, EnableArchived, "&nbsp;", False))
            sb.Append("</td></tr>" & ControlChars.NewLine)
        End If
        sb.Append("</tbody>" & ControlChars.NewLine)
        sb.Append("</table>" & ControlChars.NewLine)
        sb.Append("</td>" & ControlChars.NewLine)
        sb.Append("</tr>" & ControlChars.NewLine)
        sb.Append("</tbody>" & ControlChars.NewLine)
        sb.Append("</table>" & ControlChars.NewLine)
        sb.Append("</div>" & ControlChars.NewLine)

        propertiesStart = ""
        propertiesEnd = ""

        ' Horizontal mode empties the row and cell wrappers so that the options flow inside nobr.
        ' Vertical mode wraps each option in its own row and adds a right-aligned localized
        ' header. fontInfoStart is reused from here on as a cell opener, because the request's
        ' BeginFontInfo was already written above.
        If sadReq.Horizontal Then
            fontInfoStart = ""
            advancedLinkEnd = ""
            advancedLinkStart = ""
            align = "<td nobr>"
            folderElement = ""
            folderSelectText = ""
            rowStart = ""
            rowEnd = ""
            specialText = "&nbsp;"
            betweenLiteral = ""
            breakLiteral = ""
            headerSearchText = ""
            spaceWrapStart = "<nobr>"
            spaceWrapEnd = "</nobr>"
            propertiesStart = "<td class=""center""><table class=""jallavikMetadataForm"" ><tr><td>"
            propertiesEnd = "</td></tr></table></td>"
        Else
            fontInfoStart = "<td>"
            advancedLinkEnd = "</td>"
            advancedLinkStart = "<td width=""33%"">"
            align = "<td width=""39%"">"
            folderElement = "<td></td>"
            folderSelectText = "<td>&nbsp;</td>"
            rowStart = "<tr>"
            rowEnd = "</tr>"
            specialText = ""
            betweenLiteral = "&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;"
            breakLiteral = "<br/>"
            ' The header uses the request's language id. The default button text below uses
            ' GetMessage, which takes no language argument.
            headerSearchText = "<p align=""right"">&#160;" & m_refMsg.GetMessageForLanguage("lbl srch text", sadReq.LangugeID) & "&#160;</p>"
            spaceWrapStart = ""
            spaceWrapEnd = ""
            propertiesStart = "<td>"
            propertiesEnd = "</td>"
        End If
        ' This starts at "0", and only MarkPostBack changes it, to "1".
        sb.Append("<input type=""hidden"" name=""__ekSearchPost"" id=""__ekSearchPost"" value=""0"" />" & ControlChars.NewLine)
        sb.Append("<table class=""center"" id=""basic_group_panel"" name=""basic_group_panel"" class=""jallavikMetadataForm"" style=""display: block ;"">" & ControlChars.NewLine)
        sb.Append("<tbody>" & ControlChars.NewLine)
        sb.Append("<tr>" & ControlChars.NewLine)
        sb.Append("<td width=""10%"" align=""right"">&#160;</td><td>" & ControlChars.NewLine)
        sb.Append("<table width=""100%"" class=""jallavikMetadataForm"">" & ControlChars.NewLine)
        sb.Append("<tbody>" & ControlChars.NewLine)
        sb.Append("<tr>" & ControlChars.NewLine)
        sb.Append(align & spaceWrapStart & ControlChars.NewLine)
        sb.Append(headerSearchText & ControlChars.NewLine)
        sb.Append(advancedLinkEnd & ControlChars.NewLine)
        ' Normal mode submits through MarkPostBack. Callback mode uses a plain button that calls
        ' __LoadSearchResult with page 1 and checks keys through IAjax.ValidateKey.
        If Not EnableCallBack Then
            sb.Append(advancedLinkStart & "<input Onkeypress=""return EkMarkPostOnEnter(event,'34');"" maxlength=""" & textBoxMax & """ size=""" & textBoxSize & """ name=""ecmBasicKeywords"" ID=""ecmBasicKeywords"" />&nbsp;&nbsp;" & ControlChars.NewLine)
            If Len(buttonText) = 0 Then
                buttonText = m_refMsg.GetMessage("lbl srch text")
            End If
            ' When an image source is given, an image input replaces the submit button, and
            ' buttonText serves as its name and title.
            If Len(buttonImageSrc) > 0 Then
                sb.Append("<input type=""image"" onClick=""MarkPostBack();"" src=""" & buttonImageSrc & """ name=""" & buttonText & """ title=""" & buttonText & """ border=""0"" />" & ControlChars.NewLine)
            Else
                sb.Append("<input type=""Submit"" onClick=""MarkPostBack();"" name=""ecmsubmit"" value=""" & buttonText & """ />" & ControlChars.NewLine)
            End If
        Else
            sb.Append(advancedLinkStart & "<input  Onkeypress=""return IAjax.ValidateKey(event);"" maxlength=""" & textBoxMax & """ size=""" & textBoxSize & """ name=""ecmBasicKeywords"" ID=""ecmBasicKeywords"" />&nbsp;&nbsp;" & ControlChars.NewLine)
            If Len(buttonText) = 0 Then
                buttonText = m_refMsg.GetMessage("lbl srch text")
            End If
            If Len(buttonImageSrc) > 0 Then
                sb.Append("<input type=""image"" onclick=""__LoadSearchResult(IAjax.getArguements(),'__ecmcurrentpage=1');"" src=""" & buttonImageSrc & """ name=""" & buttonText & """ title=""" & buttonText & """ border=""0"" />" & ControlChars.NewLine)
            Else
                sb.Append("<input type=""button"" onclick=""__LoadSearchResult(IAjax.getArguements(),'__ecmcurrentpage=1');"" name=""ecmsubmit"" value=""" & buttonText & """ />" & ControlChars.NewLine)
            End If
        End If
        sb.Append(advancedLinkEnd & ControlChars.NewLine)
        sb.Append(folderSelectText & ControlChars.NewLine)
        sb.Append(rowEnd & ControlChars.NewLine)
        sb.Append(rowStart & ControlChars.NewLine)
        sb.Append(folderSelectText & ControlChars.NewLine)
        sb.Append(fontInfoStart) 'normal labels if horizontal
        ' Without search options, hidden fields fix the search type to AND and leave fragments
        ' empty. With them, the user gets AND (checked by default), OR, ExactPhrase and a
        ' partial-words checkbox, with abbreviated labels in horizontal mode.
        If Not sadReq.ShowSearchOptions Then
            sb.Append("<input type=""hidden"" name=""ecmsearchtype"" value=""AND"" />")
            sb.Append("<input type=""hidden"" name=""ecmallowfragments"" value="""" />")
        Else
            sb.Append("<input type=""radio"" name=""ecmsearchtype"" value=""AND"" checked=""true"" />" & IIf(sadReq.Horizontal = True, m_refMsg.GetMessageForLanguage("lbl abbreviation for all the words", sadReq.LangugeID), m_refMsg.GetMessageForLanguage("lbl all the words", sadReq.LangugeID)))
            sb.Append(advancedLinkEnd & ControlChars.NewLine)
            sb.Append(folderSelectText & ControlChars.NewLine)
            sb.Append(fontInfoStart)
            sb.Append(folderSelectText & ControlChars.NewLine)
            sb.Append(rowEnd & ControlChars.NewLine)
            sb.Append(rowStart & ControlChars.NewLine)
            sb.Append(folderSelectText & ControlChars.NewLine)
            sb.Append(fontInfoStart) 'normal labels if horizontal
            sb.Append(specialText)
            sb.Append("<input type=""radio"" name=""ecmsearchtype"" value=""OR"" />" & IIf(sadReq.Horizontal = True, m_refMsg.GetMessageForLanguage("lbl abbreviation for any of the words", sadReq.LangugeID), m_refMsg.GetMessageForLanguage("lbl any of the words", sadReq.LangugeID)) & "")
            sb.Append(advancedLinkEnd & ControlChars.NewLine)
            sb.Append(folderSelectText & ControlChars.NewLine)
            sb.Append(rowEnd & ControlChars.NewLine)
            sb.Append(rowStart & ControlChars.NewLine)
            sb.Append(folderSelectText & ControlChars.NewLine)
            sb.Append(fontInfoStart) 'normal labels if horizontal
            sb.Append(specialText)
            sb.Append("<input type=""radio"" name=""ecmsearchtype"" value=""ExactPhrase"" />" & IIf(sadReq.Horizontal = True, m_refMsg.GetMessageForLanguage("lbl abbreviation for exact phrase", sadReq.LangugeID), m_refMsg.GetMessageForLanguage("lbl exact phrase", sadReq.LangugeID)) & "")
            sb.Append(advancedLinkEnd & ControlChars.NewLine)
            sb.Append(folderSelectText & ControlChars.NewLine)
            sb.Append(rowEnd & ControlChars.NewLine)
            sb.Append(rowStart & ControlChars.NewLine)
            sb.Append(folderSelectText & ControlChars.NewLine)
            sb.Append(fontInfoStart) 'normal labels if horizontal
            sb.Append(specialText)
            sb.Append("<input type=""checkbox"" name=""ecmallowfragments"" />" & IIf(sadReq.Horizontal = True, m_refMsg.GetMessageForLanguage("lbl abbreviation for match partial words", sadReq.LangugeID), m_refMsg.GetMessageForLanguage("lbl match partial words", sadReq.LangugeID)) & "")
            ' The Advanced link is written only inside this branch. So when ShowSearchOptions is
            ' False, it never appears, even if EnableAdvancedLink is True.
            If EnableAdvancedLink Then
                sb.Append(specialText & betweenLiteral & "<span id=""advanced_options_panel_link"" name=""advanced_options_panel_link"" ><a href=""#"" onclick=""showAdvancedOptionsPanel(true);return false;"">Advanced</a></span>" & ControlChars.NewLine)
            End If
            sb.Append(advancedLinkEnd & ControlChars.NewLine)
            sb.Append(folderSelectText & ControlChars.NewLine)
            sb.Append(rowEnd & ControlChars.NewLine)
            ' This leaves a cell open, which both branches below close with "&nbsp;</td>".
            sb.Append(rowStart & folderSelectText & spaceWrapEnd & breakLiteral & fontInfoStart)
        End If

        ' The searchable branch closes the current row and adds a new row for the properties
        ' table. In vertical mode it sits between empty folderElement cells; in horizontal mode it
        ' sits inside its own nested table.
        If searchableProperties Then ' Searchable properties
            sb.Append("&nbsp;</td><td>&nbsp;</td></tr>" & ControlChars.NewLine)
            sb.Append("<tr>" & folderElement & propertiesStart & WriteSearchProperties(sadReq).ToString & propertiesEnd & folderElement & "</tr>")
        Else
            sb.Append("&nbsp;</td>" & folderSelectText & "</tr>" & ControlChars.NewLine)
        End If
        ' These two lines close the inner options table and then the outer basic_group_panel
        ' table, in that order.
        sb.Append("</tbody></table>")
        sb.Append("</td></tr></tbody></table>")

        Return sb
    End Function

#End Region

End Class
