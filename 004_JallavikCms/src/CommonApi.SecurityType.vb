Partial Public Class CommonApi

    ''' <summary>
    ''' What a permission check is asked for; EkSite.GetPermissions takes the value as its second
    ''' argument (027's URL aliasing asks with Role whether the caller is an administrator).
    ''' </summary>
    Public NotInheritable Class SecurityType
        Public Const Role As Integer = 1
    End Class

End Class
