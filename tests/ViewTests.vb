Imports System.IO
Imports Xunit

''' <summary>Summary Report, Options, filters, Select All, Close and Exit, Help and the error window.</summary>
Public Class ViewTests

    ''' <summary>Opens the Summary Report from the View menu and returns the report it computes,
    ''' weighted by the flow variable when one is given.</summary>
    Private Shared Function Report(main As frmFenreTia, station As String, parameter As String, Optional flow As String = Nothing) As String
        ' The callback assigned to Answer receives the opened dialog, so html is filled inside
        ' that callback and stays Nothing if no dialog appears.
        Dim html As String = Nothing
        Answer = Function(frm)
                     Dim rpt As frmSummaryRpt = CType(frm, frmSummaryRpt)
                     ' The flow checkbox and flow variable are set before CreateReport runs, so
                     ' the report is weighted by that variable; when flow is Nothing the report is
                     ' left unweighted.
                     If flow IsNot Nothing Then rpt.chkFlowWeighted.Checked = True : rpt.cboFlow.Text = flow
                     html = rpt.CreateReport(station, parameter)
                     ' Returning Cancel closes the dialog once the report text has been captured.
                     Return DialogResult.Cancel
                 End Function
        ' The dialog opens during PerformClick, so html is already set when the next line returns
        ' it.
        main.mnuViewSummary.PerformClick()
        Return html
    End Function

    <Fact>
    Public Sub SummaryReportGivesStatisticsOfTheDateRange()
        Dim main As frmFenreTia = Start()
        main.OpenDta(WriteBmd(Segs, Vars, 5))
        ' Moving the start one hour past Seed drops hour 0, which leaves hours 1 to 4 of the five
        ' written times.
        main.dtStarting.Value = Seed.AddHours(1)
        Dim html As String = Report(main, "SEG2", "DO", "TEMP")
        ' Both dates are in the range: hours 1 to 4 hold 110.5 to 410.5, weighted by 111.5 to 411.5.
        Assert.Contains("Station: SEG2; Parameter: DO", html)
        Assert.Contains(">Count:</td><td align=""center"">4<", html)
        ' The mean is (110.5 + 210.5 + 310.5 + 410.5) / 4 = 260.5, and the median is the average
        ' of the middle pair, 210.5 and 310.5, which gives the same number.
        Assert.Contains(">Mean:</td><td align=""center"">260.500<", html)
        Assert.Contains(">Median:</td><td align=""center"">260.500<", html)
        Assert.Contains(">Max:</td><td align=""center"">410.500<", html)
        ' The weighted mean is the sum of value times weight over the sum of weights: 322483 /
        ' 1046 = 308.301.
        Assert.Contains(">Wtd Mean:</td><td align=""center"">308.301<", html)
        Finish(main)
    End Sub

    <Fact>
    Public Sub SummaryReportOfAllSegmentsHasOneRowEach()
        Dim main As frmFenreTia = Start()
        main.OpenDta(WriteBmd(Segs, Vars, 5))
        Dim html As String = Report(main, "(All Segments)", "TEMP")
        For s As Integer = 0 To 2
            ' Each segment s gets its own row, and the value is formatted with N3, so s = 0
            ' expects SEG1 next to 201.500.
            Assert.Contains($"<tr><td align=""center"">SEG{s + 1}</td><td align=""center"">{200.5 + 10 * s + 1:N3}</td>", html)
        Next
        Finish(main)
    End Sub

    <Fact>
    Public Sub SummaryReportComparesTheTwoFilesOfTheDifferences()
        Dim main As frmFenreTia = Start()
        Dim first As String = WriteBmd(Segs, Vars, 4)
        ' DO in the second file holds TEMP's values, so every difference is +1.
        Dim second As String = WriteBmd(Segs, {"TEMP", "DO"}, 4)
        main.OpenDta({first, second})
        main.mnuViewDifferences.PerformClick()
        Dim html As String = Report(main, "SEG1", "DO")
        Assert.Contains(Path.GetFileName(second), html)
        ' The two file columns differ by exactly 1, which matches the +1 shift set up in the
        ' second file.
        Assert.Contains(">Mean:</td><td align=""center"">150.500</td><td align=""center"">151.500<", html)
        ' A constant offset gives a perfect linear fit, so R^2 prints as 1.00 and the smallest
        ' difference is 1.000.
        Assert.Contains(">Coef Det (R^2):</td><td align=""center"" colspan=""2"">1.00<", html)
        Assert.Contains(">Minimum Difference:</td><td align=""center"" colspan=""2"">1.000<", html)
        Finish(main)
    End Sub

    <Fact>
    Public Sub OptionsApplyOnOkAndAreDroppedOnCancel()
        Dim main As frmFenreTia = Start()
        Answer = Function(frm)
                     CType(CType(frm, frmOptions).pgFenreTia.SelectedObject, clsOptions).BMD2_MaxThreads = 4
                     Return DialogResult.OK
                 End Function
        main.mnuFileOptions.PerformClick()
        ' Choosing OK in the dialog writes the edited option through to the BMD2 property.
        Assert.Equal("4", BMD2Net.clsBMD2.Property("MAXTHREADS"))
        Answer = Function(frm)
                     CType(CType(frm, frmOptions).pgFenreTia.SelectedObject, clsOptions).BMD2_MaxThreads = 8
                     Return DialogResult.Cancel
                 End Function
        main.mnuFileOptions.PerformClick()
        ' The value 8 was set before Cancel but was discarded, so the earlier value 4 remains.
        Assert.Equal("4", BMD2Net.clsBMD2.Property("MAXTHREADS"))
        Finish(main)
    End Sub

    <Fact>
    Public Sub FilterBoxAndFilterDialogNarrowTheLists()
        Dim main As frmFenreTia = Start()
        main.OpenDta(WriteBmd(Segs, Vars, 3))
        main.txtSegments.Text = "g2"
        ' The text box narrows the list to names containing the typed text, and "g2" still matches
        ' SEG2 despite the different case.
        Assert.Equal({"SEG2"}, main.lstSegments.Items.Cast(Of String))
        main.txtSegments.Text = ""
        Answer = Function(frm)
                     CType(frm, frmFilter).FilterString = "Units = 'mg/L' AND Name LIKE 'T*'"
                     Return DialogResult.OK
                 End Function
        main.btnVariables.PerformClick()
        ' Of the variables, only TEMP passes both the units condition and the name pattern.
        Assert.Equal({"TEMP"}, main.lstVariables.Items.Cast(Of String))
        Finish(main)
    End Sub

    <Fact>
    Public Sub SelectAllSelectsEverythingAndTheWholeRange()
        Dim main As frmFenreTia = Start()
        main.OpenDta(WriteBmd(Segs, Vars, 6))
        main.dtStarting.Value = Seed.AddHours(2)
        main.lnkSelectAll.PerformClick()
        Assert.Equal(3, main.lstSegments.SelectedItems.Count)
        Assert.Equal(2, main.lstVariables.SelectedItems.Count)
        ' Select All moves the start date back to Seed, undoing the two-hour offset set above.
        Assert.Equal(Seed, main.dtStarting.Value)
        ' The count of 36 values comes from 3 segments times 2 variables times 6 times, which is
        ' the full 100%.
        Assert.StartsWith("Number of Selected Segments: 3; Variables: 2; Times: 6; Values: 36 (100%)", main.StatusText.Text)
        Finish(main)
    End Sub

    <Fact>
    Public Sub CloseCloseAllAndExit()
        Dim main As frmFenreTia = Start()
        Dim a As String = WriteBmd(Segs, Vars, 2), b As String = WriteBmd(Segs, Vars, 2), c As String = WriteBmd(Segs, Vars, 2)
        main.OpenDta({a, b, c})
        main.cboDta.SelectedIndex = 1
        ' With index 1 selected, only the middle file b is closed, so a and c remain in their
        ' order.
        main.mnuFileClose.PerformClick()
        Assert.Equal({a, c}, main.cboDta.Items.Cast(Of String))
        main.mnuFileCloseAll.PerformClick()
        Assert.Empty(main.cboDta.Items)
        ' Close All empties the list and also clears the loaded data.
        Assert.Null(main.dta)
        main.OpenDta(a)
        main.Left = 37
        main.mnuFileExit.PerformClick()
        Pump()
        Assert.True(main.IsDisposed)
        ' On exit the form position is saved, and GetSetting reads back the Left value of 37
        ' stored under key X.
        Assert.Equal("37", GetSetting("FenreTia", "frmFenreTia", "X"))
        ' Closed files can be written again.
        File.Delete(a)
    End Sub

    <Fact>
    Public Sub AboutShowsNameAndVersionAndHelpFilesShipBesideTheProgram()
        Dim main As frmFenreTia = Start()
        Dim about As String = Nothing
        Answer = Function(frm)
                     ' Every label text on the About form is joined with "|" so that a single
                     ' comparison checks all of them in order.
                     about = String.Join("|", frm.Controls.OfType(Of Label).Select(Function(l) l.Text))
                     Return DialogResult.OK
                 End Function
        main.mnuHelpAbout.PerformClick()
        Assert.Equal("FenreTia|Version 1.0.0.0|Welneria Engineering", about)
        Dim folder As String = Path.GetDirectoryName(GetType(frmFenreTia).Assembly.Location)
        ' A PDF file starts with the %PDF header, which confirms the help file is a real PDF
        ' beside the assembly.
        Assert.StartsWith("%PDF", File.ReadAllText(Path.Combine(folder, "Help", "FenreTia.pdf")))
        Assert.Contains("Version 1.0.0", File.ReadAllText(Path.Combine(folder, "Help", "Version History-FenreTia.txt")))
        Finish(main)
    End Sub

    <Fact>
    Public Sub ErrorWindowShowsTheException()
        Dim main As frmFenreTia = Start()
        main.OpenDta(TempName(".bmd"))
        ' Opening a path that was never written must show the exception in the error window rather
        ' than throw into the test.
        Assert.Contains(Messages, Function(m) m.StartsWith("Error: System.IO.FileNotFoundException"))
        Finish(main)
    End Sub

End Class
