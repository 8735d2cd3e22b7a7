Imports System.IO

Namespace My.Resources

    ''' <summary>
    ''' Os arquivos padrão do jogo (Resources\config.txt, Music.txt e sound.txt), embutidos no
    ''' programa e devolvidos como texto.
    ''' </summary>
    Friend Module Resources

        Friend ReadOnly Property config As String
            Get
                Return LerRecurso("config.txt")
            End Get
        End Property

        Friend ReadOnly Property Music As String
            Get
                Return LerRecurso("Music.txt")
            End Get
        End Property

        Friend ReadOnly Property sound As String
            Get
                Return LerRecurso("sound.txt")
            End Get
        End Property

        Private Function LerRecurso(nome As String) As String
            Using leitor As New StreamReader(GetType(Resources).Assembly.GetManifestResourceStream(nome))
                Return leitor.ReadToEnd()
            End Using
        End Function

    End Module

End Namespace
