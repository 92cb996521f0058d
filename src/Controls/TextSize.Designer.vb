Namespace Controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TextSize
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
        Me.components = New System.ComponentModel.Container()
        Me.lstTextSize = New System.Windows.Forms.ComboBox()
        Me.StagToolTips = New System.Windows.Forms.ToolTip(Me.components)
        Me.SuspendLayout()
        '
        'lstTextSize
        '
        Me.lstTextSize.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstTextSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.lstTextSize.FormattingEnabled = True
        Me.lstTextSize.Items.AddRange(New Object() {"5", "10", "15", "25", "50"})
        Me.lstTextSize.Location = New System.Drawing.Point(0, 0)
        Me.lstTextSize.Name = "lstTextSize"
        Me.lstTextSize.Size = New System.Drawing.Size(80, 21)
        Me.lstTextSize.TabIndex = 0
        '
        'StagToolTips
        '
        Me.StagToolTips.BackColor = System.Drawing.Color.White
        '
        'TextSize
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lstTextSize)
        Me.Name = "TextSize"
        Me.Size = New System.Drawing.Size(80, 21)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lstTextSize As ComboBox
    Friend WithEvents StagToolTips As ToolTip
End Class
End Namespace
