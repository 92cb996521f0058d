' Presents the inner lstList control through this wrapper, holding no list state of its own.
' Items, selection, text and the DisplayMember and ValueMember names are each read and written
' straight through to lstList. Selection changes reach callers as this control's
' SelectedIndexChanged event, with the wrapper as the argument. The event is raised both from
' lstList's own event and from an intercepted WM_COMMAND message.
Namespace Controls
Public Class StagListbox

#Region " DLL Stuff "

    'Event
    Public Event SelectedIndexChanged(lst As StagListbox)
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
            Return lstList.Items
        End Get
    End Property

    Public Property SelectedIndex As Integer
        Get
            Return lstList.SelectedIndex
        End Get
        Set(value As Integer)
            lstList.SelectedIndex = value
        End Set
    End Property

    Public Property SelectedValue As Object       'ValueMember
        Get
            Return lstList.SelectedValue
        End Get
        Set(value As Object)
            lstList.SelectedValue = value
        End Set
    End Property

    Public Overrides Property Text As String
        Get
            Return lstList.Text
        End Get
        Set(value As String)
            lstList.Text = value
        End Set
    End Property

    Public Property DisplayMember As String
        Get
            Return lstList.DisplayMember
        End Get
        Set(value As String)
            lstList.DisplayMember = value
        End Set
    End Property

    Public Property ValueMember As String
        Get
            Return lstList.ValueMember
        End Get
        Set(value As String)
            lstList.ValueMember = value
        End Set
    End Property

    Public Property SelectedItem As Object
        Get
            Return lstList.SelectedItem
        End Get
        Set(value As Object)
            lstList.SelectedItem = value
        End Set
    End Property

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        Select Case m.Msg
            ' Matches only when the whole WParam is 1. The message is then marked handled with a
            ' zero result and is not passed to the base WndProc.
            Case &H111    '273 wm_Command
                Select Case (m.WParam.ToInt32)
                    Case &H1   'lst 1
                        RaiseEvent SelectedIndexChanged(Me)
                        m.Result = IntPtr.Zero
                        Return
                End Select
        End Select
        MyBase.WndProc(m)
    End Sub

    ''' <summary>
    ''' Forwards lstList's change under this control's identity, so subscribers get the StagListbox
    ''' rather than the inner list.
    ''' </summary>
    Private Sub lst_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstList.SelectedIndexChanged
        RaiseEvent SelectedIndexChanged(Me)
    End Sub

#End Region

End Class
End Namespace
