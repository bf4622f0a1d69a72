' Holds one regular-expression sample as strings: the expression and its map, which the only
' constructor sets together, plus an id, a transformed URL and a description. No matching or
' transforming happens here. TransformedUrl holds whatever result the caller stores, and it stays
' Nothing until set.
Namespace Common
    <Serializable()> _
    Public Class RegExSampleData

        ''' <summary>
        ''' This is the only constructor, so every instance starts with an expression and a map.
        ''' Neither is checked, so Nothing or an invalid pattern is stored as given.
        ''' </summary>
        Public Sub New(ByVal expression As String, ByVal expressionMap As String)
            _Expression = expression
            _ExpressionMap = expressionMap
        End Sub

        ''' <summary>
        ''' The id starts at 0. The description and transformed URL fields below start as Nothing.
        ''' </summary>
        Private _ExpressionId As Long
        Public Property ExpressionId() As Long
            Get
                Return _ExpressionId
            End Get
            Set(ByVal value As Long)
                _ExpressionId = value
            End Set
        End Property

        Private _Expression As String
        Public Property Expression() As String
            Get
                Return _Expression
            End Get
            Set(ByVal value As String)
                _Expression = value
            End Set
        End Property

        Private _ExpressionMap As String
        Public Property ExpressionMap() As String
            Get
                Return _ExpressionMap
            End Get
            Set(ByVal value As String)
                _ExpressionMap = value
            End Set
        End Property

        Private _TransformedUrl As String
        Public Property TransformedUrl() As String
            Get
                Return _TransformedUrl
            End Get
            Set(ByVal value As String)
                _TransformedUrl = value
            End Set
        End Property

        Private _Description As String
        Public Property Description() As String
            Get
                Return _Description
            End Get
            Set(ByVal value As String)
                _Description = value
            End Set
        End Property

    End Class

End Namespace
