' Wraps the inner lstCombo control, passing its Items and Text through and re-raising its
' selection change as this control's own SelectedIndexChanged event, with the wrapper as the
' argument so handlers never get the inner control.
Namespace Controls
Public Class StagCombo

#Region " DLL Stuff "

    'Event
    Public Event SelectedIndexChanged(cbo As StagCombo)
    Private mPaletteSet As Object

    'Properties
    Public Property PaletteSet As Object
        Get
            Return mPaletteSet
        End Get
        Set(value As Object)
            mPaletteSet = value
        End Set
    End Property

    Public ReadOnly Property Items As Object
        Get
            Return lstCombo.Items
        End Get
    End Property

    Public Overrides Property Text As String
        Get
            Return lstCombo.Text
        End Get
        Set(value As String)
            lstCombo.Text = value
        End Set
    End Property

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        Select Case m.Msg
            ' Consumes only a WM_COMMAND whose whole WParam equals 1; every other message goes on
            ' to the base handler.
            Case &H111    '273 wm_Command
                Select Case (m.WParam.ToInt32)
                    Case &H1   '1 - cmb
                        RaiseEvent SelectedIndexChanged(Me)
                        ' The zero result and early return keep the base WndProc from also
                        ' handling this message.
                        m.Result = IntPtr.Zero
                        Return
                End Select
        End Select
        MyBase.WndProc(m)
    End Sub

    Private Sub cbo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstCombo.SelectedIndexChanged
        RaiseEvent SelectedIndexChanged(Me)
    End Sub

#End Region

End Class
End Namespace
