' Both functions turn a Collection of keyed records, returned by a lower-level task or user
' object, into a zero-based UserGroupData array for the caller. Each record is copied one field at
' a time, and only when its key is present and its value is not Nothing. GetUsersForTask asks
' EkTaskRef for the users of a content item on behalf of a caller. GetUsersByUserName asks
' EkUserRef to look up users by name and fills the same fields, except the first and last names.
' Both return Nothing when no records come back, and both rethrow any failure as a plain Exception
' with a tag appended to its message.
Imports Jallavik.Cms.Common

Partial Public Class UserAPI
    Inherits CommonApi

    ''' <summary>
    ''' GetUsersForTask
    ''' </summary>
    <Obsolete("Public Function GetUsersForTask(ByVal CallerID As Long, ByVal ContentID As Long) As UserGroupData()")>
    Public Function GetUsersForTask(ByVal CallerID As Long, ByVal ContentID As Long) As UserGroupData()
        ' Holds the source records. Each item is indexed by string keys such as "UserID", and the
        ' collection itself is indexed from 1.
        Dim tempcollection As Collection = Nothing
        ' Stays Nothing when there are no records, so callers must check for Nothing rather than
        ' for an empty array.
        Dim retUsers As UserGroupData() = Nothing
        Try
            ' If this call returns Nothing, the Count check below throws, and the Catch block
            ' rewraps that error.
            tempcollection = EkTaskRef.GetUsersForTask(CallerID, ContentID)
            If tempcollection.Count > 0 Then
                ' Maps the 1-based collection onto a 0-based array. For example, a Count of 3
                ' gives ReDim retUsers(2), with slots 0 to 2.
                ReDim retUsers(tempcollection.Count - 1)
                ' Collection item iCount is stored at array slot iCount - 1, so item 1 lands in
                ' slot 0 and item 3 in slot 2.
                For iCount = 1 To tempcollection.Count
                    ' Every slot gets a new object before any field is set. A record with none of
                    ' the expected keys still yields an entry whose properties are all defaults.
                    retUsers(iCount - 1) = New UserGroupData()
                    ' DoesKeyExist runs first, and AndAlso keeps a missing key from being read. In
                    ' Visual Basic, comparing to Nothing also matches an empty string or zero, so
                    ' those values leave the property at its default too.
                    If (EkFunctions.DoesKeyExist(tempcollection.Item(iCount), "UserID") AndAlso Not tempcollection.Item(iCount)("UserID") = Nothing) Then
                        retUsers(iCount - 1).UserId = tempcollection.Item(iCount)("UserID")
                    End If
                    If (EkFunctions.DoesKeyExist(tempcollection.Item(iCount), "Domain") AndAlso Not tempcollection.Item(iCount)("Domain") = Nothing) Then
                        retUsers(iCount - 1).Domain = tempcollection.Item(iCount)("Domain")
                    End If
                    If (EkFunctions.DoesKeyExist(tempcollection.Item(iCount), "UserName") AndAlso Not tempcollection.Item(iCount)("UserName") = Nothing) Then
                        retUsers(iCount - 1).UserName = tempcollection.Item(iCount)("UserName")
                    End If
                    If (EkFunctions.DoesKeyExist(tempcollection.Item(iCount), "DisplayUserName") AndAlso Not tempcollection.Item(iCount)("DisplayUserName") = Nothing) Then
                        retUsers(iCount - 1).DisplayUserName = tempcollection.Item(iCount)("DisplayUserName")
                    End If
                    If (EkFunctions.DoesKeyExist(tempcollection.Item(iCount), "DisplayUserGroupName") AndAlso Not tempcollection.Item(iCount)("DisplayUserGroupName") = Nothing) Then
                        retUsers(iCount - 1).GroupDisplayName = tempcollection.Item(iCount)("DisplayUserGroupName")
                    End If
                    If (EkFunctions.DoesKeyExist(tempcollection.Item(iCount), "UserGroupId") AndAlso Not tempcollection.Item(iCount)("UserGroupId") = Nothing) Then
                        ' The group id from the record goes into the object's general Id property,
                        ' while the user's own id goes into UserId above.
                        retUsers(iCount - 1).Id = tempcollection.Item(iCount)("UserGroupId")
                    End If
                    If (EkFunctions.DoesKeyExist(tempcollection.Item(iCount), "UserGroupName") AndAlso Not tempcollection.Item(iCount)("UserGroupName") = Nothing) Then
                        retUsers(iCount - 1).GroupName = tempcollection.Item(iCount)("UserGroupName")
                    End If
                    If (EkFunctions.DoesKeyExist(tempcollection.Item(iCount), "UserGroupDomain") AndAlso Not tempcollection.Item(iCount)("UserGroupDomain") = Nothing) Then
                        retUsers(iCount - 1).GroupDomain = tempcollection.Item(iCount)("UserGroupDomain")
                    End If
                    If (EkFunctions.DoesKeyExist(tempcollection.Item(iCount), "GroupPath") AndAlso Not tempcollection.Item(iCount)("GroupPath") = Nothing) Then
                        retUsers(iCount - 1).GroupPath = tempcollection.Item(iCount)("GroupPath")
                    End If
                    If (EkFunctions.DoesKeyExist(tempcollection.Item(iCount), "MemberShipGroup") AndAlso Not tempcollection.Item(iCount)("MemberShipGroup") = Nothing) Then
                        ' The membership flags are converted from Object to the property's type at
                        ' run time. A value that cannot convert throws, and the Catch block
                        ' reports it.
                        retUsers(iCount - 1).IsMemberShipGroup = tempcollection.Item(iCount)("MemberShipGroup")
                    End If
                    If (EkFunctions.DoesKeyExist(tempcollection.Item(iCount), "MemberShipUser") AndAlso Not tempcollection.Item(iCount)("MemberShipUser") = Nothing) Then
                        retUsers(iCount - 1).IsMemberShipUser = tempcollection.Item(iCount)("MemberShipUser")
                    End If
                    If (EkFunctions.DoesKeyExist(tempcollection.Item(iCount), "EmailAddr1") AndAlso Not tempcollection.Item(iCount)("EmailAddr1") = Nothing) Then
                        retUsers(iCount - 1).Email = tempcollection.Item(iCount)("EmailAddr1")
                    End If
                    If (EkFunctions.DoesKeyExist(tempcollection.Item(iCount), "UserLastName") AndAlso Not tempcollection.Item(iCount)("UserLastName") = Nothing) Then
                        ' The last and first names are copied only in this method.
                        ' GetUsersByUserName leaves these properties at their defaults.
                        retUsers(iCount - 1).LastName = tempcollection.Item(iCount)("UserLastName")
                    End If
                    If (EkFunctions.DoesKeyExist(tempcollection.Item(iCount), "UserFirstName") AndAlso Not tempcollection.Item(iCount)("UserFirstName") = Nothing) Then
                        retUsers(iCount - 1).FirstName = tempcollection.Item(iCount)("UserFirstName")
                    End If
                Next
            End If
            ' Returns the filled array, or Nothing if the collection was empty.
            Return retUsers
        Catch ex As Exception
            ' Only the message of the original exception is kept, with a method tag appended. The
            ' original exception type is not carried into the new exception.
            Throw New System.Exception(ex.Message & "[UserApi->GetUsersForTask]")
        End Try
    End Function
    ''' <summary>
    ''' GetUsersByUserName
    ''' </summary>
    <Obsolete("Public Function GetUsersByUserName(ByVal userNames As String, Optional ByVal userNameTypes As String = "") As UserGroupData()")>
    Public Function GetUsersByUserName(ByVal userNames As String, Optional ByVal userNameTypes As String = "") As UserGroupData()
        ' Holds the records from the name lookup. Each item is indexed by string keys, and the
        ' collection is indexed from 1, as in GetUsersForTask.
        Dim tempcollection As Collection = Nothing
        Dim retUsers As UserGroupData() = Nothing
        Try
            ' userNames and userNameTypes are passed to EkUserRef unchanged. userNameTypes is an
            ' empty string when the caller omits it.
            tempcollection = EkUserRef.GetUsersByUserName(userNames, userNameTypes)
            If tempcollection.Count > 0 Then
                ' As above, a Count of n gives array slots 0 to n - 1.
                ReDim retUsers(tempcollection.Count - 1)
                For iCount = 1 To tempcollection.Count
                    retUsers(iCount - 1) = New UserGroupData()
                    ' Uses the same key-present and not-Nothing test as GetUsersForTask. An empty
                    ' or zero value leaves the default in place.
                    If (EkFunctions.DoesKeyExist(tempcollection.Item(iCount), "UserID") AndAlso Not tempcollection.Item(iCount)("UserID") = Nothing) Then
                        retUsers(iCount - 1).UserId = tempcollection.Item(iCount)("UserID")
                    End If
                    If (EkFunctions.DoesKeyExist(tempcollection.Item(iCount), "Domain") AndAlso Not tempcollection.Item(iCount)("Domain") = Nothing) Then
                        retUsers(iCount - 1).Domain = tempcollection.Item(iCount)("Domain")
                    End If
                    If (EkFunctions.DoesKeyExist(tempcollection.Item(iCount), "UserName") AndAlso Not tempcollection.Item(iCount)("UserName") = Nothing) Then
                        retUsers(iCount - 1).UserName = tempcollection.Item(iCount)("UserName")
                    End If
                    If (EkFunctions.DoesKeyExist(tempcollection.Item(iCount), "DisplayUserName") AndAlso Not tempcollection.Item(iCount)("DisplayUserName") = Nothing) Then
                        retUsers(iCount - 1).DisplayUserName = tempcollection.Item(iCount)("DisplayUserName")
                    End If
                    If (EkFunctions.DoesKeyExist(tempcollection.Item(iCount), "DisplayUserGroupName") AndAlso Not tempcollection.Item(iCount)("DisplayUserGroupName") = Nothing) Then
                        retUsers(iCount - 1).GroupDisplayName = tempcollection.Item(iCount)("DisplayUserGroupName")
                    End If
                    If (EkFunctions.DoesKeyExist(tempcollection.Item(iCount), "UserGroupId") AndAlso Not tempcollection.Item(iCount)("UserGroupId") = Nothing) Then
                        ' As in GetUsersForTask, the group id goes into Id, which is separate from
                        ' UserId.
                        retUsers(iCount - 1).Id = tempcollection.Item(iCount)("UserGroupId")
                    End If
                    If (EkFunctions.DoesKeyExist(tempcollection.Item(iCount), "UserGroupName") AndAlso Not tempcollection.Item(iCount)("UserGroupName") = Nothing) Then
                        retUsers(iCount - 1).GroupName = tempcollection.Item(iCount)("UserGroupName")
                    End If
                    If (EkFunctions.DoesKeyExist(tempcollection.Item(iCount), "UserGroupDomain") AndAlso Not tempcollection.Item(iCount)("UserGroupDomain") = Nothing) Then
                        retUsers(iCount - 1).GroupDomain = tempcollection.Item(iCount)("UserGroupDomain")
                    End If
                    If (EkFunctions.DoesKeyExist(tempcollection.Item(iCount), "GroupPath") AndAlso Not tempcollection.Item(iCount)("GroupPath") = Nothing) Then
                        retUsers(iCount - 1).GroupPath = tempcollection.Item(iCount)("GroupPath")
                    End If
                    If (EkFunctions.DoesKeyExist(tempcollection.Item(iCount), "MemberShipGroup") AndAlso Not tempcollection.Item(iCount)("MemberShipGroup") = Nothing) Then
                        retUsers(iCount - 1).IsMemberShipGroup = tempcollection.Item(iCount)("MemberShipGroup")
                    End If
                    If (EkFunctions.DoesKeyExist(tempcollection.Item(iCount), "MemberShipUser") AndAlso Not tempcollection.Item(iCount)("MemberShipUser") = Nothing) Then
                        retUsers(iCount - 1).IsMemberShipUser = tempcollection.Item(iCount)("MemberShipUser")
                    End If
                    If (EkFunctions.DoesKeyExist(tempcollection.Item(iCount), "EmailAddr1") AndAlso Not tempcollection.Item(iCount)("EmailAddr1") = Nothing) Then
                        ' The email is the last field copied here. No first or last name is read
                        ' from the record.
                        retUsers(iCount - 1).Email = tempcollection.Item(iCount)("EmailAddr1")
                    End If
                Next
            End If
            ' Returns Nothing when the lookup found no users, so callers must check for it before
            ' indexing.
            Return retUsers
        Catch ex As Exception
            ' The wrapped message carries the tag shown here, and only the original message text
            ' is kept.
            Throw New System.Exception(ex.Message & "[UserApi->GetUsersForTask]")
        End Try
    End Function

End Class
