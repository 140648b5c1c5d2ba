''' <summary>
''' Code-behind for the WPF application class; it declares no members here.
''' </summary>
Class Application

End Class
