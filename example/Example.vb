' Hands its one argument, the tagged string, to the module's entry as the system's menu does.
Module Example
    Sub Main(ByVal args() As String)
        Call New MODOEUPDTSQT_OLD.clsMain().Execute(args(0), "FORM")
    End Sub
End Module
