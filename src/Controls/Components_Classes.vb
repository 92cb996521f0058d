' Plain data holders for points, hatch definitions and their pattern elements, beside two empty
' utility classes; only DoublePoint has behaviour, scaling its double coordinates into an integer
' drawing point.
Namespace Controls

    Public Class HatchPatternUtils

    End Class

    Public Class DoublePoint
        Public dX As Double
        Public dY As Double

        Public Sub New(ByVal X As Double, ByVal Y As Double)
            dX = X
            dY = Y
        End Sub

        Public Function ToPoint(ByVal dMulty As Double) As System.Drawing.Point
            ' Int floors, so adding 0.5 first rounds half up: 2.5 times 1 gives 3, and -2.5 gives
            ' -2.
            Dim nX As Double = Int(dX * dMulty + 0.5)
            Dim nY As Double = Int(dY * dMulty + 0.5)
            Return New System.Drawing.Point(CInt(nX), CInt(nY))
        End Function

        Public Function Copy() As DoublePoint
            Return New DoublePoint(Me.dX, Me.dY)
        End Function
    End Class

    Public Class HatchDefinition
        Public sName As String
        Public sDescription As String
        Public Patterns As HashSet(Of PatternElement)
    End Class

    Public Class PatternElement
        Public dAngle As Double
        Public dOrigin_X As Double
        Public dOrigin_Y As Double
        Public dDelta_X As Double
        Public dDelta_Y As Double
        Public Dashes As System.Collections.ArrayList
    End Class

    Public Class LineTypeUtils

    End Class
End Namespace
