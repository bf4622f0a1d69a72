Imports System.IO
Imports Microsoft.Practices.Unity
Imports Xunit

''' <summary>
''' The work area's notices, read in an application domain of their own (Notification keeps the
''' services path's check for the domain's life). The appSettings they read are set in code: under
''' Mono, once System.Web is used, the configuration is the web configuration system's. A visitor
''' gets no licence notice; the site's administrators get one from the licence key's expiry, which
''' needs the site's settings (SQL Server), so the expiry the notice reads is checked for the keys.
''' </summary>
Public Class NotificationTests

    <Fact>
    Public Sub TheNoticesHoldNoLicenceTermsWithoutAKeyAndReportAWrongServicesPathAndNewerUpdates()
        WithFeed("<item><title>Security Update 11 for all versions</title></item>" &
            "<item><title>Security Update 12 for all versions</title></item>" &
            "<item><title>8.5 SP3</title></item><item><title>8.5 SP2</title></item><item><title>9.0 SP4</title></item>",
            Sub(probe, feed)
                Assert.Equal({"Invalid WSPath=msg Invalid WSPath", "Security Update=msg security update", "Service Pack Update=msg service pack update"}, probe.Messages(
                    "WSPath", "http://cms.example.com/WorkArea/ServerControlWS.asmx", "ek_siteBindings", "http://www.example.com;https://www.example.com",
                    "EkUpdateRssFeed", feed, "ek_securityupdate", "11", "ek_cmsversion", "8.50", "ek_ServicePack", "SP2"))
                Assert.Equal({Date.MinValue, Date.MinValue}, probe.LicenceExpiries("", "ABCD-1234-EFGH"))
            End Sub)
    End Sub

    <Fact>
    Public Sub UpdatesAndServicePacksAreRankedByNumberSoTwelveAndSP10AreTheNewest()
        WithFeed("<item><title>Security Update 9 for all versions</title></item>" &
            "<item><title>Security Update 12 for all versions</title></item>" &
            "<item><title>8.5 SP9</title></item><item><title>8.5 SP10</title></item>",
            Sub(probe, feed)
                Assert.Empty(probe.Messages(
                    "WSPath", "http://www.example.com/WorkArea/ServerControlWS.asmx", "ek_siteBindings", "http://www.example.com;https://www.example.com",
                    "EkUpdateRssFeed", feed, "ek_securityupdate", "12", "ek_cmsversion", "8.50", "ek_ServicePack", "SP10"))
            End Sub)
    End Sub

    ''' <summary>Hands check a probe in an application domain of its own and the path of a feed holding items.</summary>
    Private Shared Sub WithFeed(ByVal items As String, ByVal check As Action(Of NoticeProbe, String))
        Dim folder As String = Path.Combine(Path.GetTempPath(), "008-notices-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Dim feed As String = Path.Combine(folder, "updates.xml")
        File.WriteAllText(feed, "<rss><channel>" & items & "</channel></rss>")
        Dim domain As AppDomain = AppDomain.CreateDomain("notices", Nothing, AppDomain.CurrentDomain.SetupInformation)
        Try
            check(CType(domain.CreateInstanceAndUnwrap(GetType(NoticeProbe).Assembly.FullName, GetType(NoticeProbe).FullName), NoticeProbe), feed)
        Finally
            AppDomain.Unload(domain)
            Directory.Delete(folder, True)
        End Try
    End Sub

End Class

''' <summary>The calls the test makes in the notices' domain.</summary>
Public Class NoticeProbe
    Inherits MarshalByRefObject

    ''' <summary>
    ''' Notification.Message for a visitor of the site, as key=text, with the appSettings given
    ''' (key, value, ...) set in code once System.Web has taken the configuration over.
    ''' </summary>
    Public Function Messages(ParamArray settings As String()) As String()
        ObjectFactory.Container.UnityContainer.RegisterType(Of Jallavik.Cms.Settings.ISite, Jallavik.Cms.Site.EkSite)()
        Dim unused As String = System.Web.HttpRuntime.AppDomainAppPath
        Dim appSettings As Specialized.NameValueCollection = System.Configuration.ConfigurationManager.AppSettings
        GetType(Specialized.NameObjectCollectionBase).GetProperty("IsReadOnly", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(appSettings, False)
        For i As Integer = 0 To settings.Length - 1 Step 2
            appSettings(settings(i)) = settings(i + 1)
        Next
        Return Jallavik.Cms.UI.CommonUI.Notification.Message.Select(Function(m) m.Key & "=" & m.Value).ToArray()
    End Function

    ''' <summary>The expiry the licence notice reads for each key.</summary>
    Public Function LicenceExpiries(ParamArray keys As String()) As Date()
        Return keys.Select(Function(k) New Jallavik.Cms.License.EkLicAnalyzer With {.License = k}.ExpirationDate).ToArray()
    End Function

End Class
