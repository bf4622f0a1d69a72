' Wraps one analytics option, the provider-beacon suppression setting, which defaults to None, and
' adds a public typed shallow-copy method.
Namespace Common

#Region "Analytics Data Object"

    <Serializable()> _
    Public Class AnalyticsSettings
        Public Property SuppressBeacon() As EkEnumeration.SuppressProviderBeacon
            Get
                Return _suppressBeacon
            End Get
            Set(ByVal Value As EkEnumeration.SuppressProviderBeacon)
                _suppressBeacon = Value
            End Set
        End Property
        Private _suppressBeacon As EkEnumeration.SuppressProviderBeacon = EkEnumeration.SuppressProviderBeacon.None

#Region "Clone method"

        ''' <summary>
        ''' Returns a field-by-field copy typed as AnalyticsSettings; with a single enum field, the
        ''' copy shares nothing with the original.
        ''' </summary>
        Public Shadows Function MemberwiseClone() As AnalyticsSettings
            Return MyBase.MemberwiseClone
        End Function

#End Region
    End Class
#End Region

End Namespace
