''' <summary>
''' Preferences of the user, kept in the private options file: the dialog's last position.
''' </summary>
Public Class ToolPrivatePreferences
    Public Property Form1Left As Integer
    Public Property Form1Top As Integer
End Class
