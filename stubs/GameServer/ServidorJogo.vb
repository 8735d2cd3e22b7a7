' Substituto do servidor web do jogo, que não pode ser obtido aqui. Serve os arquivos de uma
' pasta (www/, copiada ao lado do programa) por HTTP no loopback, tal como estão: os .php são
' texto em ISO-8859-1, como os do servidor do jogo.
Imports System.IO
Imports System.Net
Imports System.Threading

''' <summary>
''' Servidor HTTP em 127.0.0.1 que responde a cada pedido com o arquivo da pasta no mesmo caminho,
''' ou com 404 quando a pasta não o tem.
''' </summary>
Public Class ServidorJogo
    Implements IDisposable

    Private ReadOnly ouvinte As New HttpListener()
    Private ReadOnly pasta As String

    Public Sub New(porta As Integer, pasta As String)
        Me.pasta = pasta
        ouvinte.Prefixes.Add("http://127.0.0.1:" & porta & "/")
        ouvinte.Start()
        ouvinte.BeginGetContext(AddressOf Atender, Nothing)
    End Sub

    Private Sub Atender(resultado As IAsyncResult)
        Dim contexto As HttpListenerContext
        Try
            contexto = ouvinte.EndGetContext(resultado)
        Catch ex As Exception
            ' O servidor foi fechado.
            Return
        End Try
        ouvinte.BeginGetContext(AddressOf Atender, Nothing)

        Dim arquivo = Path.Combine(pasta, contexto.Request.Url.AbsolutePath.TrimStart("/"c))
        If File.Exists(arquivo) Then
            Dim conteudo = File.ReadAllBytes(arquivo)
            contexto.Response.ContentType = If(arquivo.EndsWith(".zip"), "application/zip", "text/html; charset=ISO-8859-1")
            contexto.Response.OutputStream.Write(conteudo, 0, conteudo.Length)
        Else
            contexto.Response.StatusCode = 404
        End If
        contexto.Response.Close()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ouvinte.Close()
    End Sub

    ''' <summary>
    ''' GameServer.exe porta: serve a pasta www ao lado do programa até ser encerrado (Ctrl+C).
    ''' </summary>
    Public Shared Sub Main(args As String())
        Dim servidor As New ServidorJogo(CInt(args(0)), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "www"))
        Console.WriteLine("Servidor do jogo (substituto) em http://127.0.0.1:" & args(0))
        Thread.Sleep(Timeout.Infinite)
    End Sub
End Class
