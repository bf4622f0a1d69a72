Imports System.Data.SqlTypes
Imports System.Drawing
Imports System.Text
Imports System.Web
Imports System.Web.UI

''' <summary>
''' ContentAPI members that the API facade (src/API/Content.vb) calls and no file declares.
''' </summary>
Partial Public Class ContentAPI

    ''' <summary>
    ''' The content rating box of a page. A rating posted back through the box (the page's form
    ''' fields key_rating, 1 to 10, and key_comments, at most 256 characters) is stored first, for
    ''' the user and the visitor of the analytics cookie (GetVisitorID). Who has rated the content
    ''' gets the thank-you message (just now) or the already-rated one, with the graph
    ''' ratingCompleteGraph; the others get the feedback header, the levels 1 to 10 between the bad
    ''' and the good label, the comment box and the graph initialGraph. A graph draws a bar a level
    ''' whose length (Horizontal) or height (Vertical) is the level's share of the ratings, and
    ''' their total; None draws nothing. The labels are shown as given.
    ''' </summary>
    Public Function ecmContentRating(ByVal contentID As Long, ByVal currentPage As Page, ByVal key As String, ByVal Labels As ContentRatingLabels, ByVal initialGraph As RatingGraphDisplayType, ByVal ratingCompleteGraph As RatingGraphDisplayType, ByVal padding As Integer, ByVal bgColor As Color, ByVal barColor As Color, ByVal TextColor As Color) As String
        Dim visitorId As String = GetVisitorID(currentPage)
        Dim posted As Integer = CInt(Val(currentPage.Request.Form(key & "_rating")))
        Dim justRated As Boolean = currentPage.IsPostBack AndAlso posted >= 1 AndAlso posted <= 10
        If justRated Then
            Dim comments As String = Convert.ToString(currentPage.Request.Form(key & "_comments"))
            EkContentRef.ContentRatingAddRating(contentID, visitorId, posted, Left(comments, 256))
        End If
        Dim statistics As Collection = EkContentRef.GetContentStatistics(contentID, RequestInformationRef.UserId.ToString(), visitorId)
        Dim rated As Boolean = justRated OrElse (statistics.Contains("UserRating") AndAlso CLng(statistics("UserRating")) > 0)
        Dim id As String = HttpUtility.HtmlAttributeEncode(key)
        Dim html As New StringBuilder("<div id=""" & id & """ class=""ekContentRating"" style=""padding:" & padding & "px;" & CssColor("background-color", bgColor) & CssColor("color", TextColor) & """>")
        If rated Then
            html.Append("<div>").Append(HttpUtility.HtmlEncode(If(justRated, Labels.ThankYouMessage, Labels.AlreadyRatedMessage))).Append("</div>")
            html.Append(RatingGraph(contentID, ratingCompleteGraph, Labels, barColor))
        Else
            html.Append("<div>").Append(HttpUtility.HtmlEncode(Labels.FeedbackHeader)).Append("</div><div>").Append(HttpUtility.HtmlEncode(Labels.BadLabel)).Append(" ")
            For level As Integer = 1 To 10
                html.Append("<input type=""radio"" name=""").Append(id).Append("_rating"" value=""").Append(level).Append(""" title=""").Append(HttpUtility.HtmlAttributeEncode(Labels.RatingLevelLabel & " " & level)).Append(""" />")
            Next
            html.Append(" ").Append(HttpUtility.HtmlEncode(Labels.GoodLabel)).Append("</div>")
            html.Append("<div>").Append(HttpUtility.HtmlEncode(Labels.UserCommentsHeader)).Append("</div><textarea name=""").Append(id).Append("_comments"" rows=""3"" cols=""40"" maxlength=""256""></textarea>")
            html.Append("<div>").Append(HttpUtility.HtmlEncode(Labels.CharsRemainingLabel)).Append(" 256</div><input type=""submit"" name=""").Append(id).Append("_submit"" />")
            html.Append(RatingGraph(contentID, initialGraph, Labels, barColor))
        End If
        Return html.Append("</div>").ToString()
    End Function

    Private Function RatingGraph(ByVal contentID As Long, ByVal display As RatingGraphDisplayType, ByVal Labels As ContentRatingLabels, ByVal barColor As Color) As String
        If display = RatingGraphDisplayType.None Then Return String.Empty
        Dim counts As Collection = EkContentRef.GetContentRatingStatistics(contentID, SqlDateTime.MinValue.Value, SqlDateTime.MaxValue.Value)
        Dim total As Long = 0
        For level As Integer = 1 To 10
            total += CLng(counts("Rating" & level))
        Next
        Dim bar As String = "<div style=""" & CssColor("background-color", If(barColor.IsEmpty, Color.Gray, barColor)) & "{0}:{1}%"" title=""{2}""></div>"
        Dim graph As New StringBuilder("<table class=""ekRatingGraph"">")
        If display = RatingGraphDisplayType.Horizontal Then
            For level As Integer = 1 To 10
                graph.Append("<tr><td>").Append(level).Append("</td><td style=""width:100px"">").Append(String.Format(bar, "height:8px;width", Share(counts, level, total), counts("Rating" & level))).Append("</td></tr>")
            Next
        Else
            graph.Append("<tr style=""height:100px;vertical-align:bottom"">")
            For level As Integer = 1 To 10
                graph.Append("<td style=""height:100px"">").Append(String.Format(bar, "width:8px;height", Share(counts, level, total), counts("Rating" & level))).Append("</td>")
            Next
            graph.Append("</tr><tr>")
            For level As Integer = 1 To 10
                graph.Append("<td>").Append(level).Append("</td>")
            Next
            graph.Append("</tr>")
        End If
        Return graph.Append("</table><div>").Append(HttpUtility.HtmlEncode(Labels.TotalRatingsLabel)).Append(" ").Append(total).Append("</div>").ToString()
    End Function

    Private Shared Function Share(ByVal counts As Collection, ByVal level As Integer, ByVal total As Long) As Long
        Return If(total = 0, 0, CLng(counts("Rating" & level)) * 100 \ total)
    End Function

    Private Shared Function CssColor(ByVal name As String, ByVal value As Color) As String
        Return If(value.IsEmpty, "", name & ":" & ColorTranslator.ToHtml(value) & ";")
    End Function

End Class
