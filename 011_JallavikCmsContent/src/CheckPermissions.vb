Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Jallavik.Cms
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Community
Imports Jallavik.Cms.Common.EkConstants
Imports Jallavik.Cms.Parser

Public Class CheckPermissions
    ''' <summary>
    ''' check if user has permission to get content from this server.  Just check current user is logged in.
    ''' </summary>
    ''' <param name="refMsg">in/out - created and used for the message of a bad request when empty.  Not touched for good requests</param>
    ''' <param name="RequestInfo"></param>
    ''' <remarks></remarks>
    '''    <code>
    '''       Dim ContentType AS String 
    ''' 
    '''       EkContent = new Jallavik.Cms.Content.EkContentApp(Nothing, Nothing, ContentType, CmsObjects.RequestInfo)
    '''       Jallavik.Cms.Content.CheckPermissions.CheckRequest(Nothing, CmsObjects.RequestInfo)
    '''    </code>
    Public Shared Sub CheckRequest(ByRef refMsg As EkMessageHelper, ByRef RequestInfo As EkRequestInformation)
        ' The check runs against the request passed in, so the logged-in state comes from that
        ' request's user.
        Dim EkContent As New Jallavik.Cms.Content.EkContent(RequestInfo)

        If False = EkContent.IsAllowed(0, 0, "users", "IsLoggedIn", 0) Then
            ' The message helper is created only for a denied request with no helper. Because
            ' refMsg is ByRef, the caller gets it back. A permitted request leaves refMsg
            ' untouched.
            If refMsg Is Nothing Then
                refMsg = New Jallavik.Cms.Common.EkMessageHelper(RequestInfo)
            End If

            ' A denied request always throws. Returning normally means the user is logged in.
            Throw New Exception(refMsg.GetMessage("com: user does not have permission"))
        End If
        Return
    End Sub

End Class
