' Fills a channel selection grid from the first server in a Status and launches the chosen
' channel's executable. Setting ServerInformation shows the server name, then for each channel
' reveals a numbered button, labels it, tags it with an executable name, and sets its progress
' bar. Controls are found by name in maingrid, so their names must follow the Serv1Button{n} and
' Serv1Button{n}Bar pattern.
Imports System.Web.Script.Serialization
Imports System.Windows.Threading
Imports System.Windows
Imports System.Windows.Controls

Class CanalSelection1Serv
#Region "Properties"
    Public WriteOnly Property ServerInformation As Status
        Set(ByVal value As Status)
            ServName1.Content = value.server(0).server_name
            For i As Integer = 0 To value.server(0).canal.Count - 1
                ' Channel i maps to button i+1; for example, server_id 2 and idcanal 3 give the
                ' tag BZC[2-3].exe.
                UnhideButtonByName("Serv1Button" & i + 1, value.server(0).canal(i).nome, String.Format("BZC[{0}-{1}].exe", value.server(0).server_id, value.server(0).canal(i).idcanal))
                SetBarValue("Serv1Button" & i + 1 & "Bar", value.server(0).canal(i).percentual)
            Next
        End Set
    End Property
#End Region

    Private Sub Button_Click(ByVal sender As Object, e As Windows.RoutedEventArgs)
        Try
            Dim btn As Button = CType(sender, Button)
            ' The BZC[1-1].exe tag is replaced by BZC.exe; any other tag is used as the file name.
            Dim caminho = GameFolder & "\" & If(btn.Tag <> "BZC[1-1].exe", btn.Tag, "BZC.exe")
            Process.Start(caminho)
            Window.GetWindow(Me).Close()
        Catch ex As Exception
            ' Any failure to start the process lands here, and the window stays open.
            MessageBox.Show("Ocorreu um erro ao executar o jogo." & vbNewLine & " Reinstale ou entre em contato com o suporte.", "Erro", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

#Region "Functions"
    Sub UnhideButtonByName(ByVal name As String, ByVal renamebutton As String, ByVal TextTag As String)
        For Each Bt As Controls.Button In maingrid.Children.OfType(Of System.Windows.Controls.Button)()
            If Bt.Name = name Or Bt.Name = name & "Bar" Then
                Bt.Visibility = Windows.Visibility.Visible

                Bt.Tag = TextTag
                Bt.Content = renamebutton
                AddHandler Bt.Click, AddressOf Button_Click
            End If
        Next
    End Sub

    Sub SetBarValue(ByVal name As String, ByVal value As Integer)
        For Each element As UIElement In maingrid.Children

            If TypeOf element Is ProgressBar Then

                Dim pb As ProgressBar = TryCast(element, ProgressBar)
                If pb.Name = name Then
                    pb.Value = value
                    pb.Visibility = Windows.Visibility.Visible
                End If
            End If
        Next
    End Sub
#End Region

    
End Class
