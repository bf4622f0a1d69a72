' Holds one terms record: a Guid id, a name, the terms text, a modification time, a TermType and a
' language number, each exposed through a property over one private field with no logic.
Imports Jallavik.Cms.Common

Namespace Common

    <Serializable()> _
    Public Class TermsData

        ''' <summary>
        ''' No field has an initializer, so TermID starts as Guid.Empty, DateModified as
        ''' DateTime.MinValue, the strings as Nothing, TermLanguage as 0 and the type at its zero
        ''' value.
        ''' </summary>
        Private m_TermID As System.Guid
        Private m_Name As String
        Private m_Terms As String
        Private m_DateModified As DateTime
        Private m_TermType As TermType
        Private m_TermLanguage As Int32

        ''' <summary>
        ''' The property's Integer type is the same type as the Int32 field, so no conversion takes
        ''' place.
        ''' </summary>
        Public Property TermLanguage() As Integer
            Get
                Return m_TermLanguage
            End Get
            Set(ByVal Value As Integer)
                m_TermLanguage = Value
            End Set
        End Property
        Public Property TermID() As Guid
            Get
                Return m_TermID
            End Get
            Set(ByVal Value As Guid)
                m_TermID = Value
            End Set
        End Property


        Public Property Name() As String
            Get
                Return m_Name
            End Get
            Set(ByVal Value As String)
                m_Name = Value
            End Set

        End Property

        Public Property Terms() As String
            Get
                Return m_Terms
            End Get
            Set(ByVal Value As String)
                m_Terms = Value
            End Set
        End Property

        Public Property DateModified() As DateTime
            Get
                Return m_DateModified
            End Get
            Set(ByVal Value As DateTime)
                m_DateModified = Value
            End Set
        End Property

        Public Property Type() As TermType
            Get
                Return m_TermType
            End Get
            Set(ByVal Value As TermType)
                m_TermType = Value
            End Set
        End Property

    End Class

End Namespace
