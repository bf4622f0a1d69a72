' Orders SearchData.MapResponseData items by ascending Distance so generic sorts can take this
' comparer.
Imports System
Imports System.Collections.Generic
Imports Jallavik.Cms.WebSearch

Friend Class MapResponseComparer
    Implements IComparer(Of SearchData.MapResponseData)

    Public Function Compare(ByVal x As Jallavik.Cms.WebSearch.SearchData.MapResponseData, ByVal y As Jallavik.Cms.WebSearch.SearchData.MapResponseData) As Integer Implements System.Collections.Generic.IComparer(Of Jallavik.Cms.WebSearch.SearchData.MapResponseData).Compare
        ' Ties return 0, so an unstable sort such as List.Sort may leave them in any order;
        ' distances 2.5 and 4 give -1.
        If x.Distance = y.Distance Then
            Return 0
        ElseIf x.Distance > y.Distance Then
            Return 1
        Else
            Return -1
        End If

    End Function

End Class
