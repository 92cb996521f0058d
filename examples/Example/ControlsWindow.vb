Imports RenvaVo.Components.Controls
Imports RenvaVo.Resources

' The --controls part of the example: one window with the library's controls, each filled with a
' few items; every event they raise is printed. A number after --controls closes the window after
' that many seconds (for a run under xvfb-run).
Module ControlsWindow

    ''' <summary>
    ''' Expects args(0) to be "--controls", as Program.Main passes it on; args(1), if given, is the
    ''' number of seconds before the window closes itself.
    ''' </summary>
    Sub Run(args As String())
        Dim form As New Form With {.Text = "RenvaVo.Components controls", .Width = 760, .Height = 600}
        ' The flow panel fills the form and lays out the controls left to right, in the order of
        ' the AddRange below, wrapping at the window's width.
        Dim flow As New FlowLayoutPanel With {.Dock = DockStyle.Fill}
        form.Controls.Add(flow)

        Dim colorCombo As New ColorCombo()
        colorCombo.Lines.Items.AddRange({"0", "1", "2", "3", "4", "5", "6", "7", "8"})
        AddHandler colorCombo.Lines.SelectedIndexChanged, Sub() Console.WriteLine("ColorCombo: colour " & colorCombo.SelectedIndex)

        Dim colorList As New ColorListBox()
        colorList.Lines.Items.AddRange({New ColorMember("red", 1), New ColorMember("yellow", 2), New ColorMember("blue", 5)})
        AddHandler colorList.SelectionChanged, Sub() Console.WriteLine("ColorListBox: previous colour " & colorList.PreviousColor)

        Dim weightList As New LineWeightListBox()
        weightList.Lines.DisplayMember = "Text"
        weightList.Lines.ValueMember = "Index"
        ' DisplayMember and ValueMember name properties of LineWeightMember, and binding throws if
        ' the bound type lacks either name. The row "0.25 mm" shows that text and carries Index 7
        ' as its value.
        weightList.Lines.DataSource = New List(Of LineWeightMember) From {New LineWeightMember("0.00 mm", 0), New LineWeightMember("0.25 mm", 7), New LineWeightMember("0.50 mm", 12)}
        AddHandler weightList.SelectionChanged, Sub(nIndex, nWeight) Console.WriteLine("LineWeightListBox: index " & nIndex & ", weight " & nWeight)

        ' LineTypeListBox draws from the shared state in Bibliotheek. sniplijst is cleared first
        ' so its members line up one to one, in order, with typeList's two rows, and lijnen = 1
        ' marks row 1 as the last drawn, so both rows get a preview.
        Bibliotheek.sniplijst.Clear()
        Bibliotheek.sniplijst.AddRange({New LineTypeMember("rel\1", 120, 16), New LineTypeMember("rel\2", 120, 16)})
        Bibliotheek.lijnen = 1
        Dim typeList As New LineTypeListBox()
        typeList.Lines.Items.AddRange({"Lijn - 01", "Lijn - 02"})
        ' The handler looks up sniplijst by the list's SelectedIndex, so each selectable row needs
        ' a member at the same position; picking row 1 prints from the member built with "rel\2".
        AddHandler typeList.SelectionChanged, Sub() Console.WriteLine("LineTypeListBox: " & Bibliotheek.sniplijst(typeList.Lines.SelectedIndex).Omschrijving)

        Dim hatch As New HatchPatternPreview() With {.sHatch = "BRICK", .sPath = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "example.pat")}

        Dim folder As New OpenFolder() With {.Text = IO.Path.GetTempPath()}
        AddHandler folder.SelectedFolder, Sub(sFolder) Console.WriteLine("OpenFolder: " & sFolder)

        Dim scales As New ScaleListBox()
        ' The items go into ScaleListBox's first child control, cast to ComboBox, and the cast
        ' throws if that child is anything else; TextSize below is filled the same way.
        CType(scales.Controls(0), ComboBox).Items.AddRange({"1:1", "1:50", "1:100"})
        AddHandler scales.SelectedIndexChanged, Sub() Console.WriteLine("ScaleListBox: " & scales.UnitScale)

        Dim sizes As New TextSize()
        CType(sizes.Controls(0), ComboBox).Items.AddRange({"1.8", "2.5", "3.5"})
        AddHandler sizes.SelectedIndexChanged, Sub() Console.WriteLine("TextSize: " & sizes.aq)

        Dim stagCombo As New StagCombo()
        stagCombo.Items.Add("A")
        stagCombo.Items.Add("B")
        AddHandler stagCombo.SelectedIndexChanged, Sub(cbo) Console.WriteLine("StagCombo: " & cbo.Text)

        Dim stagList As New StagListbox()
        stagList.Items.Add("x")
        stagList.Items.Add("y")
        AddHandler stagList.SelectedIndexChanged, Sub(lst) Console.WriteLine("StagListbox: " & lst.Text)

        flow.Controls.AddRange({colorCombo, colorList, weightList, typeList, hatch, folder, scales, sizes, stagCombo, stagList})

        ' A first pick in each list, so that its event is seen at once.
        AddHandler form.Shown, Sub()
                                   colorCombo.SelectedIndex = 5
                                   colorList.Lines.SelectedIndex = 1
                                   weightList.Lines.SelectedIndex = 1
                                   typeList.Lines.SelectedIndex = 1
                                   scales.UnitScale = "1:50"
                                   sizes.aq = 2.5
                                   stagCombo.Text = "B"
                                   stagList.SelectedIndex = 1
                               End Sub
        ' Only a given args(1) is read: "10" sets an Interval of 10 * 1000 = 10000 ms. With Tick
        ' and Enabled, this is the Windows Forms timer, so Tick runs on the window's thread.
        If args.Length > 1 Then
            Dim timer As New Timer With {.Interval = CInt(args(1)) * 1000, .Enabled = True}
            AddHandler timer.Tick, Sub() form.Close()
        End If
        ' Blocks until the form closes, by the user or by the timer.
        Application.Run(form)
    End Sub

End Module
