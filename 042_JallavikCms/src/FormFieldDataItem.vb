''' <summary>
''' Pairs a field name with a value. The name starts as an empty string and the value as Nothing.
''' </summary>
<Serializable()> _
Public Class FormFieldDataItem
    Private m_strFieldName As String = ""
    Public Property FieldName() As String
        Get
            Return m_strFieldName
        End Get
        Set(ByVal value As String)
            m_strFieldName = value
        End Set
    End Property

    ''' <summary>
    ''' The value is typed Object so any kind of value fits. Callers must cast it when reading and
    ''' check it for Nothing.
    ''' </summary>
    Private m_objDataValue As Object = Nothing
    Public Property DataValue() As Object
        Get
            Return m_objDataValue
        End Get
        Set(ByVal value As Object)
            m_objDataValue = value
        End Set
    End Property

End Class
