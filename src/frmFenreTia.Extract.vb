' Extracts a chosen subset of the open dataset `dta` (selected segments, selected variables and
' the dtStarting–dtEnding range) into a new BMD or BMD2 file, or into tab- or comma-delimited text
' by way of a temporary BMD file. The rest of the form's handling is here too: drag-and-drop
' opening, load/shown/closing lifecycle, selection counting and select-all, selection-change
' resets, and the aggregate and difference menu commands. The form-level IsCancelled flag is
' shared throughout: closing the form, changing the selection or clicking the Cancel link sets it,
' and each extraction loop checks it once per time step after Application.DoEvents lets those
' events run. IsLoading makes lst_SelectedIndexChanged ignore the selection changes that SelectAll
' makes in bulk.
Imports BMD2Net
Imports WRDB.Controls


Partial Public Class frmFenreTia
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The output format is chosen by extension. .bmd and .bmd2 are written directly to FileName
    ''' and then opened with OpenDta. .txt and .csv are first written to a temporary BMD, which is
    ''' then read back, written out as delimited text and deleted. Any exception goes to ErrorMsg,
    ''' and the Finally block always hides the progress bar and restores the cursor, even after the
    ''' early Exit Sub on a BMD2 cancel.
    ''' </summary>
    Friend Sub ExtractSelected(ByVal FileName As String, ByVal FileFormat As enumFileFormat)
        Dim numSegments As Long
        Dim numVariables As Long
        Dim numTimes As Long

        Try
            With ProgressBar
                .Value = 0
                .Maximum = 100
                .Visible = True
                Me.Cursor = Cursors.WaitCursor
            End With
            UpdateStatus("Extracting selected data to " & FileName & "...")
            Dim numValues As Long = 0
            Dim maxValues As Long = 0
            ' Segment and variable counts fall back to the full dataset counts when nothing is
            ' selected. numTimes includes both end dates.
            GetNumSelected(numSegments, numVariables, numTimes, numValues, maxValues)
            Dim Ext As String = System.IO.Path.GetExtension(FileName).ToUpper
            ' The extension is upper-cased, so "Out.Csv" also counts as delimited.
            Dim IsDelimited As Boolean = (Ext = ".TXT" Or Ext = ".CSV")

            ' The delimited pass at the end reopens TempFile as a BMD, so the temporary name has
            ' to end in .bmd for the first branch below to write it.
            Dim TempFile As String = CStr(IIf(IsDelimited, CreateTempFile("tmp", "bmd"), FileName))

            If TempFile.ToUpper.EndsWith(".BMD") Then

                Dim sw As New Stopwatch
                sw.Start()

                ' The file is created with the counts from GetNumSelected, so the index lists
                ' built below must hold exactly numSegments and numVariables entries.
                Dim bmd As New clsBMD(TempFile, True, 1970, False, numTimes, numSegments, numVariables)
                With bmd
                    .BypassBoundsChecking = True
                    ' Write global attributes

                    Dim StartingDateIndex As Integer = dta.TimeIndex(dtStarting.Value)
                    Dim EndingDateIndex As Integer = dta.TimeIndex(dtEnding.Value)

                    ' Maps output segment positions to dataset segment indices. When nothing is
                    ' selected, numSegments equals dta.NumSegments and the mapping is 0..n-1.
                    ' Otherwise each selected item is looked up by name, so choosing items 3, 6
                    ' and 8 of ten gives a three-entry list in selection order.
                    Dim lstSelectedSegments As New List(Of Integer)
                    If (numSegments = dta.NumSegments) Then
                        For i As Long = 0 To numSegments - 1
                            lstSelectedSegments.Add(CInt(i))
                        Next
                    Else
                        For i As Integer = 0 To lstSegments.SelectedIndices.Count - 1
                            lstSelectedSegments.Add(dta.SegmentIndex(lstSegments.SelectedItems(i)))
                        Next
                    End If

                    Dim lstSelectedVariables As New List(Of Integer)
                    If (numVariables = dta.NumVars) Then
                        For v As Long = 0 To numVariables - 1
                            lstSelectedVariables.Add(CInt(v))
                        Next
                    Else
                        For i As Integer = 0 To lstVariables.SelectedIndices.Count - 1
                            lstSelectedVariables.Add(dta.VarIndex(lstVariables.SelectedItems(i)))
                        Next
                    End If

                    ' Names and units are copied in selection order, so output column s describes
                    ' dataset segment lstSelectedSegments(s).
                    For s As Long = 0 To numSegments - 1
                        .SegmentName(s) = dta.SegmentName(lstSelectedSegments(s))
                    Next
                    For v As Long = 0 To numVariables - 1
                        .VarName(v) = dta.VarName(lstSelectedVariables(v))
                        .VarUnits(v) = dta.VarUnits(lstSelectedVariables(v))
                    Next
                    ' Times are rebased to start at zero. With a range of indices 5 to 9, dataset
                    ' times 5..9 land in output slots 0..4, which matches numTimes = 5.
                    For t As Integer = StartingDateIndex To EndingDateIndex
                        .Time(t - StartingDateIndex) = dta.Time(t)
                    Next


                    Dim LastPercent As Integer = 0
                    IsCancelled = False
                    ' One segment-by-variable buffer is allocated once and refilled at every step.
                    ' Note that the BMD2 branch uses the transposed variable-by-segment shape.
                    Dim minigrid(numSegments - 1, numVariables - 1) As Single
                    For time As Integer = StartingDateIndex To EndingDateIndex
                        If IsCancelled Then Exit For
                        ' Fetches the full segment-by-variable grid for this step. The second
                        ' argument is True only on the first step of the range.
                        Dim x(,) As Single = dta.Conc(time, time = StartingDateIndex)
                        For s As Integer = 0 To lstSelectedSegments.Count - 1
                            For v As Integer = 0 To lstSelectedVariables.Count - 1
                                minigrid(s, v) = x(lstSelectedSegments(s), lstSelectedVariables(v))
                            Next
                        Next
                        ' The buffer is written at the rebased step index, the same offset used
                        ' for .Time above.
                        .Conc(time - StartingDateIndex, False) = minigrid
                        ' Progress runs from 0 to 100 over the range. For indices 0 to 199 there
                        ' are 200 steps, so step 50 gives 25. The bar is updated and DoEvents
                        ' called only when the rounded percent changes.
                        Dim PercentComplete As Integer = Math.Round((time - StartingDateIndex) * 100.0 / (EndingDateIndex - StartingDateIndex + 1))
                        If PercentComplete <> LastPercent Then
                            ProgressBar.Value = PercentComplete
                            Application.DoEvents()
                            LastPercent = PercentComplete
                        End If
                    Next
                    Debug.Print("Write elapsed time: " & sw.Elapsed.TotalSeconds)
                    ' A cancelled loop also arrives here, so a partly written file can still be
                    ' optimized, is closed, and is then opened or converted like a complete one.
                    If Options.BMD_Optimization AndAlso WarningMsg("Do you want to optimize the file?") = Windows.Forms.DialogResult.OK Then
                        Debug.Print("Optimizing BMD...")
                        Dim sw2 As New Stopwatch
                        sw2.Start()
                        .Optimize()
                        Debug.Print("BMD optimize: " & sw2.Elapsed.TotalSeconds)
                    End If
                    ' The file is closed before the delimited pass or OpenDta reopens it.
                    .Close()
                    Debug.Print("Total elapsed time: " & sw.Elapsed.TotalSeconds)
                End With
            ElseIf TempFile.ToUpper.EndsWith(".BMD2") Then
                Dim sw As New Stopwatch
                sw.Start()
                ' The step counter and millisecond mark from the last progress print are used to
                ' compute the steps-per-second figure in the debug output.
                Dim lastElapsed As Single = 0.0

                ' Variables picked one by one leave out Branch_Num and River Mile, which become
                ' segment metadata below, so the file holds only the others.
                If numVariables <> dta.NumVars Then numVariables = lstVariables.SelectedItems.Cast(Of String).Count(Function(n) n.ToUpper <> "BRANCH_NUM" And n.ToUpper <> "RIVER MILE")
                ' bmd2 is stored outside this method and set back to Nothing after Close. Its
                ' Progress events are routed to ProgressHandler.
                bmd2 = New clsBMD2(TempFile, numSegments, numVariables, numTimes, dta.SeedDate, Options.BMD2_Optimization)
                AddHandler bmd2.Progress, AddressOf ProgressHandler
                With bmd2

                    ' Write global attributes

                    Dim StartingDateIndex As Integer = dta.TimeIndex(dtStarting.Value)
                    Dim EndingDateIndex As Integer = dta.TimeIndex(dtEnding.Value)


                    Dim lstSelectedSegments As New List(Of Integer)
                    If (numSegments = dta.NumSegments) Then
                        For i As Long = 0 To numSegments - 1
                            lstSelectedSegments.Add(CInt(i))
                        Next
                    Else
                        For i As Integer = 0 To lstSegments.SelectedIndices.Count - 1
                            lstSelectedSegments.Add(dta.SegmentIndex(lstSegments.SelectedItems(i)))
                        Next
                    End If

                    Dim lstSelectedVariables As New List(Of Integer)
                    ' When no variable or every variable is selected, numVariables still equals
                    ' dta.NumVars and this identity mapping keeps Branch_Num and River Mile as
                    ' ordinary variables.
                    If (numVariables = dta.NumVars) Then
                        For i As Long = 0 To numVariables - 1
                            lstSelectedVariables.Add(CInt(i))
                        Next
                    Else
                        For i As Integer = 0 To lstVariables.SelectedIndices.Count - 1
                            Dim v As Integer = dta.VarIndex(lstVariables.SelectedItems(i))
                            ' This uses the same case-insensitive name test as the count
                            ' adjustment above, so the list length matches the numVariables the
                            ' file was created with.
                            If lstVariables.SelectedItems(i).ToUpper <> "BRANCH_NUM" And lstVariables.SelectedItems(i).ToUpper <> "RIVER MILE" Then
                                lstSelectedVariables.Add(v)
                            End If
                        Next
                    End If

                    For s As Long = 0 To numSegments - 1
                        .SegmentName(s) = dta.SegmentName(lstSelectedSegments(s))
                        ' When the dataset has these variables, each output segment gets their
                        ' values at time index 0, stored as text metadata under BRANCH and
                        ' RIVERMILE.
                        If dta.VarIndex("Branch_Num") <> -1 Then
                            .SegmentMetaData(s, "BRANCH") = CStr(dta.Conc(dta.VarIndex("Branch_Num"), lstSelectedSegments(s), 0))
                        End If
                        If dta.VarIndex("River Mile") <> -1 Then
                            .SegmentMetaData(s, "RIVERMILE") = CStr(dta.Conc(dta.VarIndex("River Mile"), lstSelectedSegments(s), 0))
                        End If
                    Next
                    For v As Integer = 0 To lstSelectedVariables.Count - 1
                        .VariableName(v) = dta.VarName(lstSelectedVariables(v))
                        .VariableUnits(v) = dta.VarUnits(lstSelectedVariables(v))
                    Next

                    Dim LastPercent As Integer = 0
                    ' The buffer is variable-by-segment here, the shape passed to SetNextFrame.
                    Dim minigrid(numVariables - 1, numSegments - 1) As Single
                    IsCancelled = False
                    Dim lastProgress As Integer = StartingDateIndex

                    ' Frames are appended in sequence between BeginFrames and EndFrames, and each
                    ' carries its own timestamp, so no rebased index is needed.
                    .BeginFrames()
                    Dim oneVar() As Single = Nothing
                    ' With one segment and one variable, the whole time series is read once and
                    ' then indexed by the absolute time index. This avoids fetching a full grid at
                    ' every step.
                    If numSegments = 1 And numVariables = 1 Then
                        oneVar = dta.Conc(lstSelectedVariables(0), lstSelectedSegments(0))
                    End If

                    For time As Integer = StartingDateIndex To EndingDateIndex
                        ' On cancel the file is closed without EndFrames and the method returns at
                        ' once, so neither the delimited pass nor OpenDta runs. The Finally block
                        ' still resets the progress bar.
                        If IsCancelled Then .Close() : Debug.Print("Aborted--elapsed time: " & sw.Elapsed.TotalSeconds) : Exit Sub
                        If lstSelectedSegments.Count = 1 And lstSelectedVariables.Count = 1 Then
                            minigrid(0, 0) = oneVar(time)
                        Else
                            Dim x(,) As Single = dta.Conc(time, time = StartingDateIndex)
                            For s As Integer = 0 To lstSelectedSegments.Count - 1
                                For v As Integer = 0 To lstSelectedVariables.Count - 1
                                    minigrid(v, s) = x(lstSelectedSegments(s), lstSelectedVariables(v))
                                Next
                            Next
                        End If

                        .SetNextFrame(dta.Time(time), minigrid)
                        Application.DoEvents()
                        ' Progress is counted in tenths of a percent. For 1000 steps, step 123
                        ' gives 123, which shows as 12 on the bar, so the debug line can print up
                        ' to 1000 times.
                        Dim PercentComplete As Integer = Math.Round((time - StartingDateIndex) * 1000.0 / (EndingDateIndex - StartingDateIndex + 1))
                        If PercentComplete <> LastPercent Then
                            ProgressBar.Style = ProgressBarStyle.Blocks
                            ProgressBar.Value = Math.Round(PercentComplete / 10)
                            Application.DoEvents()
                            LastPercent = PercentComplete

                            Debug.Print("{0:0.0} percent complete; {1:0.0} seconds elapsed; {2:0.0} time steps per second", PercentComplete / 10, sw.ElapsedMilliseconds / 1000, (time - lastProgress) * 1000.0 / (sw.ElapsedMilliseconds - lastElapsed))
                            lastElapsed = sw.ElapsedMilliseconds
                            lastProgress = time
                        End If
                    Next
                    .EndFrames()
                    .Close()
                    bmd2 = Nothing
                    Debug.Print("Elapsed time: " & sw.ElapsedMilliseconds / 1000)
                End With
            End If

            If IsDelimited Then
                UpdateStatus("Saving to " & FileName & "...")
                ' Reopens the temporary file for reading with zero sizes. NumTimes, NumSegments
                ' and NumVars then come from the file itself.
                Dim bmd As New clsBMD(TempFile, False, 1970, False, 0, 0, 0)
                Dim SW As New IO.StreamWriter(FileName)
                ' .TXT gets a tab delimiter and anything else (here .CSV) gets a comma.
                Dim Delimiter As String = CStr(IIf(FileName.ToUpper.EndsWith(".TXT"), vbTab, ","))
                With bmd
                    .BypassBoundsChecking = True
                    ' Write global attributes
                    If FileFormat = enumFileFormat.WRDB Then
                        SW.WriteLine(String.Format("Date_Time{0}Station_ID{0}PCode{0}Result", Delimiter))
                    ElseIf FileFormat = enumFileFormat.R Then
                        SW.Write(String.Format("Date_Time{0}Station_ID", Delimiter))
                        For v As Integer = 0 To .NumVars - 1
                            SW.Write(Delimiter & .VarName(v))
                        Next
                        SW.WriteLine()
                    Else
                        SW.Write("Date_Time")
                        For s As Integer = 0 To .NumSegments - 1
                            For v As Integer = 0 To .NumVars - 1
                                SW.Write(Delimiter & .SegmentName(s) & "-" & .VarName(v))
                            Next
                        Next
                        SW.WriteLine()
                    End If
                    Dim LastPercent As Integer = 0
                    IsCancelled = False
                    For time As Integer = 0 To .NumTimes - 1
                        If IsCancelled Then Exit For
                        If FileFormat = enumFileFormat.WRDB Then
                            For s As Integer = 0 To .NumSegments - 1
                                For v As Integer = 0 To .NumVars - 1
                                    ' The arguments are {0} delimiter, {1} time, {2} segment, {3}
                                    ' variable and {4} value. A row reads like "01/02/2000
                                    ' 13:00,Seg1,DO,7.5". Values are read in variable, segment,
                                    ' time order.
                                    SW.WriteLine(StringFormat("{1:MM/dd/yyyy HH:mm}{0}{2}{0}{3}{0}{4}", Delimiter, .Time(time), .SegmentName(s), .VarName(v), .Conc(v, s, time)))
                                Next
                            Next
                        ElseIf FileFormat = enumFileFormat.R Then
                            For s As Integer = 0 To .NumSegments - 1
                                SW.Write(StringFormat("{1:MM/dd/yyyy HH:mm}{0}{2}", Delimiter, .Time(time), .SegmentName(s)))
                                For v As Integer = 0 To .NumVars - 1
                                    SW.Write(StringFormat("{0}{1}", Delimiter, .Conc(v, s, time)))
                                Next
                                SW.WriteLine()
                            Next
                        Else
                            SW.Write(.Time(time).ToString("MM/dd/yyyy HH:mm"))
                            For s As Integer = 0 To .NumSegments - 1
                                For v As Integer = 0 To .NumVars - 1
                                    SW.Write(Delimiter & .Conc(v, s, time))
                                Next
                            Next
                            SW.WriteLine()
                        End If
                        ' The percent is based on the step position out of NumTimes. Unlike the
                        ' write loops, it is not offset by a starting index.
                        Dim PercentComplete As Integer = Math.Round(time * 100.0 / .NumTimes)
                        If PercentComplete <> LastPercent Then
                            ProgressBar.Value = PercentComplete
                            Application.DoEvents()
                            LastPercent = PercentComplete
                        End If
                    Next
                    ' Also reached after a cancel, in which case the text file holds only the rows
                    ' written so far. The temporary BMD is deleted only after both files are
                    ' closed.
                    SW.Close()
                    .Close()
                    My.Computer.FileSystem.DeleteFile(TempFile)

                End With
            Else
                ' Directly written BMD and BMD2 output is loaded into the form straight away.
                OpenDta(TempFile)
            End If

        Catch ex As Exception
            ErrorMsg("", ex)
        Finally
            With ProgressBar
                .Value = 0
                .Maximum = 100
                .Visible = False
                Me.Cursor = Cursors.Default
            End With
        End Try
    End Sub

    ''' <summary>
    ''' All dropped paths go to OpenDta together, including any whose extension DragOver did not
    ''' check for.
    ''' </summary>
    Private Sub frmFenreTia_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragDrop
        Dim files() As String = DirectCast(e.Data.GetData(DataFormats.FileDrop), String())
        OpenDta(files)
    End Sub

    ''' <summary>
    ''' Copy is allowed if at least one dropped file has a .bmd, .bmd2 or .hyd extension in any
    ''' letter case. Otherwise the drop is refused.
    ''' </summary>
    Private Sub frmFenreTia_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragOver
        e.Effect = DragDropEffects.None
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            Dim files() As String = DirectCast(e.Data.GetData(DataFormats.FileDrop), String())
            For Each file As String In files
                Select Case System.IO.Path.GetExtension(file).ToUpper
                    Case ".BMD", ".BMD2", ".HYD"
                        e.Effect = DragDropEffects.Copy
                    Case Else ' Do nothing

                End Select
            Next
        End If
    End Sub

    ''' <summary>
    ''' Closes every open dataset through the menu command, then saves the window position under the
    ''' same key that Load reads.
    ''' </summary>
    Private Sub frmFenreTia_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        mnuFileCloseAll.PerformClick()
        SaveWindowPos("FenreTia", Me)
    End Sub

    ''' <summary>
    ''' Setting IsCancelled makes any running extraction loop stop at its next per-step check, which
    ''' comes after DoEvents.
    ''' </summary>
    Private Sub frmFenreTia_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        IsCancelled = True
        IsClosed = True
    End Sub

    ''' <summary>
    ''' Registers this form as FenreTiaForm, restores the saved size and position, and wraps the
    ''' dgBMD grid in a DGVEditor.
    ''' </summary>
    Private Sub frmFenreTia_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        FenreTiaForm = Me
        ' Restore size and location
        GetWindowPos("FenreTia", Me)
        dgvBMD = New DGVEditor(dgBMD, Nothing, Nothing, Nothing)
    End Sub

    Private Sub frmFenreTia_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' Parse command line arguments and act accordingly
        Dim Msg As String = ("If you want to run FenreTia from the command line to automate data processing, you must include only the path to a single input file having the extension .FENRETIA. If the path contains spaces, it must be enclosed in quotes.\n\nThe .FENRETIA text file contains commands that you wish to execute as follows:\n\n[General]\nINPUT=<name of BMD, BMD2, or HYD file to open>\nOUTPUT=<name of BMD, BMD2, TXT, or CSV file to save output to>\nSEGMENTS=<comma-separated list of segment names to extract; if missing will extract all>\nVARIABLES=<comma-separated list of variable names to extract; if missing will extract all>\nDATES=<comma-separated pair of beginning and ending dates to extract; if missing will extract all>\nOPERATION=EXTRACT|AGGREGATE <only if enter AGGREGATE, include following entries>\n[LastBatch]\ndgSegments=<semicolon and comma separated list of segments and aggregation names>\ndgVariables=<semicolon and comma separated list of variables and aggregation types>\ncboWeightingVar=<name of weighting variable>\ncboAggregation=<aggregation period>\ncboMonth1=<first month in growing season (if applicable)>\ncboDay1=<first day in growing season (if applicable)>\ncboMonth2=<last month in growing season (if applicable)>\ncboDay2=<last day in growing season (if applicable)>\ncboAssignedDateTime=<date-time assignment option>").Replace("\n", vbCrLf)
        ' With no arguments, the Open dialog is shown. With one argument, it must be an existing
        ' .fenretia file to run as a batch. Anything else shows the usage message.
        Select Case My.Application.CommandLineArgs.Count
            Case 0
                mnuFileOpen.PerformClick()
            Case 1
                Dim BatchName As String = My.Application.CommandLineArgs(0)
                ' The extension test is case-insensitive, and the file must exist.
                If System.IO.Path.GetExtension(BatchName).ToLower = ".fenretia" AndAlso My.Computer.FileSystem.FileExists(BatchName) Then
                    RunBatch(My.Application.CommandLineArgs(0), True)
                Else
                    WarningMsg(Msg)
                End If
            Case Else
                WarningMsg(Msg)
        End Select
    End Sub

    ''' <summary>
    ''' Whenever a list has no selection, the whole dataset count is used. numTimes includes both
    ''' ends, so indices 10 through 14 give 5. numValues uses list item counts: 3 selected segments,
    ''' no selected variables out of 4 items, and 5 times give 3*4*5 = 60. maxValues is the full
    ''' dataset size.
    ''' </summary>
    Friend Sub GetNumSelected(ByRef numSegments As Long, ByRef numVariables As Long, Optional ByRef numTimes As Long = 0, Optional ByRef numValues As Long = 0, Optional ByRef maxValues As Long = 0)
        With lstSegments
            numSegments = dta.NumSegments
            If .SelectedItems.Count > 0 Then
                numSegments = .SelectedItems.Count
            End If
        End With
        With lstVariables
            numVariables = dta.NumVars
            If .SelectedItems.Count > 0 Then
                numVariables = .SelectedItems.Count
            End If
        End With
        numTimes = dta.TimeIndex(dtEnding.Value) - dta.TimeIndex(dtStarting.Value) + 1
        numValues = IIf(lstSegments.SelectedItems.Count = 0, lstSegments.Items.Count, lstSegments.SelectedItems.Count) * IIf(lstVariables.SelectedItems.Count = 0, lstVariables.Items.Count, lstVariables.SelectedItems.Count) * numTimes
        maxValues = dta.NumSegments * dta.NumVars * dta.NumTimes
    End Sub

    ''' <summary>
    ''' The link also acts as a Cancel button. While its text is "Cancel", it sets the flag and
    ''' tells the dataset to stop instead of selecting everything.
    ''' </summary>
    Private Sub lnkSelectAll_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkSelectAll.Click
        If lnkSelectAll.Text = "Cancel" Then
            IsCancelled = True
            dta.Cancel()
        Else
            SelectAll()
        End If
    End Sub

    ''' <summary>
    ''' IsLoading stays True while items and dates change, so the change handler does nothing during
    ''' the bulk selection, and the status, graph and data are reset once at the end. Each list is
    ''' hidden while being filled and scrolled back to the top. Both lists need at least one item,
    ''' because item 0 is read afterwards.
    ''' </summary>
    Friend Sub SelectAll()

        If dta Is Nothing Then Exit Sub
        IsLoading = True
        For Each list As ListBox In {lstSegments, lstVariables}
            list.Visible = False
            For i As Integer = 0 To list.Items.Count - 1
                list.SetSelected(i, True)
            Next
            list.TopIndex = 0
            list.Visible = True

        Next
        If dta.NumTimes > 0 Then
            dtStarting.Value = dta.Time(0)
            dtEnding.Value = dta.Time(dta.NumTimes - 1)
        End If

        IsLoading = False
        SelectedSeg = lstSegments.Items(0)
        SelectedVar = lstVariables.Items(0)
        UpdateStatus("")
        ResetGraph()
        ResetData()
    End Sub

    ''' <summary>
    ''' Shared by both lists and both date pickers. Any user change cancels running work, clears the
    ''' status, graph and data, and records the first selected segment and variable, or 0 when none
    ''' is selected.
    ''' </summary>
    Private Sub lst_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstSegments.SelectedIndexChanged, lstVariables.SelectedIndexChanged, dtStarting.ValueChanged, dtEnding.ValueChanged
        If Not IsLoading Then
            IsCancelled = True
            UpdateStatus("")
            ResetGraph()
            ResetData()
            SelectedSeg = 0
            If lstSegments.SelectedIndices.Count > 0 Then SelectedSeg = lstSegments.SelectedItems(0)
            SelectedVar = 0
            If lstVariables.SelectedIndices.Count > 0 Then SelectedVar = lstVariables.SelectedItems(0)
        End If
    End Sub


    Private Sub mnuExtractAggregated_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuExtractAggregated.Click
        Try
            If dta Is Nothing Then Exit Sub
            ' Aggregation is refused for computed datasets. The dialog itself does the work, and
            ' its result is not used here.
            If IsCalculated Then
                WarningMsg("You cannot aggregate data from a computed dataset.")
                Exit Sub
            End If

            Dim aggregationOptions As New frmCalcAggregate(dta)
            If aggregationOptions.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            End If
            aggregationOptions.Dispose()
            aggregationOptions = Nothing
            UpdateStatus("")
        Catch ex As Exception
            ErrorMsg("", ex)
        End Try
    End Sub

    Private Sub mnuExtractDifferences_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuExtractDifferences.Click
        Try
            ' Requires exactly two open datasets of the same DataType with equal segment and
            ' variable counts. The numbers of times are not compared.
            If lstDta.Count <> 2 Then
                WarningMsg("This feature is intended to compute the differences between the first and second file over the overlapping time period. You must have exactly two open files to use this feature.")
                Exit Sub
            End If
            If lstDta(0).DataType <> lstDta(1).DataType Then
                WarningMsg("Both files must be of the same type (BMD or BMD2).")
                Exit Sub
            End If
            Dim NotCompatible As Boolean = False
            If lstDta(1).NumSegments <> lstDta(0).NumSegments OrElse lstDta(1).NumVars <> lstDta(0).NumVars Then NotCompatible = True
            If NotCompatible Then
                WarningMsg("Unable to compare files because the numbers of segments and variables are not identical.")
                Exit Sub
            End If

            Dim sfd As New SaveFileDialog
            With sfd
                .AddExtension = True
                .CheckPathExists = True
                .DefaultExt = "bmd"
                .Filter = "Binary Modeling Data|*.bmd|Binary Modeling Data Version 2|*.bmd2"
                If .ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                    ' Choose is 1-based, so filter 1 gives "bmd" and filter 2 gives "bmd2".
                    ' ChangeExtension then forces that extension, so "out.txt" saved under filter
                    ' 2 becomes "out.bmd2".
                    Dim Ext As String = CStr(Choose(.FilterIndex, "bmd", "bmd2"))
                    Dim FileName As String = System.IO.Path.ChangeExtension(.FileName, Ext)
                    ExtractDifferences(FileName)
                End If
            End With
            sfd.Dispose()
            sfd = Nothing

        Catch ex As Exception
            ErrorMsg("", ex)
        Finally
            ' The progress bar, status and cursor are reset whether ExtractDifferences finished,
            ' threw, or was never called.
            ProgressBar.Visible = False
            UpdateStatus("")

            Me.Cursor = Cursors.Default
        End Try

    End Sub

End Class
