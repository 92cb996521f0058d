' Stand-in for AutoCAD's .NET API: a 4 x 4 transform acting on column vectors (M * p).
Namespace Autodesk.AutoCAD.Geometry
    Public Structure Matrix3d
        ' Row-major cells; Nothing (a default Matrix3d) stands for the identity.
        Private ReadOnly cells As Double()

        Private Sub New(ByVal values As Double())
            cells = values
        End Sub

        ''' <summary>
        ''' The cell reader is Friend here and is reached only by the name Item. AutoCAD's Matrix3d
        ''' offers a public default indexer that reads a cell by row and column.
        ''' </summary>
        Friend ReadOnly Property Item(ByVal row As Integer, ByVal column As Integer) As Double
            Get
                ' Here a default Matrix3d acts as the identity in every product, inverse and
                ' transform. In AutoCAD, a default Matrix3d struct holds all zeros instead.
                If cells Is Nothing Then Return If(row = column, 1.0, 0.0)
                Return cells(row * 4 + column)
            End Get
        End Property

        Public Shared ReadOnly Property Identity As Matrix3d
            Get
                Return FromRows({1, 0, 0, 0}, {0, 1, 0, 0}, {0, 0, 1, 0})
            End Get
        End Property

        Public Shared Function Displacement(ByVal vector As Vector3d) As Matrix3d
            Return FromRows({1, 0, 0, vector.X}, {0, 1, 0, vector.Y}, {0, 0, 1, vector.Z})
        End Function

        Public Shared Function Scaling(ByVal factor As Double, ByVal center As Point3d) As Matrix3d
            Dim scale As Matrix3d = FromRows({factor, 0, 0, 0}, {0, factor, 0, 0}, {0, 0, factor, 0})
            Return Displacement(center - Point3d.Origin) * scale * Displacement(Point3d.Origin - center)
        End Function

        ''' <summary>Turns counter-clockwise by angle (radians) about axis through center (right-hand rule).</summary>
        Public Shared Function Rotation(ByVal angle As Double, ByVal axis As Vector3d, ByVal center As Point3d) As Matrix3d
            Dim u As Vector3d = axis.GetNormal()
            Dim c As Double = Math.Cos(angle), s As Double = Math.Sin(angle), t As Double = 1 - c
            Dim turn As Matrix3d = FromRows(
                {t * u.X * u.X + c, t * u.X * u.Y - s * u.Z, t * u.X * u.Z + s * u.Y, 0},
                {t * u.X * u.Y + s * u.Z, t * u.Y * u.Y + c, t * u.Y * u.Z - s * u.X, 0},
                {t * u.X * u.Z - s * u.Y, t * u.Y * u.Z + s * u.X, t * u.Z * u.Z + c, 0})
            Return Displacement(center - Point3d.Origin) * turn * Displacement(Point3d.Origin - center)
        End Function

        ''' <summary>
        ''' Maps the plane with this normal (through the origin) onto the world: the plane's X axis is
        ''' found by the arbitrary axis rule (world Y or world Z crossed with the normal), its Y axis
        ''' completes a right-handed set, and its Z axis is the unit normal.
        ''' </summary>
        Public Shared Function PlaneToWorld(ByVal normal As Vector3d) As Matrix3d
            Dim n As Vector3d = normal.GetNormal()
            Dim xAxis As Vector3d
            If Math.Abs(n.X) < 1 / 64 AndAlso Math.Abs(n.Y) < 1 / 64 Then
                xAxis = New Vector3d(0, 1, 0).CrossProduct(n).GetNormal()
            Else
                xAxis = New Vector3d(0, 0, 1).CrossProduct(n).GetNormal()
            End If
            Dim yAxis As Vector3d = n.CrossProduct(xAxis).GetNormal()
            Return FromRows({xAxis.X, yAxis.X, n.X, 0}, {xAxis.Y, yAxis.Y, n.Y, 0}, {xAxis.Z, yAxis.Z, n.Z, 0})
        End Function

        Public Function Inverse() As Matrix3d
            ' Gauss-Jordan elimination with partial pivoting on [M | I].
            Dim a(3, 7) As Double
            For r As Integer = 0 To 3
                For c As Integer = 0 To 3
                    a(r, c) = Item(r, c)
                Next
                a(r, r + 4) = 1
            Next
            For c As Integer = 0 To 3
                Dim pivot As Integer = c
                For r As Integer = c + 1 To 3
                    If Math.Abs(a(r, c)) > Math.Abs(a(pivot, c)) Then pivot = r
                Next
                If Math.Abs(a(pivot, c)) < 1.0E-300 Then Throw New InvalidOperationException("The matrix is singular.")
                For k As Integer = 0 To 7
                    Dim swap As Double = a(c, k) : a(c, k) = a(pivot, k) : a(pivot, k) = swap
                Next
                Dim divisor As Double = a(c, c)
                For k As Integer = 0 To 7
                    a(c, k) /= divisor
                Next
                For r As Integer = 0 To 3
                    If r <> c AndAlso a(r, c) <> 0 Then
                        Dim factor As Double = a(r, c)
                        For k As Integer = 0 To 7
                            a(r, k) -= factor * a(c, k)
                        Next
                    End If
                Next
            Next
            Dim values(15) As Double
            For r As Integer = 0 To 3
                For c As Integer = 0 To 3
                    values(r * 4 + c) = a(r, c + 4)
                Next
            Next
            Return New Matrix3d(values)
        End Function

        Public Shared Operator *(ByVal left As Matrix3d, ByVal right As Matrix3d) As Matrix3d
            Dim values(15) As Double
            For r As Integer = 0 To 3
                For c As Integer = 0 To 3
                    For k As Integer = 0 To 3
                        values(r * 4 + c) += left.Item(r, k) * right.Item(k, c)
                    Next
                Next
            Next
            Return New Matrix3d(values)
        End Operator

        ''' <summary>M * (x, y, z, w): w = 1 for a point, 0 for a vector.</summary>
        Friend Function Apply(ByVal x As Double, ByVal y As Double, ByVal z As Double, ByVal w As Double) As Double()
            Dim result(2) As Double
            For r As Integer = 0 To 2
                result(r) = Item(r, 0) * x + Item(r, 1) * y + Item(r, 2) * z + Item(r, 3) * w
            Next
            Return result
        End Function

        Private Shared Function FromRows(ByVal row0 As Double(), ByVal row1 As Double(), ByVal row2 As Double()) As Matrix3d
            Return New Matrix3d(row0.Concat(row1).Concat(row2).Concat({0.0, 0, 0, 1}).ToArray())
        End Function
    End Structure
End Namespace
