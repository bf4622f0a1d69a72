' Builds an XML summary of content ratings and reviews, and passes review, rating-statistics and
' role-member requests through to the EkContentRW and EkUserRW data helpers. Each method creates
' its own helper bound to m_RequestInfo, so the only state the methods share is that request
' context. GetMyContentRating reads a statistics collection, optionally lists reviews through
' GetContentReview, and shortens each review with FindFirstWords. Both GetMyContentRating and
' GetContentRating turn short sort keys into ORDER BY fragments. Failures are handled in four
' ways: logged, rewrapped with a method tag, passed to EkException.ThrowException, or replaced by
' an empty collection.
#Region "Imports"

Imports System.Text
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.DataIO

#End Region

Partial Public Class EkContent

#Region "Rating and Reviews Stats"
    ''' <summary>
    ''' Returns a string that is always wrapped in a result element and always holds the localized
    ''' resourceStrings block. The general statistics and the items list are added only when
    ''' contentid is positive or GetList is 2. GetList 1 lists reviews of the content, GetList 2
    ''' lists reviews by user_id, and any other value leaves items empty. MinimumNumber hides the
    ''' average when there are too few ratings. iWords sets the length of each review summary.
    ''' MaxNumber is passed through to the review query.
    ''' </summary>
    Public Function GetMyContentRating(ByVal contentid As Int64, ByVal user_id As Int64, ByVal visitor_id As String, ByVal MinimumNumber As Integer, ByVal GetList As Integer, ByVal MaxNumber As Integer, ByVal iWords As Integer, ByVal sorderby As String) As String
        Dim content_rating As New Collection
        Dim objEkContentRW As New EkContentRW(m_RequestInfo)
        Dim result As New StringBuilder
        Dim Total As Integer = 0
        Dim Rating As Integer = 0
        Dim RatingDecimal As Integer = 0
        Dim starAverage As Decimal = 0

        result.Append("<result>").Append(Environment.NewLine)

        Try

            result.Append("<resourceStrings>")
            result.Append("<stringAverage>").Append(GetMessage("lbl sc contentreview average")).Append("</stringAverage>")
            result.Append("<stringReviews>").Append(GetMessage("lbl sc contentreview reviews")).Append("</stringReviews>")
            result.Append("<stringPendingApproval>").Append(GetMessage("lbl sc contentreview pending approval")).Append("</stringPendingApproval>")
            result.Append("<stringRejected>").Append(GetMessage("lbl sc contentreview rejected")).Append("</stringRejected>")
            result.Append("<stringBy>").Append(GetMessage("lbl sc contentreview by")).Append("</stringBy>")
            result.Append("<stringAnon>").Append(GetMessage("lbl sc contentreview anon")).Append("</stringAnon>")
            result.Append("<stringYourReviewAccepted>").Append(GetMessage("lbl sc contentreview your review accepted")).Append("</stringYourReviewAccepted>")
            result.Append("<stringYourRating>").Append(GetMessage("lbl sc contentreview your rating")).Append("</stringYourRating>")
            result.Append("<stringYourReview>").Append(GetMessage("lbl sc contentreview your review")).Append("</stringYourReview>")
            result.Append("<stringOutOf5>").Append(GetMessage("lbl sc contentreview out of 5")).Append("</stringOutOf5>")
            result.Append("<stringFeedback>").Append(GetMessage("lbl sc contentreview feedback")).Append("</stringFeedback>")
            result.Append("<stringThankYou>").Append(GetMessage("lbl sc contentreview thank you")).Append("</stringThankYou>")
            result.Append("<stringSend>").Append(GetMessage("lbl sc contentreview send")).Append("</stringSend>")
            result.Append("<stringClose>").Append(GetMessage("lbl sc contentreview close")).Append("</stringClose>")
            result.Append("<stringSubmit>").Append(GetMessage("lbl sc contentreview submit")).Append("</stringSubmit>")
            result.Append("<stringClear>").Append(GetMessage("lbl sc contentreview clear")).Append("</stringClear>")
            result.Append("</resourceStrings>")

            ' A user listing (GetList 2) does not need a content id, so it passes this gate even
            ' when contentid is 0 or below.
            If (contentid > 0) Or (GetList = 2) Then ' check content_id parm

                ' Statistics are looked up for the caller id from the request info, not for the
                ' user_id argument. user_id is used only by the GetList 2 query further down.
                content_rating = objEkContentRW.GetContentStatistics(contentid, m_RequestInfo.CallerId, visitor_id)
                ' A word count below 1 becomes 15, so FindFirstWords never receives zero or a
                ' negative size from this method.
                If iWords < 1 Then iWords = 15

                ' Total takes the collection's "sum" and Rating takes its "total", so Total is the
                ' sum of all ratings and Rating is how many there are. A missing key makes the
                ' Collection lookup throw. The Catch below then logs the error, and the output
                ' ends wherever it had reached.
                Total = Convert.ToInt32(content_rating("sum"))
                Rating = Convert.ToInt32(content_rating("total"))

                ' The division is done in Double, so IIf evaluating both branches on zero ratings
                ' gives NaN instead of an exception, and 0 is chosen. Storing the result in an
                ' Integer rounds it. Example: sum 37 over 5 ratings gives 7.4, which becomes 7.
                RatingDecimal = IIf(Rating > 0, Total / Rating, 0)
                ' The average is rounded with Math.Round and then halved. Example: 37/5 = 7.4
                ' rounds to 7, giving 3.5. Math.Round rounds halves to even, so 6.5 becomes 6 and
                ' then 3. With no ratings the string "0" converts to 0.
                starAverage = IIf(Rating > 0, Math.Round(Total / Rating) / 2, "0")

                result.Append(" <general>").Append(Environment.NewLine)
                result.Append("  <ratingid>" & content_rating("ratingid") & "</ratingid>").Append(Environment.NewLine)
                result.Append("  <myrating>" & content_rating("myrating") & "</myrating>").Append(Environment.NewLine)

                ' When a minimum is set and fewer ratings exist, the average is masked. Example:
                ' MinimumNumber 3 with 2 ratings writes -1 for average and staraverage and 0 for
                ' rated. A minimum of 0 or below always shows the real values.
                If MinimumNumber > 0 Then
                    If MinimumNumber > Rating Then
                        result.Append("  <average>-1</average>").Append(Environment.NewLine)
                        result.Append("  <rated>0</rated>").Append(Environment.NewLine)
                        result.Append("  <staraverage>-1</staraverage>").Append(Environment.NewLine)
                    Else
                        result.Append("  <average>" & CStr(RatingDecimal) & "</average>").Append(Environment.NewLine)
                        result.Append("  <rated>" & content_rating("rated") & "</rated>").Append(Environment.NewLine)
                        result.Append("  <staraverage>" & CStr(starAverage.ToString) & "</staraverage>").Append(Environment.NewLine)
                    End If
                Else
                    result.Append("  <average>" & CStr(RatingDecimal) & "</average>").Append(Environment.NewLine)
                    result.Append("  <rated>" & content_rating("rated") & "</rated>").Append(Environment.NewLine)
                    result.Append("  <staraverage>" & CStr(starAverage.ToString) & "</staraverage>").Append(Environment.NewLine)
                End If

                ' The raw count and sum are written even when the averages above are masked, so a
                ' client can still rebuild the average.
                result.Append("  <total>" & CStr(Rating) & "</total>").Append(Environment.NewLine)
                result.Append("  <sum>" & CStr(Total) & "</sum>").Append(Environment.NewLine)

                ' Eleven values, keyed r0 through r10, are copied from the statistics collection
                ' exactly as they are stored.
                result.Append("  <r0>" & content_rating("r0") & "</r0>").Append(Environment.NewLine)
                result.Append("  <r1>" & content_rating("r1") & "</r1>").Append(Environment.NewLine)
                result.Append("  <r2>" & content_rating("r2") & "</r2>").Append(Environment.NewLine)
                result.Append("  <r3>" & content_rating("r3") & "</r3>").Append(Environment.NewLine)
                result.Append("  <r4>" & content_rating("r4") & "</r4>").Append(Environment.NewLine)
                result.Append("  <r5>" & content_rating("r5") & "</r5>").Append(Environment.NewLine)
                result.Append("  <r6>" & content_rating("r6") & "</r6>").Append(Environment.NewLine)
                result.Append("  <r7>" & content_rating("r7") & "</r7>").Append(Environment.NewLine)
                result.Append("  <r8>" & content_rating("r8") & "</r8>").Append(Environment.NewLine)
                result.Append("  <r9>" & content_rating("r9") & "</r9>").Append(Environment.NewLine)
                result.Append("  <r10>" & content_rating("r10") & "</r10>").Append(Environment.NewLine)
                result.Append("  <hits>" & content_rating("hits") & "</hits>").Append(Environment.NewLine)
                ' The review text goes inside CDATA so markup in the review does not end the
                ' element. The other general fields are concatenated directly.
                result.Append("  <review><![CDATA[" & content_rating("review") & "]]></review>").Append(Environment.NewLine)
                result.Append("  <state>" & content_rating("state") & "</state>").Append(Environment.NewLine)
                result.Append("  <date>" & content_rating("ratingdate") & "</date>").Append(Environment.NewLine)
                result.Append(" </general>").Append(Environment.NewLine)

                result.Append(" <items>").Append(Environment.NewLine)

                ' A trailing "-" picks descending order and a bare key picks ascending. Any other
                ' key, including an empty one, becomes an empty string. A Nothing sorderby fails
                ' on ToLower, and the Catch below handles it. GetContentRating uses the same
                ' mapping, so the two must be changed together.
                Select Case sorderby.ToLower
                    Case "rating-"
                        sorderby = "content_rating_tbl.user_rating DESC"
                    Case "rating"
                        sorderby = "content_rating_tbl.user_rating ASC"
                    Case "date-"
                        sorderby = "content_rating_tbl.rating_date DESC"
                    Case "date"
                        sorderby = "content_rating_tbl.rating_date ASC"
                    Case "name-"
                        sorderby = "users.user_name DESC"
                    Case "name"
                        sorderby = "users.user_name ASC"
                    Case "title-"
                        sorderby = "content.content_title DESC"
                    Case "title"
                        sorderby = "content.content_title ASC"
                    Case Else
                        sorderby = ""
                End Select

                ' Each branch creates an empty array and then replaces it with the query result.
                If GetList = 1 Then
                    'For Content
                    Dim myResults As ContentReviewData() = Array.CreateInstance(GetType(ContentReviewData), 0)

                    ' Asks for every review of this content, in any state, with no visitor filter,
                    ' ordered by the mapped sort and capped by MaxNumber.
                    myResults = objEkContentRW.GetContentReview(0, contentid, 0, -1, "", sorderby, MaxNumber)

                    For x As Integer = 0 To (myResults.Length - 1)
                        result.Append(" <item>").Append(Environment.NewLine)
                        result.Append("  <ratingid>" & myResults(x).ID.ToString & "</ratingid>").Append(Environment.NewLine)
                        result.Append("  <rating>" & myResults(x).Rating & "</rating>").Append(Environment.NewLine)
                        result.Append("  <review><![CDATA[" & myResults(x).UserComments & "]]></review>").Append(Environment.NewLine)
                        ' HTML is stripped before the text is cut to iWords words, so tags do not
                        ' count as words.
                        result.Append("  <reviewsummary><![CDATA[" & FindFirstWords(EkFunctions.RemoveHTML(myResults(x).UserComments), iWords) & "]]></reviewsummary>").Append(Environment.NewLine)
                        result.Append("  <state>" & CStr(myResults(x).State) & "</state>").Append(Environment.NewLine)
                        result.Append("  <date>" & myResults(x).RatingDate & "</date>").Append(Environment.NewLine)
                        result.Append("  <username><![CDATA[" & myResults(x).Username & "]]></username>").Append(Environment.NewLine)
                        result.Append("  <userdisplayname><![CDATA[" & myResults(x).UserDisplayName & "]]></userdisplayname>").Append(Environment.NewLine)
                        result.Append("  <userfirstname><![CDATA[" & myResults(x).UserFirstName & "]]></userfirstname>").Append(Environment.NewLine)
                        result.Append("  <userlastname><![CDATA[" & myResults(x).UserLastName & "]]></userlastname>").Append(Environment.NewLine)
                        result.Append("  <useravatar><![CDATA[" & myResults(x).UserAvatar & "]]></useravatar>").Append(Environment.NewLine)

                        ' Each item repeats the overall rounded average, not its own rating.
                        result.Append("  <average>" & CStr(RatingDecimal) & "</average>").Append(Environment.NewLine)

                        ' Below added for having both review and image on same result object
                        result.Append("  <userid>" & myResults(x).UserID & "</userid>").Append(Environment.NewLine)
                        result.Append("  <contenttitle><![CDATA[" & myResults(x).ContentTitle & "]]></contenttitle>").Append(Environment.NewLine)
                        result.Append("  <contentquicklink><![CDATA[" & myResults(x).ContentQuickLink & "]]></contentquicklink>").Append(Environment.NewLine)
                        result.Append("  <contentid>" & myResults(x).ContentID & "</contentid>").Append(Environment.NewLine)

                        result.Append(" </item>").Append(Environment.NewLine)
                    Next x

                ElseIf GetList = 2 Then
                    'For Users
                    Dim myResults As ContentReviewData() = Array.CreateInstance(GetType(ContentReviewData), 0)

                    ' Same query as the content branch, but keyed by user_id with content id 0, so
                    ' it returns that user's reviews across all content.
                    myResults = objEkContentRW.GetContentReview(0, 0, user_id, -1, "", sorderby, MaxNumber)

                    For x As Integer = 0 To (myResults.Length - 1)
                        result.Append(" <item>").Append(Environment.NewLine)
                        result.Append("  <ratingid>" & myResults(x).ID.ToString & "</ratingid>").Append(Environment.NewLine)
                        result.Append("  <rating>" & myResults(x).Rating & "</rating>").Append(Environment.NewLine)
                        result.Append("  <review><![CDATA[" & myResults(x).UserComments & "]]></review>").Append(Environment.NewLine)
                        result.Append("  <reviewsummary><![CDATA[" & FindFirstWords(EkFunctions.RemoveHTML(myResults(x).UserComments), iWords) & "]]></reviewsummary>").Append(Environment.NewLine)
                        result.Append("  <state>" & CStr(myResults(x).State) & "</state>").Append(Environment.NewLine)
                        result.Append("  <date>" & myResults(x).RatingDate & "</date>").Append(Environment.NewLine)
                        result.Append("  <username><![CDATA[" & myResults(x).Username & "]]></username>").Append(Environment.NewLine)
                        result.Append("  <userdisplayname><![CDATA[" & myResults(x).UserDisplayName & "]]></userdisplayname>").Append(Environment.NewLine)
                        result.Append("  <userfirstname><![CDATA[" & myResults(x).UserFirstName & "]]></userfirstname>").Append(Environment.NewLine)
                        result.Append("  <userlastname><![CDATA[" & myResults(x).UserLastName & "]]></userlastname>").Append(Environment.NewLine)
                        result.Append("  <useravatar><![CDATA[" & myResults(x).UserAvatar & "]]></useravatar>").Append(Environment.NewLine)

                        result.Append("  <average>" & CStr(RatingDecimal) & "</average>").Append(Environment.NewLine)

                        ' Below added for having both review and image on same result object
                        result.Append("  <userid>" & myResults(x).UserID & "</userid>").Append(Environment.NewLine)
                        result.Append("  <contenttitle><![CDATA[" & myResults(x).ContentTitle & "]]></contenttitle>").Append(Environment.NewLine)
                        result.Append("  <contentquicklink><![CDATA[" & myResults(x).ContentQuickLink & "]]></contentquicklink>").Append(Environment.NewLine)
                        result.Append("  <contentid>" & myResults(x).ContentID & "</contentid>").Append(Environment.NewLine)

                        result.Append(" </item>").Append(Environment.NewLine)
                    Next x
                End If
                ' The items element is closed even when GetList matched neither branch, which
                ' leaves it empty.
                result.Append(" </items>").Append(Environment.NewLine)
            End If

        Catch ex As Exception
            ' Exceptions are logged as Information entries and not rethrown. The caller receives
            ' whatever was built before the failure, followed by the closing result tag.
            EkException.WriteToEventLog(ex.Message, EventLogEntryType.Information)
        Finally
            content_rating = Nothing

        End Try

        ' Runs after both success and failure, so the root element is always closed.
        result.Append("</result>").Append(Environment.NewLine)

        Return result.ToString
    End Function
    ''' <summary>
    ''' Returns the first howManyToFind space-separated words of input. Listed punctuation becomes
    ''' spaces, and runs of spaces collapse to one before splitting.
    ''' </summary>
    Private Function FindFirstWords(ByVal input As String, ByVal howManyToFind As Integer) As String
        ' filter special characters
        input = input.Replace("\", " ")
        input = input.Replace("/", " ")
        ' Only the full Environment.NewLine sequence is replaced. A lone line feed that does not
        ' match it stays inside a word.
        input = input.Replace(Environment.NewLine, " ")
        input = input.Replace("-", " ")
        input = input.Replace(";", " ")
        input = input.Replace(":", " ")
        input = input.Replace("[", " ")
        input = input.Replace("]", " ")
        input = input.Replace("{", " ")
        input = input.Replace("}", " ")
        input = input.Replace("!", " ")
        input = input.Replace("*", " ")
        input = input.Replace("^", " ")

        ' replace all double spaces to one space
        While input.IndexOf("  ") >= 0
            ' One Replace pass can leave doubles behind: three spaces become two. The loop repeats
            ' until no double space is left.
            input = input.Replace("  ", " ")
        End While

        Dim words As String() = Array.CreateInstance(GetType(String), 0)
        ' A leading or trailing space yields an empty entry, and that entry counts toward the
        ' limit. Example: " a b c" with a limit of 2 splits to "", "a", "b", "c" and returns " a".
        words = input.Split(" ")

        ' A limit of 0 empties the array and returns an empty string. A negative limit would make
        ' Array.Resize throw, but GetMyContentRating never passes one.
        If words.Length > howManyToFind Then
            Array.Resize(words, howManyToFind)
        End If

        Return String.Join(" ", words)
    End Function

    ''' <summary>
    ''' Returns an array of ContentReivew data items for the requested content
    ''' </summary>
    ''' <param name="rating_id">ID of the review to return or 0 for multiple reviews</param>
    ''' <param name="content_id">ID of the content to return, 0 for all and -1 for reviews on no content.</param>
    ''' <param name="user_id">The user who created the review, or 0/-1 for all.</param>
    ''' <param name="rating_state">0 = Pending, 1 = Approved, 5 = Rejected, or -1 for all</param>
    ''' <param name="visitorid">Visitor Id for limiting what reviews visitor can see</param>
    ''' <param name="sorderby">Optional sort order to use during select</param>
    Public Function GetContentRating(ByVal rating_id As Int64, ByVal content_id As Int64, ByVal user_id As Int64, ByVal rating_state As Integer, ByVal visitorid As String, ByVal sorderby As String) As ContentReviewData()
        Dim dbHelper As New EkContentRW(m_RequestInfo)

        ' The review query always receives 0 here, because this overload takes no cap from the
        ' caller.
        Dim MaxNumber As Integer = 0

        ' Mirrors the sort-key mapping in GetMyContentRating. Unknown keys become an empty string
        ' before reaching the data layer.
        Select Case sorderby.ToLower
            Case "rating-"
                sorderby = "content_rating_tbl.user_rating DESC"
            Case "rating"
                sorderby = "content_rating_tbl.user_rating ASC"
            Case "date-"
                sorderby = "content_rating_tbl.rating_date DESC"
            Case "date"
                sorderby = "content_rating_tbl.rating_date ASC"
            Case "name-"
                sorderby = "users.user_name DESC"
            Case "name"
                sorderby = "users.user_name ASC"
            Case "title-"
                sorderby = "content.content_title DESC"
            Case "title"
                sorderby = "content.content_title ASC"
            Case Else
                sorderby = ""
        End Select

        Return dbHelper.GetContentReview(rating_id, content_id, user_id, rating_state, visitorid, sorderby, MaxNumber)

    End Function

    ''' <summary>
    ''' Delete an existing review for a piece of Content.
    ''' </summary>
    ''' <param name="crReview">ContentReview Object</param>
    Public Sub DeleteContentReview(ByVal crReview As ContentReviewData)
        Dim myContentAPI As New EkContentRW(m_RequestInfo)

        Try
            ' The delete goes ahead only when the review names a content id above 0 and IsAllowed
            ' approves "Edit" on "content" for the review's own ID. Otherwise an exception is
            ' raised and sent to EkException.ThrowException.
            If (crReview.ContentID > 0 AndAlso IsAllowed(crReview.ID, 0, "content", "Edit", 0)) Then
                ' Reloads the review by ID with the one-argument GetContentRating. The delete runs
                ' only when the stored review's ID is positive. The object that is deleted is the
                ' caller's crReview, and statistics updating is forced on.
                Dim review As ContentReviewData = GetContentRating(crReview.ID)
                If review.ID > 0 Then
                    myContentAPI.DeleteContentReview(crReview, True)
                Else
                    Throw New Exception("There is no review to delete.")
                End If
            Else
                Throw New Exception("There is no content specified.")
            End If

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Delete an existing review for a piece of Content.
    ''' </summary>
    ''' <param name="crReview">ContentReview Object</param>
    Public Sub DeleteContentReview(ByVal crReview As ContentReviewData, ByVal UpdateStats As Boolean)
        Dim myContentAPI As New EkContentRW(m_RequestInfo)

        Try

            ' This overload skips the content-id and permission checks. It only confirms that the
            ' review exists and lets the caller choose whether statistics are updated.
            Dim review As ContentReviewData = GetContentRating(crReview.ID)
            If review.ID > 0 Then
                myContentAPI.DeleteContentReview(crReview, UpdateStats)
            Else
                Throw New Exception("There is no review to delete.")
            End If

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Updates an existing ContentReviewData object.
    ''' </summary>
    Public Function UpdateContentReview(ByVal crReview As ContentReviewData) As ContentReviewData
        Dim myContentAPI As New EkContentRW(m_RequestInfo)

        Try
            ' The stored copy is read before the update and passed alongside the new values, so
            ' the data layer receives both the old and the new review.
            Dim oldReview As ContentReviewData = GetContentRating(crReview.ID)
            crReview = myContentAPI.UpdateContentReview(crReview, oldReview)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return crReview
    End Function

    ''' <summary>
    ''' Creates a Content Review then returns the object to the caller.
    ''' </summary>
    ''' <param name="userRating">Integer 0-5</param>
    ''' <param name="userComments">String less than 256 chars.</param>
    ''' <param name="Approved">If true, review will skip being created as pending</param>
    Public Function ContentRatingAddRating(ByVal contentid As Int64, ByVal visitorid As String, ByVal userRating As Int32, ByVal userComments As String, ByVal Approved As Boolean) As Int64
        Dim oEkContentRW As New EkContentRW(m_RequestInfo)
        ' Returns the Int64 that the data layer produces, unchanged.
        Return oEkContentRW.ContentRatingAddRating(contentid, visitorid, userRating, userComments, Approved)
    End Function

    ''' <summary>
    ''' Creates a Content Review then returns the object to the caller.
    ''' </summary>
    ''' <param name="userRating">Integer 0-5</param>
    ''' <param name="userComments">String less than 256 chars.</param>
    Public Function ContentRatingAddRating(ByVal contentid As Int64, ByVal visitorid As String, ByVal userRating As Int32, ByVal userComments As String) As Int64

        ' Defaults Approved to True, so reviews added through this overload skip the pending
        ' state.
        Return ContentRatingAddRating(contentid, visitorid, userRating, userComments, True)

    End Function

    ''' <summary>
    ''' Developer Use ONLY.<br />
    ''' Returns a dataset containing all ratings for the given content ID over the
    ''' period specified by the startdate and enddate parameters.
    ''' </summary>
    ''' <param name="contentID">The ID of the content to get ratings for</param>
    ''' <param name="startDate">The start date for the search period</param>
    ''' <param name="endDate">The end date for the search period</param>
    ''' <returns>DataSet containing the results of the search.</returns>
    Public Function GetContentRatingResults(ByVal contentID As Long, ByVal startDate As Date, ByVal endDate As Date) As DataSet
        Dim myContentAPI As New EkContentRW(m_RequestInfo)
        ' A direct pass-through. Any data-layer exception reaches the caller unchanged.
        Return myContentAPI.GetContentRatingResults(contentID, startDate, endDate)
    End Function

    ''' <summary>
    ''' Returns a collection object
    ''' </summary>
    Public Function GetContentStatistics(ByVal contentid As Int64, ByVal user_id As String, ByVal visitor_id As String) As Collection
        Dim myContentAPI As New EkContentRW(m_RequestInfo)

        Try
            ' Any failure is replaced by an empty Collection, so callers cannot tell an error from
            ' missing data. Key lookups such as "sum" on the empty result will then throw. Here
            ' user_id is a String, unlike the Int64 arguments elsewhere.
            Return myContentAPI.GetContentStatistics(contentid, user_id, visitor_id)
        Catch ex As Exception
            Return New Collection
        End Try
    End Function

    ''' <summary>
    ''' This function returns a collection containing the statistics for the
    ''' content and senario specified by the parameters given.
    ''' </summary>
    ''' <remarks>Statistics are determined based on the vote poll type set for the content.
    ''' Single vote results are calculated from the votes, multi-vote from the voteoptions.</remarks>
    Public Function GetContentRatingStatistics(ByVal contentID As Long, ByVal startDate As Date, ByVal endDate As Date) As Collection
        Dim myContentAPI As New EkContentRW(m_RequestInfo)
        ' A direct pass-through with no error handling.
        Return myContentAPI.GetContentRatingStatistics(contentID, startDate, endDate)
    End Function

    ''' <summary>
    ''' Returns a collection containing the hit statistics for the
    ''' content and senario specified by the parameters given.
    ''' </summary>
    Public Function GetContentHitStatistics(ByVal contentID As Long, ByVal startDate As Date, ByVal endDate As Date) As Collection
        Dim myContentAPI As New EkContentRW(m_RequestInfo)
        ' A direct pass-through with no error handling.
        Return myContentAPI.GetContentHitStatistics(contentID, startDate, endDate)
    End Function

    ''' <summary>
    ''' Purges all content ratings for a given period.
    ''' </summary>
    ''' <remarks>ONLY DEVELOER USE.  WILL CAUSE USER / COMMUNITY PROBLEMS IN CMS.  CLIENT SUPPORT
    ''' WILL NOT HELP CLIENTS WHO USE THIS METHOD.  IT IS HEAVILY TRANSACTIONED AND VERY TASKING
    ''' ON THE SERVER.</remarks>
    Public Sub PurgeContentRating(ByVal contentID As Long, ByVal startDate As Date, ByVal endDate As Date)
        Dim myContentAPI As New EkContentRW(m_RequestInfo)
        ' Calls the plural PurgeContentRatings on the helper with the same range. No checks are
        ' made here before the purge.
        myContentAPI.PurgeContentRatings(contentID, startDate, endDate)
    End Sub

#Region "Role: Method"

    ''' <summary>
    ''' Lists the members assigned for the given RoleId.
    ''' </summary>
    ''' <param name="RoleId">Integer</param>
    ''' <returns>RoleMemberData()</returns>
    Public Function GetAllRoleMembers(ByVal RoleId As Int64) As RoleMemberData()
        Try
            ' The helper is created as EkContentRW but used through an EkUserRW variable, so
            ' EkContentRW must be assignable to EkUserRW.
            Dim objUserRW As EkUserRW = New EkContentRW(m_RequestInfo)
            Return objUserRW.GetAllRoleMembers(RoleId)
        Catch ex As Exception
            ' The rethrown exception carries only the original message with a method tag appended.
            ' The original exception is not attached as its inner exception.
            Throw New Exception(String.Concat(ex.Message, "[EkContent->GetAllRoleMembers]"))
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Non-members are lists of users, user groups, communities and community groups for a given role
    ''' </summary>
    ''' <param name="RoleId">Role Id</param>
    ''' <param name="bIncludeMembership">Boolean</param>
    Public Function GetAllNonRoleMembers(ByVal RoleId As Int64, ByVal bIncludeMembership As Boolean) As RoleMemberData()
        Try
            Dim objUserRW As EkUserRW = New EkContentRW(m_RequestInfo)
            ' bIncludeMembership is passed through unchanged. Errors are rewrapped with a method
            ' tag in the same way as in GetAllRoleMembers.
            Return objUserRW.GetAllNonRoleMembers(RoleId, bIncludeMembership)
        Catch ex As Exception
            Throw New Exception(String.Concat(ex.Message, "[EkContent->GetAllNonRoleMembers]"))
        Finally
        End Try
    End Function

    '********* Paging + Sorting **********
    ''' <summary>
    ''' Used to retrieve the members of the given RoleId.
    ''' </summary>
    ''' <param name="request">(ByRef) Used to configure the retrieval parameters and
    ''' as a status return during the retrieval process.</param>
    ''' <returns>Returns an array of role member info.</returns>
    Public Function GetAllRoleMembers(ByRef request As RoleRequest) As RoleMemberData()
        ' Starts as Nothing, so Nothing is returned if EkException.ThrowException comes back
        ' without raising.
        Dim result As RoleMemberData() = Nothing
        Try
            Dim objUserRW As New EkUserRW(m_RequestInfo)
            ' request is passed ByRef, so changes the data layer makes to it can reach the caller.
            ' Unlike the other role methods, this one uses a plain EkUserRW.
            result = objUserRW.GetAllRoleMembers(request)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return (result)
    End Function

    ''' <summary>
    ''' Lists the user members assigned for the given RoleId.
    ''' </summary>
    ''' <param name="RoleId">Integer</param>
    ''' <returns>RoleMemberData()</returns>
    Public Function GetAllRoleUsers(ByVal RoleId As Int64) As RoleMemberData()
        Try
            Dim objUserRW As EkUserRW = New EkContentRW(m_RequestInfo)
            ' Uses the same EkContentRW-as-EkUserRW helper and message-tag rewrap as
            ' GetAllRoleMembers.
            Return objUserRW.GetAllRoleUsers(RoleId)
        Catch ex As Exception
            Throw New Exception(String.Concat(ex.Message, "[EkContent->GetAllRoleUsers]"))
        Finally
        End Try
    End Function

#End Region

#End Region

End Class
