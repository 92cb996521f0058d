Namespace Controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class StagCombo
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
        Me.lstCombo = New System.Windows.Forms.ComboBox()
        Me.SuspendLayout()
        '
        'lstCombo
        '
        Me.lstCombo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.lstCombo.FormattingEnabled = True
        Me.lstCombo.Location = New System.Drawing.Point(3, 3)
        Me.lstCombo.Name = "lstCombo"
        Me.lstCombo.Size = New System.Drawing.Size(190, 21)
        Me.lstCombo.TabIndex = 1
        '
        'StagCombo
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lstCombo)
        Me.Margin = New System.Windows.Forms.Padding(1)
        Me.Name = "StagCombo"
        Me.Size = New System.Drawing.Size(196, 28)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents lstCombo As System.Windows.Forms.ComboBox

End Class
End Namespace
