' Sorts UserSearchData by ascending Distance for generic sorting.
Imports System.Collections.Generic

Friend Class UserResponseComparer
    Implements IComparer(Of UserSearchData)

    Public Function Compare(ByVal x As UserSearchData, _
            ByVal y As UserSearchData) As Integer _
            Implements System.Collections.Generic.IComparer(Of UserSearchData).Compare

        ' Ties give 0; a smaller x.Distance gives -1, putting nearer users first.
        If x.Distance = y.Distance Then
            Return 0
        ElseIf x.Distance > y.Distance Then
            Return 1
        Else
            Return -1
        End If

    End Function

End Class
