Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' The server side of the licence check. CMSGetStatus reports the status of a licence server;
''' none is present in this build, so the status is "" (unknown), which no check accepts.
''' </summary>
Public Class EkServerlicense

    Public Function CMSGetStatus() As String
        Return ""
    End Function

    ''' <summary>Internal build information, handed out only with a verified server status.</summary>
    Public Function GetInternal() As String
        Return ""
    End Function

    ''' <summary>
    ''' Encrypts (bEncrypt True) text to Base64, or decrypts such text back, with the data-protection
    ''' key of the account the site runs as. Text that can't be decrypted gives "".
    ''' </summary>
    Public Function EncryptString(ByVal bEncrypt As Boolean, ByVal szText As String) As String
        If String.IsNullOrEmpty(szText) Then
            Return ""
        End If
        Try
            If bEncrypt Then
                Return Convert.ToBase64String(ProtectedData.Protect(Encoding.UTF8.GetBytes(szText), Nothing, DataProtectionScope.CurrentUser))
            End If
            Return Encoding.UTF8.GetString(ProtectedData.Unprotect(Convert.FromBase64String(szText), Nothing, DataProtectionScope.CurrentUser))
        Catch ex As Exception
            Return ""
        End Try
    End Function

End Class
