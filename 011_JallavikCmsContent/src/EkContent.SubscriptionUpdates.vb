' Manages the subscriptions attached to content items and folders on the partial EkContent class.
' It deletes a subscription after an admin check, attaches subscription lists, updates or clears
' subscription properties, and sends notifications for synchronized content. Each data access goes
' through a new EkContentRW built from m_RequestInfo, and exceptions are handed to
' EkException.ThrowException. The attach methods rebuild every entry as a one-item Collection
' keyed "ID" before calling AddSubscriptionsForObject.
#Region "Imports"

Imports System.Collections.Generic
Imports System.Data
Imports Jallavik.Cms.Common

#End Region

Partial Public Class EkContent
    Implements DataIO.IPermission

#Region "Constructor & variables"
    'PRIVATE FIELDS

#End Region

#Region "Subscriptions"
    ''' <summary>
    ''' Only callers passing the IsAdmin check with all-zero ids may delete. The ID is checked for
    ''' existence first, so a missing subscription raises a localized message rather than reaching
    ''' DeleteSubscription.
    ''' </summary>
    Public Function DeleteSubscription(ByVal SubscriptionObj As Collection) As Boolean
        Dim bReturnValue As Boolean
        Dim rw As Jallavik.Cms.DataIO.EkContentRW
        Dim userId As Int64
        Dim l_str_error As String

        userId = Me.m_iCallerId
        Try
            ' check if user has permission to delete subscriptions
            If Not IsAllowed(0, 0, "users", "IsAdmin", 0) Then
                ' The string is a message key resolved through GetMessage, not the final text
                ' shown.
                l_str_error = "com: user does not have permission"
                Throw New Exception(GetMessage(l_str_error))
            End If
            rw = New DataIO.EkContentRW(m_RequestInfo)
            If rw.GetSubscriptionByID(SubscriptionObj("ID")).Count = 0 Then ' no subscription exists
                l_str_error = "com: subscription does not exist"
                Throw New Exception(GetMessage(l_str_error))
            End If
            bReturnValue = rw.DeleteSubscription(SubscriptionObj("ID"))
            Return bReturnValue
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            rw = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Overload taking plain IDs. For example, the list {5, 9} becomes two inner collections, each
    ''' holding one value under the key "ID", which is the shape AddSubscriptionsForObject is given
    ''' by every caller here.
    ''' </summary>
    Public Sub UpdateSubscriptionsForContent(ByVal ContentID As Long, ByVal subscriptionList As List(Of Long))
        Dim rw As DataIO.EkContentRW
        Dim subscriptionCollection As Collection = Nothing
        Dim currentSub As Collection

        Try
            rw = New DataIO.EkContentRW(m_RequestInfo)

            subscriptionCollection = New Collection

            ' List(Of Long) is zero-based, unlike the 1-based Collection loops below. An empty
            ' list still sends an empty collection to the data layer.
            For count As Integer = 0 To subscriptionList.Count - 1
                currentSub = New Collection
                currentSub.Add(subscriptionList(count), "ID")
                subscriptionCollection.Add(currentSub)
            Next
            rw.AddSubscriptionsForObject(ContentID, EkEnumeration.CMSObjectTypes.Content, subscriptionCollection)
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            subscriptionCollection = Nothing
            rw = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' The input is a Collection of Collections, each exposing "ID". A Nothing cData returns False
    ''' and leaves the content's subscriptions untouched.
    ''' </summary>
    Public Function UpdateSubscriptionsForContent(ByVal ContentID As Long, ByVal cData As Collection) As Boolean
        Dim rw As DataIO.EkContentRW
        Dim subscriptionCollection As Collection
        Dim currentSub As Collection
        Dim obj As Integer
        Dim result As Boolean

        Try
            rw = New DataIO.EkContentRW(m_RequestInfo)
            '// Attach the subscriptions (properties are not yet supported for folders)
            If Not cData Is Nothing Then
                subscriptionCollection = New Collection

                ' VB Collection indices start at 1, so the loop runs 1 to Count. cData(obj)("ID")
                ' is a late-bound lookup on each inner collection.
                For obj = 1 To cData.Count
                    currentSub = New Collection
                    currentSub.Add(cData(obj)("ID"), "ID")
                    subscriptionCollection.Add(currentSub)
                Next
                result = rw.AddSubscriptionsForObject(ContentID, EkEnumeration.CMSObjectTypes.Content, subscriptionCollection)
            Else
                result = False
            End If
            Return result
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            subscriptionCollection = Nothing
            currentSub = Nothing
            rw = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same shape as the content overload, except a Nothing cData clears the folder's subscriptions
    ''' instead of returning False.
    ''' </summary>
    Public Function UpdateSubscriptionsForFolder(ByVal FolderID As Long, ByVal cData As Collection) As Boolean
        Dim result As Boolean
        Dim rw As DataIO.EkContentRW
        Dim subscriptionCollection As Collection
        Dim currentSub As Collection
        Dim obj As Integer

        Try
            rw = New DataIO.EkContentRW(m_RequestInfo)
            '// Attach the subscriptions (properties are not yet supported for folders)
            If Not cData Is Nothing Then
                subscriptionCollection = New Collection

                For obj = 1 To cData.Count
                    currentSub = New Collection
                    currentSub.Add(cData(obj)("ID"), "ID")
                    subscriptionCollection.Add(currentSub)
                Next
                result = rw.AddSubscriptionsForObject(FolderID, EkEnumeration.CMSObjectTypes.Folder, subscriptionCollection)
            Else
                result = rw.ClearSubscriptionsForObject(FolderID, EkEnumeration.CMSObjectTypes.Folder)
            End If
            Return result
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            subscriptionCollection = Nothing
            currentSub = Nothing
            rw = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Passes the properties straight through with no null check; content has no clearing branch.
    ''' </summary>
    Public Function UpdateSubscriptionPropertiesForContent(ByVal ContentID As Long, ByVal sub_prop_data As SubscriptionPropertiesData) As Boolean

        Dim bRetVal As Boolean
        Dim rw As Jallavik.Cms.DataIO.EkContentRW

        Try

            rw = New DataIO.EkContentRW(m_RequestInfo)
            bRetVal = rw.UpdateSubscriptionPropertiesForObject(ContentID, EkEnumeration.CMSObjectTypes.Content, sub_prop_data)

            Return bRetVal

        Catch ex As Exception
            EkException.ThrowException(ex)

        Finally

        End Try

    End Function

    Public Function UpdateSubscriptionPropertiesForFolder(ByVal FolderID As Long, ByVal sub_prop_data As SubscriptionPropertiesData) As Boolean
        Dim bRetVal As Boolean
        Dim rw As DataIO.EkContentRW

        Try
            rw = New DataIO.EkContentRW(m_RequestInfo)
            ' Properties are saved only when data is present and either BreakInheritance is set or
            ' FolderID is 0. For example, folder 12 with BreakInheritance False is cleared, while
            ' folder 0 with BreakInheritance False is saved. A Nothing sub_prop_data always
            ' clears.
            If Not sub_prop_data Is Nothing AndAlso (sub_prop_data.BreakInheritance Or FolderID = 0) Then
                bRetVal = rw.UpdateSubscriptionPropertiesForObject(FolderID, EkEnumeration.CMSObjectTypes.Folder, sub_prop_data)
            Else
                bRetVal = rw.ClearAllPropertiesandSubscritionsfromObject(FolderID, EkEnumeration.CMSObjectTypes.Folder)
            End If
            Return bRetVal
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            rw = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Does nothing when DisableWebAlerts is set. Otherwise each returned row supplies a content id
    ''' in column 0 and a language id in column 1.
    ''' </summary>
    Public Sub NotifySubscriptionForSynchronizedContent(ByVal startVersion As Long, ByVal syncType As Integer)
        Dim ds As DataSet
        Dim dr As DataRow
        Try

            If Not m_RequestInfo.DisableWebAlerts Then
                ds = (New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)).GetAllSynchronizedSubscription(startVersion, syncType)
                If (ds IsNot Nothing) AndAlso (ds.Tables(0).Rows.Count > 0) Then

                    For Each dr In ds.Tables(0).Rows
                        ' Each row has its own Try, so a failed notification is only logged and
                        ' the remaining rows are still processed.
                        Try
                            NotifySubscriptionSubsystemWithLanguage(Convert.ToInt64(dr(0)), Convert.ToInt32(dr(1)))
                        Catch ex As Exception
                            EkException.LogException(ex)
                        End Try
                    Next
                End If
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Temporarily switches RequestInformation.ContentLanguage so NotifySubscriptionSubsystem runs
    ''' under the row's language. The Finally block restores the previous language even when the
    ''' notification throws, keeping later work in the request on its original language.
    ''' </summary>
    Private Sub NotifySubscriptionSubsystemWithLanguage(ByVal contentId As Long, ByVal languageId As Integer)
        Dim currentLanguageId As Integer = RequestInformation.ContentLanguage
        Try
            RequestInformation.ContentLanguage = languageId
            NotifySubscriptionSubsystem(contentId)
        Finally
            RequestInformation.ContentLanguage = currentLanguageId
        End Try
    End Sub
#End Region

End Class
