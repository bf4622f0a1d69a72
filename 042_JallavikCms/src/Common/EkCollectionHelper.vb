Namespace Common
    ''' <summary>
    ''' Typed reads from a keyed VB Collection: the value under a key, or the default when the key
    ''' is missing or its value is DBNull, Nothing or doesn't convert.
    ''' </summary>
    Public Class EkCollectionHelper
        ''' <summary>
        ''' The collection every read goes through; when it is Nothing, each getter returns its
        ''' default.
        ''' </summary>
        Private ReadOnly m_collection As Collection

        Public Sub New(ByVal collection As Collection)
            m_collection = collection
        End Sub

        ''' <summary>
        ''' Returns False for a missing key, and also for a stored Nothing or DBNull, so every
        ''' getter falls back to its default in those cases.
        ''' </summary>
        Private Function TryRead(ByVal key As String, ByRef value As Object) As Boolean
            If m_collection Is Nothing OrElse Not m_collection.Contains(key) Then Return False
            value = m_collection(key)
            Return value IsNot Nothing AndAlso Not IsDBNull(value)
        End Function

        Public Function GetString(ByVal key As String, ByVal defaultValue As String) As String
            Dim value As Object = Nothing
            Return If(TryRead(key, value), Convert.ToString(value), defaultValue)
        End Function

        Public Function GetLong(ByVal key As String, ByVal defaultValue As Long) As Long
            Dim value As Object = Nothing
            Dim result As Long
            ' Parses the value's text, so the Double 12.5 gives "12.5", which fails Long.TryParse
            ' and yields the default, while the string "42" gives 42.
            Return If(TryRead(key, value) AndAlso Long.TryParse(Convert.ToString(value), result), result, defaultValue)
        End Function

        Public Function GetInteger(ByVal key As String, ByVal defaultValue As Integer) As Integer
            Dim value As Object = Nothing
            Dim result As Integer
            ' Same rule as GetLong; a value beyond Integer's range also fails the parse and gives
            ' the default.
            Return If(TryRead(key, value) AndAlso Integer.TryParse(Convert.ToString(value), result), result, defaultValue)
        End Function

        Public Function GetBoolean(ByVal key As String, ByVal defaultValue As Boolean) As Boolean
            Dim value As Object = Nothing
            If Not TryRead(key, value) Then Return defaultValue
            Try
                ' A non-zero number gives True, and "True"/"False" text converts; text such as
                ' "yes" throws and lands in the Catch.
                Return Convert.ToBoolean(value)
            Catch ex As Exception
                Return defaultValue
            End Try
        End Function
    End Class
End Namespace
