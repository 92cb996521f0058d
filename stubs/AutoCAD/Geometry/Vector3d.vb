' Stand-in for AutoCAD's .NET API: a direction in space; a transform moves it without translation.
Namespace Autodesk.AutoCAD.Geometry
    Public Structure Vector3d
        Private ReadOnly xValue, yValue, zValue As Double

        Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
            xValue = x
            yValue = y
            zValue = z
        End Sub

        Public Shared ReadOnly Property ZAxis As Vector3d
            Get
                Return New Vector3d(0, 0, 1)
            End Get
        End Property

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

        Public ReadOnly Property Z As Double
            Get
                Return zValue
            End Get
        End Property

        Public ReadOnly Property Length As Double
            Get
                Return Math.Sqrt(xValue * xValue + yValue * yValue + zValue * zValue)
            End Get
        End Property

        Public Function GetNormal() As Vector3d
            Return Me * (1 / Length)
        End Function

        Public Function DotProduct(ByVal other As Vector3d) As Double
            Return xValue * other.X + yValue * other.Y + zValue * other.Z
        End Function

        Public Function CrossProduct(ByVal other As Vector3d) As Vector3d
            Return New Vector3d(yValue * other.Z - zValue * other.Y, zValue * other.X - xValue * other.Z, xValue * other.Y - yValue * other.X)
        End Function

        Public Function TransformBy(ByVal transform As Matrix3d) As Vector3d
            Dim values As Double() = transform.Apply(xValue, yValue, zValue, 0)
            Return New Vector3d(values(0), values(1), values(2))
        End Function

        Public Shared Operator *(ByVal v As Vector3d, ByVal factor As Double) As Vector3d
            Return New Vector3d(v.X * factor, v.Y * factor, v.Z * factor)
        End Operator

        Public Shared Operator +(ByVal a As Vector3d, ByVal b As Vector3d) As Vector3d
            Return New Vector3d(a.X + b.X, a.Y + b.Y, a.Z + b.Z)
        End Operator

        Public Shared Operator -(ByVal a As Vector3d, ByVal b As Vector3d) As Vector3d
            Return New Vector3d(a.X - b.X, a.Y - b.Y, a.Z - b.Z)
        End Operator

        Public Overrides Function ToString() As String
            Return String.Format(Globalization.CultureInfo.InvariantCulture, "({0},{1},{2})", xValue, yValue, zValue)
        End Function
    End Structure
End Namespace
