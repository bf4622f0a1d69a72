Imports System.Web
Imports System.Text
Imports System.Collections.Specialized
Imports System.Xml
Imports System.Xml.XPath
Imports System.Xml.Serialization
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.CommonApi
Imports Jallavik.Cms.Interfaces.Context
Imports Jallavik.Cms.Framework.UI
Imports Jallavik.Cms.Framework.Settings
Imports Jallavik.Cms.Framework.Settings.Email
Imports Jallavik.Cms.Framework.Settings.Display
Imports Jallavik.Cms.BusinessObjects.Content.Reports
Imports Jallavik.Cms.Content
Imports Jallavik.Cms.Content.JallavikContentModel
Imports Jallavik.Cms.Organization
Imports Jallavik.Cms.Search

Partial Public Class ContentAPI
    Inherits CommonApi
    
#Region "Subscription Management"

    ''' <summary>
    ''' Reads every subscription message and copies each row of the 1-based Collection into a
    ''' 0-based array, so row n lands in result(n-1). For example, 3 rows fill result(0) to
    ''' result(2) from data(1) to data(3). An empty result returns Nothing rather than an empty
    ''' array.
    ''' </summary>
    Public Function GetAllSubscriptionMessages() As EmailMessageData()
        Dim data As Collection
        Dim result() As EmailMessageData = Nothing
        Dim msgIndex As Integer = 0

        Try
            data = EkContentRef.GetAllSubscriptionMessages()
            If (data.Count > 0) Then
                ReDim result(0 To data.Count - 1)
                For msgIndex = 1 To data.Count
                    result(msgIndex - 1) = New EmailMessageData()
                    ' Each key read here must exist in the row, because a VB Collection throws on
                    ' an unknown key and the Catch then hands the error to
                    ' EkException.ThrowException. Collection keys match without regard to case, so
                    ' "language" also finds a "Language" entry.
                    result(msgIndex - 1).Id = CType(data.Item(msgIndex)("ID"), Long)
                    result(msgIndex - 1).Title = CType(data.Item(msgIndex)("Name"), String)
                    result(msgIndex - 1).Text = CType(data.Item(msgIndex)("Text"), String)
                    result(msgIndex - 1).Subject = CType(data.Item(msgIndex)("Subject"), String)
                    result(msgIndex - 1).LanguageId = CType(data.Item(msgIndex)("language"), Integer)
                    result(msgIndex - 1).Type = CType(data.Item(msgIndex)("Type"), Jallavik.Cms.Common.EkEnumeration.EmailMessageTypes)
                Next
            Else
                result = Nothing
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Uses the same row-to-array mapping as GetAllSubscriptionMessages, but only for messages of
    ''' MessageType, and it also reads the IsDefault column.
    ''' </summary>
    Public Function GetSubscriptionMessagesForType(ByVal MessageType As EkEnumeration.EmailMessageTypes) As EmailMessageData()
        Dim data As Collection
        Dim result() As EmailMessageData = Nothing
        Dim msgIndex As Integer = 0

        Try
            data = EkContentRef.GetSubscriptionMessagesByType(MessageType)
            If (data.Count > 0) Then
                ReDim result(0 To data.Count - 1)
                For msgIndex = 1 To data.Count
                    result(msgIndex - 1) = New EmailMessageData()
                    result(msgIndex - 1).Id = CType(data.Item(msgIndex)("ID"), Long)
                    result(msgIndex - 1).Title = CType(data.Item(msgIndex)("Name"), String)
                    result(msgIndex - 1).Text = CType(data.Item(msgIndex)("Text"), String)
                    result(msgIndex - 1).Subject = CType(data.Item(msgIndex)("Subject"), String)
                    result(msgIndex - 1).LanguageId = CType(data.Item(msgIndex)("language"), Integer)
                    result(msgIndex - 1).Type = CType(data.Item(msgIndex)("Type"), Jallavik.Cms.Common.EkEnumeration.EmailMessageTypes)
                    ' IsDefault is converted to Integer before it is assigned. A DBNull or
                    ' non-numeric value there makes CType throw, and the Catch then handles the
                    ' error.
                    result(msgIndex - 1).IsDefault = CType(data.Item(msgIndex)("IsDefault"), Integer)
                Next
            Else
                result = Nothing
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Passes straight through to the data layer with no Try block, so any exception reaches the
    ''' caller unchanged instead of going through EkException.ThrowException as in the methods
    ''' above.
    ''' </summary>
    Public Function GetDefaultSubscriptionMessageForType(ByVal MessageType As EkEnumeration.EmailMessageTypes) As EmailMessageData()
        Return (EkContentRef.GetDefaultSubscriptionMessage(MessageType))
    End Function

    Public Function GetSubscriptionMessageById(ByVal Id As Long) As EmailMessageData
        Return (EkContentRef.GetSubscriptionMessage(Id))
    End Function

    ''' <summary>
    ''' The caller builds the Collection, and EkContentRef decides which keys it needs. Nothing is
    ''' checked here, and any failure is passed to EkException.ThrowException. The same pattern
    ''' holds for update, delete and the EmailFrom add, update and delete methods.
    ''' </summary>
    Public Sub AddSubscriptionMessage(ByVal data As Collection)
        Try
            EkContentRef.AddSubscriptionMessage(data)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

    Public Sub UpdateSubscriptionMessage(ByVal data As Collection)
        Try
            EkContentRef.UpdateSubscriptionMessage(data)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

    Public Sub DeleteSubscriptionMessage(ByVal data As Collection)
        Try
            EkContentRef.DeleteSubscriptionMessage(data)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

