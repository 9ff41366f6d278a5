' Computes and shows the difference between two loaded data sources, always second minus first. A
' combo entry starting with "(" puts the virtual grid into calculated mode, where each cell is
' worked out on demand from lstDta(0) and lstDta(1); otherwise the grid shows one source's own
' values. ExtractDifferences clips the export to the time overlap of both sources and the date
' pickers, and writes a .BMD or .BMD2 file step by step, pairing steps by exact time. It then
' opens the new file through OpenDta. IsCancelled is shared: the export loops reset and poll it,
' and Application.DoEvents lets the combo handler set it mid-export.
Imports BMD2Net
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.Window

Partial Public Class frmFenreTia
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' True when the selected combo text begins with "(", meaning the grid shows differences
    ''' instead of one source's values.
    ''' </summary>
    Private IsCalculated As Boolean = False
    ''' <summary>
    ''' Set by the combo handler and polled once per time step by both export loops, which reset it
    ''' to False before they start.
    ''' </summary>
    Private IsCancelled As Boolean = False
    Private IsClosed As Boolean = False
    Private IsLoading As Boolean = False

    ''' <summary>
    ''' Ordered list of sources. Index 0 is the first file and index 1 the second, and every
    ''' difference is lstDta(1) minus lstDta(0).
    ''' </summary>
    Dim lstDta As New List(Of clsDataSource)


    ''' <summary>
    ''' Supplies the BMD_Optimization and BMD2_Optimization flags read during export.
    ''' </summary>
    Private Options As New clsOptions

    ''' <summary>
    ''' In calculated mode dta points at the first file, so time and name lookups use it. Otherwise
    ''' the combo index is used directly as a list index, so the combo order must match lstDta.
    ''' </summary>
    Private Sub cboDta_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboDta.SelectedIndexChanged
        IsCalculated = cboDta.Text.StartsWith("(")
        If cboDta.SelectedIndex = -1 Then
            dta = Nothing
        Else
            If IsCalculated Then dta = lstDta.Item(0) Else dta = lstDta.Item(cboDta.SelectedIndex)
        End If
        ' Stops any export loop that is running under DoEvents before the form is refreshed for
        ' the new source.
        IsCancelled = True
        RefreshForm()
    End Sub


    ''' <summary>
    ''' Virtual-mode handler where row r maps to step Jstart + r, Jstart being the step of
    ''' dtStarting in dta. For example, if the start date is step 10, row 0 shows step 10. Rows past
    ''' the last step are left empty.
    ''' </summary>
    Private Sub dgBMD_CellValueNeeded(sender As Object, e As DataGridViewCellValueEventArgs) Handles dgBMD.CellValueNeeded
        Try
            If Not dgBMD.Enabled Then Return
            If dta Is Nothing Then Return
            Dim Jstart As Integer = dta.TimeIndex(dtStarting.Value)
            If e.RowIndex + Jstart > dta.NumTimes() - 1 Then Return
            If e.ColumnIndex = 0 Then
                e.Value = dta.Time(e.RowIndex + Jstart)
            Else
                ' Single.MinValue is the value kept when the second file has no step for this row.
                Dim ConcVal As Single = Single.MinValue
                If IsCalculated Then
                    ' The same step index is read from both files, so rows pair by position from
                    ' the first file's start index, not by matching times.
                    If e.RowIndex + Jstart > lstDta(1).NumTimes() - 1 Then
                        ConcVal = Single.MinValue
                    Else
                        With lstDta(1)
                            ' The grid, like the export below, shows second file minus first.
                            ConcVal = .Conc(.VarIndex(SelectedVar), .SegmentIndex(SelectedSeg), e.RowIndex + Jstart) - dta.Conc(dta.VarIndex(SelectedVar), dta.SegmentIndex(SelectedSeg), e.RowIndex + Jstart)
                        End With
                    End If
                Else
                    With dta
                        ConcVal = .Conc(.VarIndex(SelectedVar), .SegmentIndex(SelectedSeg), e.RowIndex + Jstart)
                    End With
                End If
                ' Values this small would print as 0.000 in N3 format, so they use scientific
                ' notation. For example, 0.0001 shows as 1.000E-004, while 0.0012 shows as 0.001.
                If Math.Abs(ConcVal) < 0.0005 Then
                    e.Value = ConcVal.ToString("E3")
                Else
                    e.Value = ConcVal.ToString("N3")
                End If
            End If
        Catch ex As Exception
            ErrorMsg("", ex)
            ' Disabling the grid makes later calls return at the first check, so one failure gives
            ' one message instead of one per cell.
            dgBMD.Enabled = False
        End Try
    End Sub

    ''' <summary>
    ''' Builds the difference file from the two loaded sources over their shared period, then opens
    ''' the result. An early exit after the output is created closes it but skips OpenDta.
    ''' </summary>
    Private Sub ExtractDifferences(FileName As String)
        Try
            ' The start is the latest of both files' first times and dtStarting, and the end is
            ' the earliest of their last times and dtEnding. For example, files spanning days
            ' 0–100 and 10–80 with pickers set to 5 and 90 give days 10 to 80.
            Dim StartDate As Date = lstDta(0).Time(0)
            If lstDta(1).Time(0) > StartDate Then StartDate = lstDta(1).Time(0)
            If dtStarting.Value > StartDate Then StartDate = dtStarting.Value
            Dim EndDate As Date = lstDta(0).Time(lstDta(0).NumTimes() - 1)
            If lstDta(1).Time(lstDta(1).NumTimes() - 1) < EndDate Then EndDate = lstDta(1).Time(lstDta(1).NumTimes() - 1)
            If dtEnding.Value < EndDate Then EndDate = dtEnding.Value
            ' Exits before the progress bar is shown, although the Finally block still runs.
            If StartDate > EndDate Then WarningMsg("There is no overlapping time period for the two loaded files.") : Exit Sub

            With ProgressBar
                .Value = 0 : .Maximum = 100 : .Visible = True
                Cursor = Cursors.WaitCursor
            End With
            UpdateStatus("Extracting differences to " & FileName & "...")

            Dim NumSegs As Long = 0, NumVars As Long = 0, NumTimes As Long = 0, NumValues As Long = 0, MaxValues As Long = 0
            ' Counts equal to the first file's totals are treated below as everything being
            ' selected.
            GetNumSelected(NumSegs, NumVars, NumTimes, NumValues, MaxValues)
            If FileName.ToUpper.EndsWith(".BMD") Then

                ' Indices are steps in the first file, and the output gets EndingIndex −
                ' StartingIndex + 1 steps.
                Dim StartingIndex As Integer = lstDta(0).TimeIndex(StartDate)
                Dim EndingIndex As Integer = lstDta(0).TimeIndex(EndDate)
                Dim bmd As New clsBMD(FileName, True, 1970, False, EndingIndex - StartingIndex + 1, NumSegs, NumVars)
                With bmd
                    .BypassBoundsChecking = True
                    Dim Segs As New List(Of Integer)
                    ' With every segment selected the output keeps source order. Otherwise it uses
                    ' list-box selection order, resolved by name through dta.
                    If NumSegs = lstDta(0).NumSegments Then
                        For I As Long = 0 To NumSegs - 1
                            Segs.Add(I)
                        Next
                    Else
                        For I As Integer = 0 To lstSegments.SelectedIndices.Count - 1
                            Segs.Add(dta.SegmentIndex(lstSegments.SelectedItems(I)))
                        Next
                    End If
                    Dim Vars As New List(Of Integer)
                    If NumVars = lstDta(0).NumVars Then
                        For I As Long = 0 To NumVars - 1
                            Vars.Add(I)
                        Next
                    Else
                        For I As Integer = 0 To lstVariables.SelectedIndices.Count - 1
                            Vars.Add(dta.VarIndex(lstVariables.SelectedItems(I)))
                        Next
                    End If
                    ' Names, units and times all come from the first file.
                    For SegCounter As Long = 0 To NumSegs - 1
                        .SegmentName(SegCounter) = lstDta(0).SegmentName(Segs(SegCounter))
                    Next
                    For VarCounter As Long = 0 To NumVars - 1
                        .VarName(VarCounter) = lstDta(0).VarName(Vars(VarCounter))
                        .VarUnits(VarCounter) = lstDta(0).VarUnits(Vars(VarCounter))
                    Next
                    For J As Integer = StartingIndex To EndingIndex
                        .Time(J - StartingIndex) = lstDta(0).Time(J)
                    Next
                    Dim Jstart As Integer = lstDta(1).TimeIndex(StartDate)
                    ' A start time missing from the second file ends the export. The output file
                    ' has already been created at this point, and is closed.
                    If Jstart = -1 Then WarningMsg("Starting time could not be found in the second BMD file.") : .Close() : Exit Sub
                    Dim LastJPercent As Integer = 0
                    IsCancelled = False
                    ' Segment-by-variable buffer, reused for every step.
                    Dim ConcOut(NumSegs - 1, NumVars - 1) As Single
                    For J0 As Integer = StartingIndex To EndingIndex
                        ' Cancelling closes the file and skips opening it, as for BMD2 below.
                        If IsCancelled Then .Close() : Exit Sub
                        ' Reads one whole step as a segment-by-variable array. The Boolean is True
                        ' only for the first exported step.
                        Dim Conc1 = lstDta(0).Conc(J0, J0 = StartingIndex)
                        For SegCounter As Integer = 0 To Segs.Count - 1
                            For VarCounter = 0 To Vars.Count - 1
                                ConcOut(SegCounter, VarCounter) = Conc1(Segs(SegCounter), Vars(VarCounter))
                            Next
                        Next
                        ' J is the matching step in the second file. The times must be exactly
                        ' equal, or the export aborts and the file is closed.
                        Dim J As Integer = Jstart + J0 - StartingIndex
                        If lstDta(1).Time(J) <> lstDta(0).Time(J0) Then
                            WarningMsg("The times in the second BMD file are not the same as in the first.")
                            .Close()
                            Exit Sub
                        End If
                        ' Subtracts in place, so ConcOut changes from first-file values to second
                        ' minus first.
                        Dim Conc2 = lstDta(1).Conc(J, J0 = StartingIndex)
                        For SegCounter As Integer = 0 To Segs.Count - 1
                            For VarCounter = 0 To Vars.Count - 1
                                ConcOut(SegCounter, VarCounter) = Conc2(Segs(SegCounter), Vars(VarCounter)) - ConcOut(SegCounter, VarCounter)
                            Next
                        Next
                        .Conc(J0 - StartingIndex, False) = ConcOut
                        ' For example, step 50 of 200 gives 25. The bar and DoEvents are touched
                        ' only when this whole percent changes.
                        Dim J0Percent As Integer = CInt((J0 - StartingIndex) * 100 / (EndingIndex - StartingIndex + 1))
                        If J0Percent <> LastJPercent Then
                            ProgressBar.Value = J0Percent
                            Application.DoEvents()
                            LastJPercent = J0Percent
                        End If
                    Next
                    ' Optimization runs only when the option is on and the user confirms with OK.
                    If Options.BMD_Optimization Then
                        If WarningMsg("Do you want to optimize the file?") = DialogResult.OK Then
                            Debug.Print("Optimizing BMD...")
                            Dim sw As New Stopwatch
                            sw.Start()
                            bmd.Optimize()
                            Debug.Print("BMD optimize: " & sw.Elapsed.TotalSeconds)
                        End If
                    End If
                    bmd.Close()
                End With
            ElseIf FileName.ToUpper().EndsWith(".BMD2") Then
                ' Same overlap and selection logic as the BMD branch, written through clsBMD2 with
                ' frame calls instead of indexed steps.
                Dim StartingIndex As Integer = lstDta(0).TimeIndex(StartDate)
                Dim EndingIndex As Integer = lstDta(0).TimeIndex(EndDate)
                ' Variables picked one by one leave out Branch_Num and River Mile, which become
                ' segment metadata below, so the file holds only the others.
                If NumVars <> lstDta(0).NumVars Then NumVars = lstVariables.SelectedItems.Cast(Of String).Count(Function(n) n.ToUpper <> "BRANCH_NUM" And n.ToUpper <> "RIVER MILE")
                ' Progress events from bmd2 go to ProgressHandler while it writes.
                bmd2 = New clsBMD2(FileName, NumSegs, NumVars, EndingIndex - StartingIndex + 1, lstDta(0).SeedDate, Options.BMD2_Optimization)
                AddHandler bmd2.Progress, AddressOf ProgressHandler
                With bmd2

                    Dim Segs As New List(Of Integer)
                    If NumSegs = lstDta(0).NumSegments Then
                        For I As Long = 0 To NumSegs - 1
                            Segs.Add(I)
                        Next
                    Else
                        For I As Integer = 0 To lstSegments.SelectedIndices.Count - 1
                            Segs.Add(dta.SegmentIndex(lstSegments.SelectedItems(I)))
                        Next
                    End If
                    Dim Vars As New List(Of Integer)
                    ' When every variable is selected, all of them are written, including
                    ' Branch_Num and River Mile.
                    If NumVars = lstDta(0).NumVars Then
                        For I As Long = 0 To NumVars - 1
                            Vars.Add(I)
                        Next
                    Else
                        For I As Integer = 0 To lstVariables.SelectedIndices.Count - 1
                            Dim VariableNumber As Integer = dta.VarIndex(lstVariables.SelectedItems(I))
                            ' Branch_Num and River Mile are not written as variables. They become
                            ' segment metadata below.
                            If lstVariables.SelectedItems(I).ToUpper <> "BRANCH_NUM" And lstVariables.SelectedItems(I).ToUpper <> "RIVER MILE" Then
                                Vars.Add(VariableNumber)
                            End If
                        Next
                    End If
                    ' Metadata is read from step 0 of the first file, using dta's variable index.
                    For SegCounter As Long = 0 To NumSegs - 1
                        .SegmentName(SegCounter) = lstDta(0).SegmentName(Segs(SegCounter))
                        If lstDta(0).VarIndex("Branch_Num") <> -1 Then _
                            .SegmentMetaData(SegCounter, "BRANCH") = lstDta(0).Conc(dta.VarIndex("Branch_Num"), Segs(SegCounter), 0)
                        If lstDta(0).VarIndex("River Mile") <> -1 Then _
                            .SegmentMetaData(SegCounter, "RIVERMILE") = lstDta(0).Conc(dta.VarIndex("River Mile"), Segs(SegCounter), 0)
                    Next
                    For VarCounter As Int32 = 0 To Vars.Count - 1
                        .VariableName(VarCounter) = lstDta(0).VarName(Vars(VarCounter))
                        .VariableUnits(VarCounter) = lstDta(0).VarUnits(Vars(VarCounter))
                    Next
                    Dim Jstart As Integer = lstDta(1).TimeIndex(StartDate)
                    If Jstart = -1 Then WarningMsg("Starting time could not be found in the second BMD file.") : .Close() : Exit Sub
                    Dim LastJPercent As Integer = 0
                    ' Variable-by-segment, the transpose of the BMD buffer, as passed to
                    ' SetNextFrame.
                    Dim ConcOut(NumVars - 1, NumSegs - 1) As Single
                    IsCancelled = False
                    Dim LastJ0 As Integer = StartingIndex
                    ' Every SetNextFrame call falls between BeginFrames and EndFrames.
                    .BeginFrames()
                    Dim ConcAll As Single() = Nothing
                    ' With one segment and one variable, the whole first-file series is fetched
                    ' once and indexed by step in the loop.
                    If NumSegs = 1 And NumVars = 1 Then ConcAll = lstDta(0).Conc(Vars(0), Segs(0))
                    For J0 As Integer = StartingIndex To EndingIndex
                        If IsCancelled Then .Close() : Exit Sub
                        If Segs.Count = 1 And Vars.Count = 1 Then
                            ConcOut(0, 0) = ConcAll(J0)
                        Else
                            Dim Conc1 = lstDta(0).Conc(J0, J0 = StartingIndex)
                            For SegCounter As Integer = 0 To Segs.Count - 1
                                For VarCounter = 0 To Vars.Count - 1
                                    ConcOut(VarCounter, SegCounter) = Conc1(Segs(SegCounter), Vars(VarCounter))
                                Next
                            Next
                        End If
                        ' J is the matching step in the second file, and its time must equal the
                        ' first file's time exactly.
                        Dim J As Integer = Jstart + J0 - StartingIndex
                        If lstDta(1).Time(J) <> lstDta(0).Time(J0) Then
                            WarningMsg("The times in the second BMD file are not the same as in the first.")
                            .Close()
                            Exit Sub
                        End If
                        Dim Conc2 = lstDta(1).Conc(J, J0 = StartingIndex)
                        For SegCounter As Integer = 0 To Segs.Count - 1
                            For VarCounter = 0 To Vars.Count - 1
                                ConcOut(VarCounter, SegCounter) = Conc2(Segs(SegCounter), Vars(VarCounter)) - ConcOut(VarCounter, SegCounter)
                            Next
                        Next
                        .SetNextFrame(lstDta(0).Time(J0), ConcOut)
                        ' Counts in tenths of a percent and divides by 10 for the bar. For
                        ' example, step 50 of 200 gives 250, and the bar shows 25.
                        Dim J0Percent As Integer = CInt((J0 - StartingIndex) * 1000 / (EndingIndex - StartingIndex + 1))
                        If J0Percent <> LastJPercent Then
                            ProgressBar.Style = ProgressBarStyle.Blocks
                            ProgressBar.Value = CInt(J0Percent / 10)
                            Application.DoEvents()
                            LastJPercent = J0Percent
                            LastJ0 = J0
                        End If
                    Next
                    .EndFrames()
                    .Close()
                    ' Clearing bmd2 after Close leaves no finished writer referenced by the form.
                    bmd2 = Nothing
                End With
            End If
            ' Reached only when the export finished, so the new file becomes the loaded source.
            OpenDta(FileName)
        Catch ex As Exception
            ErrorMsg("", ex)
        Finally
            ' Runs on every path, including early exits and errors, restoring the bar and cursor.
            With ProgressBar
                .Value = 0 : .Maximum = 100 : .Visible = False
                Cursor = Cursors.Default
            End With
        End Try
    End Sub

End Class
