Imports System.ComponentModel

Namespace Controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BlockList
    Inherits System.Windows.Forms.UserControl

    'BlockList overrides dispose to clean up the component list.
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
		Me.lstBlockList = New System.Windows.Forms.ComboBox()
		Me.StagToolTips = New System.Windows.Forms.ToolTip(Me.components)
		Me.SuspendLayout()
		'
		'lstBlockList
		'
		Me.lstBlockList.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.lstBlockList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.lstBlockList.Location = New System.Drawing.Point(0, 0)
		Me.lstBlockList.Name = "lstBlockList"
		Me.lstBlockList.Size = New System.Drawing.Size(183, 21)
		Me.lstBlockList.TabIndex = 4
		Me.StagToolTips.SetToolTip(Me.lstBlockList, Nothing)
		'
		'BlockList
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.Controls.Add(Me.lstBlockList)
		Me.Name = "BlockList"
		Me.Size = New System.Drawing.Size(183, 21)
		Me.ResumeLayout(False)

	End Sub
	Friend WithEvents lstBlockList As System.Windows.Forms.ComboBox
	Friend WithEvents StagToolTips As System.Windows.Forms.ToolTip
	
End Class
End Namespace
