' Serializable holder for a calendar event type: its id, display name, language data and the
' calendar it belongs to, all read and written through plain properties.
Imports System
Imports System.Web
Imports System.Xml.Serialization

Imports Jallavik.Cms.Common.EkEnumeration 

''' <summary>
''' Contains properties for Event Type data
''' </summary>
<Serializable()> _
Public Class CalendarEventTypeData
    Private m_intID As Int64
    Private m_strName As String
    Private m_LangData As LanguageData
    Private m_intCalendarID As Int64

	''' <summary>
	''' Only id and name get explicit starting values. CalendarId stays 0 by default and Language
	''' stays Nothing until assigned, so callers must check Language before reading its members.
	''' </summary>
	Public Sub New()
        m_intID = 0
        m_strName = ""
    End Sub
    Public Property [id]() As Int64
        Get
            Return m_intID
        End Get
        Set(ByVal Value As Int64)
            m_intID = Value
        End Set
    End Property
    Public Property [Name]() As String
        Get
            Return m_strName
        End Get
        Set(ByVal Value As String)
            m_strName = Value
        End Set
    End Property
    Public Property [Language]() As LanguageData
        Get
            Return m_LangData
        End Get
        Set(ByVal Value As LanguageData)
            m_LangData = Value
        End Set
    End Property
    Public Property [CalendarId]() As Int64
        Get
            Return m_intCalendarID
        End Get
        Set(ByVal Value As Int64)
            m_intCalendarID = Value
        End Set
    End Property
End Class
