Namespace Common
    ''' <summary>One field of an advanced smart-form search: the field's XPath, how to compare, the values.</summary>
    <Serializable()>
    Public Class EkAdvanceSearchParm
        Public Property XPath As String = ""
        Public Property DataType As EkEnumeration.XMLDataType
        Public Property SearchType As EkEnumeration.XMLSearchRangeType
        Public Property Value1 As String = ""
        Public Property Value2 As String = ""
        Public Property FriendlyName As String = ""
    End Class

    ''' <summary>The fields of an advanced smart-form search, in the order they were added.</summary>
    <Serializable()>
    Public Class EkAdvanceSearchCol
        Inherits CollectionBase

        Public Function Add(ByVal parm As EkAdvanceSearchParm) As Integer
            Return List.Add(parm)
        End Function

        Default Public ReadOnly Property Item(ByVal index As Integer) As EkAdvanceSearchParm
            Get
                Return CType(List(index), EkAdvanceSearchParm)
            End Get
        End Property
    End Class
End Namespace
