Imports System.Data.SqlClient
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Content
Imports Jallavik.Cms.DataIO
Imports Xunit

Public Class EkTaskHistoryTests

    <Fact>
    Public Sub TheUpdateCommandCarriesTheUpdateOfTheHistoryRow()
        ' TaskID 7 must come back as the @task_id parameter.
        Dim history As New EkTaskHistory(New EkRequestInformation()) With {.TaskID = 7}
        Dim cmd As New SqlCommand()
        ' SerializeUpdateSqlData is called through ISerializeData, so the history object is cast
        ' to that interface.
        DirectCast(history, ISerializeData).SerializeUpdateSqlData(cmd)
        Assert.StartsWith("update task_history set ", cmd.CommandText)
        Assert.EndsWith(" where entry_id = @entry_id", cmd.CommandText)
        Assert.Equal(7L, cmd.Parameters("@task_id").Value)
    End Sub

End Class
