' Holds a music name, file name and file path as bindable properties. Every setter that stores a
' different value raises PropertyChanged through one overridable method.
Imports System.ComponentModel

Public Class ConfigMusic
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Property Music As String
        Set(value As String)
            ' VB string comparison treats Nothing and an empty string as equal, so setting "" over
            ' an unset value stores nothing and raises no event.
            If (value <> Me._Music) Then
                Me._Music = value
                Me.NotifyPropertyChanged("Music")
            End If
        End Set
        Get
            Return _Music
        End Get
    End Property
    Public Property FileName As String
        Set(value As String)
            If (value <> _Filename) Then
                _Filename = value
                Me.NotifyPropertyChanged("FileName")
            End If
        End Set
        Get
            Return _Filename
        End Get
    End Property
    Public Property File As String
        Set(value As String)
            If (value <> _File) Then
                _File = value
                Me.NotifyPropertyChanged("File")
            End If
        End Set
        Get
            Return _File
        End Get
    End Property

    Private _Music As String
    Private _File As String
    Private _Filename

    Private Sub NotifyPropertyChanged(ByVal propertyName As String)
        ' All three setters funnel through here, so an override of OnPropertyChanged in a subclass
        ' sees each change before the event is raised.
        Me.OnPropertyChanged(New PropertyChangedEventArgs(propertyName))
    End Sub

    Protected Overridable Sub OnPropertyChanged(ByVal e As  _
            PropertyChangedEventArgs)
        RaiseEvent PropertyChanged(Me, e)
    End Sub
End Class
