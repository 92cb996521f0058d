Namespace Controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FontList
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso lstFont IsNot Nothing Then
                lstFont.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lstFont = New System.Windows.Forms.ComboBox()
        Me.SuspendLayout()
        '
        'lstFont
        '
        Me.lstFont.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstFont.FormattingEnabled = True
        Me.lstFont.Location = New System.Drawing.Point(3, 3)
        Me.lstFont.Name = "lstFont"
        Me.lstFont.Size = New System.Drawing.Size(194, 21)
        Me.lstFont.TabIndex = 0
        '
        'FontList
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lstFont)
        Me.Name = "FontList"
        Me.Size = New System.Drawing.Size(200, 28)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents lstFont As System.Windows.Forms.ComboBox

End Class
End Namespace
