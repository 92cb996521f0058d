''' <summary>
''' A hatch pattern file in the .pat layout: "*NAME, description" starts a pattern, each line after
''' it, "angle, x-origin, y-origin, delta-x, delta-y[, dash1, dash2...]", adds a line family, and
''' text after ";" is a comment.
''' </summary>
Public Class HatchLst
    Public ReadOnly Property Definitions As New HashSet(Of Controls.HatchDefinition)

    Public Shared Function LoadLstFile(ByVal sPath As String) As HatchLst
        Dim lst As New HatchLst
        Dim definition As Controls.HatchDefinition = Nothing
        For Each sLine As String In System.IO.File.ReadAllLines(sPath)
            sLine = sLine.Split(";"c)(0).Trim()
            If sLine.StartsWith("*") Then
                Dim parts() As String = sLine.Substring(1).Split(New Char() {","c}, 2)
                definition = New Controls.HatchDefinition With {.sName = parts(0).Trim(),
                    .sDescription = If(parts.Length > 1, parts(1).Trim(), ""), .Patterns = New HashSet(Of Controls.PatternElement)}
                lst.Definitions.Add(definition)
            ElseIf sLine <> "" AndAlso definition IsNot Nothing Then
                Dim values() As Double = sLine.Split(","c).Select(Function(v) Double.Parse(v, Globalization.CultureInfo.InvariantCulture)).ToArray()
                definition.Patterns.Add(New Controls.PatternElement With {.dAngle = values(0), .dOrigin_X = values(1), .dOrigin_Y = values(2),
                    .dDelta_X = values(3), .dDelta_Y = values(4), .Dashes = New ArrayList(values.Skip(5).ToArray())})
            End If
        Next
        Return lst
    End Function
End Class

Public Class HatchPatternImage
    ''' <summary>
    ''' Clears image to white and draws the pattern named sName (any case) from definitions across
    ''' it in black, scaled so that its closest line family lies 10 pixels apart. An unknown name
    ''' leaves the image white; no image (before the preview has loaded) draws nothing.
    ''' </summary>
    Public Shared Sub DrawHatchToBitmap(ByVal image As Image, ByVal sName As String, ByVal definitions As HashSet(Of Controls.HatchDefinition))
        If image Is Nothing Then Return
        Dim definition = definitions.FirstOrDefault(Function(d) String.Equals(d.sName, sName, StringComparison.OrdinalIgnoreCase))
        Using g As Graphics = Graphics.FromImage(image)
            g.Clear(Color.White)
            If definition Is Nothing Then Return
            Dim spacing As Double = definition.Patterns.Where(Function(p) p.dDelta_Y <> 0).Select(Function(p) Math.Abs(p.dDelta_Y)).DefaultIfEmpty(1).Min()
            Dim scale As Double = 10 / spacing
            For Each element As Controls.PatternElement In definition.Patterns
                DrawLineFamily(g, element, scale, image.Width / scale, image.Height / scale)
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Draws the lines of one family that cross a width x height area (pattern units, y up), each
    ''' line k through origin + k * (delta-x along the lines, delta-y across them), its dashes
    ''' (positive drawn, negative a gap, zero a dot) repeated from that point.
    ''' </summary>
    Private Shared Sub DrawLineFamily(ByVal g As Graphics, ByVal element As Controls.PatternElement, ByVal scale As Double, ByVal width As Double, ByVal height As Double)
        Dim angle As Double = element.dAngle * Math.PI / 180
        Dim alongX As Double = Math.Cos(angle), alongY As Double = Math.Sin(angle)
        Dim corners() As Controls.DoublePoint = {New Controls.DoublePoint(0, 0), New Controls.DoublePoint(width, 0),
            New Controls.DoublePoint(0, height), New Controls.DoublePoint(width, height)}
        Dim across = corners.Select(Function(c) (alongX * (c.dY - element.dOrigin_Y) - alongY * (c.dX - element.dOrigin_X)) / If(element.dDelta_Y = 0, 1, element.dDelta_Y)).ToArray()
        Dim lastLine As Integer = If(element.dDelta_Y = 0, 0, CInt(Math.Ceiling(across.Max())))
        Dim dashes() As Double = element.Dashes.Cast(Of Double)().ToArray()
        Dim period As Double = dashes.Sum(Function(d) Math.Abs(d))
        For k As Integer = If(element.dDelta_Y = 0, 0, CInt(Math.Floor(across.Min()))) To lastLine
            Dim start As New Controls.DoublePoint(element.dOrigin_X + k * (element.dDelta_X * alongX - element.dDelta_Y * alongY),
                                                  element.dOrigin_Y + k * (element.dDelta_X * alongY + element.dDelta_Y * alongX))
            Dim along = corners.Select(Function(c) (c.dX - start.dX) * alongX + (c.dY - start.dY) * alongY).ToArray()
            Dim toPixel = Function(t As Double) New Controls.DoublePoint(start.dX + t * alongX, height - start.dY - t * alongY).ToPoint(scale)
            If period = 0 Then
                g.DrawLine(Pens.Black, toPixel(along.Min()), toPixel(along.Max()))
                Continue For
            End If
            Dim t0 As Double = Math.Floor(along.Min() / period) * period
            While t0 < along.Max()
                For Each dash As Double In dashes
                    If dash > 0 Then
                        g.DrawLine(Pens.Black, toPixel(t0), toPixel(t0 + dash))
                    ElseIf dash = 0 Then
                        g.FillRectangle(Brushes.Black, New Rectangle(toPixel(t0), New Size(1, 1)))
                    End If
                    t0 += Math.Abs(dash)
                Next
            End While
        Next
    End Sub
End Class
