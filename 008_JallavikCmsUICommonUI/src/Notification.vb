' Builds the list of administrator notices returned by Message: a license expiry warning, a
' web-service path check, and security update and service pack notices read from an RSS feed named
' in the app settings. Each notice comes from its own shared property, which returns an empty
' string when nothing applies. Message adds a keyed entry only for non-empty results. The two feed
' readers load the feed on every call and swallow any error, returning empty values so that no
' notice appears. The web-service path result is cached in a shared field for the life of the
' application domain.
Imports System.IO
Imports System.Xml
Imports Jallavik.Cms.Common

''' <summary>
''' Notification
''' </summary>
''' <remarks></remarks>
Public Class Notification
    Private Const KEY_RSS_FEED As String = "EkUpdateRssFeed"
    ''' <summary>
    ''' Nothing means the check has not run yet; an empty string means the path matched a binding.
    ''' </summary>
    Private Shared _wsPathValidation As String

    ''' <summary>
    ''' Scans feed titles that begin with 'Security Update' and keeps the one whose third word is
    ''' numerically largest. It returns that word as the key and the full title as the value. Titles
    ''' with fewer than three words are skipped, and a missing setting, unreadable feed or parse
    ''' error gives an empty pair.
    ''' </summary>
    Private Shared Function GetLatestSecurityUpdate() As KeyValuePair(Of String, String)

        Dim updateSecurityNumber As String = ""
        Dim updateSecurityString As String = ""

        Try

            Dim rssPath As String = EkFunctions.GetAppSettingsValue(KEY_RSS_FEED)

            If Not String.IsNullOrEmpty(rssPath) Then

                Dim xDoc As New XmlDocument
                xDoc.XmlResolver = Nothing
                Using reader As XmlReader = XmlReader.Create(rssPath, New XmlReaderSettings With {.DtdProcessing = DtdProcessing.Ignore})
                    xDoc.Load(reader)
                End Using

                Dim xList As XmlNodeList = xDoc.SelectNodes("rss/channel/item/title[starts-with(text(),'Security Update')]")

                For Each xnode As XmlNode In xList

                    Dim sArray As String() = xnode.InnerText.Split(" ".ToCharArray(0, 1), StringSplitOptions.RemoveEmptyEntries)

                    ' Numbers are compared numerically, so "12" ranks above "9".
                    If sArray.Length >= 3 AndAlso (String.IsNullOrEmpty(updateSecurityNumber) Or Val(sArray(2)) > Val(updateSecurityNumber)) Then

                        updateSecurityNumber = sArray(2)
                        updateSecurityString = xnode.InnerText

                    End If

                Next

            End If
        Catch
            'ignore
        End Try

        Return New KeyValuePair(Of String, String)(updateSecurityNumber, updateSecurityString)

    End Function

    ''' <summary>
    ''' Runs the same feed scan for service packs of the running version, using the first three
    ''' characters of cmsVersion as the title prefix; for example, '8.50' gives
    ''' starts-with(text(),'8.5 SP'). A version shorter than three characters throws inside the Try
    ''' and yields an empty pair, and an empty version searches for titles starting with ' SP'.
    ''' </summary>
    Private Shared Function GetLatestServicePack(ByVal cmsVersion As String) As KeyValuePair(Of String, String)

        Dim updateServicePackNumber As String = ""
        Dim updateServicePackString As String = ""

        Try

            Dim rssPath As String = EkFunctions.GetAppSettingsValue(KEY_RSS_FEED)

            If Not String.IsNullOrEmpty(rssPath) Then

                Dim xDoc As New XmlDocument
                xDoc.XmlResolver = Nothing
                Using reader As XmlReader = XmlReader.Create(rssPath, New XmlReaderSettings With {.DtdProcessing = DtdProcessing.Ignore})
                    xDoc.Load(reader)
                End Using

                Dim format As String = "rss/channel/item/title[starts-with(text(),'{0} SP')]"

                Dim xList As XmlNodeList = xDoc.SelectNodes(String.Format(format, IIf(String.IsNullOrEmpty(cmsVersion), String.Empty, cmsVersion.Substring(0, 3))))

                For Each xnode As XmlNode In xList

                    Dim sArray As String() = xnode.InnerText.Split(" ".ToCharArray(0, 1), StringSplitOptions.RemoveEmptyEntries)

                    ' Only two-word titles count, e.g. "8.5 SP2" gives the number "8.5" and
                    ' the pack "SP2". Packs are compared by number, so "SP10" outranks "SP9".
                    If sArray.Length = 2 AndAlso (String.IsNullOrEmpty(updateServicePackString) Or ServicePackNumber(sArray(1)) > ServicePackNumber(updateServicePackString)) Then

                        updateServicePackNumber = sArray(0)
                        updateServicePackString = sArray(1)

                    End If

                Next

            End If
        Catch
            'ignore
        End Try

        ' A number of up to three characters gets a trailing zero, so '8.5' from the feed becomes
        ' '8.50' in the key.
        Return New KeyValuePair(Of String, String)(IIf(Not String.IsNullOrEmpty(updateServicePackNumber) And updateServicePackNumber.Length <= 3, updateServicePackNumber & "0", updateServicePackNumber), updateServicePackString)

    End Function

    ''' <summary>
    ''' Strips an optional SP prefix, ignoring case, and reads the rest with Val, so 'SP10' and '10'
    ''' both give 10, and a non-numeric remainder gives 0.
    ''' </summary>
    Private Shared Function ServicePackNumber(ByVal pack As String) As Double
        If pack.StartsWith("SP", StringComparison.OrdinalIgnoreCase) Then pack = pack.Substring(2)
        Return Val(pack)
    End Function

    ''' <summary>
    ''' Compares the scheme, host and port of the WSPath setting with each site binding from
    ''' GetBindings; if none matches, the result is the localized invalid-path message. The Uri
    ''' constructor throws on an empty or malformed setting, and the field then stays Nothing, so
    ''' the next read tries again.
    ''' </summary>
    Private Shared ReadOnly Property WSPathValidation() As String
        Get

            If _wsPathValidation Is Nothing Then

                Dim api As New CommonApi
                Dim wsPath As String = EkFunctions.GetAppSettingsValue("WSPath")
                Dim bindings As List(Of Tuple(Of String, String, String)) = EkFunctions.GetBindings
                Dim Endpoint As New Uri(wsPath)

                If Not bindings.Any(Function(x) x.Item1.Equals(Endpoint.Scheme, StringComparison.OrdinalIgnoreCase) AndAlso x.Item2.Equals(Endpoint.Host, StringComparison.OrdinalIgnoreCase) AndAlso x.Item3.Equals(Endpoint.Port.ToString, StringComparison.OrdinalIgnoreCase)) Then
                    _wsPathValidation = api.EkMsgRef.GetMessage("msg Invalid WSPath")
                Else
                    _wsPathValidation = String.Empty
                End If

            End If

            Return _wsPathValidation

        End Get
    End Property

    Private Shared ReadOnly Property LicenseValidation() As String
        Get

            Dim au As New UserAPI
            ' Only user IDs 1 and 999999999, or an administrator, get a license notice; everyone
            ' else gets an empty string.
            If au.UserId = 1 OrElse au.UserId = 999999999 OrElse au.IsAdmin() Then
                Dim siteVariables As SettingsData = (New SiteAPI()).GetSiteVariables(au.UserId, True)
                Dim LicAnalyzer As New Cms.License.EkLicAnalyzer
                LicAnalyzer.License = siteVariables.LicenseKey
                If Not LicAnalyzer Is Nothing AndAlso (Convert.ToDateTime(LicAnalyzer.ExpirationDate) > Date.MinValue) Then
                    ' TimeSpan.Days truncates toward zero. So 3.5 days left gives Days 3 and the
                    ' text shows 4 days, and up to a day past expiry still gives Days 0 and a
                    ' one-day warning rather than the expired message.
                    If (Convert.ToDateTime(LicAnalyzer.ExpirationDate) - DateTime.UtcNow).Days < 10 Then
                        If (Convert.ToDateTime(LicAnalyzer.ExpirationDate) - DateTime.UtcNow).Days >= 0 Then
                            Return String.Format("{0} {1} {2} {3}", au.EkMsgRef.GetMessage("lbl license warning"), (Convert.ToDateTime(LicAnalyzer.ExpirationDate) - DateTime.UtcNow).Days + 1, au.EkMsgRef.GetMessage("lbl days"), Convert.ToDateTime(LicAnalyzer.ExpirationDate).ToString("MMMM dd, yyyy"))
                        Else
                            Return String.Format("{0} {1}", au.EkMsgRef.GetMessage("lbl license expired"), Convert.ToDateTime(LicAnalyzer.ExpirationDate).ToString("MMMM dd, yyyy"))
                        End If
                    End If
                End If
            End If

            Return String.Empty
        End Get
    End Property

    Private Shared ReadOnly Property SecurityUpdate() As String
        Get

            ' The installed setting must start with the feed's highest number to suppress the
            ' notice; for example, '12' or '12.1' against feed number '12' gives no notice. An
            ' empty setting always produces it when the feed has a number.
            Dim updateSecurity As String = EkFunctions.GetAppSettingsValue("ek_securityupdate")
            Dim rss As KeyValuePair(Of String, String) = GetLatestSecurityUpdate()

            If Not String.IsNullOrEmpty(rss.Key) AndAlso (String.IsNullOrEmpty(updateSecurity) OrElse Not updateSecurity.StartsWith(rss.Key)) Then

                Return String.Format(New CommonApi().EkMsgRef.GetMessage("msg security update"), rss.Value)

            End If

            Return String.Empty

        End Get
    End Property

    Private Shared ReadOnly Property ServicePackUpdate() As String
        Get

            Dim updateServicePack As String = EkFunctions.GetAppSettingsValue("ek_ServicePack")
            ' Notifies only when the feed's pack ranks above ek_ServicePack. For example,
            ' installed 'SP1' against feed 'SP2' fills the message with '8.50' and 'SP2'.
            Dim rss As KeyValuePair(Of String, String) = GetLatestServicePack(EkFunctions.GetAppSettingsValue("ek_cmsversion"))

            If Not String.IsNullOrEmpty(rss.Key) Then

                Dim api As New CommonApi

                ' Numeric comparison of pack numbers, with the same ordering as the feed
                ' reader.
                If String.IsNullOrEmpty(updateServicePack) OrElse ServicePackNumber(rss.Value) > ServicePackNumber(updateServicePack) Then
                    Return String.Format(api.EkMsgRef.GetMessage("msg service pack update"), rss.Key, rss.Value)
                End If

            End If

            Return String.Empty

        End Get
    End Property

    ''' <summary>
    ''' Returns the notification messages.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property Message() As List(Of KeyValuePair(Of String, String))
        Get

            ' Entries are added in the order license, web-service path, security update, service
            ' pack, each under a fixed label; the list is empty when no check reports anything.
            Dim messageContainer As New List(Of KeyValuePair(Of String, String))
            Dim msg As String = LicenseValidation

            If Not String.IsNullOrEmpty(msg) Then
                messageContainer.Add(New KeyValuePair(Of String, String)("License", msg))
            End If

            msg = WSPathValidation

            If Not String.IsNullOrEmpty(msg) Then
                messageContainer.Add(New KeyValuePair(Of String, String)("Invalid WSPath", msg))
            End If

            msg = SecurityUpdate

            If Not String.IsNullOrEmpty(msg) Then
                messageContainer.Add(New KeyValuePair(Of String, String)("Security Update", msg))
            End If

            msg = ServicePackUpdate

            If Not String.IsNullOrEmpty(msg) Then
                messageContainer.Add(New KeyValuePair(Of String, String)("Service Pack Update", msg))
            End If

            Return messageContainer

        End Get
    End Property

End Class
