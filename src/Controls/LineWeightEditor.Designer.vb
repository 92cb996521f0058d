Namespace Controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LineWeightEditor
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
        Me.lwLineWeight = New RenvaVo.Components.Controls.LineWeightListBox()
        Me.SuspendLayout()
        '
        'lwLineWeight
        '
        Me.lwLineWeight.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lwLineWeight.Location = New System.Drawing.Point(0, 0)
        Me.lwLineWeight.Margin = New System.Windows.Forms.Padding(0)
        Me.lwLineWeight.Name = "lwLineWeight"
        Me.lwLineWeight.Size = New System.Drawing.Size(115, 114)
        Me.lwLineWeight.TabIndex = 0
        '
        'LineWeightEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lwLineWeight)
        Me.Name = "LineWeightEditor"
        Me.Size = New System.Drawing.Size(115, 114)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lwLineWeight As RenvaVo.Components.Controls.LineWeightListBox
End Class
End Namespace
