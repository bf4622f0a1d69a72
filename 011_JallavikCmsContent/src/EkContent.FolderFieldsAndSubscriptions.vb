' Routes folder metadata, custom search property and subscription requests to the data layer,
' creating a new EkContentRW for each call from the current request info. Metadata reads treat a
' language below 1 as the request's content language. When a folder has no fields of its own,
' GetFieldsByFolder falls back to the folder it inherits metadata from, and GetAllFields and
' GetCustomSearchProperties build on it to merge or filter. The activate, deactivate and update
' metadata methods call OnAfterUpdateFolder after the data-layer change. Add and update keep
' subscription names unique by checking GetSubscriptionByName first.
Imports Jallavik.Cms.Common

Partial Public Class EkContent
    Implements DataIO.IPermission

#Region "Custom search properties"

    ''' <summary>
    ''' Returns the custom search properties for the folder. With FilterByFolder set, only
    ''' properties whose ID matches a field assigned to the folder are kept. Example: the data layer
    ''' returns properties 3, 5 and 8 and the folder has 5 assigned, so only property 5 comes back.
    ''' If no fields are assigned, or none match, the result is an empty collection rather than the
    ''' unfiltered list.
    ''' </summary>
    Public Function GetCustomSearchProperties(ByVal FolderID As Object, ByVal Params As Object, Optional ByVal FilterByFolder As Boolean = False)
        Dim CustomProps As Collection
        Dim FolderProps As Collection
        Dim SearchParams As Collection
        Dim FilteredProps As Collection
        Dim SelectedPropsHt As Collections.Hashtable
        Try
            Dim contentRW As DataIO.EkContentRW
            Dim cmsSite As Site.EkSite
            FilteredProps = New Collection
            SearchParams = New Collection
            ' The data layer reads the folder and caller from these keyed entries.
            SearchParams.Add(FolderID, "FolderID")
            SearchParams.Add(m_RequestInfo.CallerId, "CallerID")
            cmsSite = New Site.EkSite(m_RequestInfo)
            contentRW = New DataIO.EkContentRW(m_RequestInfo)
            CustomProps = contentRW.GetCustomSearchProperties(SearchParams)
            If FilterByFolder Then
                If CustomProps.Count Then
                    FolderProps = GetFieldsByFolder(FolderID, m_RequestInfo.ContentLanguage)
                    SelectedPropsHt = New Collections.Hashtable
                    ' Builds a set of field IDs assigned to the folder. Rows with a CustomFieldID
                    ' of 0 or less, or with Assigned false, are skipped. A repeated assigned ID
                    ' makes Hashtable.Add throw, and that exception is rewrapped below.
                    For Each FolderProp As Collection In FolderProps
                        Dim propID As Long
                        propID = FolderProp.Item("CustomFieldID")
                        If (propID > 0) Then
                            If FolderProp.Item("Assigned") Then
                                SelectedPropsHt.Add(propID, True)
                            End If
                        End If
                    Next
                    If SelectedPropsHt.Count Then
                        For Each customProp As Collection In CustomProps
                            ' IDs are converted with CLng so their type matches the Long keys
                            ' stored in the hashtable; otherwise Contains would not find them.
                            If SelectedPropsHt.Contains(CLng(customProp.Item("ID"))) Then
                                FilteredProps.Add(customProp)
                            End If
                        Next
                    End If
                End If
                Return FilteredProps
            Else
                Return CustomProps
            End If

        Catch ex As Exception
            GetCustomSearchProperties = New Collection
            ' Every failure is rethrown as a plain Exception whose message carries a method
            ' prefix; the original exception type is not kept.
            Throw New Exception("[EkContent->GetCustomSearchProperties] : " & ex.Message)
        Finally
            ' Clearing these locals does not affect the returned collection, because the Return
            ' value has already been evaluated.
            SearchParams = Nothing
            FolderProps = Nothing
            FilteredProps = Nothing
            SelectedPropsHt = Nothing
        End Try
    End Function
#End Region
#Region "ContentMetaData"
    ''' <summary>
    ''' Saves a field-to-folder assignment from a keyed collection. The user must be logged in, and
    ''' Required cannot be set unless Assigned is also set. The language comes from a LanguageID key
    ''' when one is present, otherwise from the request's content language.
    ''' </summary>
    Public Sub AssignFieldToFolder(ByRef colValues As Collection)
        Try
            Dim contentRW As DataIO.EkContentRW
            Dim LanguageId As Long
            If Not IsAllowed(0, 0, "users", "IsLoggedIn", 0) Then
                EkException.ThrowException(New Exception(GetMessage("com: user does not have permission") & " Req ID: " & m_RequestInfo.CallerId & " Caller ID: " & m_iCallerId))
            End If
            contentRW = New DataIO.EkContentRW(m_RequestInfo)
            ' Missing Required or Assigned keys count as False. Example: Required=1 with no
            ' Assigned key fails here, while Assigned=True with no Required key passes.
            If EkFunctions.GetSafeBooleanValue(colValues, "Required", False) And Not (EkFunctions.GetSafeBooleanValue(colValues, "Assigned", False)) Then
                EkException.ThrowException(New Exception("Required is True, but Assigned is False!"))
            End If
            If EkFunctions.DoesKeyExist(colValues, "LanguageID") Then
                LanguageId = EkFunctions.GetSafeValue(colValues, "LanguageID", m_RequestInfo.ContentLanguage)
            Else
                LanguageId = m_RequestInfo.ContentLanguage
            End If
            contentRW.AssignFieldToFolder(colValues, LanguageId)


        Catch ex As Exception
            ' Rethrowing with Throw ex resets the stack trace to this method.
            Throw ex
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Assign or un assign a field to a folder.
    ''' </summary>
    ''' <param name="FolderID">ID of the folder to assign/unassign a field to/from.</param>
    ''' <param name="CustomFieldID">ID of the field to assign/unassign.</param>
    ''' <param name="Assigned">True to assign the field to the folder; False to unassign it from the folder.</param>
    ''' <param name="Required">True to mark the field required, False to mark it optional.</param>
    Public Sub AssignFieldToFolder(ByVal FolderID As Int64, ByVal CustomFieldID As Int64, ByVal Assigned As Boolean, Optional ByVal Required As Boolean = False)
        ' Packs the arguments into the keyed collection the other overload expects. Required is
        ' stored as 1 or 0 and Assigned as a Boolean, and both are validated again by that
        ' overload.
        Dim settings As New Collection()
        settings.Add(FolderID, "FolderID")
        settings.Add(CustomFieldID, "CustomFieldID")
        If Required Then
            settings.Add(1, "Required")
        Else
            settings.Add(0, "Required")
        End If
        settings.Add(Assigned, "Assigned")
        Me.AssignFieldToFolder(settings)
    End Sub

    ''' <summary>
    ''' Gets all of the metadata types assigned to the folder
    ''' in the current content language.
    ''' </summary>
    ''' <param name="folderId">Folder from which to retrieve the list.</param>
    ''' <returns>A list containing all of the metadata for the folder or empty if none were configured</returns>
    Public Function GetMetadataByFolder(ByVal folderId As Long) As List(Of ContentMetaData)
        ' Uses the request's content language; the two-argument overload applies the same fallback
        ' if that value is below 1.
        Dim metadataList As List(Of ContentMetaData) = Me.GetMetadataByFolder(folderId, CLng(m_RequestInfo.ContentLanguage))
        Return metadataList
    End Function

    ''' <summary>
    ''' Gets all of the metadata types assigned to the folder in the specified language.
    ''' </summary>
    ''' <param name="folderId">Folder from which to retrieve the list.</param>
    ''' <returns>
    ''' A list containing all of the metadata for the folder or empty if none were configured.
    ''' </returns>
    Public Function GetMetadataByFolder(ByVal folderId As Long, ByVal languageId As Long) As List(Of ContentMetaData)
        ' Any language ID of 0 or less means the current request's content language.
        If languageId < 1 Then
            languageId = m_RequestInfo.ContentLanguage
        End If
        Dim metadataList As List(Of ContentMetaData)
        Dim contentRW As DataIO.EkContentRW
        contentRW = New DataIO.EkContentRW(m_RequestInfo)

        metadataList = contentRW.GetMetadataByFolder(folderId, languageId)

        Return metadataList
    End Function

    ''' <summary>
    ''' Returns the field rows for a folder. Each row is a keyed collection read elsewhere through
    ''' CustomFieldID, Assigned, Required and OwningFolderID. If the folder has no rows of its own,
    ''' the fields of the folder named in its InheritMetadataFrom value are returned instead.
    ''' </summary>
    Public Function GetFieldsByFolder(ByVal FolderID As Long, ByVal LanguageID As Integer) As Collection
        Dim Detail As Collection = Nothing
        Dim contentRW As DataIO.EkContentRW
        Dim folderData As Collection

        Try
            If LanguageID < 1 Then
                LanguageID = m_RequestInfo.ContentLanguage
            End If

            contentRW = New DataIO.EkContentRW(m_RequestInfo)

            Detail = contentRW.GetFieldsByFolder(FolderID, LanguageID)

            If Detail.Count = 0 Then
                'Get the fields of the folder the metadata is inherited from (Case 29588):
                folderData = contentRW.GetFolderInfov2_0(FolderID, False, False, False)
                ' The fallback runs only when the folder info contains a ParentID key. Otherwise
                ' the empty Detail collection is returned.
                If EkFunctions.DoesKeyExist(folderData, "ParentID") Then
                    Detail = contentRW.GetFieldsByFolder(folderData.Item("InheritMetadataFrom"), LanguageID)
                End If
            End If
        Catch ex As Exception
            Detail = New Collection
            EkException.ThrowException(ex)
        Finally
            ' The return value is set in Finally, so the function result is whatever Detail holds
            ' when the Try block ends.
            GetFieldsByFolder = Detail
            contentRW = Nothing
            Detail = Nothing
            folderData = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Requires a logged-in user. Returns the folders using a field in the given language, or in
    ''' the request's content language when the ID is below 1. Errors are rethrown with a method
    ''' prefix.
    ''' </summary>
    Public Function GetFoldersByField(ByVal FieldID As Long, ByVal LanguageId As Long) As Collection
        Dim Detail As Collection
        Dim contentRW As DataIO.EkContentRW

        contentRW = New DataIO.EkContentRW(m_RequestInfo)
        Try

            If Not IsAllowed(0, 0, "users", "IsLoggedIn", 0) Then
                EkException.ThrowException(New Exception(GetMessage("com: user does not have permission")))
            End If
            If LanguageId < 1 Then
                LanguageId = m_RequestInfo.ContentLanguage
            End If
            Detail = contentRW.GetFoldersByField(FieldID, LanguageId)

        Catch ex As Exception
            Detail = New Collection
            Throw New Exception("[EkContent->GetFoldersByField] " & ex.Message)
        End Try

        GetFoldersByField = Detail
    End Function

    ''' <summary>
    ''' Retrieves all of the custom fields for a folder and its assignments
    ''' </summary>
    ''' <param name="FolderID"></param>
    ''' <param name="LanguageID"></param>
    ''' <returns>collection containing the hash of custom field</returns>
    ''' <remarks>     
    ''' Case 18608
    ''' The function evaluates all metadata assigned to its parents
    ''' </remarks>
    Public Function GetAllFields(ByVal FolderID As Long, ByVal LanguageID As Long) As Collection
        ' Merges the full field catalogue for a language with the folder's own or inherited
        ' assignments, giving one row per field. Fields the folder does not use get Assigned 0,
        ' Required 0 and OwningFolderID -1.
        Dim tmpDetail As Collection = Nothing
        Dim folderMetadata As Collection = Nothing
        Dim allMetadata As Collection = Nothing
        Dim langMetadata As Collection = Nothing
        Dim row As Collection
        Dim value As Collection

        Dim contentRW As DataIO.EkContentRW
        Try
            If Not IsAllowed(0, 0, "users", "IsLoggedIn", 0) Then
                EkException.ThrowException(New Exception(GetMessage("com: user does not have permission")))
            End If
            'get all field for the specified language id or, if 0, current then default
            If LanguageID < 1 Then
                LanguageID = m_RequestInfo.ContentLanguage
                If LanguageID < 1 Then
                    LanguageID = m_RequestInfo.DefaultContentLanguage
                End If
            End If

            'So the parent folder's metadata does not override it's parents', it will:
            ' a.- Look for the metadata directly assigned to the folder
            ' b.- If there's none, look for the metadata of its parent
            '
            ' For that reason, GetFieldsByFolder will do such recursive queries if necessary.
            folderMetadata = GetFieldsByFolder(FolderID, LanguageID)

            contentRW = New DataIO.EkContentRW(m_RequestInfo)
            allMetadata = contentRW.GetAllFields(LanguageID)

            tmpDetail = New Collection

            If folderMetadata.Count Then
                ' Indexes the folder rows by CustomFieldID, converted to a string key, so each
                ' catalogue row below can look up its assignment.
                langMetadata = New Collection 'language metadata
                For Each row In folderMetadata
                    value = New Collection
                    value.Add(row.Item("Assigned"), "Assigned")
                    value.Add(row.Item("Required"), "Required")
                    value.Add(row.Item("OwningFolderID"), "OwningFolderID")
                    langMetadata.Add(value, row.Item("CustomFieldID"))
                    value = Nothing
                Next
            End If
            For Each row In allMetadata
                value = New Collection
                value.Add(row.Item("CustomFieldID"), "CustomFieldID")
                value.Add(row.Item("CustomFieldName"), "CustomFieldName")
                ' langMetadata stays Nothing when the folder has no fields. In that case every
                ' field takes the Else branch.
                If EkFunctions.DoesKeyExist(langMetadata, row.Item("CustomFieldID")) Then
                    ' Example: catalogue field 12 assigned to folder 40 as optional produces
                    ' CustomFieldID 12, its name, the folder row's Assigned and Required values,
                    ' and OwningFolderID 40.
                    value.Add(langMetadata.Item(CStr(row.Item("CustomFieldID"))).Item("Assigned"), "Assigned")
                    value.Add(langMetadata.Item(CStr(row.Item("CustomFieldID"))).Item("Required"), "Required")
                    value.Add(langMetadata.Item(CStr(row.Item("CustomFieldID"))).Item("OwningFolderID"), "OwningFolderID")
                Else
                    value.Add(CLng(0), "Assigned")
                    value.Add(CLng(0), "Required")
                    value.Add(CLng(-1), "OwningFolderID")
                End If
                ' Rows are added without keys, so callers walk the result in the order the
                ' catalogue was returned.
                tmpDetail.Add(value)
                value = Nothing
            Next
        Catch ex As Exception
            tmpDetail = New Collection
            Throw New Exception("[EkContent->GetAllFields] : " & ex.Message)
        Finally
            GetAllFields = tmpDetail
            tmpDetail = Nothing
            value = Nothing
            allMetadata = Nothing
            row = Nothing
            folderMetadata = Nothing
            langMetadata = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Activates the given metadata types on the folder. OnAfterUpdateFolder runs only after the
    ''' data-layer call returns, so it sees the changed metadata. If that call throws, the hook is
    ''' skipped.
    ''' </summary>
    Public Function ActivateMetadataToFolder(ByVal folderId As Long, ByVal metadataTypeID() As Long) As Boolean
        Dim contentRW As DataIO.EkContentRW
        Dim isActivated As Boolean

        Try
            contentRW = New DataIO.EkContentRW(m_RequestInfo)
            isActivated = contentRW.ActivateMetadataToFolder(folderId, metadataTypeID)
            Me.OnAfterUpdateFolder(folderId)

            Return isActivated
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function
    ''' <summary>
    ''' Mirrors ActivateMetadataToFolder. The data-layer deactivation runs first, then the
    ''' folder-update hook, and the data layer's result is returned.
    ''' </summary>
    Public Function DeactivateMetadataToFolder(ByVal folderId As Long, ByVal metadataTypeID() As Long) As Boolean
        Dim contentRW As DataIO.EkContentRW
        Dim isDeactivated As Boolean

        Try
            contentRW = New DataIO.EkContentRW(m_RequestInfo)
            isDeactivated = contentRW.DeactivateMetadataToFolder(folderId, metadataTypeID, True)
            Me.OnAfterUpdateFolder(folderId)

            Return isDeactivated
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function

    ''' <summary>
    ''' Asks the data layer to update the folder's metadata, then runs the folder-update hook.
    ''' </summary>
    Public Function UpdateMetadataToFolder(ByVal folderId As Long) As Boolean
        Dim contentRW As DataIO.EkContentRW
        Dim isActivated As Boolean

        Try
            contentRW = New DataIO.EkContentRW(m_RequestInfo)
            isActivated = contentRW.UpdateMetadataToFolder(folderId)
            Me.OnAfterUpdateFolder(folderId)

            Return isActivated
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function
#End Region
#Region "Subscription ASM"
    ''' <summary>
    ''' Emails the address registered for a PDF asset when the status code is nonzero. The mail
    ''' subject uses the content title and the body uses the error message.
    ''' </summary>
    Public Sub SendNotification(ByVal data As Common.PdfStatusInfo)
        Try
            Dim contentRW As DataIO.EkContentRW
            Dim notificationData As Common.NotificationData

            If Not IsNothing(data) AndAlso data.StatusCode <> 0 Then
                contentRW = New DataIO.EkContentRW(m_RequestInfo)
                notificationData = contentRW.GetPdfNotification(data.AssetId)
                ' No mail is sent when the data layer finds no notification record or the address
                ' converts to an empty string.
                If Not IsNothing(notificationData) AndAlso Convert.ToString(notificationData.EmailAddress) <> "" Then
                    Dim _emailnotification As New Common.EkMailService(m_RequestInfo)
                    _emailnotification.MailTo = notificationData.EmailAddress
                    _emailnotification.MailSubject = "Pdf Error Notification - Content:" & notificationData.ContentTitle
                    _emailnotification.MailBodyText = data.ErrorMessage
                    _emailnotification.SendMail()
                End If

            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Requires a logged-in user. When the check fails, the permission error goes through
    ''' EkException.ThrowException.
    ''' </summary>
    Public Function GetAllSubscriptions() As Collection
        Dim Ids As Collection
        Dim iCallerId As Long

        iCallerId = m_iCallerId
        Try
            If Not IsAllowed(0, 0, "users", "IsLoggedIn", 0) Then
                Throw New Exception(GetMessage("com: user does not have permission"))
            End If
            Ids = (New DataIO.EkContentRW(m_RequestInfo)).GetAllSubscriptions()

        Catch ex As Exception
            EkException.ThrowException(ex)
            GetAllSubscriptions = Nothing
            Exit Function
        End Try
        GetAllSubscriptions = Ids

    End Function

    ''' <summary>
    ''' Returns the active subscriptions straight from the data layer. Errors go through
    ''' EkException.ThrowException.
    ''' </summary>
    Public Function GetAllActiveSubscriptions() As Collection
        Dim iCallerId As Long

        iCallerId = m_iCallerId
        Try
            Return (New DataIO.EkContentRW(m_RequestInfo)).GetAllActiveSubscriptions
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Requires an admin user before looking up a subscription by ID.
    ''' </summary>
    Public Function GetSubscriptionByID(ByVal SubscriptionID As Int64) As Collection
        Dim tmpCollection as New Collection
        Dim iCallerId As Long

        iCallerId = m_iCallerId
        Try
            If Not IsAllowed(0, 0, "users", "IsAdmin", 0) Then
                Throw New Exception(GetMessage("com: user does not have permission"))
            End If

            GetSubscriptionByID = (New DataIO.EkContentRW(m_RequestInfo)).GetSubscriptionByID(SubscriptionID)

        Catch ex As Exception
            EkException.ThrowException(ex)
            GetSubscriptionByID = Nothing
            Exit Function
        End Try

    End Function

    Public Function GetSubscriptionsForContent(ByVal ContentID As Int64) As Collection
        Dim tmpCollection as New Collection

        Try
            GetSubscriptionsForContent = (New DataIO.EkContentRW(m_RequestInfo)).GetSubscriptionsForContent(ContentID)
        Catch ex As Exception
            EkException.ThrowException(ex)
            GetSubscriptionsForContent = Nothing
            Exit Function
        End Try

    End Function
    ''' <summary>
    ''' Returns the ID of the folder that the given folder inherits from, as reported by the data
    ''' layer.
    ''' </summary>
    Public Function GetFolderInheritedFrom(ByVal FolderID As Int64) As Int64

        Try
            GetFolderInheritedFrom = (New DataIO.EkContentRW(m_RequestInfo)).GetFolderInheritedFrom(FolderID)
        Catch ex As Exception
            EkException.ThrowException(ex)
            GetFolderInheritedFrom = 0
            Exit Function
        End Try

    End Function
    Public Function GetSubscriptionsForFolder(ByVal ContentID As Int64) As Collection
        Dim tmpCollection as New Collection

        Try
            GetSubscriptionsForFolder = (New DataIO.EkContentRW(m_RequestInfo)).GetSubscriptionsForFolder(ContentID)
        Catch ex As Exception
            EkException.ThrowException(ex)
            GetSubscriptionsForFolder = Nothing
            Exit Function
        End Try

    End Function

    ''' <summary>
    ''' Content and folder property lookups share one data-layer call. They differ only in the
    ''' CMSObjectTypes value passed with the ID.
    ''' </summary>
    Public Function GetSubscriptionPropertiesForContent(ByVal ContentID As Int64) As Collection
        Dim tmpCollection as New Collection

        Try
            GetSubscriptionPropertiesForContent = (New DataIO.EkContentRW(m_RequestInfo)).GetSubscriptionPropertiesForObject(ContentID, Common.EkEnumeration.CMSObjectTypes.Content)
        Catch ex As Exception
            EkException.ThrowException(ex)
            GetSubscriptionPropertiesForContent = Nothing
            Exit Function
        End Try

    End Function

    Public Function GetSubscriptionPropertiesForFolder(ByVal FolderID As Int64) As Collection
        Dim tmpCollection as New Collection

        Try
            GetSubscriptionPropertiesForFolder = (New DataIO.EkContentRW(m_RequestInfo)).GetSubscriptionPropertiesForObject(FolderID, Common.EkEnumeration.CMSObjectTypes.Folder)
        Catch ex As Exception
            EkException.ThrowException(ex)
            GetSubscriptionPropertiesForFolder = Nothing
            Exit Function
        End Try

    End Function

    ''' <summary>
    ''' Turns a folder's stored value_string, a semicolon-separated list, into a
    ''' SubscriptionPropertiesData. Returns Nothing when the folder has no stored properties.
    ''' </summary>
    Public Function GetSubscriptionPropertiesDataForFolder(ByVal FolderID As Int64) As SubscriptionPropertiesData
        Dim rdoCollection As Collection
        Dim valueArray As Array
        Dim objectProperties As SubscriptionPropertiesData = Nothing

        Try
            rdoCollection = GetSubscriptionPropertiesForFolder(FolderID)
            If (rdoCollection.Count > 0) Then
                ' Fields are read by position. Indexes 0 to 12 map in order to the properties
                ' below, index 13 is not read, index 14 is the unsubscribe ID, and index 15 is
                ' optional. A string with fewer than 15 fields makes an index lookup throw.
                valueArray = rdoCollection("value_string").ToString.Split(";")
                objectProperties = New SubscriptionPropertiesData
                objectProperties.BreakInheritance = valueArray(0)
                objectProperties.NotificationType = valueArray(1)
                objectProperties.SuspendNextNotification = valueArray(2)
                objectProperties.SendNextNotification = valueArray(3)
                objectProperties.Subject = valueArray(4)
                objectProperties.URL = valueArray(5)
                objectProperties.EmailFrom = valueArray(6)
                objectProperties.FileLocation = valueArray(7)
                objectProperties.WebLocation = valueArray(8)
                objectProperties.OptOutID = valueArray(9)
                objectProperties.DefaultMessageID = valueArray(10)
                objectProperties.SummaryID = valueArray(11)
                objectProperties.ContentID = valueArray(12)
                ' ContentID -1 sets the placeholder title "[[use current]]". A positive ID sets
                ' the title of the published content with that ID. Zero or any other negative
                ' value sets an empty title.
                If objectProperties.ContentID = -1 Then
                    objectProperties.UseContentTitle = "[[use current]]"
                ElseIf objectProperties.ContentID > 0 Then
                    Try
                        Dim myContentData As ContentData = New ContentData
                        myContentData = GetContentById(objectProperties.ContentID, Jallavik.Cms.Content.EkContent.ContentResultType.Published)
                        If (Not (myContentData Is Nothing)) Then
                            objectProperties.UseContentTitle = myContentData.Title
                        Else
                            objectProperties.UseContentTitle = ""
                        End If
                        myContentData = Nothing
                    Catch ex As Exception
                        objectProperties.UseContentTitle = ""
                    End Try
                Else
                    objectProperties.UseContentTitle = ""
                End If

                objectProperties.UnsubscribeID = valueArray(14)
                ' Only a 16-field string supplies UseContentLink. Example: a 15-field string sets
                ' UseContentLink to 0, and a 17-field string does as well.
                If valueArray.Length = 16 Then
                    objectProperties.UseContentLink = valueArray(15)
                Else
                    objectProperties.UseContentLink = 0
                End If
            Else
                objectProperties = Nothing
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            rdoCollection = Nothing
            valueArray = Nothing
        End Try

        Return objectProperties
    End Function

    ''' <summary>
    ''' Requires an admin user. Inserts the subscription only if no existing subscription has the
    ''' same SubscriptionName; otherwise the "subscription exists" error is raised.
    ''' </summary>
    Public Function AddSubscription(ByVal SubscriptionObj As Collection) As Boolean
        Dim iCallerId As Long

        iCallerId = m_iCallerId
        Try
            If Not IsAllowed(0, 0, "users", "IsAdmin", 0) Then
                Throw New Exception(GetMessage("com: user does not have permission"))
            End If
            ' check if subscription exists:

            Dim contentRW As New DataIO.EkContentRW(m_RequestInfo)
            Dim existingIDS As Collection = contentRW.GetSubscriptionByName(CStr(SubscriptionObj.Item("SubscriptionName")))


            If (existingIDS.Count = 0) Then
                AddSubscription = contentRW.AddSubscription(SubscriptionObj)
            Else
                Throw New Exception(GetMessage("com: subscription exists"))
            End If

        Catch ex As Exception
            EkException.ThrowException(ex)
            AddSubscription = False
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Requires an admin user. The update is allowed when no subscription has the new name, or when
    ''' the subscription that has it carries the same ID. Example: renaming subscription 7 to a name
    ''' held by subscription 9 is rejected.
    ''' </summary>
    Public Function UpdateSubscription(ByVal SubscriptionObj As Collection) As Boolean
        Dim iCallerId As Long
        Dim contentRW As DataIO.EkContentRW
        Dim existingIDS As Collection
        Dim isUpdated As Boolean
        iCallerId = m_iCallerId
        Try
            If Not IsAllowed(0, 0, "users", "IsAdmin", 0) Then
                Throw New Exception(GetMessage("com: user does not have permission"))
            End If
            ' check if subscription exists:

            contentRW = New DataIO.EkContentRW(m_RequestInfo)
            existingIDS = contentRW.GetSubscriptionByName(CStr(SubscriptionObj.Item("SubscriptionName")))

            If (existingIDS.Count <> 0) Then
                ' Compares IDs as Long values, so numeric values of different types in the two
                ' collections still match.
                If (CLng(existingIDS.Item("ID")) = CLng(SubscriptionObj.Item("ID"))) Then
                    isUpdated = contentRW.UpdateSubscription(SubscriptionObj)
                Else
                    Throw New Exception(GetMessage("com: subscription exists"))
                End If
            Else
                isUpdated = contentRW.UpdateSubscription(SubscriptionObj)
            End If
            Return isUpdated
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            existingIDS = Nothing
            contentRW = Nothing
        End Try
    End Function
#End Region


End Class
