Imports System.Runtime.InteropServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports RenvaVo.Components
Imports RenvaVo.Components.PelneNo
Imports RenvaVo.Components.StagService

''' <summary>
''' Calls into PelneNo, each run in a new drawing of the AutoCAD stand-in. The active
''' document and Settings are shared, so these tests share the "AutoCAD" collection.
''' </summary>
<Collection("AutoCAD")>
Public Class PelneNoTests

#Region "Helpers"
    ''' <summary>
    ''' Each test starts a new drawing and makes its database the working one; calls below that take
    ''' no drawing act on it, so the tests rely on it being the current one.
    ''' </summary>
    Private Shared Function NewDrawing() As Document
        Dim doc As Document = Application.DocumentManager.Add("PelneNo.dwg")
        HostApplicationServices.WorkingDatabase = doc.Database
        Return doc
    End Function

    ''' <summary>Adds record to its table, with ents in it when it is a block, and returns its id.</summary>
    Private Shared Function AddRecord(ByVal tableId As ObjectId, ByVal record As SymbolTableRecord, ByVal ParamArray ents As Entity()) As ObjectId
        ' One transaction adds the record and any entities, then commits; entities only fit block
        ' records, since the cast fails for any other table. The id is read after the commit.
        Using tr As Transaction = tableId.Database.TransactionManager.StartTransaction()
            Dim table As SymbolTable = tr.GetObject(tableId, OpenMode.ForWrite)
            table.Add(record)
            tr.AddNewlyCreatedDBObject(record, True)
            For Each ent As Entity In ents
                DirectCast(record, BlockTableRecord).AppendEntity(ent)
                tr.AddNewlyCreatedDBObject(ent, True)
            Next
            tr.Commit()
        End Using
        Return record.ObjectId
    End Function

    ''' <summary>Appends ents to model space and returns their ids.</summary>
    Private Shared Function Draw(ByVal db As Database, ByVal ParamArray ents As Entity()) As ObjectId()
        ' Entities go into the current space, model space in a new drawing, and their ids are read
        ' after the commit.
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Dim space As BlockTableRecord = tr.GetObject(db.CurrentSpaceId, OpenMode.ForWrite)
            For Each ent As Entity In ents
                space.AppendEntity(ent)
                tr.AddNewlyCreatedDBObject(ent, True)
            Next
            tr.Commit()
        End Using
        Return ents.Select(Function(ent) ent.ObjectId).ToArray()
    End Function

    ''' <summary>
    ''' Opens with openErased True so tests can also inspect erased objects; the transaction is only
    ''' read from and ends without a commit.
    ''' </summary>
    Private Shared Function Open(Of T As DBObject)(ByVal id As ObjectId) As T
        Using tr As Transaction = id.Database.TransactionManager.StartTransaction()
            Return DirectCast(tr.GetObject(id, OpenMode.ForRead, True), T)
        End Using
    End Function

    ''' <summary>The attribute values of a block reference by tag.</summary>
    Private Shared Function Attributes(ByVal idRef As ObjectId) As Dictionary(Of String, String)
        ' Values follow the order of the reference's attribute collection, which tests join
        ' ("12,B"); a duplicate tag would make ToDictionary throw.
        Return Open(Of BlockReference)(idRef).AttributeCollection.Cast(Of ObjectId)() _
            .Select(Function(id) Open(Of AttributeReference)(id)).ToDictionary(Function(a) a.Tag, Function(a) a.TextString)
    End Function

    ''' <summary>A block DOOR with attributes NR and TYPE, and an empty block PLAIN.</summary>
    Private Shared Function AddDoorBlocks(ByVal db As Database) As ObjectId
        ' PLAIN has no attributes, so fill calls on it find nothing; DOOR's NR sits at (1,0,0)
        ' with default "0" and TYPE at the origin with default "A".
        AddRecord(db.BlockTableId, New BlockTableRecord With {.Name = "PLAIN"})
        Return AddRecord(db.BlockTableId, New BlockTableRecord With {.Name = "DOOR"},
                         New Line(Point3d.Origin, New Point3d(1, 0, 0)),
                         New AttributeDefinition With {.Tag = "NR", .TextString = "0", .Position = New Point3d(1, 0, 0)},
                         New AttributeDefinition With {.Tag = "TYPE", .TextString = "A"})
    End Function

    ''' <summary>
    ''' The queued answer, an id or an id with a pick point, is what the next GetEntity receives.
    ''' </summary>
    Private Shared Function Pick(ByVal doc As Document, ByVal answer As Object) As PromptEntityResult
        doc.Editor.Answers.Enqueue(answer)
        Return doc.Editor.GetEntity(New PromptEntityOptions("Pick: "))
    End Function

    ''' <summary>
    ''' Names come in table order, which the purge tests compare as they are.
    ''' </summary>
    Private Shared Function LayerNames(ByVal db As Database) As String()
        Return Open(Of LayerTable)(db.LayerTableId).Cast(Of ObjectId)().Select(Function(id) Open(Of LayerTableRecord)(id).Name).ToArray()
    End Function
