' Stand-in for AutoCAD's .NET API: angle formatting in the AUNITS styles with AUPREC decimals.
Namespace Autodesk.AutoCAD.Runtime
    Public Enum AngularUnitFormat
        DecimalDegrees = 0
        DegreesMinutesSeconds = 1
        Grads = 2
        Radians = 3
        Surveyors = 4
    End Enum

    Public NotInheritable Class Converter
        Private Shared ReadOnly Invariant As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture

        ''' <summary>
        ''' Formats an angle in radians, taken counter-clockwise from east and brought into [0, 360)
        ''' degrees: 0 decimal degrees ("45.00"), 1 degrees/minutes/seconds ("45d30'15""", precision
        ''' 0 shows degrees, 1-2 minutes, 3-4 seconds, more adds second decimals), 2 grads ("50.0g"),
        ''' 3 radians ("0.785r"), 4 surveyor's bearing ("N 45d E"; due east, north, west, south give
        ''' "E", "N", "W", "S").
        ''' </summary>
        Public Shared Function AngleToString(ByVal value As Double, ByVal unitStyle As AngularUnitFormat, ByVal precision As Integer) As String
            Dim turn As Double = 2 * Math.PI
            Dim angle As Double = value - Math.Floor(value / turn) * turn
            Dim degrees As Double = angle * 180 / Math.PI
            Select Case unitStyle
                Case AngularUnitFormat.DegreesMinutesSeconds
                    Return Dms(degrees, precision)
                Case AngularUnitFormat.Grads
                    Return Fixed(angle * 200 / Math.PI, precision) & "g"
                Case AngularUnitFormat.Radians
                    Return Fixed(angle, precision) & "r"
                Case AngularUnitFormat.Surveyors
                    Return Bearing(degrees, precision)
                Case Else
                    Return Fixed(degrees, precision)
            End Select
        End Function

        Private Shared Function Fixed(ByVal number As Double, ByVal precision As Integer) As String
            Return number.ToString("F" & Math.Max(0, precision), Invariant)
        End Function

        Private Shared Function Dms(ByVal degrees As Double, ByVal precision As Integer) As String
            If precision <= 0 Then Return Fixed(degrees, 0) & "d"
            If precision <= 2 Then
                Dim minutes As Long = CLng(Math.Round(degrees * 60))
                Return (minutes \ 60).ToString(Invariant) & "d" & (minutes Mod 60).ToString(Invariant) & "'"
            End If
            Dim decimals As Integer = Math.Max(0, precision - 4)
            Dim seconds As Double = Math.Round(degrees * 3600, decimals)
            Dim wholeMinutes As Long = CLng(Math.Floor(seconds / 60))
            Return (wholeMinutes \ 60).ToString(Invariant) & "d" & (wholeMinutes Mod 60).ToString(Invariant) & "'" &
                   Fixed(seconds - wholeMinutes * 60, decimals) & """"
        End Function

        Private Shared Function Bearing(ByVal degrees As Double, ByVal precision As Integer) As String
            Dim quadrant As Integer = CInt(Math.Floor(degrees / 90))
            Dim rest As Double = degrees - quadrant * 90
            If Math.Abs(rest) < 0.000000001 Then Return {"E", "N", "W", "S"}(quadrant Mod 4)
            Select Case quadrant
                Case 0
                    Return "N " & Dms(90 - rest, precision) & " E"
                Case 1
                    Return "N " & Dms(rest, precision) & " W"
                Case 2
                    Return "S " & Dms(90 - rest, precision) & " W"
                Case Else
                    Return "S " & Dms(rest, precision) & " E"
            End Select
        End Function
    End Class
End Namespace
