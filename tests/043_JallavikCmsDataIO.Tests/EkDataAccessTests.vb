Imports System.Configuration
Imports Jallavik.Cms.DataIO
Imports Xunit

Public Class EkDataAccessTests

    ''' <summary>
    ''' The subclass lets the test call GetValididatedLongIntList; the connection string only serves
    ''' the base constructor.
    ''' </summary>
    Private Class ListReader
        Inherits EkDataAccess
        Public Sub New()
            MyBase.New(New ConnectionStringSettings("Jallavik.DbConnection", "Data Source=(local);Initial Catalog=cms", "System.Data.SqlClient"))
        End Sub
        Public Function Validate(ByVal list As String) As String
            Return GetValididatedLongIntList(list)
        End Function
    End Class

    <Fact>
    Public Sub ValidatedIdListKeepsOnlyNumbers()
        Dim reader As New ListReader()
        ' Entries are trimmed, "x" is dropped and the minus sign kept, giving "1,2,-3".
        Assert.Equal("1,2,-3", reader.Validate("1, 2,x,-3"))
        ' Duplicate ids are kept as they are.
        Assert.Equal("7,7", reader.Validate("7,7"))
        ' With no comma the whole text is one entry, and since it is not a number the result is
        ' empty.
        Assert.Equal("", reader.Validate("1;DROP TABLE content"))
        Assert.Equal("", reader.Validate(""))
        ' Nothing does not count as empty: the call throws NullReferenceException.
        Assert.Throws(Of NullReferenceException)(Function() reader.Validate(Nothing))
    End Sub

    <Fact>
    Public Sub AnEmptyStatementFailsWithTheValidationMessage()
        Dim reader As New ListReader()
        ' Any exception type passes; only the message is fixed.
        Dim ex As Exception = Assert.ThrowsAny(Of Exception)(Sub() reader.ExecSQL(""))
        Assert.Equal("A valid Sql String must be provided.", ex.Message)
    End Sub

End Class
