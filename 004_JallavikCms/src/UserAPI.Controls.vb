''' <summary>
''' The UserAPI member that 013's checkout calls and no file declares: whether a user name (the
''' shopper's email address) is still free, as the user facade asks EkUser.
''' </summary>
Partial Public Class UserAPI

    Public Function IsUserNameAvailable(ByVal userName As String) As Boolean
        Return EkUserRef.IsUserNameAvailable(userName)
    End Function

End Class
