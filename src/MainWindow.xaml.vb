Imports System.IO
Imports System.Windows

''' <summary>
''' Janela principal do launcher: atualiza o jogo, mostra as informações do servidor do jogo e a
''' seleção de canal, e abre as configurações.
''' </summary>
Class MainWindow

    Dim Utils As LauncherUtils

    Private Sub MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Utils = New LauncherUtils()
        ' Sem as informações do servidor, a janela fica aberta só com o botão de configurações.
        If Utils.Exception IsNot Nothing Then
            MessageBox.Show(Utils.Exception, "Erro", MessageBoxButton.OK, MessageBoxImage.Error)
            Return
        End If
        If Not AtualizarJogo() Then Return

        lstNovidades.ItemsSource = Utils.LauncherInfo.novidades
        lstUltimosKill.ItemsSource = Utils.LauncherInfo.UltimosKill
        lstTopSemana.ItemsSource = Utils.LauncherInfo.top_semana
        lstTopsOnline.ItemsSource = Utils.LauncherInfo.tops_online

        ' Os botões dos canais iniciam o jogo e fecham esta janela.
        Dim status As Status = Utils.LauncherInfo.status
        Select Case status.server.Count
            Case 1
                areaCanais.Content = New CanalSelection1Serv With {.ServerInformation = status}
            Case 2
                areaCanais.Content = New CanalSelection2Servs With {.ServerInformation = status}
            Case Is >= 3
                areaCanais.Content = New CanalSelection3Servs With {.ServerInformation = status}
        End Select
    End Sub

    ''' <summary>
    ''' Aplica os patches. Quando arquivos do jogo estão em uso, mostra os processos do jogo:
    ''' "Fechar jogo" encerra-os e tenta de novo, "Fechar launcher" encerra o launcher.
    ''' </summary>
    ''' <returns>False quando o launcher é encerrado.</returns>
    Private Function AtualizarJogo() As Boolean
        Try
            Utils.AtualizarJogo()
            Return True
        Catch ex As IOException
            Dim jogos = Process.GetProcesses().Where(Function(p) p.ProcessName.StartsWith("BZC") OrElse p.ProcessName.StartsWith("TALTADEX")).ToList()
            Dim dialogo As New DialogArquivoEmUso(jogos.Select(Function(p) p.ProcessName).ToList()) With {.Owner = Me}
            If dialogo.ShowDialog() Then
                For Each jogo In jogos
                    jogo.Kill()
                    jogo.WaitForExit()
                Next
                Return AtualizarJogo()
            End If
            Application.Current.Shutdown()
            Return False
        End Try
    End Function

    Private Sub BtnConfiguracoes_Click(sender As Object, e As RoutedEventArgs)
        Dim configuracoes As New FormConfig() With {.Owner = Me}
        configuracoes.ShowDialog()
    End Sub

End Class
