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

    ''' <summary>True when the text is an absolute http, https or ftp URL.</summary>
    Public Shared Function IsURL(ByVal text As String) As Boolean
        If String.IsNullOrEmpty(text) Then Return False
        Dim uri As Uri = Nothing
        If Not System.Uri.TryCreate(text.Trim(), UriKind.Absolute, uri) Then Return False
        Return uri.Scheme = System.Uri.UriSchemeHttp OrElse uri.Scheme = System.Uri.UriSchemeHttps OrElse uri.Scheme = System.Uri.UriSchemeFtp
    End Function

    Public Shared Function UrlEncode(ByVal text As String) As String
        If text Is Nothing Then Return String.Empty
        Return HttpUtility.UrlEncode(text)
    End Function

    Public Shared Function UrlDecode(ByVal text As String) As String
        If text Is Nothing Then Return String.Empty
        Return HttpUtility.UrlDecode(text)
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

End Class
End Namespace
