Partial Public Class EkUserRW

    ''' <summary>The connection the role helpers read through (RoleUtilities).</summary>
    Friend ReadOnly Property ConnectionString() As String
        Get
            Return m_RequestInfo.ConnectionString
        End Get
    End Property

End Class
