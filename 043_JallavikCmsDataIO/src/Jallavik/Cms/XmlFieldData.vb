Imports Jallavik.Cms.DataIO
Namespace Global.Jallavik.Cms

    ''' <summary>
    ''' Holds metadata for one XML field as plain strings with no validation. Every property starts
    ''' as Nothing until set.
    ''' </summary>
    Friend Class XmlFieldData

#Region "Accessors"

        ''' <summary>
        ''' Backing fields for the properties below; each is read and written only through its
        ''' matching property, so renaming one means updating that accessor too.
        ''' </summary>
        Private _Name As String
        Private _DataType As String
        Private _BaseType As String
        ''' <summary>
        ''' XPath is kept as text only; nothing here parses or checks it, so a malformed expression
        ''' only shows up where a caller evaluates it.
        ''' </summary>
        Private _XPath As String
        Private _Title As String
        ''' <summary>
        ''' Indexed is a String, not a Boolean, so callers must agree on its text values.
        ''' </summary>
        Private _Indexed As String
        Private _FriendlyName As String

#End Region 'Accessors

#Region "Construction"

        ''' <summary>
        ''' Only chains to Object and sets no defaults, so callers fill in fields through the
        ''' setters after construction.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

#End Region 'Construction

#Region "Public Properties"

        ''' <summary>
        ''' The setter stores the value exactly as given, with no trimming or case change, so "Id"
        ''' and "id" stay distinct names.
        ''' </summary>
        Public Property Name() As String
            Get
                Return _Name
            End Get
            Set(ByVal value As String)
                _Name = value
            End Set
        End Property

        Public Property DataType() As String
            Get
                Return _DataType
            End Get
            Set(ByVal value As String)
                _DataType = value
            End Set
        End Property

        Public Property BaseType() As String
            Get
                Return _BaseType
            End Get
            Set(ByVal value As String)
                _BaseType = value
            End Set
        End Property

        Public Property XPath() As String
            Get
                Return _XPath
            End Get
            Set(ByVal value As String)
                _XPath = value
            End Set
        End Property

        Public Property Title() As String
            Get
                Return _Title
            End Get
            Set(ByVal value As String)
                _Title = value
            End Set
        End Property

        ''' <summary>
        ''' Get and Set pass the text through unchanged, so "true", "True" and "1" are kept as three
        ''' different values.
        ''' </summary>
        Public Property Indexed() As String
            Get
                Return _Indexed
            End Get
            Set(ByVal value As String)
                _Indexed = value
            End Set
        End Property

        ''' <summary>
        ''' FriendlyName is independent of Name and Title; neither is copied into it when it is
        ''' unset, so any fallback must be applied by the caller.
        ''' </summary>
        Public Property FriendlyName() As String
            Get
                Return _FriendlyName
            End Get
            Set(ByVal value As String)
                _FriendlyName = value
            End Set
        End Property

#End Region 'Public Properties

    End Class 'XmlFieldData

End Namespace
