Namespace My

    ''' <summary>
    ''' The application settings behind My.Settings. The add-in keeps its settings in its own
    ''' settings.ini files (class Settings), so this class holds no values.
    ''' </summary>
    Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared _Default As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Friend Shared ReadOnly Property [Default]() As MySettings
            Get
                Return _Default
            End Get
        End Property
    End Class
End Namespace
