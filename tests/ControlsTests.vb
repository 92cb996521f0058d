Imports System.Reflection
Imports System.Windows.Forms.Design
Imports RenvaVo.Components.Controls
Imports RenvaVo.Resources
Imports AcadColor = Autodesk.AutoCAD.Colors.Color
Imports ColorMethod = Autodesk.AutoCAD.Colors.ColorMethod

' The controls on shown forms under Xvfb: each is filled, drawn through its own owner-draw
' handlers and made to raise its events.
Public Class ControlsTests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets its own instance of this class and so its own form, sized to hold the
    ''' controls the tests place with Top and Left offsets; Dispose releases it together with every
    ''' control added through Shown.
    ''' </summary>
    Private ReadOnly form As New Form With {.Width = 600, .Height = 400}

    ''' <summary>
    ''' Adds the control to the form, shows the form and pumps the message queue once. The handle
    ''' then exists and load-time handlers have run before the test reads or sets anything. The same
    ''' control comes back typed, so a test can create and show it in one expression.
    ''' </summary>
    Private Function Shown(Of T As Control)(ByVal control As T) As T
        form.Controls.Add(control)
        form.Show()
        Application.DoEvents()
        Return control
    End Function

    ''' <summary>
    ''' Disposing the form also disposes every child control the test added, so no control outlives
    ''' its test.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        form.Dispose()
    End Sub

    ' Raises a list's own DrawItem event for one row drawn into a white bitmap.
    Private Shared Function DrawRow(ByVal list As Control, ByVal index As Integer, ByVal width As Integer, ByVal height As Integer,
                                    Optional ByVal state As DrawItemState = DrawItemState.None) As Bitmap
        ' The white clear gives a known colour to every pixel the handler leaves alone, which
        ' several asserts count on.
        Dim bmp As New Bitmap(width, height)
        Using g As Graphics = Graphics.FromImage(bmp)
            g.Clear(Color.White)
            ' The list's own Font is passed so any text the handler draws uses the font the
            ' control would use.
            Dim e As New DrawItemEventArgs(g, list.Font, New Rectangle(0, 0, width, height), index, state)
            ' The protected OnDrawItem is looked up on the runtime type, so the control's own
            ' override runs and its DrawItem handlers see these arguments as if the system had
            ' asked for the row.
            list.GetType().GetMethod("OnDrawItem", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(list, {e})
        End Using
        Return bmp
    End Function

    ' Raises a list's own MeasureItem event for one row and gives the height it sets.
    Private Shared Function MeasureRow(ByVal list As Control, ByVal index As Integer) As Integer
        ' The 1×1 bitmap only supplies a Graphics for the arguments; the starting height of 1
        ' means any larger result was set by the list's handler.
        Using bmp As New Bitmap(1, 1), g As Graphics = Graphics.FromImage(bmp)
            Dim e As New MeasureItemEventArgs(g, index, 1)
            list.GetType().GetMethod("OnMeasureItem", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(list, {e})
            Return e.ItemHeight
        End Using
    End Function

    ''' <summary>
    ''' Calls a protected On… method with empty arguments, for events such as mouse entry or a
    ''' committed selection that otherwise only real input would raise.
    ''' </summary>
    Private Shared Sub RaiseOn(ByVal control As Control, ByVal method As String)
        control.GetType().GetMethod(method, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(control, {EventArgs.Empty})
    End Sub

    ''' <summary>
    ''' Compares by ToArgb because Color equality also compares names, so Color.Black would never
    ''' equal an unnamed black pixel read back from the bitmap; the image must be a Bitmap or the
    ''' cast throws.
    ''' </summary>
    Private Shared Function CountPixels(ByVal image As Image, ByVal wanted As Color) As Integer
        Dim bmp As Bitmap = CType(image, Bitmap)
        Dim count As Integer = 0
        For x As Integer = 0 To bmp.Width - 1
            For y As Integer = 0 To bmp.Height - 1
                If bmp.GetPixel(x, y).ToArgb() = wanted.ToArgb() Then count += 1
            Next
        Next
        Return count
    End Function

    ''' <summary>
    ''' Counts CloseDropDown calls in Closed so tests can check that a pick closes the drop-down;
    ''' DropDownControl does nothing and ShowDialog always returns None.
    ''' </summary>
    Private Class EditorService
        Implements IWindowsFormsEditorService
        Public Closed As Integer

        Public Sub CloseDropDown() Implements IWindowsFormsEditorService.CloseDropDown
            Closed += 1
        End Sub

        Public Sub DropDownControl(ByVal control As Control) Implements IWindowsFormsEditorService.DropDownControl
        End Sub

        Public Function ShowDialog(ByVal dialog As Form) As DialogResult Implements IWindowsFormsEditorService.ShowDialog
            Return DialogResult.None
        End Function
    End Class

    <Fact>
    Public Sub ColorCombo_DrawsAciColoursAndSelectsByNumber()
        Dim combo As ColorCombo = Shown(New ColorCombo())
        ' Twelve rows whose text is their own number, 0 to 11.
        combo.Lines.Items.AddRange(Enumerable.Range(0, 12).Select(Function(n) CObj(CStr(n))).ToArray())

        ' Row 3 measures 22 pixels, the height the rows below are drawn at.
        Assert.Equal(22, MeasureRow(combo.Lines, 3))
        ' Rows 0, 8 and 11 fill with fixed colours, black, dark grey and light grey, checked at
        ' (50,2) inside the row's fill.
        Assert.Equal(Color.Black.ToArgb(), DrawRow(combo.Lines, 0, 60, 22).GetPixel(50, 2).ToArgb())
        Assert.Equal(Color.DarkGray.ToArgb(), DrawRow(combo.Lines, 8, 60, 22).GetPixel(50, 2).ToArgb())
        Assert.Equal(Color.LightGray.ToArgb(), DrawRow(combo.Lines, 11, 60, 22).GetPixel(50, 2).ToArgb())
        ' Other rows fill with the surface's nearest colour to ACI n (none under Mono, whose
        ' GetNearestColor gives transparent black) and show their number.
        Dim row As Bitmap = DrawRow(combo.Lines, 1, 60, 22)
        ' At least 60 pixels must share the colour at (50,2), and the upper bound of 60×22−1 needs
        ' at least one pixel in another colour, the drawn number.
        Assert.InRange(CountPixels(row, row.GetPixel(50, 2)), 60, 60 * 22 - 1)

        ' Setting the combo's SelectedIndex passes the index on to its inner list, and reading it
        ' gives it back.
        combo.SelectedIndex = 5
        Assert.Equal(5, combo.Lines.SelectedIndex)
        Assert.Equal(5, combo.SelectedIndex)
        ' An index past the twelve rows is not passed through unchanged: 300 lands on row 7.
        combo.SelectedIndex = 300
        Assert.Equal(7, combo.Lines.SelectedIndex)
    End Sub

    <Fact>
    Public Sub ColorListBox_InColorEditor_KeepsPreviousColourAndClosesOnPick()
        Dim editor As ColorEditor = Shown(New ColorEditor())
        Dim service As New EditorService()
        ' With a service set, each pick in the list closes the drop-down through it, which Closed
        ' counts below.
        editor.EditorService = service
        Dim list As ColorListBox = editor.ColorListbox
        Dim changes As Integer = 0
        ' Counts SelectionChanged events; the two selections below give two.
        AddHandler list.SelectionChanged, Sub(sender, e) changes += 1
        list.Lines.Items.Add(New ColorMember("red", 1))
        list.Lines.Items.Add(New ColorMember("blue", 5))

        ' Rows are one and a half font heights, rounded down by the integer division: a font
        ' height of 13 gives 19.
        Assert.Equal((3 * list.Lines.Font.Height) \ 2, MeasureRow(list.Lines, 0))
        Dim row As Bitmap = DrawRow(list.Lines, 1, 40, 20)
        ' The middle of row 1 is filled with its colour, ACI 5 blue, while the pixel at the left
        ' edge stays white, so the swatch is inset from the row's edge.
        Assert.Equal(Color.Blue.ToArgb(), row.GetPixel(20, 10).ToArgb())
        Assert.Equal(Color.White.ToArgb(), row.GetPixel(0, 10).ToArgb())

        ' Entering the list with nothing selected leaves PreviousColor at -800.
        RaiseOn(list.Lines, "OnMouseEnter")
        Assert.Equal(-800, list.PreviousColor)
        list.Lines.SelectedIndex = 0
        ' This entry happens with row 0 ("red", ACI 1) selected, so it records 1, and selecting
        ' row 1 afterwards does not change it; each of the two selections raised SelectionChanged
        ' and closed the drop-down once.
        RaiseOn(list.Lines, "OnMouseEnter")
        list.Lines.SelectedIndex = 1
        Assert.Equal(1, list.PreviousColor)
        Assert.Equal(2, changes)
        Assert.Equal(2, service.Closed)
    End Sub

    <Fact>
    Public Sub ColorUtils_GivesAciColoursIndexesAndNames()
        ' ACI 3 converts to Lime (0,255,0), not to Color.Green.
        Dim aciGreen As AcadColor = AcadColor.FromColorIndex(ColorMethod.ByAci, 3)
        Assert.Equal(Color.Lime.ToArgb(), ColorUtils.Color(aciGreen).ToArgb())
        ' The same conversion accepts an AutoCAD colour, a Short or an Integer index.
        Assert.Equal(Color.Yellow.ToArgb(), ColorUtils.Color(CShort(2)).ToArgb())
        Assert.Equal(Color.Blue.ToArgb(), RenvaVo.Colors.AcadColorFromIndex(5).ToArgb())
        ' Index 255 is white; 0 and 256 lie outside 1 to 255 and give Color.Empty, as do DBNull
        ' and a string, even one holding a valid number.
        Assert.Equal(Color.White.ToArgb(), ColorUtils.Color(255).ToArgb())
        Assert.True(ColorUtils.Color(0).IsEmpty)
        Assert.True(ColorUtils.Color(256).IsEmpty)
        Assert.True(ColorUtils.Color(DBNull.Value).IsEmpty)
        Assert.True(ColorUtils.Color("1").IsEmpty)

        ' ColorIndex gives the ACI of an AutoCAD colour, passes a plain number through and gives 0
        ' for DBNull.
        Assert.Equal(3S, ColorUtils.ColorIndex(aciGreen))
        Assert.Equal(42S, ColorUtils.ColorIndex(42))
        Assert.Equal(0S, ColorUtils.ColorIndex(DBNull.Value))
        ' Only some indexes have names, such as 3 and 7; any other gives its number as text.
        Assert.Equal("green", ColorUtils.ColorName(3))
        Assert.Equal("white", ColorUtils.ColorName(7))
        Assert.Equal("8", ColorUtils.ColorName(8))
    End Sub

    <Fact>
    Public Sub LineWeightListBox_InLineWeightEditor_ReportsIndexAndWeight()
        Dim service As New EditorService()
        ' The service is set in the initializer, before the editor is shown.
        Dim editor As LineWeightEditor = Shown(New LineWeightEditor() With {.EditorService = service})
        Dim list As LineWeightListBox = editor.LineWeightListbox
        Dim raised As New List(Of Long())
        ' The handler receives the row's index and weight as Long values, kept in order so Last is
        ' the newest event.
        AddHandler list.SelectionChanged, Sub(nIndex, nWeight) raised.Add({nIndex, nWeight})
        list.Lines.DisplayMember = "Text"
        list.Lines.ValueMember = "Index"
        ' Bound through DataSource, so each row shows its Text and has its Index as value.
        list.Lines.DataSource = New List(Of LineWeightMember) From {New LineWeightMember("0.00 mm", 0), New LineWeightMember("0.25 mm", 7), New LineWeightMember("2.11 mm", 23)}
        ' Lets the binding settle; binding may already select a row and close the drop-down, so
        ' the close count is only taken after this.
        Application.DoEvents()

        Dim closed As Integer = service.Closed
        list.Lines.SelectedIndex = 1
        ' Row 1 reports its Index 7 and weight 25, the "0.25 mm" of its text in hundredths of a
        ' millimetre; row 2 reports 23 and 211 for "2.11 mm".
        Assert.Equal({7L, 25L}, raised.Last())
        list.Lines.SelectedIndex = 2
        Assert.Equal({23L, 211L}, raised.Last())
        ' Each of the two selections closed the drop-down once.
        Assert.Equal(closed + 2, service.Closed)

        ' Heavier weights get taller rows and thicker lines.
        Assert.Equal(121, MeasureRow(list.Lines, 0))
        ' Row 0, the 0.00 mm weight, measures 121, and the 0.25 mm row measures more.
        Assert.True(MeasureRow(list.Lines, 1) > 121)
        Dim thin As Bitmap = DrawRow(list.Lines, 0, 110, 30)
        Dim thick As Bitmap = DrawRow(list.Lines, 1, 110, 30)
        ' Lines are drawn in the list's ForeColor, so counting that colour measures how thick the
        ' line is.
        Dim black As Color = list.Lines.ForeColor
        Assert.True(CountPixels(thick, black) > CountPixels(thin, black))
        ' Even the 0.00 mm row draws a visible line.
        Assert.True(CountPixels(thin, black) > 0)
    End Sub

    <Fact>
    Public Sub LineTypeListBox_InLineTypeEditor_DrawsMemberBitmaps()
        ' A 10×4 all-red PNG in the temp folder serves as the first member's bitmap.
        Dim picture As String = Path.Combine(Path.GetTempPath(), "controls-linetype.png")
        Using source As New Bitmap(10, 4), g As Graphics = Graphics.FromImage(source)
            g.Clear(Color.Red)
            source.Save(picture, Imaging.ImageFormat.Png)
        End Using
        ' Bibliotheek.sniplijst is shared state the list box works from, so it is cleared first
        ' and its indexes line up with the rows added below.
        Bibliotheek.sniplijst.Clear()
        Bibliotheek.sniplijst.Add(New LineTypeMember(picture, 100, 16))
        ' The second member's file does not exist, so its row gets a blank bitmap.
        Bibliotheek.sniplijst.Add(New LineTypeMember("rel\7", 100, 20))
        Bibliotheek.sniplijst.Add(New LineTypeMember("abs", 100, 18))
        ' With lijnen at 1, rows 0 and 1 are drawn and row 2 is left as it was, as the asserts
        ' below show.
        Bibliotheek.lijnen = 1
        Dim editor As LineTypeEditor = Shown(New LineTypeEditor())
        Dim list As LineTypeListBox = editor.LineTypeListbox
        Dim changes As Integer = 0
        AddHandler list.SelectionChanged, Sub(sender, e) changes += 1
        list.Lines.Items.AddRange({"picture", "relative 7", "absolute"})
        Application.DoEvents()

        ' Each row's height is the third value given to its member: 16, 20 and 18.
        Assert.Equal({16, 20, 18}, {MeasureRow(list.Lines, 0), MeasureRow(list.Lines, 1), MeasureRow(list.Lines, 2)})
        Dim row As Bitmap = DrawRow(list.Lines, 0, 120, 16)
        ' The red picture covers the middle of the row.
        Assert.Equal(Color.Red.ToArgb(), row.GetPixel(50, 8).ToArgb())
        ' Rows get the background of their DrawItem arguments, selected ones AliceBlue.
        Dim back As Color = New DrawItemEventArgs(Nothing, Nothing, Rectangle.Empty, 0, DrawItemState.None).BackColor
        ' The unselected background is read from a DrawItemEventArgs built with state None rather
        ' than written as a fixed colour; the pixel at (100,15) lies outside the picture and shows
        ' it.
        Assert.Equal(back.ToArgb(), row.GetPixel(100, 15).ToArgb())
        ' The blank bitmap of a missing file shows the background; rows past lijnen leave the row as it was.
        Assert.Equal(120 * 16, CountPixels(DrawRow(list.Lines, 1, 120, 16), back))
        ' Row 2 is past lijnen, so even when selected it keeps the white the bitmap was cleared
        ' to.
        Assert.Equal(120 * 16, CountPixels(DrawRow(list.Lines, 2, 120, 16, DrawItemState.Selected), Color.White))
        Assert.Equal(Color.AliceBlue.ToArgb(), DrawRow(list.Lines, 0, 120, 16, DrawItemState.Selected).GetPixel(100, 15).ToArgb())

        ' Selecting a row raises SelectionChanged once, and the row index also indexes sniplijst,
        ' whose second member describes itself as "Lijn  - 07".
        list.Lines.SelectedIndex = 1
        Assert.Equal(1, changes)
        Assert.Equal("Lijn  - 07", Bibliotheek.sniplijst(list.Lines.SelectedIndex).Omschrijving)
    End Sub

    <Fact>
    Public Sub HatchPatternPreview_DrawsThePatternFileLinesAndDashes()
        ' controls.pat is read from the data folder next to the test assembly.
        Dim file As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "controls.pat")
        Dim definitions = RenvaVo.Components.HatchLst.LoadLstFile(file).Definitions
        ' Definitions keep the order of the file and their names as written there.
        Assert.Equal({"LINES45", "DASHED", "GRID"}, definitions.Select(Function(d) d.sName))
        Dim dashed As HatchDefinition = definitions.ElementAt(1)
        Assert.Equal("Dashed horizontal lines", dashed.sDescription)
        Dim element As PatternElement = dashed.Patterns.Single()
        ' DASHED has one line family at angle 0 through the origin, each line offset 0.125 along
        ' and 0.25 across from the one before.
        Assert.Equal({0, 0, 0, 0.125, 0.25}, {element.dAngle, element.dOrigin_X, element.dOrigin_Y, element.dDelta_X, element.dDelta_Y})
        ' As in AutoCAD pattern files, a positive length is drawn and a negative one is a gap:
        ' 0.25 drawn, then 0.125 skipped.
        Assert.Equal({0.25, -0.125}, element.Dashes.Cast(Of Double)())
        ' GRID has two line families.
        Assert.Equal(2, definitions.Last().Patterns.Count)

        Dim preview As HatchPatternPreview = Shown(New HatchPatternPreview())
        ' The same Bitmap object is read after each change below, so the preview redraws into that
        ' bitmap rather than replacing it.
        Dim image As Bitmap = CType(CType(preview.Controls(0), PictureBox).Image, Bitmap)
        ' With a hatch name but no path nothing is drawn.
        preview.sHatch = "dashed"
        Assert.Equal(0, CountPixels(image, Color.Black))
        ' Setting the path draws the hatch named earlier; "dashed" matches DASHED, so names are
        ' compared without regard to case.
        preview.sPath = file
        ' Lines 10 pixels apart from the bottom edge, dashes of 10 pixels and gaps of 5, each line
        ' shifted 5 pixels (delta-x .125) from the one below.
        Dim y As Integer = image.Height - 10
        Assert.Equal({False, True, False, True}, {2, 10, 17, 25}.Select(Function(x) image.GetPixel(x, y).ToArgb() = Color.Black.ToArgb()))
        Assert.Equal({True, False, True, False}, {2, 7, 15, 22}.Select(Function(x) image.GetPixel(x, y - 10).ToArgb() = Color.Black.ToArgb()))
        ' Halfway between two lines the picture stays white.
        Assert.Equal(Color.White.ToArgb(), image.GetPixel(5, y - 5).ToArgb())

        preview.sHatch = "LINES45"
        ' A 45-degree line passes through the point as far from the left edge as from the bottom
        ' edge, checked here at half the width.
        Assert.Equal(Color.Black.ToArgb(), image.GetPixel(image.Width \ 2, image.Height - image.Width \ 2).ToArgb())
        ' An unknown hatch name clears the picture.
        preview.sHatch = "NONE"
        Assert.Equal(0, CountPixels(image, Color.Black))

        ' Set before it is shown, as a host's constructor does: drawn once it loads.
        Dim early As HatchPatternPreview = Shown(New HatchPatternPreview() With {.Top = 260, .sPath = file, .sHatch = "DASHED"})
        ' Top 260 keeps this preview clear of the first one on the form.
        Assert.NotEqual(0, CountPixels(CType(early.Controls(0), PictureBox).Image, Color.Black))

        ' Setting the path to empty after a hatch name leaves the picture without any black.
        Dim empty As HatchPatternPreview = Shown(New HatchPatternPreview() With {.Left = 300})
        empty.sHatch = "DASHED"
        empty.sPath = ""
        Assert.Equal(0, CountPixels(CType(empty.Controls(0), PictureBox).Image, Color.Black))
    End Sub
    <Fact>
    Public Sub ComboControls_ShowTheirItemsAndRaiseTheirEvents()
        Dim blocks As BlockList = Shown(New BlockList())
        Dim arrows As DimArrowheads = Shown(New DimArrowheads() With {.Top = 30})
        Dim scales As ScaleListBox = Shown(New ScaleListBox() With {.Top = 70})
        Dim sizes As TextSize = Shown(New TextSize() With {.Top = 100})
        Dim styles As TextStyle = Shown(New TextStyle() With {.Top = 130})
        Dim fonts As TextFont = Shown(New TextFont() With {.Top = 160})
        Dim units As UnitListBox = Shown(New UnitListBox() With {.Top = 190})
        ' FontList is Friend: made the way its assembly would make it.
        Dim fontList As Control = Shown(CType(Activator.CreateInstance(GetType(BlockList).Assembly.GetType("RenvaVo.Components.Controls.FontList"), True), Control))
        ' Each of these controls wraps a ComboBox as its first child, which the tests fill and
        ' select directly.
        Dim combo = Function(c As Control) CType(c.Controls(0), ComboBox)
        ' Every handler below appends to this one list, so its order and its count of six at the
        ' end show which change raised which event.
        Dim raised As New List(Of Object)
        AddHandler blocks.SelectedBlockName, Sub(name) raised.Add(name)
        AddHandler arrows.SelectedIndexChanged, Sub(value) raised.Add(value)
        AddHandler scales.SelectedIndexChanged, Sub() raised.Add("scale")
        AddHandler sizes.SelectedIndexChanged, Sub(sender, e) raised.Add(sender)
        AddHandler styles.SelectedTextStyle, Sub(sender) raised.Add(sender)

        ' Only the user's pick (SelectionChangeCommitted) reports a block.
        combo(blocks).Items.AddRange({"DOOR", "WINDOW"})
        ' Selecting in code raises nothing here; raising OnSelectionChangeCommitted then reports
        ' the selected item's text.
        combo(blocks).SelectedIndex = 1
        Assert.Empty(raised)
        RaiseOn(combo(blocks), "OnSelectionChangeCommitted")
        Assert.Equal({"WINDOW"}, raised)

        ' The arrowhead combo reports a name for the selected row, row 1 ("3") reporting "_DOT",
        ' and DimArrow returns the same name.
        combo(arrows).Items.AddRange({"0", "3", "5"})
        combo(arrows).SelectedIndex = 1
        Assert.Equal("_DOT", raised.Last())
        Assert.Equal("_DOT", arrows.DimArrow)
        ' An empty DimArrow selects row 0 and reports an empty name, the third event in the list.
        arrows.DimArrow = ""
        Assert.Equal({0, ""}, {combo(arrows).SelectedIndex, raised.Last()})
        ' Rows are 24 pixels high; drawing row 1 into a 250-pixel row puts black at both x 10 and
        ' x 95.
        Assert.Equal(24, MeasureRow(combo(arrows), 1))
        Dim row As Bitmap = DrawRow(combo(arrows), 1, 250, 24)
        Assert.Equal(Color.Black.ToArgb(), row.GetPixel(10, 10).ToArgb())
        Assert.Equal(Color.Black.ToArgb(), row.GetPixel(95, 10).ToArgb())

        combo(scales).Items.AddRange({"1:50", "1:100"})
        ' Setting UnitScale selects the matching item and raises the parameterless event.
        scales.UnitScale = "1:100"
        Assert.Equal({"scale", "1:100"}, {raised.Last(), combo(scales).SelectedItem})

        ' aq is 0 before any value is set; setting it raises with the inner combo as sender.
        Assert.Equal(0.0, sizes.aq)
        sizes.aq = 25
        Assert.Equal({combo(sizes), 25.0}, {raised.Last(), sizes.aq})

        combo(styles).Items.AddRange({"Standard", "Notes"})
        combo(styles).SelectedIndex = 1
        ' SelectedTextStyle passes the inner combo; six events by now: the block, two arrowheads,
        ' the scale, the size and the style.
        Assert.Same(combo(styles), raised.Last())
        Assert.Equal(6, raised.Count)

        ' Set and read before anything is selected.
        fonts.FontName = "Courier"
        ' Unit reads as empty while nothing is selected.
        Assert.Equal({"Courier", ""}, {fonts.FontName, units.Unit})
        ' Courier must already be row 0, added by setting FontName, or selecting index 1 after
        ' adding only Arial would throw.
        combo(fonts).Items.Add("Arial")
        combo(fonts).SelectedIndex = 1
        Assert.Equal("Arial", fonts.FontName)
        combo(units).Items.AddRange({"mm", "m"})
        combo(units).SelectedIndex = 1
        Assert.Equal("m", units.Unit)
        ' FontList holds no items of its own, so the two added are all it has.
        combo(fontList).Items.AddRange({"Arial", "Courier"})
        Assert.Equal(2, combo(fontList).Items.Count)
    End Sub

    <Fact>
    Public Sub StagComboAndListbox_RaiseWithThemselves()
        Dim combo As StagCombo = Shown(New StagCombo())
        Dim list As StagListbox = Shown(New StagListbox() With {.Top = 40})
        Dim raised As New List(Of Object)
        ' Both handlers receive the control itself, which is what raised records.
        AddHandler combo.SelectedIndexChanged, Sub(c) raised.Add(c)
        AddHandler list.SelectedIndexChanged, Sub(l) raised.Add(l)
        ' Builds message &H111 with the given wParam and hands it straight to the control's
        ' protected WndProc, bypassing the message queue.
        Dim command = Sub(control As Control, wParam As Integer)
                          Dim args() As Object = {Message.Create(control.Handle, &H111, New IntPtr(wParam), IntPtr.Zero)}
                          control.GetType().GetMethod("WndProc", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(control, args)
                      End Sub

        combo.Items.Add("A")
        combo.Items.Add("B")
        ' Setting Text to an existing item selects it and raises the event once.
        combo.Text = "B"
        Assert.Equal("B", combo.Text)
        Assert.Equal({combo}, raised)
        ' A wParam of 2 raises nothing; a wParam of 1 raises again.
        command(combo, 2)
        Assert.Equal({combo}, raised)
        command(combo, 1)
        Assert.Equal({combo, combo}, raised)

        list.Items.Add("x")
        list.Items.Add("y")
        ' Selecting in code raises once and sets Text; the message with wParam 1 then raises a
        ' second time.
        list.SelectedIndex = 1
        Assert.Equal("y", list.Text)
        command(list, 1)
        Assert.Equal(New Object() {combo, combo, list, list}, raised)
    End Sub

    <Fact>
    Public Sub OpenFolderAndXDataTree_ShowTheirContents()
        Dim folder As OpenFolder = Shown(New OpenFolder())
        ' Text is passed on to the inner TextBox and read back from it.
        folder.Text = Path.GetTempPath()
        Assert.Equal(Path.GetTempPath(), folder.Controls.OfType(Of TextBox)().Single().Text)
        Assert.Equal(Path.GetTempPath(), folder.Text)

        Dim tree As XDataTree = Shown(New XDataTree() With {.Top = 40})
        ' The TreeView is the first child of XDataTree.
        Dim view As TreeView = CType(tree.Controls(0), TreeView)
        view.Nodes.Add("RENVAVO").Nodes.Add("1000: wall")
        view.Nodes.Add("ACAD")
        view.Nodes(0).Checked = True
        ' XData is keyed by application name; adding to it and pumping messages leaves the check
        ' marks as they were set on the nodes.
        tree.XData.Add("RENVAVO", "1000: wall")
        Application.DoEvents()
        Assert.Equal({True, False}, {view.Nodes(0).Checked, view.Nodes(1).Checked})
        Assert.Equal("1000: wall", tree.XData("RENVAVO"))
    End Sub

    <Fact>
    Public Sub SetColorThemeColors_DarkThenLightOverNestedControls()
        Dim panel As New Panel()
        Dim group As New GroupBox()
        Dim button As New Button()
        ' The label inside the button has its own colours, recorded before any theme is applied.
        Dim inButton As New Label() With {.BackColor = Color.Red, .ForeColor = Color.Yellow}
        Dim text As New TextBox()
        button.Controls.Add(inButton)
        group.Controls.AddRange({text, button})
        panel.Controls.Add(group)
        ' Only the panel is added to the form; the other controls are reached through it.
        Dim root As Control = Shown(panel)
        Dim colours = Function(c As Control) {c.BackColor.ToArgb(), c.ForeColor.ToArgb()}
        Dim untouched = colours(inButton)

        ' Theme 1 gives every visited control, nested ones included, a dark grey background and
        ' light grey text.
        RenvaVo.Components.PelneNo.Display.SetColorThemeColors(root, 1)
        Dim dark() As Integer = {Color.FromArgb(55, 55, 55).ToArgb(), Color.FromArgb(220, 220, 220).ToArgb()}
        For Each c As Control In {panel, group, text, button}
            Assert.Equal(dark, colours(c))
        Next
        ' Children of a button are never visited, and an unknown theme changes nothing.
        Assert.Equal(untouched, colours(inButton))
        ' The unknown theme 2 leaves the dark colours in place.
        RenvaVo.Components.PelneNo.Display.SetColorThemeColors(root, 2)
        Assert.Equal(dark, colours(text))

        ' Theme 0 restores the default control colours on every visited control.
        RenvaVo.Components.PelneNo.Display.SetColorThemeColors(root, 0)
        For Each c As Control In {panel, group, text, button}
            Assert.Equal({Control.DefaultBackColor.ToArgb(), Control.DefaultForeColor.ToArgb()}, colours(c))
        Next
    End Sub
End Class