#End Region

#Region "Email From Email Adress"

    ''' <summary>
    ''' Copies every sender address row into a 0-based array, with row n going to slot n-1. An empty
    ''' result returns Nothing.
    ''' </summary>
    Public Function GetAllEmailFrom() As EmailFromData()
        Dim data As Collection
        Dim result() As EmailFromData = Nothing
        Dim rowIndex As Integer = 0

        Try
            data = EkContentRef.GetAllEmailFrom()
            If (data.Count > 0) Then
                ReDim result(0 To data.Count - 1)
                For rowIndex = 1 To data.Count
                    result(rowIndex - 1) = New EmailFromData()
                    result(rowIndex - 1).Id = CType(data.Item(rowIndex)("ID"), Long)
                    result(rowIndex - 1).Email = CType(data.Item(rowIndex)("Email"), String)
                Next
            Else
                result = Nothing
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return result
    End Function

    Public Function GetEmailFromById(ByVal Id As Long) As EmailFromData
        Dim data As Collection
        Dim result As EmailFromData = Nothing

        Try
            ' GetEmailFromByID returns a single record whose fields are keyed by name, not a list
            ' of rows. So Item("id") reads the field directly, and Count > 0 only means some field
            ' came back.
            data = EkContentRef.GetEmailFromByID(Id)
            If (data.Count > 0) Then
                result = New EmailFromData()
                result.Id = CType(data.Item("id"), Long)
                result.Email = CType(data.Item("Email"), String)
            Else
                result = Nothing
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return result
    End Function

    Public Sub AddEmailFrom(ByVal data As Collection)
        Try
            EkContentRef.AddEmailFrom(data)

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

    Public Sub UpdateEmailFrom(ByVal data As Collection)
        Try
            EkContentRef.UpdateEmailFrom(data)

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

    Public Sub DeleteEmailFrom(ByVal data As Collection)
        Try
            EkContentRef.DeleteEmailFrom(data)

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

#End Region

