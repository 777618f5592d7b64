''' <summary>
''' The base of the script panels that a host window shows.
''' </summary>
Public Class ScriptPanel
    Inherits UserControl
End Class
