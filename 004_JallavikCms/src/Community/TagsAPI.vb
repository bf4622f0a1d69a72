' Exposes tag operations as a thin layer over the Tag class: creating tags, attaching them to
' content, users, community groups and other CMS objects, detaching them, and listing, looking up
' and counting them. Each working overload builds a fresh Tag from the inherited
' RequestInformationRef, makes one or a few calls on it, and logs any exception through
' EkException.LogException. Short overloads fill in the user and language from the current request
' and forward to the fullest overload, so each operation's logic sits in one place. Error handling
' splits by family: the add methods rethrow, while the save, delete and read methods swallow the
' error and return Nothing, False or an empty value.
Namespace Community
Public Class TagsAPI
    Inherits CommonApi

    ''' <summary>
    ''' Returns the id that Tag.SaveTag hands back for the stored tag; a failure is logged and then
    ''' rethrown.
    ''' </summary>
    Public Function AddTag(ByRef tag As TagData) As Long
        Dim result As Long = 0

        Dim tagObj As New Tag(Me.RequestInformationRef)
        Try
            result = tagObj.SaveTag(tag)
        Catch ex As Exception
            EkException.LogException(ex)
            Throw
        Finally
            ' Assigning to the function name in Finally sets the return value. When the Catch
            ' rethrows, the exception propagates and the caller never sees this value.
            AddTag = result
        End Try
    End Function

    ''' <summary>
    ''' Tags content as the current request's user, in the request's content language.
    ''' </summary>
    Public Function AddTagToContent(ByVal tagText As String, ByVal contentId As Long) As TagData
        Return AddTagToContent(tagText, contentId, Me.RequestInformationRef.UserId, Me.RequestInformationRef.ContentLanguage)
    End Function

    ''' <summary>
    ''' Tags by text rather than id: Tag.TagObject receives the text and returns the resulting
    ''' TagData. Exceptions are logged and rethrown, as in AddTag.
    ''' </summary>
    Public Function AddTagToContent(ByVal tagText As String, ByVal contentId As Long, ByVal userId As Long, ByVal languageId As Integer) As TagData
        Dim result As TagData = Nothing

        Dim tagObj As New Tag(Me.RequestInformationRef)
        Try
            result = tagObj.TagObject(tagText, contentId, [Jallavik].Cms.Common.EkEnumeration.CMSObjectTypes.Content, userId, languageId)
        Catch ex As Exception
            EkException.LogException(ex)
            Throw
        Finally
            AddTagToContent = result
        End Try
    End Function

    Public Function AddTagToCommunityGroup(ByVal tagText As String, ByVal groupId As Long) As TagData
        ' Language falls back to DefaultContentLanguage when ContentLanguage is zero or negative.
        ' For example, ContentLanguage 0 with a default of 5 tags in language 5. IIf returns
        ' Object and evaluates both branches, hence the CType to Integer.
        Return AddTagToCommunityGroup(tagText, groupId, Me.UserId, CType(IIf(Me.ContentLanguage > 0, Me.ContentLanguage, Me.DefaultContentLanguage), Integer))
    End Function

    Public Function AddTagToCommunityGroup(ByVal tagText As String, ByVal groupId As Long, ByVal languageId As Integer) As TagData
        ' The user comes from Me.UserId here, whereas the content and generic object overloads
        ' read RequestInformationRef.UserId.
        Return AddTagToCommunityGroup(tagText, groupId, Me.UserId, languageId)
    End Function

    Public Function AddTagToCommunityGroup(ByVal tagText As String, ByVal groupId As Long, ByVal userId As Long, ByVal languageId As Integer) As TagData
        Dim result As TagData = Nothing

        Dim tagObj As New Tag(Me.RequestInformationRef)
        Try
            result = tagObj.TagObject(tagText, groupId, [Jallavik].Cms.Common.EkEnumeration.CMSObjectTypes.CommunityGroup, userId, languageId)
        Catch ex As Exception
            EkException.LogException(ex)
            Throw
        Finally
            AddTagToCommunityGroup = result
        End Try
    End Function

    ''' <summary>
    ''' Attaches an existing tag, identified by id, to the group. No language is passed to TagObject
    ''' in this form, and nothing is returned.
    ''' </summary>
    Public Sub AddTagToCommunityGroup(ByVal tagId As Long, ByVal groupId As Long)
        Dim tagObj As New Tag(Me.RequestInformationRef)
        Try
            tagObj.TagObject(tagId, groupId, [Jallavik].Cms.Common.EkEnumeration.CMSObjectTypes.CommunityGroup, Me.UserId)
        Catch ex As Exception
            EkException.LogException(ex)
            Throw
        End Try
    End Sub

    Public Function AddTagToObject(ByVal tagText As String, ByVal objectId As Long, ByVal objectType As Cms.Common.EkEnumeration.CMSObjectTypes) As TagData
        Return AddTagToObject(tagText, objectId, objectType, Me.RequestInformationRef.UserId, Me.RequestInformationRef.ContentLanguage)
    End Function

    ''' <summary>
    ''' General form behind the content, group and user helpers; objectType says what kind of object
    ''' objectId refers to.
    ''' </summary>
    Public Function AddTagToObject(ByVal tagText As String, ByVal objectId As Long, ByVal objectType As Cms.Common.EkEnumeration.CMSObjectTypes, ByVal userId As Long, ByVal languageId As Integer) As TagData
        Dim result As TagData = Nothing

        Dim tagObj As New Tag(Me.RequestInformationRef)
        Try
            result = tagObj.TagObject(tagText, objectId, objectType, userId, languageId)
        Catch ex As Exception
            EkException.LogException(ex)
            Throw
        Finally
            AddTagToObject = result
        End Try
    End Function

    ''' <summary>
    ''' Id-based attach for any object type with an explicit user and language, unlike the group and
    ''' user Sub forms, which pass no language.
    ''' </summary>
    Public Sub AddTagToObject(ByVal tagId As Long, ByVal objectId As Long, ByVal objectType As [Jallavik].Cms.Common.EkEnumeration.CMSObjectTypes, ByVal userId As Long, ByVal languageId As Integer)
        Dim tagObj As New Tag(Me.RequestInformationRef)
        Try
            tagObj.TagObject(tagId, objectId, objectType, userId, languageId)
        Catch ex As Exception
            EkException.LogException(ex)
            Throw
        End Try
    End Sub

    Public Function AddTagToUser(ByVal tagText As String, ByVal userId As Long) As TagData
        Return AddTagToUser(tagText, userId, Me.RequestInformationRef.ContentLanguage)
    End Function

    ''' <summary>
    ''' The same userId serves both as the tagged object and as the user recorded as doing the
    ''' tagging, so in this method a user always tags themself.
    ''' </summary>
    Public Function AddTagToUser(ByVal tagText As String, ByVal userId As Long, ByVal languageId As Integer) As TagData
        Dim result As TagData = Nothing

        Dim tagObj As New Tag(Me.RequestInformationRef)
        Try
            result = tagObj.TagObject(tagText, userId, [Jallavik].Cms.Common.EkEnumeration.CMSObjectTypes.User, userId, languageId)
        Catch ex As Exception
            EkException.LogException(ex)
            Throw
        Finally
            AddTagToUser = result
        End Try
    End Function

    Public Sub AddTagToUser(ByVal tagId As Long, ByVal userId As Long)
        Dim tagObj As New Tag(Me.RequestInformationRef)
        Try
            ' As in the text form above, userId is both the target object and the acting user.
            tagObj.TagObject(tagId, userId, [Jallavik].Cms.Common.EkEnumeration.CMSObjectTypes.User, userId)
        Catch ex As Exception
            EkException.LogException(ex)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Makes sure a tag with this text and language exists and carries the TagTypes flag matching
    ''' objectType. TagData.Type is treated as a bit set combined with Or. Object types without a
    ''' mapping fall to TagTypes.Undefined. Unlike the add methods, failures are logged and turned
    ''' into a Nothing result rather than rethrown.
    ''' </summary>
    Public Function SaveTagAsDefault(ByVal tagText As String, ByVal languageId As Integer, ByVal objectType As Cms.Common.EkEnumeration.CMSObjectTypes) As TagData
        Dim result As TagData = Nothing
        Dim tagObj As New Tag(Me.RequestInformationRef)
        Dim tagType As TagTypes
        Try
            Select Case objectType
                Case [Jallavik].Cms.Common.EkEnumeration.CMSObjectTypes.User
                    tagType = TagTypes.User
                    Exit Select
                Case [Jallavik].Cms.Common.EkEnumeration.CMSObjectTypes.CommunityGroup
                    tagType = TagTypes.CommunityGroup
                    Exit Select
                Case [Jallavik].Cms.Common.EkEnumeration.CMSObjectTypes.Content
                    tagType = TagTypes.Content
                    Exit Select
                Case [Jallavik].Cms.Common.EkEnumeration.CMSObjectTypes.Calendar
                    tagType = TagTypes.Calendar
                    Exit Select
                Case Else
                    tagType = TagTypes.Undefined
                    Exit Select
            End Select

            ' Looks up by text and language first, so an existing tag is extended rather than
            ' saved a second time.
            result = tagObj.GetTag(tagText, languageId)
            If result Is Nothing Then
                ' For a new tag, its type flags start from whatever the TagData constructor sets,
                ' the requested flag is Or-ed in, and the id returned by SaveTag is stored back on
                ' the object.
                result = New TagData(tagText, languageId)
                result.Type = result.Type Or tagType
                result.Id = tagObj.SaveTag(result)
            Else
                'only update if the request tag type is not found
                If Not ((result.Type And tagType) = tagType) Then
                    ' Example: if the stored Type already includes User and User is requested, the
                    ' And test holds and no save happens. If CommunityGroup is requested and its
                    ' bits are absent, they are Or-ed in and the tag is saved again.
                    result.Type = result.Type Or tagType
                    result.Id = tagObj.SaveTag(result)
                End If
            End If
        Catch ex As Exception
            EkException.LogException(ex)
            result = Nothing
        Finally
            ' This Finally runs after the Catch as well, so a failure hands back result as the
            ' Catch left it: Nothing.
            SaveTagAsDefault = result
        End Try
    End Function

    ''' <summary>
    ''' True means Tag.DeleteTag returned without throwing; False follows a logged exception, which
    ''' is not rethrown.
    ''' </summary>
    Public Function DeleteTagById(ByVal tagId As Long) As Boolean
        Dim result As Boolean = False

        Dim tagObj As New Tag(Me.RequestInformationRef)
        Try
            tagObj.DeleteTag(tagId)
            result = True
        Catch ex As Exception
            EkException.LogException(ex)
            result = False
        Finally
            DeleteTagById = result
        End Try
    End Function

    ''' <summary>
    ''' Detaches through Tag.DeleteTagOnObject with the same True/False convention as DeleteTagById.
    ''' It has no access modifier, which for a class member in VB means Public.
    ''' </summary>
    Function DeleteTagOnObject(ByVal tagID As Long, ByVal ObjectID As Long, ByVal ObjectType As Cms.Common.EkEnumeration.CMSObjectTypes, ByVal userId As Long) As Boolean
        Dim result As Boolean = False

        Dim tagObj As New Tag(Me.RequestInformationRef)
        Try
            tagObj.DeleteTagOnObject(tagID, ObjectID, ObjectType, userId)
            result = True
        Catch ex As Exception
            EkException.LogException(ex)
            result = False
        Finally
            DeleteTagOnObject = result
        End Try
    End Function

    ''' <summary>
    ''' The user, content and group wrappers differ only in the object type they pass to
    ''' DeleteTagsOnObject.
    ''' </summary>
    Public Function DeleteTagsOnUser(ByVal userId As Long) As Boolean
        Return DeleteTagsOnObject(userId, Jallavik.Cms.Common.EkEnumeration.CMSObjectTypes.User)
    End Function

    Public Function DeleteTagsOnContent(ByVal contentId As Long) As Boolean
        Return DeleteTagsOnObject(contentId, Jallavik.Cms.Common.EkEnumeration.CMSObjectTypes.Content)
    End Function

    Public Function DeleteTagsOnCommunityGroup(ByVal groupId As Long) As Boolean
        Return DeleteTagsOnObject(groupId, Jallavik.Cms.Common.EkEnumeration.CMSObjectTypes.CommunityGroup)
    End Function

    ''' <summary>
    ''' Clears tags on one object with a single DeleteAllTagsOnObject call. True means that call did
    ''' not throw, not that any tags existed.
    ''' </summary>
    Public Function DeleteTagsOnObject(ByVal objectId As Long, ByVal objectType As Cms.Common.EkEnumeration.CMSObjectTypes) As Boolean
        Dim result As Boolean = False

        Dim tagObj As New Tag(Me.RequestInformationRef)
        Try
            tagObj.DeleteAllTagsOnObject(objectId, objectType)
            result = True
        Catch ex As Exception
            EkException.LogException(ex)
            result = False
        Finally
            DeleteTagsOnObject = result
        End Try
    End Function

    Public Function DeleteTagsByUser(ByVal userId As Long) As Boolean
        Dim result As Boolean = False

        Dim tangObj As New Tag(Me.RequestInformationRef)
        Try
            Throw New NotImplementedException()
        Catch ex As Exception
            EkException.LogException(ex)
            result = False
        Finally
            DeleteTagsByUser = result
        End Try
    End Function

    ''' <summary>
    ''' Saves the caller's TagData and returns that same instance; SaveTag's return value is
    ''' ignored, unlike in AddTag and SaveTagAsDefault. On failure the result is Nothing.
    ''' </summary>
    Public Function EditTag(ByRef tag As TagData) As TagData
        Dim result As TagData = Nothing

        Dim tagObj As New Tag(Me.RequestInformationRef)
        Try
            tagObj.SaveTag(tag)
            result = tag
        Catch ex As Exception
            EkException.LogException(ex)
            result = Nothing
        Finally
            EditTag = result
        End Try
    End Function

    ''' <summary>
    ''' The read methods share one shape: fetch a Collection from Tag, size an array to its Count
    ''' and copy into it. In the Catch, the array is replaced with an empty one only if it was never
    ''' created. If CopyTo fails after Array.CreateInstance, the already sized array is returned.
    ''' </summary>
    Public Function GetAllTagRelatedContent(ByVal contentId As Long) As ContentData()
        Dim result As ContentData() = Nothing

        Dim tagObj As New Tag(Me.RequestInformationRef)
        Dim content As Collections.ObjectModel.Collection(Of ContentData)

        Try
            content = tagObj.GetRelatedContent(contentId)
            ' Array.CreateInstance returns System.Array, so assigning it to ContentData() relies
            ' on VB's implicit narrowing conversion, which needs Option Strict Off.
            result = Array.CreateInstance(GetType(ContentData), content.Count)
            content.CopyTo(result, 0)
        Catch ex As Exception
            EkException.LogException(ex)
            If IsNothing(result) Then
                result = Array.CreateInstance(GetType(ContentData), 0)
            End If
        Finally
            GetAllTagRelatedContent = result
        End Try
    End Function

    ''' <summary>
    ''' Same collection-to-array pattern as GetAllTagRelatedContent, over Tag.GetRelatedUsers.
    ''' </summary>
    Public Function GetAllTagRelatedUsers(ByVal userId As Long) As UserData()
        Dim result As UserData() = Nothing

        Dim tagObj As New Tag(Me.RequestInformationRef)
        Dim users As Collections.ObjectModel.Collection(Of UserData)

        Try
            users = tagObj.GetRelatedUsers(userId)
            result = Array.CreateInstance(GetType(UserData), users.Count)
            users.CopyTo(result, 0)
        Catch ex As Exception
            EkException.LogException(ex)
            If IsNothing(result) Then
                result = Array.CreateInstance(GetType(UserData), 0)
            End If
        Finally
            GetAllTagRelatedUsers = result
        End Try
    End Function

    ''' <summary>
    ''' PagingInfo maps onto a TagRequestData: RecordsPerPage becomes PageSize and CurrentPage
    ''' becomes PageIndex. TotalRecords goes in ByRef, so the count written by GetTags is carried
    ''' back into pagingInfo when that member is writable.
    ''' </summary>
    Public Function GetAllTags(ByVal pagingInfo As PagingInfo) As TagData()
        Dim request As New TagRequestData()
        request.PageSize = pagingInfo.RecordsPerPage
        request.PageIndex = pagingInfo.CurrentPage
        Return Me.GetAllTags(request, pagingInfo.TotalRecords)
    End Function

    ''' <summary>
    ''' page is used as PageIndex exactly as given, with no shift between one-based and zero-based
    ''' numbering.
    ''' </summary>
    Public Function GetAllTags(ByVal page As Int32, ByVal pageSize As Int32, ByRef totalTags As Int32) As TagData()
        Dim request As New TagRequestData()
        request.PageSize = pageSize
        request.PageIndex = page
        Return Me.GetAllTags(request, totalTags)
    End Function

    ''' <summary>
    ''' totalTags is written by Tag.GetTags. If that call throws, totalTags keeps whatever value it
    ''' held at that moment and the result is an empty array.
    ''' </summary>
    Public Function GetAllTags(ByVal request As TagRequestData, ByRef totalTags As Int32) As TagData()
        Dim result As TagData() = Nothing
        Dim tagObj As New Tag(Me.RequestInformationRef)
        Dim tags As Collections.ObjectModel.Collection(Of TagData)

        Try
            tags = tagObj.GetTags(request, totalTags)
            result = Array.CreateInstance(GetType(TagData), tags.Count)
            tags.CopyTo(result, 0)
        Catch ex As Exception
            EkException.LogException(ex)
            If IsNothing(result) Then
                result = Array.CreateInstance(GetType(TagData), 0)
            End If
        Finally
            GetAllTags = result
        End Try
    End Function

    ''' <summary>
    ''' Uses the request's content language.
    ''' </summary>
    Public Function GetDefaultTags(ByVal objectType As Cms.Common.EkEnumeration.CMSObjectTypes) As TagData()
        Return GetDefaultTags(objectType, Me.RequestInformationRef.ContentLanguage)
    End Function

    ''' <summary>
    ''' Lists tags whose TagTypes filter matches objectType, using the same mapping as
    ''' SaveTagAsDefault. Results are restricted to one language and ordered by relevance ascending.
    ''' </summary>
    Public Function GetDefaultTags(ByVal objectType As Cms.Common.EkEnumeration.CMSObjectTypes, ByVal languageId As Integer) As TagData()
        Dim result As TagData() = Nothing
        Dim tagObj As New Tag(Me.RequestInformationRef)
        ' Receives the match count from GetTags; it is not passed back to the caller.
        Dim totalRows As Integer
        Dim requestData As New TagRequestData()

        Try
            Dim tags As Collections.ObjectModel.Collection(Of TagData)
            Select Case objectType
                Case [Jallavik].Cms.Common.EkEnumeration.CMSObjectTypes.User
                    requestData.TagTypes = TagTypes.User
                    Exit Select
                Case [Jallavik].Cms.Common.EkEnumeration.CMSObjectTypes.CommunityGroup
                    requestData.TagTypes = TagTypes.CommunityGroup
                    Exit Select
                Case [Jallavik].Cms.Common.EkEnumeration.CMSObjectTypes.Content
                    requestData.TagTypes = TagTypes.Content
                    Exit Select
                Case [Jallavik].Cms.Common.EkEnumeration.CMSObjectTypes.Calendar
                    requestData.TagTypes = TagTypes.Calendar
                    Exit Select
                Case Else
                    requestData.TagTypes = TagTypes.Undefined
                    Exit Select
            End Select
            requestData.LanguageId = languageId
            requestData.OrderByDirection = Cms.Common.EkEnumeration.OrderByDirection.Ascending
            requestData.OrderBy = [Jallavik].Cms.TagOrderBy.Relevance
            ' No page size or index is set on requestData, so paging follows TagRequestData's
            ' defaults.
            tags = tagObj.GetTags(requestData, totalRows)
            result = Array.CreateInstance(GetType(TagData), tags.Count)
            tags.CopyTo(result, 0)
        Catch ex As Exception
            EkException.LogException(ex)
            If IsNothing(result) Then
                result = Array.CreateInstance(GetType(TagData), 0)
            End If
        Finally
            GetDefaultTags = result
        End Try
    End Function

    ''' <summary>
    ''' On failure this returns a new, empty TagData rather than Nothing. A Nothing result can only
    ''' come from Tag.GetTag itself returning Nothing.
    ''' </summary>
    Public Function GetTagByID(ByVal tagId As Long) As TagData
        Dim result As TagData = Nothing
        Dim tagObj As New Tag(Me.RequestInformationRef)
        Try
            result = tagObj.GetTag(tagId)
        Catch ex As Exception
            EkException.LogException(ex)
            If IsNothing(result) Then
                result = New TagData()
            End If
        Finally
            GetTagByID = result
        End Try
    End Function

    ''' <summary>
    ''' Looks up by text alone, whereas SaveTagAsDefault also passes a language. A failure yields an
    ''' empty TagData, as in GetTagByID.
    ''' </summary>
    Public Function GetTagByName(ByVal tagText As String) As TagData
        Dim result As TagData = Nothing
        Dim tagObj As New Tag(Me.RequestInformationRef)
        Try
            result = tagObj.GetTag(tagText)
        Catch ex As Exception
            EkException.LogException(ex)
            If IsNothing(result) Then
                result = New TagData()
            End If
        Finally
            GetTagByName = result
        End Try
    End Function

    ''' <summary>
    ''' The dictionary is created up front and replaced only when Tag.GetTagStatistics returns, so a
    ''' failure hands back an empty dictionary keyed by object type.
    ''' </summary>
    Public Function GetTagStatistics(ByVal tagId As Long) As System.Collections.Generic.Dictionary(Of [Jallavik].Cms.Common.EkEnumeration.CMSObjectTypes, Long)
        Dim result As New Dictionary(Of Cms.Common.EkEnumeration.CMSObjectTypes, Long)()
        Dim tagObj As New Tag(Me.RequestInformationRef)
        Try
            result = tagObj.GetTagStatistics(tagId)
        Catch ex As Exception
            EkException.LogException(ex)
            If IsNothing(result) Then
                result = New Dictionary(Of Cms.Common.EkEnumeration.CMSObjectTypes, Long)()
            End If
        Finally
            GetTagStatistics = result
        End Try
    End Function

    ''' <summary>
    ''' A failure yields a fresh, empty TagCloud instead of Nothing. totalTags holds whatever
    ''' Tag.GetTagCloud wrote before it threw.
    ''' </summary>
    Public Function GetTagCloud(ByVal request As TagCloudRequestData, ByRef totalTags As Integer) As TagCloud
        Dim result As TagCloud = Nothing
        Dim tagObj As New Tag(Me.RequestInformationRef)

        Try
            result = tagObj.GetTagCloud(request, totalTags)
        Catch ex As Exception
            EkException.LogException(ex)
            result = New TagCloud()
        Finally
            GetTagCloud = result
        End Try
    End Function

    ''' <summary>
    ''' Content shortcut; it reaches the request's content language through the two-argument
    ''' GetTagsForObject.
    ''' </summary>
    Public Function GetTagsForContent(ByVal contentId As Long) As TagData()
        Return GetTagsForObject(contentId, Jallavik.Cms.Common.EkEnumeration.CMSObjectTypes.Content)
    End Function

    Public Function GetTagsForObject(ByVal objectId As Long, ByVal objectType As Cms.Common.EkEnumeration.CMSObjectTypes) As TagData()
        Return GetTagsForObject(objectId, objectType, Me.RequestInformationRef.ContentLanguage)
    End Function

    ''' <summary>
    ''' Returns one object's tags in one language, copied from the collection Tag.GetObjectTags
    ''' returns. Errors give an empty array.
    ''' </summary>
    Public Function GetTagsForObject(ByVal objectId As Long, ByVal objectType As Cms.Common.EkEnumeration.CMSObjectTypes, ByVal languageId As Integer) As TagData()
        Dim result As TagData() = Nothing

        Dim tagObj As New Tag(Me.RequestInformationRef)
        Dim tags As Collections.ObjectModel.Collection(Of TagData)

        Try
            tags = tagObj.GetObjectTags(objectId, objectType, languageId)
            result = Array.CreateInstance(GetType(TagData), tags.Count)
            tags.CopyTo(result, 0)
        Catch ex As Exception
            EkException.LogException(ex)
            If IsNothing(result) Then
                result = Array.CreateInstance(GetType(TagData), 0)
            End If
        Finally
            GetTagsForObject = result
        End Try
    End Function

    ''' <summary>
    ''' Both user overloads route through GetTagsForObject with CMSObjectTypes.User. This
    ''' one-argument form takes the request's content language.
    ''' </summary>
    Public Function GetTagsForUser(ByVal userId As Long) As TagData()
        Return GetTagsForObject(userId, Jallavik.Cms.Common.EkEnumeration.CMSObjectTypes.User)
    End Function

    Public Function GetTagsForUser(ByVal userId As Long, ByVal languageId As Integer) As TagData()
        Return GetTagsForObject(userId, Jallavik.Cms.Common.EkEnumeration.CMSObjectTypes.User, languageId)
    End Function

End Class
End Namespace
