Imports System.IO
Imports Xunit

''' <summary>Extracting selected, merged and differenced data, and the differences dataset.</summary>
Public Class ExtractTests

    ''' <summary>Selects SEG3 and SEG1, TEMP, and the hours 1 to 3, as a user would.</summary>
    Private Shared Sub SelectSome(main As frmFenreTia)
        main.lstSegments.ClearSelected()
        ' Index 2 is selected before index 0, yet the extract lists SEG1 before SEG3, so the
        ' output follows the file's segment order, not the order of selection.
        main.lstSegments.SetSelected(2, True)
        main.lstSegments.SetSelected(0, True)
        main.lstVariables.ClearSelected()
        main.lstVariables.SetSelected(1, True)
        main.dtStarting.Value = Seed.AddHours(1)
        main.dtEnding.Value = Seed.AddHours(3)
    End Sub

    <Fact>
    Public Sub ExtractSelectedToCsvWritesTheSelection()
        Dim main As frmFenreTia = Start()
        main.OpenDta(WriteBmd(Segs, Vars, 5))
        SelectSome(main)
        Dim csv As String = TempName(".csv")
        ' Called directly with a path and a format, so no file dialog opens.
        main.ExtractSelected(csv, frmFenreTia.enumFileFormat.CSV)
        Dim lines As String() = File.ReadAllLines(csv)
        Assert.Equal("Date_Time,SEG1-TEMP,SEG3-TEMP", lines(0))
        ' A heading and one line for each of hours 1, 2 and 3.
        Assert.Equal(4, lines.Length)
        ' The third line is hour 2: Value(2, 0, 1) = 201.5 for SEG1 and 221.5 for SEG3.
        Assert.Equal($"{Seed.AddHours(2):MM/dd/yyyy HH:mm},{Value(2, 0, 1)},{Value(2, 2, 1)}", lines(2))
        ' Any error window would have added a message starting with "Error".
        Assert.Empty(Messages.Where(Function(m) m.StartsWith("Error")))
        Finish(main)
    End Sub

    <Fact>
    Public Sub ExtractSelectedToWrdbAndRLayouts()
        Dim main As frmFenreTia = Start()
        main.OpenDta(WriteBmd(Segs, Vars, 5))
        SelectSome(main)
        Dim wrdb As String = TempName(".txt"), r As String = TempName(".txt")
        main.ExtractSelected(wrdb, frmFenreTia.enumFileFormat.WRDB)
        main.ExtractSelected(r, frmFenreTia.enumFileFormat.R)
        Dim w As String() = File.ReadAllLines(wrdb)
        ' The WRDB layout has one line per time, segment and variable: 3 × 2 × 1 = 6 lines after
        ' the heading, 7 in all.
        Assert.Equal("Date_Time" & vbTab & "Station_ID" & vbTab & "PCode" & vbTab & "Result", w(0))
        ' Within a time SEG1 comes first, so the second data line is hour 1 of SEG3, 121.5.
        Assert.Equal($"{Seed.AddHours(1):MM/dd/yyyy HH:mm}{vbTab}SEG3{vbTab}TEMP{vbTab}{Value(1, 2, 1)}", w(2))
        Assert.Equal(7, w.Length)
        Dim rl As String() = File.ReadAllLines(r)
        ' The R layout has one column per variable and one line per time and segment.
        Assert.Equal("Date_Time" & vbTab & "Station_ID" & vbTab & "TEMP", rl(0))
        ' Lines run hour 1 SEG1, hour 1 SEG3, hour 2 SEG1, hour 2 SEG3, then hour 3 SEG1, so the
        ' fifth data line holds 301.5.
        Assert.Equal($"{Seed.AddHours(3):MM/dd/yyyy HH:mm}{vbTab}SEG1{vbTab}{Value(3, 0, 1)}", rl(5))
        Finish(main)
    End Sub

    <Fact>
    Public Sub ExtractSelectedToBmd2OpensTheNewFile()
        Dim main As frmFenreTia = Start()
        main.OpenDta(WriteBmd2(Segs, Vars, 5))
        SelectSome(main)
        main.ExtractSelected(TempName(".bmd2"), frmFenreTia.enumFileFormat.BMD2)
        ' The new file is opened beside the source and becomes the current one.
        Assert.Equal(2, main.cboDta.Items.Count)
        With main.dta
            Assert.Equal(clsDataSource.enumDataType.BMD2, .DataType)
            Assert.Equal({"SEG1", "SEG3"}, .SegmentNames)
            Assert.Equal({"TEMP"}, .VarNames)
            Assert.Equal(3, .NumTimes)
            Assert.Equal(Seed.AddHours(1), .Time(0))
            ' Here Conc(0, 1) is the series of the only variable, TEMP, at the second segment,
            ' SEG3, over hours 1 to 3.
            Assert.Equal({Value(1, 2, 1), Value(2, 2, 1), Value(3, 2, 1)}, .Conc(0, 1))
        End With
        Finish(main)
    End Sub

    <Fact>
    Public Sub ExtractSelectedToBmd2MovesBranchToSegmentMetadata()
        Dim main As frmFenreTia = Start()
        ' Besides DO and TEMP the file holds Branch_Num and River Mile, so the extract has to
        ' place Branch_Num.
        main.OpenDta(WriteBmd2({"SEG1", "SEG2"}, {"DO", "Branch_Num", "River Mile", "TEMP"}, 3))
        main.lstVariables.ClearSelected()
        ' Selects DO, Branch_Num and TEMP, leaving out River Mile.
        For Each v As Integer In {0, 1, 3} : main.lstVariables.SetSelected(v, True) : Next
        ' Adds SEG2 to the segments already selected; it becomes the output's second segment.
        main.lstSegments.SetSelected(1, True)
        main.ExtractSelected(TempName(".bmd2"), frmFenreTia.enumFileFormat.BMD2)
        With main.dta
            Assert.Equal({"DO", "TEMP"}, .VarNames)
            Assert.Equal({Value(0, 1, 3), Value(1, 1, 3), Value(2, 1, 3)}, .Conc(1, 1))
            ' SEG2's branch goes into its segment metadata as its first-time value, Value(0, 1, 1)
            ' = 11.5, while Branch_Num leaves the variables.
            Assert.Contains($"BRANCH : {Value(0, 1, 1)}", .SegmentMetadata(1))
        End With
        ' One segment and one variable besides Branch_Num.
        main.cboDta.SelectedIndex = 0
        ' Index 0 is the source file, since the extract made its output current; the selection is
        ' now DO and Branch_Num for SEG1 alone.
        main.lstVariables.ClearSelected() : main.lstVariables.SetSelected(0, True) : main.lstVariables.SetSelected(1, True)
        main.lstSegments.ClearSelected() : main.lstSegments.SetSelected(0, True)
        main.ExtractSelected(TempName(".bmd2"), frmFenreTia.enumFileFormat.BMD2)
        ' Only DO remains, with SEG1's values 0.5, 100.5 and 200.5.
        Assert.Equal({"DO"}, main.dta.VarNames)
        Assert.Equal({Value(0, 0, 0), Value(1, 0, 0), Value(2, 0, 0)}, main.dta.Conc(0, 0))
        Finish(main)
    End Sub

    <Fact>
    Public Sub ExtractSelectedToBmdOpensTheNewFile()
        Dim main As frmFenreTia = Start()
        main.OpenDta(WriteBmd(Segs, Vars, 5))
        SelectSome(main)
        main.ExtractSelected(TempName(".bmd"), frmFenreTia.enumFileFormat.BMD)
        With main.dta
            Assert.Equal({"SEG1", "SEG3"}, .SegmentNames)
            Assert.Equal(3, .NumTimes)
            ' The extract's third time is hour 3, so this is Value(3, 0, 1) = 301.5.
            Assert.Equal(Value(3, 0, 1), .Conc(0, 0, 2))
            ' Over the extract TEMP runs from hour 1 of SEG1, 101.5, up to hour 3 of SEG3, 321.5.
            Assert.Equal({Value(1, 0, 1), Value(3, 2, 1)}, {.VarMin(0), .VarMax(0)})
        End With
        Finish(main)
    End Sub

    <Fact>
    Public Sub ExtractMergedJoinsFilesInTimeOrder()
        Dim main As frmFenreTia = Start()
        ' The file that starts a day later is opened first, so the merge has to put the files in
        ' time order.
        Dim later As String = WriteBmd(Segs, Vars, 3, Seed.AddDays(1))
        main.OpenDta({later, WriteBmd(Segs, Vars, 4)})
        main.SelectAll()
        Dim merged As String = TempName(".bmd")
        FileNames.Enqueue(merged)
        Dim dialog As String = Nothing
        ' Records the first row's file name and the second row's start time as the merge window
        ' shows them, then accepts.
        Answer = Function(frm)
                     Dim grid As DataGridView = CType(frm, frmMerge).dgMerge
                     dialog = $"{grid(0, 0).Value}|{grid(1, 1).Value}"
                     Return DialogResult.OK
                 End Function
        main.mnuExtractMerged.PerformClick()
        ' The second row starts on the day after the first file ends.
        Assert.Equal($"{Path.GetFileName(main.cboDta.Items(1))}|{Seed.AddDays(1)}", dialog)
        ' The merged file becomes the current data source.
        Assert.Equal(merged, main.cboDta.Text)
        With main.dta
            ' Four hours from the earlier file and three from the later one.
            Assert.Equal(7, .NumTimes)
            Assert.Equal(Seed.AddHours(3), .Time(3))
            Assert.Equal(Seed.AddDays(1), .Time(4))
            ' Index 3 is the earlier file's hour 3, and index 4 is the later file's first time.
            Assert.Equal(Value(3, 1, 0), .Conc(0, 1, 3))
            Assert.Equal(Value(0, 1, 0), .Conc(0, 1, 4))
        End With
        ' A row that starts at a time the file before it holds takes that time from its own file only.
        main.mnuFileCloseAll.PerformClick()
        main.OpenDta({WriteBmd(Segs, Vars, 5), WriteBmd(Segs, Vars, 3, Seed.AddHours(3))})
        main.SelectAll()
        merged = TempName(".bmd")
        FileNames.Enqueue(merged)
        Answer = Function(frm)
                     ' Starts the second row at hour 3, which the first, five-hour file also
                     ' holds.
                     CType(frm, frmMerge).dgMerge(1, 1).Value = Seed.AddHours(3)
                     Return DialogResult.OK
                 End Function
        main.mnuExtractMerged.PerformClick()
        ' Hours 0 to 2 come from the first file and hours 3 to 5 from the second: 3 + 3 = 6 times.
        Assert.Equal(6, main.dta.NumTimes)
        Assert.Equal({Value(2, 1, 0), Value(0, 1, 0)}, {main.dta.Conc(0, 1, 2), main.dta.Conc(0, 1, 3)})
        Finish(main)
    End Sub

    ''' <summary>Opens two files of the same shape whose second differs by 1 in SEG2-DO from hour 2 on
    ''' (reversed: opened second first).</summary>
    Private Shared Function OpenPair(main As frmFenreTia, bmd2 As Boolean, Optional reversed As Boolean = False) As String()
        Dim first As String = If(bmd2, WriteBmd2(Segs, Vars, 4), WriteBmd(Segs, Vars, 4))
        Dim second As String = TempName(If(bmd2, ".bmd2", ".bmd"))
        ' Reads the first file back so the copy takes the same times and values.
        Dim src As New clsDataSource(first)
        If bmd2 Then
            Dim w As New BMD2Net.clsBMD2(second, 3, 2, 4, Seed, BMD2Net.clsBMD2.enumOptimization.OnRead)
            For s As Integer = 0 To 2 : w.SegmentName(s) = Segs(s) : Next
            For v As Integer = 0 To 1 : w.VariableName(v) = Vars(v) : Next
            w.BeginFrames()
            For t As Integer = 0 To 3
                ' The data source gives a segment-by-variable grid, while the BMD2 frame is
                ' variable by segment, so each value is transposed.
                Dim grid(,) As Single = src.Conc(t), frame(1, 2) As Single
                For s As Integer = 0 To 2
                    For v As Integer = 0 To 1 : frame(v, s) = grid(s, v) : Next
                Next
                ' frame(0, 1) is DO at SEG2; it rises by 1 at hours 2 and 3 only.
                If t >= 2 Then frame(0, 1) += 1
                w.SetNextFrame(src.Time(t), frame)
            Next
            w.Close()
        Else
            ' Same shape as the first file: 4 times, 3 segments and 2 variables.
            Dim w As New clsBMD(second, True, 1970, False, 4, 3, 2)
            For s As Integer = 0 To 2 : w.SegmentName(s) = Segs(s) : Next
            For v As Integer = 0 To 1 : w.VarName(v) = Vars(v) : Next
            For t As Integer = 0 To 3
                w.Time(t) = src.Time(t)
                Dim grid(,) As Single = src.Conc(t)
                ' In the segment-by-variable grid (1, 0) is again SEG2's DO.
                If t >= 2 Then grid(1, 0) += 1
                w.Conc(t, False) = grid
            Next
            w.Close()
        End If
        src.Close()
        ' With reversed the changed copy is opened first, which turns its +1 into a difference of
        ' -1.
        main.OpenDta(If(reversed, {second, first}, {first, second}))
        Return {first, second}
    End Function

    <Fact>
    Public Sub ExtractDifferencesToBmd2WritesSecondMinusFirst()
        Dim main As frmFenreTia = Start()
        OpenPair(main, True)
        main.SelectAll()
        ' No extension is given; choosing the second file type makes the output name end in .bmd2.
        Dim output As String = TempName("")
        FileNames.Enqueue("2|" & output)
        main.mnuExtractDifferences.PerformClick()
        Assert.Equal(output & ".bmd2", main.cboDta.Text)
        With main.dta
            Assert.Equal(4, .NumTimes)
            ' DO at SEG2 differs by 1 from hour 2 on, while TEMP at SEG2 is unchanged.
            Assert.Equal({0, 0, 1, 1}, .Conc(0, 1))
            Assert.Equal({0, 0, 0, 0}, .Conc(1, 1))
        End With
        Finish(main)
    End Sub

    <Fact>
    Public Sub ExtractDifferencesOfFilesThatStartApartKeepsTheFirstFilesTimes()
        Dim main As frmFenreTia = Start()
        ' The second file, the current one, starts at hour 2 and holds there what the first holds at hour 0.
        main.OpenDta({WriteBmd(Segs, Vars, 6), WriteBmd(Segs, Vars, 4, Seed.AddHours(2))})
        main.SelectAll()
        Dim output As String = TempName(".bmd2")
        FileNames.Enqueue("2|" & output)
        main.mnuExtractDifferences.PerformClick()
        Assert.Equal(output, main.cboDta.Text)
        With main.dta
            ' The output holds hours 2 to 5, the four times both files share.
            Assert.Equal(Enumerable.Range(2, 4).Select(Function(h) Seed.AddHours(h)), Enumerable.Range(0, 4).Select(Function(t) .Time(t)))
            ' At hour 2 + k the second file holds Value(k, ...) and the first Value(2 + k, ...),
            ' so every difference is 100k - 100(2 + k) = -200.
            Assert.Equal({-200, -200, -200, -200}, .Conc(1, 2))
        End With
        Finish(main)
    End Sub

    <Fact>
    Public Sub ExtractDifferencesToBmd2KeepsTheBranchOfTheChosenSegment()
        Dim main As frmFenreTia = Start()
        ' The two files are identical, so every difference is zero.
        main.OpenDta({WriteBmd2(Segs, {"DO", "Branch_Num", "TEMP"}, 3), WriteBmd2(Segs, {"DO", "Branch_Num", "TEMP"}, 3)})
        main.lstSegments.ClearSelected() : main.lstSegments.SetSelected(1, True)
        ' DO and Branch_Num, for SEG2 alone.
        main.lstVariables.ClearSelected() : main.lstVariables.SetSelected(0, True) : main.lstVariables.SetSelected(1, True)
        Dim output As String = TempName(".bmd2")
        FileNames.Enqueue("2|" & output)
        main.mnuExtractDifferences.PerformClick()
        Assert.Equal(output, main.cboDta.Text)
        With main.dta
            Assert.Equal({"DO"}, .VarNames)
            Assert.Equal({0, 0, 0}, .Conc(0, 0))
            ' The branch is SEG2's own value, 11.5, not a difference, which would be zero.
            Assert.Contains($"BRANCH : {Value(0, 1, 1)}", .SegmentMetadata(0))
        End With
        Finish(main)
    End Sub

    <Fact>
    Public Sub ExtractDifferencesOfUnequalTimesWarnsAndClosesTheFile()
        Dim main As frmFenreTia = Start()
        ' The second file's times are 30 minutes later than the first's.
        main.OpenDta({WriteBmd(Segs, Vars, 4), WriteBmd(Segs, Vars, 4, Seed.AddMinutes(30))})
        main.SelectAll()
        Dim output As String = TempName(".bmd")
        FileNames.Enqueue(output)
        main.mnuExtractDifferences.PerformClick()
        Assert.Contains("The times in the second BMD file are not the same as in the first.", Messages)
        ' The output is still written and closed: it reopens with the three segments.
        Dim written As New clsDataSource(output)
        Assert.Equal(3, written.NumSegments)
        written.Close()
        Finish(main)
    End Sub

    <Fact>
    Public Sub ExtractDifferencesNeedsTwoFiles()
        Dim main As frmFenreTia = Start()
        main.OpenDta(WriteBmd(Segs, Vars, 4))
        ' With one file open the command is refused.
        main.mnuExtractDifferences.PerformClick()
        Assert.Contains(Messages, Function(m) m.EndsWith("You must have exactly two open files to use this feature."))
        Finish(main)
    End Sub

    <Fact>
    Public Sub DifferencesDatasetShowsSecondMinusFirstAndMaximum()
        Dim main As frmFenreTia = Start()
        OpenPair(main, False, True)
        ' Two open files enable the differences view.
        Assert.True(main.mnuViewDifferences.Enabled)
        main.mnuViewDifferences.PerformClick()
        Assert.Equal("(Difference between two BMD files)", main.cboDta.Text)
        Dim deadline As Date = Now.AddSeconds(10)
        ' The maximum appears only after more messages are handled, so the loop pumps for up to
        ' ten seconds.
        Do Until main.tvInfo.Nodes.Cast(Of TreeNode).Any(Function(n) n.Text.StartsWith("Max. Difference")) OrElse Now > deadline
            Pump()
        Loop
        ' Every difference is a drop or none; the largest drop is the maximum.
        Assert.Contains("Max. Difference:: -1.000 (DO at SEG2)", main.tvInfo.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
        ' Selecting SEG2 and the second tab draws SEG2's series in the chart.
        main.lstSegments.ClearSelected() : main.lstSegments.SelectedIndex = 1
        main.TabControl1.SelectedIndex = 1
        ' SEG2's DO differences for hours 0 to 3.
        Assert.Equal({0.0, 0.0, -1.0, -1.0}, main.chtBMD.Series.Single.Points.Select(Function(p) p.YValues(0)))
        ' The view is disabled once the differences dataset is showing.
        Assert.False(main.mnuViewDifferences.Enabled)
        Finish(main)
    End Sub

End Class
