' Shows the channels of two servers as buttons with progress bars and launches the chosen
' channel's executable from GameFolder. Setting ServerInformation fills both server labels, then
' reveals each channel's button and bar by composed name. Each button's Tag holds the executable
' name that Button_Click starts.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation
Imports System.Windows.Threading
Imports System.IO

Public Class CanalSelection2Servs
    ''' <summary>
    ''' Reads only server(0) and server(1). Channel index maps to control names, so server 2's
    ''' second channel becomes "Serv2Button2" and "Serv2Button2Bar". A channel with no matching
    ''' control is silently skipped.
    ''' </summary>
    Public WriteOnly Property ServerInformation() As Status
        Set(ByVal value As Status)
            ServName1.Content = value.server(0).server_name
            ServName2.Content = value.server(1).server_name


            For count As Integer = 0 To value.server(0).canal.Count - 1
                UnhideButtonByName("Serv1Button" & count + 1, value.server(0).canal(count).nome, String.Format("BZC[{0}-{1}].exe", value.server(0).server_id, value.server(0).canal(count).idcanal))
                SetBarValue("Serv1Button" & count + 1 & "Bar", value.server(0).canal(count).percentual)

            Next

            For count As Integer = 0 To value.server(1).canal.Count - 1
                UnhideButtonByName("Serv2Button" & count + 1, value.server(1).canal(count).nome, String.Format("BZC[{0}-{1}].exe", value.server(1).server_id, value.server(1).canal(count).idcanal))
                SetBarValue("Serv2Button" & count + 1 & "Bar", value.server(1).canal(count).percentual)

            Next


        End Set
    End Property
    Private Sub Button_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            Dim button As Button = sender
            ' The tag for server 1, channel 1 ("BZC[1-1].exe") is swapped for "BZC.exe", and every
            ' other tag is used unchanged.
            Dim path As Object = GameFolder & "\" & If(button.Tag <> "BZC[1-1].exe", button.Tag, "BZC.exe")

            Process.Start(path)

            ' This is reached only if Process.Start succeeds; otherwise the window stays open and
            ' the error box is shown.
            Window.GetWindow(Me).Close()

        Catch
            MessageBox.Show("Ocorreu um erro ao executar o jogo." & vbCrLf & " Reinstale ou entre em contato com o suporte.", "Erro", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub
    Public Sub UnhideButtonByName(ByVal name As String, ByVal renamebutton As String, ByVal TextTag As String)
        For Each child As Button In maingrid.Children.OfType(Of Button)
            ' Only Buttons are enumerated, so the "Bar" comparison can match just a Button with
            ' that name, never the ProgressBar.
            If child.Name = name Or child.Name = name + "Bar" Then
                child.Visibility = Windows.Visibility.Visible
                child.Tag = TextTag
                child.Content = renamebutton
                AddHandler child.Click, AddressOf Button_Click
            End If

        Next
    End Sub
    Public Sub SetBarValue(ByVal name As String, ByVal value As Integer)
        For Each oneobject As UIElement In maingrid.Children
            If TypeOf oneobject Is ProgressBar Then
                Dim onebar As ProgressBar = oneobject
                ' Both statements after Then run only when the name matches, because this is a
                ' single-line If.
                If onebar.Name = name Then onebar.Value = value : onebar.Visibility = Windows.Visibility.Visible
            End If
        Next
    End Sub
End Class
