Namespace Controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LineWeightListBox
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
        Me.lstWeight = New System.Windows.Forms.ListBox()
        Me.SuspendLayout()
        '
        'lstWeight
        '
        Me.lstWeight.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstWeight.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lstWeight.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.lstWeight.FormattingEnabled = True
        Me.lstWeight.Location = New System.Drawing.Point(0, 0)
        Me.lstWeight.Margin = New System.Windows.Forms.Padding(0)
        Me.lstWeight.Name = "lstWeight"
        Me.lstWeight.Size = New System.Drawing.Size(110, 112)
        Me.lstWeight.TabIndex = 0
        '
        'LineWeightListbox
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lstWeight)
        Me.Name = "LineWeightListbox"
        Me.Size = New System.Drawing.Size(110, 112)
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents lstWeight As System.Windows.Forms.ListBox
End Class
End Namespace
