' Stand-in for AutoCAD's .NET API: scale factors along X, Y and Z.
Namespace Autodesk.AutoCAD.Geometry
    Public Structure Scale3d
        Public Sub New(ByVal factor As Double)
            Me.New(factor, factor, factor)
        End Sub

        Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
            Me.X = x
            Me.Y = y
        End Sub

        Public ReadOnly Property X As Double
        Public ReadOnly Property Y As Double
    End Structure
End Namespace
