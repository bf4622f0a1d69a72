Imports System.Collections.Generic
Imports System.Globalization
Imports System.Security.Cryptography
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web

Namespace Common
''' <summary>
''' Shared helpers of the CMS: reading database values, encoding, URLs and paths, keys of
''' collections, numbers and dates. PhysicalAppPath, ApplicationPath and CurrentHost are set
''' once per application (the site's RegistrationModule fills them on the first request).
''' </summary>
Public Class EkFunctions

    Private Shared _physicalAppPath As String = String.Empty
    Private Shared _applicationPath As String = String.Empty
    Private Shared _currentHost As String = String.Empty

#Region "Application paths"
    ''' <summary>The physical folder of the web application.</summary>
    Public Shared Property PhysicalAppPath() As String
        Get
            Return _physicalAppPath
        End Get
        Set(ByVal value As String)
            _physicalAppPath = value
        End Set
    End Property

    ''' <summary>The virtual path of the CMS work area (site path joined with the app path).</summary>
    Public Shared Property ApplicationPath() As String
        Get
            Return _applicationPath
        End Get
        Set(ByVal value As String)
            _applicationPath = value
        End Set
    End Property

    ''' <summary>The host name (and port) the site is reached under.</summary>
    Public Shared Property CurrentHost() As String
        Get
            Return _currentHost
        End Get
        Set(ByVal value As String)
            _currentHost = value
        End Set
    End Property
#End Region

#Region "Reading database values"
    ''' <summary>True when the value stands for no value: Nothing or DBNull.</summary>
    Private Shared Function IsDbEmpty(ByVal Value As Object) As Boolean
        Return Value Is Nothing OrElse TypeOf Value Is DBNull
    End Function

    ''' <summary>
    ''' The value as a string; an empty string for Nothing or DBNull. TrimValue trims the
    ''' result, EncodeValue HTML-encodes it.
    ''' </summary>
    Public Shared Function ReadDbString(ByVal Value As Object, Optional ByVal TrimValue As Boolean = False, Optional ByVal EncodeValue As Boolean = False) As String
        If IsDbEmpty(Value) Then Return String.Empty
        Dim result As String = Convert.ToString(Value, CultureInfo.InvariantCulture)
        If TrimValue Then result = result.Trim()
        If EncodeValue Then result = HtmlEncode(result)
        Return result
    End Function

    ''' <summary>The value as a Long; DefaultValue for Nothing, DBNull or a value that is no number.</summary>
    Public Shared Function ReadDbLong(ByVal Value As Object, Optional ByVal DefaultValue As Long = 0) As Long
        If IsDbEmpty(Value) Then Return DefaultValue
        Try
            If TypeOf Value Is String Then
                Dim parsed As Long
                If Long.TryParse(CStr(Value).Trim(), NumberStyles.Integer, CultureInfo.InvariantCulture, parsed) Then Return parsed
                Dim real As Double
                If Double.TryParse(CStr(Value).Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, real) Then Return CLng(real)
                Return DefaultValue
            End If
            If TypeOf Value Is Boolean Then Return If(CBool(Value), 1L, 0L)
            Return Convert.ToInt64(Value, CultureInfo.InvariantCulture)
        Catch ex As Exception
            Return DefaultValue
        End Try
    End Function

    ''' <summary>Same as ReadDbLong: a whole number of Long size, DefaultValue when there is none.</summary>
    Public Shared Function ReadDbLongNumber(ByVal Value As Object, Optional ByVal DefaultValue As Long = 0) As Long
        Return ReadDbLong(Value, DefaultValue)
    End Function

    ''' <summary>The value as an Integer; DefaultValue for Nothing, DBNull, no number or one out of range.</summary>
    Public Shared Function ReadDbWholeNumber(ByVal Value As Object, Optional ByVal DefaultValue As Integer = 0) As Integer
        If IsDbEmpty(Value) Then Return DefaultValue
        Dim result As Long = ReadDbLong(Value, Long.MinValue)
        If result = Long.MinValue OrElse result > Integer.MaxValue OrElse result < Integer.MinValue Then Return DefaultValue
        Return CInt(result)
    End Function

    ''' <summary>The value as a Decimal; DefaultValue for Nothing, DBNull or no number.</summary>
    Public Shared Function ReadDbDecimal(ByVal Value As Object, Optional ByVal DefaultValue As Decimal = 0D) As Decimal
        If IsDbEmpty(Value) Then Return DefaultValue
        Try
            If TypeOf Value Is String Then
                Dim parsed As Decimal
                If Decimal.TryParse(CStr(Value).Trim(), NumberStyles.Number, CultureInfo.InvariantCulture, parsed) Then Return parsed
                Return DefaultValue
            End If
            Return Convert.ToDecimal(Value, CultureInfo.InvariantCulture)
        Catch ex As Exception
            Return DefaultValue
        End Try
    End Function

    ''' <summary>The value as a Double; DefaultValue for Nothing, DBNull or no number.</summary>
    Public Shared Function ReadDbDouble(ByVal Value As Object, Optional ByVal DefaultValue As Double = 0.0) As Double
        If IsDbEmpty(Value) Then Return DefaultValue
        Try
            If TypeOf Value Is String Then
                Dim parsed As Double
                If Double.TryParse(CStr(Value).Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, parsed) Then Return parsed
                Return DefaultValue
            End If
            Return Convert.ToDouble(Value, CultureInfo.InvariantCulture)
        Catch ex As Exception
            Return DefaultValue
        End Try
    End Function

    ''' <summary>The value as a date; DateTime.MinValue for Nothing, DBNull or text that is no date.</summary>
    Public Shared Function ReadDbDate(ByVal Value As Object) As DateTime
        If IsDbEmpty(Value) Then Return DateTime.MinValue
        If TypeOf Value Is DateTime Then Return CDate(Value)
        Dim parsed As DateTime
        If DateTime.TryParse(Convert.ToString(Value, CultureInfo.InvariantCulture), parsed) Then Return parsed
        Return DateTime.MinValue
    End Function

    ''' <summary>
    ''' The value as a Boolean: a non-zero number, "true", "yes" or "on" is True. DefaultValue is
    ''' returned for Nothing, DBNull and a value that is neither.
    ''' </summary>
    Public Shared Function ReadDbBool(ByVal Value As Object, Optional ByVal DefaultValue As Boolean = False) As Boolean
        If IsDbEmpty(Value) Then Return DefaultValue
        If TypeOf Value Is Boolean Then Return CBool(Value)
        Dim text As String = Convert.ToString(Value, CultureInfo.InvariantCulture).Trim()
        Dim number As Double
        If Double.TryParse(text, NumberStyles.Float, CultureInfo.InvariantCulture, number) Then Return number <> 0
        Select Case text.ToLowerInvariant()
            Case "true", "yes", "on"
                Return True
            Case "false", "no", "off"
                Return False
        End Select
        Return DefaultValue
    End Function

    ''' <summary>
    ''' The value as a Boolean, for columns whose empty value is a number: Nothing and DBNull give
    ''' DefaultValue read as a Boolean (0 is False, any other number True). With
    ''' DefaultOnUnknown, a value that is no number nor Boolean text also gives DefaultValue;
    ''' without, it gives False.
    ''' </summary>
    Public Shared Function ReadDbBool(ByVal Value As Object, ByVal DefaultValue As Long, ByVal DefaultOnUnknown As Boolean) As Boolean
        Dim fallback As Boolean = (DefaultValue <> 0)
        If IsDbEmpty(Value) Then Return fallback
        Return ReadDbBool(Value, If(DefaultOnUnknown, fallback, False))
    End Function

    ''' <summary>The value itself; Nothing for DBNull.</summary>
    Public Shared Function ReadDbVariant(ByVal Value As Object) As Object
        If IsDbEmpty(Value) Then Return Nothing
        Return Value
    End Function
#End Region

    #Region "URLs"
    ''' <summary>
    ''' Joins a path and a URL with exactly one separator. A URL that holds a scheme or starts
    ''' with two separators is returned as it is. Forward slashes are used when either part
    ''' holds one, backslashes otherwise.
    ''' </summary>
    Public Shared Function QualifyURL(ByVal Path As String, ByVal URL As String) As String
        If IsNothing(Path) Then
            Return URL
        End If
        If IsNothing(URL) Then
            Return Path
        End If
        Path = Path.Trim
        URL = URL.Trim
        Dim slash As String
        If Path.IndexOf("/") >= 0 Or URL.IndexOf("/") >= 0 Then
            slash = "/"
            Path = Path.Replace("\", slash)
            URL = URL.Replace("\", slash)
        Else
            slash = "\"
            Path = Path.Replace("/", slash)
            URL = URL.Replace("/", slash)
        End If
        If URL.StartsWith(slash & slash) OrElse URL.IndexOf(":") >= 0 Then Return URL
        If Path.EndsWith(slash) AndAlso URL.StartsWith(slash) Then
            Return Path & URL.Substring(1)
        End If
        If Path.EndsWith(slash) OrElse URL.StartsWith(slash) Then
            Return Path & URL
        End If
        Return Path & slash & URL
    End Function

    ''' <summary>Joins a path and two more parts, each join as QualifyURL(Path, URL) does.</summary>
    Public Shared Function QualifyURL(ByVal Path As String, ByVal URL As String, ByVal SubURL As String) As String
        Return QualifyURL(QualifyURL(Path, URL), SubURL)
    End Function

    ''' <summary>True when the text is an absolute http, https or ftp URL.</summary>
    Public Shared Function IsURL(ByVal text As String) As Boolean
        If String.IsNullOrEmpty(text) Then Return False
        Dim uri As Uri = Nothing
        If Not System.Uri.TryCreate(text.Trim(), UriKind.Absolute, uri) Then Return False
        Return uri.Scheme = System.Uri.UriSchemeHttp OrElse uri.Scheme = System.Uri.UriSchemeHttps OrElse uri.Scheme = System.Uri.UriSchemeFtp
    End Function

    ''' <summary>EkConstants.UrlEncode (RFC 1738).</summary>
    Public Shared Function UrlEncode(ByVal text As String) As String
        Return EkConstants.UrlEncode(text)
    End Function

    ''' <summary>EkConstants.UrlDecode.</summary>
    Public Shared Function UrlDecode(ByVal text As String) As String
        Return EkConstants.UrlDecode(text)
    End Function
#End Region

#Region "Encoding"
    ''' <summary>HTML-encodes the text; Nothing gives an empty string.</summary>
    Public Shared Function HtmlEncode(ByVal text As String) As String
        If text Is Nothing Then Return String.Empty
        Return HttpUtility.HtmlEncode(text)
    End Function

    Public Shared Function HtmlDecode(ByVal text As String) As String
        If text Is Nothing Then Return String.Empty
        Return HttpUtility.HtmlDecode(text)
    End Function

    ''' <summary>The hexadecimal SHA-256 hash of the text's UTF-8 bytes.</summary>
    Public Shared Function GetComputeHash(ByVal text As String) As String
        If text Is Nothing Then text = String.Empty
        Using sha As SHA256 = SHA256.Create()
            Dim hash As Byte() = sha.ComputeHash(Encoding.UTF8.GetBytes(text))
            Dim sb As New StringBuilder(hash.Length * 2)
            For Each b As Byte In hash
                sb.Append(b.ToString("x2"))
            Next
            Return sb.ToString()
        End Using
    End Function

    ''' <summary>The number of words (runs of letters, digits, apostrophes or hyphens) in the text.</summary>
    Public Shared Function CountWords(ByVal text As String) As Integer
        If String.IsNullOrEmpty(text) Then Return 0
        Return Regex.Matches(text, "[\w'-]+").Count
    End Function
#End Region

#Region "Collections"
    ''' <summary>True when the collection holds an item under the key.</summary>
    Public Shared Function DoesKeyExist(ByVal cCollection As Collection, ByVal Key As String) As Boolean
        If cCollection Is Nothing OrElse Key Is Nothing Then Return False
        Return cCollection.Contains(Key)
    End Function

    ''' <summary>True when the dictionary holds the key.</summary>
    Public Shared Function DoesKeyExist(ByVal cCollection As IDictionary, ByVal Key As Object) As Boolean
        If cCollection Is Nothing OrElse Key Is Nothing Then Return False
        Return cCollection.Contains(Key)
    End Function

    ''' <summary>
    ''' For an item of any kind (e.g. each entry of a menu collection, where a submenu's own
    ''' fields sit beside its child entries): the lookup of a collection or dictionary; False for
    ''' anything else.
    ''' </summary>
    Public Shared Function DoesKeyExist(ByVal cCollection As Object, ByVal Key As Object) As Boolean
        If TypeOf cCollection Is Collection Then Return DoesKeyExist(DirectCast(cCollection, Collection), Convert.ToString(Key))
        If TypeOf cCollection Is IDictionary Then Return DoesKeyExist(DirectCast(cCollection, IDictionary), Key)
        Return False
    End Function
#End Region

#Region "Culture"
    ''' <summary>
    ''' The culture of a name (e.g. "en-US") or LCID; the invariant culture when it is empty or
    ''' unknown.
    ''' </summary>
    Public Shared Function GetCultureInfo(ByVal cultureCode As String) As CultureInfo
        If String.IsNullOrEmpty(cultureCode) Then Return CultureInfo.InvariantCulture
        Try
            Dim lcid As Integer
            If Integer.TryParse(cultureCode, lcid) Then Return New CultureInfo(lcid)
            Return New CultureInfo(cultureCode)
        Catch ex As ArgumentException
            Return CultureInfo.InvariantCulture
        End Try
    End Function
#End Region

#Region "Constants"
    ''' <summary>Session key prefix of a page builder page's widget data (followed by the page id).</summary>
    Public Const EkSessionWidgetBag As String = "EkSessionWidgetBag_"
    ''' <summary>Session key prefix of a page builder page's "changed" flag (followed by the page id).</summary>
    Public Const EkSessionWidgetDirty As String = "EkSessionWidgetDirty_"
    ''' <summary>The cookie that holds the browser's time zone offset (the request information reads it too).</summary>
    Public Const EkTimeZoneCookieName As String = "ekTimeZone"

    Private Shared ReadOnly ToolBarKeys As String() = {"EnableFontButtons", "RemoveStyles", "PreserveWordStyles", "PreserveWordClasses", "DisableImageResize"}
    Private Shared ReadOnly ImageExtensions As String() = {".gif", ".jpg", ".jpeg", ".jpe", ".png", ".bmp", ".tif", ".tiff", ".ico"}
    Private Shared ReadOnly RandomSource As New System.Random()
#End Region

#Region "Context and settings"
    ''' <summary>True when code runs inside an HTTP request (HttpContext.Current with its request).</summary>
    Public Shared Function IsContextValid() As Boolean
        Try
            Return HttpContext.Current IsNot Nothing AndAlso HttpContext.Current.Request IsNot Nothing
        Catch ex As HttpException
            Return False
        End Try
    End Function

    ''' <summary>The appSetting's value; an empty string when it is missing.</summary>
    Public Shared Function GetAppSettingsValue(ByVal Key As String) As String
        Dim value As String = System.Configuration.ConfigurationManager.AppSettings(Key)
        If value Is Nothing Then Return String.Empty
        Return value
    End Function

    ''' <summary>The appSetting read as a Boolean; DefaultValue when it is missing or no Boolean.</summary>
    Public Shared Function GetConfigBoolean(ByVal Key As String, ByVal DefaultValue As Boolean) As Boolean
        Dim value As String = GetAppSettingsValue(Key)
        If value.Length = 0 Then Return DefaultValue
        Return ReadDbBool(value, DefaultValue)
    End Function

    ''' <summary>True when the appSetting "ek_EnableAutoSummary" turns automatic summaries on.</summary>
    Public Shared Function IsContentAutoSummaryEnabled() As Boolean
        Return GetConfigBoolean("ek_EnableAutoSummary", False)
    End Function

    ''' <summary>
    ''' The bindings the site answers on, as (scheme, host, port): the current request's, and
    ''' the appSetting "ek_siteBindings" ("scheme://host:port" entries separated by ";").
    ''' </summary>
    Public Shared Function GetBindings() As List(Of Tuple(Of String, String, String))
        Dim result As New List(Of Tuple(Of String, String, String))
        If IsContextValid() Then
            Dim url As Uri = HttpContext.Current.Request.Url
            result.Add(Tuple.Create(url.Scheme, url.Host, url.Port.ToString()))
        End If
        For Each entry As String In GetAppSettingsValue("ek_siteBindings").Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries)
            Dim binding As Uri = Nothing
            If System.Uri.TryCreate(entry.Trim(), UriKind.Absolute, binding) Then
                result.Add(Tuple.Create(binding.Scheme, binding.Host, binding.Port.ToString()))
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' The physical path of a virtual path: through the current request when there is one,
    ''' else under PhysicalAppPath. A path ending in a slash gives a path ending in a separator.
    ''' </summary>
    Public Shared Function TellaraMapPath(ByVal Path As String) As String
        If Path Is Nothing Then Path = String.Empty
        Dim result As String
        If IsContextValid() AndAlso Not Path.Contains(":") Then
            result = HttpContext.Current.Server.MapPath(Path)
        Else
            If Path.Contains(":") OrElse Path.StartsWith("\\") Then Return Path
            Dim relative As String = Path.TrimStart("/"c, "~"c)
            result = System.IO.Path.Combine(If(PhysicalAppPath, String.Empty), relative.Replace("/"c, System.IO.Path.DirectorySeparatorChar))
        End If
        If (Path.EndsWith("/") OrElse Path.EndsWith("\")) AndAlso Not (result.EndsWith("\") OrElse result.EndsWith("/")) Then
            result &= System.IO.Path.DirectorySeparatorChar
        End If
        Return result
    End Function

    ''' <summary>"https://" when the request came over HTTPS, else "http://".</summary>
    Public Shared Function TellaraGetHttpType(ByVal RequestInfo As EkRequestInformation) As String
        If RequestInfo IsNot Nothing AndAlso String.Equals(RequestInfo.HttpsProtocol, "on", StringComparison.OrdinalIgnoreCase) Then
            Return "https://"
        End If
        Return "http://"
    End Function
#End Region

#Region "Values of collections and records"
    ''' <summary>The item under the key; DefaultValue when the collection lacks it.</summary>
    Public Shared Function GetSafeValue(ByVal cCollection As Object, ByVal Key As String, ByVal DefaultValue As Object) As Object
        If TypeOf cCollection Is Collection Then
            If DoesKeyExist(DirectCast(cCollection, Collection), Key) Then Return DirectCast(cCollection, Collection)(Key)
        ElseIf TypeOf cCollection Is IDictionary Then
            If DoesKeyExist(DirectCast(cCollection, IDictionary), Key) Then Return DirectCast(cCollection, IDictionary)(Key)
        End If
        Return DefaultValue
    End Function

    ''' <summary>The item under the key read as a Boolean; DefaultValue when it is missing.</summary>
    Public Shared Function GetSafeBooleanValue(ByVal cCollection As Object, ByVal Key As String, ByVal DefaultValue As Boolean) As Boolean
        Return ReadDbBool(GetSafeValue(cCollection, Key, Nothing), DefaultValue)
    End Function

    ''' <summary>True when the collection (or array, or list) holds at least one item.</summary>
    Public Shared Function CollectionNotEmpty(ByVal cCollection As Object) As Boolean
        If cCollection Is Nothing Then Return False
        If TypeOf cCollection Is Collection Then Return DirectCast(cCollection, Collection).Count > 0
        If TypeOf cCollection Is ICollection Then Return DirectCast(cCollection, ICollection).Count > 0
        Return False
    End Function

    ''' <summary>True when the array is Nothing or holds no item.</summary>
    Public Shared Function IsLongArrayEmpty(ByVal Values As Long()) As Boolean
        Return Values Is Nothing OrElse Values.Length = 0
    End Function

    ''' <summary>Adds the value under the key, replacing a value already there.</summary>
    Public Shared Sub AddParamToHash(ByRef Hash As Hashtable, ByVal Key As String, ByVal Value As Object)
        If Hash Is Nothing Then Hash = New Hashtable
        Hash(Key) = Value
    End Sub

    ''' <summary>True when the value is a number (Nothing and DBNull are not).</summary>
    Public Shared Function IsNumeric(ByVal Value As Object) As Boolean
        If IsDbEmpty(Value) Then Return False
        Return Microsoft.VisualBasic.Information.IsNumeric(Value)
    End Function

    Public Shared Function ReadIntegerValue(ByVal Value As Object, Optional ByVal DefaultValue As Integer = 0) As Integer
        Return ReadDbWholeNumber(Value, DefaultValue)
    End Function

    Public Shared Function ReadLongValue(ByVal Value As Object, Optional ByVal DefaultValue As Long = 0) As Long
        Return ReadDbLong(Value, DefaultValue)
    End Function

    Public Shared Function ReadDoubleValue(ByVal Value As Object, Optional ByVal DefaultValue As Double = 0.0) As Double
        Return ReadDbDouble(Value, DefaultValue)
    End Function

    Public Shared Function ReadDecimalValue(ByVal Value As Object, Optional ByVal DefaultValue As Decimal = 0D) As Decimal
        Return ReadDbDecimal(Value, DefaultValue)
    End Function

    ''' <summary>The GUID of a value as text; an empty string for Nothing or DBNull.</summary>
    Public Shared Function ConvertToGuidString(ByVal Value As Object) As String
        If IsDbEmpty(Value) Then Return String.Empty
        If TypeOf Value Is Guid Then Return DirectCast(Value, Guid).ToString()
        Dim parsed As Guid
        If Guid.TryParse(Convert.ToString(Value), parsed) Then Return parsed.ToString()
        Return Convert.ToString(Value)
    End Function

    ''' <summary>The parameter value of a text: DBNull for an empty text.</summary>
    Public Shared Function DBNullableString(ByVal Value As String) As Object
        If String.IsNullOrEmpty(Value) Then Return DBNull.Value
        Return Value
    End Function

    ''' <summary>
    ''' The text for a database parameter, cut to MaxLength characters (no limit when it is 0 or
    ''' less), trimmed when TrimValue. Nothing gives an empty string.
    ''' </summary>
    Public Shared Function GetDbString(ByVal Value As String, Optional ByVal MaxLength As Integer = -1, Optional ByVal TrimValue As Boolean = True) As String
        If Value Is Nothing Then Return String.Empty
        If TrimValue Then Value = Value.Trim()
        If MaxLength > 0 AndAlso Value.Length > MaxLength Then Value = Value.Substring(0, MaxLength)
        Return Value
    End Function

    ''' <summary>1 for True, 0 for False (a bit column's value).</summary>
    Public Shared Function GetDbBit(ByVal Value As Boolean) As Integer
        Return If(Value, 1, 0)
    End Function

    ''' <summary>1 for True, 0 for False.</summary>
    Public Shared Function ConvertToInt(ByVal Value As Boolean) As Integer
        Return If(Value, 1, 0)
    End Function

    ''' <summary>True when the bit (a mask such as 1, 2, 4) is set in the value.</summary>
    Public Shared Function GetBit(ByVal Value As Object, ByVal Bit As Integer) As Boolean
        Return (ReadDbLong(Value) And CLng(Bit)) <> 0
    End Function

    ''' <summary>True for "yes", "y", "true", "on" and "1", whatever their case.</summary>
    Public Shared Function GetBoolFromYesNo(ByVal Value As String) As Boolean
        If Value Is Nothing Then Return False
        Select Case Value.Trim().ToLowerInvariant()
            Case "yes", "y", "true", "on", "1"
                Return True
        End Select
        Return False
    End Function

    ''' <summary>The list of an enumeration's values, in their order.</summary>
    Public Shared Function EnumToList(Of T)() As List(Of T)
        Dim enumType As Type = GetType(T)
        If Not enumType.IsEnum Then Throw New ArgumentException("T must be of type System.Enum")
        Dim result As New List(Of T)
        For Each value As Object In [Enum].GetValues(enumType)
            result.Add(DirectCast(value, T))
        Next
        Return result
    End Function

    ''' <summary>The status of an item from its status letter (A, O, I, S, M, P, T, E).</summary>
    Public Shared Function GetItemStatusEnum(ByVal Status As String) As EkEnumeration.ItemStatus
        Select Case UCase(Trim(Status & ""))
            Case "A"
                Return EkEnumeration.ItemStatus.Approved
            Case "O"
                Return EkEnumeration.ItemStatus.CheckedOut
            Case "I"
                Return EkEnumeration.ItemStatus.CheckedIn
            Case "S", "T"
                Return EkEnumeration.ItemStatus.Submitted
            Case "M"
                Return EkEnumeration.ItemStatus.PendingDelete
            Case "P"
                Return EkEnumeration.ItemStatus.PendingStart
            Case "E"
                Return EkEnumeration.ItemStatus.Expired
        End Select
        Return EkEnumeration.ItemStatus.All
    End Function

    ''' <summary>The display name of a product attribute's data type.</summary>
    Public Shared Function attributeTypeMap(ByVal DataType As Object) As String
        If DataType Is Nothing Then Return String.Empty
        Dim name As String = DataType.ToString()
        Select Case name.ToLowerInvariant()
            Case "string", "text"
                Return "Text"
            Case "number", "numeric", "int", "integer", "long", "decimal", "double"
                Return "Number"
            Case "date", "datetime"
                Return "Date"
            Case "boolean", "bool", "yesno"
                Return "Yes or No"
        End Select
        Return name
    End Function

    ''' <summary>EkConstants.IsNonFormattedContentAllowed.</summary>
    Public Shared Function IsNonFormattedContentAllowed(ByVal XmlConfigs As XmlConfigData()) As Boolean
        Return EkConstants.IsNonFormattedContentAllowed(XmlConfigs)
    End Function
#End Region

#Region "Settings stored as numbers or text"
    ''' <summary>A toolbar setting read from the stored "Name=1;Name=0" text; False when absent.</summary>
    Public Shared Function pGetToolBarValue(ByVal ConfigDefault As String, ByVal Name As String) As Boolean
        If String.IsNullOrEmpty(ConfigDefault) Then Return False
        For Each pair As String In ConfigDefault.Split(";"c)
            Dim parts As String() = pair.Split(New Char() {"="c}, 2)
            If parts.Length = 2 AndAlso String.Equals(parts(0).Trim(), Name, StringComparison.OrdinalIgnoreCase) Then
                Return ReadDbBool(parts(1), False)
            End If
        Next
        Return False
    End Function

    ''' <summary>The toolbar settings of the items as the "Name=1;Name=0" text pGetToolBarValue reads.</summary>
    Public Shared Function ConvertToolBarValues(ByVal Items As Object) As String
        Dim parts As New List(Of String)
        For Each key As String In ToolBarKeys
            Dim value As Object = GetSafeValue(Items, key, False)
            parts.Add(key & "=" & If(ReadDbBool(value, False), "1", "0"))
        Next
        Return String.Join(";", parts.ToArray())
    End Function

    ''' <summary>Payment options as bits: 1 PayPal, 2 Google Checkout.</summary>
    Public Shared Function GetIntegerFromPaymentSettings(ByVal Settings As PaymentSettingsData) As Integer
        If Settings Is Nothing Then Return 0
        Return GetIntegerFromBooleanList(New List(Of Boolean) From {Settings.PayPal, Settings.GoogleCheckout})
    End Function

    ''' <summary>The payment options of their bits (see GetIntegerFromPaymentSettings).</summary>
    Public Shared Function GetPaymentSettings(ByVal Value As Integer) As PaymentSettingsData
        Dim flags As List(Of Boolean) = GetBooleanListFromInteger(Value)
        Dim result As New PaymentSettingsData
        result.PayPal = flags(0)
        result.GoogleCheckout = flags(1)
        Return result
    End Function

    ''' <summary>A number whose bit i is set when item i of the list is True.</summary>
    Public Shared Function GetIntegerFromBooleanList(ByVal Values As List(Of Boolean)) As Integer
        Dim result As Integer = 0
        If Values Is Nothing Then Return 0
        For i As Integer = 0 To Math.Min(Values.Count, 31) - 1
            If Values(i) Then result = result Or (1 << i)
        Next
        Return result
    End Function

    ''' <summary>The 31 bits of a number as a list (item i is bit i).</summary>
    Public Shared Function GetBooleanListFromInteger(ByVal Value As Integer) As List(Of Boolean)
        Dim result As New List(Of Boolean)
        For i As Integer = 0 To 30
            result.Add((Value And (1 << i)) <> 0)
        Next
        Return result
    End Function

    ''' <summary>
    ''' The LDAP settings stored in the site's domain text: the server part
    ''' ("server&lt;/p&gt;port&lt;/p&gt;server type&lt;/p&gt;encryption&lt;/p&gt;attribute"), "&lt;/server&gt;",
    ''' the base's parts separated by "&lt;/&gt;" (e.g. "ou=sales&lt;/&gt;o=corp"), then optional
    ''' "&lt;/server&gt;" and the root DSE.
    ''' </summary>
    Public Shared Function GetLDAPSettings(ByVal Domain As String) As LDAPSettingsData
        Dim result As New LDAPSettingsData
        If String.IsNullOrEmpty(Domain) Then Return result
        result.ConnectionString = Domain
        Dim nodes As String() = Split(Domain, "</server>")
        Dim serverParts As String() = Split(nodes(0), "</p>")
        result.Server = serverParts(0)
        If serverParts.Length > 1 AndAlso IsNumeric(serverParts(1)) Then result.Port = CInt(serverParts(1))
        If serverParts.Length > 2 AndAlso IsNumeric(serverParts(2)) Then result.ServerType = CType(CInt(serverParts(2)), EkEnumeration.LDAPServerType)
        If serverParts.Length > 3 AndAlso IsNumeric(serverParts(3)) Then result.EncryptionType = CType(CInt(serverParts(3)), EkEnumeration.LDAPEncryptionType)
        If serverParts.Length > 4 AndAlso serverParts(4).Length > 0 Then result.Attribute = serverParts(4)
        If nodes.Length > 1 Then
            Dim baseParts As New List(Of String)
            For Each part As String In Split(nodes(1), "</>")
                If part.Length > 0 Then baseParts.Add(part)
            Next
            result.Paths = baseParts
            result.Base = String.Join(",", baseParts.ToArray())
            If baseParts.Count > 0 AndAlso baseParts(0).StartsWith("ou=", StringComparison.OrdinalIgnoreCase) Then
                result.BaseType = EkEnumeration.LDAPBaseType.OU
            ElseIf baseParts.Count > 0 AndAlso baseParts(0).StartsWith("o=", StringComparison.OrdinalIgnoreCase) Then
                result.BaseType = EkEnumeration.LDAPBaseType.O
            Else
                result.BaseType = EkEnumeration.LDAPBaseType.Domain
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' True when Active Directory sign-in applies to the user type: the site's setting is 1 (AD
    ''' enabled), and the user is a CMS user, or a membership user while membership users are
    ''' directory users too.
    ''' </summary>
    Public Shared Function ADAuthenticationEnabledForUserType(ByVal UserType As EkEnumeration.UserTypes, ByVal AuthenticationSetting As Integer, ByVal MembershipUserInDirectory As Boolean) As Boolean
        Return AuthenticationSetting = CInt(EkConstants.g_lADAuthEnabled) AndAlso DirectoryAppliesTo(UserType, MembershipUserInDirectory)
    End Function

    ''' <summary>As ADAuthenticationEnabledForUserType, for LDAP (setting 2).</summary>
    Public Shared Function LDAPAuthenticationEnabledForUserType(ByVal UserType As EkEnumeration.UserTypes, ByVal AuthenticationSetting As Integer, ByVal MembershipUserInDirectory As Boolean) As Boolean
        Return AuthenticationSetting = CInt(EkConstants.g_lLDAPAuthEnabled) AndAlso DirectoryAppliesTo(UserType, MembershipUserInDirectory)
    End Function

    Private Shared Function DirectoryAppliesTo(ByVal UserType As EkEnumeration.UserTypes, ByVal MembershipUserInDirectory As Boolean) As Boolean
        If UserType = EkEnumeration.UserTypes.MemberShipType Then Return MembershipUserInDirectory
        Return True
    End Function
#End Region
#Region "Dates"
    ''' <summary>
    ''' A select-list item for a date column, as ISO text ("yyyy-mm-dd hh:mi:ss.mmm") that is
    ''' empty (on Oracle, which has no empty text, NULL) when the column is NULL, so callers can compare it with "" and ReadDbDate reads
    ''' it back. It is named by the alias, or by the column's name followed by "_date" when no
    ''' alias is given ("content.go_live" gives go_live_date).
    ''' </summary>
    Public Shared Function GetDateRequest(ByVal ColumnName As String, Optional ByVal AliasName As String = "", Optional ByVal ProviderName As String = "") As String
        If String.IsNullOrEmpty(AliasName) Then
            AliasName = ColumnName.Substring(ColumnName.LastIndexOf("."c) + 1) & "_date"
        End If
        If Not String.IsNullOrEmpty(ProviderName) AndAlso ProviderName.IndexOf("Oracle", StringComparison.OrdinalIgnoreCase) >= 0 Then
            Return "TO_CHAR(" & ColumnName & ", 'YYYY-MM-DD HH24:MI:SS') AS " & AliasName
        End If
        Return "ISNULL(CONVERT(varchar(23), " & ColumnName & ", 121), '') AS " & AliasName
    End Function

    ''' <summary>A date as an SQL literal for the provider (Oracle's TO_DATE, else a quoted ISO text).</summary>
    Public Shared Function FormatDate(ByVal Value As DateTime, ByVal ProviderName As String) As String
        Dim text As String = Value.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
        If Not String.IsNullOrEmpty(ProviderName) AndAlso ProviderName.IndexOf("Oracle", StringComparison.OrdinalIgnoreCase) >= 0 Then
            Return "TO_DATE('" & text & "', 'YYYY-MM-DD HH24:MI:SS')"
        End If
        Return "'" & text & "'"
    End Function

    ''' <summary>A database date as text in the current culture; empty for no date (Nothing, DBNull, MinValue).</summary>
    Public Shared Function FormatDBDate(ByVal Value As Object) As String
        Dim result As DateTime = ReadDbDate(Value)
        If result = DateTime.MinValue Then Return String.Empty
        Return result.ToString()
    End Function

    ''' <summary>A database date as a Date; an empty string for Nothing, DBNull and text that is no date.</summary>
    Public Shared Function GetDateValue(ByVal Value As Object) As Object
        If IsDbEmpty(Value) Then Return String.Empty
        Dim result As DateTime = ReadDbDate(Value)
        If result = DateTime.MinValue AndAlso Not TypeOf Value Is DateTime Then Return String.Empty
        Return result
    End Function

    ''' <summary>A start date: the value's date, DateTime.MinValue when there is none.</summary>
    Public Shared Function GetStartDate(ByVal Value As Object) As DateTime
        Return ReadDbDate(Value)
    End Function

    ''' <summary>An end date: the value's date, DateTime.MaxValue when there is none (no end).</summary>
    Public Shared Function GetEndDate(ByVal Value As Object) As DateTime
        Dim result As DateTime = ReadDbDate(Value)
        If result = DateTime.MinValue Then Return DateTime.MaxValue
        Return result
    End Function

    ''' <summary>
    ''' A UTC date in the user's time zone. The zone is the browser's offset in minutes (UTC
    ''' minus local, as JavaScript's getTimezoneOffset gives it) or a Windows time zone id; an
    ''' empty zone or "-1" leaves the date as it is.
    ''' </summary>
    Public Shared Function ConvertDateTimeUtcToClient(ByVal Value As DateTime, ByVal TimeZone As String) As DateTime
        If String.IsNullOrEmpty(TimeZone) OrElse TimeZone = "-1" OrElse Value = DateTime.MinValue OrElse Value = DateTime.MaxValue Then Return Value
        Dim offset As Double
        If Double.TryParse(TimeZone, NumberStyles.Float, CultureInfo.InvariantCulture, offset) Then
            Return DateTime.SpecifyKind(Value, DateTimeKind.Unspecified).AddMinutes(-offset)
        End If
        Try
            Return TimeZoneInfo.ConvertTimeFromUtc(DateTime.SpecifyKind(Value, DateTimeKind.Unspecified), TimeZoneInfo.FindSystemTimeZoneById(TimeZone))
        Catch ex As Exception
            Return Value
        End Try
    End Function

    ''' <summary>A date of a value in the language's culture; Nothing when it is no date.</summary>
    Public Shared Function ConvertDateTime(ByVal Value As Object, ByVal LanguageId As Integer) As Nullable(Of DateTime)
        If IsDbEmpty(Value) Then Return Nothing
        If TypeOf Value Is DateTime Then Return CDate(Value)
        Dim parsed As DateTime
        If DateTime.TryParse(Convert.ToString(Value), GetCultureInfo(LanguageId.ToString()), DateTimeStyles.None, parsed) Then Return parsed
        If DateTime.TryParse(Convert.ToString(Value), parsed) Then Return parsed
        Return Nothing
    End Function

    ''' <summary>
    ''' A date for display: converted to the user's time zone and written in the culture of the
    ''' language (an LCID); empty for no date.
    ''' </summary>
    Public Shared Function FormatDisplayDate(ByVal Value As Object, ByVal LanguageId As Integer, ByVal TimeZone As String) As String
        Dim result As DateTime = ReadDbDate(Value)
        If result = DateTime.MinValue OrElse result = DateTime.MaxValue Then Return String.Empty
        Return ConvertDateTimeUtcToClient(result, TimeZone).ToString(GetCultureInfo(LanguageId.ToString()))
    End Function

    ''' <summary>A date for display in the user's time zone, written in the current culture; empty for no date.</summary>
    Public Shared Function FormatDisplayDate(ByVal Value As Object, ByVal TimeZone As String) As String
        Return FormatDisplayDate(Value, CultureInfo.CurrentCulture.LCID, TimeZone)
    End Function

    ''' <summary>A date for display in the time zone of the request's user, written in the current culture; empty for no date.</summary>
    Public Shared Function FormatDisplayDate(ByVal Value As Object, ByVal RequestInfo As EkRequestInformation) As String
        Return FormatDisplayDate(Value, RequestInfo.UserTimeZone)
    End Function

    ''' <summary>A date for display in the user's time zone, in the given format (the current culture's when empty); empty for no date.</summary>
    Public Shared Function FormatDisplayDate(ByVal Value As Object, ByVal TimeZone As String, ByVal Format As String) As String
        If String.IsNullOrEmpty(Format) Then Return FormatDisplayDate(Value, TimeZone)
        Dim result As DateTime = ReadDbDate(Value)
        If result = DateTime.MinValue OrElse result = DateTime.MaxValue Then Return String.Empty
        Return ConvertDateTimeUtcToClient(result, TimeZone).ToString(Format)
    End Function

    ''' <summary>A date as an XML element: its ISO text, with year, month, day, hour, minute and second attributes.</summary>
    Public Shared Function GetDateXML(ByVal Value As DateTime, ByVal TagName As String) As String
        Return String.Format(CultureInfo.InvariantCulture, "<{0} year=""{1}"" month=""{2}"" day=""{3}"" hour=""{4}"" minute=""{5}"" second=""{6}"">{7}</{0}>", _
            TagName, Value.Year, Value.Month, Value.Day, Value.Hour, Value.Minute, Value.Second, Value.ToString("s", CultureInfo.InvariantCulture))
    End Function

    ''' <summary>A date in RFC 822 form (RSS pubDate), in GMT.</summary>
    Public Shared Function BuildDateRFC822(ByVal Value As DateTime) As String
        If Value.Kind = DateTimeKind.Local Then Value = Value.ToUniversalTime()
        Return Value.ToString("r", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Fills the date formatting collection: "DateString" (the short date pattern),
    ''' "FormatString" (the long date pattern) and "MonthNameString" (the English month
    ''' abbreviations, separated by commas, after an empty first entry so that entry n is month n).
    ''' </summary>
    Public Shared Function GetDateStrings(ByVal DateFormattingInfo As Collection) As Collection
        Dim result As New Collection
        Dim english As DateTimeFormatInfo = CultureInfo.GetCultureInfo("en-US").DateTimeFormat
        result.Add(english.ShortDatePattern, "DateString")
        result.Add(english.LongDatePattern, "FormatString")
        Dim months As New List(Of String) From {String.Empty}
        For i As Integer = 0 To 11
            months.Add(english.AbbreviatedMonthNames(i))
        Next
        result.Add(String.Join(",", months.ToArray()), "MonthNameString")
        Return result
    End Function

    ''' <summary>How long ago the date (UTC) was, in words ("5 minutes ago").</summary>
    Public Shared Function GetTimeLapse(ByVal Value As DateTime, ByVal RequestInfo As EkRequestInformation) As String
        Dim span As TimeSpan = DateTime.UtcNow - Value
        If span.TotalSeconds < 0 Then span = TimeSpan.Zero
        If span.TotalMinutes < 1 Then Return "less than a minute ago"
        If span.TotalHours < 1 Then Return Plural(CInt(Math.Floor(span.TotalMinutes)), "minute") & " ago"
        If span.TotalDays < 1 Then Return Plural(CInt(Math.Floor(span.TotalHours)), "hour") & " ago"
        If span.TotalDays < 30 Then Return Plural(CInt(Math.Floor(span.TotalDays)), "day") & " ago"
        If span.TotalDays < 365 Then Return Plural(CInt(Math.Floor(span.TotalDays / 30)), "month") & " ago"
        Return Plural(CInt(Math.Floor(span.TotalDays / 365)), "year") & " ago"
    End Function

    Private Shared Function Plural(ByVal count As Integer, ByVal unit As String) As String
        Return count.ToString(CultureInfo.InvariantCulture) & " " & unit & If(count = 1, "", "s")
    End Function
#End Region

#Region "Numbers"
    ''' <summary>Part divided by whole; 0 when the whole is 0.</summary>
    Public Shared Function GetRatio(ByVal Part As Double, ByVal Whole As Double) As Double
        If Whole = 0 Then Return 0
        Return Part / Whole
    End Function

    ''' <summary>Part as a percentage of whole; 0 when the whole is 0.</summary>
    Public Shared Function GetPercent(ByVal Part As Double, ByVal Whole As Double) As Single
        If Whole = 0 Then Return 0
        Return Part / Whole * 100.0
    End Function

    ''' <summary>An amount as currency in the culture ("en-US", or an LCID).</summary>
    Public Shared Function FormatCurrency(ByVal Value As Decimal, ByVal CultureCode As String) As String
        Return Value.ToString("C", GetCultureInfo(CultureCode))
    End Function

    ''' <summary>A fraction (0.15) as a percentage text (15 %) in the culture.</summary>
    Public Shared Function FormatPercent(ByVal Value As Decimal, ByVal CultureCode As String) As String
        Return Value.ToString("P", GetCultureInfo(CultureCode))
    End Function

    ''' <summary>The currency symbol of the culture.</summary>
    Public Shared Function GetCurrencyCharacter(ByVal CultureCode As String) As String
        Return GetCultureInfo(CultureCode).NumberFormat.CurrencySymbol
    End Function

    ''' <summary>A random whole number from MinValue up to (not including) MaxValue.</summary>
    Public Shared Function Random(ByVal MinValue As Integer, ByVal MaxValue As Integer) As Integer
        SyncLock RandomSource
            Return RandomSource.Next(MinValue, MaxValue)
        End SyncLock
    End Function

    ''' <summary>The standard deviation of the values; their mean is returned in Mean.</summary>
    Public Shared Function StdDev(ByVal Values As Double(), ByRef Mean As Double) As Double
        Mean = 0
        If Values Is Nothing OrElse Values.Length = 0 Then Return 0
        Dim sum As Double = 0
        For Each v As Double In Values
            sum += v
        Next
        Mean = sum / Values.Length
        Dim squares As Double = 0
        For Each v As Double In Values
            squares += (v - Mean) * (v - Mean)
        Next
        Return Math.Sqrt(squares / Values.Length)
    End Function

    ''' <summary>
    ''' A weight from 1 to 5 (as a tag cloud shows it) of a value among values of the mean and
    ''' standard deviation: 3 at the mean, one step for each half deviation away from it.
    ''' </summary>
    Public Shared Function NormalizeWeight(ByVal Value As Double, ByVal Mean As Double, ByVal StdDev As Double) As Integer
        If StdDev = 0 Then Return 3
        Dim steps As Integer = CInt(Math.Round((Value - Mean) / (StdDev / 2)))
        Return Math.Max(1, Math.Min(5, 3 + steps))
    End Function
#End Region
#Region "Text and HTML"
    ''' <summary>The text with XML's five special characters escaped; empty for Nothing.</summary>
    Public Shared Function XmlSafe(ByVal Value As String) As String
        If Value Is Nothing Then Return String.Empty
        Return Value.Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;").Replace("'", "&apos;")
    End Function

    ''' <summary>The text with the characters a browser reads as markup (&amp; &lt; &gt; ") encoded.</summary>
    Public Shared Function BrowserEncode(ByVal Value As String) As String
        If Value Is Nothing Then Return String.Empty
        Return Value.Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;")
    End Function

    ''' <summary>
    ''' The text made safe to place inside a quoted JavaScript or JSON string: backslashes,
    ''' quotes and line breaks escaped. Nothing gives an empty string.
    ''' </summary>
    Public Shared Function NormalizeData(ByVal Value As String) As String
        If Value Is Nothing Then Return String.Empty
        Return Value.Replace("\", "\\").Replace("""", "\""").Replace("'", "\'").Replace(vbCr, "\r").Replace(vbLf, "\n").Replace(vbTab, "\t")
    End Function

    ''' <summary>The text without its HTML tags (the entities stay).</summary>
    Public Shared Function RemoveHTML(ByVal Value As String) As String
        If String.IsNullOrEmpty(Value) Then Return String.Empty
        Dim result As String = Regex.Replace(Value, "<(script|style)[^>]*>.*?</\1\s*>", String.Empty, RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        Return Regex.Replace(result, "<[^>]*>", String.Empty)
    End Function

    ''' <summary>The plain text of HTML: tags removed, entities decoded, white space collapsed.</summary>
    Public Shared Function StripHTML(ByVal Value As String) As String
        Return Regex.Replace(HtmlDecode(RemoveHTML(Value)), "\s+", " ").Trim()
    End Function

    ''' <summary>The text of content that the search index takes: its plain text.</summary>
    Public Shared Function GetContentTextToIndex(ByVal Value As String) As String
        Return StripHTML(Value)
    End Function

    ''' <summary>The searchable text of content: plain text in lower case.</summary>
    Public Shared Function CreateSearchText(ByRef Value As String) As String
        Return StripHTML(Value).ToLowerInvariant()
    End Function

    ''' <summary>Search words with their white space collapsed and the characters SQL full-text search rejects removed.</summary>
    Public Shared Function pNormalizeSearchText(ByVal Value As String) As String
        If Value Is Nothing Then Return String.Empty
        Return Regex.Replace(Regex.Replace(Value, "[\[\]\(\)\{\}\|\\\^~;]", " "), "\s+", " ").Trim()
    End Function

    ''' <summary>The first words of the HTML's text, up to 50 words, ending in "..." when cut.</summary>
    Public Shared Function AutoSummary(ByVal Html As String) As String
        Dim words As String() = StripHTML(Html).Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
        Dim count As Integer = 50
        If words.Length <= count Then Return String.Join(" ", words)
        Return String.Join(" ", words, 0, count) & "..."
    End Function

    ''' <summary>The text cut to MaxLength characters, back to the last splitter before the cut.</summary>
    Public Shared Function TrimToLastWholeWord(ByVal Value As String, ByVal Splitter As String, ByVal MaxLength As Integer) As String
        If Value Is Nothing Then Return String.Empty
        If Value.Length <= MaxLength Then Return Value
        Dim cut As String = Value.Substring(0, MaxLength)
        If String.IsNullOrEmpty(Splitter) Then Return cut
        Dim lastSplit As Integer = cut.LastIndexOf(Splitter, StringComparison.Ordinal)
        If lastSplit > 0 Then Return cut.Substring(0, lastSplit)
        Return cut
    End Function

    ''' <summary>"HTTP_HOST" or "http host" as "httpHost" (as "HttpHost" when UpperFirst).</summary>
    Public Shared Function ToCamelCase(ByVal Value As String, ByVal UpperFirst As Boolean) As String
        If String.IsNullOrEmpty(Value) Then Return String.Empty
        Dim sb As New StringBuilder()
        For Each word As String In Regex.Split(Value, "[^A-Za-z0-9]+")
            If word.Length = 0 Then Continue For
            Dim lower As String = word.ToLowerInvariant()
            If sb.Length = 0 AndAlso Not UpperFirst Then
                sb.Append(lower)
            Else
                sb.Append(Char.ToUpperInvariant(lower(0))).Append(lower.Substring(1))
            End If
        Next
        Return sb.ToString()
    End Function

    ''' <summary>The text as a valid HTML/XML id: characters other than letters, digits, "_" and "-" become "_", and a leading digit gets "_" before it.</summary>
    Public Shared Function FixId(ByVal Value As String) As String
        If String.IsNullOrEmpty(Value) Then Return String.Empty
        Dim result As String = Regex.Replace(Value, "[^A-Za-z0-9_\-]", "_")
        If Char.IsDigit(result(0)) OrElse result(0) = "-"c Then result = "_" & result
        Return result
    End Function

    ''' <summary>True when the text has the form of an e-mail address.</summary>
    Public Shared Function IsEmailFormatValid(ByVal Email As String) As Boolean
        If String.IsNullOrEmpty(Email) Then Return False
        Return Regex.IsMatch(Email.Trim(), "^[^@\s]+@[^@\s]+\.[^@\s]+$")
    End Function

    ''' <summary>
    ''' Encodes (Encode True) or decodes (False) a setting kept as Base64 text. Text that is no
    ''' Base64 decodes to itself, so a plain value in the settings also works.
    ''' </summary>
    Public Shared Function EncodeString(ByVal Encode As Boolean, ByVal Value As String) As String
        If String.IsNullOrEmpty(Value) Then Return String.Empty
        If Encode Then Return Convert.ToBase64String(Encoding.UTF8.GetBytes(Value))
        Try
            Return Encoding.UTF8.GetString(Convert.FromBase64String(Value))
        Catch ex As FormatException
            Return Value
        End Try
    End Function

    ''' <summary>Decodes a setting kept as Base64 text (EncodeString(False, Value)).</summary>
    Public Shared Function EncodeString(ByVal Value As String) As String
        Return EncodeString(False, Value)
    End Function

    ''' <summary>All messages of validation results, one a line.</summary>
    Public Shared Function GetAllValidationMessages(ByVal Results As IEnumerable) As String
        Dim messages As New List(Of String)
        If Results IsNot Nothing Then
            For Each result As Object In Results
                messages.Add(CStr(result.Message))
            Next
        End If
        Return String.Join(Environment.NewLine, messages.ToArray())
    End Function

    ''' <summary>The message of the first validation result; empty when there is none.</summary>
    Public Shared Function GetFirstValidationMessage(ByVal Results As IEnumerable) As String
        If Results IsNot Nothing Then
            For Each result As Object In Results
                Return CStr(result.Message)
            Next
        End If
        Return String.Empty
    End Function
#End Region

#Region "Links"
    ''' <summary>An external link without a scheme ("www.example.com") gets "http://"; other links stay.</summary>
    Public Shared Function FixExternalHyperlink(ByVal Url As String) As String
        If String.IsNullOrEmpty(Url) Then Return String.Empty
        Dim trimmed As String = Url.Trim()
        If trimmed.StartsWith("/") OrElse trimmed.StartsWith("#") OrElse trimmed.StartsWith("~") OrElse trimmed.StartsWith(".") OrElse Regex.IsMatch(trimmed, "^[A-Za-z][A-Za-z0-9+.\-]*:") Then Return trimmed
        If trimmed.StartsWith("www.", StringComparison.OrdinalIgnoreCase) OrElse Regex.IsMatch(trimmed, "^[^/?#]+\.[A-Za-z]{2,}(/|$)") AndAlso Not Regex.IsMatch(trimmed, "^[^/?#]+\.(aspx?|html?|php|jsp)(\?|$)", RegexOptions.IgnoreCase) Then
            Return "http://" & trimmed
        End If
        Return trimmed
    End Function

    ''' <summary>Makes the root-relative links (href and src starting with "/") of the HTML absolute on the host.</summary>
    Public Shared Function FixHyperlink(ByVal Html As String, ByVal HostUrl As String) As String
        If String.IsNullOrEmpty(Html) OrElse String.IsNullOrEmpty(HostUrl) Then Return Html
        Dim host As String = HostUrl.TrimEnd("/"c)
        If Not Regex.IsMatch(host, "^[A-Za-z]+://") Then host = "http://" & host
        Return Regex.Replace(Html, "(href|src)\s*=\s*([""'])/(?!/)", "$1=$2" & host.Replace("$", "$$") & "/", RegexOptions.IgnoreCase)
    End Function

    ''' <summary>Turns the web addresses in the text into links (opening in a new window).</summary>
    Public Shared Function ConvertUrls(ByVal Text As String) As String
        If String.IsNullOrEmpty(Text) Then Return String.Empty
        Return Regex.Replace(Text, "(?<![""'=>])\b((https?://|www\.)[^\s<]+[^\s<.,;:!?)\]""'])", _
            Function(m As Match) "<a href=""" & If(m.Value.StartsWith("www.", StringComparison.OrdinalIgnoreCase), "http://", "") & m.Value & """ target=""_blank"">" & m.Value & "</a>", RegexOptions.IgnoreCase)
    End Function

    ''' <summary>
    ''' Replaces the absolute links to the multi-site domains (production and staging, http and
    ''' https) in the HTML and the teaser by root-relative ones.
    ''' </summary>
    Public Shared Sub RevertLinks(ByRef Html As String, ByRef Teaser As String, ByVal Sites As List(Of FolderDomainData))
        If Sites Is Nothing Then Return
        For Each site As FolderDomainData In Sites
            If site Is Nothing Then Continue For
            For Each domain As String In New String() {site.DomainProduction, site.DomainStaging}
                If String.IsNullOrEmpty(domain) Then Continue For
                Dim pattern As String = "https?://" & Regex.Escape(domain.Trim().TrimEnd("/"c)) & "/"
                If Html IsNot Nothing Then Html = Regex.Replace(Html, pattern, "/", RegexOptions.IgnoreCase)
                If Teaser IsNot Nothing Then Teaser = Regex.Replace(Teaser, pattern, "/", RegexOptions.IgnoreCase)
            Next
        Next
    End Sub

    ''' <summary>
    ''' The link on another domain: the domain host with the link under it (the site path taken
    ''' off the link); the link as it is when there is no domain host or it is the current host.
    ''' </summary>
    Public Shared Function QualifyForDomainURL(ByVal Host As String, ByVal DomainHost As String, ByVal SitePath As String, ByVal Link As String) As String
        If String.IsNullOrEmpty(DomainHost) OrElse String.Equals(Host, DomainHost, StringComparison.OrdinalIgnoreCase) Then Return Link
        Dim relative As String = If(Link, String.Empty)
        If Not String.IsNullOrEmpty(SitePath) AndAlso relative.StartsWith(SitePath, StringComparison.OrdinalIgnoreCase) Then
            relative = relative.Substring(SitePath.Length)
        End If
        Dim domain As String = DomainHost.TrimEnd("/"c)
        If Not Regex.IsMatch(domain, "^[A-Za-z]+://") Then domain = "http://" & domain
        Return QualifyURL(domain & "/", relative)
    End Function

    ''' <summary>The file under the site path, unless it is already absolute or root-relative.</summary>
    Public Shared Function AppendSitePathToFile(ByVal FileName As String, ByVal SitePath As String) As String
        If String.IsNullOrEmpty(FileName) Then Return String.Empty
        If FileName.StartsWith("/") OrElse IsURL(FileName) Then Return FileName
        Return QualifyURL(SitePath, FileName)
    End Function

    ''' <summary>
    ''' A content's image path for the page: under the site path when relative; the work area's
    ''' blank image (AppImgPath + "spacer.gif") when the content has none.
    ''' </summary>
    Public Shared Function AppendSitePathToContentImage(ByVal Image As String, ByVal SitePath As String, ByVal AppImgPath As String) As String
        If String.IsNullOrEmpty(Image) Then Return QualifyURL(AppImgPath, "spacer.gif")
        Return AppendSitePathToFile(Image, SitePath)
    End Function

    ''' <summary>The link to an asset's content: the work area's DownloadAsset.aspx with its id and language.</summary>
    Public Shared Function GetAssetQuickLink(ByVal ApplicationPath As String, ByVal ContentId As Long, ByVal LanguageId As Integer) As String
        Return QualifyURL(ApplicationPath, "DownloadAsset.aspx?id=" & ContentId.ToString() & "&LangType=" & LanguageId.ToString())
    End Function

    ''' <summary>
    ''' The link that opens an Office document in its program (ms-word:, ms-excel:,
    ''' ms-powerpoint:, ms-visio:), for editing ("ofe") when ForEdit, else for viewing ("ofv").
    ''' </summary>
    Public Shared Function GetOfficeLink(ByVal FileUri As String, ByVal ForEdit As Boolean) As String
        If String.IsNullOrEmpty(FileUri) Then Return String.Empty
        Dim path As String = FileUri
        Dim q As Integer = path.IndexOfAny(New Char() {"?"c, "#"c})
        If q >= 0 Then path = path.Substring(0, q)
        Dim scheme As String
        Select Case System.IO.Path.GetExtension(path).ToLowerInvariant()
            Case ".doc", ".docx", ".docm", ".dot", ".dotx", ".rtf"
                scheme = "ms-word"
            Case ".xls", ".xlsx", ".xlsm", ".xlsb", ".xlt", ".xltx", ".csv"
                scheme = "ms-excel"
            Case ".ppt", ".pptx", ".pptm", ".pps", ".ppsx", ".pot", ".potx"
                scheme = "ms-powerpoint"
            Case ".vsd", ".vsdx"
                scheme = "ms-visio"
            Case Else
                Return FileUri
        End Select
        Return scheme & If(ForEdit, ":ofe|u|", ":ofv|u|") & FileUri
    End Function

    ''' <summary>
    ''' The query string ("?a=1&amp;b=2") of the current parameters with the named ones set to the
    ''' given values (added when missing).
    ''' </summary>
    Public Shared Function GetUrl(ByVal Names As String(), ByVal Values As String(), ByVal Query As System.Collections.Specialized.NameValueCollection) As String
        Dim result As New System.Collections.Specialized.NameValueCollection()
        If Query IsNot Nothing Then result.Add(Query)
        If Names IsNot Nothing Then
            For i As Integer = 0 To Names.Length - 1
                result(Names(i)) = If(Values IsNot Nothing AndAlso i < Values.Length, Values(i), String.Empty)
            Next
        End If
        Dim parts As New List(Of String)
        For Each key As String In result.AllKeys
            If key Is Nothing Then Continue For
            parts.Add(HttpUtility.UrlEncode(key) & "=" & HttpUtility.UrlEncode(result(key)))
        Next
        If parts.Count = 0 Then Return String.Empty
        Return "?" & String.Join("&", parts.ToArray())
    End Function

    ''' <summary>The page's server form: the control itself, its form ancestor, or the page's form.</summary>
    Public Shared Function FindForm(ByVal Control As System.Web.UI.Control) As System.Web.UI.HtmlControls.HtmlForm
        Dim current As System.Web.UI.Control = Control
        While current IsNot Nothing
            If TypeOf current Is System.Web.UI.HtmlControls.HtmlForm Then Return DirectCast(current, System.Web.UI.HtmlControls.HtmlForm)
            current = current.Parent
        End While
        If Control IsNot Nothing AndAlso Control.Page IsNot Nothing Then Return Control.Page.Form
        Return Nothing
    End Function
#End Region

#Region "Hashes"
    ''' <summary>The Base64 SHA-384 hash of the text's UTF-8 bytes.</summary>
    Public Shared Function EncryptSHA384(ByVal Value As String) As String
        Using sha As SHA384 = SHA384.Create()
            Return Convert.ToBase64String(sha.ComputeHash(Encoding.UTF8.GetBytes(If(Value, String.Empty))))
        End Using
    End Function

    ''' <summary>A password's hash: SHA-384 (EncryptSHA384), or SHA-1 in Base64 with UseLegacyHash.</summary>
    Public Shared Function HashPassword(ByVal Password As String, ByVal UseLegacyHash As Boolean) As String
        If UseLegacyHash Then
            Using sha As SHA1 = SHA1.Create()
                Return Convert.ToBase64String(sha.ComputeHash(Encoding.UTF8.GetBytes(If(Password, String.Empty))))
            End Using
        End If
        Return EncryptSHA384(Password)
    End Function

    ''' <summary>True when First, the stored hash, is the hash (either kind) of Second, the password.</summary>
    Public Shared Function VerifyHash(ByVal First As String, ByVal Second As String) As Boolean
        If First Is Nothing OrElse Second Is Nothing Then Return False
        Return First = HashPassword(Second, False) OrElse First = HashPassword(Second, True)
    End Function

    ''' <summary>The xxHash64 of the text's UTF-8 bytes, as 16 hexadecimal digits.</summary>
    Public Shared Function GetXXHashString(ByVal Value As String) As String
        Return K4os.Hash.xxHash.XXH64.DigestOf(Encoding.UTF8.GetBytes(If(Value, String.Empty))).ToString("x16")
    End Function

    ''' <summary>The xxHash64 of the stream's bytes (from its position to the end), 8 bytes, most significant first.</summary>
    Public Shared Function GetXXHashBytes(ByVal Stream As System.IO.Stream) As Byte()
        Using buffer As New System.IO.MemoryStream()
            Stream.CopyTo(buffer)
            Dim hash As ULong = K4os.Hash.xxHash.XXH64.DigestOf(buffer.ToArray())
            Dim bytes As Byte() = BitConverter.GetBytes(hash)
            If BitConverter.IsLittleEndian Then Array.Reverse(bytes)
            Return bytes
        End Using
    End Function
#End Region

#Region "Images"
    ''' <summary>True for an image file's extension (".jpg" or "jpg").</summary>
    Public Shared Function IsImage(ByVal Extension As String) As Boolean
        If String.IsNullOrEmpty(Extension) Then Return False
        Dim ext As String = Extension.Trim().ToLowerInvariant()
        If Not ext.StartsWith(".") Then ext = "." & ext
        Return Array.IndexOf(ImageExtensions, ext) >= 0
    End Function

    ''' <summary>True when the stream holds an image that can be read.</summary>
    Public Shared Function isImageStreamValid(ByVal Stream As System.IO.Stream) As Boolean
        If Stream Is Nothing Then Return False
        Dim start As Long = If(Stream.CanSeek, Stream.Position, 0)
        Try
            Using img As System.Drawing.Image = System.Drawing.Image.FromStream(Stream, False, True)
                Return img.Width > 0 AndAlso img.Height > 0
            End Using
        Catch ex As Exception
            Return False
        Finally
            If Stream.CanSeek Then Stream.Position = start
        End Try
    End Function

    ''' <summary>A thumbnail's path with a GIF's extension made ".png" (thumbnails of GIFs are PNGs).</summary>
    Public Shared Function CorrectThumbnailExtension(ByVal Path As String) As String
        If String.IsNullOrEmpty(Path) Then Return String.Empty
        If Path.EndsWith(".gif", StringComparison.OrdinalIgnoreCase) Then Return Path.Substring(0, Path.Length - 4) & ".png"
        Return Path
    End Function

    ''' <summary>
    ''' The thumbnail of an image path: "thumb_" before the file name (without "orig_"), in the
    ''' same folder, a GIF's thumbnail being a PNG. Empty for no image.
    ''' </summary>
    Public Shared Function GetThumbnailForContent(ByVal Image As String) As String
        If String.IsNullOrEmpty(Image) Then Return String.Empty
        Dim cut As Integer = Math.Max(Image.LastIndexOf("/"c), Image.LastIndexOf("\"c))
        Dim folder As String = Image.Substring(0, cut + 1)
        Dim name As String = Image.Substring(cut + 1)
        If name.StartsWith("thumb_", StringComparison.OrdinalIgnoreCase) Then Return CorrectThumbnailExtension(Image)
        Return CorrectThumbnailExtension(folder & "thumb_" & name.Replace("orig_", ""))
    End Function

    ''' <summary>Writes a thumbnail of the image file, fitting in the width and height; True when it was written.</summary>
    Public Shared Function CreateThumbnail(ByVal FileName As String, ByVal Destination As String, ByVal Width As Integer, ByVal Height As Integer) As Boolean
        Try
            Using source As System.Drawing.Image = System.Drawing.Image.FromFile(FileName)
                Dim scale As Double = Math.Min(Width / CDbl(source.Width), Height / CDbl(source.Height))
                If scale > 1 Then scale = 1
                Dim w As Integer = Math.Max(1, CInt(source.Width * scale))
                Dim h As Integer = Math.Max(1, CInt(source.Height * scale))
                Using thumb As New System.Drawing.Bitmap(w, h)
                    Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(thumb)
                        g.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic
                        g.DrawImage(source, 0, 0, w, h)
                    End Using
                    Dim format As System.Drawing.Imaging.ImageFormat = System.Drawing.Imaging.ImageFormat.Png
                    Select Case System.IO.Path.GetExtension(Destination).ToLowerInvariant()
                        Case ".jpg", ".jpeg", ".jpe"
                            format = System.Drawing.Imaging.ImageFormat.Jpeg
                        Case ".bmp"
                            format = System.Drawing.Imaging.ImageFormat.Bmp
                    End Select
                    thumb.Save(Destination, format)
                End Using
            End Using
            Return True
        Catch ex As Exception
            EkException.LogException(ex)
            Return False
        End Try
    End Function

    ''' <summary>Writes the thumbnail (125 pixels at most) of an image asset under the site's physical path.</summary>
    Public Shared Sub GenerateAssetthumbnail(ByVal SitePath As String, ByVal FileName As String)
        If String.IsNullOrEmpty(FileName) OrElse Not IsImage(System.IO.Path.GetExtension(FileName)) Then Return
        Dim source As String = TellaraMapPath(QualifyURL(SitePath, FileName))
        If Not System.IO.File.Exists(source) Then Return
        CreateThumbnail(source, GetThumbnailForContent(source), 125, 125)
    End Sub
#End Region

#Region "Transforms"
    ''' <summary>EkXml.XSLTransform: transforms the XML with the XSLT (each a document or a file).</summary>
    Public Shared Function XSLTransform(ByVal XmlDoc As String, ByVal XsltDoc As String, Optional ByVal XsltAsFile As Boolean = False, Optional ByVal XmlAsFile As Boolean = False, Optional ByVal XsltArgs As System.Xml.Xsl.XsltArgumentList = Nothing, Optional ByVal ReturnExceptionMessage As Boolean = False, Optional ByVal DocumentResolver As System.Xml.XmlResolver = Nothing) As String
        Return EkXml.XSLTransform(XmlDoc, XsltDoc, XsltAsFile, XmlAsFile, XsltArgs, ReturnExceptionMessage, DocumentResolver)
    End Function
#End Region

End Class
End Namespace
