Imports System.Configuration

Namespace My

    ''' <summary>
    ''' As configurações do launcher. Launcher.exe.config (a seção userSettings de App.config)
    ''' muda os valores padrão.
    ''' </summary>
    Partial Friend NotInheritable Class MySettings
        Inherits ApplicationSettingsBase

        Private Shared ReadOnly instancia As MySettings = CType(Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default] As MySettings
            Get
                Return instancia
            End Get
        End Property

        ''' <summary>
        ''' Endereço do servidor web do jogo, de onde o launcher baixa /launcher/parametros.php e
        ''' /launcher/updates2.php.
        ''' </summary>
        <UserScopedSetting(), DefaultSettingValue("https://www.gameserver.example")>
        Public Property Dominio As String
            Get
                Return CType(Me("Dominio"), String)
            End Get
            Set(value As String)
                Me("Dominio") = value
            End Set
        End Property
    End Class

    Friend Module MySettingsProperty
        Friend ReadOnly Property Settings As MySettings
            Get
                Return MySettings.Default
            End Get
        End Property
    End Module

End Namespace
