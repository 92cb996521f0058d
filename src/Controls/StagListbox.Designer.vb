Namespace Controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class StagListbox
    Inherits System.Windows.Forms.UserControl

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lstList = New System.Windows.Forms.ListBox()
        Me.SuspendLayout()
        '
        'lstList
        '
        Me.lstList.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstList.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lstList.FormattingEnabled = True
        Me.lstList.Location = New System.Drawing.Point(3, 3)
        Me.lstList.Name = "lstList"
        Me.lstList.Size = New System.Drawing.Size(190, 22)
        Me.lstList.TabIndex = 1
        '
        'StagListbox
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lstList)
        Me.Margin = New System.Windows.Forms.Padding(1)
        Me.Name = "StagListbox"
        Me.Size = New System.Drawing.Size(196, 28)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents lstList As System.Windows.Forms.ListBox

End Class
End Namespace
