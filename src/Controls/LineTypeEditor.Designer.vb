Namespace Controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LineTypeEditor
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lwLineType = New RenvaVo.Components.Controls.LineTypeListBox()
        Me.SuspendLayout()
        '
        'lwLineType
        '
        Me.lwLineType.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lwLineType.Lines.FormattingEnabled = True
        Me.lwLineType.Location = New System.Drawing.Point(0, 0)
        Me.lwLineType.Margin = New System.Windows.Forms.Padding(1)
        Me.lwLineType.Name = "lwLineType"
        Me.lwLineType.Size = New System.Drawing.Size(157, 238)
        Me.lwLineType.TabIndex = 0
        '
        'lnType
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lwLineType)
        Me.Name = "lnType"
        Me.Size = New System.Drawing.Size(157, 238)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lwLineType As RenvaVo.Components.Controls.LineTypeListBox

End Class
End Namespace
