' Stand-in for AutoCAD's .NET API: entities with their real geometry (lines, polylines with bulges, arcs,
' ellipses, splines, texts, block references with attributes), Extents3d and LineWeight.
Imports Autodesk.AutoCAD.Geometry

Namespace Autodesk.AutoCAD.DatabaseServices
    Public Enum LineWeight
        ByLineWeightDefault = -3
        ByBlock = -2
        ByLayer = -1
        LineWeight000 = 0
        LineWeight005 = 5
        LineWeight009 = 9
        LineWeight013 = 13
        LineWeight015 = 15
        LineWeight018 = 18
        LineWeight020 = 20
        LineWeight025 = 25
        LineWeight030 = 30
        LineWeight035 = 35
        LineWeight040 = 40
        LineWeight050 = 50
        LineWeight053 = 53
        LineWeight060 = 60
        LineWeight070 = 70
        LineWeight080 = 80
        LineWeight090 = 90
        LineWeight100 = 100
        LineWeight106 = 106
        LineWeight120 = 120
        LineWeight140 = 140
        LineWeight158 = 158
        LineWeight200 = 200
        LineWeight211 = 211
    End Enum

    Public Structure Extents3d
        Private minValue, maxValue As Point3d

        Public Sub New(ByVal min As Point3d, ByVal max As Point3d)
            minValue = min
            maxValue = max
        End Sub

        Public ReadOnly Property MinPoint As Point3d
            Get
                Return minValue
            End Get
        End Property

        Public ReadOnly Property MaxPoint As Point3d
            Get
                Return maxValue
            End Get
        End Property

        Public Sub AddPoint(ByVal point As Point3d)
            minValue = New Point3d(Math.Min(minValue.X, point.X), Math.Min(minValue.Y, point.Y), Math.Min(minValue.Z, point.Z))
            maxValue = New Point3d(Math.Max(maxValue.X, point.X), Math.Max(maxValue.Y, point.Y), Math.Max(maxValue.Z, point.Z))
        End Sub

        ''' <summary>The box around the points, Nothing for none.</summary>
        Friend Shared Function Enclosing(ByVal points As IEnumerable(Of Point3d)) As Extents3d?
            Dim result As Extents3d? = Nothing
            For Each point As Point3d In points
                If result.HasValue Then
                    Dim grown As Extents3d = result.Value
                    grown.AddPoint(point)
                    result = grown
                Else
                    result = New Extents3d(point, point)
                End If
            Next
            Return result
        End Function
    End Structure

    Public MustInherit Class Entity
        Inherits DBObject

        Private layerIdValue As ObjectId

        Public Property LayerId As ObjectId
            Get
                Return layerIdValue
            End Get
            Set(ByVal value As ObjectId)
                layerIdValue = value
            End Set
        End Property

        ''' <summary>The layer's name; setting it looks the layer up in the entity's (else the working) database.</summary>
        Public Property Layer As String
            Get
                If layerIdValue.IsNull Then Return ""
                Return DirectCast(layerIdValue.Item, LayerTableRecord).Name
            End Get
            Set(ByVal value As String)
                Dim owningDatabase As Database = If(Database, HostApplicationServices.WorkingDatabase)
                If owningDatabase Is Nothing Then Throw New InvalidOperationException("eNoDatabase")
                layerIdValue = owningDatabase.LayerTableObject(value)
            End Set
        End Property

        Public ReadOnly Property GeometricExtents As Extents3d
            Get
                Dim extents As Extents3d? = Extents3d.Enclosing(ExtentPoints())
                If Not extents.HasValue Then Throw New InvalidOperationException("eInvalidExtents")
                Return extents.Value
            End Get
        End Property

        ''' <summary>Points whose box is the entity's extents (ends, vertices, extreme points of arcs).</summary>
        Friend Overridable Function ExtentPoints() As IEnumerable(Of Point3d)
            Return New Point3d() {}
        End Function

        Friend Overridable Function Refers(ByVal target As DBObject) As Boolean
            Return layerIdValue.Item Is target
        End Function

        ''' <summary>An entity without a layer gets the current layer.</summary>
        Friend Overrides Sub OnAddedToDatabase()
            If layerIdValue.IsNull Then layerIdValue = databaseValue.Clayer
        End Sub
    End Class

    Public MustInherit Class Curve
        Inherits Entity
        Public MustOverride ReadOnly Property StartPoint As Point3d
        Public MustOverride ReadOnly Property EndPoint As Point3d
    End Class

    ''' <summary>Plane geometry of circular arcs (angles in radians, counter-clockwise from the X axis).</summary>
    Friend Module ArcMath
        Friend Function NormalizeAngle(ByVal angle As Double) As Double
            Dim result As Double = angle Mod (2 * Math.PI)
            If result < 0 Then result += 2 * Math.PI
            Return result
        End Function

        ''' <summary>Whether the angle lies on the sweep (signed, negative is clockwise) that begins at startAngle.</summary>
        Friend Function OnSweep(ByVal angle As Double, ByVal startAngle As Double, ByVal sweep As Double) As Boolean
            If sweep >= 0 Then Return NormalizeAngle(angle - startAngle) <= sweep
            Return NormalizeAngle(startAngle - angle) <= -sweep
        End Function

        ''' <summary>The ends of the arc and the quadrant points on it.</summary>
        Friend Function ArcPoints(ByVal center As Point3d, ByVal radius As Double, ByVal startAngle As Double, ByVal sweep As Double) As List(Of Point3d)
            Dim points As New List(Of Point3d) From {PointAt(center, radius, startAngle), PointAt(center, radius, startAngle + sweep)}
            For quadrant As Integer = 0 To 3
                If OnSweep(quadrant * Math.PI / 2, startAngle, sweep) Then points.Add(PointAt(center, radius, quadrant * Math.PI / 2))
            Next
            Return points
        End Function

        Friend Function PointAt(ByVal center As Point3d, ByVal radius As Double, ByVal angle As Double) As Point3d
            Return New Point3d(center.X + radius * Math.Cos(angle), center.Y + radius * Math.Sin(angle), center.Z)
        End Function

        Friend Function AngleOf(ByVal center As Point3d, ByVal point As Point3d) As Double
            Return Math.Atan2(point.Y - center.Y, point.X - center.X)
        End Function
    End Module

    Public Class Line
        Inherits Curve

        Private ReadOnly startValue, endValue As Point3d

        Public Sub New(ByVal pointer1 As Point3d, ByVal pointer2 As Point3d)
            startValue = pointer1
            endValue = pointer2
        End Sub

        ''' <summary>
        ''' Start and end are fixed at construction in this stub; in AutoCAD, Line.StartPoint and
        ''' Line.EndPoint can also be set.
        ''' </summary>
        Public Overrides ReadOnly Property StartPoint As Point3d
            Get
                Return startValue
            End Get
        End Property

        Public Overrides ReadOnly Property EndPoint As Point3d
            Get
                Return endValue
            End Get
        End Property

        ''' <summary>Direction in the XY plane, 0 to 2π.</summary>
        Public ReadOnly Property Angle As Double
            Get
                Return NormalizeAngle(AngleOf(startValue, endValue))
            End Get
        End Property

        Public ReadOnly Property Length As Double
            Get
                Return startValue.DistanceTo(endValue)
            End Get
        End Property

        Friend Overrides Function ExtentPoints() As IEnumerable(Of Point3d)
            Return {startValue, endValue}
        End Function
    End Class

    ''' <summary>A lightweight polyline in the XY plane; a vertex's bulge (tan of a quarter of the arc's angle) bends the segment after it.</summary>
    Public Class Polyline
        Inherits Curve

        Private ReadOnly points As New List(Of Point2d)
        Private ReadOnly bulges As New List(Of Double)

        ''' <summary>
        ''' The start and end widths are ignored here. AutoCAD stores them per vertex and returns
        ''' them from GetStartWidthAt and GetEndWidthAt.
        ''' </summary>
        Public Sub AddVertexAt(ByVal index As Integer, ByVal pt As Point2d, ByVal bulge As Double, ByVal startWidth As Double, ByVal endWidth As Double)
            points.Insert(index, pt)
            bulges.Insert(index, bulge)
        End Sub

        Public ReadOnly Property NumberOfVertices As Integer
            Get
                Return points.Count
            End Get
        End Property

        Public Function GetPoint3dAt(ByVal index As Integer) As Point3d
            Return New Point3d(points(index).X, points(index).Y, 0)
        End Function

        Public Function GetBulgeAt(ByVal index As Integer) As Double
            Return bulges(index)
        End Function

        Public Overrides ReadOnly Property StartPoint As Point3d
            Get
                Return GetPoint3dAt(0)
            End Get
        End Property

        Public Overrides ReadOnly Property EndPoint As Point3d
            Get
                Return GetPoint3dAt(points.Count - 1)
            End Get
        End Property

        ''' <summary>
        ''' This stub has no Closed property, so a polyline here is always open, with one segment
        ''' fewer than it has vertices. In AutoCAD, setting Closed adds a segment from the last
        ''' vertex back to the first.
        ''' </summary>
        Private ReadOnly Property SegmentCount As Integer
            Get
                If points.Count < 2 Then Return 0
                Return points.Count - 1
            End Get
        End Property

        ''' <summary>The segment's arc: centre, radius, start angle and signed sweep; Nothing for a straight one.</summary>
        Private Function SegmentArc(ByVal index As Integer, ByRef center As Point3d, ByRef radius As Double, ByRef startAngle As Double, ByRef sweep As Double) As Boolean
            Dim bulge As Double = bulges(index)
            If bulge = 0 Then Return False
            Dim first As Point3d = GetPoint3dAt(index)
            Dim second As Point3d = GetPoint3dAt((index + 1) Mod points.Count)
            Dim chord As Vector3d = second - first
            If chord.Length = 0 Then Return False
            ' The centre lies off the chord's midpoint, to its left for a positive bulge below a half circle.
            Dim offset As Double = (1 - bulge * bulge) / (4 * bulge)
            center = New Point3d((first.X + second.X) / 2 - chord.Y * offset, (first.Y + second.Y) / 2 + chord.X * offset, 0)
            radius = center.DistanceTo(first)
            startAngle = AngleOf(center, first)
            sweep = 4 * Math.Atan(bulge)
            Return True
        End Function

        Private Function SegmentLength(ByVal index As Integer) As Double
            Dim center As Point3d, radius, startAngle, sweep As Double
            If SegmentArc(index, center, radius, startAngle, sweep) Then Return radius * Math.Abs(sweep)
            Return GetPoint3dAt(index).DistanceTo(GetPoint3dAt((index + 1) Mod points.Count))
        End Function

        ''' <summary>Straight and arc segments together.</summary>
        Public ReadOnly Property Length As Double
            Get
                Return Enumerable.Range(0, SegmentCount).Sum(Function(index) SegmentLength(index))
            End Get
        End Property

        Private Function ClosestOnSegment(ByVal index As Integer, ByVal point As Point3d) As Point3d
            Dim first As Point3d = GetPoint3dAt(index)
            Dim second As Point3d = GetPoint3dAt((index + 1) Mod points.Count)
            Dim center As Point3d, radius, startAngle, sweep As Double
            If SegmentArc(index, center, radius, startAngle, sweep) Then
                Dim angle As Double = AngleOf(center, point)
                If OnSweep(angle, startAngle, sweep) Then Return PointAt(center, radius, angle)
                Return If(first.DistanceTo(point) <= second.DistanceTo(point), first, second)
            End If
            Dim chord As Vector3d = second - first
            If chord.Length = 0 Then Return first
            Dim along As Double = Math.Max(0, Math.Min(1, (point - first).DotProduct(chord) / chord.DotProduct(chord)))
            Return first + chord * along
        End Function

        Private Function NearestSegment(ByVal point As Point3d) As Integer
            Return Enumerable.Range(0, SegmentCount).OrderBy(Function(index) ClosestOnSegment(index, point).DistanceTo(point)).First()
        End Function

        ''' <summary>
        ''' The extend argument is ignored here; in AutoCAD, passing True lets the search run along
        ''' the curve extended past its ends.
        ''' </summary>
        Public Function GetClosestPointTo(ByVal givenPoint As Point3d, ByVal extend As Boolean) As Point3d
            If SegmentCount = 0 Then Return GetPoint3dAt(0)
            Return ClosestOnSegment(NearestSegment(givenPoint), givenPoint)
        End Function

        ''' <summary>The direction of travel at a point on the polyline, as long as the segment it lies on.</summary>
        Public Function GetFirstDerivative(ByVal point As Point3d) As Vector3d
            Dim index As Integer = NearestSegment(point)
            Dim center As Point3d, radius, startAngle, sweep As Double
            If SegmentArc(index, center, radius, startAngle, sweep) Then
                Dim radial As Vector3d = point - center
                Return New Vector3d(-radial.Y, radial.X, 0) * sweep
            End If
            Return GetPoint3dAt((index + 1) Mod points.Count) - GetPoint3dAt(index)
        End Function

        Friend Overrides Function ExtentPoints() As IEnumerable(Of Point3d)
            Dim result As List(Of Point3d) = Enumerable.Range(0, points.Count).Select(Function(index) GetPoint3dAt(index)).ToList()
            For index As Integer = 0 To SegmentCount - 1
                Dim center As Point3d, radius, startAngle, sweep As Double
                If SegmentArc(index, center, radius, startAngle, sweep) Then result.AddRange(ArcPoints(center, radius, startAngle, sweep))
            Next
            Return result
        End Function
    End Class

    ''' <summary>A circular arc in the XY plane, counter-clockwise from StartAngle to EndAngle.</summary>
    Public Class Arc
        Inherits Curve

        Public Property Center As Point3d
        Public Property Radius As Double
        Public Property StartAngle As Double
        Public Property EndAngle As Double

        Public Sub New(ByVal center As Point3d, ByVal radius As Double, ByVal startAngle As Double, ByVal endAngle As Double)
            Me.Center = center
            Me.Radius = radius
            Me.StartAngle = startAngle
            Me.EndAngle = endAngle
        End Sub

        Public Overrides ReadOnly Property StartPoint As Point3d
            Get
                Return PointAt(Center, Radius, StartAngle)
            End Get
        End Property

        Public Overrides ReadOnly Property EndPoint As Point3d
            Get
                Return PointAt(Center, Radius, EndAngle)
            End Get
        End Property

        Friend Overrides Function ExtentPoints() As IEnumerable(Of Point3d)
            Return ArcPoints(Center, Radius, StartAngle, NormalizeAngle(EndAngle - StartAngle))
        End Function
    End Class

    ''' <summary>An ellipse (or elliptical arc); the angles are measured from the major axis, a full one runs 0 to 2π.</summary>
    Public Class Ellipse
        Inherits Curve

        Private ReadOnly centerValue As Point3d
        Private ReadOnly majorAxis, minorAxis As Vector3d
        Private ReadOnly startParameter, endParameter As Double

        Public Sub New(ByVal center As Point3d, ByVal unitNormal As Vector3d, ByVal majorAxis As Vector3d, ByVal radiusRatio As Double, ByVal startAngle As Double, ByVal endAngle As Double)
            centerValue = center
            Me.majorAxis = majorAxis
            minorAxis = unitNormal.CrossProduct(majorAxis) * radiusRatio
            startParameter = ParameterOf(startAngle, radiusRatio)
            Dim sweep As Double = NormalizeAngle(ParameterOf(endAngle, radiusRatio) - startParameter)
            endParameter = startParameter + If(sweep = 0, 2 * Math.PI, sweep)
        End Sub

        ''' <summary>The parameter of the point that lies at the angle from the major axis.</summary>
        Private Shared Function ParameterOf(ByVal angle As Double, ByVal radiusRatio As Double) As Double
            Return Math.Atan2(Math.Sin(angle), radiusRatio * Math.Cos(angle))
        End Function

        Private Function PointAtParameter(ByVal parameter As Double) As Point3d
            Return centerValue + majorAxis * Math.Cos(parameter) + minorAxis * Math.Sin(parameter)
        End Function

        Public Overrides ReadOnly Property StartPoint As Point3d
            Get
                Return PointAtParameter(startParameter)
            End Get
        End Property

        Public Overrides ReadOnly Property EndPoint As Point3d
            Get
                Return PointAtParameter(endParameter)
            End Get
        End Property

        ''' <summary>The ends and, per axis, the parameters where that coordinate is largest or smallest.</summary>
        Friend Overrides Function ExtentPoints() As IEnumerable(Of Point3d)
            Dim result As New List(Of Point3d) From {StartPoint, EndPoint}
            For Each extreme As Double In {Math.Atan2(minorAxis.X, majorAxis.X), Math.Atan2(minorAxis.Y, majorAxis.Y), Math.Atan2(minorAxis.Z, majorAxis.Z)}
                For Each parameter As Double In {extreme, extreme + Math.PI}
                    If OnSweep(parameter, startParameter, endParameter - startParameter) Then result.Add(PointAtParameter(parameter))
                Next
            Next
            Return result
        End Function
    End Class

    ''' <summary>A spline through its fit points; its extents are taken as those of the fit points.</summary>
    Public Class Spline
        Inherits Curve

        Private ReadOnly fitPoints As New List(Of Point3d)

        ''' <summary>
        ''' Order and fitTolerance are ignored here; AutoCAD uses them to shape the curve through
        ''' the fit points.
        ''' </summary>
        Public Sub New(ByVal fitPoints As Point3dCollection, ByVal order As Integer, ByVal fitTolerance As Double)
            Me.fitPoints.AddRange(fitPoints)
        End Sub

        Public Overrides ReadOnly Property StartPoint As Point3d
            Get
                Return fitPoints(0)
            End Get
        End Property

        Public Overrides ReadOnly Property EndPoint As Point3d
            Get
                Return fitPoints(fitPoints.Count - 1)
            End Get
        End Property

        ''' <summary>
        ''' AutoCAD's extents follow the curve itself, which can pass beyond its fit points, so the
        ''' stub's box can be smaller.
        ''' </summary>
        Friend Overrides Function ExtentPoints() As IEnumerable(Of Point3d)
            Return fitPoints.ToList()
        End Function
    End Class

    ''' <summary>Single-line text; its extents take a character as 0.6 of the height wide.</summary>
    Public Class DBText
        Inherits Entity

        Public Property TextString As String = ""
        Public Property Position As Point3d
        Public Property Rotation As Double
        Public Property Height As Double = 2.5

        ''' <summary>
        ''' AutoCAD measures the text from the glyphs of its style's font rather than from a fixed
        ''' width per character.
        ''' </summary>
        Friend Overrides Function ExtentPoints() As IEnumerable(Of Point3d)
            Dim width As Double = 0.6 * Height * TextString.Length
            Dim along As New Vector3d(Math.Cos(Rotation), Math.Sin(Rotation), 0)
            Dim up As New Vector3d(-Math.Sin(Rotation), Math.Cos(Rotation), 0)
            Return {Position, Position + along * width, Position + up * Height, Position + along * width + up * Height}
        End Function
    End Class

    Public Class AttributeDefinition
        Inherits DBText
        Public Property Tag As String = ""
        Public Property Constant As Boolean
    End Class

    Public Class AttributeReference
        Inherits DBText
        Public Property Tag As String = ""

        ''' <summary>Takes tag, text, layer and height from the definition and places it by the block's transform.</summary>
        Public Sub SetAttributeFromBlock(ByVal attDef As AttributeDefinition, ByVal blockTransform As Matrix3d)
            Dim xAxis As Vector3d = New Vector3d(1, 0, 0).TransformBy(blockTransform)
            Tag = attDef.Tag
            TextString = attDef.TextString
            LayerId = attDef.LayerId
            Position = attDef.Position.TransformBy(blockTransform)
            Rotation = attDef.Rotation + Math.Atan2(xAxis.Y, xAxis.X)
            Height = attDef.Height * xAxis.Length
        End Sub
    End Class

    ''' <summary>Multiline text; Text is Contents without its formatting codes.</summary>
    Public Class MText
        Inherits Entity

        Public Property Contents As String = ""
        Public Property Location As Point3d

        Public ReadOnly Property Text As String
            Get
                Dim result As New Text.StringBuilder()
                Dim index As Integer = 0
                While index < Contents.Length
                    Dim character As Char = Contents(index)
                    If character = "\"c AndAlso index + 1 < Contents.Length Then
                        Dim code As Char = Contents(index + 1)
                        index += 2
                        Select Case code
                            Case "P"c
                                result.Append(vbCrLf)
                            Case "~"c
                                result.Append(" "c)
                            Case "\"c, "{"c, "}"c
                                result.Append(code)
                            Case "L"c, "l"c, "O"c, "o"c, "K"c, "k"c
                            Case Else
                                ' A code with a value (\fArial;, \H2.5;, \C1; ...) runs to its semicolon.
                                Dim semicolon As Integer = Contents.IndexOf(";"c, index)
                                index = If(semicolon < 0, Contents.Length, semicolon + 1)
                        End Select
                    Else
                        If character <> "{"c AndAlso character <> "}"c Then result.Append(character)
                        index += 1
                    End If
                End While
                Return result.ToString()
            End Get
        End Property

        ''' <summary>
        ''' Only the insertion point counts here; in AutoCAD, the extents of an MText span the whole
        ''' text it shows.
        ''' </summary>
        Friend Overrides Function ExtentPoints() As IEnumerable(Of Point3d)
            Return {Location}
        End Function
    End Class

    Public Class BlockReference
        Inherits Entity

        Friend ReadOnly attributes As New List(Of AttributeReference)

        Public Property Position As Point3d
        Public Property Rotation As Double
        Public Property ScaleFactors As Scale3d
        Public Property BlockTableRecord As ObjectId

        Public Sub New(ByVal position As Point3d, ByVal blockTableRecord As ObjectId)
            Me.Position = position
            Me.BlockTableRecord = blockTableRecord
            ScaleFactors = New Scale3d(1)
        End Sub

        Public ReadOnly Property AttributeCollection As AttributeCollection
            Get
                Return New AttributeCollection(Me)
            End Get
        End Property

        ''' <summary>Block to drawing: scaled (by the X factor), rotated about Z, moved to Position.</summary>
        Public ReadOnly Property BlockTransform As Matrix3d
            Get
                ' AutoCAD applies the X, Y and Z scale factors separately and also honours the
                ' reference's normal, whereas this stub scales evenly by X alone.
                Return Matrix3d.Displacement(Position - Point3d.Origin) * Matrix3d.Rotation(Rotation, Vector3d.ZAxis, Point3d.Origin) * Matrix3d.Scaling(ScaleFactors.X, Point3d.Origin)
            End Get
        End Property

        ''' <summary>Attributes appended before the reference was in the database join it now.</summary>
        Friend Overrides Sub OnAddedToDatabase()
            MyBase.OnAddedToDatabase()
            For Each attribute As AttributeReference In attributes
                If attribute.Database Is Nothing Then databaseValue.AddObject(attribute, Me)
            Next
        End Sub

        Friend Overrides Function Refers(ByVal target As DBObject) As Boolean
            Return MyBase.Refers(target) OrElse BlockTableRecord.Item Is target
        End Function

        Friend Overrides Function ExtentPoints() As IEnumerable(Of Point3d)
            Dim transform As Matrix3d = BlockTransform
            Dim block As BlockTableRecord = DirectCast(BlockTableRecord.Item, BlockTableRecord)
            Return block.LiveEntities().Where(Function(item) Not TypeOf item Is AttributeDefinition).
                SelectMany(Function(item) item.ExtentPoints()).Select(Function(point) point.TransformBy(transform)).
                Concat(attributes.Where(Function(item) Not item.IsErased).SelectMany(Function(item) item.ExtentPoints())).ToList()
        End Function
    End Class

    Public NotInheritable Class AttributeCollection
        Implements IEnumerable(Of ObjectId)

        Private ReadOnly owner As BlockReference

        Friend Sub New(ByVal owner As BlockReference)
            Me.owner = owner
        End Sub

        Public Function AppendAttribute(ByVal attributeToAdd As AttributeReference) As ObjectId
            owner.AssertWriteEnabled()
            owner.attributes.Add(attributeToAdd)
            If owner.Database Is Nothing Then Return ObjectId.Null
            Return owner.Database.AddObject(attributeToAdd, owner)
        End Function

        Public Function GetEnumerator() As IEnumerator(Of ObjectId) Implements IEnumerable(Of ObjectId).GetEnumerator
            Return owner.attributes.Where(Function(item) item.IsLive).Select(Function(item) item.ObjectId).ToList().GetEnumerator()
        End Function

        Private Function GetEnumeratorUntyped() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class Viewport
        Inherits Entity
    End Class

    Public Class PdfReference
        Inherits Entity
    End Class
End Namespace
