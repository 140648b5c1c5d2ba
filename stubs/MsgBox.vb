' Stand-in for Microsoft.VisualBasic's MsgBox, which needs Windows Forms and fails here: it writes
' the prompt to the console. Module1 finds it first, since it stands in Module1's own namespace.
Module MsgBoxStandIn

    Public Function MsgBox(Prompt As Object) As MsgBoxResult
        Console.WriteLine(Prompt)
        Return MsgBoxResult.Ok
    End Function

End Module
