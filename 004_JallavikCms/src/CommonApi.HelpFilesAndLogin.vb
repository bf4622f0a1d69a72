Imports Microsoft.VisualBasic
Imports System
Imports System.Collections.Generic
Imports System.Collections
Imports System.Security
Imports System.Security.Principal
Imports System.Web.Security

Imports Jallavik.Cms.Commerce
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Managers.Localization
Imports Jallavik.Cms.BusinessObjects.Localization
Imports Jallavik.Cms.Core.Common
Imports Jallavik.Cms.Framework.Content
Imports Jallavik.Cms.Search
Imports Jallavik.Cms.Search.Result
Imports Jallavik.Cms.Search.Parameter
Imports Jallavik.Cms.Interfaces.Context
Imports Jallavik.Cms.Interfaces.Environment

Partial Public Class CommonApi
	Inherits CommonApiBase
	Implements IRequestInfoProvider
	#Region "Help"

	''' <summary>
	''' Returns specific derived url to be used with UrlAliasing based off of the Help collectionTopicList.xml
	''' </summary>
	Public Function fetchhelpLink(ByVal MyAlias As String) As String
		Dim _helpPath As String = ""
		Dim MyUrl As String = ""
		Dim mySearchStr As String
		Dim myRetStr As String = ""
		Dim idx As Integer
		Dim stok As String

		Dim _CurrentSiteObj As Site.EkSite = EkSiteRef
		Dim ObjContent As Content.EkContent = EkContentRef

		Dim sLanguage As String = ""
		Dim defLangId As Integer
		Dim lang As Jallavik.Cms.LanguageData

		If EkFunctions.IsContextValid() Then
			_helpPath = System.Web.HttpContext.Current.Request.PhysicalApplicationPath
			_helpPath = _helpPath.ToLower
		End If
		' A Nothing alias compares equal to "" in VB, so it takes the Else branch and becomes an
		' empty string. Any other alias is lower-cased because the topic file is lower-cased too,
		' which makes the later match case-insensitive.
		If MyAlias <> "" Then
			MyAlias = MyAlias.ToLower
		Else
			MyAlias = ""
		End If

		' A language suffix is added only when the configured default content language is not
		' English. For example, XmlLang "de-DE" gives ".de" and the file
		' collectiontopiclist.de.xml, while "en-US" leaves the suffix empty. CInt throws if the
		' setting is not numeric.
		If Not (String.IsNullOrEmpty(System.Configuration.ConfigurationManager.AppSettings("ek_DefaultContentLanguage"))) Then
			defLangId = CInt(System.Configuration.ConfigurationManager.AppSettings("ek_DefaultContentLanguage"))
			lang = _CurrentSiteObj.GetLanguageDataById(defLangId)
			If Not (lang Is Nothing) AndAlso Not (lang.XmlLang.StartsWith("en-")) Then
				'drop language
				sLanguage = "." + lang.XmlLang.Substring(0, 2)

			End If
		End If

		' The physical path is lower-cased, so this match ignores case. When the application
		' already runs inside a workarea folder, the topic file sits directly there; otherwise it
		' is looked for under the workArea subfolder.
		If (_helpPath.IndexOf("workarea") > 0) Then
			_helpPath = _helpPath & "collectiontopiclist" & sLanguage & ".xml"
		Else
			_helpPath = _helpPath & "workArea\collectiontopiclist" & sLanguage & ".xml"
		End If

		'download the collection file when a download location is configured
		If Not (String.IsNullOrEmpty(System.Configuration.ConfigurationManager.AppSettings("ek_helpDownload"))) Then
			' The download URL may hold a version placeholder and gets the same language suffix as
			' the local file, so each language is cached in its own file.
			Dim _clntDownloadHelpPath = System.Configuration.ConfigurationManager.AppSettings("ek_helpDownload")

			' The placeholder is replaced only when it is found past index 1; at index 0 or 1 it
			' stays as written.
			If (_clntDownloadHelpPath.IndexOf("[ek_cmsversion]") > 1) Then
				_clntDownloadHelpPath = _clntDownloadHelpPath.Replace("[ek_cmsversion]", ObjContent.RequestInformation.Version)
			End If
			' Replace changes every ".xml" in the URL. For example, ".../collectiontopiclist.xml"
			' becomes ".../collectiontopiclist.de.xml".
			If sLanguage.Length > 0 Then 'Only try to download non-English languages
				_clntDownloadHelpPath = _clntDownloadHelpPath.Replace(".xml", sLanguage & ".xml")
			End If

			Dim CurFile As New IO.FileInfo(_helpPath)

			' A missing file gets a date 50 days in the past. This makes the refresh test below
			' pass and gives If-Modified-Since a value that is older than any recent server copy.
			Dim LastModifiedDate As DateTime = If(CurFile.Exists, CurFile.LastWriteTime, DateTime.UtcNow.AddDays(-50))

			' The file is refreshed when it is missing or was written at least seven calendar days
			' ago. For example, a file written on day 1 is refetched from day 8 on. The write date
			' plus seven days is compared against the current UTC date.
			If (Not (CurFile.Exists)) Or (LastModifiedDate.AddDays(7).Date() <= DateTime.UtcNow.Date()) Then
				'Do a WebRequest with HTTPGET method
				Dim geturl As Net.HttpWebRequest = Net.HttpWebRequest.Create(_clntDownloadHelpPath)
				' The download waits at most 10 seconds. If-Modified-Since lets the server reply
				' 304; HttpWebRequest raises that as a WebException, which the handler below
				' catches, leaving the cached file in place.
				geturl.Timeout = 10000
				geturl.AllowWriteStreamBuffering = False
				geturl.IfModifiedSince = LastModifiedDate
				Try
					' FileMode.Create truncates any existing file before the copy. The response is
					' copied in 4096-byte chunks until Read returns 0. The last Write, with a
					' count of 0, writes nothing.
					Using res As Net.HttpWebResponse = geturl.GetResponse()
						'Get the stream associated with the response.
						Using receiveStream As IO.Stream = res.GetResponseStream()
							'Here we create an output file for storing the downloaded content.
							Using WrtStream As New IO.FileStream(_helpPath, IO.FileMode.Create)
								'Create read buffer for stream.
								Dim bufferskip As Integer = 4096
								Dim bytebuffer(bufferskip - 1) As Byte
								Dim bytecount As Integer = 1
								While (bytecount > 0)
									bytecount = receiveStream.Read(bytebuffer, 0, bytebuffer.Length)
									'transfer bytes from receive stream to write stream.
									WrtStream.Write(bytebuffer, 0, bytecount)
								End While
							End Using
							' The write time is set after the file stream has closed, so the
							' seven-day window restarts from this download.
							IO.File.SetLastWriteTime(_helpPath, DateTime.UtcNow)
						End Using
					End Using
				Catch webE As Net.WebException
					' When there is no response at all (timeout or name failure) or the server
					' answers 404, the language suffix is dropped so the lookup falls back to the
					' English file. For example, collectiontopiclist.de.xml becomes
					' collectiontopiclist.xml. Any other status code keeps the localized path.
					Dim httpRes As Net.HttpWebResponse = DirectCast(webE.Response, Net.HttpWebResponse)
					If ((httpRes Is Nothing) OrElse (httpRes.StatusCode = Net.HttpStatusCode.NotFound)) Then
						_helpPath = _helpPath.Replace(sLanguage & ".xml", ".xml")
					End If
					If httpRes IsNot Nothing Then
						httpRes.Close()
					End If
				Catch ioE As IO.IOException
					'keep the existing collection file when it can't be written
				Catch accessE As UnauthorizedAccessException
					'keep the existing collection file when it can't be written
				End Try
			End If
		End If

		' The whole file is lower-cased and searched for name="alias" href=", and the characters
		' up to the next quote become the topic. For example, name="rightclick"
		' href="topics/rc.htm" yields topics/rc.htm. GetFileContents returns "" on a read error,
		' which leads to the not-found branch.
		If (IO.File.Exists(_helpPath)) Then
			MyUrl = GetFileContents(_helpPath)
			MyUrl = MyUrl.ToLower
			mySearchStr = "name=""" + MyAlias + """ href="""
			idx = MyUrl.IndexOf(mySearchStr)
			If (idx < 0) Then
				' An alias that is not in the file falls back to the reference page, with the
				' alias passed as a query value.
				myRetStr = "JallavikReferenceWeb.html?alias=" & MyAlias
			Else
				idx = idx + mySearchStr.Length
				stok = MyUrl.Substring(idx, 1)

				' The topic is copied one character at a time and stops at the closing quote of
				' the href value.
				While (stok <> """") And (idx < MyUrl.Length)
					myRetStr = myRetStr & stok
					idx = idx + 1
					stok = MyUrl.Substring(idx, 1)
				End While
			End If
		Else
			' Without a topic file, a fixed alias marks the missing list, so the help page can
			' still be reached.
			myRetStr = "JallavikReferenceWeb.html?alias=NoCollectiontopiclist.xml"
		End If

		'customers can point the help links to an external help site
		If Not (String.IsNullOrEmpty(System.Configuration.ConfigurationManager.AppSettings("ek_helpDomainPrefix"))) Then
			Dim clntHelpPath = System.Configuration.ConfigurationManager.AppSettings("ek_helpDomainPrefix")
			Dim uriPath As New Uri(clntHelpPath)
			If Not (uriPath Is Nothing) AndAlso Not uriPath.IsFile Then
				' This uses the same placeholder rule as the download URL: the version is
				' substituted only when the placeholder is found past index 1.
				If (clntHelpPath.IndexOf("[ek_cmsversion]") > 1) Then
					_helpPath = clntHelpPath.Replace("[ek_cmsversion]", ObjContent.RequestInformation.Version) + myRetStr
				Else
					_helpPath = clntHelpPath + myRetStr
				End If
			Else
				' File URIs are refused and send the user to the help message page with an error
				' flag.
				_helpPath = AppPath + "helpmessage.aspx?error=isfile"
			End If
		Else
			' By default the topic is resolved inside the application's help folder.
			_helpPath = AppPath + "help/" + myRetStr
		End If
		Return (_helpPath)
	End Function

	#End Region

	#Region "Folder/File operations"

	''' <summary>
	''' Create Folder if does not exists
	''' </summary>
	''' <param name="Path">Folder Path</param>
	''' <returns>True if the folder exists or was created</returns>
	''' <remarks>Throws an Exception if error occurs</remarks>
	Public Overridable Function CreateFolder(ByVal Path As String) As Boolean
		' Any failure is rethrown, so callers get an exception rather than a False result.
		' CreateDirectory also creates any missing parent folders.
		Dim RetVal As Boolean = True

		Try

			If Not IO.Directory.Exists(Path) Then
				IO.Directory.CreateDirectory(Path)
			End If

		Catch ex As Exception
			RetVal = False
			Throw ex
		End Try

		Return (RetVal)
	End Function

	''' <summary>
	''' Get list of files for given folder
	''' </summary>
	''' <param name="Path">Folder Path</param>
	''' <returns>Array of files</returns>
	''' <remarks>Throws an Exception if error occurs</remarks>
	Public Overridable Function InfoFolder(ByVal Path As String) As String()
		' This returns full paths of the files directly inside the folder, without subfolders. A
		' missing folder gives an empty array instead of an exception; other errors are rethrown.
		Dim AspFiles() As String

		Try

			If IO.Directory.Exists(Path) Then
				AspFiles = IO.Directory.GetFiles(Path)
			Else
				AspFiles = New String() {}
			End If

		Catch ex As Exception
			AspFiles = Split("", ",")
			Throw ex
		End Try

		Return (AspFiles)
	End Function

	''' <summary>
	''' Read File contents
	''' </summary>
	''' <param name="FullPath">Path to file</param>
	''' <param name="ErrInfo">Receives the error message if the file can't be read</param>
	''' <returns>File contents</returns>
	Public Overridable Function GetFileContents(ByVal FullPath As String, Optional ByRef ErrInfo As String = "") As String

		' Read errors are not thrown. The method returns an empty string and puts the exception
		' message in ErrInfo, and fetchhelpLink relies on that empty result.
		Dim strContents As String = ""
		Dim objReader As IO.StreamReader

		Try
			objReader = New IO.StreamReader(FullPath)
			strContents = objReader.ReadToEnd()
			objReader.Close()
		Catch e As Exception
			ErrInfo = e.Message
		End Try

		Return (strContents)
	End Function

	''' <summary>
	''' Write file (create new or overwrite existing)
	''' </summary>
	''' <param name="Path">Full path to file</param>
	''' <param name="value">Text value to write to file</param>
	''' <returns>True if succesful, otherwise False</returns>
	''' <remarks>Throws an Exception if error occurs</remarks>
	Public Overridable Function WriteFile(ByVal Path As String, ByVal value As String) As Boolean

		' An existing file is deleted first, then recreated with the UTF-8 bytes of value. Only
		' the GetBytes output is written, so no preamble goes into the file. Errors are rethrown.
		Dim RetVal As Boolean = True

		Try

			If IO.File.Exists(Path) Then
				IO.File.Delete(Path)
			End If

			Using fs As IO.FileStream = IO.File.Create(Path)
			Dim info As Byte() = (New System.Text.UTF8Encoding(True)).GetBytes(value)
			fs.Write(info, 0, info.Length)

			fs.Close()
			End Using

		Catch ex As Exception
			RetVal = False
			Throw ex
		End Try

		Return (RetVal)

	End Function

	#End Region

	#Region "Ecm Login code"

	''' <summary>
	''' Displays a manager, admin, and login links in accord with person's membership, permissions, etc.
	''' </summary>
	''' <remarks>This method should only be used for <i>custom</i> login link.</remarks>
	Public Function ecmMemberLogin() As String
		' This is the same as ecmLogin with OnlyMember set to True and every other option left at
		' its default.
		Return ecmLogin(True)
	End Function
	''' <summary>
	''' Displays a manager, admin, and login links in accord with person's membership, permissions, etc.
	''' </summary>
	''' <param name="OnlyMember">Incorporates the <i>onlymember=true</i> query string variable into the link.</param>
	''' <param name="SuppressLogin">Determines whether the help button/link should appear.<i>False</i> causes help button/link to display.</param>
	''' <param name="AutoLogin">Adds the <i>action=autologin</i> query string when true, but only if domains are configured.</param>
	''' <param name="bPromptLogout">Determines if logout action prompts user to confirm logout before logging out.</param>
	''' <param name="eAutoAddType">Adds <i>autoaddtype=<see cref="Common.EkEnumeration.AutoAddUserTypes">eAutoAddType</see></i> querystring variable to the link.</param>
	''' <remarks>The workarea window opens 900 wide by 580 high unless the cookie holds another size.</remarks>
	Public Function ecmLogin(Optional ByVal OnlyMember As Boolean = False, Optional ByVal SuppressLogin As Boolean = False, Optional ByVal AutoLogin As Boolean = False, Optional ByVal bPromptLogout As Boolean = True, Optional ByVal eAutoAddType As Common.EkEnumeration.AutoAddUserTypes = Common.EkEnumeration.AutoAddUserTypes.ANY) As String
		' The method builds an HTML fragment of image links, each opening a popup through the
		' script emitted first. A user logged into this site gets logout, workarea, preview and
		' help links; anyone else gets a login link, built for SSL or plain HTTP, plus help. Any
		' exception replaces the whole output with the message and a method tag.
		Dim strRtrn As New System.Text.StringBuilder
		Dim result As String = String.Empty
		Dim autoaddtype As String = "autoaddtype="
		Dim mypath As String
		Dim serverport As String
		Dim myLogin As String

		' The workarea popup size starts at 900 by 580 and is replaced only by cookie values that
		' parse as integers.
		Dim width As String = "900"
		Dim height As String = "580"
		Dim sUrl As String = "login.aspx"

		Dim myCurrLang As Integer = DefaultContentLanguage
		Dim uapi As New Jallavik.Cms.UserAPI
		Dim autologinstring As String = ""

		Try
			' Request information must exist before EkMessageHelper is built from it, so it is
			' initialized here when still missing.
			InitEcm()
			If (m_RequestInformation Is Nothing) Then
				InitializeRequestInformation()
			End If
			Dim messageHelper As New EkMessageHelper(m_RequestInformation)
			strRtrn.Append(ecmGetPopupScript())

			' The image folder follows the enabled locale's language subtag, so "fr" gives
			' images/fr/. If that folder is absent on disk, or there is no HTTP context and
			' ImgFolder stays empty, the English folder is used.
			Dim imgPathPrefix As String = Me.AppPath & "images/en/"

			Dim enabledLocale As Localization.LocaleData = New Jallavik.Cms.BusinessObjects.Localization.LocaleManager(m_RequestInformation).GetEnabledLocale(m_RequestInformation.ContentLanguage)

			If (enabledLocale IsNot Nothing) Then
				Dim languageTag As String = enabledLocale.Tag.LanguageSubtag

				If (Not String.IsNullOrEmpty(languageTag)) Then
					imgPathPrefix = Me.AppPath & "images/" + languageTag + "/"
				End If
			End If

			Dim ImgFolder As String = ""
			If EkFunctions.IsContextValid() Then
				ImgFolder = System.Web.HttpContext.Current.Server.MapPath(imgPathPrefix)
			End If
			If Not (IO.Directory.Exists(ImgFolder)) Then
				imgPathPrefix = Me.AppPath & "images/en/"
			End If

			' Auto-login is added only when at least one domain exists. A single domain is
			' requested just to test for presence, and any error quietly turns auto-login off.
			If AutoLogin Then
				Try
					Dim domains() As Jallavik.Cms.DomainData = uapi.GetDomains(0, 1) 'this will check to see if there are any domains.  Normally there would only be one so only 1 item is requested
					If Not Information.IsNothing(domains) Then 'We have domains. everyone will autologin
						If domains.Length > 0 Then
							autologinstring = "action=autologin"
						Else
							autologinstring = ""
						End If
					Else
						autologinstring = ""
					End If
				Catch
					autologinstring = ""
				End Try

			End If

			' When ContentLanguage is not -1, it replaces the default content language in the
			' workarea links below.
			If (Not (ContentLanguage = -1)) Then
				myCurrLang = ContentLanguage
			End If

			' The logged-in branch needs a non-zero user id, the first comma-separated entry of
			' the cookie site equal to SitePath, and the IsLoggedIn permission. For example,
			' CookieSite "/site1/,x" matches SitePath "/site1/".
			If (m_RequestInformation.UserId <> 0) AndAlso (m_RequestInformation.CookieSite.Split(","c)(0) = Me.SitePath) AndAlso (Me.EkContentRef.IsAllowed(0, 0, "users", "IsLoggedIn", 0)) Then

				If EkFunctions.IsContextValid() Then
					' The prompting logout opens a LoginScreenWidth by 290 window. The no-prompt
					' variant opens a 1 by 1 window.
					If bPromptLogout Then
						strRtrn.Append("<a href=""" & System.Web.HttpContext.Current.Request.Url.PathAndQuery + "#"" onclick=" & Chr(39) & "ecmPopUpWindow(""" & Me.AppPath & "login.aspx?action=logout"", ""Login"", " & LoginScreenWidth & ", 290, 0, 0);return false;" & Chr(39) & "><img src='" & imgPathPrefix & "btn_logout.gif' alt='" & messageHelper.GetMessage("alt logout button text") & "' title='" & messageHelper.GetMessage("alt logout button text") & "' border='0' /></a><br />")
					Else
						strRtrn.Append("<a href=""" & System.Web.HttpContext.Current.Request.Url.PathAndQuery + "#"" onclick=" & Chr(39) & "ecmPopUpWindow(""" & Me.AppPath & "login.aspx?action=logoutNoPrompt"", ""Login"", 1, 1, 0, 0);return false;" & Chr(39) & "><img src='" & imgPathPrefix & "btn_logout.gif' alt='" & messageHelper.GetMessage("alt logout button text") & "' title='" & messageHelper.GetMessage("alt logout button text") & "' border='0' /></a><br />")
					End If
				End If

				' Workarea and preview links appear only when the folder permissions do not
				' include InMembership.
				If (Not (Me.EkSiteRef.GetPermissions(0, 0, "folder"))("InMembership")) Then
					Dim cookieSize As Integer
					If (ecmCookie("Width") <> "") AndAlso Integer.TryParse(CStr(ecmCookie("Width")), cookieSize) Then
						width = cookieSize.ToString()
					End If
					If (ecmCookie("Height") <> "") AndAlso Integer.TryParse(CStr(ecmCookie("Height")), cookieSize) Then
						height = cookieSize.ToString()
					End If
					If EkFunctions.IsContextValid() Then
						Dim content_redirect_path As String = ""

						' With a FolderPath cookie, the workarea opens on that folder, with the
						' path and id URL-escaped; otherwise it opens on folder 0. In commerce
						' compliance mode the link is made absolute, using https and the current
						' server name.
						If (ecmCookie("FolderPath") <> "") Then
							content_redirect_path = IIf(Me.m_RequestInformation.CommerceSettings.ComplianceMode, "https://" + System.Web.HttpContext.Current.Request.ServerVariables("Server_name") + mypath, "") & Me.AppPath & "workarea.aspx?LangType=" & myCurrLang & "&amp;page=content.aspx&amp;ContentNav=" & Uri.EscapeDataString(CStr(ecmCookie("FolderPath"))) & "&amp;TreeVisible=Content&amp;action=ViewContentByCategory&amp;id=" & Uri.EscapeDataString(CStr(ecmCookie("FolderId")))
						Else
							content_redirect_path = IIf(Me.m_RequestInformation.CommerceSettings.ComplianceMode, "https://" + System.Web.HttpContext.Current.Request.ServerVariables("Server_name") + mypath, "") & Me.AppPath & "workarea.aspx?page=content.aspx&action=ViewContentByCategory&folder_id=0&LangType=" & myCurrLang
						End If

						strRtrn.Append("<a href=""" + content_redirect_path & "#"" onclick=" & Chr(39) & "ecmPopUpWindow(""" + content_redirect_path + """, ""Admin400""," & width & ", " & height & ", 1, 1, event);return false;" & Chr(39) & "><img src='" & imgPathPrefix & "btn_workarea.gif' alt='" & messageHelper.GetMessage("alt workarea button text") & "' title='" & messageHelper.GetMessage("alt workarea button text") & "' border='0' /></a><br />")
						' The preview button shows its exit image while preview mode is on and its
						' enter image otherwise; both open preview.aspx.
						If (m_RequestInformation.PreviewMode) Then
							strRtrn.Append("<a href=""" & System.Web.HttpContext.Current.Request.Url.PathAndQuery + "#"" onclick=" & Chr(39) & "ecmPopUpWindow(""" & Me.AppPath & "preview.aspx"", ""SitePreview"", 1, 1, 1, 1);return false;" & Chr(39) & "><img src='" & imgPathPrefix & "btn_preview_off.gif' alt='" & messageHelper.GetMessage("alt exit main preview button text") & "' title='" & messageHelper.GetMessage("alt exit main preview button text") & "' border='0' /></a><br />")
						Else
							strRtrn.Append("<a href=""" & System.Web.HttpContext.Current.Request.Url.PathAndQuery + "#"" onclick=" & Chr(39) & "ecmPopUpWindow(""" & Me.AppPath & "preview.aspx"", ""SitePreview"", 1, 1, 1, 1);return false;" & Chr(39) & "><img src='" & imgPathPrefix & "btn_preview_on.gif' alt='" & messageHelper.GetMessage("alt enter main preview button text") & "' title='" & messageHelper.GetMessage("alt enter main preview button text") & "' border='0' /></a><br />")
						End If
					End If
				End If
				' The help link here uses the "rightclick" alias and the locale image folder.
				If (Not (SuppressLogin)) Then
					If EkFunctions.IsContextValid() Then
						strRtrn.Append("<a href=""" & System.Web.HttpContext.Current.Request.Url.PathAndQuery + "#"" onclick=" & Chr(39) & "ecmPopUpWindow(""" & fetchhelpLink("rightclick") & """, ""SitePreview"", 600, 500, 1, 1);return false;" & Chr(39) & "><img src='" & imgPathPrefix & "btn_help.gif' alt='" & messageHelper.GetMessage("alt help button text") & "' title='" & messageHelper.GetMessage("alt help button text") & "' border='0' /></a><br />")
					End If
				End If
			Else
				' In the logged-out branch, onlymember=true follows "?ssl=true" with an encoded
				' ampersand when SSL is used; otherwise it starts the query with "?".
				If (OnlyMember) Then
					If (Me.UseSsl) Then
						result = "&amp;onlymember=true"
					Else
						result = "?onlymember=true"
					End If

					If AutoLogin Then
						autologinstring = "&amp;" & autologinstring
					End If
				End If
				' ANY adds no autoaddtype parameter, and AdvancedMember adds autoaddtype=member.
				Select Case eAutoAddType
					Case Common.EkEnumeration.AutoAddUserTypes.ANY
						autoaddtype = ""
					Case Common.EkEnumeration.AutoAddUserTypes.AdvancedMember
						autoaddtype = autoaddtype & "member"

				End Select
				If (Me.UseSsl) Then
					If (Me.SslPort <> 443) Then
						serverport = ":" & Me.SslPort.ToString
					Else
						serverport = ""
					End If

					If (Not (result = "") Or (autologinstring <> "")) And (autoaddtype <> "") Then
						autoaddtype = "&amp;" & autoaddtype
					End If
					' mypath holds ":port" for any server port other than 80. It is used only in
					' the plain-HTTP return URL.
					If EkFunctions.IsContextValid() AndAlso System.Web.HttpContext.Current.Request.ServerVariables("Server_Port") <> 80 Then
						mypath = ":" & System.Web.HttpContext.Current.Request.ServerVariables("Server_Port")
					Else
						mypath = ""
					End If
					' The return URL (myLogin) points back to the current page and query. It uses
					' https plus the SSL port when the request arrived on a secure port, and http
					' plus mypath otherwise. It is escaped and sent as the page parameter.
					If EkFunctions.IsContextValid() AndAlso System.Web.HttpContext.Current.Request.ServerVariables("Server_Port_Secure") Then
						myLogin = "https://" & System.Web.HttpContext.Current.Request.ServerVariables("Server_name") & serverport & System.Web.HttpContext.Current.Request.ServerVariables("path_info") & "?" & System.Web.HttpContext.Current.Request.ServerVariables("query_string")
					Else
						myLogin = "http://" & System.Web.HttpContext.Current.Request.ServerVariables("Server_name") & mypath & System.Web.HttpContext.Current.Request.ServerVariables("path_info") & "?" & System.Web.HttpContext.Current.Request.ServerVariables("query_string")
					End If
					' An extra "&" goes before auto-login, and before autoaddtype unless
					' autoaddtype already starts with an encoded ampersand.
					If (autologinstring <> "") Then
						autologinstring = "&" & autologinstring
					End If
					If (autoaddtype <> "") Then
						If (autoaddtype.IndexOf("&amp;") <> 0) Then
							autoaddtype = "&" & autoaddtype
						End If
					End If
					' If ImageEk2 already contains AppImgPath, it is used as the full image path.
					' Otherwise AppImgPath is prefixed to it.
					If ImageEk2.IndexOf(m_RequestInformation.AppImgPath) > -1 AndAlso EkFunctions.IsContextValid() Then
						'This section is for times when altenate ImagePath is provided and it has the login button
						strRtrn.Append("<a href=""" & System.Web.HttpContext.Current.Request.Url.PathAndQuery + "#"" onclick=" & Chr(39) & "ecmPopUpWindow(""https://" & System.Web.HttpContext.Current.Request.ServerVariables("Server_name") & serverport & AppPath & sUrl & "?ssl=true" & result & autologinstring & autoaddtype & "&page=" & EkFunctions.HtmlEncode(Uri.EscapeDataString(myLogin)) & """, ""Login"", " & LoginScreenWidth & ", 290, 0, 0);return false;" & Chr(39) & "><img src='" & ImageEk2 & "' alt='" & messageHelper.GetMessage("Click here to log in") & "' title='" & messageHelper.GetMessage("Click here to log in") & "' border='0' /></a><br />")
					Else
						'This section is for the standard setup where alternate image path is not provided
						strRtrn.Append("<a href=""" & System.Web.HttpContext.Current.Request.Url.PathAndQuery + "#"" onclick=" & Chr(39) & "ecmPopUpWindow(""https://" & System.Web.HttpContext.Current.Request.ServerVariables("Server_name") & serverport & AppPath & sUrl & "?ssl=true" & result & autologinstring & autoaddtype & "&page=" & EkFunctions.HtmlEncode(Uri.EscapeDataString(myLogin)) & """, ""Login"", " & LoginScreenWidth & ", 290, 0, 0);return false;" & Chr(39) & "><img src='" & m_RequestInformation.AppImgPath & ImageEk2 & "' alt='" & messageHelper.GetMessage("Click here to log in") & "' title='" & messageHelper.GetMessage("Click here to log in") & "' border='0' /></a><br />")
					End If

					' The help link uses the "loginwebsite" alias. Its image comes from
					' AppImgPath, not the locale folder.
					If (Not (SuppressLogin)) Then
						If EkFunctions.IsContextValid() Then
							strRtrn.Append("<a href=""" & System.Web.HttpContext.Current.Request.Url.PathAndQuery + "#"" onclick=" & Chr(39) & "ecmPopUpWindow(""" & fetchhelpLink("loginwebsite") & """, ""SitePreview"", 600, 500, 1, 1);return false;" & Chr(39) & "><img src='" & m_RequestInformation.AppImgPath & "btn_help.gif' alt='" & messageHelper.GetMessage("alt help button text") & "' title='" & messageHelper.GetMessage("alt help button text") & "' border='0' /></a>")
						End If
					End If
				Else

					' Without SSL, result (when set) already opens the query with "?", so each
					' later parameter is joined with "&amp;", and the first parameter present
					' opens the query with "?" instead. For example, with no OnlyMember, AutoLogin
					' true with a domain, and AdvancedMember, the URL is
					' login.aspx?action=autologin&amp;autoaddtype=member.
					If (AutoLogin) And (result <> "") Then
						autologinstring = "&amp;" & autologinstring
					ElseIf AutoLogin Then
						autologinstring = "?" & autologinstring
					End If

					If (Not (result = "") Or (autologinstring <> "")) And (autoaddtype <> "") Then
						autoaddtype = "&amp;" & autoaddtype
					ElseIf autoaddtype <> "" Then
						autoaddtype = "?" & autoaddtype
					End If
					If EkFunctions.IsContextValid() Then
						strRtrn.Append("<a href=""" & System.Web.HttpContext.Current.Request.Url.PathAndQuery + "#"" onclick=" & Chr(39) & "ecmPopUpWindow(""" & Me.AppPath & sUrl & result & autologinstring & autoaddtype & """, ""Login"", " & LoginScreenWidth & ", 290, 0, 0);return false;" & Chr(39) & "><img src='" & m_RequestInformation.AppImgPath & "btn_login.gif' alt='" & messageHelper.GetMessage("Click here to log in") & "' title='" & messageHelper.GetMessage("Click here to log in") & "' border='0' /></a><br />")
						If (Not (SuppressLogin)) Then
							strRtrn.Append("<a href=""" & System.Web.HttpContext.Current.Request.Url.PathAndQuery + "#"" onclick=" & Chr(39) & "ecmPopUpWindow(""" & fetchhelpLink("loginwebsite") & """, ""SitePreview"", 600, 500, 1, 1);return false;" & Chr(39) & "><img src='" & m_RequestInformation.AppImgPath & "btn_help.gif' alt='" & messageHelper.GetMessage("alt help button text") & "' title='" & messageHelper.GetMessage("alt help button text") & "' border='0' /></a>")
						End If
					End If
				End If
			End If

		Catch ex As Exception
			' On any error, the partly built HTML is discarded, and the caller gets the message
			' text in place of the links.
			strRtrn = New System.Text.StringBuilder(ex.Message & " [CommonApi->EcmLogin()]")
		End Try

		Return (strRtrn.ToString())
	End Function

	Function LoadBlogRoll(ByVal ID As Long) As BlogRoll
		Dim _BlogRoll As New BlogRoll
		Try
			' Errors are handed to EkException.ThrowException instead of being rethrown directly.
			_BlogRoll = EkContentRef.BlogRoll(ID)
		Catch ex As Exception
			EkException.ThrowException(ex)
		End Try
		Return (_BlogRoll)
	End Function

	Function LoadBlogRoll(ByVal Path As String) As BlogRoll
		Dim _BlogRoll As New BlogRoll
		Try
			_BlogRoll = EkContentRef.BlogRoll(Path)
		Catch ex As Exception
			EkException.ThrowException(ex)
		End Try
		Return (_BlogRoll)
	End Function

	Function LoadBlog(ByVal path As String, ByVal StartDate As String, ByVal MaxEntries As Integer, ByVal LanguageID As Integer) As BlogData
		Dim _Blog As New BlogData
		Try
			' Exceptions from GetBlog are rethrown unchanged.
			_Blog = EkContentRef.GetBlog(path, StartDate, MaxEntries, LanguageID)
		Catch ex As Exception
			Throw (ex)
		End Try
		Return (_Blog)
	End Function

	''' <summary>
	''' Retreives a <see cref="blogData">Blog</see> from the database, and sets it's start date to the date specified.
	''' </summary>
	Function LoadBlog(ByVal ID As Long, ByVal StartDate As String, ByVal MaxEntries As Integer, ByVal LanguageID As Integer) As BlogData
		' This uses no date range; the next overload then adds a post id of 0 and 0 recent posts.
		Return LoadBlog(ID, StartDate, MaxEntries, LanguageID, EkEnumeration.BlogStartDateRange.NONE)
	End Function


	''' <summary>
	''' Retreives a <see cref="blogData">Blog</see> from the database, and sets it's start date to the date specified.
	''' </summary>
	''' <param name="blogRange">Blog start date range.</param>
	Function LoadBlog(ByVal ID As Long, ByVal StartDate As String, ByVal MaxEntries As Integer, ByVal LanguageID As Integer, ByVal blogRange As EkEnumeration.BlogStartDateRange) As BlogData
		Return LoadBlog(ID, StartDate, MaxEntries, LanguageID, blogRange, 0, 0)
	End Function

	''' <summary>
	''' Retreives a <see cref="blogData">Blog</see> from the database, and sets it's start date to the date specified.
	''' </summary>
	''' <param name="blogRange">Blog start date range.</param>
	''' <remarks>The date range parameter decides which blog content is displayed.</remarks>
	Function LoadBlog(ByVal ID As Long, ByVal StartDate As String, ByVal MaxEntries As Integer, ByVal LanguageID As Integer, ByVal blogRange As EkEnumeration.BlogStartDateRange, ByVal postId As Long, ByVal recentPosts As Integer, Optional ByVal sCategory As String = "") As BlogData
		' An internal admin caller gets posts filtered here by a date mode encoded in MaxEntries.
		' Any other caller gets the pGetBlog result unfiltered, with the original MaxEntries,
		' postId and recentPosts.
		Dim _Blog As New BlogData
		Try
			Dim ObjContent As Content.EkContent = EkContentRef
			If Me.RequestInformationRef.CallerId = EkConstants.InternalAdmin Then
				Dim maxEntry As Integer
				Dim d As DateTime
				Dim _posts As BlogPostData() = CType(Array.CreateInstance(GetType(BlogPostData), 0), BlogPostData())
				Dim _postsList As New ArrayList

				Try
					' A StartDate that cannot be parsed falls back to the current UTC time.
					d = Convert.ToDateTime(StartDate)
				Catch ex As Exception
					d = DateTime.UtcNow
				End Try

				If MaxEntries = -2 Then 'Month
					' Month mode moves the date to the last day of its month, so a February date
					' in a leap year becomes the 29th.
					d = New DateTime(d.Year, d.Month, DateTime.DaysInMonth(d.Year, d.Month))	'assume the last day of the month
					StartDate = d.Date.ToString
				End If
				' Any MaxEntries below 1 requests -3 from pGetBlog. postId and recentPosts are
				' always 0 on this path.
				If MaxEntries < 1 Then
					maxEntry = -3 'unlimited
				Else
					maxEntry = MaxEntries
				End If
				_Blog = ObjContent.pGetBlog(ID, StartDate, maxEntry, LanguageID, blogRange, 0, 0, False, sCategory)
				If Not (_Blog Is Nothing) Then
					_Blog.CurrentDate = d

					' visible counts the posts kept so far and caps the positive and -3 modes.
					' Posts are taken in array order, so MaxEntries 3 with five eligible posts
					' keeps the first three.
					Dim visible As Integer = 0
					For i As Integer = 0 To _Blog.Content.Length - 1
						Dim insert As Boolean = False
						If MaxEntries = 0 Then
							'Show the entries for the day
							If (_Blog.CurrentDate.Subtract(_Blog.Content(i).DateCreated).Days >= 0) Then
								insert = True
							End If
						ElseIf (((MaxEntries > 0) And visible < MaxEntries) Or ((MaxEntries = -3) And (visible < _Blog.PostsVisible))) Then
							If (_Blog.CurrentDate.Subtract(_Blog.Content(i).DateCreated).Days >= 0) Then
								insert = True
							End If
						ElseIf MaxEntries = -1 Then
							' This needs CurrentDate at midnight, as a date-only StartDate gives,
							' because only the post's date part is compared.
							If _Blog.CurrentDate.Equals(_Blog.Content(i).DateCreated.Date) Then
								insert = True
							End If
						ElseIf MaxEntries = -2 Then 'Month
							If (_Blog.Content(i).DateCreated.Month = _Blog.CurrentDate.Date.Month) And (_Blog.Content(i).DateCreated.Year = _Blog.CurrentDate.Date.Year) Then
								insert = True
							End If
						ElseIf MaxEntries = -4 Then 'Year
							If _Blog.Content(i).DateCreated.Year = _Blog.CurrentDate.Date.Year Then
								insert = True
							End If
						End If
						If insert Then
							_postsList.Add(_Blog.Content(i))
							visible += 1
						End If
					Next
					If _postsList.Count > 0 Then
						' When no post matches, Content becomes an empty array, not Nothing.
						_posts = CType(_postsList.ToArray(GetType(BlogPostData)), BlogPostData())
					End If
					_Blog.Content = _posts
				End If
			Else
				_Blog = ObjContent.pGetBlog(ID, StartDate, MaxEntries, LanguageID, blogRange, postId, recentPosts, False, sCategory)
			End If
		Catch ex As Exception
			Throw (ex)
		End Try
		Return (_Blog)
	End Function

	''' <summary>
	''' Returns a string containing the Blog Header
	''' </summary>
	''' <param name="_Blog">This is a BlogData from EkContentRef.Blog(ID) or EkContentRef.Blog(path)</param>
	''' <returns>HTML header for a blog</returns>
	Public Function GetBlogHeader(ByVal _Blog As BlogData) As String
		Dim sb As New System.Text.StringBuilder()
		Try
			' A Nothing blog produces an empty string. Title and Tagline are inserted as they are.
			If Not (_Blog Is Nothing) Then
				sb.Append("<div class=""blogHeader"">")
				sb.Append("   <h1 class=""blogTitle"">" & _Blog.Title & "</h1>")
				sb.Append("   <h2 class=""blogSubhead"">" & _Blog.Tagline & "</h2>")
				sb.Append("</div>")
			End If
		Catch ex As Exception
			EkException.ThrowException(ex)
		End Try
		Return (sb.ToString)
	End Function

	Public Function GetBlogEntries(ByVal _Blog As BlogData, ByVal BlogID As Long, ByVal DateToStart As DateTime, ByVal MaxNumber As Integer, ByVal LanguageID As Integer, ByVal _ShowTitle As Boolean) As String
		Try

			' BlogID and LanguageID are not used. The given blog is rendered with a new empty
			' parameter table, offset 0 and an empty string.
			Dim _CustomParams As New Hashtable

			Return GetBlogEntries(_Blog, DateToStart, MaxNumber, _ShowTitle, 0, "", _CustomParams)
		Catch ex As Exception
			EkException.ThrowException(ex)
			Return (Nothing)
		End Try

	End Function

	Public Function GetBlogEntries(ByVal BlogID As Long, ByVal DateToStart As DateTime, ByVal MaxNumber As Integer, ByVal LanguageID As Integer, ByVal _ShowTitle As Boolean, ByVal _Category As String, ByRef customparams As Hashtable) As String
		Dim _Blog As New BlogData
		Try
			Dim ObjContent As Content.EkContent = EkContentRef

			' The category is stored under "category", replacing any earlier entry. The table
			' belongs to the caller, so the caller sees the change.
			If _Category <> "" Then
				If (EkFunctions.DoesKeyExist(customparams, "category") = True) Then
					customparams.Remove("category")
				End If
				customparams.Add("category", _Category)
			End If
			' The blog is loaded with the start date as text and then rendered with the same date,
			' count and updated parameters.
			_Blog = ObjContent.GetBlog(BlogID, DateToStart.ToString, MaxNumber, LanguageID)

			Return GetBlogEntries(_Blog, DateToStart, MaxNumber, _ShowTitle, 0, "", customparams)
		Catch ex As Exception
			EkException.ThrowException(ex)
			Return (Nothing)
		End Try
	End Function

	#End Region

End Class
