Imports System.Configuration

Namespace Global.Jallavik.Cms.My
    ''' <summary>
    ''' The application settings of Jallavik.Cms.Content (the web reference's endpoint); a
    ''' web.config or app.config applicationSettings section overrides the defaults.
    ''' </summary>
    Friend NotInheritable Class MySettings
        Inherits ApplicationSettingsBase

        Private Shared ReadOnly defaultInstance As MySettings = CType(Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default] As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <ApplicationScopedSetting(), SpecialSetting(SpecialSetting.WebServiceUrl), DefaultSettingValue("http://localhost/workarea/webservices/JallavikAsyncProcessorWS.asmx")>
        Public ReadOnly Property Jallavik_Cms_Content_WebReference_JallavikAsyncProcessorWS As String
            Get
                Return CStr(Me("Jallavik_Cms_Content_WebReference_JallavikAsyncProcessorWS"))
            End Get
        End Property
    End Class
End Namespace
