Imports System.Windows.Forms.TreeView
Imports System.Windows.Forms
Imports System.Collections

Namespace CommonUtils
Public Class Utils
	''' <summary>
	''' Depth-first walk that appends the text of every expanded descendant; arState must already
	''' exist.
	''' </summary>
	Public Shared Sub GetTreeState(pParent As TreeNode, ByRef arState As ArrayList)
		Dim trvNode As TreeNode

		For Each trvNode In pParent.Nodes
			'Check for the expanded node, and add ot expasion array
			If trvNode.IsExpanded Then
				arState.Add(trvNode.Text)
			End If

			'callback to self for nested tree
			If trvNode.Nodes.Count > 0 Then
				GetTreeState(trvNode, arState)
			End If
		Next 'Next trvNode
	End Sub

	Public Shared Sub SetTreeState(ByVal trvTree As TreeView, ByRef arState As ArrayList)
		Dim tnNode As TreeNode

		For Each nstr As String In arState
			' Only top-level nodes are matched, by text, so every same-named top-level node
			' expands.
			For Each tnNode In trvTree.Nodes
				If tnNode.Text = nstr Then
					tnNode.Expand()
				End If
			Next 'tnNode
		Next 'nstr
	End Sub
End Class
End Namespace
