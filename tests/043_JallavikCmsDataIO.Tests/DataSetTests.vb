Imports Jallavik.Cms
Imports Xunit

Public Class DataSetTests

    <Fact>
    Public Sub LanguageRowsBecomeLanguageData()
        Dim table As New LanguageDataSet.LanguageDataTable()
        ' The state argument sets both flags: EnabledOnSite gives SiteEnabled True and Activated
        ' 1.
        table.AddLanguageRow(1031, "German", "", "utf-8", "de-DE", "ltr", "de-DE", "flagde.gif", "Deutsch [German]", LanguageDataSet.LanguageState.EnabledOnSite)
        ' AllActivated gives SiteEnabled False and Activated 0, as the asserts below read.
        table.AddLanguageRow(1036, "French", "", "utf-8", "fr-FR", "ltr", "fr-FR", "flagfr.gif", "French", LanguageDataSet.LanguageState.AllActivated)
        Dim data As LanguageData() = table.ConvertToLanguageData()
        Assert.Equal(2, data.Length)
        Assert.Equal(1031, data(0).Id)
        Assert.True(data(0).SiteEnabled)
        Assert.Equal(1, data(0).Activated)
        Assert.Equal("Deutsch [German]", data(0).LocalName)
        ' Same rather than Equal: each LanguageData keeps a reference to the very row it came
        ' from.
        Assert.Same(table(0), data(0).LegacyData)
        Assert.False(data(1).SiteEnabled)
        Assert.Equal(0, data(1).Activated)
    End Sub

    <Fact>
    Public Sub JobRowsTakeTheirIdFromTheAllocatorAndKeepErrorsWithinTheColumn()
        Dim ds As New LocalizationJobDataSet()
        Dim asked As New List(Of String)
        Dim job As LocalizationJobDataSet.LocalizationJobRow = ds.LocalizationJob.NewLocalizationJobRow()
        ' The allocator gets a table name and returns the id; recording its calls shows it is
        ' asked once, for "localizationjobtable", and that 42 becomes JobID.
        job.SetIdentity(Function(table As String)
                            asked.Add(table)
                            Return 42
                        End Function)
        Assert.Equal(42L, job.JobID)
        Assert.Equal({"localizationjobtable"}, asked.ToArray())
        ' The 5000 characters exceed the column's MaxLength, and SetErrorMessage cuts the text to
        ' exactly that length.
        job.SetErrorMessage(New String("x"c, 5000))
        Assert.Equal(ds.LocalizationJob.ErrorMessageColumn.MaxLength, job.ErrorMessage.Length)
    End Sub

End Class
