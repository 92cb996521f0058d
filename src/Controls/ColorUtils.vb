Imports Microsoft.VisualBasic
Imports Autodesk.AutoCAD.Colors

Namespace Controls
Public Class ColorUtils
	''' <summary>
	''' The AutoCAD Color Index palette as OLE colours (&amp;HBBGGRR), ACI n at index n - 1: 1 to 7 the
	''' named colours, 8 and 9 greys, 10 to 249 twenty-four hues 15 degrees apart, each in five
	''' brightnesses at full and at half saturation, 250 to 255 greys from dark to white.
	''' </summary>
	Public Shared ReadOnly acadColors() As Integer = MakeAcadColors()

	Private Shared Function MakeAcadColors() As Integer()
		Dim colors(254) As Integer
		Dim named() As Integer = {&HFF, &HFFFF, &HFF00, &HFFFF00, &HFF0000, &HFF00FF, &HFFFFFF, &H808080, &HC0C0C0}
		Dim brightness() As Double = {1, 0.8, 0.6, 0.5, 0.3}
		Array.Copy(named, colors, named.Length)
		For n As Integer = 10 To 249
			Dim hue As Double = ((n - 10) \ 10) * 15
			Dim shade As Double = 255 * brightness((n Mod 10) \ 2)
			Dim saturation As Double = If(n Mod 2 = 0, 1, 0.5)
			For channel As Integer = 0 To 2
				' A channel (red at 0, green at 120, blue at 240 degrees) is full within 60 degrees
				' of the hue and empty beyond 120.
				Dim distance As Double = Math.Abs(((hue - channel * 120) Mod 360 + 540) Mod 360 - 180)
				Dim share As Double = Math.Min(1, Math.Max(0, 2 - distance / 60))
				colors(n - 1) += CInt(shade * (1 - saturation * (1 - share))) << (8 * channel)
			Next
		Next
		For n As Integer = 250 To 255
			colors(n - 1) = CInt(51 + (n - 250) * 40.8) * &H10101
		Next
		Return colors
	End Function

#Region "Autodesk createColor function"
	'===================================================================
	Public Shared Function Color(ByVal vIndex) As Drawing.Color
		Dim aciIndex As Object

		' DBNull, unsupported types and indexes outside 1 to 255 leave the default empty colour.
		If vIndex Is DBNull.Value Then
			'do nuffink
		ElseIf TypeOf (vIndex) Is Color Then
			aciIndex = vIndex.ColorIndex
			If aciIndex >= 1 AndAlso aciIndex <= 255 Then
				' Index 1 reads table entry 0, so index n reads entry n - 1.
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
		' DBNull or an unsupported type returns 0; an Integer beyond Short range throws on
		' conversion.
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
			Case Else
				' Indexes other than 1 to 7 return the number as text, e.g. 8 gives "8".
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
		Return RenvaVo.Components.Controls.ColorUtils.Color(n)
	End Function
End Class
End Namespace
