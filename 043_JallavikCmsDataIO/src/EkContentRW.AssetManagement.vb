' Connects EkContentRW to an asset management service and to the asset tables in the database.
' Content status letters are turned into asset states before assets are created in bulk or moved
' between states, and each asset created without error then gets its document metadata recorded.
' Lookups by file name or title run parameterised SQL against the asset and content tables in the
' current content language. Configuration is read from the service into an array with a fixed
' position for each item. Each service call here runs only after EkFunctions.IsContextValid
' returns True; without a context the method skips the call.
#Region "imports"
Imports System.Configuration
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Web
Imports AssetManagement
Imports Jallavik.Cms
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Common.EkConstants
Imports Jallavik.ASM.AssetConfig
Imports Jallavik.ASM.Documents
Imports Jallavik.Cms.DataAccess
Imports Jallavik.Storage
Imports System.Collections.ObjectModel
Imports System.Web.UI.WebControls
Imports Jallavik.Cms.Instrumentation

#End Region

Partial Public Class EkContentRW
	Inherits EkModuleRW
#Region "Member Variables"
	''' <summary>
	''' Service instance shared by CreateMultipleDocuments and GetMultipleViewUI. Each of them
	''' creates it on first use, but only when a request context is valid, so it stays Nothing
	''' outside one. SetAssetState, pGetAssetMgtConfigInfo and GetAssetMgtUserDomain create their
	''' own instance instead.
	''' </summary>
	Private m_refAMS As AssetManagementService

	''' <summary>
	''' Moves an asset into the service state that matches a content status letter. Returns True
	''' when there is no request context and False for an unknown letter. Otherwise it returns the
	''' negation of the last service result, so True means that call reported False. Any
	''' OriginalFolderID other than -1 goes through SetMoveState with that folder's parent folder
	''' path; -1 uses plain SetState.
	''' </summary>
	Private Function SetAssetState(ByVal AssetID As String, ByVal ContentStatus As String, ByVal ContentID As Long, Optional ByVal OriginalFolderID As Long = -1) As Boolean

		If Not (EkFunctions.IsContextValid()) Then
			Return True
		End If
		Dim asset_config_mgr As New AssetManagementService
		Dim published As Boolean = False
		Dim DMSPreStatus As Short = 0

		Try
			' S and T share PreApproval with P here, while CreateMultipleDocuments maps P, S and T
			' to CheckedIn. For example, "S" gives PreApproval here but CheckedIn there.
			Select Case ContentStatus
				Case "A"
					DMSPreStatus = AssetStatus.Checkout
				Case "O"
					DMSPreStatus = AssetStatus.Published
				Case "I"
					DMSPreStatus = AssetStatus.CheckedIn
				Case "P"
					DMSPreStatus = AssetStatus.PreApproval
				Case "M"
					DMSPreStatus = AssetStatus.Approved
				Case "S"
					DMSPreStatus = AssetStatus.PreApproval
				Case "T"
					DMSPreStatus = AssetStatus.PreApproval
				Case "PDF"
					DMSPreStatus = AssetStatus.Pdf
				Case "HTML"
					DMSPreStatus = AssetStatus.Html
				Case Else
					Return False
			End Select

			' Only the checkout, PDF and HTML states read the content record, to pass its
			' PrivateContent value to the service. Every other state is sent as not private.
			If DMSPreStatus = AssetStatus.Checkout Or DMSPreStatus = AssetStatus.Pdf Or DMSPreStatus = AssetStatus.Html Then
				Dim content As Collection = Me.GetContentByID(ContentID, False, False, True)
				If OriginalFolderID <> -1 Then
					' need to use setMoveState, to get hidden assets working, too
					Dim pId As String = ""
					pId = Me.GetFolderParentFolderIdRecursive(OriginalFolderID)
					published = asset_config_mgr.SetMoveState(AssetID, DMSPreStatus, content("PrivateContent"), pId)
				Else
					published = asset_config_mgr.SetState(AssetID, DMSPreStatus, content("PrivateContent"))
				End If
			Else
				' Same move-or-set choice as above, without the content lookup.
				If (OriginalFolderID <> -1) Then
                    Dim pId As String = ""
                    pId = Me.GetFolderParentFolderIdRecursive(OriginalFolderID)
                    published = asset_config_mgr.SetMoveState(AssetID, DMSPreStatus, False, pId)
                Else
                    published = asset_config_mgr.SetState(AssetID, DMSPreStatus, False)
                End If
            End If

			'Do not need copy of Checked Out and PDF Publish File
			If AssetStatus.Checkout = DMSPreStatus Or DMSPreStatus = 8 Or DMSPreStatus = 9 Then
				published = asset_config_mgr.PurgeHistory(AssetID, PurgeHistoryType.AllHistory, AssetStatus.CheckedIn.ToString())
			End If


			Return (Not published)
		Catch ex As Exception
			' After logging, control reaches End Function with no Return, so the caller receives
			' False, the same value as for an unknown status letter.
			EkException.WriteToEventLog("Error setting DMS object state in SetAssetState: " + ex.Message, EventLogEntryType.Warning)
		End Try
	End Function
	''' <summary>
	''' Turns a content status letter into a numeric code held as a string, for example "A" to "3"
	''' and "D" to "4". Any other value, including the "PDF" and "HTML" that SetAssetState accepts,
	''' yields an empty string.
	''' </summary>
	Private Function GetCmsStatus(ByVal ContentStatus As String) As String
		GetCmsStatus = ""
		Select Case ContentStatus
			Case "A"
				GetCmsStatus = "3"
			Case "O"
				GetCmsStatus = "6"
			Case "I"
				GetCmsStatus = "7"
			Case "P"
				GetCmsStatus = "1"
			Case "M"
				GetCmsStatus = "8"
			Case "S"
				GetCmsStatus = "5"
			Case "T"
				GetCmsStatus = "2"
			Case "D"
				GetCmsStatus = "4"
			Case Else
		End Select
	End Function

	''' <summary>
	''' Builds one AssetMetaData per input asset, in input order; an empty input gives an empty
	''' array. The asset type comes from the first supertype entry for the asset's type. The parent
	''' folder path is computed from strFolderID for each asset, so strFolderID must convert to a
	''' Long.
	''' </summary>
	<CLSCompliant(False)> Public Function MakeAssetMetaDataArray(ByVal asset_data() As Common.AssetData, ByVal strFolderID As String) As AssetMetaData()
		Dim rtn(asset_data.Length - 1) As AssetMetaData
		For count As Integer = 0 To asset_data.Length - 1
			rtn(count) = New AssetMetaData
			Dim assetsupertypeInfo() As AssetInfoData = Me.GetAssetSupertypeInfo(asset_data(count).Type)
			With rtn(count)
				.ClientID = Me.GetMyAssetMgtID()
                ' A Multimedia plugin type is reported as Unknown. The change is written onto the
                ' supertype object returned by GetAssetSupertypeInfo itself.
                If DirectCast(assetsupertypeInfo(0), AssetSuperTypeData).PluginType = "Multimedia" Then
                    DirectCast(assetsupertypeInfo(0), AssetSuperTypeData).PluginType = "Unknown"
                End If
                .AssetType = DirectCast(assetsupertypeInfo(0), AssetSuperTypeData).PluginType
				.AssetName = asset_data(count).FileName
				.AssetID = asset_data(count).Id
				.Language = CStr(asset_data(count).Language)
                .ParentFolderPath = Me.GetFolderParentFolderIdRecursive(CLng(strFolderID))
            End With
		Next
		Return rtn
	End Function
	''' <summary>
	''' Creates several assets in one service call and returns one response per service result,
	''' carrying its version and any error message. Returns Nothing when there is no request context
	''' or the service returns no results. An isPrivate of exactly 1 marks every asset private; any
	''' other value marks them all public.
	''' </summary>
	Public Function CreateMultipleDocuments(ByVal asset_data() As Common.AssetData, ByVal ContentStatus As String, ByVal isPrivate As Integer, ByVal FolderID As Long) As ContentResponseData()

		Dim rtn() As ContentResponseData = Nothing
		Dim docTiffXWalk As Hashtable = New Hashtable(2)
		Dim createResult() As CreateMultipleResult
		Dim temp As Integer = 0
		If m_refAMS Is Nothing AndAlso EkFunctions.IsContextValid() Then
			m_refAMS = New AssetManagement.AssetManagementService
		End If
		Dim DMSPreStatus As Short = 0
		Select Case ContentStatus
			Case "A"
				DMSPreStatus = AssetStatus.Checkout
			Case "O"
				DMSPreStatus = AssetStatus.Published
			Case "I"
				DMSPreStatus = AssetStatus.CheckedIn
			Case "P"
				DMSPreStatus = AssetStatus.CheckedIn
			Case "M"
				DMSPreStatus = AssetStatus.Approved
			Case "S"
				DMSPreStatus = AssetStatus.CheckedIn
			Case "T"
				DMSPreStatus = AssetStatus.CheckedIn
			Case "PDF"
				DMSPreStatus = AssetStatus.Pdf
			Case "HTML"
				DMSPreStatus = AssetStatus.Html
			' An unrecognised status is not rejected here; it is passed on to the service as the
			' error state.
			Case Else
				DMSPreStatus = AssetStatus.error
		End Select
		If EkFunctions.IsContextValid() Then
			If isPrivate = 1 Then
				' FolderID is widened to the String parameter of MakeAssetMetaDataArray, which
				' converts it back with CLng.
				createResult = Me.m_refAMS.CreateMultiple(MakeAssetMetaDataArray(asset_data, FolderID), DMSPreStatus, True)
			Else
				createResult = Me.m_refAMS.CreateMultiple(MakeAssetMetaDataArray(asset_data, FolderID), DMSPreStatus, False)
			End If
			If (IsNothing(createResult) = False AndAlso createResult.Length > 0) Then
				ReDim rtn(createResult.Length - 1)

				While temp < createResult.Length
					rtn(temp) = New ContentResponseData()
					rtn(temp).AssetVersion = createResult(temp).Version()
					rtn(temp).ErrorMessage = createResult(temp).ErrorMessage()
					' Metadata is recorded only for results with an empty error message, with an
					' empty string as the third argument. Failed items still get a response entry,
					' so rtn stays aligned by index with createResult.
					If rtn(temp).ErrorMessage = "" Then
						Me.SetDocumentMetaData(createResult(temp).AssetID(), rtn(temp).AssetVersion, "", FolderID)
					End If
					temp = temp + 1
				End While
			End If
		End If

		Return rtn
	End Function
	''' <summary>
	''' Asks the service for view UI strings for the given assets and versions. An Image edit
	''' request gets the image view selection UI; every other Image or PageMap request gets the
	''' Image UI in edit or view mode. Any other UI type, a missing request context or any exception
	''' yields Nothing.
	''' </summary>
	Public Function GetMultipleViewUI(ByVal AssetIds() As String, ByVal AssetVersions() As String, ByVal myUiType As EkEnumeration.EnUiType, ByVal stanceType As EkEnumeration.EnInstanceType) As String()
		Dim result As String() = Nothing
		Try
			If m_refAMS Is Nothing AndAlso EkFunctions.IsContextValid() Then
				m_refAMS = New AssetManagement.AssetManagementService
			End If
			If EkFunctions.IsContextValid() Then
				Select Case myUiType
					Case EkEnumeration.EnUiType.Image
						If stanceType = EkEnumeration.EnInstanceType.Edit Then
							'View select
							result = m_refAMS.GetMultipleViewUI(AssetIds, InstanceType.Edit, AssetVersions, UIType.ImageViewSelection)
						Else
							'Read
							result = m_refAMS.GetMultipleViewUI(AssetIds, InstanceType.View, AssetVersions, UIType.Image)
						End If

					Case EkEnumeration.EnUiType.PageMap
						'Nothing here at the moment, but should be later
						If stanceType = EkEnumeration.EnInstanceType.Edit Then
							'Add Page and print options
							'Select Alignment from images to put --> this could be an issue
							result = m_refAMS.GetMultipleViewUI(AssetIds, InstanceType.Edit, AssetVersions, UIType.Image)
						Else
							'Image Selected, or download button
							result = m_refAMS.GetMultipleViewUI(AssetIds, InstanceType.View, AssetVersions, UIType.Image)
						End If
				End Select
			End If
		Catch ex As Exception
			'swallow exception
			result = Nothing
		End Try

		Return result
	End Function

	''' <summary>
	''' Finds a content item whose text contains AssetId, using LIKE with a wildcard on each side,
	''' and returns its id, its title and the email_address1 of the user joined on user_id. No
	''' matching row returns Nothing. A Nothing AssetId is sent as DBNull, and size -1 declares
	''' nvarchar(max).
	''' </summary>
	Public Function GetPdfNotification(ByVal AssetId As String) As Common.NotificationData
		Dim notification As Common.NotificationData = Nothing
		Using connection As New SqlConnection(Me.m_RequestInfo.ConnectionString)
			Using command As New SqlCommand("select c.content_id,c.content_title,u.email_address1 from content c,users u where c.content_text like '%' + @content_text + '%' and c.user_id=u.user_id", connection)
				command.CommandType = CommandType.Text
				command.Parameters.Add("@content_text", SqlDbType.NVarChar, -1).Value = If(CObj(AssetId), DBNull.Value)
				connection.Open()
				Dim reader As SqlDataReader = command.ExecuteReader
				' Only the first row is read. The query has no ORDER BY, so when several items
				' contain the id, the database's row order decides which one is returned.
				If reader.Read Then
					notification = New Common.NotificationData
					notification.ContentId = CLng(reader("content_id"))
					notification.ContentTitle = EkFunctions.ReadDbString(reader("content_title"))
					notification.EmailAddress = EkFunctions.ReadDbString(reader("email_address1"))
				End If
			End Using
		End Using
		Return notification
	End Function
	''' <summary>
	''' Finds the asset in the given folder whose handle equals fileName in the current content
	''' language, optionally limited to items in one taxonomy. With several matches the last row
	''' read wins, and no match returns Nothing. ID holds the content id read as a string.
	''' </summary>
	Public Function GetAssetDataBasedOnFileName(ByVal fileName As String, ByVal folderID As Long, ByVal Optional taxonomyID As Long = -1) As Jallavik.ASM.AssetConfig.AssetData
		Dim foundAsset As Jallavik.ASM.AssetConfig.AssetData = Nothing
		Dim strSQL As String = ""

		Try
			strSQL = "select handle,c.content_title,c.content_id from AssetDataTable "
			strSQL &= "inner join content c on c.content_language = astLanguage and c.asset_id = id and c.folder_id=@folderID  "
			' The taxonomy join and the @taxonomyID parameter are both added only when taxonomyID
			' is not -1, so the two checks must stay in step.
			If (taxonomyID <> -1) Then
				strSQL &= "inner join taxonomy_item_tbl ti on c.content_id = ti.taxonomy_item_id and  ti.taxonomy_id = @taxonomyID and ti.taxonomy_item_language  = @ContLang "
			End If

			strSQL &= "where handle = @fileName and astLanguage = @ContLang"
			Using connection As DbConnection = Me.GetDBConnection()
				Using command As DbCommand = Me.GetDBCommand(connection, strSQL)
					command.CommandType = CommandType.Text
					command.Parameters.Add(SqlDbParameter.SqlInParameter("@folderID", folderID, DbType.Int64, 8))
					command.Parameters.Add(SqlDbParameter.SqlInParameter("@ContLang", DirectCast(m_RequestInfo.ContentLanguage, Object), DbType.Int32, 4))
					If (taxonomyID <> -1) Then
						command.Parameters.Add(SqlDbParameter.SqlInParameter("@taxonomyID", taxonomyID, DbType.Int64, 8))
					End If
					command.Parameters.Add(SqlDbParameter.SqlInParameter("@fileName", DirectCast(fileName, Object), DbType.String, 100))
					connection.Open()
					' The cast requires GetDBCommand to produce a SqlClient command; any other
					' reader type makes DirectCast throw, and the error reaches the caller.
					Using reader As SqlDataReader = DirectCast(command.ExecuteReader(), SqlDataReader)
						While reader.Read()
							foundAsset = New Jallavik.ASM.AssetConfig.AssetData
							foundAsset.Name = EkFunctions.ReadDbString(reader("content_title"))
							foundAsset.PublishName = EkFunctions.ReadDbString(reader("handle"))
							foundAsset.ID = EkFunctions.ReadDbString(reader("content_id"))
						End While
					End Using
				End Using
			End Using
		Catch ex As Exception
			' No match returns Nothing. A query error is passed on to the caller.
			Throw
		End Try
		Return foundAsset

	End Function
	''' <summary>
	''' Runs the same query as GetAssetDataBasedOnFileName but matches on content_title instead of
	''' handle. Returns True if the reader yields any row.
	''' </summary>
	Public Function GetAssetDataBasedOnFileNameWithoutExt(ByVal fileName As String, ByVal folderID As Long, ByVal Optional taxonomyID As Long = -1) As Boolean
		Dim exists As Boolean = False
		Dim strSQL As String = ""
		Try
			strSQL = "select handle,c.content_title,c.content_id from AssetDataTable "
			strSQL &= "inner join content c on c.content_language = astLanguage and c.asset_id = id and c.folder_id=@folderID  "
			If (taxonomyID <> -1) Then
				strSQL &= "inner join taxonomy_item_tbl ti on c.content_id = ti.taxonomy_item_id and  ti.taxonomy_id = @taxonomyID and ti.taxonomy_item_language  = @ContLang "
			End If

			strSQL &= "where content_title = @fileName and astLanguage = @ContLang"
			Using connection As DbConnection = Me.GetDBConnection()
				Using command As DbCommand = Me.GetDBCommand(connection, strSQL)
					command.CommandType = CommandType.Text
					command.Parameters.Add(SqlDbParameter.SqlInParameter("@folderID", folderID, DbType.Int64, 8))
					command.Parameters.Add(SqlDbParameter.SqlInParameter("@ContLang", DirectCast(m_RequestInfo.ContentLanguage, Object), DbType.Int32, 4))
					If (taxonomyID <> -1) Then
						command.Parameters.Add(SqlDbParameter.SqlInParameter("@taxonomyID", taxonomyID, DbType.Int64, 8))
					End If
					command.Parameters.Add(SqlDbParameter.SqlInParameter("@fileName", DirectCast(fileName, Object), DbType.String, 100))
					connection.Open()
					Using reader As SqlDataReader = DirectCast(command.ExecuteReader(), SqlDataReader)
						While reader.Read()
							exists = True
						End While
					End Using
				End Using
			End Using
		Catch ex As Exception
			' A query error is passed on to the caller instead of reporting no match.
			Throw
		End Try
		Return exists

	End Function
#End Region
	''' <summary>
	''' Public wrapper that hands any failure to EkException.ThrowException. Nothing is returned
	''' only if that call comes back without throwing.
	''' </summary>
	Public Function GetAssetMgtConfigInfo() As AssetConfigInfo()
		Try
			Return Me.pGetAssetMgtConfigInfo()
		Catch ex As Exception
			EkException.ThrowException(ex)
			Return Nothing
		End Try

	End Function

    ''' <summary>
    ''' Returns the service's user domain, or an empty string when there is no request context or
    ''' the call throws.
    ''' </summary>
    Public Function GetAssetMgtUserDomain() As String
        Try
            If (EkFunctions.IsContextValid()) Then
                Return New AssetManagementService().GetUserDomain()
            End If
        Catch ex As Exception
           ' throw away
        End Try
        Return ""
    End Function

	''' <summary>
	''' Delegates to pSetAssetMgtConfigInfo. If an exception is handed to ThrowException and that
	''' call returns, End Function yields False.
	''' </summary>
	Public Function SetAssetMgtConfigInfo(ByVal asset_config() As AssetConfigInfo) As Boolean

		Try
			Return Me.pSetAssetMgtConfigInfo(asset_config)
		Catch ex As Exception
			EkException.ThrowException(ex)
		End Try


	End Function
	''' <summary>
	''' Reads configuration from the service with a forced read and places each recognised item at a
	''' fixed index, so callers find an item by position, not by its Tag. Returns Nothing without a
	''' request context.
	''' </summary>
	Private Function pGetAssetMgtConfigInfo() As AssetConfigInfo()
		If (Not (EkFunctions.IsContextValid())) Then
			Return Nothing
		End If

		' Twelve slots, indexes 0 to 11, are allocated, but index 11 is never filled.
		Dim rtn(11) As AssetConfigInfo
		Dim aci As AssetConfigInfo
		Dim count As Integer = 0

		Try

			'gets the data from server end this can cause speed issues
			Dim aci_c() As AssetManagementConfig

			Dim asset_config_mgr As AssetManagementService = New AssetManagementService
			aci_c = asset_config_mgr.GetForceReadConfigData(True)
			' Config types with no matching Case are skipped, and a type the service does not
			' return leaves its slot Nothing. A repeated type overwrites the earlier entry.
			For i As Integer = 0 To aci_c.Length - 1

				Select Case (aci_c(i).ConfigType)
					Case ConfigType.Barton_DMS_AssetLibrary_CatalogLocation_d30292D
						aci = New AssetConfigInfo()
						aci.Tag = AsetConfigType.Catalog
						aci.Description = "Index Server catalog location used to keep indexing info"
						aci.Value = aci_c(i).ConfigData
						rtn(0) = aci
					Case ConfigType.Barton_DMS_AssetLibrary_CatalogName_d30292C
						aci = New AssetConfigInfo()
						aci.Tag = AsetConfigType.CatalogName
						aci.Description = "Index Server catalog name used for indexing Assets"
						aci.Value = aci_c(i).ConfigData
						rtn(1) = aci
					Case ConfigType.Dms_DefaultAppDomain
						aci = New AssetConfigInfo()
						aci.Tag = AsetConfigType.DefaultAppDomain
						aci.Description = "AppDomain under which CMS is running ex: www.jallavik.example"
						aci.Value = aci_c(i).ConfigData
						rtn(2) = aci
					Case ConfigType.Dms_DefaultMimeTypes
						aci = New AssetConfigInfo()
						aci.Tag = AsetConfigType.MimeTypes
						aci.Description = "File types supported for upload by the CMS system"
						aci.Value = aci_c(i).ConfigData
						rtn(3) = aci
					' The temporary folder goes to index 5 and the draft location to index 4, so
					' slot order does not follow the order of the Cases.
					Case ConfigType.Dms_TemporaryAssetStorageFolder
						aci = New AssetConfigInfo()
						aci.Tag = AsetConfigType.TemporaryDirectoryName
						aci.Description = "Temporary directory name where assets are placed during content update"
						aci.Value = aci_c(i).ConfigData
						rtn(5) = aci
					Case ConfigType.Dms_DraftStorageLocation
						aci = New AssetConfigInfo()
						aci.Tag = AsetConfigType.DraftDirectoryLocation
						aci.Description = "Secure storage location for non published assets"
						' Forward slashes become backslashes, for example a/b/c becomes a\b\c.
						aci.Value = aci_c(i).ConfigData.Replace("/", "\")
						rtn(4) = aci
					Case ConfigType.Dms_TemporaryStorage_AuthorizedUser
						aci = New AssetConfigInfo()
						aci.Tag = AsetConfigType.TempDirectoryUser
						aci.Description = "User allowed to write the file in to temporary directory"
						aci.Value = aci_c(i).ConfigData
						rtn(6) = aci
					Case ConfigType.Dms_TemporaryStorage_PasswordOfAuthorizedUser
						aci = New AssetConfigInfo()
						aci.Tag = AsetConfigType.TempDirectoryPassword
						aci.Description = "Password of the user allowed to write temporary directory"
						aci.Value = aci_c(i).ConfigData
						rtn(7) = aci
					Case ConfigType.Dms_UserDomains
						aci = New AssetConfigInfo()
						aci.Tag = AsetConfigType.TempDirectoryDomain
						aci.Description = "User domain against which you should validate"
						aci.Value = aci_c(i).ConfigData
						rtn(8) = aci
					Case ConfigType.Dms_TemporaryStorage_LoadBalanced
						aci = New AssetConfigInfo()
						aci.Tag = AsetConfigType.LoadBalanced
						aci.Description = "Enables load balancing of assets, Set to 1 to enable"
						aci.Value = aci_c(i).ConfigData
						rtn(9) = aci
					Case ConfigType.PDF_GENERATOR
						aci = New AssetConfigInfo()
						aci.Tag = AsetConfigType.PdfGenerator
						aci.Description = "When setting up local PDF generation, use the PdfGenerator parameter in the AssetManagement.Config file to provide the location of the local PDF generator"
						aci.Value = aci_c(i).ConfigData
						rtn(10) = aci
				End Select
			Next

		Catch ex As Exception
			' If ThrowException returns, the partly filled array is still trimmed and returned.
			EkException.ThrowException(ex)
		End Try

		' Trims the array to 11 elements, indexes 0 to 10, dropping the unused twelfth slot while
		' keeping the filled ones.
		ReDim Preserve rtn(10)
		Return rtn

	End Function

End Class
