''' <summary>
''' Declares how a type writes its data onto a SqlCommand, with separate methods for add and update
''' commands.
''' </summary>
Public Interface ISerializeData
    Sub SerializeAddSqlData(ByRef cmd As System.Data.SqlClient.SqlCommand)
    Sub SerializeUpdateSqlData(ByRef cmd As System.Data.SqlClient.SqlCommand)
End Interface 'ISerializeData
