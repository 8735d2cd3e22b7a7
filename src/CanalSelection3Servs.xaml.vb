' A WPF window lists the channels of three servers. Setting ServerInformation writes each server's
' name to a label. For each channel it then shows a button that holds the channel name and an
' executable file name, and a progress bar filled with the channel percentage. Clicking a shown
' button starts that executable from GameFolder and closes the window holding this control, or
' shows an error box if that fails.
Imports System.Windows
Imports System.Windows.Controls

Public Class CanalSelection3Servs

    ''' <summary>
    ''' Button and bar names are built from the server position and the channel index plus one, so
    ''' channel index 0 of the second server sets Serv2Button1 and Serv2Button1Bar. A channel with
    ''' no control of that name changes nothing.
    ''' </summary>
    Public WriteOnly Property ServerInformation As Status
        Set(ByVal value As Status)
            ServName1.Content = value.server(0).server_name
            ServName2.Content = value.server(1).server_name
            ServName3.Content = value.server(2).server_name
            For i = 0 To value.server(0).canal.Count() - 1
                UnhideButtonByName("Serv1Button" & (i + 1), value.server(0).canal(i).nome, String.Format("TALTADEX[{0}-{1}].exe", value.server(0).server_id, value.server(0).canal(i).idcanal))
                SetBarValue("Serv1Button" & (i + 1) & "Bar", value.server(0).canal(i).percentual)
            Next
            For i = 0 To value.server(1).canal.Count() - 1
                UnhideButtonByName("Serv2Button" & (i + 1), value.server(1).canal(i).nome, String.Format("TALTADEX[{0}-{1}].exe", value.server(1).server_id, value.server(1).canal(i).idcanal))
                SetBarValue("Serv2Button" & (i + 1) & "Bar", value.server(1).canal(i).percentual)
            Next
            For i = 0 To value.server(2).canal.Count() - 1
                UnhideButtonByName("Serv3Button" & (i + 1), value.server(2).canal(i).nome, String.Format("TALTADEX[{0}-{1}].exe", value.server(2).server_id, value.server(2).canal(i).idcanal))
                SetBarValue("Serv3Button" & (i + 1) & "Bar", value.server(2).canal(i).percentual)
            Next
        End Set
    End Property
    Private Sub Button_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            Dim clickedButton As Button = CType(sender, Button)
            ' Channel 1 of server 1 starts the plain TALTADEX.exe. Every other tag is used as the
            ' file name, so server_id 2 with idcanal 3 gives GameFolder\TALTADEX[2-3].exe.
            Dim Filename As Object = GameFolder & "\" & If(clickedButton.Tag <> "TALTADEX[1-1].exe", clickedButton.Tag, "TALTADEX.exe")
            Process.Start(Filename)
            Window.GetWindow(Me).Close()
        Catch ex As Exception
            MessageBox.Show("Ocorreu um erro ao executar o jogo." & vbCrLf & " Reinstale ou entre em contato com o suporte.", "Erro", MessageBoxButton.OK,
                            MessageBoxImage.Error)
        End Try
    End Sub
    Public Sub UnhideButtonByName(ByVal name As String, ByVal renamebutton As String, ByVal TextTag As String)
        ' Only Button children of maingrid are searched, so the name & "Bar" match can only hit a
        ' Button. The Tag gets the file name that Button_Click later reads.
        For Each child As Button In maingrid.Children.OfType(Of Button)()
            If child.Name = name Or child.Name = name & "Bar" Then
                child.Visibility = Visibility.Visible
                child.Tag = TextTag
                child.Content = renamebutton
                AddHandler child.Click, AddressOf Button_Click
            End If
        Next
    End Sub

    Public Sub SetBarValue(ByVal name As String, ByVal value As Integer)
        ' Only direct ProgressBar children of maingrid are checked, and the one whose Name matches
        ' gets the value and is made visible.
        For Each elem As UIElement In Me.maingrid.Children
            If TypeOf elem Is System.Windows.Controls.ProgressBar Then
                With DirectCast(elem, ProgressBar)
                    If .Name = name Then
                        .Value = value
                        .Visibility = Visibility.Visible
                    End If
                End With
            End If
        Next
    End Sub

End Class
