Namespace Controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TextFont
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lstFonts = New System.Windows.Forms.ComboBox()
        Me.SuspendLayout()
        '
        'lstFonts
        '
        Me.lstFonts.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstFonts.FormattingEnabled = True
        Me.lstFonts.Items.AddRange(New Object() {"Standard"})
        Me.lstFonts.Location = New System.Drawing.Point(0, 0)
        Me.lstFonts.Name = "lstFonts"
        Me.lstFonts.Size = New System.Drawing.Size(183, 21)
        Me.lstFonts.TabIndex = 0
        '
        'TextFont
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lstFonts)
        Me.Name = "TextFont"
        Me.Size = New System.Drawing.Size(183, 21)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lstFonts As ComboBox
End Class
End Namespace
