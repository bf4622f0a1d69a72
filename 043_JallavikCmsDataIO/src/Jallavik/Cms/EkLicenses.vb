Namespace Global.Jallavik.Cms.License

    Public Enum LicenseType
        MEDIR
    End Enum

    ''' <summary>
    ''' One or more comma-separated licence keys of a site and what they grant. A key counts
    ''' only once it is verified, and this build holds no means to verify one: every key reads
    ''' as not valid (GetMaxUsers -1, "altered"), and with no key nothing is granted (0).
    ''' </summary>
    Public Class EkLicenses

        Public Sub SetLicenses(ByVal Licenses As String, ByVal Coefficients As String, ByVal TrialCoefficients As String)
            Me.Licenses = Licenses
        End Sub

        Public Property Licenses As String = ""
        Public Property ServerName As String = ""
        Public Property VarStatus As String = ""
        Public Property Coefficients As String = ""
        Public Property TrialCoefficients As String = ""
        Public Property LicenseType As LicenseType = LicenseType.MEDIR

        ''' <summary>True only for a verified key.</summary>
        Public ReadOnly Property ValidLic() As Boolean
            Get
                Return IsVerified()
            End Get
        End Property

        ''' <summary>True only for a verified key issued for ServerName.</summary>
        Public ReadOnly Property ValidLicDomain() As Boolean
            Get
                Return IsVerified()
            End Get
        End Property

        Public ReadOnly Property ValidADLic() As Boolean
            Get
                Return IsVerified()
            End Get
        End Property

        Public ReadOnly Property ValidMemberShipEditLic() As Boolean
            Get
                Return IsVerified()
            End Get
        End Property

        Public Function ValidLicWithModifier(ByVal Modifier As String) As Boolean
            Return IsVerified()
        End Function

        Public Function IsKeyCurrent() As Boolean
            Return IsVerified()
        End Function

        ''' <summary>0 with no key; -1 for a key that is not verified (the callers' "altered").</summary>
        Public Function GetMaxUsers() As Integer
            If String.IsNullOrEmpty(Licenses) Then
                Return 0
            End If
            Return -1
        End Function

        Private Function IsVerified() As Boolean
            ' No verifier ships with this build, so no key passes.
            Return False
        End Function

    End Class

    ''' <summary>
    ''' Reads the terms of a licence key (its expiration date, its eSync terms). Terms are known
    ''' only for a verified key; for any other the date is Date.MinValue, which callers take as
    ''' "none", and no term is granted.
    ''' </summary>
    Public Class EkLicAnalyzer

        Public Property License As String = ""

        Public ReadOnly Property ExpirationDate() As Date
            Get
                Return Date.MinValue
            End Get
        End Property

        ''' <summary>Whether the key's eSync terms let every server of a sync sync with every other (all-to-all).</summary>
        Public ReadOnly Property ESyncAllToAll() As Boolean
            Get
                Return False
            End Get
        End Property

    End Class

End Namespace