#Region "Content Rating"

    ''' <summary>
    ''' Builds the rating markup for one content item, saves a rating or review first in add/edit
    ''' mode, and then applies an XSLT if one is named. CustomParams is ByRef, and the caller gets
    ''' back "xml" and "xsl" entries written into it.
    ''' </summary>
    Public Function GetContentRatingString(ByVal contentID As Long, ByVal scUniqueID As String, ByVal ShowMode As String, ByVal urlpath As String, ByVal urlparams As NameValueCollection, ByRef CustomParams As CustomAttributeList) As String
        Dim returnstring As New System.Text.StringBuilder
        Dim ReturnStr As String = ""
        Dim ratingid As Integer = 0
        Dim review As String = ""
        Dim rating As Integer = 0
        Dim visitorid As String = ""
        Dim moderate As Boolean = False
        Dim numReviews As Integer = 0

        '// Format CustomParams values
        If CustomParams.GetItemByName("postback").DoesAtrributeExist Then
            ' A postback switches to add/edit mode whatever ShowMode was passed, but the
            ' getreviews check below runs later and can still switch the mode to list.
            ShowMode = "addedit"
        End If
        If CustomParams.GetItemByName("moderate").DoesAtrributeExist Then
            moderate = CType(CustomParams.GetItemByName("moderate").Value, Boolean)
        End If
        If CustomParams.GetItemByName("getreviews").DoesAtrributeExist Then
            ' A positive getreviews value overrides both the passed ShowMode and a postback,
            ' because it is checked last. Its count goes to numReviews, which is later passed to
            ' ContentRatingXSLT.
            If CustomParams.GetItemByName("getreviews").Value > 0 Then
                ShowMode = "list"
                numReviews = CType(CustomParams.GetItemByName("getreviews").Value, Integer)
            End If
        End If

        '// Make output markup
        Select Case ShowMode.ToLower
            ' Mode matching ignores case. Any mode other than list or addedit falls to Case Else,
            ' which produces the same markup as list.
            Case "list"
                returnstring.Append(GetContentRating_Rating(contentID, scUniqueID, ShowMode, urlpath, urlparams, CustomParams))
            Case "addedit"
                ' The visitor, rating id, review text and score default to "", 0, "" and 0 when
                ' their attributes are absent. A missing ratingid therefore leads to a new rating
                ' being added.
                If CustomParams.GetItemByName("visitorid").DoesAtrributeExist Then
                    visitorid = CType(CustomParams.GetItemByName("visitorid").Value, String)
                End If
                If CustomParams.GetItemByName("ratingid").DoesAtrributeExist Then
                    ratingid = CType(CustomParams.GetItemByName("ratingid").Value, Integer)
                End If
                If CustomParams.GetItemByName("review").DoesAtrributeExist Then
                    review = CType(CustomParams.GetItemByName("review").Value, String)
                End If
                If CustomParams.GetItemByName("rating").DoesAtrributeExist Then
                    rating = CType(CustomParams.GetItemByName("rating").Value, Integer)
                End If

                ' Update or add the rating/review.
                If ratingid > 0 Then
                    Dim updaterating As New ContentReviewData
                    updaterating = EkContentRef.GetContentRating(ratingid)
                    updaterating.UserComments = review
                    If moderate Then
                        updaterating.State = EkEnumeration.ContentReviewState.Unapproved
                    End If
                    updaterating.Rating = rating
                    updaterating = EkContentRef.UpdateContentReview(updaterating)
                Else
                    ratingid = CType(EkContentRef.ContentRatingAddRating(contentID, visitorid, rating, review, Not (moderate)), Integer)
                End If

                ' The markup is built after the save so it reflects the change. Replace changes
                ' every "<ratingid>" tag, so "<ratingid>7</ratingid>" becomes
                ' "<userrated>1</userrated><ratingid>7</ratingid>".
                Dim ConfirmMsgXML As String = Replace(GetContentRating_Rating(contentID, scUniqueID, ShowMode, urlpath, urlparams, CustomParams), "<ratingid>", "<userrated>1</userrated><ratingid>")
                ' The "xml" entry is created only if it is missing and then overwritten, so
                ' repeated calls never add a duplicate.
                If Not (CustomParams.GetItemByName("xml").DoesAtrributeExist) Then
                    CustomParams.Add("xml")
                End If
                CustomParams.GetItemByName("xml").Value = ConfirmMsgXML
                returnstring.Append(ConfirmMsgXML)

            Case Else
                returnstring.Append(GetContentRating_Rating(contentID, scUniqueID, ShowMode, urlpath, urlparams, CustomParams))
        End Select

        '// Transform markup
        If CustomParams.GetItemByName("xslt").DoesAtrributeExist Then
            Dim xsltStr As String = CType(CustomParams.GetItemByName("xslt").Value, String)
            ' Only these six built-in names, matched without regard to case, are turned into
            ' stylesheet text by ContentRatingXSLT. Any other value is passed on to
            ' TransformXsltPackage as given.
            If xsltStr.ToLower = "5 stars" _
                Or xsltStr.ToLower = "ajax 5 stars" _
                Or xsltStr.ToLower = "5 stars with increments" _
                Or xsltStr.ToLower = "ajax 5 stars with increments" _
                Or xsltStr.ToLower = "review list" _
                Or xsltStr.ToLower = "ajax 5 stars comment" Then
                xsltStr = ContentRatingXSLT(contentID, scUniqueID, xsltStr, moderate, numReviews)
            End If
            ReturnStr = TransformXsltPackage(returnstring.ToString(), xsltStr, False)
            ' The resolved stylesheet is echoed back through the "xsl" entry, so the caller can
            ' see the text that was actually applied.
            If Not (CustomParams.GetItemByName("xsl").DoesAtrributeExist) Then
                CustomParams.Add("xsl")
            End If
            CustomParams.GetItemByName("xsl").Value = xsltStr
        Else
            ' With no xslt attribute, the markup is returned untransformed.
            ReturnStr = returnstring.ToString()
        End If
        Return (ReturnStr)
    End Function


#End Region

End Class
