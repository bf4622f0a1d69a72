Imports System
Imports System.Web
Imports System.Xml.Serialization


''' <summary>
''' Contains properties for device template info
''' </summary>
<Serializable()> _
Public Class DeviceTemplateData
    ''' <summary>
    ''' TemplateId and DeviceId are both 0 until set, so 0 cannot be told apart from an
    ''' unassigned id here.
    ''' </summary>
    Private m_longTemplateId As Int64
    Private m_strTemplateFileName As String
    Private m_longDeviceId As Int64
    Private m_isEnabled As Boolean

    ''' <summary>
    ''' IsEnabled is not set here and so stays False. A new template is disabled until IsEnabled
    ''' is set.
    ''' </summary>
    Public Sub New()
        m_longTemplateId = 0
        m_strTemplateFileName = ""
        m_longDeviceId = 0
    End Sub
    ''' <summary>
    ''' Get/Set TemplateId property.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property TemplateId() As Int64
        Get
            Return (m_longTemplateId)
        End Get

        Set(ByVal value As Int64)
            m_longTemplateId = value
        End Set
    End Property
    ''' <summary>
    ''' Get/Set Filename property.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property FileName() As String
        Get
            Return (m_strTemplateFileName)
        End Get

        Set(ByVal value As String)
            ' The file name is stored as given; no path or existence check happens here.
            m_strTemplateFileName = value
        End Set
    End Property
    ''' <summary>
    ''' Get/Set device id property.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property DeviceId() As Int64
        Get
            Return (m_longDeviceId)
        End Get

        Set(ByVal value As Int64)
            m_longDeviceId = value
        End Set
    End Property
    ''' <summary>
    ''' get/set IsEnabled property.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property IsEnabled() As Boolean
        Get
            Return m_isEnabled
        End Get
        Set(ByVal value As Boolean)

            m_isEnabled = value
        End Set
    End Property
End Class
