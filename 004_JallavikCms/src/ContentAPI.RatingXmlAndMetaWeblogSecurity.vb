Imports System.Collections.Specialized

''' <summary>
''' ContentAPI members its own files call and none of them defines: the rating XML behind
''' GetContentRatingString and the sign-in of the blog editors' MetaWeblogAPI calls.
''' </summary>
Partial Public Class ContentAPI

    ''' <summary>
    ''' The rating XML of the content (see EkContent.GetMyContentRating) for the rating control's
    ''' settings in CustomParams: userid, visitorid, getreviews (0 none, 1 the content's reviews, 2
    ''' the user's), maxreviews, ratingmin and orderby.
    ''' </summary>
    Private Function GetContentRating_Rating(ByVal contentID As Long, ByVal scUniqueID As String, ByVal ShowMode As String, ByVal urlpath As String, ByVal urlparams As NameValueCollection, ByVal CustomParams As CustomAttributeList) As String
        Dim setting = Function(name As String, fallback As Object) If(CustomParams.GetItemByName(name).DoesAtrributeExist, CustomParams.GetItemByName(name).Value, fallback)
        Return EkContentRef.GetMyContentRating(contentID, CLng(setting("userid", 0)), CStr(setting("visitorid", "")), CInt(setting("ratingmin", 0)), CInt(setting("getreviews", 0)),
            CInt(setting("maxreviews", 0)), 0, CStr(setting("orderby", "")))
    End Function

    ''' <summary>
    ''' Signs a blog editor in by user name and password: True, and the request acts as that user,
    ''' when they are right.
    ''' </summary>
    Private Function CheckMetaWeblogSecurity(ByVal username As String, ByVal password As String) As Boolean
        Dim user As UserData = EkUserRef.ValidateUser(username, password, "")
        If user Is Nothing OrElse user.Id = 0 Then Return False
        RequestInformationRef.UserId = user.Id
        RequestInformationRef.CallerId = user.Id
        Return True
    End Function

End Class
