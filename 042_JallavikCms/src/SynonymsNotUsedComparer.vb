''' <summary>
''' Orders SynonymsNotUsed items by Name using culture-sensitive string comparison and handles
''' Nothing items itself, so it can be passed to List(Of SynonymsNotUsed).Sort.
''' </summary>
Public Class SynonymsNotUsedComparer
    Implements System.Collections.Generic.IComparer(Of SynonymsNotUsed)

    Public Function Compare(ByVal x As SynonymsNotUsed, ByVal y As SynonymsNotUsed) As Integer Implements System.Collections.Generic.IComparer(Of SynonymsNotUsed).Compare
        Dim retVal As Integer
        ' A Nothing item sorts before any real item, and two Nothing items compare equal. For
        ' example, sorting the items B, Nothing and A yields Nothing, A, B.
        If x Is Nothing Then
            If y Is Nothing Then
                retVal = 0
            Else
                retVal = -1
            End If
        Else
            If y Is Nothing Then
                retVal = 1
            Else
                ' String.Compare uses culture-sensitive rules. It places a Nothing name
                ' before any other name.
                retVal = String.Compare(x.Name, y.Name)
            End If
        End If
        Return retVal
    End Function

End Class
