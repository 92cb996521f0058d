' Stand-in for AutoCAD's .NET API: a point in the plane.
Namespace Autodesk.AutoCAD.Geometry
    Public Structure Point2d
        Private ReadOnly xValue, yValue As Double

        Public Sub New(ByVal x As Double, ByVal y As Double)
            xValue = x
            yValue = y
        End Sub

        Public ReadOnly Property X As Double
            Get
                Return xValue
            End Get
        End Property

        Public ReadOnly Property Y As Double
            Get
                Return yValue
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return String.Format(Globalization.CultureInfo.InvariantCulture, "({0},{1})", xValue, yValue)
        End Function
    End Structure
End Namespace
