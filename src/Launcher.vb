' Runs a game launcher's update and information flow around one shared GameConf, which is loaded
' from config.txt in the game folder the first time the module is used. GameConfig creates default
' config, music and sound files from resources when they are missing, then keeps config.txt's
' lines in memory. LauncherUtils downloads JSON from the configured domain into the data classes:
' news, kills, rankings, server channel load and the patch list. AtualizarJogo then compares each
' patch version with GameConf's [VERSION] and records every patch it applies.
Option Explicit On

Imports System
Imports System.Drawing
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Controls
Imports System.IO
Imports System.Security.Cryptography
Imports System.Net
Imports Launcher.Launcher
Imports WpfAnimatedGif
Imports Ionic.Zip

Public Module Launcher


#Region "Classes"
    ''' <summary>
    ''' Properties of these classes are filled by JavaScriptSerializer, so their names must match
    ''' the JSON keys sent by the server; every value here arrives as text.
    ''' </summary>
    Public Class Novidade
        Public Property type As String
        Public Property isNew As String
        Public Property name As String
        Public Property data As String
        Public Property link As String
    End Class

    Public Class UltimosKill
        Public Property killer As String
        Public Property guildKillerImg As String
        Public Property guildKillerLink As String
        Public Property killed As String
        Public Property guildKilledImg As String
        Public Property guildKilledLink As String
        Public Property data As String
    End Class
    Public Class TopSemana
        Public Property nick As String
        Public Property kills As String
    End Class

    Public Class TopsOnline
        Public Property nick As String
        Public Property kills As String
    End Class

    Public Class Canal
        Public Property idcanal As String
        Public Property nome As String
        Public Property percentual As Integer
    End Class

    Public Class Server
        Public Property server_name As String
        Public Property server_id As String
        Public Property canal() As Canal()
    End Class
    Public Class Status
        Public Property server() As Server()
    End Class

    ''' <summary>
    ''' versao and arquivo are plain text; AtualizarJogo converts versao with CInt, so a non-numeric
    ''' version makes the update throw.
    ''' </summary>
    Public Class PatchList
        Public Property versao As String
        Public Property patch As String
        Public Property arquivo As String
    End Class

    Public Class Patcher
        Public Property Versoes() As PatchList()
    End Class
    Public Class LauncherInformation
        Public Property novidades() As Novidade()
        Public Property UltimosKill() As UltimosKill()
        Public Property top_semana() As TopSemana()
        Public Property tops_online() As TopsOnline()
        Public Property status As Status
    End Class

    Public Class GameConfig
        Public configtext As String()
        Public configpath As String
        Public Sub New(arquivo As String)


            If Not File.Exists(GameFolder & "\config.txt") Then
                File.WriteAllText(GameFolder & "\config.txt", My.Resources.config)
            End If
            If Not File.Exists(GameFolder & "\Music.txt") Then
                File.WriteAllText(GameFolder & "\Music.txt", My.Resources.Music)
            End If
            If Not File.Exists(GameFolder & "\sound.txt") Then
                File.WriteAllText(GameFolder & "\sound.txt", My.Resources.sound)
            End If

            ' Each tag must appear followed by a space, so "[DXT]" at the very end of the file
            ' counts as missing.
            Dim ConfigList As String() = {"[VERSION]", "[RES]", "[ANIMATION]", "[SOUND]", "[MUSIC]", "[BRIGHT]", "[CURSOR]", "[DEMO]", "[WINDOW]", "[CLASSIC]", "[CAMERAROTATE]", "[DXT]", "[KEYTYPE]", "[CAMERAVIEW]"}
            Dim config As String = File.ReadAllText(arquivo)
            Dim Res As Integer = 0
            For Each item As String In ConfigList
                If config.Contains(item & " ") Then
                    Res = Res + 1
                End If
            Next
            ' One missing tag leaves Res at 13 of 14, and the whole config.txt is replaced by the
            ' default from resources, discarding the user's other values.
            If Not Res = ConfigList.Count Then
                File.WriteAllText(GameFolder & "\config.txt", My.Resources.config)
            End If

            configpath = arquivo
            ' The lines are read after any rewrite, so configtext reflects the restored defaults.
            configtext = File.ReadAllLines(arquivo)
        End Sub
        ''' <summary>
        ''' Takes the first line containing the bracketed name and strips "[NAME] ", so "[RES] 2"
        ''' yields "2"; an absent name yields an empty string.
        ''' </summary>
        Public Function GetConfig(ConfigName As String) As String
            For Each line In configtext
                If line.Contains("[" & ConfigName & "]") Then
                    Return line.Replace("[" & ConfigName & "] ", "")
                End If
            Next
            Return String.Empty
        End Function
        ''' <summary>
        ''' ChangeConfig only edits configtext in memory; nothing reaches disk until this writes the
        ''' whole array back.
        ''' </summary>
        Public Sub SaveConfig()
            File.WriteAllLines(configpath, configtext)
        End Sub
        ''' <summary>
        ''' Replaces the first line containing the tag with a rebuilt "[NAME] value" line; if no
        ''' line matches, the array grows by one and the entry is appended.
        ''' </summary>
        Public Sub ChangeConfig(ConfigName As String, newvalue As String)
            For line = 0 To configtext.Count - 1
                If configtext(line).Contains("[" & ConfigName & "]") Then
                    configtext(line) = "[" & ConfigName & "] " & newvalue
                    Return
                End If
            Next
            Array.Resize(configtext, configtext.Length + 1)
            configtext(configtext.Length - 1) = "[" & ConfigName & "] " & newvalue
        End Sub
    End Class

    Public Class LauncherUtils
        Public LauncherInfo As LauncherInformation
        Public PatcherInfo As Patcher
        Public Dominio As String = My.Settings.Dominio
        ''' <summary>
        ''' Untyped; holds the error message string after a failed constructor and Nothing after
        ''' success, so callers test it rather than catching.
        ''' </summary>
        Public Exception = Nothing
        Public JsonBruto As String = ""
        Public Sub New()

            Try
                'Download php
                Dim PHP As String = DownloadText(Dominio & "/launcher/parametros.php").Replace("<BR>", "")
                ' Drops any text before the first "{"; a response without "{" makes Substring
                ' throw, which the Catch records.
                Dim resPHP As String = PHP.Substring(PHP.IndexOf("{"))

                Dim js As New System.Web.Script.Serialization.JavaScriptSerializer()
                LauncherInfo = js.Deserialize(Of LauncherInformation)(resPHP)

                JsonBruto = resPHP
                ' Unlike parametros.php, this response is only cleared of "<BR>", not trimmed to
                ' the first "{".
                If PatcherInfo Is Nothing Then
                    resPHP = DownloadText(Dominio & "/launcher/updates2.php").Replace("<BR>", "")
                    PatcherInfo = js.Deserialize(Of Patcher)(resPHP)
                End If

                Exception = Nothing
            Catch ex As Exception
                Exception = ex.Message
            End Try
        End Sub
        Public Function DownloadText(url As String) As String
            Dim request = CType(WebRequest.Create(url), HttpWebRequest)
            ' Clearing the proxy makes requests bypass the system proxy settings.
            request.Proxy = Nothing
            Dim response = CType(request.GetResponse(), HttpWebResponse)
            Dim texto As String
            Using reader = New StreamReader(response.GetResponseStream(), System.Text.Encoding.GetEncoding("iso-8859-1"))
                texto = reader.ReadToEnd()
            End Using
            Return texto
        End Function

        ''' <summary>
        ''' Applies, in list order, each patch of PatcherInfo whose versao is greater than the
        ''' [VERSION] of GameConf: the zip is downloaded into the game folder, extracted over it and
        ''' deleted, and [VERSION] is saved. A game file in use makes the extraction throw an
        ''' IOException, which is let through.
        ''' </summary>
        Public Sub AtualizarJogo()
            For Each patch As PatchList In PatcherInfo.Versoes
                ' The version is reread on every pass, so with VERSION 3 and patches 4 and 5, both
                ' apply, and if 5 fails a later run resumes at 5; a list out of order, 5 before 4,
                ' skips 4.
                If CInt(patch.versao) > CInt(GameConf.GetConfig("VERSION")) Then
                    Dim arquivoZip As String = GameFolder & "\" & patch.arquivo
                    Using cliente As New WebClient()
                        cliente.Proxy = Nothing
                        cliente.DownloadFile(Dominio & "/launcher/" & patch.arquivo, arquivoZip)
                    End Using
                    Using zip As ZipFile = ZipFile.Read(arquivoZip)
                        zip.ExtractAll(GameFolder, ExtractExistingFileAction.OverwriteSilently)
                    End Using
                    ' Runs only after extraction succeeds, so an exception leaves the zip file in
                    ' the game folder.
                    File.Delete(arquivoZip)
                    GameConf.ChangeConfig("VERSION", patch.versao)
                    GameConf.SaveConfig()
                End If
            Next
        End Sub

    End Class

#End Region

    ''' <summary>
    ''' Declared before GameConf so that it is already set when GameConf's constructor builds its
    ''' file paths.
    ''' </summary>
    Public GameFolder = AppDomain.CurrentDomain.BaseDirectory
    Public GameConf As New GameConfig(GameFolder & "\config.txt")

End Module
