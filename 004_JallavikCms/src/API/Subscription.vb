Namespace API

    ''' <summary>
    ''' Facade over e-mail subscriptions, "from" entries and subscription messages, all served by
    ''' the content API. Every member restores the acting user for the Content instance in a Finally
    ''' block, so the reset also runs when the content API throws.
    ''' </summary>
    Public Class Subscription
        Inherits Common

        ''' <summary>
        ''' The add, delete and update calls in this class take a loosely typed VB Collection, and
        ''' its keys are not validated here.
        ''' </summary>
        Public Sub AddEmailFrom(ByVal data As Microsoft.VisualBasic.Collection)
            ' The Try opens before the content API instance is fetched, so the Finally reset runs
            ' even when fetching the instance throws, not only when the call made on it throws.
            Try
                ' A fresh instance is read from ContentApiInstance on every call and stored in the
                ' inherited contentAPI member, overwriting whatever an earlier call left there;
                ' every member below repeats this step before making its single content API call.
                contentAPI = Me.ContentApiInstance
                contentAPI.AddEmailFrom(data)
            Finally
                ' The reset names CmsApi.InstanceType.Content, matching the instance used above;
                ' no other instance type is restored here.
                Me.restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Sub
        ''' <summary>
        ''' Same fetch, call and reset sequence as AddEmailFrom, with the collection handed
        ''' unchanged to AddSubscription.
        ''' </summary>
        Public Sub AddSubscription(ByVal data As Microsoft.VisualBasic.Collection)
            Try
                contentAPI = Me.ContentApiInstance
                contentAPI.AddSubscription(data)
            Finally
                Me.restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Sub
        Public Sub AddSubscriptionMessage(ByVal data As Microsoft.VisualBasic.Collection)
            Try
                contentAPI = Me.ContentApiInstance
                contentAPI.AddSubscriptionMessage(data)
            Finally
                Me.restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Sub
        ''' <summary>
        ''' Which entry gets deleted is decided from the collection's contents by the content API,
        ''' since no id parameter is taken here.
        ''' </summary>
        Public Sub DeleteEmailFrom(ByVal data As Microsoft.VisualBasic.Collection)
            Try
                contentAPI = Me.ContentApiInstance
                contentAPI.DeleteEmailFrom(data)
            Finally
                Me.restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Sub
        Public Sub DeleteSubscriptionMessage(ByVal data As Microsoft.VisualBasic.Collection)
            Try
                contentAPI = Me.ContentApiInstance
                contentAPI.DeleteSubscriptionMessage(data)
            Finally
                Me.restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Sub
        ''' <summary>
        ''' Unlike GetSubscription, deletion takes the collection rather than a Long id, so a caller
        ''' holding only an id must wrap it in a collection in whatever form the content API reads.
        ''' </summary>
        Public Sub DeleteSubscription(ByVal data As Microsoft.VisualBasic.Collection)
            Try
                contentAPI = Me.ContentApiInstance
                contentAPI.DeleteSubscription(data)
            Finally
                Me.restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Sub
        ''' <summary>
        ''' The array from the content API is returned as is; no filtering or Nothing check happens
        ''' here, so callers must handle whatever the content API gives back for an empty result.
        ''' </summary>
        Public Function GetAllActiveSubscriptions() As SubscriptionData()
            Try
                contentAPI = Me.ContentApiInstance
                ' Because Return sits inside Try, the result is computed first, then the Finally
                ' reset runs, and only after that does the caller receive the value.
                Return contentAPI.GetAllActiveSubscriptions()
            Finally
                Me.restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function
        Public Function GetAllEmailFrom() As EmailFromData()
            Try
                contentAPI = Me.ContentApiInstance
                Return contentAPI.GetAllEmailFrom()
            Finally
                Me.restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function
        Public Function GetAllSubscriptionMessages() As EmailMessageData()
            Try
                contentAPI = Me.ContentApiInstance
                Return contentAPI.GetAllSubscriptionMessages()
            Finally
                Me.restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function
        ''' <summary>
        ''' Differs from GetAllActiveSubscriptions only in the content API method it calls, so any
        ''' difference between the two result sets comes from the content API.
        ''' </summary>
        Public Function GetAllSubscriptions() As SubscriptionData()
            Try
                contentAPI = Me.ContentApiInstance
                Return contentAPI.GetAllSubscriptions()
            Finally
                Me.restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function
        ''' <summary>
        ''' FolderId is forwarded without a range check, so zero or negative ids reach the content
        ''' API unchanged, and the Long it returns is passed back untouched.
        ''' </summary>
        Public Function GetFolderInheritedFrom(ByVal FolderId As Long) As Long
            Try
                contentAPI = Me.ContentApiInstance
                Return contentAPI.GetFolderInheritedFrom(FolderId)
            Finally
                Me.restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function
        ''' <summary>
        ''' Maps to GetSubscriptionById on the content API.
        ''' </summary>
        Public Function GetSubscription(ByVal Id As Long) As SubscriptionData
            Try
                contentAPI = Me.ContentApiInstance
                Return contentAPI.GetSubscriptionById(Id)
            Finally
                Me.restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function
        ''' <summary>
        ''' Maps to GetSubscriptionMessageById on the content API.
        ''' </summary>
        Public Function GetSubscriptionMessage(ByVal Id As Long) As EmailMessageData
            Try
                contentAPI = Me.ContentApiInstance
                Return contentAPI.GetSubscriptionMessageById(Id)
            Finally
                Me.restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function
        ''' <summary>
        ''' The enum value is forwarded without checking that it is a defined member of
        ''' EmailMessageTypes.
        ''' </summary>
        Public Function GetSubscriptionMessagesForType(ByVal MessageType As Cms.Common.EkEnumeration.EmailMessageTypes) As EmailMessageData()
            Try
                contentAPI = Me.ContentApiInstance
                Return contentAPI.GetSubscriptionMessagesForType(MessageType)
            Finally
                Me.restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function
        ''' <summary>
        ''' Content-level counterpart of GetSubscriptionPropertiesForFolder; both return a single
        ''' SubscriptionPropertiesData straight from the content API.
        ''' </summary>
        Public Function GetSubscriptionPropertiesForContent(ByVal ContentId As Long) As SubscriptionPropertiesData
            Try
                contentAPI = Me.ContentApiInstance
                Return contentAPI.GetSubscriptionPropertiesForContent(ContentId)
            Finally
                Me.restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function

        'Returns Jallavik.Cms.Common.SubscriptionPropertiesData
        Public Function GetSubscriptionPropertiesForFolder(ByVal FolderId As Long) As SubscriptionPropertiesData
            Try
                contentAPI = Me.ContentApiInstance
                Return contentAPI.GetSubscriptionPropertiesForFolder(FolderId)
            Finally
                Me.restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function
        ''' <summary>
        ''' Returns the subscriptions attached to one content id, in whatever order the content API
        ''' produces them; the folder variant below follows the same path.
        ''' </summary>
        Public Function GetSubscriptionsForContent(ByVal ContentId As Long) As SubscriptionData()
            Try
                contentAPI = Me.ContentApiInstance
                Return contentAPI.GetSubscriptionsForContent(ContentId)
            Finally
                Me.restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function
        Public Function GetSubscriptionsForFolder(ByVal FolderId As Long) As SubscriptionData()
            Try
                contentAPI = Me.ContentApiInstance
                Return contentAPI.GetSubscriptionsForFolder(FolderId)
            Finally
                Me.restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function
        ''' <summary>
        ''' Update calls take the same untyped collection as the add and delete calls, so the keys
        ''' it carries are only checked, if at all, by the content API.
        ''' </summary>
        Public Sub UpdateEmailFrom(ByVal data As Microsoft.VisualBasic.Collection)
            Try
                contentAPI = Me.ContentApiInstance
                contentAPI.UpdateEmailFrom(data)
            Finally
                Me.restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Sub
        Public Sub UpdateSubscription(ByVal data As Microsoft.VisualBasic.Collection)
            Try
                contentAPI = Me.ContentApiInstance
                contentAPI.UpdateSubscription(data)
            Finally
                Me.restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Sub
        ''' <summary>
        ''' Last of the collection-based members; the ones after it take typed arguments and most
        ''' call through EkContentRef.
        ''' </summary>
        Public Sub UpdateSubscriptionMessage(ByVal data As Microsoft.VisualBasic.Collection)
            Try
                contentAPI = Me.ContentApiInstance
                contentAPI.UpdateSubscriptionMessage(data)
            Finally
                Me.restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Sub
        ''' <summary>
        ''' Goes through EkContentRef rather than a method on the content API itself. The returned
        ''' Boolean is passed through unchanged.
        ''' </summary>
        Public Function UpdateSubscriptionPropertiesForContent(ByVal contentId As Long, ByVal subscriptionProperties As SubscriptionPropertiesData) As Boolean
            Try
                contentAPI = Me.ContentApiInstance
                ' The Boolean is produced by EkContentRef, reached through the freshly fetched
                ' content API instance, and the user reset still runs after it is computed.
                Return contentAPI.EkContentRef.UpdateSubscriptionPropertiesForContent(contentId, subscriptionProperties)
            Finally
                Me.restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function

        'Returns Boolean
        Public Function UpdateSubscriptionPropertiesForFolder(ByVal folderId As Long, ByVal subscriptionProperties As SubscriptionPropertiesData) As Boolean
            Try
                contentAPI = Me.ContentApiInstance
                ' Folder counterpart of the content update above, using the same EkContentRef path
                ' and returning its Boolean unchanged.
                Return contentAPI.EkContentRef.UpdateSubscriptionPropertiesForFolder(folderId, subscriptionProperties)
            Finally
                Me.restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function

        'Returns Boolean
        Public Function SendWebAlert(ByVal contentId As Long) As Boolean
            ' Delegates to NotifySubscriptionSubsystem for the given content id and passes its
            ' Boolean back.
            Try
                contentAPI = Me.ContentApiInstance
                ' NotifySubscriptionSubsystem is reached through EkContentRef, like the property
                ' updates, so it shares their fetch and reset wrapping.
                Return contentAPI.EkContentRef.NotifySubscriptionSubsystem(contentId)
            Finally
                Me.restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function

        ''' <summary>
        ''' Passes the id list straight through. Duplicates or an empty list are not filtered here.
        ''' </summary>
        Public Sub UpdateSubscriptionsForContent(ByVal ContentID As Long, ByVal subscriptionList As Generic.List(Of Long))
            Try
                contentAPI = Me.ContentApiInstance
                ' The caller's list object itself is handed on, so anything EkContentRef does to
                ' the list is visible to the caller afterwards.
                contentAPI.EkContentRef.UpdateSubscriptionsForContent(ContentID, subscriptionList)
            Finally
                Me.restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Sub

        ''' <summary>
        ''' Array overload. It reduces each SubscriptionData to its Id and hands the list to the
        ''' same EkContentRef update as the list overload.
        ''' </summary>
        Public Sub UpdateSubscriptionsForContent(ByVal ContentID As Long, ByVal subscriptions() As SubscriptionData)
            ' The id list is built inside the Try, so an exception raised while building it still
            ' leads to the Finally reset.
            Try
                ' For example, subscriptions with Ids 4 and 9 become the list {4, 9}, kept in
                ' array order.
                Dim subscriptionList As New Generic.List(Of Long)

                ' A Nothing array yields an empty list. The update still runs and receives an
                ' empty list rather than Nothing.
                If (Not (subscriptions Is Nothing)) Then
                    ' The loop runs from 0 to Length - 1, so an empty array makes no passes and
                    ' leaves the list empty, just as a Nothing array does.
                    For index As Integer = 0 To (subscriptions.Length - 1)
                        ' A Nothing element makes this Id read throw; as this happens before the
                        ' content API is fetched, the Finally reset then runs without any content
                        ' API call having been made in this invocation.
                        subscriptionList.Add(subscriptions(index).Id)
                    Next
                End If

                ' The instance is fetched only after the list is complete, so building the list
                ' never touches the content API.
                contentAPI = Me.ContentApiInstance
                ' Both UpdateSubscriptionsForContent overloads end in this same EkContentRef call,
                ' so for the same ids, for example {4, 9}, the array and list forms reach the
                ' content API with the same values.
                contentAPI.EkContentRef.UpdateSubscriptionsForContent(ContentID, subscriptionList)
            Finally
                Me.restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Sub

    End Class

End Namespace
