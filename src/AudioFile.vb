Imports System.Windows.Media

''' <summary>
''' Toca um arquivo de áudio com o MediaPlayer do WPF, para as prévias de música e som da
''' FormConfig.
''' </summary>
Public Class AudioFile
    Private ReadOnly player As New MediaPlayer()

    ''' <summary>
    ''' Caminho do arquivo que Play abre.
    ''' </summary>
    Public Property Filename As String

    Public Sub New(arquivo As String)
        Filename = arquivo
    End Sub

    Public Sub Play()
        player.Open(New Uri(Filename, UriKind.RelativeOrAbsolute))
        player.Play()
    End Sub

    ''' <summary>
    ''' Para a reprodução e fecha o arquivo. Sem arquivo aberto, não faz nada.
    ''' </summary>
    Public Sub Close()
        player.Close()
    End Sub

    ''' <summary>
    ''' O volume vai de 0 a 1000, a escala que a FormConfig passa.
    ''' </summary>
    Public Sub SetVolume(volume As Integer)
        player.Volume = volume / 1000
    End Sub
End Class
