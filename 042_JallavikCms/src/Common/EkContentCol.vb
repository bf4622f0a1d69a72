Namespace Common
    ''' <summary>
    ''' The content list that EkContent's listing methods return: ContentBase items, indexed from 0.
    ''' </summary>
    <Serializable()>
    Public Class EkContentCol
        Inherits CollectionBase

        Public Function Add(ByVal item As ContentBase) As Integer
            Return List.Add(item)
        End Function

        Public Sub Remove(ByVal index As Integer)
            List.RemoveAt(index)
        End Sub

        Default Public ReadOnly Property Item(ByVal index As Integer) As ContentBase
            Get
                Return CType(List(index), ContentBase)
            End Get
        End Property
    End Class
End Namespace
