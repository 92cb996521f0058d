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
		' Nodes at every depth, as GetTreeState records them, parents before their children.
		Dim lstNodes As New List(Of TreeNode)(trvTree.Nodes.Cast(Of TreeNode)())
		Dim nNode As Integer = 0
		Do While nNode < lstNodes.Count
			lstNodes.AddRange(lstNodes(nNode).Nodes.Cast(Of TreeNode)())
			nNode += 1
		Loop

		For Each nstr As String In arState
			' Nodes are matched by text, so every same-named node expands.
			For Each tnNode In lstNodes
				If tnNode.Text = nstr Then
					tnNode.Expand()
				End If
			Next 'tnNode
		Next 'nstr
	End Sub
End Class
End Namespace
