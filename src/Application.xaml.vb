''' <summary>
''' Declares the application class with an empty body, adding no behavior of its own.
''' </summary>
Class Application

End Class
