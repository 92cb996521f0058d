Imports System.Net
Imports RenvaVo.Components.CommonUtils
Imports RenvaVo.Components.CommonUtils.WebUtils

Public Class CommonUtilsTests

    ''' <summary>
    ''' Answers the next modal form of this thread: types sFileName into a file dialog's name box
    ''' (when given) and clicks the form's default button (Open, Save, OK).
    ''' </summary>
    Private Shared Sub AnswerDialog(Optional ByVal sFileName As String = Nothing)
        ' A Windows Forms timer is used because its Tick runs on this thread's message loop, which
        ' the dialog's own modal loop keeps pumping. The tick therefore fires while the method
        ' under test is blocked showing the dialog. That is also why the timer must be armed
        ' before that call, not after it.
        Dim tmr As New Timer With {.Interval = 200}
        AddHandler tmr.Tick,
            Sub()
                ' Polls every 200 ms for a modal form owned by this thread. OpenForms is copied
                ' into a list first, so the search does not walk the live collection while forms
                ' open or close.
                Dim frm As Form = Application.OpenForms.Cast(Of Form)().ToList().FirstOrDefault(Function(f) f.Modal AndAlso Not f.InvokeRequired)
                ' No dialog yet: the timer keeps running and tries again on the next tick.
                If frm Is Nothing Then Return
                ' Stopped before answering, so one call answers exactly one dialog. A timer that
                ' never finds a modal form keeps polling and would answer a later one on this
                ' thread.
                tmr.Stop()
                ' The file-name box is taken to be the first combo box whose style lets the user
                ' type.
                Dim cboName As ComboBox = frm.Controls.OfType(Of ComboBox)().FirstOrDefault(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown)
                If sFileName IsNot Nothing Then cboName.Text = sFileName
                ' Clicking the default button closes the dialog, and the method under test then
                ' returns with the dialog's result.
                frm.AcceptButton.PerformClick()
            End Sub
        tmr.Start()
    End Sub

    ''' <summary>
    ''' The Guid in "N" format is 32 hex digits, so each call gets a fresh folder under the temp
    ''' path. Nothing here deletes it.
    ''' </summary>
    Friend Shared Function NewFolder() As String
        Dim sPath As String = Path.Combine(Path.GetTempPath(), "cu" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(sPath)
        Return sPath
    End Function

    <Fact>
    Public Sub Conversion_ReadsAndWritesNumbersAndDates()
        ' Expected parsing: a comma counts as the decimal mark, trailing text such as " mm" is
        ' ignored, "-.25" gives -0.25, and text without a number gives the default 0.
        Assert.Equal(12.5, Conversion.StrToDbl("12,5 mm"))
        Assert.Equal(-0.25, Conversion.StrToDbl("-.25"))
        Assert.Equal(0.0, Conversion.StrToDbl("abc"))
        ' With no mark given, DblToStr rounds to the given decimals and writes a point; the
        ' overload writes the given mark instead.
        Assert.Equal("3.14", Conversion.DblToStr(3.14159, 2))
        Assert.Equal("2,5", Conversion.DblToStr(2.5, ",", 1))
        ' "12.7" gives 12, so the fraction is dropped rather than rounded; a leading non-digit
        ' gives the default -1.
        Assert.Equal(12L, Conversion.StrToLong("12.7", -1))
        Assert.Equal(-1L, Conversion.StrToLong("x12", -1))
        Assert.Equal("42", Conversion.LongToStr(42))
        ' Dates are written year, month, day without zero padding, so 5 March 2024 gives
        ' "2024.3.5". A Nothing date gives the third argument.
        Assert.Equal("2024.3.5", Conversion.DateToStr(New Date(2024, 3, 5)))
        Assert.Equal("2024-3-5", Conversion.DateToStr(New Date(2024, 3, 5), "-"))
        Assert.Equal("none", Conversion.DateToStr(Nothing, "-", "none"))
        Assert.Equal(New Date(2024, 3, 5), Conversion.StrToDate("2024.03.05"))
        ' The hyphenated form is not read back, even though DateToStr can write it, so the default
        ' is returned.
        Assert.Equal(New Date(2000, 1, 1), Conversion.StrToDate("2024-03-05", New Date(2000, 1, 1)))
    End Sub

    <Fact>
    Public Sub StrToDbl_RefusesBothMarks()
        ' A text holding both a comma and a point is rejected as a whole, giving the default -7
        ' rather than 1234.5 or 1.234.
        Assert.Equal(-7.0, Conversion.StrToDbl("1,234.5", -7))
    End Sub

    <Fact>
    Public Sub StrToDate_WrapsAfterTheDayAndChecksTheMonth()
        ' The parts 20, 3, 5 and 24 give 2024-03-05: the part after the day is expected to
        ' continue the year that began with 20.
        Assert.Equal(New Date(2024, 3, 5), Conversion.StrToDate("20.3.5.24"))
        ' Any non-digit works as a separator, and a trailing separator is ignored.
        Assert.Equal(New Date(2024, 3, 5), Conversion.StrToDate("2024,3!5."))
        ' Month 13, 30 February and a date with no day all fall back to the default. A Nothing
        ' text gives Nothing.
        Assert.Equal(New Date(2000, 1, 1), Conversion.StrToDate("2024.13.5", New Date(2000, 1, 1)))
        Assert.Equal(New Date(2000, 1, 1), Conversion.StrToDate("2024.2.30", New Date(2000, 1, 1)))
        Assert.Equal(New Date(2000, 1, 1), Conversion.StrToDate("2024.3", New Date(2000, 1, 1)))
        Assert.Equal(Nothing, Conversion.StrToDate(Nothing))
    End Sub

    <Fact>
    Public Sub CheckNull_GivesTheFieldOrTheDefault()
        Dim dtTable As New DataTable
        dtTable.Columns.Add("Name", GetType(String))
        dtTable.Columns.Add("Count", GetType(Long))
        dtTable.Columns.Add("Length", GetType(Double))
        dtTable.Columns.Add("Made", GetType(Date))
        dtTable.Columns.Add("Done", GetType(Boolean))
        Dim drFull As DataRow = dtTable.Rows.Add("Pipe", 3L, 12.5, New Date(2024, 3, 5), True)
        ' Rows.Add with no values leaves every column DBNull, since none of these columns has a
        ' default value.
        Dim drEmpty As DataRow = dtTable.Rows.Add()

        Assert.Equal("Pipe", CommonUtils.Data.CheckNull(drFull, "Name", "-"))
        Assert.Equal(3L, CommonUtils.Data.CheckNull(drFull, "Count", 0L))
        Assert.Equal(12.5, CommonUtils.Data.CheckNull(drFull, "Length", 0.0))
        Assert.Equal(New Date(2024, 3, 5), CommonUtils.Data.CheckNull(drFull, "Made", Date.MinValue))
        Assert.True(CommonUtils.Data.CheckNull(drFull, "Done", False))
        Assert.Equal("-", CommonUtils.Data.CheckNull(drEmpty, "Name", "-"))
        Assert.Equal(-1L, CommonUtils.Data.CheckNull(drEmpty, "Count", -1L))
        Assert.Equal(-1.0, CommonUtils.Data.CheckNull(drEmpty, "Length", -1.0))
        Assert.Equal(Date.MinValue, CommonUtils.Data.CheckNull(drEmpty, "Made", Date.MinValue))
        ' The Boolean default True is returned for the empty row, which shows the default itself
        ' is used, not False.
        Assert.True(CommonUtils.Data.CheckNull(drEmpty, "Done", True))
    End Sub

    <Fact>
    Public Sub Key_ParsesWritesEncryptedAndClears()
        ' The key text has the form "[code][id][database]".
        Dim oKey As New Key("[AB][42][main]")
        Assert.Equal("AB", oKey.msCode)
        Assert.Equal(42L, oKey.mlID)
        Assert.Equal("main", oKey.msDatabase)
        Assert.True(oKey.IsValid)
        ' ToString gives the encrypted text, so decrypting it and parsing again reproduces the
        ' same three fields.
        Assert.Equal(Encryption.Encrypt("[AB][42][main]"), oKey.ToString())
        Dim oCopy As New Key(Encryption.Decrypt(oKey.ToString()))
        Assert.Equal("AB42main", oCopy.msCode & oCopy.mlID & oCopy.msDatabase)
        ' A missing database part gives an empty string. An empty code with id 0 is invalid, as is
        ' an empty text.
        Assert.Equal("", New Key("[AB][7]").msDatabase)
        Assert.False(New Key("[][0][]").IsValid)
        Assert.False(New Key("").IsValid)
        oKey.Clear()
        Assert.False(oKey.IsValid)
        Assert.Equal("", oKey.msCode & oKey.msDatabase)
    End Sub

    <Fact>
    Public Sub Encryption_ShiftsByPositionWithinThePrintableRange()
        ' Each character is shifted by its 1-based position: "A" is 65, so positions 1, 2 and 3
        ' give 66, 67 and 68, that is "BCD".
        Assert.Equal("BCD", Encryption.Encrypt("AAA"))
        ' Codes 32 to 252 form a 221-wide ring, so 252 + 1 = 253 wraps round to 32, a space.
        Assert.Equal(" ", Encryption.Encrypt(ChrW(252)))
        ' Range(32, 221) is every code from 32 to 252. A tab and ChrW(300) are appended, both
        ' outside the ring.
        Dim sAll As String = String.Concat(Enumerable.Range(32, 221).Select(Function(n) ChrW(n))) & vbTab & ChrW(300)
        Dim sCoded As String = Encryption.Encrypt(sAll)
        ' The two characters outside the ring pass through unchanged at positions 222 and 223.
        Assert.Equal(vbTab & ChrW(300), sCoded.Substring(221))
        Assert.True(sCoded.Substring(0, 221).All(Function(ch) AscW(ch) >= 32 AndAlso AscW(ch) <= 252))
        Assert.Equal(sAll, Encryption.Decrypt(sCoded))
        ' With a doubled text, the shifts exceed the ring width several times, and decryption must
        ' still invert them.
        Assert.Equal(sAll & sAll, Encryption.Decrypt(Encryption.Encrypt(sAll & sAll)))
    End Sub

    <Fact>
    Public Sub Files_DialogsAndNames()
        Dim sFolder As String = NewFolder()
        File.WriteAllText(Path.Combine(sFolder, "a.txt"), "a")
        File.WriteAllText(Path.Combine(sFolder, "b.dwg"), "b")

        ' Each dialog is armed just before its call, because the call does not return until the
        ' dialog is closed.
        AnswerDialog("a.txt")
        Assert.Equal(Path.Combine(sFolder, "a.txt"), Files.SelectFile("Text (*.txt)|*.txt", sFolder))
        AnswerDialog("new.txt")
        ' NewFile is expected to return a path in the start folder for a name that does not exist
        ' yet.
        Assert.Equal(Path.Combine(sFolder, "new.txt"), Files.NewFile("Text (*.txt)|*.txt", sFolder))
        AnswerDialog()
        ' With no name typed, SelectFolder is expected to return the folder it started in.
        Assert.Equal(sFolder, Files.SelectFolder(sFolder))

        Assert.Equal({Path.Combine(sFolder, "b.dwg")}, Files.GetFiles(sFolder, "*.dwg"))
        Assert.Equal("b", Files.GetBaseFilename(Path.Combine(sFolder, "b.dwg")))
        Assert.Equal(sFolder, Files.GetPath(Path.Combine(sFolder, "b.dwg")))
        Assert.Throws(Of DirectoryNotFoundException)(Function() Files.GetFiles(Path.Combine(sFolder, "none"), "*.*"))
    End Sub

    <Fact>
    Public Sub ExcelData_LoadsTheActiveSheet()
        ' The Excel wrapper is expected to create its application object of the interop
        ' Application type.
        Assert.IsType(Of Microsoft.Office.Interop.Excel.Application)(New Excel().ExcelObject)

        Dim oData As New ExcelData()
        ' The path is relative to the working directory. The sheet's first row is a header, so the
        ' three data rows are sheet rows 2 to 4.
        Assert.True(oData.Load(Path.Combine("data", "commonutils.xlsx")))
        Dim dtTable As DataTable = oData.Data
        Assert.Equal(3, dtTable.Columns.Count)
        Assert.Equal(3, dtTable.Rows.Count)
        ' CStr(12.5) keeps this expectation in the current culture's decimal mark; a blank cell
        ' comes back as DBNull.
        Assert.Equal({1, "Pipe", CStr(12.5)}, dtTable.Rows(0).ItemArray)
        Assert.Equal({0, "Valve", "3"}, dtTable.Rows(1).ItemArray)
        Assert.Equal({1, "Flange", DBNull.Value}, dtTable.Rows(2).ItemArray)

        ' Sheet rows nStartRow to nStartRow + nMaxrows - 1 (all with 0), never the header row, never past the data.
        Dim names As Func(Of Long, Long, String) = Function(nStart, nMax) If(oData.Load(Path.Combine("data", "commonutils.xlsx"), nStart, nMax),
            String.Join(",", oData.Data.Rows.Cast(Of DataRow)().Select(Function(r) r(1))), "failed")
        ' Start 1 with max 2 covers sheet rows 1 and 2; the header row is skipped, leaving Pipe
        ' only.
        Assert.Equal("Pipe", names(1, 2))
        ' Start 3 with max 10 would reach row 12, but it stops at row 4, the last row of data.
        Assert.Equal("Valve,Flange", names(3, 10))
        ' A max of 0 loads every data row.
        Assert.Equal("Pipe,Valve,Flange", names(2, 0))

        ' The failed load is expected to show a modal form, which this answers.
        AnswerDialog()
        Assert.False(oData.Load(Path.Combine("data", "missing.xlsx")))
        ' After a failed load, Data is empty rather than still holding the previous load's rows.
        Assert.Equal(0, oData.Data.Rows.Count)
    End Sub

    <Fact>
    Public Sub Utils_KeepsAndRestoresTheExpandedNodes()
        Dim trvTree As New TreeView
        Dim tnRoot As TreeNode = trvTree.Nodes.Add("Drawing")
        tnRoot.Nodes.Add("Layers").Nodes.Add("Walls").Nodes.Add("Inner").Nodes.Add("Paint")
        tnRoot.Nodes.Add("Blocks").Nodes.Add("Doors")
        tnRoot.Nodes(0).Expand()
        tnRoot.Nodes(0).Nodes(0).Nodes(0).Expand()
        Dim arState As New ArrayList
        ' Only expanded nodes below the root are recorded, depth first. Inner is recorded even
        ' though its parent, Walls, is collapsed.
        Utils.GetTreeState(tnRoot, arState)
        Assert.Equal({"Layers", "Inner"}, arState.Cast(Of String)())

        Dim trvOther As New TreeView
        trvOther.Nodes.Add("Layers").Nodes.Add("Walls")
        trvOther.Nodes.Add("Blocks").Nodes.Add("Doors")
        trvOther.Nodes.Add("Inner").Nodes.Add("Paint")
        ' The recorded names are matched by text at any level. Inner, which is top-level here, is
        ' expanded, and Blocks is not.
        Utils.SetTreeState(trvOther, arState)
        Assert.Equal({True, False, True}, trvOther.Nodes.Cast(Of TreeNode)().Select(Function(n) n.IsExpanded))
    End Sub

    <Fact>
    Public Sub FtpClient_KeepsSitesByHostName()
        ' A unique host name keeps these sites apart from any others registered under the same
        ' host in the class-wide store.
        Dim sHost As String = "ftp." & Guid.NewGuid().ToString("N") & ".test"
        FtpClient.AddSite(sHost, New NetworkCredential("user", "secret"), False)
        FtpClient.AddSite("second." & sHost, New NetworkCredential("user", "secret"), True)
        Assert.Equal(sHost, FtpClient.GetFtpClient(sHost).HostId)
        Assert.Equal("second." & sHost, FtpClient.GetFtpClient("second." & sHost).HostId)
        ' An unregistered host is expected to throw InvalidCastException.
        Assert.Throws(Of InvalidCastException)(Function() FtpClient.GetFtpClient("unknown." & sHost))
    End Sub

    <Fact>
    Public Sub DirectoryListParser_SplitsFilesAndDirectories()
        Dim oUnix As New DirectoryListParser(
            "drwxr-xr-x 2 owner group 4096 Mar 5 12:30 ." & vbCrLf &
            "drwxr-xr-x 2 owner group 4096 Mar 5 12:30 .." & vbCrLf &
            "drwxr-xr-x 2 owner group 4096 Mar 5 12:30 docs" & vbCrLf &
            "-rw-r--r-- 1 owner group 1234 Jan 12 2024 read me.txt" & vbCrLf & vbCrLf &
            "-rw-r--r-- 1 owner group 99 Feb 1 08:05 plan.dwg" & vbCrLf)
        ' The "." and ".." entries and the blank line are skipped, and a name containing a space
        ' is kept whole.
        Assert.Equal({"read me.txt", "plan.dwg"}, oUnix.FileList.Select(Function(f) f.Name))
        Assert.Equal({"docs"}, oUnix.DirectoryList.Select(Function(f) f.Name))
        Dim fsFile As FileStruct = oUnix.FileList(0)
        Assert.Equal(1234L, fsFile.Size)
        ' The Unix date fields are kept as the text "Jan 12 2024".
        Assert.Equal("Jan 12 2024", fsFile.CreateTime)
        Assert.False(fsFile.IsDirectory)
        Assert.True(oUnix.DirectoryList(0).IsDirectory)
        ' The empty first line is passed over when guessing the style.
        Assert.Equal(FileListStyle.UnixStyle, oUnix.GuessFileListStyle({"", "-rw-r--r-- 1 o g 1 Jan 1 2024 a"}))

        Dim oWindows As New DirectoryListParser(
            "12-13-26  09:15AM       <DIR>          old docs" & vbCrLf &
            "12-13-26  10:40PM                 1234 readme.txt" & vbCrLf & "not a listing line" & vbCrLf)
        ' The listing uses the MS-DOS style, where "<DIR>" marks a directory. The line that is not
        ' a listing line is dropped, so FullListing has two entries.
        Assert.Equal({"readme.txt"}, oWindows.FileList.Select(Function(f) f.Name))
        Assert.Equal(1234L, oWindows.FileList(0).Size)
        ' The date and time are joined with a single space, even though the listing separates them
        ' with two.
        Assert.Equal("12-13-26 10:40PM", oWindows.FileList(0).CreateTime)
        Assert.Equal({"old docs"}, oWindows.DirectoryList.Select(Function(f) f.Name))
        Assert.True(oWindows.FullListing(0).IsDirectory)
        Assert.Equal(2, oWindows.FullListing.Length)
        ' A "total" line alone matches neither listing style.
        Assert.Equal(FileListStyle.Unknown, oWindows.GuessFileListStyle({"", "total 12"}))
    End Sub

End Class
