Imports System.IO
Imports Launcher.Launcher
Imports Xunit

' GameFolder e GameConf são do módulo Launcher e valem para todos os testes.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' GameConfig numa pasta de jogo vazia, para onde GameFolder aponta.
''' </summary>
Public Class GameConfigTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each Fact gets its own random, empty folder
    ''' under the temp path.
    ''' </summary>
    Private ReadOnly pasta As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())

    Public Sub New()
        Directory.CreateDirectory(pasta)
        ' Tests run one at a time, so each test reads its own folder through GameFolder.
        GameFolder = pasta
    End Sub

    <Fact>
    Public Sub Recria_os_arquivos_que_faltam_com_os_padroes()
        ' All three files are missing, so the constructor writes each embedded default to disk;
        ' the default config has VERSION 1.
        Dim conf As New GameConfig(GameFolder & "\config.txt")

        Assert.Equal(My.Resources.config, File.ReadAllText(Path.Combine(pasta, "config.txt")))
        Assert.Equal(My.Resources.Music, File.ReadAllText(Path.Combine(pasta, "Music.txt")))
        Assert.Equal(My.Resources.sound, File.ReadAllText(Path.Combine(pasta, "sound.txt")))
        Assert.Equal("1", conf.GetConfig("VERSION"))
    End Sub

    <Fact>
    Public Sub Config_sem_uma_tag_volta_aos_padroes()
        ' Splitting on CR and LF with RemoveEmptyEntries drops the blank pieces; changing RES from
        ' 1 to 7 shows that a complete file is read as it stands.
        Dim linhas = My.Resources.config.Replace("[RES] 1", "[RES] 7").Split(vbCrLf.ToCharArray(), StringSplitOptions.RemoveEmptyEntries)
        File.WriteAllLines(Path.Combine(pasta, "config.txt"), linhas)
        Assert.Equal("7", New GameConfig(GameFolder & "\config.txt").GetConfig("RES"))

        ' Without the [DXT] line, the whole config goes back to the defaults: RES reads 1 again,
        ' and the file is rewritten to match the embedded default.
        File.WriteAllLines(Path.Combine(pasta, "config.txt"), linhas.Where(Function(l) Not l.StartsWith("[DXT]")))
        Dim conf As New GameConfig(GameFolder & "\config.txt")

        Assert.Equal("1", conf.GetConfig("RES"))
        Assert.Equal(My.Resources.config, File.ReadAllText(Path.Combine(pasta, "config.txt")))
    End Sub

    <Fact>
    Public Sub Altera_acrescenta_e_grava()
        Dim conf As New GameConfig(GameFolder & "\config.txt")
        ' An unknown tag gives an empty string.
        Assert.Equal("", conf.GetConfig("NOVA"))

        conf.ChangeConfig("MUSIC", "80")
        conf.ChangeConfig("NOVA", "3")
        ' ChangeConfig replaces an existing tag in place and appends a new one at the end; only
        ' SaveConfig writes them to disk.
        conf.SaveConfig()

        Dim linhas = File.ReadAllLines(Path.Combine(pasta, "config.txt"))
        Assert.Equal(1, linhas.Count(Function(l) l.StartsWith("[MUSIC]")))
        Assert.Contains("[MUSIC] 80", linhas)
        Assert.Equal("[NOVA] 3", linhas.Last())
        ' A fresh GameConfig reads the file again, which proves that the saved value is on disk.
        Assert.Equal("80", New GameConfig(GameFolder & "\config.txt").GetConfig("MUSIC"))
    End Sub
End Class
