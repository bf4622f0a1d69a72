Imports System.Security.Cryptography
Imports System.Text
Imports System.Web
Imports System.Web.Security

Namespace CookieEncryption
''' <summary>
''' Encrypts the values of the CMS cookies ("ecm", "ecmSecure") so that the browser holds them
''' unreadable and unchangeable: Encode gives a copy of a cookie whose one value is its values,
''' encrypted and signed with the application's machine key; Decode gives them back. Servers
''' that share cookies must share the machineKey setting.
''' </summary>
Public NotInheritable Class SecureCookie

    Private Const Purpose As String = "Jallavik.Cms.CookieEncryption.SecureCookie"

    Private Sub New()
    End Sub

    ''' <summary>A copy of the cookie with its values encrypted into one value.</summary>
    Public Shared Function Encode(ByVal cookie As HttpCookie) As HttpCookie
        If cookie Is Nothing Then
            Return Nothing
        End If

        Dim encoded As HttpCookie = CopyWithoutValues(cookie)
        Dim clear As Byte() = Encoding.UTF8.GetBytes(If(cookie.Value, String.Empty))
        encoded.Value = HttpServerUtility.UrlTokenEncode(MachineKey.Protect(clear, Purpose))
        Return encoded
    End Function

    ''' <summary>
    ''' A copy of the cookie with the values Encode hid in it. A value that was not encoded here,
    ''' or was changed since, gives a cookie without values.
    ''' </summary>
    Public Shared Function Decode(ByVal cookie As HttpCookie) As HttpCookie
        If cookie Is Nothing Then
            Return Nothing
        End If

        Dim decoded As HttpCookie = CopyWithoutValues(cookie)
        Try
            Dim cipher As Byte() = HttpServerUtility.UrlTokenDecode(If(cookie.Value, String.Empty))
            If cipher IsNot Nothing AndAlso cipher.Length > 0 Then
                decoded.Value = Encoding.UTF8.GetString(MachineKey.Unprotect(cipher, Purpose))
            End If
        Catch ex As CryptographicException
        Catch ex As FormatException
        End Try
        Return decoded
    End Function

    Private Shared Function CopyWithoutValues(ByVal cookie As HttpCookie) As HttpCookie
        Dim copy As New HttpCookie(cookie.Name)
        copy.Path = cookie.Path
        copy.Domain = cookie.Domain
        copy.Expires = cookie.Expires
        copy.Secure = cookie.Secure
        copy.HttpOnly = cookie.HttpOnly
        Return copy
    End Function

End Class
End Namespace
