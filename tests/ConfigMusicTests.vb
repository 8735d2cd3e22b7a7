Imports Xunit

''' <summary>
''' ConfigMusic must raise PropertyChanged with the property's own name on each change, and stay
''' silent when a property gets the value it already has.
''' </summary>
Public Class ConfigMusicTests
    <Fact>
    Public Sub Avisa_a_mudanca_com_o_nome_da_propriedade()
        Dim musica As New ConfigMusic()
        Dim nomes As New List(Of String)
        AddHandler musica.PropertyChanged, Sub(s, e) nomes.Add(e.PropertyName)

        musica.Music = "Abertura"
        musica.FileName = "abertura.mp3"
        musica.File = "Music\abertura.mp3"
        ' The same value again raises no event, so the list must hold exactly three names, in
        ' assignment order.
        musica.Music = "Abertura"

        Assert.Equal({"Music", "FileName", "File"}, nomes)
    End Sub
End Class
