Module ControlsWindow
    Sub Run()
    End Sub
End Module
