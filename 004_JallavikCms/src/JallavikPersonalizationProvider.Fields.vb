''' <summary>
''' The members of the provider its file reads and does not declare: the longest path, user name and
''' application name it accepts, and the connection string Initialize checked.
''' </summary>
Partial Public Class JallavikPersonalizationProvider

    Private Const maxStringLength As Integer = 256

    Private _connectionString As String

End Class
