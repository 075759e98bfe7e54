' Stand-in for the Strewn Tea program, which can't be had here: it only shows its name.
Module StrewnTea
    Sub Main()
        MsgBox("Strewn Tea", MsgBoxStyle.Information, "Strewn Tea")
    End Sub
End Module
