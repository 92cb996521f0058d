Namespace Controls
''' <summary>
''' Friend scope limits this control to its own assembly.
''' </summary>
Friend Class FontList
    Dim parentForm As Object

    Public Sub New()

        MyBase.New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub
End Class
End Namespace
