''' <summary>
''' Holds five independent values, each read and written through a property that simply returns or
''' stores its own private field, with no validation or side effects. No constructor sets defaults,
''' so Enabled starts False and every string starts Nothing. Items also starts Nothing, so a caller
''' must assign a list before adding to it.
''' </summary>
Public Class UXMenuItem

    Public Property Name As String
        Get
            Return _Name
        End Get

        Set(value As String)
            _Name = value
        End Set
    End Property
    Private _Name As String

    Public Property OnClick As String
        Get
            Return _OnClick
        End Get

        Set(value As String)
            _OnClick = value
        End Set
    End Property
    Private _OnClick As String

    Public Property Href As String
        Get
            Return _Href
        End Get

        Set(value As String)
            _Href = value
        End Set
    End Property
    Private _Href As String

    Public Property Enabled As Boolean
        Get
            Return _Enabled
        End Get

        Set(value As Boolean)
            _Enabled = value
        End Set
    End Property
    Private _Enabled As Boolean

    Public Property Items As List(Of String)
        Get
            Return _Items
        End Get

        Set(value As List(Of String))
            _Items = value
        End Set
    End Property
    Private _Items As List(Of String)
End Class