#End Region

#Region "Library calls"
    <Fact>
    Public Sub Functions_AngleMath()
        Dim doc As Document = NewDrawing()
        ' Z values are ignored: from (1,1) to (1,3) is straight up, π/2.
        Assert.Equal(Math.PI / 2, Functions.AngleFromXAxis(New Point3d(1, 1, 5), New Point3d(1, 3, 0)), 9)
        ' The angle stays within −π to π: towards (−1,−1) gives −3π/4, not 5π/4.
        Assert.Equal(-3 * Math.PI / 4, Functions.AngleFromXAxis(New Point2d(0, 0), New Point3d(-1, -1, 0)), 9)
        Assert.Equal(Math.PI, Functions.DegreesToRadians(180), 9)
        Assert.Equal(90, Functions.RadiansToDegrees(Math.PI / 2), 9)
        ' A point right of and below the base counts; one left of and above it does not.
        Assert.True(Functions.Kwadrant1_4(Point3d.Origin, New Point3d(2, -5, 0)))
        Assert.False(Functions.Kwadrant1_4(Point3d.Origin, New Point3d(-2, 5, 0)))
        ' (0,50) seen from (50,0) lies at -45 degrees, added to the 90 given.
        Assert.Equal(Math.PI / 4, Functions.Ucsrotation(Math.PI / 2), 9)
        ' A UCS rotated 90 degrees, its origin moved to (100,0).
        doc.Editor.CurrentUserCoordinateSystem = Matrix3d.Displacement(New Vector3d(100, 0, 0)) * Matrix3d.Rotation(Math.PI / 2, Vector3d.ZAxis, Point3d.Origin)
        ' With the UCS turned π/2, the WCS angle 0 becomes −π/2 in the UCS; the origin shift has
        ' no effect on angles.
        Assert.Equal(-Math.PI / 2, Functions.AngleFromWcstoUcs(0), 9)
    End Sub

    <Fact>
    Public Sub Functions_PickedObjects()
        Dim doc As Document = NewDrawing()
        Dim pl As New Polyline()
        pl.AddVertexAt(0, New Point2d(0, 0), 0, 0, 0)
        pl.AddVertexAt(1, New Point2d(0, 4), 0, 0, 0)
        pl.AddVertexAt(2, New Point2d(3, 4), 0, 0, 0)
        Dim text As New MText With {.Contents = "first" & vbLf & "second"}
        ' ids: 0 a vertical line of length 10, 1 a polyline with segments of 4 and 3, 2 a two-line
        ' MText, 3 a single-line text, 4 an arc.
        Dim ids As ObjectId() = Draw(doc.Database, New Line(Point3d.Origin, New Point3d(0, 10, 0)), pl, text,
                                     New DBText With {.TextString = "label"}, New Arc(Point3d.Origin, 1, 0, 1))
        Dim ok As Boolean

        ' GetAngleFromObject prompts for the object itself and gets this line, π/2.
        doc.Editor.Answers.Enqueue(ids(0))
        Assert.Equal(Math.PI / 2, Functions.GetAngleFromObject(ok), 9)
        Assert.True(ok)
        ' The first polyline segment, reversed, points down.
        Assert.Equal(-Math.PI / 2, Functions.CalculateAngleFromObject(Pick(doc, (ids(1), New Point3d(0, 1, 0))), Functions.CoordinateSystem.WCS, True, ok), 9)
        ' In a UCS rotated 90 degrees the vertical line lies along the UCS X axis; its WCS angle stays.
        doc.Editor.CurrentUserCoordinateSystem = Matrix3d.Rotation(Math.PI / 2, Vector3d.ZAxis, Point3d.Origin)
        Assert.Equal(0, Functions.CalculateAngleFromObject(Pick(doc, ids(0)), Functions.CoordinateSystem.UCS, False, ok), 9)
        Assert.Equal(Math.PI / 2, Functions.CalculateAngleFromObject(Pick(doc, ids(0)), Functions.CoordinateSystem.WCS, False, ok), 9)
        ' An arc gives no angle here: 0 with ok False.
        Assert.Equal(0, Functions.CalculateAngleFromObject(Pick(doc, ids(4)), Functions.CoordinateSystem.WCS, False, ok))
        Assert.False(ok)
        ' A cancelled pick.
        Assert.Equal(0, Functions.GetAngleFromObject(Functions.CoordinateSystem.UCS, ok))
        ' No answer is left in the queue, so the prompt does not return an object.
        Assert.False(ok)

        ' The polyline's length is the sum of its two segments, 4 + 3 = 7.
        Assert.Equal(10, Functions.GetObjectLength(Open(Of Entity)(ids(0))), 9)
        Assert.Equal(7, Functions.GetObjectLength(Open(Of Entity)(ids(1))), 9)
        ' Two distances are queued; the tiny second one comes back as 0.
        doc.Editor.Answers.Enqueue(2.5)
        doc.Editor.Answers.Enqueue(0.00005)
        Assert.Equal(2.5, Functions.GetDistance())
        Assert.Equal(0, Functions.GetDistance())
        ' Only the first line of the MText is returned.
        Assert.Equal("first", Functions.TextEntityStringValue(Open(Of Entity)(ids(2))))
        Assert.Equal("label", Functions.TextEntityStringValue(Open(Of Entity)(ids(3))))
        ' The handle is read as hexadecimal: 1A3 = 1×256 + 10×16 + 3 = 419; text that is not valid
        ' hex gives 0.
        Assert.Equal(419L, Functions.StringToHandle("1A3").Value)
        Assert.Equal(0L, Functions.StringToHandle("0x1G").Value)
        ' The angle is echoed in degrees, π/2 as "90", and both messages are the last two written.
        Functions.PromptAngle(Math.PI / 2)
        Functions.PromptCommandline("done")
        Assert.Equal({"90", "done"}, doc.Editor.Messages.Skip(doc.Editor.Messages.Count - 2))
    End Sub

    <Fact>
    Public Sub Blocks_InsertBlock()
        Dim doc As Document = NewDrawing()
        Dim idDoor As ObjectId = AddDoorBlocks(doc.Database)
        Dim idLayer As ObjectId = AddRecord(doc.Database.LayerTableId, New LayerTableRecord With {.Name = "DOORS"})
        ' Attribute values by tag, copied into the matching attributes of the new reference.
        Dim data As New Hashtable From {{"NR", "12"}, {"TYPE", "B"}}

        ' Scale 2, rotation π/2, insertion at (10,0) on layer DOORS: NR's (1,0) scales to (2,0),
        ' rotates to (0,2) and moves to (10,2).
        Dim idRef As ObjectId = Blocks.InsertBlock("DOOR", 2, Math.PI / 2, New Point3d(10, 0, 0), data, idLayer)
        Dim br As BlockReference = Open(Of BlockReference)(idRef)
        Assert.Equal(idDoor, br.BlockTableRecord)
        Assert.Equal("DOORS", br.Layer)
        Assert.Equal(2, br.ScaleFactors.X)
        Assert.Equal(Math.PI / 2, br.Rotation)
        Assert.Equal("12,B", String.Join(",", Attributes(idRef).Values))
        ' The NR definition at (1,0) lands at (10,2) after scale and rotation.
        Assert.True(New Point3d(10, 2, 0) = Open(Of AttributeReference)(br.AttributeCollection.Cast(Of ObjectId).First()).Position)
        ' An unknown block name throws a COMException.
        Assert.Throws(Of COMException)(Function() Blocks.InsertBlock("WINDOW", 1, Point3d.Origin))

        ' This overload inserts with no attribute data; PLAIN has no attributes to fill.
        Dim idPlain As ObjectId = Blocks.InsertBlock("PLAIN", 1, Point3d.Origin)
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            ' An empty tag finds an attribute on DOOR and none on PLAIN; FillFirstAttribute then
            ' sets NR, the first, to 14 while TYPE keeps B.
            Assert.True(Blocks.FillAttributeValue(tr.GetObject(idRef, OpenMode.ForWrite), tr, "", "13"))
            Assert.False(Blocks.FillAttributeValue(tr.GetObject(idPlain, OpenMode.ForWrite), tr, "", "13"))
            Blocks.FillFirstAttribute(tr.GetObject(idRef, OpenMode.ForWrite), tr, "", "14")
            tr.Commit()
        End Using
        Assert.Equal("14,B", String.Join(",", Attributes(idRef).Values))
        ' GetDimArrowObjectId returns the block record of that name.
        Assert.Equal(AddRecord(doc.Database.BlockTableId, New BlockTableRecord With {.Name = "_Dot"}), Blocks.GetDimArrowObjectId("_Dot"))
    End Sub

    <Fact>
    Public Sub Blocks_InsertBlockWithJig()
        Dim doc As Document = NewDrawing()
        AddDoorBlocks(doc.Database)
        ' The jig takes the insertion point and then the rotation from the queued answers.
        doc.Editor.Answers.Enqueue(New Point3d(5, 5, 0))
        doc.Editor.Answers.Enqueue(Math.PI / 2)
        ' Scale 3 and NR 7; TYPE keeps its default A.
        Blocks.InsertBlockWithJig("DOOR", 3, New Hashtable From {{"NR", "7"}})
        ' An unknown block, then a drag given up: nothing more is inserted.
        doc.Editor.Answers.Enqueue(New Point3d(1, 1, 0))
        Blocks.InsertBlockWithJig("WINDOW", 1)
        Assert.Contains("Block name [WINDOW] does not exist", doc.Editor.Messages.Last())
        doc.Editor.Answers.Enqueue(New Point3d(1, 1, 0))
        Blocks.InsertBlockWithJig("DOOR", 1)

        ' Only the first jig left a reference in the drawing.
        Dim idRef As ObjectId = Assert.Single(doc.Editor.SelectAll().Value.GetObjectIds())
        Dim br As BlockReference = Open(Of BlockReference)(idRef)
        Assert.True(New Point3d(5, 5, 0) = br.Position)
        Assert.Equal(Math.PI / 2, br.Rotation)
        Assert.Equal(3, br.ScaleFactors.Y)
        Assert.Equal("7,A", String.Join(",", Attributes(idRef).Values))
    End Sub

    <Fact>
    Public Sub DrawingCleanup_PurgeAndZeroLengthCurves()
        Dim doc As Document = NewDrawing()
        Dim db As Database = doc.Database
        Dim idUsed As ObjectId = AddRecord(db.LayerTableId, New LayerTableRecord With {.Name = "USED"})
        AddRecord(db.LayerTableId, New LayerTableRecord With {.Name = "UNUSED"})
        ' A layer and an application used only inside a block definition stay.
        Dim idInBlock As ObjectId = AddRecord(db.LayerTableId, New LayerTableRecord With {.Name = "INBLOCK"})
        AddRecord(db.BlockTableId, New BlockTableRecord With {.Name = "EMPTY"})
        Dim lnInBlock As New Line(Point3d.Origin, New Point3d(1, 1, 0)) With {.LayerId = idInBlock}
        AddRecord(db.BlockTableId, New BlockTableRecord With {.Name = "FULL"}, lnInBlock)
        AddRecord(db.RegAppTableId, New RegAppTableRecord With {.Name = "APP_INBLOCK"})
        AddRecord(db.RegAppTableId, New RegAppTableRecord With {.Name = "APP_USED"})
        AddRecord(db.RegAppTableId, New RegAppTableRecord With {.Name = "APP_UNUSED"})
        ' A polyline's doubled vertex counts for that polyline only.
        Dim plOpen As New Polyline(), plCollapsed As New Polyline()
        For Each pt As Point2d In {New Point2d(10, 10), New Point2d(10, 10), New Point2d(15, 10)}
            plOpen.AddVertexAt(plOpen.NumberOfVertices, pt, 0, 0, 0)
        Next
        plCollapsed.AddVertexAt(0, New Point2d(10, 10), 0, 0, 0)
        plCollapsed.AddVertexAt(1, New Point2d(10, 10), 0, 0, 0)
        ' ids: 0 a line on USED, which gets APP_USED xdata, 1 a zero-length line, 2 a polyline
        ' with one doubled vertex, 3 a polyline of two equal vertices.
        Dim ids As ObjectId() = Draw(db, New Line(Point3d.Origin, New Point3d(4, 0, 0)) With {.LayerId = idUsed},
                                     New Line(New Point3d(2, 2, 0), New Point3d(2, 2, 0)), plOpen, plCollapsed)
        ' A viewport's xdata keeps its own application (here ACAD) only.
        Dim idViewport As ObjectId = Draw(db, New Viewport())(0)
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            tr.GetObject(ids(0), OpenMode.ForWrite).XData = New ResultBuffer(New TypedValue(1001, "APP_USED"), New TypedValue(1000, "x"))
            tr.GetObject(idViewport, OpenMode.ForWrite).XData = New ResultBuffer(New TypedValue(1001, "ACAD"), New TypedValue(1000, "x"))
            tr.GetObject(lnInBlock.ObjectId, OpenMode.ForWrite).XData = New ResultBuffer(New TypedValue(1001, "APP_INBLOCK"), New TypedValue(1000, "x"))
            tr.Commit()
        End Using

        ' Without a database the current drawing is purged: UNUSED and EMPTY go, referenced layers
        ' and blocks remain, and applications are left alone.
        DrawingCleanup.Purge(DrawingCleanup.PurgeItem.Layers Or DrawingCleanup.PurgeItem.Blocks)
        Assert.Equal({"0", "USED", "INBLOCK"}, LayerNames(db))
        Dim blockTable As BlockTable = Open(Of BlockTable)(db.BlockTableId)
        Assert.False(blockTable.Has("EMPTY"))
        Assert.True(blockTable.Has("FULL"))
        Assert.True(Open(Of RegAppTable)(db.RegAppTableId).Has("APP_UNUSED"))

        ' Only applications are purged this time; those named in xdata, whether in model space, a
        ' viewport or a block definition, remain.
        DrawingCleanup.Purge(DrawingCleanup.PurgeItem.ApplicationName, 2, db)
        Dim regApps As RegAppTable = Open(Of RegAppTable)(db.RegAppTableId)
        Assert.False(regApps.Has("APP_UNUSED"))
        Assert.True(regApps.Has("APP_USED") AndAlso regApps.Has("ACAD") AndAlso regApps.Has("APP_INBLOCK"))

        DrawingCleanup.ZeroLengthCurves()
        ' The zero-length line and the collapsed polyline are erased; the polyline with a doubled
        ' vertex stays, as it still has length 5.
        Assert.Equal({False, True, False, True}, ids.Select(Function(id) id.IsErased))
    End Sub

    <Fact>
    Public Sub DictionaryData_SaveAndLoad()
        Dim db As Database = NewDrawing().Database
        ' Save runs inside a transaction the caller opens and commits; the data object is disposed
        ' once it is saved.
        Using data As New DictionaryData("WALLS")
            data.Add("color", "red")
            data.Add("width", "2")
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                data.SaveToDatabase(db)
                tr.Commit()
            End Using
        End Using
        Dim loaded As New DictionaryData("WALLS")
        Dim other As New DictionaryData("DOORS")
        ' loaded starts with a value that was never saved, to show that Load replaces its items
        ' rather than merging.
        loaded.Add("stale", "x")
        other.Add("kept", "y")
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            ' The transaction is only read from and ends without a commit.
            loaded.LoadFromDatabase(db)
            ' Nothing was saved for DOORS, so its values stay.
            other.LoadFromDatabase(db)
        End Using
        Assert.Equal({"color=red", "width=2"}, loaded.Items.Select(Function(kv) kv.Key & "=" & kv.Value).OrderBy(Function(s) s))
        Assert.Equal("y", other.Item("kept"))
    End Sub

    <Fact>
    Public Sub Zoom_ExtentsAndBoundaries()
        Dim doc As Document = NewDrawing()
        Draw(doc.Database, New Line(Point3d.Origin, New Point3d(10, 4, 0)))
        ' Invariant culture keeps a period as the decimal separator, so the expected strings hold
        ' under any locale.
        Dim view As Func(Of String) = Function()
                                          Dim v As ViewTableRecord = doc.Editor.GetCurrentView()
                                          Return String.Format(Globalization.CultureInfo.InvariantCulture, "{0},{1} {2}x{3}", v.CenterPoint.X, v.CenterPoint.Y, v.Width, v.Height)
                                      End Function
        Zoom.ModelZoomExtents()
        ' The line from (0,0) to (10,4) gives centre (5,2) and size 10×4.
        Assert.Equal("5,2 10x4", view())
        ' The box around the three points runs x −1 to 4 and y 3 to 7: centre (1.5,5), size 5×4.
        Zoom.ZoomToBoundary(New Point3dCollection From {New Point3d(2, 5, 0), New Point3d(-1, 7, 0), New Point3d(4, 3, 0)})
        Assert.Equal("1.5,5 5x4", view())
        ' An empty boundary leaves the view.
        Zoom.ZoomToBoundary(New Point3dCollection())
        Assert.Equal("1.5,5 5x4", view())
        ' Two corners give the box between them: (1,1) to (3,5) is centre (2,3), size 2×4.
        Zoom.ZoomToBoundary(New Point3d(1, 1, 0), New Point3d(3, 5, 0))
        Assert.Equal("2,3 2x4", view())
        Zoom.ZoomToBoundary(New Point2d(5, 5), New Point2d(6, 8))
        Assert.Equal("5.5,6.5 1x3", view())
        ' Corners may mix 3D and 2D points: (5,5) to (8,6) gives centre (6.5,5.5), size 3×1.
        Zoom.ZoomToBoundary(New Point3d(5, 5, 0), New Point2d(8, 6))
        Assert.Equal("6.5,5.5 3x1", view())
    End Sub

    <Fact>
    Public Sub Utils_RegisterAppAndVersion()
        Dim doc As Document = NewDrawing()
        ' Without a document the active one is used; registering a name already there still
        ' returns True.
        Utils.RegisterApp("RENVAVO_A")
        Assert.True(Utils.RegisterApp("RENVAVO_B", doc))
        Assert.True(Utils.RegisterApp("RENVAVO_B", doc))
        Dim regApps As RegAppTable = Open(Of RegAppTable)(doc.Database.RegAppTableId)
        Assert.True(regApps.Has("RENVAVO_A") AndAlso regApps.Has("RENVAVO_B"))
        Assert.Equal("7.4.3.1", Utils.Version)
        ' Is64 follows the bitness of the running process.
        Assert.Equal(Environment.Is64BitProcess, Utils.Is64)
        Assert.True(Utils.GetLicenseAllowed(eStagFunction.None))
    End Sub

    <Fact>
    Public Sub Utils_EnvironmentAndCommands()
        Dim doc As Document = NewDrawing()
        Dim sLog As String = Path.GetTempFileName()
        ' A command posted while ACCORE_POSTCOMMAND_LOG names a file is written to that file, as
        ' the read below shows.
        Utils.SetEnvironmentVariable("ACCORE_POSTCOMMAND_LOG", sLog)
        Utils.SetEnvironmentVariable("RenvaVoTest", "27")
        ' The variable is read back under a name in different case.
        Assert.Equal("27", Utils.GetEnvironmentVariable("RENVAVOTEST"))
        Utils.SetEnvironmentVariable("product", "AutoCAD")
        Utils.SetEnvironmentVariable("acadver", "19.1")
        ' acadver 19.1 is not accepted as a release and 23.1 is.
        Assert.False(Utils.ValidAutoCADRelease())
        Utils.SetEnvironmentVariable("acadver", "23.1")
        Assert.True(Utils.ValidAutoCADRelease())
        Assert.True(Utils.acedPostCommand("_REGEN"))
        Assert.Equal({"_REGEN"}, File.ReadAllLines(sLog))
        File.Delete(sLog)

        ' Echo is read from the host's system variable, turned off and restored.
        Application.SetSystemVariable("CMDECHO", 0)
        ' With echo at 0 the command goes first, then echo is set back to 0.
        Utils.StagSendCommand("_ZOOM _E ", True, False)
        Assert.Equal({"_ZOOM _E ", "(setvar ""CMDECHO"" 0) "}, doc.SentToExecute)
        doc.SentToExecute.Clear()
        Application.SetSystemVariable("CMDECHO", 1)
        Utils.StagSendCommand("_ZOOM _E ", True, False)
        ' With echo at 1 a cancel and echo-off come first, then the command, then echo back to 1.
        Assert.Equal({"^C^C (setvar ""CMDECHO"" 0) ", "_ZOOM _E ", "(setvar ""CMDECHO"" 1) "}, doc.SentToExecute)

        ' The async form sends through the active form's thread (the README's window manager
        ' makes a shown form active).
        doc.SentToExecute.Clear()
        Using f As New Form()
            f.Show()
            f.Activate()
            ' Waits up to 250 × 20 ms, five seconds, for the form to become the active form.
            For i As Integer = 1 To 250
                If Form.ActiveForm Is f Then Exit For
                System.Windows.Forms.Application.DoEvents()
                Threading.Thread.Sleep(20)
            Next
            ' Sent with the second argument False, so no cancel or echo-off goes first, only the
            ' command and the restore of CMDECHO 1.
            Utils.StagSendCommandAsync("_REGEN ", False, False)
        End Using
        Assert.Equal({"_REGEN ", "(setvar ""CMDECHO"" 1) "}, doc.SentToExecute)
    End Sub

    <Fact>
    Public Sub Settings_LoadAndRegistry()
        Dim db As Database = NewDrawing().Database
        ' Load fills the settings read below for the new drawing.
        Settings.Load()
        Assert.Equal("RenvaVoMenu.xml", Settings.MenuPath)
        Assert.Equal("MainMenuVariableRenvaVo", Settings.MainMenuVariable)
        Assert.Equal("RENVAVOTOOLS", Settings.ToolsMenuGroup)
        Assert.Equal("Support;Linetypes;Blocks;Hatches;DWP", Settings.SupportPath)
        Assert.Equal(Settings.MainPath & "Help", Settings.HelpPath)
        Assert.Equal(";", Settings.LastSelectedFolder)
        ' The text style comes from the current drawing's database.
        Assert.Equal(db.Textstyle, Settings.GetTextStyle())

        ' A fresh GUID means a value left in the registry by an earlier run cannot satisfy the
        ' check.
        Dim sValue As String = Guid.NewGuid().ToString()
        Assert.True(Settings.SetCurrentProfileOptionsRegistryValue("General", "RenvaVoTest", sValue, Microsoft.Win32.RegistryValueKind.String))
        Assert.Equal(sValue, Settings.GetCurrentProfileOptionsRegistryValue("General", "RenvaVoTest"))

        ' Without the factory data file Load keeps what is set: MainPath points at an empty folder.
        Dim fldMainPath As Reflection.FieldInfo = GetType(Settings).GetField("sMainPath", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
        ' MainPath is joined to file names by plain concatenation ("Help" above), so the new
        ' folder needs its trailing separator.
        fldMainPath.SetValue(Nothing, CommonUtilsTests.NewFolder() & Path.DirectorySeparatorChar)
        Try
            Settings.LastSelectedFolder = "kept"
            Settings.Load()
            Assert.Equal("kept", Settings.LastSelectedFolder)
        Finally
            ' Restored in Finally so later tests in the collection see the real main path.
            fldMainPath.SetValue(Nothing, RenvaVo.Resources.sMainPath)
        End Try
    End Sub

    <Fact>
    Public Sub INI_ReadAndWrite()
        Dim ini As New INI()
        Assert.Equal("Support", ini.SupportFiles)
        Assert.Equal("Color", ini.GetPath("General", "ColorBookPath"))
        ' A missing key gives the default passed in.
        Assert.Equal("none", ini.GetValue("General", "Missing", "none"))
        Dim sValue As String = Guid.NewGuid().ToString()
        ' The write goes to a copy so the shared settings file stays as it is.
        Dim sCopy As String = Path.Combine(CommonUtilsTests.NewFolder(), "RenvaVo.XML")
        File.Copy(Settings.MainPath & "RenvaVo.XML", sCopy)
        ' A second INI object reads the value back, so it was written to the file and not only
        ' kept in memory.
        Assert.True(New INI(sCopy).SetValue("Test", "Run", sValue))
        Assert.Equal(sValue, New INI(sCopy).GetValue("Test", "Run"))
        File.Delete(sCopy)
        ' A file that is not there gives the default.
        Assert.Equal("none", New INI("/nonexistent/RenvaVo.XML").GetValue("General", "SupportFiles", "none"))
    End Sub

    <Fact>
    Public Sub HiddenMessage_SaveAndReread()
        ' The list is copied in before HiddenMessage is first used.
        Dim sFile As String = UseHiddenMessagesFile()
        Dim msg As New HiddenMessage("insert")
        ' "insert" is in the list with title "Insert block", result 0 and choice −1.
        Assert.Equal("Insert block", msg.Title)
        Assert.Equal(0, msg.Result)
        Assert.Equal(-1, msg.Choice)
        msg.Result = -1
        msg.Save()
        Dim reread As New HiddenMessage("insert")
        Assert.Equal(-1, reread.Result)
        ' Save writes the list to its file.
        Assert.Equal("T", Xml.Linq.XElement.Load(sFile).Elements.Single(Function(el) el.Attribute("id").Value = "insert").Attribute("result").Value)
        ' "purge" is already stored with result −1.
        Assert.Equal(-1, New HiddenMessage("purge").Result)
    End Sub

    <Fact>
    Public Sub TrayWindow_ShowAndClose()
        ' Showing adds a tray item and logs its bubble's text.
        TrayWindow.Show()
        Assert.Equal("STAGbuilder: STAGbuilder update check is running in the background",
                     Autodesk.AutoCAD.Windows.TrayItemBubbleWindow.ShownLog.Last())
        ' The tray item stays while its bubble is shown, and goes when the user closes it.
        DirectCast(Assert.Single(Application.StatusBar.TrayItems), Autodesk.AutoCAD.Windows.TrayItemBubbleWindow).Close()
        Assert.Empty(Application.StatusBar.TrayItems)
    End Sub

    <Fact>
    Public Sub XLayerData_Read()
        Dim doc As Document = NewDrawing()
        ' Read takes Owner NL from the layer name and splits LayerCode on hyphens into its three
        ' parts.
        Dim idLayer As ObjectId = AddRecord(doc.Database.LayerTableId, New LayerTableRecord With {.Name = "xref|NL-21-Wall", .Description = "Wall-A"})
        Dim data As New XLayerData(doc, Open(Of LayerTableRecord)(idLayer)) With {.LayerCode = "A-21-Wall"}
        data.Read()
        Assert.Equal("NL", data.Owner)
        Assert.Equal({"A", "21", "Wall"}, data.LayerSplit)
    End Sub

    <Fact>
    Public Sub Licence_FilePathAndValidity()
        ' The end of the licence file path depends on whether the second argument is empty.
        Dim lic As New Licence("7.4.3.1", "")
        Assert.EndsWith("STAGbuilder.", lic.LicFilePath)
        Assert.EndsWith("STAGbuilderLic.", New Licence("7.4.3.1", "8").LicFilePath)
        Assert.True(lic.IsValid)
        ' IsDemo agrees with whether the login result is demo mode.
        Assert.Equal(lic.Result = eLoginResult.LoginResult_DemoMode, lic.IsDemo)
        Assert.True(lic.Allowed(eStagFunction.None))
    End Sub
#End Region

#Region "Rules and branches"
    <Fact>
    Public Sub Purge_ParsesNamesAndRunsTheGivenTimes()
        Dim db As Database = NewDrawing().Database
        AddRecord(db.LayerTableId, New LayerTableRecord With {.Name = "L1"})
        AddRecord(db.BlockTableId, New BlockTableRecord With {.Name = "B1"})
        AddRecord(db.LinetypeTableId, New LinetypeTableRecord With {.Name = "DASHED"})
        AddRecord(db.DimStyleTableId, New DimStyleTableRecord With {.Name = "DIM2"})
        ' With a count of 0 nothing is purged, so the empty block B1 stays although blocks are
        ' included.
        DrawingCleanup.Purge(DrawingCleanup.PurgeItem.All And Not DrawingCleanup.PurgeItem.Layers, 0, db)
        Assert.True(Open(Of BlockTable)(db.BlockTableId).Has("B1"))
        ' An unknown name, here the singular "Layer", throws ArgumentException.
        Assert.Throws(Of ArgumentException)(Sub() DrawingCleanup.Purge("Layer"))
        ' Names are read without regard to case; linetypes other than ByLayer, ByBlock and Continuous go,
        ' and dimension styles other than the current one.
        DrawingCleanup.Purge("layers, LINETYPES, dimstyles", db)
        ' Names are comma-separated with spaces allowed; DIM2 goes and the current style Standard
        ' stays.
        Assert.Equal({False, True}, {"DIM2", "Standard"}.Select(Function(name) Open(Of DimStyleTable)(db.DimStyleTableId).Has(name)))
        ' Only layer 0 is left, and DASHED is gone from the linetypes.
        Assert.Equal({"0"}, LayerNames(db))
        Assert.Equal({"ByBlock", "ByLayer", "Continuous"}, Open(Of LinetypeTable)(db.LinetypeTableId).Cast(Of ObjectId)() _
                     .Select(Function(id) Open(Of LinetypeTableRecord)(id).Name).OrderBy(Function(s) s, StringComparer.Ordinal))
        ' Blocks were not named, so B1 survives this run.
        Assert.True(Open(Of BlockTable)(db.BlockTableId).Has("B1"))
    End Sub

    <Fact>
    Public Sub Kwadrant1_4_IncludesBothVerticals()
        ' Both verticals count; a millionth past π/2 does not, nor does π.
        Assert.True(Functions.Kwadrant1_4(Math.PI / 2))
        Assert.True(Functions.Kwadrant1_4(-Math.PI / 2))
        Assert.False(Functions.Kwadrant1_4(Math.PI / 2 + 0.000001))
        Assert.False(Functions.Kwadrant1_4(Math.PI))
        ' A point straight below the base counts, matching −π/2.
        Assert.True(Functions.Kwadrant1_4(Point3d.Origin, New Point3d(0, -3, 0)))
    End Sub

    <Fact>
    Public Sub DictionaryData_SaveReplacesTheSavedSet()
        Dim db As Database = NewDrawing().Database
        ' Two saves under the same name: first a and b, then only c.
        For Each keys As String() In {New String() {"a", "b"}, New String() {"c"}}
            Dim data As New DictionaryData("CMD")
            For Each key As String In keys
                data.Add(key, key.ToUpper())
            Next
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                data.SaveToDatabase(db)
                tr.Commit()
            End Using
        Next
        Dim loaded As New DictionaryData("CMD")
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            loaded.LoadFromDatabase(db)
        End Using
        ' The second save replaced the first set instead of adding to it; Item(0) reads the first
        ' value by position.
        Assert.Equal("c", Assert.Single(loaded.Items).Key)
        Assert.Equal("C", loaded.Item(0))
    End Sub

    <Fact>
    Public Sub HiddenMessage_UnknownIdStartsANewEntry()
        UseHiddenMessagesFile()
        ' An id not in the list starts with result 0; the title and choice set here are written by
        ' Save and read back on the next load.
        Dim msg As New HiddenMessage("first-run") With {.Title = "First run", .Choice = -1}
        Assert.Equal(0, msg.Result)
        msg.Save()
        Dim reread As New HiddenMessage("first-run")
        Assert.Equal("First run", reread.Title)
        Assert.Equal(-1, reread.Choice)
    End Sub
#End Region

    ''' <summary>Puts the test list where HiddenMessage reads it, before its type is first used, and returns its path.</summary>
    Private Shared Function UseHiddenMessagesFile() As String
        ' Copied with overwrite into the shared application data folder, so every test starts from
        ' the same list; CreateDirectory does nothing when the folder exists.
        Dim sDirectory As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "RenvaVo")
        Directory.CreateDirectory(sDirectory)
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "HiddenMessages.XML"), Path.Combine(sDirectory, "HiddenMessages.XML"), True)
        Return Path.Combine(sDirectory, "HiddenMessages.XML")
    End Function
End Class
