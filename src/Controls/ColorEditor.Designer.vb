Imports RenvaVo

Namespace Controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ColorEditor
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
        Me.lwColor = New ColorListBox()
        Me.SuspendLayout()
        '
        'lwColor
        '
        Me.lwColor.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.lwColor.Location = New System.Drawing.Point(3, 3)
        Me.lwColor.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.lwColor.Name = "lwColor"
        Me.lwColor.Size = New System.Drawing.Size(262, 24)
        Me.lwColor.TabIndex = 0
        '
        'ColorEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lwColor)
        Me.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Name = "ColorEditor"
        Me.Size = New System.Drawing.Size(269, 31)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents lwColor As ColorListBox
End Class
End Namespace
