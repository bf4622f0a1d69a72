' Exposes a date and time selector by forwarding every property and method to the EkDTSelectorRef
' member. Read-only members give client and server date and time patterns and separators. Writable
' ones cover the form name, form element, span id and attributes, target date, validation type,
' extended meta flag and request information. Methods display culture dates and round minutes. The
' class declares no fields, so anything set through a property is stored on EkDTSelectorRef and
' read back from it. Unlike the other API wrappers, nothing here calls restoreActualUserID or uses
' Try/Finally.
Namespace API
    ''' <summary>
    ''' Each member reads EkDTSelectorRef afresh on every access instead of caching it.
    ''' </summary>
    Public Class DateTimeSelector
        Inherits Common

        ''' <summary>
        ''' Empty constructor; the implicit base constructor call is the only work done.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Client and server values come as separate sets. There are six Client properties: date
        ''' and time separators, plus long and short date and time patterns. There are only four
        ''' Server properties, with no server long patterns.
        ''' </summary>
        Public ReadOnly Property ClientDateSeparator() As String
            Get
                Return EkDTSelectorRef.ClientDateSeparator
            End Get
        End Property

        Public ReadOnly Property ClientLongDatePattern() As String
            Get
                Return EkDTSelectorRef.ClientLongDatePattern
            End Get
        End Property

        Public ReadOnly Property ClientLongTimePattern() As String
            Get
                Return EkDTSelectorRef.ClientLongTimePattern
            End Get
        End Property

        Public ReadOnly Property ClientShortDatePattern() As String
            Get
                Return EkDTSelectorRef.ClientShortDatePattern
            End Get
        End Property

        Public ReadOnly Property ClientShortTimePattern() As String
            Get
                Return EkDTSelectorRef.ClientShortTimePattern
            End Get
        End Property

        Public ReadOnly Property ClientTimeSeparator() As String
            Get
                Return EkDTSelectorRef.ClientTimeSeparator
            End Get
        End Property

        ''' <summary>
        ''' Several setters and getters forward to members whose names differ only in casing:
        ''' extendedMeta, formElement, formName, spanId and targetDate.
        ''' </summary>
        Public Property ExtendedMeta() As Boolean
            Get
                Return EkDTSelectorRef.extendedMeta
            End Get
            Set(ByVal Value As Boolean)
                EkDTSelectorRef.extendedMeta = Value
            End Set
        End Property

        Public Property FormElement() As String
            Get
                Return EkDTSelectorRef.formElement
            End Get
            Set(ByVal Value As String)
                EkDTSelectorRef.formElement = Value
            End Set
        End Property

        Public Property FormName() As String
            Get
                Return EkDTSelectorRef.formName
            End Get
            Set(ByVal Value As String)
                EkDTSelectorRef.formName = Value
            End Set
        End Property

        Public Property RequestInfo() As Cms.Common.EkRequestInformation
            Get
                Return EkDTSelectorRef.RequestInfo
            End Get
            Set(ByVal Value As Cms.Common.EkRequestInformation)
                EkDTSelectorRef.RequestInfo = Value
            End Set
        End Property

        Public ReadOnly Property ServerDateSeparator() As String
            Get
                Return EkDTSelectorRef.ServerDateSeparator
            End Get
        End Property

        Public ReadOnly Property ServerShortDatePattern() As String
            Get
                Return EkDTSelectorRef.ServerShortDatePattern
            End Get
        End Property

        Public ReadOnly Property ServerShortTimePattern() As String
            Get
                Return EkDTSelectorRef.ServerShortTimePattern
            End Get
        End Property

        Public ReadOnly Property ServerTimeSeparator() As String
            Get
                Return EkDTSelectorRef.ServerTimeSeparator
            End Get
        End Property

        Public Property SpanAttributes() As String
            Get
                Return EkDTSelectorRef.SpanAttributes
            End Get
            Set(ByVal Value As String)
                EkDTSelectorRef.SpanAttributes = Value
            End Set
        End Property

        Public Property SpanId() As String
            Get
                Return EkDTSelectorRef.spanId
            End Get
            Set(ByVal Value As String)
                EkDTSelectorRef.spanId = Value
            End Set
        End Property

        ''' <summary>
        ''' Date is a value type, so a read returns a copy. Changing that copy does not alter the
        ''' stored value unless it is set back.
        ''' </summary>
        Public Property TargetDate() As Date
            Get
                Return EkDTSelectorRef.targetDate
            End Get
            Set(ByVal Value As Date)
                EkDTSelectorRef.targetDate = Value
            End Set
        End Property

        ''' <summary>
        ''' ValidationType is a plain Integer passed through with no range check here.
        ''' </summary>
        Public Property ValidationType() As Integer
            Get
                Return EkDTSelectorRef.ValidationType
            End Get
            Set(ByVal Value As Integer)
                EkDTSelectorRef.ValidationType = Value
            End Set
        End Property

        ''' <summary>
        ''' The three Display methods share one signature. inSpanID and inFormElemName default to
        ''' empty strings and are forwarded as given.
        ''' </summary>
        Public Function DisplayCultureDate(ByVal isEditable As Boolean, Optional ByVal inSpanID As String = "", Optional ByVal inFormElemName As String = "") As String
            Return EkDTSelectorRef.displayCultureDate(isEditable, inSpanID, inFormElemName)
        End Function

        Public Function DisplayCultureDateTime(ByVal isEditable As Boolean, Optional ByVal inSpanID As String = "", Optional ByVal inFormElemName As String = "") As String
            Return EkDTSelectorRef.displayCultureDateTime(isEditable, inSpanID, inFormElemName)
        End Function

        Public Function DisplayCultureTime(ByVal isEditable As Boolean, Optional ByVal inSpanID As String = "", Optional ByVal inFormElemName As String = "") As String
            Return EkDTSelectorRef.displayCultureTime(isEditable, inSpanID, inFormElemName)
        End Function

        ''' <summary>
        ''' minuteIncrement is forwarded without validation, so the rounding rule and any handling
        ''' of zero or negative increments are those of EkDTSelectorRef.RoundMinutes.
        ''' </summary>
        Public Function RoundMinutes(ByVal dateToRound As Date, ByVal minuteIncrement As Integer) As Date
            Return EkDTSelectorRef.RoundMinutes(dateToRound, minuteIncrement)
        End Function
    End Class
End Namespace
