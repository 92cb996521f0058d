' Stand-in for AutoCAD's .NET API: a direction in space; a transform moves it without translation.
Namespace Autodesk.AutoCAD.Geometry
    Public Structure Vector3d
        Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
            Me.X = x
            Me.Y = y
            Me.Z = z
        End Sub

        Public Shared ReadOnly Property ZAxis As Vector3d
            Get
                Return New Vector3d(0, 0, 1)
            End Get
        End Property

        Public ReadOnly Property X As Double
        Public ReadOnly Property Y As Double
        Public ReadOnly Property Z As Double

        Public ReadOnly Property Length As Double
            Get
                Return Math.Sqrt(X * X + Y * Y + Z * Z)
            End Get
        End Property

        Public Function GetNormal() As Vector3d
            Return Me * (1 / Length)
        End Function

        Public Function DotProduct(ByVal other As Vector3d) As Double
            Return X * other.X + Y * other.Y + Z * other.Z
        End Function

        Public Function CrossProduct(ByVal other As Vector3d) As Vector3d
            Return New Vector3d(Y * other.Z - Z * other.Y, Z * other.X - X * other.Z, X * other.Y - Y * other.X)
        End Function

        Public Function TransformBy(ByVal transform As Matrix3d) As Vector3d
            Dim values As Double() = transform.Apply(X, Y, Z, 0)
            Return New Vector3d(values(0), values(1), values(2))
        End Function

        Public Shared Operator *(ByVal v As Vector3d, ByVal factor As Double) As Vector3d
            Return New Vector3d(v.X * factor, v.Y * factor, v.Z * factor)
        End Operator
    End Structure
End Namespace
