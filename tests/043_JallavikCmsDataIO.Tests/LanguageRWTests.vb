Imports System.Configuration
Imports Jallavik.Cms
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.DataIO
Imports Xunit

Public Class LanguageRWTests

    Private Shared Function Reader() As EkLanguageRW
        Dim ri As New EkRequestInformation()
        ' The connection cannot succeed, so each refusal below must happen before any query runs.
        ri.SetConnectionStringSettings(New ConnectionStringSettings("Jallavik.DbConnection", "Data Source=nohost.invalid;Connect Timeout=1", "System.Data.SqlClient"))
        Return New EkLanguageRW(ri)
    End Function

    <Fact>
    Public Sub LanguageListsRefuseWhatCannotBecomeSqlBeforeAnyQuery()
        Dim rw As EkLanguageRW = Reader()
        ' The Undefined state and a SortBy value outside the enum both raise
        ' ArgumentOutOfRangeException.
        Assert.Throws(Of ArgumentOutOfRangeException)(Function() rw.GetLanguages(LanguageDataSet.LanguageState.Undefined))
        Assert.Throws(Of ArgumentOutOfRangeException)(Function() rw.GetLanguages(LanguageDataSet.LanguageState.Activated, CType(99, LanguageDataSet.SortBy)))
        ' Order-by text with a statement separator or a trailing comma is refused with
        ' ArgumentException rather than built into SQL.
        Assert.Throws(Of ArgumentException)(Function() rw.GetLanguagesForAllContent("language_name; DROP TABLE content"))
        Assert.Throws(Of ArgumentException)(Function() rw.GetLanguagesForMenus("language_name,"))
    End Sub

End Class
