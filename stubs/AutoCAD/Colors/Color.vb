' Stand-in for AutoCAD's .NET API: a colour given by its index (ACI) in the 256-colour palette.
Namespace Autodesk.AutoCAD.Colors
    Public NotInheritable Class Color
        Private ReadOnly index As Short

        Private Sub New(ByVal index As Short)
            Me.index = index
        End Sub

        Public Shared Function FromColorIndex(ByVal colorMethod As ColorMethod, ByVal colorIndex As Short) As Color
            Return New Color(colorIndex)
        End Function

        Public ReadOnly Property ColorIndex As Short
            Get
                Return index
            End Get
        End Property

        ''' <summary>
        ''' The palette colour of the index: 1 to 7 red, yellow, green, cyan, blue, magenta, white;
        ''' 8 and 9 greys; 10 to 249 twenty-four hues 15 degrees apart, ten shades each (pairs of
        ''' full and half saturation at brightness 1, 0.8, 0.6, 0.5, 0.3); 250 to 255 greys from dark
        ''' to white. 0 (by block) gives black, 256 (by layer) white.
        ''' </summary>
        Public ReadOnly Property ColorValue As System.Drawing.Color
            Get
                Select Case index
                    Case 1 To 7
                        Dim bits As Integer = {0, 4, 6, 2, 3, 1, 5, 7}(index)
                        Return System.Drawing.Color.FromArgb(If((bits And 4) <> 0, 255, 0), If((bits And 2) <> 0, 255, 0), If((bits And 1) <> 0, 255, 0))
                    Case 8
                        Return System.Drawing.Color.FromArgb(128, 128, 128)
                    Case 9
                        Return System.Drawing.Color.FromArgb(192, 192, 192)
                    Case 10 To 249
                        Dim shade As Integer = index Mod 10
                        Return FromHsv((index \ 10 - 1) * 15, If(shade Mod 2 = 0, 1, 0.5), {1, 0.8, 0.6, 0.5, 0.3}(shade \ 2))
                    Case 250 To 255
                        Dim grey As Integer = CInt(51 + (index - 250) * 40.8)
                        Return System.Drawing.Color.FromArgb(grey, grey, grey)
                    Case 256
                        Return System.Drawing.Color.White
                    Case Else
                        Return System.Drawing.Color.Black
                End Select
            End Get
        End Property

        Private Shared Function FromHsv(ByVal hue As Double, ByVal saturation As Double, ByVal value As Double) As System.Drawing.Color
            Dim channel = Function(n As Double) As Integer
                              Dim k As Double = (n + hue / 60) Mod 6
                              Return CInt(Math.Round(255 * value * (1 - saturation * Math.Max(0, Math.Min(Math.Min(k, 4 - k), 1)))))
                          End Function
            Return System.Drawing.Color.FromArgb(channel(5), channel(3), channel(1))
        End Function
    End Class
End Namespace
