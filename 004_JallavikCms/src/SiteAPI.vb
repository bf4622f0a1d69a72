' Exposes site-level operations by delegating to EkSiteRef: language listings, site settings,
' payment options, task permissions, and culture-specific month and day names. Language arrays
' have their URLs resolved through L10nManager before they are returned.
' UpdateSiteEnabledLanguages takes several steps in order. It compares the requested locale IDs
' with the currently site-enabled ones, notifies locale strategies, writes the new list, clears
' the locale cache, and notifies strategies again. Strategies are loaded lazily once per instance
' and shared by every notification method.
Imports System
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Organization
Imports Jallavik.Cms.BusinessObjects.Localization
Imports Jallavik.Cms.ObjectFactory
Imports Jallavik.Cms.Extensibility
Imports Jallavik.Cms.Localization




''' <summary>
''' Represents the Site API.
''' </summary>
''' <remarks>This object defines the methods, properties, and other members of a Site object.</remarks>
Public Class SiteAPI
    Inherits CommonApi

#Region " Constants "

    '''// <include file='JallavikAPIDoc.xml' path='API[@name="languages"]/*'/>

    Public Function GetAllActiveLanguages() As LanguageData()
        Try
            Dim localizationManager As New BusinessObjects.Localization.L10nManager(Me.RequestInformationRef)
            ' This method asks for the Activated state, whereas GetAllLanguages asks for
            ' AllActivated. The rows are converted to LanguageData, ResolveUrls is called on the
            ' array, and that same array is returned.
            Dim languages = EkSiteRef.GetLanguages(Jallavik.Cms.LanguageDataSet.LanguageState.Activated, LanguageDataSet.SortBy.LanguageName, LanguageDataSet.SortDirection.Asc).ConvertToLanguageData()
            localizationManager.ResolveUrls(languages)
            Return languages
        Catch ex As Exception
            ' Callers get a new Exception that carries only the original message text, so they
            ' cannot catch by the original exception type.
            Throw New Exception(ex.Message)
        Finally
        End Try
    End Function

    '''// <include file='JallavikAPIDoc.xml' path='API[@name="sitevariables"]/*'/>

    Public Function GetSiteVariables(Optional ByVal Id As Long = -1) As SettingsData
        ' Id defaults to -1, and this overload never asks for the settings cache to be flushed.
        Return GetSiteVariables(Id, False)
    End Function

    Public Function GetSiteVariables(ByVal Id As Long, ByVal flushCache As Boolean) As SettingsData
        Try
            Return EkSiteRef.GetSiteSettings(Id, flushCache)

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    '''// <include file='JallavikAPIDoc.xml' path='API[@name="languagebyid"]/*'/>

    Public Function GetLanguageById(ByVal Id As Integer) As LanguageData
        Return EkSiteRef.GetLanguageDataById(Id)
    End Function

    '''// <include file='JallavikAPIDoc.xml' path='API[@name="alllanguages"]/*'/>

    'Default value is Order by name and ASC
    Public Function GetAllLanguages() As LanguageData()
        ' By default languages are sorted by name in ascending order, then passed through the
        ' overload below, which resolves their URLs.
        Return GetAllLanguages(LanguageDataSet.SortBy.LanguageName, LanguageDataSet.SortDirection.Asc)
    End Function

    Public Function GetAllLanguages(ByVal OrderBy As LanguageDataSet.SortBy, ByVal direction As LanguageDataSet.SortDirection) As LanguageData()
        Try
            Dim localizationManager As New BusinessObjects.Localization.L10nManager(Me.RequestInformationRef)
            Dim languages = EkSiteRef.GetLanguages(Jallavik.Cms.LanguageDataSet.LanguageState.AllActivated, OrderBy, direction).ConvertToLanguageData()
            localizationManager.ResolveUrls(languages)
            Return languages
        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
        End Try
    End Function

    '''// <include file='JallavikAPIDoc.xml' path='API[@name="alllanguages"]/*'/>
    Public Function GetLanguages(ByVal State As LanguageDataSet.LanguageState, Optional ByVal SortBy As LanguageDataSet.SortBy = LanguageDataSet.SortBy.Undefined, Optional ByVal SortDirection As LanguageDataSet.SortDirection = LanguageDataSet.SortDirection.Asc) As Jallavik.Cms.LanguageDataSet.LanguageDataTable
        ' Returns the raw data table with no conversion to LanguageData and no URL resolution,
        ' unlike the two GetAllLanguages overloads.
        Return EkSiteRef.GetLanguages(State, SortBy, SortDirection)
    End Function
    ''' <summary>
    ''' add/remove values to language table
    ''' </summary>
    Public Sub UpdateSiteEnabledLanguages(ByVal LanguageIDs As String)
        Try
            ' The snapshot is taken before the write, so the comparison is made against the state
            ' that held before this call.
            Dim oldSiteEnabledLocales As List(Of Integer) = getEnabledSiteLocales()
            ' LanguageIDs is a comma-separated list. Entries stay as strings here and are parsed
            ' later in getNewlyEnabledList. A blank entry, such as one left by a trailing comma,
            ' makes Integer.Parse throw before anything is written.
            Dim newSiteEnabledLocales As List(Of String) = New List(Of String)(LanguageIDs.Split(","c).ToArray())

            ' For example, if 1033 and 1036 are site-enabled now and LanguageIDs is "1033,2057",
            ' the newly enabled list is [2057] and the newly disabled list is [1036].
            Dim newlyEnabledLocales As List(Of Integer) = getNewlyEnabledList(newSiteEnabledLocales, oldSiteEnabledLocales)
            Dim newlyDisabledLocales As List(Of Integer) = getNewlyDisabledList(newSiteEnabledLocales, oldSiteEnabledLocales)

            processBeforeStrategies(newlyEnabledLocales, newlyDisabledLocales)
            EkSiteRef.UpdateSiteEnabledLanguages(LanguageIDs)
            ' The cache is cleared after the write and before the after-notifications, which look
            ' each locale up again through a new LocaleManager.
            BusinessObjects.Localization.LocaleManager.ClearCache()
            processAfterStrategies(newlyEnabledLocales, newlyDisabledLocales)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

    End Sub

    '''// <include file='JallavikAPIDoc.xml' path='API[@name="sitevariables"]/*'/>

    Public Sub UpdateSiteVariables(ByVal item As Hashtable)
        Try
            ' The current user's Id is passed along with the settings hashtable.
            EkSiteRef.UpdateSiteVariables(Me.UserId, item)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    Public Sub UpdatePaymentOptions(paymentOptions As PaymentSettingsData)
        Try
            EkSiteRef.UpdatePaymentOptions(paymentOptions)
        Catch ex As Exception
            EkException.LogException(ex)
            ' A bare Throw rethrows the logged exception with its original stack trace intact.
            Throw
        End Try
    End Sub

    Public Sub SetTaskPermission(ByVal Id As Long, ByVal UserType As Integer, ByVal PermissionType As Integer)
        Try
            EkSiteRef.SetTaskPermission(Id, UserType, PermissionType)
        Catch ex As Exception
            ' The method name is appended to the message so the failure can be traced back to this
            ' wrapper.
            Throw New Exception(ex.Message + "[SiteAPI->SetTaskPermission]")
        End Try
    End Sub

    Public Sub BreakTaskPermissionInherit(ByVal Id As Long)
        Try
            EkSiteRef.BreakTaskPermissionInherit(Id)
        Catch ex As Exception
            Throw New Exception(ex.Message + "[SiteAPI->BreakTaskPermissionHnherit]")
        End Try
    End Sub


    Public Function GetTaskPermission(ByVal Id As Long, ByVal Type As Integer) As Integer
        Dim getTaskPerm As Integer = -1
        Try
            ' getTaskPerm is returned only when this call succeeds, because any failure is
            ' rethrown.
            getTaskPerm = CType(EkSiteRef.GetTaskPermission(Id, Type), Integer)
        Catch ex As Exception
            Throw New Exception(ex.Message + "[SiteAPI->BreakTaskPermissionHnherit]")
        End Try

        Return getTaskPerm
    End Function


    Public Function GetClientMonthNames() As String
        Dim monthNames As String = ""
        Dim country_info As System.Globalization.CultureInfo
        Dim iMonthNumbers As Integer

        Try
            ' useUserOverride False means the culture's default formats are used rather than any
            ' user overrides. If ContentLanguage does not produce a valid culture, the code falls
            ' back to culture 1033.
            country_info = New System.Globalization.CultureInfo(Me.ContentLanguage, False)
        Catch
            country_info = New System.Globalization.CultureInfo(1033, False)
        End Try

        ' MonthNames has 13 entries, and the last one is empty for 12-month calendars. Looping
        ' from 0 to 11 leaves that empty entry out.
        For iMonthNumbers = 0 To 11
            monthNames &= country_info.DateTimeFormat.MonthNames(iMonthNumbers) & ","
        Next
        ' This removes the trailing comma, so the result reads like "January,...,December" with no
        ' comma at the end.
        monthNames = monthNames.Substring(0, monthNames.Length - 1)

        Return monthNames
    End Function

    Public Function GetClientDayNames() As String
        Dim dayNames As String = ""
        Dim country_info As System.Globalization.CultureInfo
        Dim iDayNumber As Integer

        Try
            country_info = New System.Globalization.CultureInfo(Me.ContentLanguage, False)
        Catch
            country_info = New System.Globalization.CultureInfo(1033, False)
        End Try

        ' DayNames has exactly seven entries, starting with Sunday, so the list follows that
        ' order.
        For iDayNumber = 0 To 6
            dayNames &= country_info.DateTimeFormat.DayNames(iDayNumber) & ","
        Next
        dayNames = dayNames.Substring(0, dayNames.Length - 1)

        Return dayNames
    End Function

    Public Function IsTaskPermissionInherited(ByVal Id As Long) As Boolean
        Try
            Return EkSiteRef.IsTaskPermissionInherited(Id)
        Catch ex As Exception
            Throw New Exception(ex.Message + "[SiteApi->IsTaskPermissionInherited]")
        End Try
    End Function


#End Region

#Region " Extensions "

    Public Function QuickDeployContent(ByVal contentids As String) As Boolean
        Dim retVal As Boolean = False
        Return retVal
    End Function

#End Region

#Region "locale strategy notifications"
    Private _localeStrategyList As List(Of LocaleStrategy)
    Public ReadOnly Property LocaleStrategyList() As List(Of LocaleStrategy)
        Get
            If _localeStrategyList Is Nothing Then
                ' The list is loaded on first access from ObjectFactory under the "Locale" key. It
                ' is kept for the life of this SiteAPI instance, so every notification method
                ' iterates the same strategies.
                _localeStrategyList = ObjectFactory.GetStrategyList(Of LocaleStrategy)("Locale")
            End If
            Return _localeStrategyList
        End Get
    End Property


    ''' <summary>
    ''' Notifies listening strategies of the "OnBeforeEnableLocale" event.
    ''' Can cancel the event if needed.
    ''' </summary>
    Public Sub OnBeforeEnableLocale(localeData As LocaleData)

        For Each strategy In LocaleStrategyList
            ' Each strategy gets its own event args, built from the locale Id and the current
            ' request information.
            Dim eventArgs As New CmsEventArgs(localeData.Id, RequestInformationRef)
            strategy.OnBeforeEnableLocale(localeData, eventArgs)
            ' GetCurrentMethod().Name gives the name of this method, so CheckCancelAction receives
            ' "OnBeforeEnableLocale" after each strategy has run.
            strategy.CheckCancelAction(System.Reflection.MethodBase.GetCurrentMethod().Name, eventArgs)
        Next

    End Sub
    ''' <summary>
    ''' Notifies listening strategies of the "OnAfterEnableLocale" event.
    ''' </summary>
    Public Sub OnAfterEnableLocale(localeData As LocaleData)
        For Each strategy As LocaleStrategy In LocaleStrategyList
            Dim eventArgs As New CmsEventArgs(localeData.Id, RequestInformationRef)
            strategy.OnAfterEnableLocale(localeData, eventArgs)
        Next
    End Sub

    ''' <summary>
    ''' Notifies listening strategies of the "OnBeforeDisableLocale" event.
    ''' Can cancel the event if needed.
    ''' </summary>
    Public Sub OnBeforeDisableLocale(localeData As LocaleData)
        For Each strategy As LocaleStrategy In LocaleStrategyList
            Dim eventArgs As New CmsEventArgs(localeData.Id, RequestInformationRef)
            strategy.OnBeforeDisableLocale(localeData, eventArgs)
            ' Here the name passed is "OnBeforeDisableLocale", which keeps the disable event
            ' separate from the enable event when cancellation is checked.
            strategy.CheckCancelAction(System.Reflection.MethodBase.GetCurrentMethod().Name, eventArgs)
        Next
    End Sub
    ''' <summary>
    ''' Notifies listening strategies of the "OnAfterDisableLocale" event.
    ''' </summary>
    Public Sub OnAfterDisableLocale(localeData As LocaleData)
        For Each strategy As LocaleStrategy In LocaleStrategyList
            Dim eventArgs As New CmsEventArgs(localeData.Id, RequestInformationRef)
            strategy.OnAfterDisableLocale(localeData, eventArgs)
        Next
    End Sub

    Private Sub processBeforeStrategies(newEnabledList As List(Of Integer), newDisabledList As List(Of Integer))

        Dim manager As BusinessObjects.Localization.LocaleManager = New BusinessObjects.Localization.LocaleManager(Me.RequestInformationRef)

        ' All enable notifications are sent before any disable notifications. The Integer IDs are
        ' widened to Long by the loop variable and narrowed back with CInt for GetItem.
        For Each newLocaleId As Long In newEnabledList
            Dim newLocaleData As LocaleData = manager.GetItem(CInt(newLocaleId))
            OnBeforeEnableLocale(newLocaleData)
        Next

        For Each newLocaleId As Long In newDisabledList
            Dim newLocaleData As LocaleData = manager.GetItem(CInt(newLocaleId))
            OnBeforeDisableLocale(newLocaleData)
        Next

    End Sub

    Private Sub processAfterStrategies(newEnabledList As List(Of Integer), newDisabledList As List(Of Integer))

        Dim manager As BusinessObjects.Localization.LocaleManager = New BusinessObjects.Localization.LocaleManager(Me.RequestInformationRef)

        ' This mirrors processBeforeStrategies in the same order, enable first and then disable,
        ' but sends the after-events once the write and the cache clear are done.
        For Each newLocaleId As Long In newEnabledList
            Dim newLocaleData As LocaleData = manager.GetItem(CInt(newLocaleId))
            OnAfterEnableLocale(newLocaleData)
        Next

        For Each newLocaleId As Long In newDisabledList
            Dim newLocaleData As LocaleData = manager.GetItem(CInt(newLocaleId))
            OnAfterDisableLocale(newLocaleData)
        Next

    End Sub

    Private Function getEnabledSiteLocales() As List(Of Integer)

        Dim manager As New BusinessObjects.Localization.LocaleManager(Me.RequestInformationRef)
        ' GetEnabledLocales is filtered further by SiteEnabled, so only locales with that flag
        ' count as the old state.
        Dim allLocales As List(Of LocaleData) = manager.GetEnabledLocales()
        Dim enabledList As List(Of Integer) = New List(Of Integer)
        For Each locale As LocaleData In allLocales
            If locale.SiteEnabled Then
                enabledList.Add(locale.Id)
            End If
        Next
        Return enabledList

    End Function

    Private Function getNewlyEnabledList(newList As List(Of String), oldEnabledList As List(Of Integer)) As List(Of Integer)

        Dim newlyEnabledList As List(Of Integer) = New List(Of Integer)
        For Each newLocaleId As String In newList
            ' Integer.Parse throws on non-numeric text. A duplicate ID that was not enabled
            ' before, as in "2057,2057", is added twice, so strategies are notified twice for it.
            Dim newId As Integer = Integer.Parse(newLocaleId)
            If Not oldEnabledList.Contains(newId) Then
                newlyEnabledList.Add(newId)
            End If
        Next

        Return newlyEnabledList
    End Function

    Private Function getNewlyDisabledList(newList As List(Of String), oldEnabledList As List(Of Integer)) As List(Of Integer)

        Dim newlyDisabledList As List(Of Integer) = New List(Of Integer)
        For Each locId As Integer In oldEnabledList
            ' Matching is done on string form. An old ID such as 1036 stays enabled only if the
            ' exact text "1036" appears as an entry.
            If Not newList.Contains(locId.ToString()) Then
                newlyDisabledList.Add(locId)
            End If
        Next

        Return newlyDisabledList
    End Function
#End Region
End Class
