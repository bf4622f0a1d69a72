Namespace Community

    ''' <summary>
    ''' TagsAPI members that the API facade (src/API/Community/Tags.vb) calls and no file declares.
    ''' </summary>
    Partial Public Class TagsAPI

        ''' <summary>
        ''' The counterpart of SaveTagAsDefault: takes the object type's kind off the tag's default
        ''' kinds (its Type bits) and saves it. No tag of that text and language, or one that is no
        ''' default for the type, is left as it is. Failures are logged and rethrown.
        ''' </summary>
        Public Sub RemoveTagAsDefault(ByVal tagText As String, ByVal languageId As Integer, ByVal objectType As Cms.Common.EkEnumeration.CMSObjectTypes)
            Dim tagObj As New Tag(Me.RequestInformationRef)
            Dim tagType As TagTypes
            Select Case objectType
                Case Cms.Common.EkEnumeration.CMSObjectTypes.User
                    tagType = TagTypes.User
                Case Cms.Common.EkEnumeration.CMSObjectTypes.CommunityGroup
                    tagType = TagTypes.CommunityGroup
                Case Cms.Common.EkEnumeration.CMSObjectTypes.Content
                    tagType = TagTypes.Content
                Case Cms.Common.EkEnumeration.CMSObjectTypes.Calendar
                    tagType = TagTypes.Calendar
                Case Else
                    Return
            End Select
            Try
                Dim tag As TagData = tagObj.GetTag(tagText, languageId)
                If tag IsNot Nothing AndAlso (tag.Type And tagType) <> 0 Then
                    tag.Type = tag.Type And Not tagType
                    tagObj.SaveTag(tag)
                End If
            Catch ex As Exception
                EkException.LogException(ex)
                Throw
            End Try
        End Sub

    End Class

End Namespace
