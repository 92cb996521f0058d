Namespace Controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UnitListBox
    Inherits System.Windows.Forms.UserControl

    'UserControl1 overrides dispose to clean up the component list.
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
        Me.components = New System.ComponentModel.Container()
        Me.lstUnit = New System.Windows.Forms.ComboBox()
        Me.StagToolTips = New System.Windows.Forms.ToolTip(Me.components)
        Me.SuspendLayout()
        '
        'lstUnit
        '
        Me.lstUnit.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstUnit.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.lstUnit.Location = New System.Drawing.Point(0, 0)
        Me.lstUnit.Margin = New System.Windows.Forms.Padding(0)
        Me.lstUnit.MaxDropDownItems = 12
        Me.lstUnit.Name = "lstUnit"
        Me.lstUnit.Size = New System.Drawing.Size(186, 21)
        Me.lstUnit.TabIndex = 0
        '
        'StagToolTips
        '
        '
        'UnitListBox
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lstUnit)
        Me.Name = "UnitListBox"
        Me.Size = New System.Drawing.Size(186, 21)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lstUnit As System.Windows.Forms.ComboBox
    Friend WithEvents StagToolTips As System.Windows.Forms.ToolTip

End Class
End Namespace
