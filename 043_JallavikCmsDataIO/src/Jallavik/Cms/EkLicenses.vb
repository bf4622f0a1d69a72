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

        Private m_Licenses As String = ""
        Private m_ServerName As String = ""
        Private m_VarStatus As String = ""
        Private m_Coefficients As String = ""
        Private m_TrialCoefficients As String = ""
        Private m_LicenseType As LicenseType = LicenseType.MEDIR

        Public Sub SetLicenses(ByVal Licenses As String, ByVal Coefficients As String, ByVal TrialCoefficients As String)
            Me.Licenses = Licenses
            If Not String.IsNullOrEmpty(Coefficients) Then m_Coefficients = Coefficients
            If Not String.IsNullOrEmpty(TrialCoefficients) Then m_TrialCoefficients = TrialCoefficients
        End Sub

        Public Property Licenses() As String
            Get
                Return m_Licenses
            End Get
            Set(ByVal value As String)
                m_Licenses = If(value, "").Trim()
            End Set
        End Property

        Public Property ServerName() As String
            Get
                Return m_ServerName
            End Get
            Set(ByVal value As String)
                m_ServerName = If(value, "")
            End Set
        End Property

        Public Property VarStatus() As String
            Get
                Return m_VarStatus
            End Get
            Set(ByVal value As String)
                m_VarStatus = If(value, "")
            End Set
        End Property

        Public Property Coefficients() As String
            Get
                Return m_Coefficients
            End Get
            Set(ByVal value As String)
                m_Coefficients = value
            End Set
        End Property

        Public Property TrialCoefficients() As String
            Get
                Return m_TrialCoefficients
            End Get
            Set(ByVal value As String)
                m_TrialCoefficients = value
            End Set
        End Property

        Public Property LicenseType() As LicenseType
            Get
                Return m_LicenseType
            End Get
            Set(ByVal value As LicenseType)
                m_LicenseType = value
            End Set
        End Property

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
            If m_Licenses.Length = 0 Then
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
    ''' Reads the terms of a licence key (its expiration date). Terms are known only for a
    ''' verified key; for any other the date is Date.MinValue, which callers take as "none".
    ''' </summary>
    Public Class EkLicAnalyzer

        Private m_License As String = ""

        Public Property License() As String
            Get
                Return m_License
            End Get
            Set(ByVal value As String)
                m_License = If(value, "")
            End Set
        End Property

        Public ReadOnly Property ExpirationDate() As Date
            Get
                Return Date.MinValue
            End Get
        End Property

    End Class

End Namespace
