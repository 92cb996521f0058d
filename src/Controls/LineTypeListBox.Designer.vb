Namespace Controls
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Class LineTypeListBox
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
            Me.lstLineType = New System.Windows.Forms.ListBox()
            Me.SuspendLayout()
            '
            'lstLineType
            '
            Me.lstLineType.Dock = System.Windows.Forms.DockStyle.Fill
            Me.lstLineType.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
            Me.lstLineType.FormattingEnabled = True
            Me.lstLineType.ItemHeight = 16
            Me.lstLineType.Location = New System.Drawing.Point(0, 0)
            Me.lstLineType.Name = "lstLineType"
            Me.lstLineType.Size = New System.Drawing.Size(128, 99)
            Me.lstLineType.TabIndex = 0
            '
            'LineTypeListBox
            '
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.Controls.Add(Me.lstLineType)
            Me.Name = "LineTypeListBox"
            Me.Size = New System.Drawing.Size(128, 99)
            Me.ResumeLayout(False)

        End Sub
        Friend WithEvents lstLineType As System.Windows.Forms.ListBox

    End Class

End Namespace
