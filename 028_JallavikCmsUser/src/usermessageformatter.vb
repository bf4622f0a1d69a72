' Turns an activity record into message text by filling a template with user data and a profile
' link. Format picks which users go into the template based on the activity type. GetUser loads
' each user once and keeps it for the life of the formatter. GetAlias builds the link from the
' user's alias or, when there is no alias, from the community home-page template. GetUser must run
' before GetAlias, because it sets the request information that GetAlias and GetTemplate use.
Imports System.Collections.Generic

Imports Jallavik.Cms.Activity
Imports Jallavik.Cms.Messaging.MessageFormatting
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Settings.UrlAliasing.DataObjects


Public Class UserMessageFormatter
    Inherits MessageFormatter

#Region "Members"

    ''' <summary>
    ''' Keyed by user id and never cleared, so a user read once is reused by later Format calls on
    ''' the same formatter instance.
    ''' </summary>
    Private _userDictionary As New Dictionary(Of Long, UserData)
    ''' <summary>
    ''' Refreshed on every GetUser call, even on a cache hit, and read afterwards by GetAlias and
    ''' GetTemplate.
    ''' </summary>
    Private _requestInfo As EkRequestInformation

#End Region

#Region "Public Methods"

    Public Overrides Function Format(ByVal activityData As ActivityData, ByVal languageId As Integer, ByVal messageTemplate As String) As String
        Dim subjectUserMessageData As New SubjectUserMessageData
        Dim directObjectUserMessageData As New DirectObjectUserMessageData

        ' The direct-object placeholders are filled first, and their output is then passed through
        ' the subject pass at the return, so the message gets both sets. Block and unblock take
        ' the target user from ScopeObjectId, while profile updates take it from ObjectId.
        Select Case activityData.ActivityTypeId
            Case EnumUserActivityType.User_Blocked, EnumUserActivityType.User_Unblocked
                subjectUserMessageData.SubjectUser = GetUser(activityData.ActionUser.Id)
                subjectUserMessageData.UserAlias = GetAlias(subjectUserMessageData.SubjectUser)
                directObjectUserMessageData.DirectObjectUser = GetUser(activityData.ScopeObjectId)
                directObjectUserMessageData.UserAlias = GetAlias(directObjectUserMessageData.DirectObjectUser)
                messageTemplate = ProcessTemplate(directObjectUserMessageData, messageTemplate)
            Case EnumUserActivityType.User_Drived_Profile_Update
                subjectUserMessageData.SubjectUser = GetUser(activityData.ActionUser.Id)
                subjectUserMessageData.UserAlias = GetAlias(subjectUserMessageData.SubjectUser)
                directObjectUserMessageData.DirectObjectUser = GetUser(activityData.ObjectId)
                directObjectUserMessageData.UserAlias = GetAlias(directObjectUserMessageData.DirectObjectUser)
                messageTemplate = ProcessTemplate(directObjectUserMessageData, messageTemplate)
            ' Any other activity type fills in only the acting user.
            Case Else
                subjectUserMessageData.SubjectUser = GetUser(activityData.ActionUser.Id)
                subjectUserMessageData.UserAlias = GetAlias(subjectUserMessageData.SubjectUser)

        End Select

        Return ProcessTemplate(subjectUserMessageData, messageTemplate)
    End Function

#End Region

#Region "Private Methods"

    Private Function GetUser(ByVal id As Long) As UserData
        _requestInfo = Jallavik.Cms.ObjectFactory.GetRequestInfoProvider().GetRequestInformation()
        Dim user As UserData

        If _userDictionary.ContainsKey(id) Then
            user = _userDictionary(id)
        Else
            Dim epi As New EkUser(_requestInfo)
            epi.RequestInformation.CallerId = EkConstants.InternalAdmin
            epi.RequestInformation.UserId = EkConstants.InternalAdmin
            user = epi.GetUserDataById(id, False, False)
            _userDictionary.Add(id, user)
        End If

        Return user
    End Function

    Private Function GetAlias(ByVal user As UserData) As String
        Dim userAlias As String = ""

        If user IsNot Nothing Then
            Dim aliasSettings As AliasSettings = ObjectFactory.GetAliasSettingsManager(_requestInfo).Get

            ' An alias is looked up only when both site-wide aliasing and user aliasing are
            ' enabled.
            If (aliasSettings.IsAliasingEnabled) And (aliasSettings.IsUserAliasingEnabled) Then
                Dim aliasData As AliasData = ObjectFactory.GetAliasManager(_requestInfo).GetAlias(user.Id, user.LanguageId, Jallavik.Cms.Common.EkEnumeration.TargetType.User)

                If (aliasData IsNot Nothing) AndAlso (aliasData.Alias <> String.Empty) Then
                    userAlias = aliasData.Alias
                End If
            End If

            ' With SitePath "/site/", an alias "people/jo" gives "/site/people/jo". With no alias,
            ' a template file "profile.aspx" and id 42 give "/site/profile.aspx?id=42". With
            ' neither, the result is an empty string.
            If Not String.IsNullOrEmpty(userAlias) Then
                userAlias = _requestInfo.SitePath & userAlias
            Else
                Dim template As TemplateData = GetTemplate()
                If template IsNot Nothing Then
                    userAlias = _requestInfo.SitePath & template.FileName & "?id=" & user.Id
                End If
            End If
        End If

        Return userAlias
    End Function

    ' get the first available template for community profile
    Private Function GetTemplate() As TemplateData
        ' The first page template whose subtype is the community user home page is returned. If
        ' none matches, the result is Nothing and GetAlias leaves the link empty.
        Dim templates As TemplateData() = New Jallavik.Cms.Content.EkContent(_requestInfo).GetCommunityTemplate(EkEnumeration.TemplateType.Page)

        For Each template As TemplateData In templates
            If template.SubType = EkEnumeration.TemplateSubType.CommunityUserHomePage Then
                Return template
            End If
        Next

        Return Nothing
    End Function

#End Region

End Class
