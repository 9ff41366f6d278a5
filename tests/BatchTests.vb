Imports System.IO
Imports Xunit

''' <summary>Save for Batch, Run Batch (menu and command line) and the Aggregate dialog.</summary>
Public Class BatchTests

    ''' <summary>
    ''' Writes the given text to a new temporary .fenretia file and returns its path, which the
    ''' tests queue in FileNames for the Run Batch file dialog.
    ''' </summary>
    Private Shared Function WriteBatch(lines As String) As String
        Dim batch As String = TempName(".fenretia")
        File.WriteAllText(batch, lines)
        Return batch
    End Function

    ''' <summary>
    ''' Joins the two dates with a comma, each in the current culture's default date and time text,
    ''' as the Dates entry of the batches built here.
    ''' </summary>
    Private Shared Function Dates(first As Date, last As Date) As String
        Return first.ToString & "," & last.ToString
    End Function

    <Fact>
    Public Sub SaveForBatchThenRunBatchExtractsTheSelection()
        Dim main As frmFenreTia = Start()
        main.OpenDta(WriteBmd(Segs, Vars, 5))
        ' Picks SEG2 and SEG3 by index, which the saved batch must record as Segments=SEG2,SEG3.
        main.lstSegments.ClearSelected() : main.lstSegments.SetSelected(1, True) : main.lstSegments.SetSelected(2, True)
        main.lstVariables.ClearSelected() : main.lstVariables.SetSelected(1, True)
        ' Hours 1 to 3 inclusive give three data rows, so the CSV written later has a heading and
        ' three lines, four in all.
        main.dtStarting.Value = Seed.AddHours(1) : main.dtEnding.Value = Seed.AddHours(3)
        Dim batch As String = TempName(".fenretia"), csv As String = TempName(".csv")
        ' The first queued name answers the dialog that saves the batch; the second, with "4|",
        ' chooses the output dialog's fourth file type and names the CSV the batch will write.
        FileNames.Enqueue(batch) : FileNames.Enqueue("4|" & csv)
        ' Chooses the first option of the selection window; the assertions below expect that
        ' choice to be recorded as Operation=EXTRACT.
        Answer = Function(frm)
                     CType(frm, frmSelectOption).btnOption1.PerformClick()
                     Return Nothing
                 End Function
        main.mnuFileSaveBatch.PerformClick()
        Dim ini As String() = File.ReadAllLines(batch)
        Assert.Contains("Segments=SEG2,SEG3", ini)
        Assert.Contains("Operation=EXTRACT", ini)
        ' Saving for batch only records the settings, so the output CSV must not exist yet.
        Assert.False(File.Exists(csv))

        ' Closing every file first shows that running the batch opens its input by itself.
        main.mnuFileCloseAll.PerformClick()
        FileNames.Enqueue(batch)
        main.mnuFileRunBatch.PerformClick()
        Dim lines As String() = File.ReadAllLines(csv)
        Assert.Equal("Date_Time,SEG2-TEMP,SEG3-TEMP", lines(0))
        ' The last row is hour 3: Value(3, 1, 1) = 300 + 10 + 1 + 0.5 = 311.5 for SEG2, and 321.5
        ' for SEG3.
        Assert.Equal($"{Seed.AddHours(3):MM/dd/yyyy HH:mm},{Value(3, 1, 1)},{Value(3, 2, 1)}", lines.Last)
        Assert.Equal(4, lines.Length)
        Finish(main)
    End Sub

    <Fact>
    Public Sub MalformedBatchWarns()
        Dim main As frmFenreTia = Start()
        ' A file with no section heading is rejected with the format message.
        FileNames.Enqueue(WriteBatch("Input=x"))
        main.mnuFileRunBatch.PerformClick()
        Assert.Contains("The FenreTia batch file is not in the expected format. Please recreate it.", Messages)
        ' Here the section and the input are well formed but Dates cannot be read as two dates, so
        ' the bad entry's text is reported.
        FileNames.Enqueue(WriteBatch("[General]" & vbLf & "Input=" & WriteBmd(Segs, Vars, 2) & vbLf & "FileFormat=3" & vbLf & "Dates=yesterday"))
        main.mnuFileRunBatch.PerformClick()
        Assert.Contains("Invalid entry for dates: yesterday", Messages)
        Finish(main)
    End Sub

    ''' <summary>An AGGREGATE batch that averages SEG1 and SEG2's DO over each of two days.</summary>
    Private Shared Function AggregateBatch(csv As String, Optional input As String = Nothing, Optional groups As String = "SEG1,g1;SEG2,g1;", Optional variables As String = "DO,Arithmetic Mean;") As String
        ' The 48-hour input spans two days and Dates covers all of it, hour 0 to hour 47; Segments
        ' and Variables stay empty, and the [LastBatch] grid entries, each "name,group;" or
        ' "variable,method;", give the grouping and the methods.
        Return WriteBatch($"[General]
Input={If(input, WriteBmd(Segs, Vars, 48))}
Output={csv}
FileFormat=3
Segments=
Variables=
Dates={Dates(Seed, Seed.AddHours(47))}
Operation=AGGREGATE
[LastBatch]
dgSegments={groups}
dgVariables={variables}
cboWeightingVar=None
cboAggregation=Days
cboMonth1=
cboDay1=
cboMonth2=
cboDay2=
cboAssignedDateTime=Beginning of aggregation period
")
    End Function

    ''' <summary>Hour t holds 100t + 0.5 in SEG1 and 100t + 10.5 in SEG2: their mean over each day.</summary>
    Private Shared ReadOnly DailyMeans As String() = {"Date_Time,G1-DO", $"{Seed:MM/dd/yyyy HH:mm},1155.5", $"{Seed.AddDays(1):MM/dd/yyyy HH:mm},3555.5"}

    <Fact>
    Public Sub CommandLineBatchRunsAndCloses()
        Dim csv As String = TempName(".csv")
        Dim exe As String = GetType(frmFenreTia).Assembly.Location
        ' Runs the built program under mono with the batch path as its only argument; the quotes
        ' keep a temporary path with spaces as one argument.
        Using p As Process = Process.Start(New ProcessStartInfo("mono", $"""{exe}"" ""{AggregateBatch(csv)}""") With {.UseShellExecute = False})
            ' Waits up to 60 seconds, so a program that stays open after its batch fails here; it
            ' must also exit with code 0.
            Assert.True(p.WaitForExit(60000), "the program did not close after the batch")
            Assert.Equal(0, p.ExitCode)
        End Using
        ' The command-line run must write the same daily means as the menu run in the next test.
        Assert.Equal(DailyMeans, File.ReadAllLines(csv))
    End Sub

    <Fact>
    Public Sub AggregateBatchGroupsSegmentsAndAveragesEachDay()
        Dim main As frmFenreTia = Start()
        Dim csv As String = TempName(".csv")
        FileNames.Enqueue(AggregateBatch(csv))
        main.mnuFileRunBatch.PerformClick()
        Assert.Equal(DailyMeans, File.ReadAllLines(csv))
        ' After the batch only one data file stays in the list of open files.
        Assert.Single(main.cboDta.Items)
        Finish(main)
    End Sub

    <Fact>
    Public Sub AggregateBatchReadsHydConstants()
        Dim main As frmFenreTia = Start()
        Dim csv As String = TempName(".csv")
        ' Three hydrodynamic segments with constant types 0, 1 and 2 over 48 hours; HSEG2 is left
        ' out of the group, and Volume and Velocity get different methods.
        FileNames.Enqueue(AggregateBatch(csv, WriteHyd({"HSEG1", "HSEG2", "HSEG3"}, {0, 1, 2}, 48), "HSEG1,g1;HSEG3,g1;", "Volume,Arithmetic Mean;Velocity,Sum;"))
        main.mnuFileRunBatch.PerformClick()
        ' HSEG1 and HSEG3 average to 100t + 10 + v + 0.5; Velocity (v = 2) is summed over each day's 24 hours.
        Assert.Equal({"Date_Time,G1-Volume,G1-Velocity", $"{Seed:MM/dd/yyyy HH:mm},1160.5,27900", $"{Seed.AddDays(1):MM/dd/yyyy HH:mm},3560.5,85500"}, File.ReadAllLines(csv))
        Finish(main)
    End Sub

    <Fact>
    Public Sub AggregateDialogWritesEverySampleWithNoAggregationAndNothingWithNoGroup()
        Dim main As frmFenreTia = Start()
        main.OpenDta(WriteBmd(Segs, Vars, 4))
        Dim csv As String = TempName(".csv")
        ' First every aggregation name is blank, then only SEG2 belongs to g2; the blank pass must
        ' be refused with a message and leave FileName empty.
        For Each groups As String() In {({"", "", ""}), ({"", "g2", ""})}
            Dim frm As New frmCalcAggregate(main.dta)
            frm.Show(main)
            Pump()
            For r As Integer = 0 To 2 : frm.dgSegments(1, r).Value = groups(r) : Next
            ' TEMP set to None is left out, so the output has only the G2-DO column.
            frm.dgVariables(1, 0).Value = "Arithmetic Mean" : frm.dgVariables(1, 1).Value = "None"
            ' With aggregation None each hourly sample is written as it is: four rows for hours 0
            ' to 3.
            frm.cboAggregation.Text = "None"
            ' Queued on both passes; the blank pass never reaches the file dialog, and both names
            ' are the same path, so whichever one the second pass takes gives the same file.
            FileNames.Enqueue("4|" & csv)
            frm.btnCalc.PerformClick()
            Assert.Equal(If(groups(1) = "", "", csv), frm.FileName)
        Next
        Assert.Contains("You must enter one or more Aggregation Names to identify how segments will be grouped.", Messages)
        ' Each row is SEG2's DO, 100t + 10.5, because g2 holds that segment alone.
        Assert.Equal({"Date_Time,G2-DO"}.Concat(Enumerable.Range(0, 4).Select(Function(t) $"{Seed.AddHours(t):MM/dd/yyyy HH:mm},{Value(t, 1, 0)}")), File.ReadAllLines(csv))
        Finish(main)
    End Sub

    <Fact>
    Public Sub AggregationSettingsSaveAndLoadByName()
        Dim main As frmFenreTia = Start()
        main.OpenDta(WriteBmd(Segs, Vars, 4))
        Dim frm As New frmCalcAggregate(main.dta)
        frm.Show(main)
        Pump()
        ' A unique name keeps these settings apart from any entry already stored.
        Dim name As String = "Test " & Guid.NewGuid.ToString("N")
        frm.dgSegments(1, 0).Value = "UPPER" : frm.dgSegments(1, 1).Value = "UPPER" : frm.dgSegments(1, 2).Value = ""
        frm.dgVariables(1, 0).Value = "Sum" : frm.dgVariables(1, 1).Value = "Median"
        frm.cboAggregation.Text = "Weeks"
        ' Answers the name prompt by typing the name and clicking OK, and the selection list shown
        ' on Load by choosing that name.
        Answer = Function(dlg)
                     If dlg.GetType Is GetType(Form) Then       ' the InputBox asking for the name
                         dlg.Controls.OfType(Of TextBox).Single.Text = name
                         dlg.Controls.OfType(Of Button).First(Function(b) b.Text = "OK").PerformClick()
                     ElseIf TypeOf dlg Is frmSelect Then
                         CType(dlg, frmSelect).lstItems.SelectedItem = name
                         Return DialogResult.OK
                     End If
                     Return Nothing
                 End Function
        frm.btnSave.PerformClick()
        ' Calls the private reset handler by reflection; after it SEG3's aggregation name is its
        ' own segment name, not the blank set above.
        GetType(frmCalcAggregate).GetMethod("lnkReset_Click", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(frm, {frm.lnkReset, EventArgs.Empty})
        Assert.Equal("SEG3", frm.dgSegments(1, 2).Value)
        frm.btnLoad.PerformClick()
        ' TestNull turns an empty cell's Nothing into "", so blank names compare equal.
        Assert.Equal({"UPPER", "UPPER", ""}, Enumerable.Range(0, 3).Select(Function(r) CStr(TestNull(frm.dgSegments(1, r).Value, ""))))
        ' The current cell is edited as soon as it is entered; ending that edit keeps the loaded value.
        frm.dgVariables.EndEdit()
        Assert.Equal({"Sum", "Median"}, {frm.dgVariables(1, 0).Value, frm.dgVariables(1, 1).Value})
        Assert.Equal("Weeks", frm.cboAggregation.Text)
        frm.Close()
        Finish(main)
    End Sub

End Class
