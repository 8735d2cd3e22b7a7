Imports System.Windows.Controls

Partial Public Class CanalButton
    Inherits UserControl
End Class
