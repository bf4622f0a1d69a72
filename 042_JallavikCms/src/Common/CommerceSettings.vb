' Holds store-wide commerce options as a serializable object of plain read/write properties. Two
' read-only properties work out currency symbols on every read from CurrencyCultureCode, through
' EkFunctions.GetCultureInfo and RegionInfo. CurrencyAlphaISO and the currency ids are stored
' separately and are never synchronized with that culture. MemberwiseClone returns a
' field-by-field copy; every field is a value type or a string, so changing the copy leaves the
' original untouched.
Imports System.Globalization
Imports Jallavik.Cms.Common.EkFunctions
Namespace Common

#Region "Commerce Data Object"

    <Serializable()> _
    Public Class CommerceSettings
#Region "Properties"
        Public Property TestMode() As Boolean
            Get
                Return _testMode
            End Get
            Set(ByVal value As Boolean)
                _testMode = value
            End Set
        End Property
        Public Property SendOrderReceivedEmailToAdmin() As Boolean
            Get
                Return _sendOrderReceivedEmailToAdmin
            End Get
            Set(value As Boolean)
                _sendOrderReceivedEmailToAdmin = value
            End Set
        End Property
        Public Property ApplyTaxestoShipping() As Boolean
            Get
                Return _applytaxestoshipping
            End Get
            Set(value As Boolean)
                _applytaxestoshipping = value
            End Set
        End Property
        Private _testMode As Boolean = False
        ''' <summary>
        ''' These two flags have no initializer, so both start False, like TestMode.
        ''' </summary>
        Private _sendOrderReceivedEmailToAdmin As Boolean
        Private _applytaxestoshipping As Boolean

        ''' <summary>
        ''' Stored as Long but exposed as Int32; because the setter only accepts Int32, the CInt in
        ''' the getter cannot overflow.
        ''' </summary>
        Public Property DefaultCurrencyId() As Int32
            Get
                Return CInt(_defaultCurrencyId)
            End Get
            Set(ByVal value As Int32)
                _defaultCurrencyId = value
            End Set
        End Property
        Private _defaultCurrencyId As Long = 840

        Public Property CurrencyId() As Int32
            Get
                Return CInt(_currencyId)
            End Get
            Set(ByVal value As Int32)
                _currencyId = value
            End Set
        End Property
        ''' <summary>
        ''' Has the same default as DefaultCurrencyId but is held separately, so setting one does
        ''' not change the other.
        ''' </summary>
        Private _currencyId As Long = 840

        Public Property CurrencyCultureCode() As String
            Get
                Return _cultureCode
            End Get
            Set(ByVal value As String)
                _cultureCode = value
            End Set
        End Property
        ''' <summary>
        ''' Both derived symbol properties below read this code. If EkFunctions.GetCultureInfo
        ''' returns a neutral culture, for example one for "en", the RegionInfo constructor throws
        ''' ArgumentException.
        ''' </summary>
        Private _cultureCode As String = "en-us"

        Public Property CurrencyAlphaISO() As String
            Get
                Return _currencyAlphaISO
            End Get
            Set(value As String)
                _currencyAlphaISO = value
            End Set
        End Property
        ''' <summary>
        ''' Kept apart from CurrencyCultureCode: changing the culture alters ISOCurrencySymbol but
        ''' leaves this value as it was, so the two can disagree.
        ''' </summary>
        Private _currencyAlphaISO As String = "USD"

        Public ReadOnly Property ISOCurrencySymbol() As String
            Get
                ' The region is found through the culture's LCID; with the default "en-us" this
                ' gives region US and the ISO symbol "USD".
                Dim culture As CultureInfo = EkFunctions.GetCultureInfo(_cultureCode)
                Dim region As New RegionInfo(culture.LCID)
                Return region.ISOCurrencySymbol
            End Get
        End Property


        Public ReadOnly Property CurrencySymbol() As String
            Get
                ' Recomputed on each read with nothing cached; for "en-us" the region's symbol is
                ' "$".
                Dim culture As CultureInfo = EkFunctions.GetCultureInfo(_cultureCode)
                Dim region As New RegionInfo(culture.LCID)
                Return region.CurrencySymbol
            End Get
        End Property

        Private _currencyNumericISO As Int32 = 840

        Private m_ShoppingUrl As String = String.Empty
        Public Property ComplianceMode() As Boolean
            Get
                Return _complianceMode
            End Get
            Set(ByVal value As Boolean)
                _complianceMode = value
            End Set
        End Property
        Private _complianceMode As Boolean = False

        Public Property OrderProcessingDisabled() As Boolean
            Get
                Return _orderProcessingDisabled
            End Get
            Set(ByVal value As Boolean)
                _orderProcessingDisabled = value
            End Set
        End Property
        Private _orderProcessingDisabled As Boolean = False


        Public Property PasswordHistory() As Int32
            Get
                Return _PasswordHistory
            End Get
            Set(ByVal value As Int32)
                _PasswordHistory = value
            End Set
        End Property
        ''' <summary>
        ''' Zero by default; this class puts no bounds on the value.
        ''' </summary>
        Private _PasswordHistory As Int32 = 0

        Public Property SecureCookie() As Boolean
            Get
                Return _secureCookie
            End Get
            Set(ByVal value As Boolean)
                _secureCookie = value
            End Set
        End Property
        Private _secureCookie As Boolean = False

        Public Property AdminEmail() As String
            Get
                Return _adminEmail
            End Get
            Set(ByVal value As String)
                _adminEmail = value
            End Set
        End Property
        Private _adminEmail As String = String.Empty

        Public Property CalculationCache() As Double
            Get
                Return _calculationcache
            End Get
            Set(ByVal value As Double)
                _calculationcache = value
            End Set
        End Property
        ''' <summary>
        ''' A Double with no range check, zero by default.
        ''' </summary>
        Private _calculationcache As Double = 0


        Public Property ApplyDefaultRegion() As Boolean
            Get
                Return _applydefaultregion
            End Get
            Set(ByVal value As Boolean)
                _applydefaultregion = value
            End Set
        End Property
        Private _applydefaultregion As Boolean = False

#End Region


#Region "Clone method"

        ''' <summary>
        ''' A public typed replacement for Object's protected MemberwiseClone; the result is
        ''' converted from Object to CommerceSettings implicitly.
        ''' </summary>
        Public Shadows Function MemberwiseClone() As CommerceSettings
            Return MyBase.MemberwiseClone()
        End Function

#End Region
    End Class

#End Region

End Namespace
