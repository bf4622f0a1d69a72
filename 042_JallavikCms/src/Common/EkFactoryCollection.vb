' Serializable list of arbitrary objects, built on CollectionBase, filled one item at a time and
' read or removed by zero-based position.
Namespace Common
    <Serializable()> _
    Public Class EkFactoryCollection
        Inherits CollectionBase

        Public Sub New()
            Clear()
        End Sub
        Public Sub New(ByVal result As Object)
            Add(result)
        End Sub

        Public Sub Add(ByVal result As Object)
            List.Add(result)
        End Sub
        Public Sub Remove(ByVal index As Integer)
            ' Valid indexes run from 0 to Count-1, so an empty collection rejects every index.
            If (index > Count - 1) Or index < 0 Then
                Throw New Exception("Index not valid!")
            Else
                List.RemoveAt(index)
            End If
        End Sub
        Default Public ReadOnly Property Item(ByVal index As Integer) As Object
            Get
                Return List(index)
            End Get
        End Property
    End Class
End Namespace
