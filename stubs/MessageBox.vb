' Stand-in for WPF's System.Windows.MessageBox, which does not run here: Show writes its text to
' the console.
Namespace Global.System.Windows

    Public Class MessageBox
        Public Shared Sub Show(messageBoxText As String)
            Console.WriteLine(messageBoxText)
        End Sub
    End Class

End Namespace
