' A user control that pairs a folder text box with a browse button. Clicking the button opens a
' folder browser starting at the typed path. On OK it copies the chosen path into the text box and
' raises SelectedFolder with it. Text reads and writes the text box directly.
Imports System.ComponentModel

Namespace Controls
Public Class OpenFolder
    'Regions: All my stuff
#Region "Local variables, Constants and Readonly Variables"

#End Region
#Region "Delegates"
    Public Event SelectedFolder(ByVal Folder As String)
#End Region
    'Regions: My code
#Region "Methods"

    Private Sub btnOpenFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOpenFolder.Click
        Dim foldDialog As FolderBrowserDialog
        foldDialog = New FolderBrowserDialog()
        foldDialog.Description = "Select output folder"
        'Try to use the currently entered folder
        If txtFolder.Text.Length > 0 Then
            ' Skipped when the box is empty, so the dialog keeps its own default start folder.
            foldDialog.SelectedPath = txtFolder.Text
        End If
        ' Cancel leaves the text unchanged and raises nothing.
        If foldDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
            txtFolder.Text = foldDialog.SelectedPath
            RaiseEvent SelectedFolder(foldDialog.SelectedPath)
        End If
        foldDialog.Dispose()
    End Sub

    Public Overrides Property Text() As String
        Get
            Return txtFolder.Text
        End Get
        Set(ByVal Value As String)
            txtFolder.Text = Value
        End Set
    End Property

    Private Sub Selected(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    Public Enum ComponentOwnerIDs
        OpenFolderID
        btnOpenFolderID
        txtFolderID
    End Enum


#End Region

End Class
End Namespace
