Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

''' <summary>
''' Dialog exibida quando arquivos estão em uso e impedem o download.
''' </summary>
Partial Public Class DialogArquivoEmUso
    Inherits Window

    ''' <summary>
    ''' Construtor que recebe a lista de processos que estão usando o cliente.
    ''' </summary>
    ''' <param name="itens">Lista de nomes de processos em execução.</param>
    Public Sub New(ByVal itens As List(Of String))
        InitializeComponent()

        ' A null or empty list collapses the panel and leaves only the message.
        If itens IsNot Nothing AndAlso itens.Count > 0 Then
            lstItens.ItemsSource = itens
            pnlLista.Visibility = Visibility.Visible
        Else
            pnlLista.Visibility = Visibility.Collapsed
        End If
    End Sub

    ''' <summary>
    ''' Confirma o fechamento do jogo.
    ''' </summary>
    Private Sub BtnFecharJogo_Click(sender As Object, e As RoutedEventArgs)
        ' Setting DialogResult closes the dialog and becomes the ShowDialog result. True means
        ' close the game.
        DialogResult = True
    End Sub

    ''' <summary>
    ''' Cancela e fecha a dialog.
    ''' </summary>
    Private Sub BtnFecharLauncher_Click(sender As Object, e As RoutedEventArgs)
        DialogResult = False
    End Sub

    ''' <summary>
    ''' Fecha a dialog com ESC.
    ''' </summary>
    Private Sub Dialog_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.Key = Key.Escape Then
            ' Escape gives the same answer as the close-launcher button.
            DialogResult = False
        End If
    End Sub

    ''' <summary>
    ''' Permite mover a dialog clicando em qualquer área.
    ''' </summary>
    Private Sub Dialog_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles Me.MouseDown
        If e.ChangedButton = MouseButton.Left Then
            ' With no title bar the window is dragged from here. DragMove needs the left button
            ' held down.
            DragMove()
        End If
    End Sub
End Class
