Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Framework.Settings.UrlAliasing
Imports Jallavik.Cms.Settings.UrlAliasing.DataObjects
Imports System.Collections.ObjectModel
Imports System.Text

Namespace Community
''' <summary>
''' Provides methods to manage Community Groups
''' </summary>
Public Class CommunityGroupAPI
    Inherits Jallavik.Cms.CommonApi

    Protected Function GetUserApi() As Jallavik.Cms.UserAPI
        Dim _userAPI As New Jallavik.Cms.UserAPI()
        _userAPI.RequestInformationRef.CallerId = Me.RequestInformationRef.CallerId
        _userAPI.RequestInformationRef.UserId = Me.RequestInformationRef.UserId
        _userAPI.RequestInformationRef.UniqueId = Me.RequestInformationRef.UniqueId
        Return _userAPI
    End Function

    Protected Function GetCommunityGroupApi() As CommunityGroupAPI
        Dim _communityGroupAPI As New CommunityGroupAPI()
        _communityGroupAPI.RequestInformationRef.CallerId = Me.RequestInformationRef.CallerId
        _communityGroupAPI.RequestInformationRef.UserId = Me.RequestInformationRef.UserId
        _communityGroupAPI.RequestInformationRef.UniqueId = Me.RequestInformationRef.UniqueId
        Return _communityGroupAPI
    End Function

    ''' <summary>
    ''' Returns a DirectoryAdvancedData object
    ''' </summary>
    ''' <param name="request">The Information needed to retrieve the Group Directory Object</param>
    Public Overloads Function LoadDirectory(ByRef request As DirectoryGroupRequest) As DirectoryAdvancedGroupData
        Try
            Return CommunityGroupRef.LoadDirectory(request)
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the Group HTML.
    ''' </summary>
    ''' <param name="CommunityGroupID">Community Group Id.</param>
    ''' <param name="CustomParams">Custom HTML and OnObject markers parameters from the CMS User.</param>
    ''' <returns>Returns HTML markup.</returns>
    Public Function GetGroupString(ByVal CommunityGroupID As Long, ByVal scUniqueID As String, ByVal ShowMode As String, ByVal urlpath As String, ByVal urlparams As System.Collections.Specialized.NameValueCollection, ByRef CustomParams As CustomAttributeList) As String
        Dim str As New StringBuilder
        Dim strXSLT As String
        Dim _ShowMode As String = ShowMode.ToLower
        strXSLT = ""
        If _ShowMode <> "addedit" AndAlso _ShowMode <> "users" Then
            str.Append(GetGroupXml(CommunityGroupID, scUniqueID, CustomParams, ShowMode))
        End If
        If CustomParams("xslt").DoesAtrributeExist Then
            Dim xslt As String = CStr(CustomParams("xslt").Value)
            If xslt.ToLower = "default" Then
                xslt = GroupsXSLT(CommunityGroupID, scUniqueID, xslt)
            End If
            strXSLT = TransformXsltPackage(str.ToString(), xslt, False)
            If Not (CustomParams("xsl").DoesAtrributeExist) Then
                CustomParams.Add("xsl")
            End If
            CustomParams("xsl").Value = xslt
        Else
            strXSLT = str.ToString()
        End If
        Return (strXSLT)
    End Function

    ''' <summary>
    ''' Retrieves the Group xml
    ''' </summary>
    ''' <param name="CommunityGroupID">CommunityGroupID of the Group</param>
    ''' <returns>xml representing the group</returns>
    Public Function GetGroupXml(ByVal CommunityGroupID As Long, ByVal scUniqueID As String, ByRef customparams As CustomAttributeList, ByVal ShowMode As String) As String
        Dim result As String = ""
        Dim group As New CommunityGroupData
        Dim strXml As New StringBuilder
        Dim myLink As String = ""
        Dim myLinkTarget As String = ""
        Dim tagtemplate As String = ""
        Dim tagtemplatetarget As String = ""
        Dim isSiteAdmin As Boolean = False
        Dim isGroupAdmin As Boolean = False
        Dim adminAliasPath As String = String.Empty
        Dim groupApi As New CommunityGroupAPI()

        strXml.Append("<result>").Append(Environment.NewLine)

        Try

            group = Me.GetCommunityGroupByID(CommunityGroupID)
            If (customparams("designtime").DoesAtrributeExist = True) AndAlso (customparams("designtime").Value = False) Then
                If (Not customparams("communitygroup").DoesAtrributeExist) Then
                    customparams.Add("communitygroup")
                End If
                customparams("communitygroup").Value = group
            End If
            strXml.Append(" <displaymode>group</displaymode>").Append(Environment.NewLine)
            If ((group IsNot Nothing) Or (group Is Nothing And (customparams("debug").DoesAtrributeExist AndAlso customparams("debug").Value = False))) Then
                Dim _groupAdminData As String = ""
                ' include the discussion board xml, by default
                If (customparams("link").DoesAtrributeExist) Then
                    myLink = CStr(customparams("link").Value)
                End If
                myLink = String.Format(myLink, group.GroupAdmin.Id, group.GroupAdmin.DisplayName)
                If (myLink = String.Empty) Then
                    Dim aliasSettingsAPI = ObjectFactory.GetAliasSettingsManager(Me.RequestInformationRef)
                    Dim settings = aliasSettingsAPI.Get()

                    If (settings.IsAliasingEnabled And settings.IsUserAliasingEnabled) Then
                        Dim aliasAPI = ObjectFactory.GetAliasManager(Me.RequestInformationRef)
                        Dim adminAlias = aliasAPI.GetAlias(group.Admins(0).Id, 0, EkEnumeration.TargetType.User)
                        If (adminAlias IsNot Nothing AndAlso adminAlias.Alias <> String.Empty) Then
                            myLink = adminAlias.Alias
                        End If
                    End If
                End If
                If (customparams("linktarget").DoesAtrributeExist) Then
                    myLinkTarget = CStr(customparams("linktarget").Value)
                End If
                If (customparams("tagtemplate").DoesAtrributeExist) Then
                    tagtemplate = CStr(customparams("tagtemplate").Value)
                End If
                If (customparams("tagtemplatetarget").DoesAtrributeExist) Then
                    tagtemplatetarget = CStr(customparams("tagtemplatetarget").Value)
                End If
                If (Me.UserId > 0) Then
                    isGroupAdmin = groupApi.IsCommunityGroupAdmin(Me.RequestInformationRef.UserId, CommunityGroupID) AndAlso Me.EkContentRef.IsAllowed(0, 0, "users", "IsLoggedIn", 0)
                    If Not isGroupAdmin Then
                        isSiteAdmin = IsAdmin()
                    End If
                    If Not isGroupAdmin AndAlso Not isSiteAdmin Then
                        isSiteAdmin = Me.IsARoleMember(EkEnumeration.CmsRoleIds.AdministratorsGroup, UserId, False)
                    End If
                End If
                strXml.Append(" <CanEdit>" & IIf((isGroupAdmin OrElse isSiteAdmin), "1", "0") & "</CanEdit>").Append(Environment.NewLine)
                If (myLink <> [String].Empty) Then
                    strXml.Append(" <groupadminlink>" & RequestInformationRef.SitePath & EkFunctions.HtmlEncode(myLink) & "</groupadminlink>").Append(Environment.NewLine)
                Else
                    strXml.Append(" <groupadminlink>" & EkFunctions.HtmlEncode(myLink) & "</groupadminlink>").Append(Environment.NewLine)
                End If

                ' Checking If the Url Alisaing is Enabled
                Dim aliasSettingsAPIData = ObjectFactory.GetAliasSettingsManager(Me.RequestInformationRef)
                Dim settingsData = aliasSettingsAPIData.Get()

                If (settingsData.IsAliasingEnabled And settingsData.IsUserAliasingEnabled) Then
                    Dim aliasAPI = ObjectFactory.GetAliasManager(Me.RequestInformationRef)
                    Dim adminAlias = aliasAPI.GetAlias(CommunityGroupID, 0, EkEnumeration.TargetType.UserGroup)
                    If (adminAlias IsNot Nothing AndAlso adminAlias.Alias <> String.Empty) Then
                        adminAliasPath = adminAlias.Alias
                    End If
                End If

                If Not String.IsNullOrEmpty(adminAliasPath) Then
                    strXml.AppendLine(" <groupalias>" & RequestInformationRef.SitePath & EkFunctions.HtmlEncode(adminAliasPath) & "</groupalias>")
                End If

                strXml.Append(" <groupadminlinktarget>" & EkFunctions.HtmlEncode(myLinkTarget) & "</groupadminlinktarget>").Append(Environment.NewLine)
                If (tagtemplate.Trim() = "") Then
                    strXml.Append(" <tagtemplate/>").Append(Environment.NewLine)
                Else
                    strXml.Append(" <tagtemplate>" & EkFunctions.HtmlEncode(tagtemplate) & "</tagtemplate>").Append(Environment.NewLine)
                End If
                strXml.Append(" <tagtemplatetarget>" & EkFunctions.HtmlEncode(tagtemplatetarget) & "</tagtemplatetarget>").Append(Environment.NewLine)

                _groupAdminData = group.ToXmlString().Replace("<?xml version=""1.0""?>", "")
                If (group.Tags.Trim() <> "") Then
                    Dim purifiedTags As New StringBuilder()
                    Dim arrTag() As String = Split(group.Tags, ",")
                    Dim i As Integer = 0
                    For i = 0 To arrTag.Length - 1
                        If (arrTag(i).Trim() <> "") Then
                            Dim taglink As String = ""
                            purifiedTags.Append("<GroupTag>")
                            purifiedTags.Append("<TagText>").Append(EkFunctions.HtmlEncode(arrTag(i).Trim())).Append("</TagText>")
                            If (tagtemplate <> "") Then
                                taglink = tagtemplate & IIf(tagtemplate.IndexOf("?") > -1, "&", "?") & "searchgrptag=" & EkFunctions.UrlEncode(arrTag(i).Trim())
                            End If
                            purifiedTags.Append("<TagLink>").Append(EkFunctions.HtmlEncode(taglink)).Append("</TagLink>")
                            purifiedTags.Append("</GroupTag>")
                        End If
                    Next
                    _groupAdminData = _groupAdminData.Replace("</Tags>", "</Tags><GroupTags>" & purifiedTags.ToString() & "</GroupTags>")
                End If

                strXml.Append(_groupAdminData)
            End If

            If (customparams("returnblogIDs").DoesAtrributeExist AndAlso customparams("returnblogIDs").Value = True) Then
                If (Not customparams("blogids").DoesAtrributeExist) Then
                    customparams.Add("blogids")
                End If
                customparams("blogids").Value = Me.GetCommunityGroupBlogs(group.GroupId)
            End If

            If (customparams("returnforumids").DoesAtrributeExist AndAlso customparams("returnforumids").Value = True) Then
                If (Not customparams("forumids").DoesAtrributeExist) Then
                    customparams.Add("forumids")
                End If
                customparams("forumids").Value = Me.GetCommunityGroupDiscussionBoards(group.GroupId)
            End If
            If (Not customparams("communitygroup").DoesAtrributeExist) Then
                customparams.Add("communitygroup")
            End If
            customparams("communitygroup").Value = group
        Catch ex As Exception
            If (strXml.ToString().IndexOf("<displaymode>group</displaymode>") > -1) Then
                strXml.Replace("<displaymode>group</displaymode>", "<displaymode>error</displaymode>")
            Else
                strXml.Append(" <displaymode>error</displaymode>").Append(Environment.NewLine)
            End If
            strXml.Append(" <errormessage>").Append(EkFunctions.HtmlEncode(ex.Message)).Append("</errormessage>").Append(Environment.NewLine)
        Finally
            strXml.Append("<language>").Append(Me.ContentLanguage).Append("</language>").Append(Environment.NewLine)
            strXml.Append("</result>").Append(Environment.NewLine)
            result = strXml.ToString()
            If (Not customparams("xml").DoesAtrributeExist) Then
                customparams.Add("xml")
            End If
            customparams("xml").Value = result
        End Try
        Return (result)
    End Function

    Private Function GroupsXSLT(ByVal CommunityGroupID As Long, ByVal scUniqueID As String, ByVal xslt As String) As String

        Dim str As New StringBuilder
        Dim xsltType As String = xslt.ToLower()
        str.Append("<xsl:stylesheet version=""1.0"" xmlns:xsl=""http://www.w3.org/1999/XSL/Transform"">").Append(Environment.NewLine)
        str.Append("  <xsl:template match=""/""> ").Append(Environment.NewLine)
        str.Append("		<xsl:choose> ").Append(Environment.NewLine)
        str.Append("			<xsl:when test=""result/displaymode='error'"">ERROR: <xsl:value-of select=""result/errormessage""/></xsl:when> ").Append(Environment.NewLine)
        str.Append("			<xsl:when test=""result/displaymode='edit'""/> ").Append(Environment.NewLine)
        str.Append("			<xsl:when test=""result/displaymode='users'""/> ").Append(Environment.NewLine)
        str.Append("			<xsl:otherwise> ").Append(Environment.NewLine)
        str.Append("				<div class=""jallavikCommunityGroup""> ").Append(Environment.NewLine)
        str.Append("					<h3><xsl:value-of select=""result/CommunityGroupData/GroupName""/></h3> ").Append(Environment.NewLine)
        str.Append("					<div class=""jallavikCommunityGroupWrapper""> ").Append(Environment.NewLine)
        str.Append("						<div class=""jallavikCommunityGroupDetails""> ").Append(Environment.NewLine)
        str.Append("							<div class=""jallavikCommunityGroupIconContainer""> ").Append(Environment.NewLine)
        str.Append("								<img class=""jallavikCommunityGroupIcon""> ").Append(Environment.NewLine)
        str.Append("									<xsl:attribute name=""alt""><xsl:value-of select=""result/CommunityGroupData/GroupName""/></xsl:attribute> ").Append(Environment.NewLine)
        str.Append("									<xsl:attribute name=""title""><xsl:value-of select=""result/CommunityGroupData/GroupName""/></xsl:attribute> ").Append(Environment.NewLine)
        str.Append("									<xsl:choose> ").Append(Environment.NewLine)
        str.Append("										<xsl:when test=""not (result/CommunityGroupData/GroupImage) or (result/CommunityGroupData/GroupImage='')""><xsl:attribute name=""src"">[[ekimgpath]]group.jpg</xsl:attribute ></xsl:when> ").Append(Environment.NewLine)
        str.Append("										<xsl:otherwise><xsl:attribute name=""src""><xsl:value-of select=""result/CommunityGroupData/GroupImage""/></xsl:attribute></xsl:otherwise> ").Append(Environment.NewLine)
        str.Append("									</xsl:choose> ").Append(Environment.NewLine)
        str.Append("								</img> ").Append(Environment.NewLine)
        str.Append("							</div> ").Append(Environment.NewLine)
        str.Append("							<p class=""jallavikCommunityGroupDescription""><xsl:value-of select=""result/CommunityGroupData/GroupLongDescription""/></p> ").Append(Environment.NewLine)
        str.Append("							<table> ").Append(Environment.NewLine)
        str.Append("								<tbody> ").Append(Environment.NewLine)
        str.Append("									<tr> ").Append(Environment.NewLine)
        str.Append("										<th>").Append(Me.EkMsgRef.GetMessage("lbl tags")).Append(":</th> ").Append(Environment.NewLine)
        str.Append("										<td><xsl:for-each select =""result/CommunityGroupData/GroupTags/GroupTag""><xsl:choose><xsl:when test=""not (position()=1)"">,&#160;</xsl:when></xsl:choose><xsl:choose><xsl:when test=""TagLink=''""><xsl:value-of select=""TagText""/></xsl:when><xsl:otherwise><a><xsl:attribute name=""href""><xsl:value-of select=""TagLink""/></xsl:attribute ><xsl:attribute name=""target""><xsl:value-of select=""result/tagtemplatetarget""/></xsl:attribute ><xsl:value-of select=""TagText""/></a></xsl:otherwise></xsl:choose></xsl:for-each></td> ").Append(Environment.NewLine)
        str.Append("									</tr> ").Append(Environment.NewLine)
        str.Append("									<tr> ").Append(Environment.NewLine)
        str.Append("										<th>").Append(Me.EkMsgRef.GetMessage("type label")).Append("</th>").Append(Environment.NewLine)
        str.Append("										<td> ").Append(Environment.NewLine)
        str.Append("											<xsl:choose> ").Append(Environment.NewLine)
        str.Append("												<xsl:when test=""result/CommunityGroupData/GroupEnroll='true'"">").Append(Me.EkMsgRef.GetMessage("lbl public membership")).Append("</xsl:when> ").Append(Environment.NewLine)
        str.Append("												<xsl:otherwise>").Append(Me.EkMsgRef.GetMessage("lbl private membership")).Append("</xsl:otherwise> ").Append(Environment.NewLine)
        str.Append("											</xsl:choose> ").Append(Environment.NewLine)
        str.Append("										</td> ").Append(Environment.NewLine)
        str.Append("									</tr> ").Append(Environment.NewLine)
        str.Append("									<tr> ").Append(Environment.NewLine)
        str.Append("										<th>").Append(Me.EkMsgRef.GetMessage("lbl founded")).Append("</th> ").Append(Environment.NewLine)
        str.Append("										<td><xsl:value-of select=""result/CommunityGroupData/GroupCreatedDateInfo/GroupCreatedMonth""/>/<xsl:value-of select=""result/CommunityGroupData/GroupCreatedDateInfo/GroupCreatedDay""/>/<xsl:value-of select=""result/CommunityGroupData/GroupCreatedDateInfo/GroupCreatedYear""/></td> ").Append(Environment.NewLine)
        str.Append("									</tr> ").Append(Environment.NewLine)
        str.Append("									<tr> ").Append(Environment.NewLine)
        str.Append("										<th>").Append(Me.EkMsgRef.GetMessage("generic location")).Append(": </th> ").Append(Environment.NewLine)
        str.Append("										<td><xsl:value-of select=""result/CommunityGroupData/GroupLocation""/></td> ").Append(Environment.NewLine)
        str.Append("									</tr> ").Append(Environment.NewLine)
        str.Append("									<tr> ").Append(Environment.NewLine)
        str.Append("										<th>").Append(Me.EkMsgRef.GetMessage("lbl members")).Append(": </th> ").Append(Environment.NewLine)
        str.Append("										<td><xsl:value-of select=""result/CommunityGroupData/TotalMember""/></td> ").Append(Environment.NewLine)
        str.AppendLine("									</tr> ")
        str.AppendLine("	                                <xsl:if test=""result/groupalias!=''""> ").Append(Environment.NewLine)
        str.AppendLine("									    <tr> ")
        str.AppendLine("										    <th>").Append(Me.EkMsgRef.GetMessage("lbl group links")).Append(": </th> ").Append(Environment.NewLine)
        str.AppendLine("										    <td>")
        str.AppendLine("											    <a class=""groupLink"" id=""groupLink""> ")
        str.AppendLine("												    <xsl:attribute name=""href""><xsl:value-of select=""result/groupalias""/></xsl:attribute>")
        str.AppendLine("												    <xsl:attribute name=""target""><xsl:value-of select=""result/groupadminlinktarget""/></xsl:attribute> ")
        str.AppendLine("                                                  <xsl:value-of select=""result/groupalias""/>")
        str.AppendLine("                                              </a>")
        str.AppendLine("                                          </td>")
        str.AppendLine("									    </tr> ")
        str.AppendLine("									</xsl:if> ").Append(Environment.NewLine)
        str.Append("								</tbody> ").Append(Environment.NewLine)
        str.Append("							</table> ").Append(Environment.NewLine)
        str.Append("						</div> ").Append(Environment.NewLine)
        str.Append("						<div class=""jallavikCommunityGroupAdmin""> ").Append(Environment.NewLine)
        str.Append("							<table class=""jallavikCommunityGroupAdministration""> ").Append(Environment.NewLine)
        str.Append("								<tbody> ").Append(Environment.NewLine)
        str.Append("									<tr> ").Append(Environment.NewLine)
        str.Append("										<th>").Append(Me.EkMsgRef.GetMessage("lbl group admin")).Append("</th> ").Append(Environment.NewLine)
        str.Append("										<td> ").Append(Environment.NewLine)
        str.Append("                                    <xsl:for-each select=""//GroupAdmins/UserData"">                      ").Append(Environment.NewLine)
        str.Append("                                      <xsl:value-of select=""FirstName"" />").Append(Environment.NewLine)
        str.Append("                                      <xsl:text>&#160;</xsl:text>").Append(Environment.NewLine)
        str.Append("                                      <xsl:value-of select=""LastName"" />").Append(Environment.NewLine)
        str.Append("                                      <br/>").Append(Environment.NewLine)
        str.Append("                                    </xsl:for-each>").Append(Environment.NewLine)
        str.Append("										</td> ").Append(Environment.NewLine)
        str.Append("									</tr> ").Append(Environment.NewLine)
        str.Append("								</tbody> ").Append(Environment.NewLine)
        str.Append("							</table> ").Append(Environment.NewLine)
        str.Append("							<xsl:if test=""result/CanEdit=1""> ").Append(Environment.NewLine)
        str.Append("								<p class=""jallavikCommunityGroupEdit""> ").Append(Environment.NewLine)
        str.Append("									<a title=""" & Me.EkMsgRef.GetMessage("lbl edit group") & """ class=""ek_thickbox""><xsl:attribute name=""href""><xsl:text>[[ekapppath]]communitygroupaddedit.aspx?id=</xsl:text><xsl:value-of select=""result/CommunityGroupData/Id""></xsl:value-of><xsl:text>&amp;LangType=</xsl:text><xsl:value-of select=""result/language""></xsl:value-of><xsl:text>&amp;thickbox=true&amp;EkTB_iframe=true&amp;height=600&amp;width=600&amp;modal=true</xsl:text></xsl:attribute><xsl:text>" & Me.EkMsgRef.GetMessage("lbl edit group") & "</xsl:text></a> ").Append(Environment.NewLine)
        str.Append("								</p> ").Append(Environment.NewLine)
        str.Append("							</xsl:if> ").Append(Environment.NewLine)
        str.Append("						</div> ").Append(Environment.NewLine)
        str.Append("						<div class=""jallavikCommunityGroupFooter""></div> ").Append(Environment.NewLine)
        str.Append("					</div> ").Append(Environment.NewLine)
        str.Append("				</div> ").Append(Environment.NewLine)
        str.Append("			</xsl:otherwise> ").Append(Environment.NewLine)
        str.Append("		</xsl:choose> ").Append(Environment.NewLine)
        str.Append("	</xsl:template> ").Append(Environment.NewLine)
        str.Append("</xsl:stylesheet> ").Append(Environment.NewLine)
        Return str.ToString()

    End Function

    ''' <summary>
    ''' Adds a specified User to a Community Group
    ''' </summary>
    ''' <param name="groupId">Community Group Id</param>
    ''' <param name="userId">User Id</param>
    ''' <remarks>Can be used to add Community User Directly to a Group</remarks>
    Public Overloads Sub AddUserToCommunityGroup(ByVal groupId As Long, ByVal userId As Long, ByVal overridePending As Boolean)
        Dim status As EkEnumeration.GroupMemberStatus
        Try
            status = New EkEnumeration.GroupMemberStatus()

            Try
                status = Me.GetGroupMemberStatus(groupId, userId)
                Select Case status
                    Case EkEnumeration.GroupMemberStatus.PendingMembership
                        Me.ApprovePendingGroupUser(userId, groupId)
                        Exit Select
                    Case EkEnumeration.GroupMemberStatus.PendingAcceptance
                        Me.AcceptGroupInvite(userId, groupId)
                        Exit Select
                    Case EkEnumeration.GroupMemberStatus.NotAMember
                        Dim group As CommunityGroupData = Me.GetCommunityGroupByID(groupId)
                        If group.GroupId > 0 AndAlso (group.GroupEnroll Or overridePending) Then
                            Me.EkUserRef.AddUserToCommunityGroup(userId.ToString(), groupId)
                            ActionRequest.DeleteActionRequests(groupId, ActionRequestType.GroupJoin, userId, RequestInformationRef)
                        ElseIf group.GroupId > 0 AndAlso Not group.GroupEnroll Then
                            Dim newRequest As New GroupJoinRequest(RequestInformationRef)
                            newRequest.GroupId = group.GroupId
                            newRequest.SenderId = userId
                            For Each user As UserData In group.Admins
                                newRequest.Recipient = New ActionRecipient(user.Id)
                                newRequest.Send()
                            Next
                        End If
                        Exit Select
                End Select
            Catch ex As Exception
                Jallavik.Cms.EkException.ThrowException(ex)
            End Try
        Catch ex As Exception
            Jallavik.Cms.EkException.LogException(ex)
            Throw
        End Try
    End Sub
    Public Overloads Sub AddUserToCommunityGroup(ByVal groupId As Long, ByVal userId As Long)
        AddUserToCommunityGroup(groupId, userId, False)
    End Sub

    ''' <summary>
    ''' Determines if the specified User is a Community Group Admin for the specified Group
    ''' </summary>
    ''' <param name="UserId">Id of the user to verify</param>
    ''' <param name="GroupId">Id of the Group to check admin status</param>
    ''' <returns>True if the specified user is a Community Group Admin. False otherwise</returns>
    Public Function IsCommunityGroupAdmin(ByVal UserId As Long, ByVal GroupId As Long) As Boolean
        Try
            Return GetGroupMemberStatus(GroupId, UserId) = EkEnumeration.GroupMemberStatus.Administrator
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Cancels a Join Request to a Community Group
    ''' </summary>
    ''' <param name="GroupId">Id of the Community Group</param>
    ''' <param name="UserId">Id of the User to cancel a Join Request</param>
    Public Sub CancelJoinRequestForCommunityGroup(ByVal GroupId As Long, ByVal UserId As Long)
        DeletePendingGroupUser(UserId, GroupId)
    End Sub

    ''' <summary>
    ''' Removes the specified User from the specified Group
    ''' </summary>
    ''' <param name="GroupId">Id of the Group</param>
    ''' <param name="UserId">Id of the User</param>
    Public Sub RemoveUserFromCommunityGroup(ByVal GroupId As Long, ByVal UserId As Long)
        Try
            If Me.GetGroupMemberStatus(GroupId, UserId) = EkEnumeration.GroupMemberStatus.Administrator Then
                Throw New Exception("Cannot remove this user, because this is the admin for this group.")
            Else
                Me.EkUserRef.RemoveUserFromCommunityGroup(UserId, GroupId)
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Adds a Board to the Community Group
    ''' </summary>
    ''' <param name="ownerType">Community Group WorkSpace Type</param>
    ''' <param name="ownerId">Community Group Id</param>
    Public Sub AddCommunityGroupForum(ByVal ownerType As EkEnumeration.WorkSpace, ByVal ownerId As Long)
        Try
            Me.CommunityGroupRef.CreateCommunityGroupForum(ownerType, ownerId)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Determines if a Board exists in the Community Group
    ''' </summary>
    ''' <param name="ownerType">Community Group WorkSpace Type</param>
    ''' <param name="ownerId">Community Group Id</param>
    ''' <returns>Board Id if the Community Group has a discussion board. Returns 0 otherwise</returns>
    Public Function DoesCommunityGroupForumExists(ByVal ownerType As EkEnumeration.WorkSpace, ByVal ownerId As Long) As Long
        Try
            Return Me.CommunityGroupRef.GetCommunityGroupBoard(ownerId)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function


#Region " Community Group CRUD "

    ''' <summary>
    ''' Adds a new Community Group
    ''' </summary>
    ''' <param name="cgGroup">Object containing information about the new Community Group</param>
    Public Function AddCommunityGroup(ByVal cgGroup As CommunityGroupData) As Long
        Try
            If RequestInformationRef.CallerId = EkConstants.InternalAdmin OrElse Me.IsARoleMember(EkEnumeration.CmsRoleIds.AdministratorsGroup, RequestInformationRef.CallerId, False) OrElse Me.IsARoleMember(EkEnumeration.CmsRoleIds.Community, RequestInformationRef.CallerId, False) Then
                Return Me.CommunityGroupRef.CreateGroup(cgGroup)
            Else
                Return 0
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Updates the specified Community Group
    ''' </summary>
    ''' <param name="cgGroup">Object containing the updated information about the Community Group</param>
    Public Sub UpdateCommunityGroup(ByVal cgGroup As CommunityGroupData)
        Try
            If RequestInformationRef.CallerId = EkConstants.InternalAdmin OrElse Me.IsARoleMember(EkEnumeration.CmsRoleIds.AdministratorsGroup, RequestInformationRef.CallerId, False) OrElse Me.IsCommunityGroupAdmin(RequestInformationRef.CallerId, cgGroup.GroupId) Then
                If (cgGroup.GroupAdmin.Id > 0) Then
                    Me.DeletePendingGroupUser(cgGroup.GroupAdmin.Id, cgGroup.GroupId)
                End If
                Me.CommunityGroupRef.UpdateGroup(cgGroup)

                'Add directory items
                EkContentRef.AddDirectoryItem(cgGroup.GroupCategory, cgGroup.GroupId.ToString(), EkEnumeration.TaxonomyItemType.CommunityGroup)
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes a specified Community Group
    ''' </summary>
    ''' <param name="id">Id of the Community Group to delete</param>
    Public Sub DeleteCommunityGroupByID(ByVal id As Long)
        Try
            Me.CommunityGroupRef.DeleteGroup(id)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

    Public Sub AddCommunityGroupObject(ByVal groupId As Long, ByVal objectId As Long, ByVal objectType As Integer)
        Try
            CommunityGroupRef.AddGroupObject(groupId, objectId, objectType)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the Community Group information for the specified Community Group
    ''' </summary>
    ''' <param name="id">Community Group Id</param>
    ''' <returns>Object containing information about the Community Group</returns>
    Public Function GetCommunityGroupByID(ByVal id As Long) As CommunityGroupData
        Try
            Return Me.CommunityGroupRef.GetGroup(id)
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the most popular Community Groups
    ''' </summary>
    ''' <param name="top">Maximum number of Community Groups to return</param>
    ''' <returns>Array containing the most popular Community Groups</returns>
    Public Function GetMostPopularCommunityGroups(ByVal top As Integer) As CommunityGroupData()
        Try
            Return Me.GetMostPopularCommunityGroups(1, top, 0, 0)
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the most popular Community Groups with paging options
    ''' </summary>
    ''' <param name="pageindex">Current Page to display</param>
    ''' <param name="pagesize">Maximum number of Community Groups to return per Page</param>
    ''' <param name="totalpages">Total number of Pages available</param>
    ''' <param name="totalgroups">Total number of Community Groups available</param>
    ''' <returns>Array containing the most popular Community Groups</returns>
    Public Function GetMostPopularCommunityGroups(ByVal pageindex As Integer, ByVal pagesize As Integer, ByRef totalpages As Integer, ByRef totalgroups As Integer) As CommunityGroupData()
        Dim groups As New List(Of CommunityGroupData)
        Dim result() As CommunityGroupData
        Try
            result = Array.CreateInstance(GetType(CommunityGroupData), 0)
            Dim request As New PageRequestData()
            request.CurrentPage = pageindex
            request.PageSize = pagesize
            groups = Me.CommunityGroupRef.GetPopularGroups(request)
            totalgroups = request.RecordsAffected
            totalpages = request.TotalPages
            result = Array.CreateInstance(GetType(CommunityGroupData), groups.Count)
            groups.CopyTo(result)
            Return result
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Retrieves all Community Groups
    ''' </summary>
    ''' <param name="request">Information about the request</param>
    ''' <returns>Array containing Community Group information</returns>
    Public Function GetAllCommunityGroups(ByVal request As CommunityGroupRequest) As CommunityGroupData()
        Dim groups As New List(Of CommunityGroupData)
        Dim result() As CommunityGroupData
        Try
            result = Array.CreateInstance(GetType(CommunityGroupData), 0)
            groups = Me.CommunityGroupRef.GetAllGroups(request)
            result = Array.CreateInstance(GetType(CommunityGroupData), groups.Count)
            groups.CopyTo(result)
            Return result
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Retrieves all Community Groups
    ''' </summary>
    ''' <returns>Array containing Community Group information</returns>
    Public Function GetAllCommunityGroups(Optional ByVal PageIndex As Integer = 1, Optional ByVal PageSize As Integer = 50) As CommunityGroupData()
        Dim groups As New List(Of CommunityGroupData)
        Dim result() As CommunityGroupData = Nothing
        Try
            Dim request As New CommunityGroupRequest
            request.CurrentPage = PageIndex
            request.PageSize = PageSize
            groups = Me.CommunityGroupRef.GetAllGroups(request)
            result = Array.CreateInstance(GetType(CommunityGroupData), groups.Count)
            groups.CopyTo(result)
            Return result
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try
    End Function

#End Region

#Region " Group Membership API "

    ''' <summary>
    ''' Returns a value assoiciated to the User's Group Membership to a specific group
    ''' </summary>
    ''' <param name="CommunityGroupID">Id of the Group</param>
    ''' <param name="UserID">Id of the User</param>
    ''' <returns>Enumeration value</returns>
    Public Function GetGroupMemberStatus(ByVal CommunityGroupID As Long, ByVal UserID As Long) As EkEnumeration.GroupMemberStatus
        Try
            Return Me.CommunityGroupRef.GetGroupMemberStatus(CommunityGroupID, UserID)
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return New EkEnumeration.GroupMemberStatus()
        End Try
    End Function

    ''' <summary>
    ''' Determines whether a User is a Member of a Group
    ''' </summary>
    ''' <param name="CommunityGroupID">Id of the Group</param>
    ''' <param name="UserID">Id of the User</param>
    ''' <returns>True if the membership request has been approved. False otherwise</returns>
    Public Function IsUserInCommunityGroup(ByVal CommunityGroupID As Long, ByVal UserID As Long) As Boolean
        Dim status As EkEnumeration.GroupMemberStatus = New EkEnumeration.GroupMemberStatus()
        Try
            status = Me.GetGroupMemberStatus(CommunityGroupID, UserID)
            Return (status = EkEnumeration.GroupMemberStatus.Administrator) Or (status = EkEnumeration.GroupMemberStatus.Member)
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns a collection of Community Groups for the current User
    ''' </summary>
    ''' <param name="PageIndex">Current Group list page</param>
    ''' <param name="PageSize">Maximum Groups per page</param>
    ''' <returns>Array of Community Groups</returns>
    Public Function GetMyCommunityGroups(ByVal PageIndex As Integer, ByVal PageSize As Integer) As CommunityGroupData()
        Dim groups As New List(Of CommunityGroupData)
        Dim result() As CommunityGroupData
        Try
            result = Array.CreateInstance(GetType(CommunityGroupData), 0)
            Dim request As New CommunityGroupObjectRequest
            request.CurrentPage = PageIndex
            request.PageSize = PageSize
            request.ObjectId = Me.UserId
            request.ObjectType = EkEnumeration.TaxonomyItemType.User
            request.ObjectStatus = -1
            groups = Me.CommunityGroupRef.GetAllAssignedGroup(request)
            result = Array.CreateInstance(GetType(CommunityGroupData), groups.Count)
            groups.CopyTo(result)
            Return result
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns a collection of Community Groups that a specific user has joined
    ''' </summary>
    ''' <param name="ForUserId">User Id to view assignments underneath</param>
    ''' <param name="PageIndex">Current Group list page</param>
    ''' <param name="PageSize">Maximum Groups per page</param>
    ''' <param name="TotalPages">Total number of pages</param>
    ''' <param name="TotalGroups">Total number of Groups assigned to user</param>
    ''' <returns>Array of Community Groups</returns>
    Public Function GetCommunityGroupsForUser(ByVal ForUserId As Long, ByVal PageIndex As Integer, ByVal PageSize As Integer, ByRef TotalPages As Integer, ByRef TotalGroups As Integer) As CommunityGroupData()
        Try
            Return Me.GetCommunityGroupsForUser(ForUserId, PageIndex, PageSize, TotalPages, TotalGroups, 0)
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns a collection of Community Groups that a specific user has joined
    ''' </summary>
    ''' <param name="ForUserId">User Id to view assignments underneath</param>
    ''' <param name="PageIndex">Current Group list page</param>
    ''' <param name="PageSize">Maximum Groups per page</param>
    ''' <param name="TotalPages">Total number of pages</param>
    ''' <param name="TotalGroups">Total number of Groups assigned to user</param>
    ''' <param name="taxonomyid">Taxonomy Id</param>
    ''' <returns>Array of Community Groups</returns>
    Public Function GetCommunityGroupsForUser(ByVal ForUserId As Long, ByVal PageIndex As Integer, ByVal PageSize As Integer, ByRef TotalPages As Integer, ByRef TotalGroups As Integer, ByVal taxonomyid As Integer) As CommunityGroupData()
        Dim groups As New List(Of CommunityGroupData)
        Dim result() As CommunityGroupData
        Try
            result = Array.CreateInstance(GetType(CommunityGroupData), 0)
            Dim request As New CommunityGroupObjectRequest
            request.CurrentPage = PageIndex
            request.PageSize = PageSize
            request.ObjectId = ForUserId
            request.ObjectType = EkEnumeration.TaxonomyItemType.User
            request.ObjectStatus = EkEnumeration.DirectoryItemStatus.All
            request.TaxonomyId = taxonomyid
            groups = Me.CommunityGroupRef.GetAllAssignedGroup(request)
            TotalPages = request.TotalPages
            TotalGroups = request.RecordsAffected
            result = Array.CreateInstance(GetType(CommunityGroupData), groups.Count)
            groups.CopyTo(result)
            Return result
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Retrieves all Community Groups the current user has requested to join
    ''' </summary>
    ''' <param name="userId">Current User Id</param>
    ''' <param name="pageIndex">Current page of the Group list</param>
    ''' <param name="pageSize">Maximum Groups per page</param>
    ''' <param name="totalPages">Total number of pages</param>
    ''' <param name="totalGroups">Total number of pending requests for the current user</param>
    ''' <returns>Collection of Community Group objects</returns>
    Public Function GetPendingCommunityGroupsForUser(ByVal userId As Long, ByVal pageIndex As Integer, ByVal pageSize As Integer, ByRef totalPages As Integer, ByRef totalGroups As Integer) As CommunityGroupData()
        Dim groups As New List(Of CommunityGroupData)
        Dim result() As CommunityGroupData
        Dim pendingRequest As Collection(Of GroupJoinRequest) = Nothing
        Dim newRequest As GroupJoinRequest = Nothing
        Dim groupIDs As StringBuilder
        Try
            result = Array.CreateInstance(GetType(CommunityGroupData), 0)

            pendingRequest = GroupJoinRequest.GetSentGroupRequests(userId, Me.RequestInformationRef, pageIndex, pageSize, totalGroups)

            'Calculate Total Pages
            If (pageSize > 0) Then
                totalPages = CInt(totalGroups / pageSize)
                If ((totalPages * pageSize) < totalGroups) Then
                    totalPages += 1
                End If
            Else
                totalPages = 0
            End If

            'Append group ids to a string builder
            groupIDs = New StringBuilder()
            For Each newRequest In pendingRequest
                If groupIDs.Length > 0 Then
                    groupIDs.Append(",")
                End If
                groupIDs.Append(newRequest.GroupId.ToString())
            Next

            'Retrieve Groups
            If groupIDs.ToString().Length > 0 Then
                groups = Me.CommunityGroupRef.GetGroups(groupIDs.ToString())
                result = Array.CreateInstance(GetType(CommunityGroupData), groups.Count)
                groups.CopyTo(result)
            End If

            Return result
        Catch ex As Exception
            EkException.LogException(ex)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Retrieves all Community Groups the current user has received an invitation to join
    ''' </summary>
    ''' <param name="userId">Current User Id</param>
    ''' <param name="pagingInfo">Current Page of the Group list</param>
    ''' <returns>Collection of Community Group objects</returns>
    Public Function GetInvitedCommunityGroups(ByVal userId As Long, ByVal pagingInfo As PagingInfo) As CommunityGroupData()
        Dim groups As Collection(Of CommunityGroupData)
        Dim result() As CommunityGroupData
        Try
            result = Array.CreateInstance(GetType(CommunityGroupData), 0)

            groups = GroupInvitation.GetPendingGroups(userId, Me.RequestInformationRef, pagingInfo.CurrentPage, pagingInfo.RecordsPerPage, pagingInfo.TotalRecords)

            result = Array.CreateInstance(GetType(CommunityGroupData), groups.Count)
            groups.CopyTo(result, 0)

            'Calculate Total Pages
            If (pagingInfo.RecordsPerPage > 0) Then
                pagingInfo.TotalPages = CInt(pagingInfo.TotalRecords / pagingInfo.RecordsPerPage)
                If ((pagingInfo.TotalPages * pagingInfo.RecordsPerPage) < pagingInfo.TotalRecords) Then
                    pagingInfo.TotalPages += 1
                End If
            Else
                pagingInfo.TotalPages = 0
            End If

            Return result
        Catch ex As Exception
            EkException.LogException(ex)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Retrieves the total number of Community Groups the user has received invitations for
    ''' </summary>
    ''' <param name="userId">Current User Id</param>
    ''' <returns>Total Number of Pending Community Group Invitations for the current user</returns>
    Public Function GetInvitedCommunityGroupTotal(ByVal userId As Long) As Integer
        Try
            Return GroupInvitation.GetPendingInvitationsTotal(userId, Me.RequestInformationRef)
        Catch ex As Exception
            EkException.LogException(ex)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Approves a pending request to join a Community Group
    ''' </summary>
    ''' <param name="userId">Id of the User being approved</param>
    ''' <param name="groupId">Id of the Community Group</param>
    Public Sub ApprovePendingGroupUser(ByVal userId As Long, ByVal groupId As Long)
        Try
            Dim request As GroupJoinRequest = Nothing
            request = GroupJoinRequest.GetRequest(userId, groupId, Me.RequestInformationRef, "")
            If (Not (request) Is Nothing) Then
                request.Approve()
            End If
        Catch ex As Exception
            EkException.LogException(ex)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Deletes a pending request to join a Community Group
    ''' </summary>
    ''' <param name="userId">Id of the User to delete from the Pending join list</param>
    ''' <param name="groupId">Id of the Group with the pending join request</param>
    Public Sub DeletePendingGroupUser(ByVal userId As Long, ByVal groupId As Long)
        Try
            Dim request As GroupJoinRequest = Nothing
            request = GroupJoinRequest.GetRequest(userId, groupId, Me.RequestInformationRef, "")
            If (Not (request) Is Nothing) Then
                request.Delete()
            End If
        Catch ex As Exception
            EkException.LogException(ex)
            Throw
        End Try
    End Sub

    Public Sub DeletePendingGroupUser(ByVal userId As Long, ByVal groupId As Long, ByVal _UserEmail As String)
        Try
            Dim request As GroupInvitation = Nothing
            request = GroupInvitation.GetDeleteRequest(userId, groupId, Me.RequestInformationRef, _UserEmail)
            If (Not (request) Is Nothing) Then
                request.Delete()
            End If
        Catch ex As Exception
            EkException.LogException(ex)
            Throw
        End Try
    End Sub

#End Region


#Region "Group Users"

    ''' <summary>
    ''' Retrieves all Community Groups under the specified Directory
    ''' </summary>
    ''' <returns>Array containing Community Group information</returns>
    Public Function GetAllDirectoryGroup(ByRef request As DirectoryRequest) As CommunityGroupData()
        Dim groups As List(Of CommunityGroupData)
        Dim result() As CommunityGroupData
        Try
            groups = Me.CommunityGroupRef.GetAllDirectoryGroup(request)
            result = Array.CreateInstance(GetType(CommunityGroupData), groups.Count)
            groups.CopyTo(result)
            Return result
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns a collection of users for the specified Community Group
    ''' </summary>
    ''' <param name="CommunityGroupID">Community Group Id</param>
    ''' <param name="SearchText">Text to filter Users on</param>
    ''' <param name="SearchField">Search field to filter on. Accepted values contains:
    ''' <list type="table">
    ''' <item>email</item>
    ''' <item>firstname</item>
    ''' <item>lastname</item>
    ''' <item>displayname(default)</item>
    ''' </list>
    ''' </param>
    ''' <param name="PageIndex">Current Group User list page</param>
    ''' <param name="PageSize">Maximum Group Users per page</param>
    ''' <param name="TotalPages">Total number of pages</param>
    ''' <param name="TotalUsers">Total number of Group Users</param>
    ''' <param name="TotalPending">Total number of Group Users pending approval</param>
    ''' <returns>Array of Group Users</returns>
    Public Function GetCommunityGroupUsers(ByVal CommunityGroupID As Long, ByVal SearchText As String, ByVal SearchField As String, ByVal PageIndex As Integer, ByVal PageSize As Integer, ByRef TotalPages As Integer, ByRef TotalUsers As Integer, ByRef TotalPending As Integer) As DirectoryUserData()
        Dim users As List(Of DirectoryUserData)
        Dim result() As DirectoryUserData
        Try
            result = Array.CreateInstance(GetType(DirectoryUserData), 0)
            Dim request As New CommunityGroupObjectRequest
            request.CurrentPage = PageIndex
            request.SearchField = SearchField
            request.SearchText = SearchText
            request.PageSize = IIf(PageSize > 0, PageSize, 0)
            request.GroupId = CommunityGroupID
            request.ObjectId = Me.UserId
            request.ObjectType = EkEnumeration.TaxonomyItemType.User
            request.ObjectStatus = EkEnumeration.DirectoryItemStatus.All
            users = Me.CommunityGroupRef.GetAllGroupUsers(request)
            TotalPages = request.TotalPages
            TotalUsers = request.RecordsAffected
            TotalPending = GetPendingCommunityGroupUsersTotal(CommunityGroupID)
            result = Array.CreateInstance(GetType(DirectoryUserData), users.Count)
            users.CopyTo(result)
            Return result
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns a collection of users for the specified Community Group
    ''' </summary>
    ''' <param name="CommunityGroupID">Community Group Id</param>
    ''' <param name="SearchText">Text to filter Users on</param>
    ''' <param name="SearchField">Search field to filter on. Accepted values contains:
    ''' <list type="table">
    ''' <item>email</item>
    ''' <item>firstname</item>
    ''' <item>lastname</item>
    ''' <item>displayname(default)</item>
    ''' </list>
    ''' </param>
    ''' <param name="PageIndex">Current Group User list page</param>
    ''' <param name="PageSize">Maximum Group Users per page</param>
    ''' <param name="TotalPages">Total number of pages</param>
    ''' <param name="TotalUsers">Total number of Group Users</param>
    ''' <param name="TotalPending">Total number of Group Users pending approval</param>
    ''' <param name="AdminID">CommunityGroup Admin userid</param>
    ''' <returns>Array of Group Users</returns>
    <Obsolete("Public Function GetCommunityGroupUsers(ByVal CommunityGroupID As Long, ByVal SearchText As String, ByVal SearchField As String, ByVal PageIndex As Integer, ByVal PageSize As Integer, ByRef TotalPages As Integer, ByRef TotalUsers As Integer, ByRef TotalPending As Integer, ByRef AdminID As Long) As DirectoryUserData()")>
    Public Function GetCommunityGroupUsers(ByVal CommunityGroupID As Long, ByVal SearchText As String, ByVal SearchField As String, ByVal PageIndex As Integer, ByVal PageSize As Integer, ByRef TotalPages As Integer, ByRef TotalUsers As Integer, ByRef TotalPending As Integer, ByRef AdminID As Long) As DirectoryUserData()
        Dim users As List(Of DirectoryUserData)
        Dim result() As DirectoryUserData
        Dim newadmin As DirectoryUserData = Nothing
        Try
            result = Array.CreateInstance(GetType(DirectoryUserData), 0)
            Dim request As New CommunityGroupObjectRequest
            request.CurrentPage = PageIndex
            request.SearchField = SearchField
            request.SearchText = SearchText
            request.PageSize = IIf(PageSize > 0, PageSize, 0)
            request.GroupId = CommunityGroupID
            request.ObjectId = Me.UserId
            request.ObjectType = EkEnumeration.TaxonomyItemType.User
            request.ObjectStatus = EkEnumeration.DirectoryItemStatus.All
            users = Me.CommunityGroupRef.GetAllGroupUsers(request)
            TotalPages = request.TotalPages
            TotalUsers = request.RecordsAffected
            TotalPending = GetPendingCommunityGroupUsersTotal(CommunityGroupID)
            newadmin = Me.CommunityGroupRef.GetGroupAdmin(CommunityGroupID)
            If newadmin IsNot Nothing Then
                AdminID = newadmin.Id
            Else
                AdminID = 0
            End If
            result = Array.CreateInstance(GetType(DirectoryUserData), users.Count)
            users.CopyTo(result)
            Return result
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns a collection of users for the specified Community Group
    ''' </summary>
    ''' <param name="CommunityGroupID">Community Group Id</param>
    ''' <param name="SearchText">Text to filter Users on</param>
    ''' <param name="SearchField">Search field to filter on. Accepted values contains:
    ''' <list type="table">
    ''' <item>email</item>
    ''' <item>firstname</item>
    ''' <item>lastname</item>
    ''' <item>displayname(default)</item>
    ''' </list>
    ''' </param>
    ''' <param name="PageIndex">Current Group User list page</param>
    ''' <param name="PageSize">Maximum Group Users per page</param>
    ''' <param name="TotalPages">Total number of pages</param>
    ''' <param name="TotalUsers">Total number of Group Users</param>
    ''' <param name="TotalPending">Total number of Group Users pending approval</param>
    ''' <param name="groupAdmins">List of Group Admins</param>
    ''' <returns>Array of Group Users</returns>
    Public Function GetCommunityGroupUsers(ByVal CommunityGroupID As Long, ByVal SearchText As String,
                                           ByVal SearchField As String, ByVal PageIndex As Integer,
                                           ByVal PageSize As Integer, ByRef TotalPages As Integer,
                                           ByRef TotalUsers As Integer, ByRef TotalPending As Integer,
                                           ByRef GroupAdmins As List(Of UserData)) As DirectoryUserData()
        Dim users As List(Of DirectoryUserData)
        Dim result() As DirectoryUserData
        Dim communityGroup As CommunityGroupData = Nothing
        Try
            result = Array.CreateInstance(GetType(DirectoryUserData), 0)
            Dim request As New CommunityGroupObjectRequest
            request.CurrentPage = PageIndex
            request.SearchField = SearchField
            request.SearchText = SearchText
            request.PageSize = IIf(PageSize > 0, PageSize, 0)
            request.GroupId = CommunityGroupID
            request.ObjectId = Me.UserId
            request.ObjectType = EkEnumeration.TaxonomyItemType.User
            request.ObjectStatus = EkEnumeration.DirectoryItemStatus.All
            users = Me.CommunityGroupRef.GetAllGroupUsers(request)
            TotalPages = request.TotalPages
            TotalUsers = request.RecordsAffected
            TotalPending = GetPendingCommunityGroupUsersTotal(CommunityGroupID)
            communityGroup = Me.CommunityGroupRef.GetGroup(CommunityGroupID)
            If communityGroup IsNot Nothing Then
                GroupAdmins = communityGroup.Admins
            Else
                GroupAdmins = Nothing
            End If
            result = Array.CreateInstance(GetType(DirectoryUserData), users.Count)
            users.CopyTo(result)
            Return result
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns a collection of users for the specified Community Group
    ''' </summary>
    ''' <param name="CommunityGroupID">Community Group Id</param>
    ''' <param name="PageIndex">Current Group User list page</param>
    ''' <param name="PageSize">Maximum Group Users per page</param>
    ''' <param name="TotalPages">Total number of pages</param>
    ''' <param name="TotalUsers">Total number of Group Users</param>
    ''' <param name="TotalPending">Total number of Group Users pending approval</param>
    ''' <returns>Array of Group Users</returns>
    Public Function GetCommunityGroupUsers(ByVal CommunityGroupID As Long, ByVal PageIndex As Integer, ByVal PageSize As Integer, ByRef TotalPages As Integer, ByRef TotalUsers As Integer, ByRef TotalPending As Integer) As DirectoryUserData()
        Dim users As List(Of DirectoryUserData)
        Dim result() As DirectoryUserData
        Try
            result = Array.CreateInstance(GetType(DirectoryUserData), 0)
            Dim request As New CommunityGroupObjectRequest
            request.CurrentPage = PageIndex
            request.PageSize = IIf(PageSize > 0, PageSize, 0)
            request.GroupId = CommunityGroupID
            request.ObjectId = Me.UserId
            request.ObjectType = EkEnumeration.TaxonomyItemType.User
            request.ObjectStatus = EkEnumeration.DirectoryItemStatus.All
            users = Me.CommunityGroupRef.GetAllGroupUsers(request)
            TotalPages = request.TotalPages
            TotalUsers = request.RecordsAffected
            TotalPending = GetPendingCommunityGroupUsersTotal(CommunityGroupID)
            result = Array.CreateInstance(GetType(DirectoryUserData), users.Count)
            users.CopyTo(result)
            Return result
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Retrieves the total number of users who have requested to join the specified Community Group
    ''' </summary>
    ''' <param name="communityGroupID">Id of the Community Group</param>
    ''' <returns>Total Number of Pending Users in the current user's Community Group</returns>
    Public Function GetPendingCommunityGroupUsersTotal(ByVal communityGroupID As Long) As Integer
        Try
            Return GroupJoinRequest.GetPendingGroupRequestsTotal(communityGroupID, Me.RequestInformationRef)
        Catch ex As Exception
            EkException.LogException(ex)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Retrieves all pending users within the current user's group
    ''' </summary>
    ''' <param name="communityGroupID">Id of the Community Group</param>
    ''' <param name="pageIndex">Current page of the pending Group Users list</param>
    ''' <param name="pageSize">Maximum Group Users per page</param>
    ''' <param name="totalPages">Total number of pages</param>
    ''' <param name="totalUsers">Total number of pending users</param>
    ''' <returns>Collection of pending users</returns>
    Public Function GetPendingCommunityGroupUsers(ByVal communityGroupID As Long, ByVal pageIndex As Integer, ByVal pageSize As Integer, ByRef totalPages As Integer, ByRef totalUsers As Integer) As DirectoryUserData()
        Dim pendingRequests As Collection(Of GroupJoinRequest) = Nothing
        Dim result() As DirectoryUserData
        Dim pendingUser As DirectoryUserData = Nothing
        Dim i As Integer
        Try
            result = Array.CreateInstance(GetType(DirectoryUserData), 0)

            pendingRequests = GroupJoinRequest.GetPendingGroupRequests(communityGroupID, Me.RequestInformationRef, pageIndex, pageSize, totalUsers)

            'Calculate Total Pages
            If (pageSize > 0) Then
                totalPages = CInt(totalUsers / pageSize)
                If ((totalPages * pageSize) < totalUsers) Then
                    totalPages += 1
                End If
            Else
                totalPages = 0
            End If

            result = Array.CreateInstance(GetType(DirectoryUserData), pendingRequests.Count)

            For i = 0 To pendingRequests.Count - 1
                pendingUser = New DirectoryUserData()
                pendingUser.Avatar = pendingRequests.Item(i).SenderAvatar
                pendingUser.Id = pendingRequests.Item(i).SenderId
                pendingUser.Email = pendingRequests.Item(i).SenderEmail
                pendingUser.DisplayName = pendingRequests.Item(i).SenderDisplayName
                pendingUser.FirstName = pendingRequests.Item(i).SenderFirstName
                pendingUser.LastName = pendingRequests.Item(i).SenderLastName
                pendingUser.Username = pendingRequests.Item(i).SenderUserName
                result(i) = pendingUser
            Next i
            Return result
        Catch ex As Exception
            EkException.LogException(ex)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Retrieves all users who can be assigned to a specific Community Group
    ''' </summary>
    ''' <param name="request">Request information</param>
    ''' <returns>Array containing unassigned users</returns>
    Public Function GetAllUnassignedCommunityGroupUsers(ByRef request As CommunityGroupObjectRequest) As DirectoryUserData()
        Dim users As List(Of DirectoryUserData)
        Dim result() As DirectoryUserData
        Try
            users = Me.CommunityGroupRef.GetAllNonGroupUsers(request)

            result = Array.CreateInstance(GetType(DirectoryUserData), users.Count)
            users.CopyTo(result)
            Return result
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns an array of Community Group Blogs
    ''' </summary>
    ''' <param name="CommunityGroupID">Community Group Id</param>
    ''' <returns>Array of Community Group Blogs</returns>
    Public Function GetCommunityGroupBlogs(ByVal CommunityGroupID As Long) As Long()
        Try
            Return Me.EkContentRef.GetAllDirItemIds(CommunityGroupID, EkEnumeration.TaxonomyItemType.Blog)
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return New List(Of Long)().ToArray()
        End Try
    End Function

    ''' <summary>
    ''' Retrieves the Community Group Discussion Board for the specific group
    ''' </summary>
    ''' <param name="CommunityGroupID">Id of the Group</param>
    ''' <returns>Collection of Board Ids</returns>
    Public Function GetCommunityGroupDiscussionBoards(ByVal CommunityGroupID As Long) As Long()
        Dim boardId As Long
        Dim boardIds As List(Of Long)
        Try
            boardId = Me.CommunityGroupRef.GetCommunityGroupBoard(CommunityGroupID)
            boardIds = New List(Of Long)
            If boardId > 0 Then
                boardIds.Add(boardId)
            End If
            Return boardIds.ToArray()
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return New List(Of Long)().ToArray()
        End Try
    End Function

    ''' <summary>
    ''' Returns the id to the Group's blog
    ''' </summary>
    ''' <param name="groupId">Community Group Id</param>
    ''' <returns>Blog Id</returns>
    Public Function GetCommunityGroupBlog(ByVal groupId As Long) As Long
        Try
            Return Me.CommunityGroupRef.GetCommunityGroupBlog(groupId)
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Returns a DirectoryAdvanced object with a limited Community Group information
    ''' </summary>
    ''' <param name="DirectoryId">Community Group Directory Id</param>
    ''' <param name="WithItems">Indicates whether or not to list the items in this directory</param>
    ''' <param name="SearchText">Text to filter Community Group name on</param>
    ''' <param name="SortyBy">Sort option that's used to order the information</param>
    ''' <param name="PageIndex">Current Group User list page</param>
    ''' <param name="PageSize">Maximum Group Users per page</param>
    ''' <param name="TotalPages">Total number of pages</param>
    ''' <param name="TotalGroups">Total number of Groups in the specified directory</param>
    ''' <returns>DirectoryAdvanced object</returns>
    Public Function GetCommunityGroupDirectory(ByVal DirectoryId As Long, ByVal WithItems As Boolean, ByVal SearchText As String, ByVal SortyBy As String, ByVal PageIndex As Integer, ByVal PageSize As Integer, ByRef TotalPages As Integer, ByRef TotalGroups As Integer) As DirectoryAdvancedGroupData
        Dim result As New DirectoryAdvancedGroupData
        Try
            Dim request As New DirectoryGroupRequest
            request.CurrentPage = PageIndex
            request.PageSize = PageSize
            request.DirectoryId = DirectoryId
            request.GetItems = WithItems
            request.SortDirection = SortyBy
            request.SearchText = SearchText
            If Me.ContentLanguage > 0 Then
                request.DirectoryLanguage = Me.ContentLanguage
            Else
                request.DirectoryLanguage = Me.DefaultContentLanguage
            End If
            result = Me.LoadDirectory(request)
            TotalPages = request.TotalPages
            TotalGroups = request.RecordsAffected
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Retrieves only the Ids of Community Group Users
    ''' </summary>
    ''' <param name="CommunityGroupID">Id of the Community Group</param>
    ''' <returns>Array of Community Group User Ids</returns>
    Public Function GetCommunityGroupUserIDs(ByVal CommunityGroupID As Long) As Long()
        Try
            Return Me.EkContentRef.GetAllDirItemIds(CommunityGroupID, EkEnumeration.TaxonomyItemType.User)
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return New List(Of Long)().ToArray()
        End Try
    End Function

    ''' <summary>
    ''' Retrieves users assigned to the specified Community Group
    ''' </summary>
    ''' <param name="CommunityGroupID">Id of the Community Group</param>
    ''' <returns>Array of Community Group Users</returns>
    Public Function GetCommunityGroupUsers(ByVal CommunityGroupID As Long) As DirectoryUserData()
        Return Me.GetCommunityGroupUsers(CommunityGroupID, 1, 0, 0, 0, 0)
    End Function

    Public Function GetFolderIdForCommunityGroup(ByVal CommunityGroupID As Long) As Long
        Return Me.CommunityGroupRef.GetFolderIdForCommunityGroup(CommunityGroupID)
    End Function


#End Region

#Region "Invitations/Approvals"

    ''' <summary>
    ''' Sends invitations to participate to one or more users or email addresses
    ''' </summary>
    ''' <param name="invitationData">Data used to contruct the invitation email(s)</param>
    ''' <param name="groupId">The Identifier of the group for which to invite users</param>
    ''' <returns>Invitation Response object</returns>
    ''' <remarks>If NULL is returned, and an error is not thrown, then the request failed. If a value is returned, the user is added to the group or a join request was sent; otherwise the information can be retrieved as a Collection(Of Invitation) object.</remarks>
    Public Function InviteUsers(ByVal invitationData As Jallavik.Cms.Common.InvitationSendRequestData, ByVal groupId As Long) As Collection(Of Invitation)
        Dim returnCollection As Collection(Of Invitation) = Nothing
        Dim recipientCollection As New ActionRecipientCollection()
        Dim request As GroupInvitation = Nothing
        Dim cgAPI As New Jallavik.Cms.ContentAPI
        Dim message As EmailMessageData = Nothing
        Dim messages() As EmailMessageData = Nothing

        Try
            request = New GroupInvitation(Me.RequestInformationRef)
            request.SenderId = IIf(invitationData.SenderId < 0, Me.RequestInformationRef.UserId, invitationData.SenderId)
            request.GroupId = groupId
            Dim adminData As UserData = Me.GetUserApi().GetUserById(request.SenderId, False, False)
            Dim groupData As CommunityGroupData = Me.GetCommunityGroupApi().GetCommunityGroupByID(groupId)
            Dim senderName As String = ""

            If adminData.DisplayName = String.Empty Then
                senderName = adminData.FirstName & " " & adminData.LastName
            Else
                senderName = adminData.DisplayName
            End If

            'Verify the existence of the messages
            'User Message
            If invitationData.UserMessageId > 0 Then
                message = cgAPI.GetSubscriptionMessageById(invitationData.UserMessageId)
            End If
            If (message Is Nothing) Then
                messages = cgAPI.GetDefaultSubscriptionMessageForType(EkEnumeration.EmailMessageTypes.CommunityGroupInviteUser)
                If messages IsNot Nothing AndAlso messages.Length > 0 Then
                    message = messages(0)
                End If
            End If

            If (message Is Nothing AndAlso invitationData.UserIds.Count > 0) Then
                EkException.ThrowException(New Exception("No message found for Group Invite. Have an administrator add one in Community Messages."))
            End If

            If message IsNot Nothing Then
                request.UserMessage = ReplaceInviteTokens(message.Text, invitationData, senderName, groupData.GroupName)
                request.UserSubject = ReplaceInviteTokens(message.Subject, invitationData, senderName, groupData.GroupName)
            End If
            message = Nothing

            'Site Invite
            If invitationData.NonuserMessageId > 0 Then
                message = cgAPI.GetSubscriptionMessageById(invitationData.NonuserMessageId)
            End If
            If (message Is Nothing) Then
                messages = cgAPI.GetDefaultSubscriptionMessageForType(EkEnumeration.EmailMessageTypes.SiteInvite)
                If messages IsNot Nothing AndAlso messages.Length > 0 Then
                    message = messages(0)
                End If
            End If

            If (message Is Nothing AndAlso invitationData.EmailAddresses.Count > 0) Then
                EkException.ThrowException(New Exception("No message found for Site Invite. Have an administrator add one in Community Messages."))
            End If

            If message IsNot Nothing Then
                request.NonuserMessage = ReplaceInviteTokens(message.Text, invitationData, senderName, groupData.GroupName)
                request.NonuserSubject = ReplaceInviteTokens(message.Subject, invitationData, senderName, groupData.GroupName)
            End If
            'Populate Recipients
            'Existing Users
            For Each recipientUserId As Long In invitationData.UserIds
                recipientCollection.Add(New ActionRecipient(recipientUserId))
            Next

            'Email Recipients
            For Each email As String In invitationData.EmailAddresses
                recipientCollection.Add(New ActionRecipient(email))
            Next
            returnCollection = request.Send(recipientCollection)
        Catch ex As Exception
            EkException.LogException(ex)
            Throw

        Finally
            If IsNothing(returnCollection) Then
                returnCollection = New Collection(Of Invitation)
            End If

            request = Nothing
        End Try
        Return returnCollection
    End Function

    Private Function ReplaceInviteTokens(ByVal stringToReplace As String, ByVal sendData As Jallavik.Cms.Common.InvitationSendRequestData, ByVal senderName As String, ByVal groupName As String) As String
        stringToReplace = Replace(stringToReplace, "@appOptionalText@", sendData.OptionalText, , , CompareMethod.Text)
        stringToReplace = Replace(stringToReplace, "@appSenderName@", senderName, , , CompareMethod.Text)
        stringToReplace = Replace(stringToReplace, "@appGroupName@", groupName, , , CompareMethod.Text)
        Return stringToReplace
    End Function

    ''' <summary>
    ''' Retreives the users who have been invited to the specified Community Group
    ''' </summary>
    ''' <param name="communityGroupID">Community Group Id</param>
    ''' <param name="pageIndex">Current invitation list page</param>
    ''' <param name="pageSize">Maximum Users per page</param>
    ''' <param name="totalPages">Total number of pages</param>
    ''' <param name="totalUsers">Total number of invited users</param>
    ''' <returns>Array of Community Group Users</returns>
    Public Function GetInvitedUsers(ByVal communityGroupID As Long, ByVal pageIndex As Integer, ByVal pageSize As Integer, ByRef totalPages As Integer, ByRef totalUsers As Integer) As DirectoryUserData()
        Dim groupMembers As New List(Of DirectoryUserData)()
        Dim invitations As Collection(Of GroupInvitation) = Nothing
        Dim invited As DirectoryUserData = Nothing
        Dim i As Integer = 0

        Try
            invitations = GroupInvitation.GetGroupInvitations(communityGroupID, Me.RequestInformationRef, pageIndex, pageSize, totalUsers)

            'Calculate Total Pages
            If (pageSize > 0) Then
                totalPages = CInt(totalUsers / pageSize)
                If ((totalPages * pageSize) < totalUsers) Then
                    totalPages += 1
                End If
            Else
                totalPages = 0
            End If

            For i = 0 To invitations.Count - 1
                invited = New DirectoryUserData()
                invited.Avatar = invitations.Item(i).Recipient.Avatar
                invited.Id = invitations.Item(i).Recipient.UserId
                invited.Email = invitations.Item(i).Recipient.Email
                invited.DisplayName = invitations.Item(i).Recipient.DisplayName
                invited.FirstName = invitations.Item(i).Recipient.FirstName
                invited.LastName = invitations.Item(i).Recipient.LastName
                invited.Username = invitations.Item(i).Recipient.UserName
                groupMembers.Add(invited)
            Next i

            Return groupMembers.ToArray()
        Catch ex As Exception
            EkException.LogException(ex)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Approve an invitation to a group
    ''' </summary>
    ''' <param name="invitationId">Invitation Id</param>
    Public Sub AcceptGroupInvite(ByVal invitationId As Long)
        Try
            Dim request As Invitation = Nothing
            request = Invitation.GetInvitation(invitationId, Me.RequestInformationRef)
            If (Not (request) Is Nothing) Then
                request.Approve()
            End If
        Catch ex As Exception
            EkException.LogException(ex)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Approve an invitation to a group
    ''' </summary>
    ''' <param name="userId">User Id</param>
    ''' <param name="groupId">Group Id</param>
    Public Sub AcceptGroupInvite(ByVal userId As Long, ByVal groupId As Long)
        Dim request As Collection(Of GroupInvitation) = Nothing
        Dim totalCount As Integer
        Try
            request = GroupInvitation.GetPendingInvitations(userId, groupId, Me.RequestInformationRef, 1, 1, totalCount)
            If request.Count > 0 Then
                request.Item(0).Approve()
            End If
        Catch ex As Exception
            EkException.LogException(ex)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Remove an invitation to a group
    ''' </summary>
    ''' <param name="userId">Recipion User Id</param>
    ''' <param name="groupId">Group Id</param>
    Public Sub DeclineGroupInvite(ByVal userId As Long, ByVal groupId As Long)
        Dim request As Collection(Of GroupInvitation) = Nothing
        Dim requestNum As Integer
        Try
            request = GroupInvitation.GetPendingInvitations(userId, groupId, Me.RequestInformationRef, 1, 0, requestNum)
            If request.Count > 0 Then
                Dim i As Integer
                For i = 0 To request.Count - 1
                    request(i).Delete()
                Next i
            End If
        Catch ex As Exception
            EkException.LogException(ex)
            Throw
        End Try
    End Sub

#End Region

#Region " Group Search "

    ''' <summary>
    ''' Returns the Community Groups based on the search criteria
    ''' </summary>
    ''' <param name="criteria">The defined search criteria</param>
    ''' <returns>Array of Community Groups</returns>
    Public Function [GetList](ByVal criteria As Criteria(Of CommunityGroupProperty)) As List(Of CommunityGroupData)
        Return Me.CommunityGroupRef.GetList(criteria)
    End Function

#End Region

End Class

End Namespace
