Imports System.ComponentModel

Namespace Controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ScaleListBox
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

    'IMPORTANT: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.lstScale = New System.Windows.Forms.ComboBox()
        Me.StagToolTips = New System.Windows.Forms.ToolTip(Me.components)
        Me.SuspendLayout()
        '
        'lstScale
        '
        Me.lstScale.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lstScale.FormattingEnabled = True
        Me.lstScale.Location = New System.Drawing.Point(0, 0)
        Me.lstScale.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.lstScale.Name = "lstScale"
        Me.lstScale.Size = New System.Drawing.Size(282, 21)
        Me.lstScale.TabIndex = 10008
        Me.lstScale.Tag = ControlIds.lstScaleID
        '
        'ScaleListBox
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lstScale)
        Me.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.Name = "ScaleListBox"
        Me.Size = New System.Drawing.Size(283, 21)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents lstScale As System.Windows.Forms.ComboBox
    Friend WithEvents StagToolTips As System.Windows.Forms.ToolTip
End Class
End Namespace
