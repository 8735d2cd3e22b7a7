' Settings window for a game. On load it sets its radio buttons and sliders from GameConf values,
' and reads Music.txt and sound.txt into bindable lists while keeping each file's raw lines.
' Saving writes the choices back through GameConf, renames the 3D-effect libraries, and rewrites
' both text files from those raw lines. A single AudioFile player previews either list, so
' starting one preview closes the other. Changing a file path updates both the displayed entry and
' its raw line, which share the same index.
Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Windows

Public Class FormConfig

    ''' <summary>
    ''' Filled in line order from Music.txt by LoadMusicConfigs, so entry i always describes
    ''' MusicConfigTxt(i). The file-change handlers depend on that pairing. MusicFiles2 pairs with
    ''' sound.txt in the same way.
    ''' </summary>
    Public Property MusicFiles As New ObservableCollection(Of ConfigMusic)
    Public Property MusicFiles2 As New ObservableCollection(Of ConfigMusic)

    ''' <summary>
    ''' Raw lines of the two list files, written back unchanged apart from path edits. They stay
    ''' Nothing until LoadMusicConfigs runs from the Loaded handler.
    ''' </summary>
    Dim MusicConfigTxt() As String
    Dim MusicConfigTxt2() As String

    ''' <summary>
    ''' Toggle state of the two preview buttons. Each play handler clears the other flag, so after
    ''' any click at most one of them is True.
    ''' </summary>
    Dim SoundIsPlaying As Boolean
    Dim MusicIsPlaying As Boolean
    ''' <summary>
    ''' One player shared by both previews and both volume sliders. It starts with an empty
    ''' filename.
    ''' </summary>
    Dim audio As New AudioFile("")

    Public Sub New()

        ' Esta chamada é exigida pelo Windows Form Designer.
        InitializeComponent()
        ' Binding to itself lets the XAML reach MusicFiles and MusicFiles2.
        Me.DataContext = Me
        ' Adicione qualquer inicialização após a chamada InitializeComponent().

    End Sub

    Private Sub SoundPlay(sender As Object, e As RoutedEventArgs)
        ' Stops any preview first, so a click never leaves two files open on the same player. The
        ' music preview is then stopped too, and its button says so.
        audio.Close()
        MusicIsPlaying = False
        btnMusicPlay.Content = "Reproduzir"

        ' With no selection the handler ends here. The Close above has still run, so the click
        ' only stops any playing preview.
        If ListViewMusic_WAV.SelectedIndex > -1 Then
            If (SoundIsPlaying = False) Then
                ' The stored path is tried as written first, then under GameFolder. Lines read
                ' from disk may hold relative paths, while paths picked in the dialog are
                ' absolute. If neither file exists nothing plays, but the button and flag still
                ' switch to the playing state.
                If (File.Exists(MusicFiles2(ListViewMusic_WAV.SelectedIndex).File) = True) Then
                    audio.Filename = (MusicFiles2(ListViewMusic_WAV.SelectedIndex).File)
                    audio.Play()
                ElseIf (File.Exists(GameFolder & MusicFiles2(ListViewMusic_WAV.SelectedIndex).File) = True) Then
                    audio.Filename = (GameFolder & MusicFiles2(ListViewMusic_WAV.SelectedIndex).File)
                    audio.Play()
                End If

                btnSoundPlay.Content = "Pausar"
                SoundIsPlaying = True

                ' The slider value is rounded and then multiplied by 10. For example, a slider at
                ' 7.4 becomes 7, and 70 is passed to SetVolume.
                audio.SetVolume(Math.Round(SOUND.Value) * 10)
            Else
                ' The Close at the top has already stopped playback, so this branch only resets
                ' the button and the flag.
                audio.Close()
                btnSoundPlay.Content = "Reproduzir"
                SoundIsPlaying = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same toggle as SoundPlay with the roles swapped. It previews the selected MusicFiles entry,
    ''' clears the sound flag and reads the MUSIC slider.
    ''' </summary>
    Private Sub MusicPlay(sender As Object, e As RoutedEventArgs)
        audio.Close()
        SoundIsPlaying = False
        btnSoundPlay.Content = "Reproduzir"

        If ListViewMusic.SelectedIndex > -1 Then
            If (MusicIsPlaying = False) Then
                If (File.Exists(MusicFiles(ListViewMusic.SelectedIndex).File) = True) Then
                    audio.Filename = (MusicFiles(ListViewMusic.SelectedIndex).File)
                    audio.Play()
                ElseIf (File.Exists(GameFolder & MusicFiles(ListViewMusic.SelectedIndex).File) = True) Then
                    audio.Filename = (GameFolder & MusicFiles(ListViewMusic.SelectedIndex).File)
                    audio.Play()
                End If

                btnMusicPlay.Content = "Pausar"
                MusicIsPlaying = True
                audio.SetVolume(Math.Round(MUSIC.Value) * 10)
            Else
                audio.Close()
                btnMusicPlay.Content = "Reproduzir"
                MusicIsPlaying = False
            End If
        End If
    End Sub

    Private Sub MusicFileChange(sender As Object, e As RoutedEventArgs)
        If ListViewMusic.SelectedIndex > -1 Then
            Dim openFD As New Microsoft.Win32.OpenFileDialog()
            openFD.CheckFileExists = True
            openFD.Filter = "MP3 files (*.mp3)|*.mp3"
            ' ShowDialog returns Nothing or False on cancel, and either one skips the update.
            Dim result? As Boolean = openFD.ShowDialog()

            If result = True Then
                ' Replace swaps every occurrence of the old path in the raw line for the chosen
                ' full path, so the leading name in that line is kept. Because the new path is
                ' absolute, the first File.Exists check in MusicPlay finds it.
                MusicConfigTxt(ListViewMusic.SelectedIndex) = MusicConfigTxt(ListViewMusic.SelectedIndex).Replace(MusicFiles(ListViewMusic.SelectedIndex).File, openFD.FileName)
                MusicFiles(ListViewMusic.SelectedIndex).File = openFD.FileName
                ' The display name is recomputed the same way LoadMusicConfigs derives it.
                MusicFiles(ListViewMusic.SelectedIndex).FileName = Path.GetFileName(openFD.FileName)
            End If
        End If
    End Sub

    ''' <summary>
    ''' WAV counterpart of MusicFileChange. It edits MusicConfigTxt2 and MusicFiles2 at the selected
    ''' index.
    ''' </summary>
    Private Sub SoundFileChange(sender As Object, e As RoutedEventArgs)
        If ListViewMusic_WAV.SelectedIndex > -1 Then
            Dim openFD As New Microsoft.Win32.OpenFileDialog()
            openFD.CheckFileExists = True
            openFD.Filter = "WAV files (*.wav)|*.wav"
            Dim result? As Boolean = openFD.ShowDialog()

            If result = True Then
                MusicConfigTxt2(ListViewMusic_WAV.SelectedIndex) = MusicConfigTxt2(ListViewMusic_WAV.SelectedIndex).Replace(MusicFiles2(ListViewMusic_WAV.SelectedIndex).File, openFD.FileName)
                MusicFiles2(ListViewMusic_WAV.SelectedIndex).File = openFD.FileName

                MusicFiles2(ListViewMusic_WAV.SelectedIndex).FileName = Path.GetFileName(openFD.FileName)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each stored string is compared with the values its radio group stands for. A value outside
    ''' that set leaves the group as the XAML set it.
    ''' </summary>
    Sub LoadConfigs()
        Dim tmpConfig As String = GameConf.GetConfig("RES")
        If tmpConfig = "1" Then
            RES1.IsChecked = True
        ElseIf tmpConfig = "2" Then
            RES2.IsChecked = True
        ElseIf tmpConfig = "3" Then
            RES3.IsChecked = True
        ElseIf tmpConfig = "4" Then
            RES4.IsChecked = True
        ElseIf tmpConfig = "5" Then
            RES5.IsChecked = True
        ElseIf tmpConfig = "6" Then
            RES6.IsChecked = True
        ElseIf tmpConfig = "7" Then
            RES7.IsChecked = True
        ElseIf tmpConfig = "8" Then
            RES8.IsChecked = True
        ElseIf tmpConfig = "9" Then
            RES9.IsChecked = True
        ElseIf tmpConfig = "10" Then
            RES10.IsChecked = True
        End If

        tmpConfig = GameConf.GetConfig("DXT")
        If tmpConfig = "0" Then
            DXT0.IsChecked = True
        ElseIf tmpConfig = "1" Then
            DXT1.IsChecked = True
        End If

        tmpConfig = GameConf.GetConfig("DEMO")
        If tmpConfig = "0" Then
            DEMO0.IsChecked = True
        ElseIf tmpConfig = "1" Then
            DEMO1.IsChecked = True
        End If

        tmpConfig = GameConf.GetConfig("CURSOR")
        If tmpConfig = "1" Then
            CURSOR1.IsChecked = True
        ElseIf tmpConfig = "2" Then
            CURSOR2.IsChecked = True
        End If

        tmpConfig = GameConf.GetConfig("ANIMATION")
        If tmpConfig = "1" Then
            ANIMATION1.IsChecked = True
        ElseIf tmpConfig = "2" Then
            ANIMATION2.IsChecked = True
        End If

        ' CDbl throws on an empty or non-numeric value, which ends loading. Assigning MUSIC and
        ' SOUND raises their ValueChanged handlers, which update the labels and call SetVolume on
        ' the idle player.
        BRIGHT.Value = CDbl(GameConf.GetConfig("BRIGHT"))
        MUSIC.Value = CDbl(GameConf.GetConfig("MUSIC"))
        SOUND.Value = CDbl(GameConf.GetConfig("SOUND"))

        tmpConfig = GameConf.GetConfig("WINDOW")
        If tmpConfig = "0" Then
            WINDOW0.IsChecked = True
        ElseIf tmpConfig = "1" Then
            WINDOW1.IsChecked = True
        End If

        tmpConfig = GameConf.GetConfig("KEYTYPE")
        If tmpConfig = "0" Then
            KEYTYPE0.IsChecked = True
        ElseIf tmpConfig = "1" Then
            KEYTYPE1.IsChecked = True
        End If

        tmpConfig = GameConf.GetConfig("CAMERAROTATE")
        If tmpConfig = "0" Then
            CAMERAROTATE0.IsChecked = True
        ElseIf tmpConfig = "1" Then
            CAMERAROTATE1.IsChecked = True
        End If

        tmpConfig = GameConf.GetConfig("CAMERAVIEW")
        If tmpConfig = "0" Then
            CAMERAVIEW0.IsChecked = True
        ElseIf tmpConfig = "1" Then
            CAMERAVIEW1.IsChecked = True
        End If

        'VERIFICA SE EFEITOS 3D ESTÃO DESATIVADO 
        If IO.File.Exists("d3dg.dll") Then
            EFFECTS2_MAX.IsChecked = True
        Else
            EFFECTS2_MIN.IsChecked = True
        End If
    End Sub

    ''' <summary>
    ''' RES is written only when one of its buttons is checked. Every other group uses Else, so a
    ''' group with nothing checked saves its second value.
    ''' </summary>
    Sub SaveConfig()
        If RES1.IsChecked Then
            GameConf.ChangeConfig("RES", 1)
        ElseIf RES2.IsChecked Then
            GameConf.ChangeConfig("RES", 2)
        ElseIf RES3.IsChecked Then
            GameConf.ChangeConfig("RES", 3)
        ElseIf RES4.IsChecked Then
            GameConf.ChangeConfig("RES", 4)
        ElseIf RES5.IsChecked Then
            GameConf.ChangeConfig("RES", 5)
        ElseIf RES6.IsChecked Then
            GameConf.ChangeConfig("RES", 6)
        ElseIf RES7.IsChecked Then
            GameConf.ChangeConfig("RES", 7)
        ElseIf RES8.IsChecked Then
            GameConf.ChangeConfig("RES", 8)
        ElseIf RES9.IsChecked Then
            GameConf.ChangeConfig("RES", 9)
        ElseIf RES10.IsChecked Then
            GameConf.ChangeConfig("RES", 10)
        End If

        If DXT0.IsChecked Then
            GameConf.ChangeConfig("DXT", 0)
        Else
            GameConf.ChangeConfig("DXT", 1)
        End If
        If DEMO0.IsChecked Then
            GameConf.ChangeConfig("DEMO", 0)
        Else
            GameConf.ChangeConfig("DEMO", 1)
        End If
        If CURSOR1.IsChecked Then
            GameConf.ChangeConfig("CURSOR", 1)
        Else
            GameConf.ChangeConfig("CURSOR", 2)
        End If
        If ANIMATION1.IsChecked Then
            GameConf.ChangeConfig("ANIMATION", 1)
        Else
            GameConf.ChangeConfig("ANIMATION", 2)
        End If

        ' Math.Round uses banker's rounding by default. For example, 63.6 saves as 64, but 62.5
        ' saves as 62.
        GameConf.ChangeConfig("BRIGHT", Math.Round(BRIGHT.Value))
        GameConf.ChangeConfig("SOUND", Math.Round(SOUND.Value))
        GameConf.ChangeConfig("MUSIC", Math.Round(MUSIC.Value))

        If WINDOW0.IsChecked Then
            GameConf.ChangeConfig("WINDOW", 0)
        Else
            GameConf.ChangeConfig("WINDOW", 1)
        End If
        If KEYTYPE0.IsChecked Then
            GameConf.ChangeConfig("KEYTYPE", 0)
        Else
            GameConf.ChangeConfig("KEYTYPE", 1)
        End If
        If CAMERAROTATE0.IsChecked Then
            GameConf.ChangeConfig("CAMERAROTATE", 0)
        Else
            GameConf.ChangeConfig("CAMERAROTATE", 1)
        End If
        If CAMERAVIEW0.IsChecked Then
            GameConf.ChangeConfig("CAMERAVIEW", 0)
        Else
            GameConf.ChangeConfig("CAMERAVIEW", 1)
        End If

        Try
            ' The effects are switched by renaming the libraries to or from an underscore-prefixed
            ' name. The paths are relative to the current directory. The four renames run in
            ' order, and a library that is missing is skipped. The first rename that throws ends
            ' the block, so later files keep their names.
            If EFFECTS2_MAX.IsChecked Then
                'ATIVA OS EFEITOS 3D
                If IO.File.Exists("_d3dx9_43.dll") Then IO.File.Move("_d3dx9_43.dll", "d3dx9_43.dll")
                If IO.File.Exists("_d3dg.dll") Then IO.File.Move("_d3dg.dll", "d3dg.dll")
                If IO.File.Exists("_d3d9.dll") Then IO.File.Move("_d3d9.dll", "d3d9.dll")
                If IO.File.Exists("_d3df.dll") Then IO.File.Move("_d3df.dll", "d3df.dll")
            Else
                'DESATIVA EFEITOS 3D CASO NÃO ESTEJA ATIVADO
                If IO.File.Exists("d3dx9_43.dll") Then IO.File.Move("d3dx9_43.dll", "_d3dx9_43.dll")
                If IO.File.Exists("d3dg.dll") Then IO.File.Move("d3dg.dll", "_d3dg.dll")
                If IO.File.Exists("d3d9.dll") Then IO.File.Move("d3d9.dll", "_d3d9.dll")
                If IO.File.Exists("d3df.dll") Then IO.File.Move("d3df.dll", "_d3df.dll")
            End If
        Catch ex As Exception

        End Try

        ' GameConf is written before the two list files. If a list write then throws, the settings
        ' are already saved.
        GameConf.SaveConfig()

        ' These writes need LoadMusicConfigs to have run, since the arrays are Nothing before
        ' that.
        IO.File.WriteAllLines(GameFolder & "\Music.txt", MusicConfigTxt)
        IO.File.WriteAllLines(GameFolder & "\sound.txt", MusicConfigTxt2)

    End Sub

    ''' <summary>
    ''' Save, then close.
    ''' </summary>
    Private Sub Button_Click_4(sender As Object, e As RoutedEventArgs)
        Call SaveConfig()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Closes without saving. Path edits made in the dialogs live only in memory and are discarded.
    ''' </summary>
    Private Sub Button_Click_5(sender As Object, e As RoutedEventArgs)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Appends to the collections without clearing them, so it runs once, from the Loaded handler.
    ''' </summary>
    Sub LoadMusicConfigs()

        MusicConfigTxt = File.ReadAllLines(GameFolder & "\Music.txt")
        For i = 0 To MusicConfigTxt.Count - 1
            ' The entry name is the text before the first space, and the path is everything from
            ' character 17 on. A line with no space, or shorter than 17 characters, makes
            ' Substring throw. FileName reuses the just-assigned File.
            MusicFiles.Add(New ConfigMusic With {.Music = MusicConfigTxt(i).Substring(0, MusicConfigTxt(i).IndexOf(" ")), .File = MusicConfigTxt(i).Substring(17), .FileName = Path.GetFileName(.File)})
        Next

        MusicConfigTxt2 = File.ReadAllLines(GameFolder & "\sound.txt")
        For i = 0 To MusicConfigTxt2.Count - 1
            MusicFiles2.Add(New ConfigMusic With {.Music = MusicConfigTxt2(i).Substring(0, MusicConfigTxt2(i).IndexOf(" ")), .File = MusicConfigTxt2(i).Substring(17), .FileName = Path.GetFileName(.File)})
        Next

    End Sub

    ''' <summary>
    ''' Changing the volume affects the shared player whatever it is previewing. Unlike the play
    ''' handlers, it does not round first, so 7.4 gives 74.
    ''' </summary>
    Private Sub MUSIC_ValueChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of Double)) Handles MUSIC.ValueChanged
        audio.SetVolume(MUSIC.Value * 10)
        MusicSliderText.Text = "Volume (" & Math.Round(MUSIC.Value) & "%)"
    End Sub

    Private Sub SOUND_ValueChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of Double)) Handles SOUND.ValueChanged
        audio.SetVolume(SOUND.Value * 10)
        SoundSliderText.Text = "Volume (" & Math.Round(SOUND.Value) & "%)"
    End Sub

    Private Sub BRIGHT_ValueChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of Double)) Handles BRIGHT.ValueChanged
        BrightSliderText.Text = Math.Round(BRIGHT.Value) & "%"
    End Sub

    ''' <summary>
    ''' Closes the player so a preview does not keep playing after the window is gone.
    ''' </summary>
    Private Sub FormConfig_Closing(sender As Object, e As ComponentModel.CancelEventArgs) Handles Me.Closing
        audio.Close()
    End Sub

    ''' <summary>
    ''' Resets to the embedded defaults. Only VERSION keeps its current value.
    ''' </summary>
    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)
        'LIMPA OS SETTINGS E COLOCA COMO ZERADO
        Dim lastVersion = GameConf.GetConfig("VERSION")

        ' Splitting on both CR and LF with empty entries removed keeps CRLF line ends from
        ' producing blank lines.
        GameConf.configtext = My.Resources.config.Split(vbCrLf.ToCharArray(), StringSplitOptions.RemoveEmptyEntries)
        GameConf.ChangeConfig("VERSION", lastVersion)
        GameConf.SaveConfig()

        ' Both list files are overwritten from resources. The 3D-effect libraries are left as they
        ' are, and the window closes without reloading.
        IO.File.WriteAllText(GameFolder & "\Music.txt", My.Resources.Music)
        IO.File.WriteAllText(GameFolder & "\sound.txt", My.Resources.sound)

        MessageBox.Show("Configurações resetadas!", "Aviso", MessageBoxButton.OK, MessageBoxImage.Information)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Only shows a warning. The check itself stands, and the change takes effect in SaveConfig.
    ''' </summary>
    Private Sub EFFECTS2_MAX_Click(sender As Object, e As RoutedEventArgs) Handles EFFECTS2_MAX.Click
        MessageBox.Show("Essa opção pode causar lentidão ou erros no jogo em computadores com placa de vídeo onboard, caso isso aconteça essa opção deve ser desmarcada.", "Observação", MessageBoxButton.OK, MessageBoxImage.Information)
    End Sub

    Private Sub RES9_Checked(sender As Object, e As RoutedEventArgs)

    End Sub

    Private Sub RES1_Checked(sender As Object, e As RoutedEventArgs) Handles RES1.Checked

    End Sub

    Private Sub RES2_Checked(sender As Object, e As RoutedEventArgs) Handles RES2.Checked

    End Sub

    ''' <summary>
    ''' Settings load before the list files. An exception in LoadConfigs stops the lists from
    ''' loading, and SaveConfig would then find the raw arrays empty.
    ''' </summary>
    Private Sub FormConfig_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        LoadConfigs()
        LoadMusicConfigs()
    End Sub

End Class
