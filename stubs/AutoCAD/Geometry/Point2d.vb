' Stand-in for AutoCAD's .NET API: a point in the plane.
Namespace Autodesk.AutoCAD.Geometry
    Public Structure Point2d
        Public Sub New(ByVal x As Double, ByVal y As Double)
            Me.X = x
            Me.Y = y
        End Sub

        Public ReadOnly Property X As Double
        Public ReadOnly Property Y As Double

        Public Overrides Function ToString() As String
            Return String.Format(Globalization.CultureInfo.InvariantCulture, "({0},{1})", X, Y)
        End Function
    End Structure
End Namespace
