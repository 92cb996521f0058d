' Turns AutoCAD Color Index values into System.Drawing colours and colour names. Color and
' ColorIndex take a loosely typed value, either an AutoCAD Color or an Integer or Short index.
' Color looks the index up in the acadColors palette. RenvaVo.Colors wraps Color for callers
' holding a plain Integer.
Imports Microsoft.VisualBasic
Imports Autodesk.AutoCAD.Colors

Namespace Controls
Public Class ColorUtils
	''' <summary>
	''' The host's AutoCAD Color Index palette as OLE colours (&amp;HBBGGRR), ACI n at index n - 1.
	''' </summary>
	Public Shared ReadOnly acadColors() As Integer = Enumerable.Range(1, 255).Select(Function(n) ColorTranslator.ToOle(
		Autodesk.AutoCAD.Colors.Color.FromColorIndex(ColorMethod.ByAci, CShort(n)).ColorValue)).ToArray()

#Region "Autodesk createColor function"
	'===================================================================
	Public Shared Function Color(ByVal vIndex) As Drawing.Color
		Dim aciIndex As Object

		' DBNull, unmatched types and indexes outside 1 to 255 leave the result unassigned, so the
		' caller gets an empty Drawing.Color.
		If vIndex Is DBNull.Value Then
			'do nuffink
		ElseIf TypeOf (vIndex) Is Color Then
			aciIndex = vIndex.ColorIndex
			If aciIndex >= 1 AndAlso aciIndex <= 255 Then
				' ACI n sits at n - 1, so index 1 reads acadColors(0).
				Color = ColorTranslator.FromOle(acadColors(aciIndex - 1))
			End If
		ElseIf TypeOf (vIndex) Is Integer OrElse TypeOf (vIndex) Is Short Then
			aciIndex = vIndex
			If aciIndex >= 1 AndAlso aciIndex <= 255 Then
				Color = ColorTranslator.FromOle(acadColors(aciIndex - 1))
			End If
		End If
	End Function
	'===================================================================
	Public Shared Function ColorIndex(ByVal vIndex) As Short
		' = Autodesk.AutoCAD.Colors.Color.ColorIndex

		Dim c As Color
		' As in Color, an unmatched input leaves the result at its default of 0.
		If vIndex Is DBNull.Value Then
			' do nuffink
		ElseIf TypeOf (vIndex) Is Color Then
			c = vIndex
			ColorIndex = c.ColorIndex
		ElseIf TypeOf (vIndex) Is Integer OrElse TypeOf (vIndex) Is Short Then
			ColorIndex = vIndex
		End If
	End Function
	'===================================================================
	Public Shared Function ColorName(ByVal nIndex As Short) As String
		' Autodesk.AutoCAD.Colors.Color.ColorNames

		Select Case nIndex
			Case 1
				ColorName = "red"
			Case 2
				ColorName = "yellow"
			Case 3
				ColorName = "green"
			Case 4
				ColorName = "cyan"
			Case 5
				ColorName = "blue"
			Case 6
				ColorName = "magenta"
			Case 7
				ColorName = "white"
			' Indexes past the seven named ones come back as their number, so 8 gives "8".
			Case Else
				ColorName = CType(nIndex, String)
		End Select
	End Function
#End Region
End Class
End Namespace

Namespace Global.RenvaVo
Public Class Colors
	''' <summary>
	''' The colour of ACI n from ColorUtils.acadColors; n outside 1 to 255 gives an empty colour.
	''' </summary>
	Public Shared Function AcadColorFromIndex(ByVal n As Integer) As Drawing.Color
		' n arrives as an Integer, so it takes Color's Integer branch.
		Return RenvaVo.Components.Controls.ColorUtils.Color(n)
	End Function
End Class
End Namespace
