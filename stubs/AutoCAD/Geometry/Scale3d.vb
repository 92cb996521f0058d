' Stand-in for AutoCAD's .NET API: scale factors along X, Y and Z.
Namespace Autodesk.AutoCAD.Geometry
    Public Structure Scale3d
        Private ReadOnly xValue, yValue, zValue As Double

        Public Sub New(ByVal factor As Double)
            Me.New(factor, factor, factor)
        End Sub

        Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
            xValue = x
            yValue = y
            zValue = z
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

        Public ReadOnly Property Z As Double
            Get
                Return zValue
            End Get
        End Property
    End Structure
End Namespace
