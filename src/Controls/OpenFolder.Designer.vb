Namespace Controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class OpenFolder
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
        Me.StagToolTips = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnOpenFolder = New System.Windows.Forms.Button()
        Me.txtFolder = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'btnOpenFolder
        '
        Me.btnOpenFolder.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnOpenFolder.Location = New System.Drawing.Point(271, 2)
        Me.btnOpenFolder.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.btnOpenFolder.Name = "btnOpenFolder"
        Me.btnOpenFolder.Size = New System.Drawing.Size(29, 23)
        Me.btnOpenFolder.TabIndex = 10010
        Me.btnOpenFolder.Tag = ComponentOwnerIDs.btnOpenFolderID
        Me.btnOpenFolder.Text = "...."
        Me.btnOpenFolder.UseVisualStyleBackColor = True
        '
        'txtFolder
        '
        Me.txtFolder.Enabled = False
        Me.txtFolder.Location = New System.Drawing.Point(0, 3)
        Me.txtFolder.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.txtFolder.Name = "txtFolder"
        Me.txtFolder.Size = New System.Drawing.Size(267, 20)
        Me.txtFolder.TabIndex = 10011
        Me.txtFolder.Tag = ComponentOwnerIDs.txtFolderID
        '
        'OpenFolder
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.txtFolder)
        Me.Controls.Add(Me.btnOpenFolder)
        Me.Name = "OpenFolder"
        Me.Size = New System.Drawing.Size(300, 28)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents StagToolTips As System.Windows.Forms.ToolTip
    Friend WithEvents btnOpenFolder As System.Windows.Forms.Button
    Friend WithEvents txtFolder As System.Windows.Forms.TextBox

End Class
End Namespace
