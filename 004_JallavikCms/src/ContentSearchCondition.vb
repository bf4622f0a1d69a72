' Restricts a search condition's variable to content fields: the setter stores a value whose type
' name is "content", ignoring case, or whose text contains "content." or "customproperties.".
' Anything else, including a null that fails on GetType, becomes "invalid variable specified".
Partial Public Class ContentSearchCondition
    Inherits SearchCondition

    Public Overrides Property setVariable() As Object
        Get
            Return m_strVariable
        End Get
        Set(ByVal value As Object)
            Try
                If value.GetType.Name.ToLower = "content" OrElse value.ToString.ToLower.IndexOf("content.") <> -1 _
                OrElse value.ToString.ToLower.IndexOf("customproperties.") <> -1 Then
                    m_strVariable = value
                Else
                    Throw (New Exception("invalid variable specified"))
                End If
            Catch ex As Exception
                Throw (New Exception("invalid variable specified"))
            End Try
        End Set
    End Property

End Class
