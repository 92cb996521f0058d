Namespace Controls
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Class XDataTree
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
            Me.trvXData = New System.Windows.Forms.TreeView()
            Me.imlIcons = New System.Windows.Forms.ImageList(Me.components)
            Me.SuspendLayout()
            '
            'trvXData
            '
            Me.trvXData.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
        Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
            Me.trvXData.CheckBoxes = True
            Me.trvXData.ImageIndex = 0
            Me.trvXData.ImageList = Me.imlIcons
            Me.trvXData.Location = New System.Drawing.Point(0, 0)
            Me.trvXData.Name = "trvXData"
            Me.trvXData.SelectedImageIndex = 1
            Me.trvXData.Size = New System.Drawing.Size(226, 288)
            Me.trvXData.TabIndex = 0
            '
            'imlIcons
            '
            Me.imlIcons.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
            Me.imlIcons.ImageSize = New System.Drawing.Size(16, 16)
            Me.imlIcons.TransparentColor = System.Drawing.Color.Transparent
            '
            'XDataTree
            '
            Me.Controls.Add(Me.trvXData)
            Me.Name = "XDataTree"
            Me.Size = New System.Drawing.Size(226, 288)
            Me.ResumeLayout(False)

        End Sub
        Friend WithEvents trvXData As System.Windows.Forms.TreeView
        Friend WithEvents imlIcons As System.Windows.Forms.ImageList

    End Class
End Namespace
