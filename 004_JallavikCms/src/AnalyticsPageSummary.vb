' Shows today's visitor and view counts for one page or content item and, for a signed-in user who
' is not a membership user, wraps that text in a rendered toolbar. Initialize drives the work: it
' checks the login, sets the range to the current UTC day, calls the base Fill with Path and
' ContentID, reads the first two columns of the first result row, builds the label text into
' _Info, and then calls Wrap, which may replace _Info with the toolbar markup. Path and ContentID
' must be set before Initialize runs.
Imports Jallavik.Cms.API.Analytics

Public Class AnalyticsPageSummary
    Inherits AnalyticsBase


#Region "properties/fields "

    Private _Info As String
    Private _Path As String
    Private _ContentID As Long

#End Region

#Region " Properties "

    Public ReadOnly Property Info() As String
        Get
            Return _Info
        End Get
    End Property

    Private cAPI As ContentAPI = New ContentAPI()
    Public Property ContentAPI() As ContentAPI
        Get
            Return cAPI
        End Get
        Set(ByVal value As ContentAPI)
            cAPI = value
        End Set
    End Property

    Public Property Path() As String
        Get
            Return _Path
        End Get
        Set(ByVal value As String)
            _Path = value
        End Set
    End Property

    Public Property ContentID() As Long
        Get
            Return _ContentID
        End Get
        Set(ByVal value As Long)
            _ContentID = value
        End Set
    End Property

#End Region

#Region " Fill Methods "

    Public Overrides Sub Initialize()
        Try
            Dim commonApi As New CommonApi ' So we can check whether the user is logged in
            ' When the user is not logged in, nothing is queried and Info stays Nothing.
            If commonApi.EkContentRef.IsAllowed(0, 0, "users", "IsLoggedIn", 0) Then
                Me.StartDateTime = DateTime.UtcNow
                Me.EndDateTime = DateTime.UtcNow
                Fill(DateTime.UtcNow, DateTime.UtcNow, Path, ContentID)
                ' Column 0 is read as the visitor count and column 1 as the view count. If the
                ' result has no table or no row, the exception is passed to
                ' EkException.ThrowException.
                Dim newVisitorCount As String = CStr(Me.AnalyticsData.Tables(0).Rows(0)(0))
                Dim newViewCount As String = CStr(Me.AnalyticsData.Tables(0).Rows(0)(1))
                Dim sb As New System.Text.StringBuilder()
                sb.Append(commonApi.EkMsgRef.GetMessage("visitors lbl") & ": " & newVisitorCount & "<br />" & commonApi.EkMsgRef.GetMessage("views lbl") & ": " & newViewCount)
                _Info = sb.ToString()
                Wrap()

            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

    End Sub

    Private Function Wrap() As Boolean
        ' VB's And does not short-circuit, so IsMembershipUser is evaluated even when UserId is 0.
        If Me.cAPI.RequestInformationRef.UserId <> 0 And Not Me.IsMembershipUser Then
            Dim menuObj As Object = cAPI.CreateToolbarObj()
            menuObj.MenuContent.Append(_Info)
            menuObj.ObjectInformation.ObjectTitle = Path
            menuObj.ObjectInformation.ObjectLanguage = Me.cAPI.RequestInformationRef.ContentLanguage
            menuObj.DisplayType.DisplayType = menuObj.DisplayType.AnalyticsTracker
            menuObj.ObjectInformation.ObjectId = Me.ContentID
            _Info = menuObj.Render()
        End If
    End Function
    Private Function IsMembershipUser() As Boolean
        Try
            Dim contentView As New Collection
            ' Any failure while reading the InMembership permission returns False, so the user is
            ' then treated as not a membership user.
            Return Convert.ToBoolean(Me.cAPI.EkSiteRef.GetPermissions(0, 0, "folder", contentView).Item("InMembership"))
        Catch
            Return False
        End Try
    End Function

#End Region

End Class
