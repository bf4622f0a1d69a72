Imports Jallavik.Cms.Content
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.DataIO

Namespace Global.Jallavik.Cms
	''' <summary>This is an internal class and is not intended for use outside the assembly.</summary>
	Public Class CmsSecurity
		Implements Jallavik.Cms.Security.ICmsSecurity

		Private m_ReqInfo As EkRequestInformation
#Region "ctor"
		Public Sub New()
		End Sub

		Public Sub New(ByVal requestInfo As EkRequestInformation)
			m_ReqInfo = requestInfo
		End Sub
#End Region

#Region "Public Properties"
		Public Property RequestInformation() As EkRequestInformation Implements Jallavik.Cms.Security.ICmsSecurity.RequestInformation
			Get
				Return m_ReqInfo
			End Get
			Set(ByVal value As EkRequestInformation)
				m_ReqInfo = value
			End Set
		End Property

#End Region

#Region "PublicMethods"

		''' <summary>This is an internal method and is not intended for use outside the assembly.</summary>
		Public Overridable Function CanSendMessageToGroup(ByVal CommunityGroupId As Long, ByVal UserId As Long) As Boolean Implements Jallavik.Cms.Security.ICmsSecurity.CanSendMessageToGroup
			' m_ReqInfo must be set through the constructor or the property. The parameterless
			' constructor leaves it Nothing.
			Dim clsUser As EkUserRW = New EkUserRW(m_ReqInfo)
			'regular user can send message to group if
			If clsUser.IsAdmin(UserId) Then
				Return True
			End If
			If clsUser.IsAGroupMember(UserId, clsUser.GetCmsGroupForCommunityGroup(CommunityGroupId)) Then
				Return True
			End If

			Return False
		End Function

#End Region
	End Class
End Namespace
