' Covers custom field and search rendering. Instance members fetch editable field assignments and
' fields by folder, and run ProcessCustomFields for a folder. Shared members build search forms
' and metadata edit and view output, and turn posted search values into request objects or
' SearchItemCustom arrays. Results come back mostly as String or StringBuilder text. Three members
' have untyped parameters or no declared return type, so they deal in Object.
Namespace API
    ''' <summary>
    ''' Wrapper over the custom field API. Instance methods take CustomFieldsAPIInstance and restore
    ''' the acting user in a Finally block, so the restore runs even when the call throws. The
    ''' Shared methods forward straight to Jallavik.Cms.CustomFields and never touch the acting
    ''' user.
    ''' </summary>
    Public Class CustomFields
        Inherits Common

        ''' <summary>
        ''' Takes no arguments; its only work is the implicit call to the base class's parameterless
        ''' constructor.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' restoreActualUserID is given the CustomField instance type here, not the Content type
        ''' used by the content wrappers.
        ''' </summary>
        Public Function AddNewEditableCustomFieldAssignments(ByVal parentfolderid As Long) As String
            Try
                customFieldAPI = CustomFieldsAPIInstance
                Return customFieldAPI.AddNewEditableCustomFieldAssignments(parentfolderid)
            Finally
                restoreActualUserID(CmsApi.InstanceType.CustomField)
            End Try
        End Function

        ''' <summary>
        ''' Returns a VB Collection, which is indexed from 1, holding whatever GetFieldsByFolder
        ''' builds for the folder and language.
        ''' </summary>
        Public Function GetFieldsByFolder(ByVal FolderID As Long, ByVal LanguageID As Integer) As Collection
            Try
                customFieldAPI = CustomFieldsAPIInstance
                Return customFieldAPI.GetFieldsByFolder(FolderID, LanguageID)
            Finally
                restoreActualUserID(CmsApi.InstanceType.CustomField)
            End Try
        End Function

        Public Shared Function WriteLibrarySearchExtended(ByVal folderId As Long) As System.Text.StringBuilder
            Return Jallavik.Cms.CustomFields.WriteLibrarySearchExtended(folderId)
        End Function

        ''' <summary>
        ''' The public name differs from the forwarded one: SearchAllAssets calls
        ''' ecmSearchAllAssets.
        ''' </summary>
        Public Shared Function SearchAllAssets(ByVal sadReq As Jallavik.Cms.Common.SearchAssetDispayRequest) As System.Text.StringBuilder
            Return Jallavik.Cms.CustomFields.ecmSearchAllAssets(sadReq)
        End Function

        Public Shared Function WritePublicSearch(ByVal sadReq As Jallavik.Cms.Common.SearchAssetDispayRequest) As Text.StringBuilder
            Return Jallavik.Cms.CustomFields.WritePublicSearch(sadReq)
        End Function

        ''' <summary>
        ''' Forwards every parameter in declaration order, then appends one more String argument,
        ''' fixed to an empty string, that callers cannot set. The optional defaults apply whenever
        ''' a caller stops after TargetFolderDescriptionList: fieldsets off, no callback,
        ''' RemoveTeaserHtml True and MaxTeaserLength 100.
        ''' </summary>
        Public Shared Function WritePublicSearchEx(ByVal sadReq As Jallavik.Cms.Common.SearchAssetDispayRequest, ByVal EnableAdvancedLink As Boolean, ByVal EnableContentBtn As Boolean, ByVal EnableContent As Boolean, ByVal EnableFormsBtn As Boolean, ByVal EnableForms As Boolean, ByVal EnableDMSAssetsBtn As Boolean, ByVal EnableDMSAssets As Boolean, ByVal EnableLibImagesBtn As Boolean, ByVal EnableLibImages As Boolean, ByVal EnableLibFilesBtn As Boolean, ByVal EnableLibFiles As Boolean, ByVal EnableLibHyperlinksBtn As Boolean, ByVal EnableLibHyperlinks As Boolean, ByVal EnableArchivedBtn As Boolean, ByVal EnableArchived As Boolean, ByVal TargetFolderDescriptionList As String, Optional ByVal EnableContentFieldset As Boolean = False, Optional ByVal ContentFieldsetLegend As String = "", Optional ByVal EnableLibraryFieldset As Boolean = False, Optional ByVal LibraryFieldsetLegend As String = "", Optional ByVal EnableFolderFieldset As Boolean = False, Optional ByVal FolderFieldsetLegend As String = "", Optional ByVal EnableCallBack As Boolean = False, Optional ByVal RemoveTeaserHtml As Boolean = True, Optional ByVal MaxTeaserLength As Integer = 100) As Text.StringBuilder
            Return Jallavik.Cms.CustomFields.WritePublicSearchEx(sadReq, EnableAdvancedLink, EnableContentBtn, EnableContent, EnableFormsBtn, EnableForms, EnableDMSAssetsBtn, EnableDMSAssets, EnableLibImagesBtn, EnableLibImages, EnableLibFilesBtn, EnableLibFiles, EnableLibHyperlinksBtn, EnableLibHyperlinks, EnableArchivedBtn, EnableArchived, TargetFolderDescriptionList, EnableContentFieldset, ContentFieldsetLegend, EnableLibraryFieldset, LibraryFieldsetLegend, EnableFolderFieldset, FolderFieldsetLegend, EnableCallBack, RemoveTeaserHtml, MaxTeaserLength, "")
        End Function

        ''' <summary>
        ''' Count is ByRef, so a caller passing a variable gets back whatever value
        ''' WriteFilteredMetadataForEdit leaves in it. metaPermsObj defaults to Nothing.
        ''' </summary>
        Public Shared Function WriteFilteredMetadataForEdit(ByVal cMetadataTypes As ContentMetaData(), ByVal bSearchableOnly As Boolean, ByVal ty As String, ByVal FolderId As Long, Optional ByRef Count As Integer = 0, Optional ByVal metaPermsObj As Hashtable = Nothing) As Text.StringBuilder
            Return Jallavik.Cms.CustomFields.WriteFilteredMetadataForEdit(cMetadataTypes, bSearchableOnly, ty, FolderId, Count, metaPermsObj)
        End Function

        ''' <summary>
        ''' The argument order differs from the edit variant: FolderId comes before bSearchableOnly
        ''' here. The result is a String rather than a StringBuilder.
        ''' </summary>
        Public Shared Function WriteFilteredMetadataForView(ByVal cMetadataTypes As ContentMetaData(), ByVal FolderId As Long, ByVal bSearchableOnly As Boolean) As String
            Return Jallavik.Cms.CustomFields.WriteFilteredMetadataForView(cMetadataTypes, FolderId, bSearchableOnly)
        End Function

        Public Shared Function WriteMetadataDefaultForEdit(ByVal cMetadataType As ContentMetaData, ByVal DataType As Integer, Optional ByVal metaPermsObj As Hashtable = Nothing) As Text.StringBuilder
            Return Jallavik.Cms.CustomFields.WriteMetadataDefaultForEdit(cMetadataType, DataType, metaPermsObj)
        End Function

        Public Shared Function WriteMetadataTypeForView(ByVal DataType As String, ByVal Caption As String, ByVal Value As String) As String
            Return Jallavik.Cms.CustomFields.WriteMetadataTypeForView(DataType, Caption, Value)
        End Function

        ' Summary:
        '     Returns Enhanced Metadata HTML for Edit form state
        Overloads Function GetEditableCustomFieldAssignments(ByVal folderID, ByVal editMode) As String
            ' folderID and editMode have no declared type, so they are Object. Any conversion to
            ' the types the forwarded call expects happens at that call.
            Try
                customFieldAPI = CustomFieldsAPIInstance
                Return customFieldAPI.GetEditableCustomFieldAssignments(folderID, editMode)
            Finally
                restoreActualUserID(CmsApi.InstanceType.CustomField)
            End Try
        End Function

        ''' <summary>
        ''' No return type is declared, so this function returns whatever ProcessCustomFields yields
        ''' as Object.
        ''' </summary>
        Overloads Function ProcessCustomFields(ByVal folderID As Long)
            Try
                customFieldAPI = CustomFieldsAPIInstance
                Return customFieldAPI.ProcessCustomFields(folderID)
            Finally
                restoreActualUserID(CmsApi.InstanceType.CustomField)
            End Try
        End Function
        Public Shared Function BoolToYesNo(ByVal bValue As Boolean) As String
            Return Jallavik.Cms.CustomFields.BoolToYesNo(bValue)
        End Function

        ''' <summary>
        ''' GetEnhancedMetadataArea and GetEnhancedMetadataScript below take no arguments and
        ''' forward directly, with no acting-user handling.
        ''' </summary>
        Public Shared Function GetEnhancedMetadataArea() As String
            Return Jallavik.Cms.CustomFields.GetEnhancedMetadataArea()
        End Function

        Public Shared Function GetEnhancedMetadataScript() As String
            Return Jallavik.Cms.CustomFields.GetEnhancedMetadataScript()
        End Function

        '----------- Custom field search start --------------
        'Summary:
        '     Fills the custom field and asset search properties
        ' 
        ' Parameters:
        '   FormReq:
        '   RequestInstance.Request.Form()
        Public Shared Sub GetSearchProperties(ByVal FormReq As System.Collections.Specialized.NameValueCollection, ByRef CustomProps As Jallavik.Cms.Common.SearchItemCustom(), ByRef AssetProps As Jallavik.Cms.Common.SearchItemCustom())
            ' CustomProps and AssetProps are ByRef, so whatever the forwarded call assigns to them
            ' reaches the caller's variables.
            Jallavik.Cms.CustomFields.GetSearchProperties(FormReq, CustomProps, AssetProps)
        End Sub

        ''' <summary>
        ''' Called without an argument, it forwards Nothing as PostBackData.
        ''' </summary>
        Public Shared Function Populate_AssetRequestObjectFromForm(Optional ByVal PostBackData As System.Collections.Specialized.NameValueCollection = Nothing) As Jallavik.Cms.Common.SearchAssetRequest
            Return Jallavik.Cms.CustomFields.Populate_AssetRequestObjectFromForm(PostBackData)
        End Function

        ''' <summary>
        ''' The three GetSearchProperties overloads map to three different methods. The
        ''' NameValueCollection form goes to GetSearchProperties, this eight-argument form to
        ''' WriteSearchProp, and the SearchAssetDispayRequest form to WriteSearchProperties. This
        ''' one has no declared return type, so it returns Object.
        ''' </summary>
        Public Shared Function GetSearchProperties(ByVal MonikerStyle As String, ByVal DataType As String, ByVal Caption As String, ByVal Name As String, ByVal Items As Collection, ByVal AlignCaption As String, ByVal szBeginFontInfo As String, ByVal szEndFontInfo As String)
            Return Jallavik.Cms.CustomFields.WriteSearchProp(MonikerStyle, DataType, Caption, Name, Items, AlignCaption, szBeginFontInfo, szEndFontInfo)
        End Function

        Public Shared Function GetSearchProperties(ByVal sadReq As Jallavik.Cms.Common.SearchAssetDispayRequest) As Text.StringBuilder
            Return Jallavik.Cms.CustomFields.WriteSearchProperties(sadReq)
        End Function

        '----------- Custom field search end ----------------
    End Class
End Namespace
