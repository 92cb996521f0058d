Namespace Controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DimArrowheads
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
        Me.components = New System.ComponentModel.Container()
        Me.lstArrowHead = New System.Windows.Forms.ComboBox()
        Me.StagToolTips = New System.Windows.Forms.ToolTip(Me.components)
        Me.SuspendLayout()
        '
        'lstArrowHead
        '
        Me.lstArrowHead.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstArrowHead.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.lstArrowHead.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.lstArrowHead.FormattingEnabled = True
        Me.lstArrowHead.Location = New System.Drawing.Point(3, 3)
        Me.lstArrowHead.Name = "lstArrowHead"
        Me.lstArrowHead.Size = New System.Drawing.Size(250, 30)
        Me.lstArrowHead.TabIndex = 0
        Me.StagToolTips.SetToolTip(Me.lstArrowHead, "Select the dimension arrowhead")
        '
        'DimArrowheads
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lstArrowHead)
        Me.Name = "DimArrowheads"
        Me.Size = New System.Drawing.Size(256, 36)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents lstArrowHead As System.Windows.Forms.ComboBox
    Friend WithEvents StagToolTips As System.Windows.Forms.ToolTip
End Class
End Namespace
