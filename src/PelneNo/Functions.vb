' Helpers for AutoCAD commands that measure directions, lengths and text from the active
' document's editor and drawing. The GetAngleFromObject overloads fill in defaults and funnel into
' the version that asks the user to pick a curve. That version hands the pick result to
' CalculateAngleFromObject, which reads the entity in a read transaction. It takes the direction
' there, can reverse it, maps it to WCS or UCS and returns it through AngleFromXAxis. No state is
' kept between calls; every routine that touches the editor needs an active document, and results
' are passed back through return values and the ByRef Succes flag.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput

Namespace PelneNo
Public Class Functions
    ''' <summary>
    ''' Chooses the frame for CalculateAngleFromObject: WCS keeps the entity direction as stored,
    ''' and UCS maps it through the inverse of the current UCS matrix.
    ''' </summary>
    Public Enum CoordinateSystem
        WCS = 0
        UCS = -1
    End Enum

    ''' <summary>
    ''' The Point3d overloads drop Z through To2d, so they measure the direction of the projection
    ''' onto the XY plane.
    ''' </summary>
    Public Shared Function AngleFromXAxis(ByVal pt1 As Autodesk.AutoCAD.Geometry.Point3d, _
                                          ByVal pt2 As Autodesk.AutoCAD.Geometry.Point3d) As Double
        AngleFromXAxis = Functions.AngleFromXAxis(pt1.To2d, pt2.To2d)
    End Function

    Public Shared Function AngleFromXAxis(ByVal pt1 As Autodesk.AutoCAD.Geometry.Point2d, _
                                          ByVal pt2 As Autodesk.AutoCAD.Geometry.Point3d) As Double
        AngleFromXAxis = Functions.AngleFromXAxis(pt1, pt2.To2d)
    End Function

    Public Shared Function AngleFromXAxis(ByVal pt1 As Autodesk.AutoCAD.Geometry.Point3d, _
                                          ByVal pt2 As Autodesk.AutoCAD.Geometry.Point2d) As Double
        AngleFromXAxis = Functions.AngleFromXAxis(pt1.To2d, pt2)
    End Function

    ''' <summary>
    ''' Returns Atan2(dy, dx) in radians, within (-π, π]. Equal points give 0.
    ''' </summary>
    Public Shared Function AngleFromXAxis(ByVal pt1 As Autodesk.AutoCAD.Geometry.Point2d, _
                                          ByVal pt2 As Autodesk.AutoCAD.Geometry.Point2d) As Double
        Dim dx As Double
        Dim dy As Double
        dx = pt2.X - pt1.X
        dy = pt2.Y - pt1.Y
        AngleFromXAxis = Math.Atan2(dy, dx)
    End Function

    Public Shared Function DegreesToRadians(ByVal dValue As Double) As Double
        ' Example: 180 gives π and 90 gives π/2.
        DegreesToRadians = dValue * Math.PI / 180
    End Function

    Public Shared Function RadiansToDegrees(ByVal dValue As Double) As Double
        ' Example: π/2 gives 90.
        RadiansToDegrees = dValue * 180 / Math.PI
    End Function

    ''' <summary>
    ''' Tests the direction from P1 to p2; equal points give angle 0 and therefore True.
    ''' </summary>
    Public Shared Function Kwadrant1_4(ByVal P1 As Autodesk.AutoCAD.Geometry.Point3d, _
                                       ByVal p2 As Autodesk.AutoCAD.Geometry.Point3d) As Boolean
        Dim dAngle As Double
        dAngle = Functions.AngleFromXAxis(P1, p2)
        Kwadrant1_4 = Functions.Kwadrant1_4(dAngle)
    End Function

    ''' <summary>
    ''' True when the angle points toward non-negative X, with both vertical directions included.
    ''' Example: π/2 gives True, 3π/4 gives False. Angles outside (-π, π] are not wrapped first, so
    ''' 2π gives False.
    ''' </summary>
    Public Shared Function Kwadrant1_4(ByVal dAngle As Double) As Boolean
        If dAngle >= -Math.PI / 2 AndAlso dAngle <= Math.PI / 2 Then
            Kwadrant1_4 = True
        Else
            Kwadrant1_4 = False
        End If
    End Function

    Public Shared Function Ucsrotation(ByVal dAngle As Double) As Double
        Dim ed As Editor = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
        ' Adds to dAngle the direction from the point that Codebase.CalculatePoint returns to the
        ' fixed point (50,0,0).
        Ucsrotation = dAngle + AngleFromXAxis(Codebase.CalculatePoint(New Autodesk.AutoCAD.Geometry.Point3d(0, 0, 0), 50, dAngle, 0), New Autodesk.AutoCAD.Geometry.Point3d(50, 0, 0))
    End Function

    Public Shared Sub PromptCommandline(ByVal sPrompt As String)
        RenvaVo.Components.Common.Message.Show(sPrompt)
    End Sub

    Public Shared Sub PromptAngle(ByVal dAngle As Double)
        Dim sPrompt As String
        ' Formats with the drawing's AUNITS and AUPREC system variables, so the text follows the
        ' angle units and precision set for the active drawing.
        sPrompt = Autodesk.AutoCAD.Runtime.Converter.AngleToString(dAngle, _
                      CType(CInt(Autodesk.AutoCAD.ApplicationServices.Application.GetSystemVariable("AUNITS")), Autodesk.AutoCAD.Runtime.AngularUnitFormat), _
                      CInt(Autodesk.AutoCAD.ApplicationServices.Application.GetSystemVariable("AUPREC")))
        Functions.PromptCommandline(sPrompt)
    End Sub

    Public Shared Function AngleFromWcstoUcs(ByVal dAngle As Double) As Double
        Dim acDoc As Document = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        Dim ed As Editor = acDoc.Editor

        ' The first AngleFromXAxis term is always 0. The second is the angle, from the UCS origin,
        ' of point (50,0,0), both moved by the UCS matrix. Example: a UCS rotated 90° about the
        ' WCS origin maps that point to (0,50,0), so a WCS angle of 0 becomes -π/2.
        AngleFromWcstoUcs = dAngle + AngleFromXAxis(New Autodesk.AutoCAD.Geometry.Point3d(0, 0, 0), _
                                                    New Autodesk.AutoCAD.Geometry.Point3d(50, 0, 0)) - _
                                                    AngleFromXAxis(New Autodesk.AutoCAD.Geometry.Point3d(0, 0, 0).TransformBy(ed.CurrentUserCoordinateSystem), _
                                                    New Autodesk.AutoCAD.Geometry.Point3d(50, 0, 0).TransformBy(ed.CurrentUserCoordinateSystem))
    End Function

    Public Shared Function GetAngleFromObject(ByRef Succes As Boolean) As Double
        ' Defaults to WCS and passes the success flag through to the caller.
        GetAngleFromObject = GetAngleFromObject(Functions.CoordinateSystem.WCS, Succes)
    End Function

    Public Shared Function GetAngleFromObject() As Double
        'Aanroep zonder parameters get standaard coordinatensysteem wcs
        GetAngleFromObject = GetAngleFromObject(Functions.CoordinateSystem.WCS)
    End Function

    Public Shared Function GetAngleFromObject(ByVal CoordinateSystem As CoordinateSystem) As Double
        'Aanroep zonder parameter Succes
        Dim Succes As Boolean
        ' The flag is dropped here, so callers of this overload cannot tell a cancelled pick from
        ' a real angle of 0.
        GetAngleFromObject = GetAngleFromObject(CoordinateSystem, Succes)
    End Function

    Public Shared Function GetAngleFromObject(ByVal CoordinateSystem As CoordinateSystem, ByRef Succes As Boolean) As Double
        Dim dAngle As Double 'Retourwaarde
        Dim Doc As Autodesk.AutoCAD.ApplicationServices.Document
        Doc = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        Dim ed As Editor = Doc.Editor
        ' Line, Polyline, Arc and Spline pass the prompt, with derived classes allowed. Only lines
        ' and lightweight polylines get an angle further on; an arc or spline picked here goes to
        ' the reject branch of CalculateAngleFromObject.
        Dim EO As New Autodesk.AutoCAD.EditorInput.PromptEntityOptions("Selecteer de wand waarin de tussenschotten geplaatst moeten worden: ")
        EO.SetRejectMessage("Verkeerd object geselecteerd!")
        EO.AddAllowedClass(GetType(Autodesk.AutoCAD.DatabaseServices.Line), False)
        EO.AddAllowedClass(GetType(Autodesk.AutoCAD.DatabaseServices.Polyline), False)
        EO.AddAllowedClass(GetType(Autodesk.AutoCAD.DatabaseServices.Arc), False)
        EO.AddAllowedClass(GetType(Autodesk.AutoCAD.DatabaseServices.Spline), False)
        EO.AllowNone = False
        Dim ENTRES As PromptEntityResult
        ENTRES = ed.GetEntity(EO)
        Select Case ENTRES.Status
            Case Autodesk.AutoCAD.EditorInput.PromptStatus.OK
                'Bereken hoek
                dAngle = Functions.CalculateAngleFromObject(ENTRES, CoordinateSystem, False, Succes)
            Case Autodesk.AutoCAD.EditorInput.PromptStatus.Cancel
                dAngle = 0
                Succes = False
            ' Any status other than OK or Cancel is handled like a cancel.
            Case Else
                dAngle = 0
                Succes = False
        End Select
        GetAngleFromObject = dAngle
    End Function

    Public Shared Function CalculateAngleFromObject(ByVal acEntResult As PromptEntityResult, _
                                              ByVal CoordinateSystem As CoordinateSystem, _
                                              ByVal bReverse As Boolean, _
                                              ByRef Succes As Boolean) As Double
        Const sREJECTMESSAGE As String = "Verkeerd object geselecteerd!"
        Dim ent As Autodesk.AutoCAD.DatabaseServices.Entity
        Dim acDoc As Document = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        Dim ed As Editor = acDoc.Editor
        Dim pl As Autodesk.AutoCAD.DatabaseServices.Polyline = Nothing
        Dim ln As Autodesk.AutoCAD.DatabaseServices.Line = Nothing
        Dim edvl As Autodesk.AutoCAD.Geometry.Vector3d
        Dim vl As Autodesk.AutoCAD.Geometry.Point3d
        Dim hoek As Double
        Dim hasTransform As Boolean = False

        ' Any other status skips the calculation and leaves the return value at its default of 0.
        If acEntResult.Status = Autodesk.AutoCAD.EditorInput.PromptStatus.OK Then

            Using tr As Autodesk.AutoCAD.DatabaseServices.Transaction = acDoc.TransactionManager.StartTransaction()
                ent = tr.GetObject(acEntResult.ObjectId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)

                ' Dispatches on the DXF class name rather than the .NET type, so AcDbPolyline
                ' matches only lightweight polylines.
                Select Case ent.ObjectId.ObjectClass.Name

                    Case "AcDbLine"
                        ln = ent
                        hoek = ln.Angle

                        ' ln.Angle is taken as [0, 2π), so the result after subtracting π lies in
                        ' [-π, π) and the wrap below only matters for edge values. Example: 0.5
                        ' reversed gives 0.5 - π ≈ -2.64.
                        If bReverse Then
                            hoek = hoek - Math.PI
                            Select Case hoek
                                Case Is >= Math.PI
                                    hoek = hoek - 2 * Math.PI
                                Case Is < (-(Math.PI))
                                    hoek = hoek + 2 * Math.PI
                            End Select
                        End If

                        ' The unit vector rebuilt from the angle has Z = 0, whatever the line's
                        ' slope in Z.
                        edvl = New Autodesk.AutoCAD.Geometry.Vector3d(Math.Cos(hoek), Math.Sin(hoek), 0)
                        vl = New Autodesk.AutoCAD.Geometry.Point3d(edvl.X, edvl.Y, 0)

                    Case "AcDbPolyline"
                        pl = ent
                        'Richting van de polyline bij het gekozen punt
                        edvl = pl.GetFirstDerivative(pl.GetClosestPointTo(acEntResult.PickedPoint.TransformBy(ed.CurrentUserCoordinateSystem), False))
                        hoek = Math.Atan2(edvl.Y, edvl.X)

                        ' Atan2 gives (-π, π], so subtracting π gives (-2π, 0]. The branch below
                        ' adds 2π under -π. Example: π/4 becomes -3π/4, and -π/2 becomes -3π/2 and
                        ' then π/2.
                        If bReverse Then
                            hoek = hoek - Math.PI
                            Select Case hoek
                                Case Is >= Math.PI
                                    hoek = hoek - 2 * Math.PI
                                Case Is < (-(Math.PI))
                                    hoek = hoek + 2 * Math.PI
                            End Select
                        End If

                        edvl = New Autodesk.AutoCAD.Geometry.Vector3d(Math.Cos(hoek), Math.Sin(hoek), 0)
                        vl = New Autodesk.AutoCAD.Geometry.Point3d(edvl.X, edvl.Y, 0)

                    ' Leaves through the Using without Commit, so the transaction is disposed
                    ' uncommitted, Succes is False and the function returns 0.
                    Case Else
                        ed.WriteMessage(vbLf & sREJECTMESSAGE & vbLf)
                        Succes = False
                        Exit Function
                End Select
                tr.Commit()
            End Using
            ' Both enum values set the flag, so the transform block below runs for every enum
            ' value the code defines.
            If CoordinateSystem = Functions.CoordinateSystem.UCS OrElse _
               CoordinateSystem = Functions.CoordinateSystem.WCS Then
                hasTransform = True
            End If
            If hasTransform Then
                Dim mTransform As Autodesk.AutoCAD.Geometry.Matrix3d
                Select Case CoordinateSystem
                    Case Functions.CoordinateSystem.WCS
                        ' The entity's geometry is in WCS already, so the WCS option keeps it and
                        ' the UCS option applies the inverse UCS matrix (WCS to UCS). Transforming
                        ' a vector ignores the matrix translation.
                        mTransform = Autodesk.AutoCAD.Geometry.Matrix3d.Identity
                    Case Functions.CoordinateSystem.UCS
                        mTransform = ed.CurrentUserCoordinateSystem.Inverse
                    Case Else
                        mTransform = Autodesk.AutoCAD.Geometry.Matrix3d.Identity

                End Select
                ' Only X and Y are kept afterwards, so a UCS tilted out of the WCS XY plane gives
                ' the angle of the projected direction. Example: a UCS rotated 90° about Z turns a
                ' WCS direction (1,0) into (0,-1), giving -π/2.
                edvl = edvl.TransformBy(mTransform)
                vl = New Autodesk.AutoCAD.Geometry.Point3d(edvl.X, edvl.Y, 0)
            End If
            ' Measuring from the origin to vl is Atan2 of the vector, which brings any reversed or
            ' transformed angle back into (-π, π].
            hoek = Functions.AngleFromXAxis(New Autodesk.AutoCAD.Geometry.Point3d(0, 0, 0), vl)
            Succes = True
            CalculateAngleFromObject = hoek
        Else 'Geen object gekozen
            Succes = False
        End If
    End Function

    Public Shared Function GetObjectLength(ByVal acEntity As Autodesk.AutoCAD.DatabaseServices.Entity) As Double

        Dim pl As Autodesk.AutoCAD.DatabaseServices.Polyline = Nothing
        Dim ln As Autodesk.AutoCAD.DatabaseServices.Line = Nothing

        ' Returns the curve length for a line or lightweight polyline; any other class gives 0, so
        ' a 0 result cannot separate an unsupported entity from a degenerate one.
        Select Case acEntity.ObjectId.ObjectClass.Name
            Case "AcDbLine"
                ln = acEntity
                GetObjectLength = ln.Length
            Case "AcDbPolyline"
                pl = acEntity
                GetObjectLength = pl.Length
            Case Else
                GetObjectLength = 0
        End Select

    End Function

    Public Shared Function GetDistance() As Double
        'Aanroep zonder parameters standaard error is 0.0001
        GetDistance = GetDistance(0.0001)
    End Function

    Public Shared Function GetDistance(ByVal dError As Double) As Double
        Dim db As Double
        Dim acDoc As Document = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        Dim ed As Editor = acDoc.Editor
        Dim pr As PromptDoubleResult
        ' Asks with an empty prompt text, so the caller is expected to show its own message first.
        pr = ed.GetDistance("")

        Select Case pr.Status
            Case Autodesk.AutoCAD.EditorInput.PromptStatus.OK
                db = pr.Value
            Case Autodesk.AutoCAD.EditorInput.PromptStatus.Cancel
                db = 0
            Case Else
                db = 0
        End Select
        ' Magnitudes at or below dError become 0, just like a cancel. Example: with the default
        ' tolerance, 0.00005 returns 0 and 0.0002 returns 0.0002.
        If Math.Abs(db) > dError Then
            GetDistance = db
        Else
            GetDistance = 0
        End If
    End Function

    Public Shared Function TextEntityStringValue(ByVal acEnt As Autodesk.AutoCAD.DatabaseServices.Entity) As String
        'Geef de waarde van een MTEXT of TEXT object terug
        Dim sValue As String
        ' MText is checked before DBText, and the text is cut at the first LF and then at the
        ' first CR. Example: "A" & vbCr & vbLf & "B" is cut to "A" & vbCr and then to "A".
        If TypeOf acEnt Is Autodesk.AutoCAD.DatabaseServices.MText Then
            sValue = CType(acEnt, Autodesk.AutoCAD.DatabaseServices.MText).Contents
            If sValue.Contains(vbLf) Then
                'Meerdere regels, neem eerste regel
                sValue = sValue.Substring(0, sValue.IndexOf(vbLf))
            End If
            If sValue.Contains(vbCr) Then
                sValue = sValue.Substring(0, sValue.IndexOf(vbCr))
            End If
            TextEntityStringValue = sValue
        ElseIf TypeOf acEnt Is Autodesk.AutoCAD.DatabaseServices.DBText Then
            ' Single-line text is returned whole; any other entity gives an empty string.
            TextEntityStringValue = CType(acEnt, Autodesk.AutoCAD.DatabaseServices.DBText).TextString
        Else
            TextEntityStringValue = ""
        End If
    End Function

    Public Shared Function StringToHandle(ByVal sValue As String) As Autodesk.AutoCAD.DatabaseServices.Handle
        Dim lValue As Long
        ' AllowHexSpecifier reads the whole string as hex digits without a "0x" prefix, so "1F"
        ' becomes handle 31. Text with a prefix, spaces or more digits than a Long holds fails and
        ' returns the default Handle.
        If Long.TryParse(sValue, Globalization.NumberStyles.AllowHexSpecifier, Globalization.CultureInfo.InvariantCulture, lValue) Then
            StringToHandle = New Autodesk.AutoCAD.DatabaseServices.Handle(lValue)
        Else
            StringToHandle = Nothing
        End If
    End Function

End Class
End Namespace
