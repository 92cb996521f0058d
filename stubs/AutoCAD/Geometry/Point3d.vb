' Stand-in for AutoCAD's .NET API: a point in space; points within 1e-10 of each other are equal.
Namespace Autodesk.AutoCAD.Geometry
    Public Structure Point3d
        Friend Const EqualPoint As Double = 0.0000000001

        Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
            Me.X = x
            Me.Y = y
            Me.Z = z
        End Sub

        Public Shared ReadOnly Property Origin As Point3d
            Get
                Return New Point3d(0, 0, 0)
            End Get
        End Property

        Public ReadOnly Property X As Double
        Public ReadOnly Property Y As Double
        Public ReadOnly Property Z As Double

        Public Function To2d() As Point2d
            Return New Point2d(X, Y)
        End Function

        Public Function TransformBy(ByVal transform As Matrix3d) As Point3d
            Dim values As Double() = transform.Apply(X, Y, Z, 1)
            Return New Point3d(values(0), values(1), values(2))
        End Function

        Public Function DistanceTo(ByVal other As Point3d) As Double
            Return (other - Me).Length
        End Function

        Public Shared Operator -(ByVal a As Point3d, ByVal b As Point3d) As Vector3d
            Return New Vector3d(a.X - b.X, a.Y - b.Y, a.Z - b.Z)
        End Operator

        Public Shared Operator +(ByVal a As Point3d, ByVal v As Vector3d) As Point3d
            Return New Point3d(a.X + v.X, a.Y + v.Y, a.Z + v.Z)
        End Operator

        Public Shared Operator =(ByVal a As Point3d, ByVal b As Point3d) As Boolean
            ' This compares against a fixed 1e-10 distance. AutoCAD's operator uses the global
            ' tolerance instead, whose equal-point value starts at 1e-10 but can be changed.
            Return a.DistanceTo(b) <= EqualPoint
        End Operator

        Public Shared Operator <>(ByVal a As Point3d, ByVal b As Point3d) As Boolean
            Return Not a = b
        End Operator

        Public Overrides Function ToString() As String
            Return String.Format(Globalization.CultureInfo.InvariantCulture, "({0},{1},{2})", X, Y, Z)
        End Function
    End Structure
End Namespace
