Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports GameServer
Imports Launcher.Launcher
Imports Xunit

''' <summary>
''' LauncherUtils contra o substituto do servidor do jogo (stubs/GameServer), numa porta livre do
''' loopback, com uma pasta de jogo vazia.
''' </summary>
Public Class LauncherUtilsTests
    Implements IDisposable

    Private ReadOnly pasta As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    ''' <summary>
    ''' Each instance gets its own free loopback port, and the stub server is started on it only
    ''' when a test calls Servir.
    ''' </summary>
    Private ReadOnly porta As Integer = PortaLivre()
    Private servidor As ServidorJogo
    ' A pasta www do substituto, copiada para a saída dos testes.
    Private Shared ReadOnly www As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "www")

    ''' <summary>
    ''' The default game files are created in the empty folder, and Dominio points at the loopback
    ''' port, so LauncherUtils downloads from the stub.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(pasta)
        GameFolder = pasta
        GameConf = New GameConfig(GameFolder & "\config.txt")
        My.Settings.Dominio = "http://127.0.0.1:" & porta
    End Sub

    ''' <summary>
    ''' Binding to port 0 makes the OS choose a free port; the listener is stopped at once so that
    ''' ServidorJogo can bind the same number.
    ''' </summary>
    Private Shared Function PortaLivre() As Integer
        Dim ouvinte As New TcpListener(IPAddress.Loopback, 0)
        ouvinte.Start()
        PortaLivre = CType(ouvinte.LocalEndpoint, IPEndPoint).Port
        ouvinte.Stop()
    End Function

    Private Sub Servir(pastaServida As String)
        servidor = New ServidorJogo(porta, pastaServida)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Only tests that called Servir have a server to close.
        If servidor IsNot Nothing Then servidor.Dispose()
    End Sub

    <Fact>
    Public Sub Le_as_informacoes_do_servidor()
        ' The expected values below come from the files in the stub's www folder.
        Servir(www)
        Dim utils As New LauncherUtils()

        Assert.Null(utils.Exception)
        Assert.Equal("Nova temporada de batalhas começou", utils.LauncherInfo.novidades(0).name)
        Assert.Equal("João", utils.LauncherInfo.UltimosKill(0).killed)
        Assert.Equal("Ângelo", utils.LauncherInfo.top_semana(0).nick)
        Assert.Equal("9", utils.LauncherInfo.tops_online(1).kills)
        Dim servidores = utils.LauncherInfo.status.server
        Assert.Equal({"Servidor Ação", "Servidor Clássico"}, servidores.Select(Function(s) s.server_name))
        Assert.Equal({75, 40, 5}, servidores(0).canal.Select(Function(c) c.percentual))
        Assert.Equal("2", servidores(1).server_id)
        ' The patch list offers versions 2 and 3, each with its own zip name.
        Assert.Equal({"2", "3"}, utils.PatcherInfo.Versoes.Select(Function(v) v.versao))
        Assert.Equal("patch3.zip", utils.PatcherInfo.Versoes(1).arquivo)
    End Sub

    <Fact>
    Public Sub O_servidor_padrao_e_lido_por_tls()
        ' The constructor replaced Dominio with a plain http loopback address, so only the
        ' declared default is checked here.
        Assert.StartsWith("https://", CStr(My.Settings.Properties("Dominio").DefaultValue))
    End Sub

    <Fact>
    Public Sub Guarda_o_erro_sem_servidor_e_sem_json()
        ' No server listens on the port yet, so the download fails: Exception holds a message and
        ' LauncherInfo stays Nothing.
        Dim semServidor As New LauncherUtils()
        Assert.NotEmpty(semServidor.Exception)
        Assert.Null(semServidor.LauncherInfo)

        Directory.CreateDirectory(Path.Combine(pasta, "launcher"))
        ' The server answers, but with text that isn't JSON, so a different error message is
        ' stored.
        File.WriteAllText(Path.Combine(pasta, "launcher", "parametros.php"), "Servidor em manutenção<BR>")
        Servir(pasta)
        Dim semJson As New LauncherUtils()

        Assert.NotEmpty(semJson.Exception)
        Assert.NotEqual(semServidor.Exception, semJson.Exception)
    End Sub

    <Fact>
    Public Sub Atualiza_o_jogo_com_os_patches_novos()
        Servir(www)
        Dim utils As New LauncherUtils()

        ' Starting from VERSION 1, patches 2 and 3 are both applied in order: patch 2 leaves
        ' leiame2.txt, patch 3 writes the final mapa.txt, the zips are removed, and VERSION
        ' becomes 3.
        utils.AtualizarJogo()

        Assert.Equal("mapa 3" & vbLf, File.ReadAllText(Path.Combine(pasta, "Data", "mapa.txt")))
        Assert.True(File.Exists(Path.Combine(pasta, "leiame2.txt")))
        Assert.Empty(Directory.GetFiles(pasta, "*.zip"))
        Assert.Contains("[VERSION] 3", File.ReadAllLines(Path.Combine(pasta, "config.txt")))
    End Sub

    <Fact>
    Public Sub Nao_aplica_patch_de_versao_ja_instalada()
        Servir(www)
        ' The change is made only in memory, not saved to disk; with VERSION 2 only patch 3
        ' applies, so leiame2.txt never appears.
        GameConf.ChangeConfig("VERSION", "2")
        Dim utils As New LauncherUtils()

        utils.AtualizarJogo()

        Assert.False(File.Exists(Path.Combine(pasta, "leiame2.txt")))
        Assert.Equal("mapa 3" & vbLf, File.ReadAllText(Path.Combine(pasta, "Data", "mapa.txt")))
        Assert.Equal("3", GameConf.GetConfig("VERSION"))
    End Sub
End Class
