Imports System.Runtime.CompilerServices

Namespace Global.Jallavik.Cms

    Partial Public Class LanguageDataSet

        ''' <summary>Which languages a list holds; EkLanguageRW turns each into its WHERE clause.</summary>
        Public Enum LanguageState
            Undefined = 0
            Activated = 1
            AllActivated = 2
            EnabledOnSite = 3
        End Enum

        ''' <summary>
        ''' Each value names a language column to sort by; Undefined (0) is what an unset SortBy
        ''' holds.
        ''' </summary>
        Public Enum SortBy
            Undefined = 0
            LanguageID = 1
            LanguageName = 2
            LocalName = 3
            BrowserCode = 4
            ReadingDirection = 5
            XmlLang = 6
        End Enum

        Public Enum SortDirection
            Asc = 0
            Desc = 1
        End Enum

    End Class

    ''' <summary>Turns the language tables into LanguageData objects; each keeps its row in LegacyData.</summary>
    Public Module LanguageDataSetExtensions

        <Extension()>
        Public Function ConvertToLanguageData(ByVal table As LanguageDataSet.LanguageDataTable) As LanguageData()
            Dim result As New List(Of LanguageData)
            ' Rows are copied in table order into new LanguageData objects; an empty table gives
            ' an empty array, never Nothing.
            For Each row As LanguageDataSet.LanguageRow In table
                Dim data As New LanguageData
                data.Id = row.LanguageID
                data.Name = row.Name
                ' A typed column holding DBNull throws when read, so each optional column is
                ' checked first and, when null, the LanguageData keeps its own default for it;
                ' LanguageID and Name are read without a check.
                If Not row.IsImagePathNull() Then data.ImagePath = row.ImagePath
                If Not row.IsDisplayCharsetNull() Then data.CharSet = row.DisplayCharset
                If Not row.IsBrowserCodeNull() Then data.BrowserCode = row.BrowserCode
                If Not row.IsReadingDirectionNull() Then data.Direction = row.ReadingDirection
                If Not row.IsXmlLangNull() Then data.XmlLang = row.XmlLang
                If Not row.IsFlagFileNull() Then data.FlagFile = row.FlagFile
                If Not row.IsLocalNameNull() Then data.LocalName = row.LocalName
                ' Trace: State 3 (EnabledOnSite) gives SiteEnabled True and Activated 1; State 2
                ' (AllActivated) gives SiteEnabled False and Activated 0; any other state gives
                ' False and 1.
                data.SiteEnabled = (row.State = LanguageDataSet.LanguageState.EnabledOnSite)
                data.Activated = If(row.State = LanguageDataSet.LanguageState.AllActivated, 0, 1)
                ' LegacyData holds a reference to the row itself, not a copy.
                data.LegacyData = row
                result.Add(data)
            Next
            Return result.ToArray()
        End Function

        <Extension()>
        Public Function ConvertToLanguageData(ByVal table As LanguageDataSet.LangUseTableDataTable) As LanguageData()
            Dim result As New List(Of LanguageData)
            For Each row As LanguageDataSet.LangUseTableRow In table
                Dim data As New LanguageData
                data.Id = row.LanguageID
                data.Name = row.Name
                ' Here SiteEnabled is a column of its own, and ImagePath, DisplayCharset and
                ' ReadingDirection are not read, so those properties keep their defaults.
                data.SiteEnabled = row.SiteEnabled
                If Not row.IsBrowserCodeNull() Then data.BrowserCode = row.BrowserCode
                If Not row.IsXmlLangNull() Then data.XmlLang = row.XmlLang
                If Not row.IsFlagFileNull() Then data.FlagFile = row.FlagFile
                If Not row.IsLocalNameNull() Then data.LocalName = row.LocalName
                ' The table lists activated languages only.
                data.Activated = 1
                data.LegacyData = row
                result.Add(data)
            Next
            Return result.ToArray()
        End Function

    End Module

End Namespace
