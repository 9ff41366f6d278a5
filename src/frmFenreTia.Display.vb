' Drives the main form's display of the open dataset `dta`. Typed filters rebuild the segment and
' variable lists, and `ResetTab` then redraws whichever tab is showing: the info tree, a line
' chart or a data grid. The chart loop calls `Application.DoEvents`, so other handlers can run
' during it; `ResetTab` raises `IsCancelled` to stop an earlier loop, and `ResetGraph` and
' `UpdateStatus` lower it again. When exactly two compatible files are loaded, a difference entry
' can be added. In that mode (`IsCalculated`) the chart plots the second file minus the first.
' `RunBatch` replays an extract or aggregate job from an ini-style batch file.
#Region "Imports statements"
Imports System.ComponentModel
#End Region
Partial Public Class frmFenreTia
    Inherits System.Windows.Forms.Form

#Region "Private variables"
#End Region

#Region "Form event handlers"
    ''' <summary>
    ''' Enables the difference menu only for exactly two datasets that share data type, segment
    ''' count and variable count, both have times, and both start at the same time. The combo must
    ''' also hold exactly two entries, so the menu turns off once the difference entry has been
    ''' added.
    ''' </summary>
    Private Sub EnableDifferences()
        If lstDta.Count = 2 AndAlso
           lstDta(0).DataType = lstDta(1).DataType AndAlso
           lstDta(0).NumSegments = lstDta(1).NumSegments AndAlso
           lstDta(0).NumVars = lstDta(1).NumVars AndAlso
           lstDta(0).NumTimes > 0 AndAlso lstDta(1).NumTimes > 0 AndAlso
           lstDta(0).Time(0) = lstDta(1).Time(0) AndAlso
           cboDta.Items.Count = 2 Then
            mnuViewDifferences.Enabled = True
        Else
            mnuViewDifferences.Enabled = False
        End If
    End Sub

    Private Sub CreateDifferencesDataset()
        ' Adding the third entry makes the combo count 3, so the `EnableDifferences` call below
        ' disables the menu and the entry cannot be added twice.
        cboDta.Items.Add("(Difference between two BMD files)")
        cboDta.SelectedIndex = 2
        EnableDifferences()
    End Sub

    ''' <summary>
    ''' At 100 percent the one-argument `WriteProgress` form is used; below that, the status and the
    ''' percent out of 100 are passed.
    ''' </summary>
    Private Sub ProgressHandler(ByVal Status As String, ByVal PercentComplete As Integer)
        If PercentComplete = 100 Then
            Call WriteProgress(Me)
        Else
            Call WriteProgress(Me, PercentComplete, 100, Status)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the lists, dates and current tab from `dta`. `IsLoading` stays True for the whole
    ''' rebuild.
    ''' </summary>
    Private Sub RefreshForm()
        Me.SuspendLayout()

        IsLoading = True

        tvInfo.Nodes.Clear()
        tvInfo.Refresh()

        ResetData()

        lstSegments.SuspendLayout()
        With lstSegments.Items
            .Clear()
            If Not dta Is Nothing Then
                Dim SegName As String
                For Each SegName In dta.SegmentNames
                    ' A blank filter keeps every name. Otherwise the match is a case-insensitive
                    ' substring test via `Like "*text*"`: a filter of "no" keeps "NO3". Characters
                    ' such as ?, # and [ typed in the box keep their `Like` meaning.
                    If txtSegments.Text.Trim = "" Or
                       (SegName.ToUpper Like "*" & txtSegments.Text.ToUpper & "*") Then
                        .Add(SegName)
                    End If
                Next
            End If
        End With
        ' Selecting the first item makes `lstSegments.Text` non-empty, so `SelectedSeg` holds that
        ' name; with no items it gets an empty string.
        If lstSegments.Items.Count > 0 Then lstSegments.SelectedIndex = 0
        lstSegments.ResumeLayout()

        SelectedSeg = lstSegments.Text

        lstVariables.Items.Clear()
        If Not dta Is Nothing Then
            For IVar As Long = 0 To dta.NumVars - 1
                If txtVariables.Text.Trim = "" Or
                   (dta.VarName(IVar).ToUpper Like "*" & txtVariables.Text.ToUpper & "*") Then
                    lstVariables.Items.Add(dta.VarName(IVar))
                End If
            Next
        End If
        If lstVariables.Items.Count > 0 Then lstVariables.SelectedIndex = 0
        SelectedVar = lstVariables.Text

        If Not dta Is Nothing Then
            ' Dates default to today and are replaced by the dataset's range when it has any
            ' times.
            dtStarting.Value = Now.Date
            dtEnding.Value = Now.Date
            If Not dta Is Nothing AndAlso dta.NumTimes > 0 Then
                dtStarting.Value = dta.Time(0)
                If IsCalculated Then
                    ' In difference mode the end date is capped by the shorter file. With 100 and
                    ' 80 times, the end becomes `dta.Time(79)`.
                    dtEnding.Value = dta.Time(Math.Min(lstDta(0).NumTimes, lstDta(1).NumTimes) - 1)
                Else
                    dtEnding.Value = dta.Time(dta.NumTimes - 1)
                End If
            End If
        End If

        ' Loading is cleared before `UpdateStatus` and `ResetTab`, so they run with the finished
        ' lists and dates.
        IsLoading = False
        Call UpdateStatus()
        ResetTab()

        Me.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Rebuilds the grid only while the data tab (index 2) is showing; with no dataset the grid is
    ''' hidden.
    ''' </summary>
    Private Sub ResetData()
        Try
            If Not TabControl1.SelectedIndex = 2 Then Exit Sub
            If dta Is Nothing Then
                dgBMD.Visible = False
                Exit Sub
            End If
            dgBMD.Visible = True

            With dta
                dgBMD.Rows.Clear()
                ' Row count is the span of time indices between the two date pickers, inclusive
                ' and never negative. Start index 10 and end index 19 give 10 rows; an end before
                ' the start gives 0.
                dgvBMD.SetHeadings("Date-Time~Value", False, CInt(Math.Max(.TimeIndex(dtEnding.Value) - .TimeIndex(dtStarting.Value) + 1, 0)), True)
                dgBMD.Columns(0).DefaultCellStyle.Format = MyDateTimeFormat()
                dgBMD.Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                dgBMD.Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                dgBMD.ReadOnly = True
            End With
        Catch ex As Exception
            ' Failures are shown through `ErrorMsg` rather than passed to the caller.
            Call ErrorMsg("", ex)
        End Try
    End Sub

    Private Sub ResetGraph()
        Try
            ' The chart is hidden first so it stays hidden on every early exit: wrong tab, no
            ' data, or an unknown segment or variable.
            chtBMD.Hide()
            If Not TabControl1.SelectedIndex = 1 Or dta Is Nothing Then Exit Sub
            With dta
                With ProgressBar
                    .Value = 0
                    .Maximum = 100
                    .Visible = True
                End With
                Call UpdateStatus("Retrieving data...")
                Dim sw As New Stopwatch : sw.Start()
                chtBMD.Legends.Clear() : chtBMD.Series.Clear()
                Dim sData As New DataVisualization.Charting.Series(lstVariables.Text)
                sData.MarkerStyle = DataVisualization.Charting.MarkerStyle.None
                sData.ChartType = DataVisualization.Charting.SeriesChartType.Line
                Dim segIndex As Integer = .SegmentIndex(lstSegments.Text)
                Dim varIndex As Integer = .VarIndex(lstVariables.Text)
                ' This exit still runs the `Finally` block, which hides the progress bar and
                ' restores the status text.
                If segIndex = -1 Or varIndex = -1 Then Exit Sub
                Dim tBegIndex As Long = .TimeIndex(dtStarting.Value)
                Dim tEndIndex As Long = .TimeIndex(dtEnding.Value)
                Dim tIncrement As Long = Math.Max(1, (tEndIndex - tBegIndex) / 1000)
                tIncrement = 1
                Dim i As Integer = 0
                ' Cleared here so only a later `ResetTab` or other setter of `IsCancelled` stops
                ' this loop.
                IsCancelled = False
                Dim sw1 As New Stopwatch : sw1.Start()
                Dim concs() As Single = .Conc(varIndex, segIndex)
                Dim secondConcs() As Single = Nothing
                ' In difference mode the same variable and segment are read from the second file,
                ' and each point is second minus first.
                If IsCalculated Then secondConcs = lstDta(1).Conc(varIndex, segIndex)
                For itime As Long = tBegIndex To tEndIndex Step tIncrement
                    If IsCancelled Then
                        Exit For
                    ElseIf IsCalculated Then
                        ' Time steps beyond the second file's last time are skipped, and x values
                        ' come from the second file's times.
                        If itime <= lstDta(1).NumTimes - 1 Then
                            sData.Points.AddXY(lstDta(1).Time(itime), secondConcs(itime) - concs(itime))
                        End If
                    Else
                        sData.Points.AddXY(.Time(itime), concs(itime))
                    End If
                    ' Percent of the range done. Begin 0 and end 199 give 200 steps, so itime 100
                    ' gives 100*100/200 = 50.
                    Dim percentComplete As Integer = (itime - tBegIndex) * 100 / (tEndIndex - tBegIndex + 1)
                    ' The bar is updated and events pumped only when the percent changes, at most
                    ' about 100 times. This lets a tab change set `IsCancelled` mid-loop.
                    If percentComplete <> i Then
                        Me.ProgressBar.Value = percentComplete
                        Application.DoEvents()
                        i = percentComplete
                    End If
                Next
                sData.XValueType = DataVisualization.Charting.ChartValueType.DateTime
                chtBMD.Series.Add(sData)
                chtBMD.Legends.Clear()
                With chtBMD.ChartAreas(0)
                    ' `Choose` picks `AxisX` for 1 and `AxisY` for 2, so both axes get the same
                    ' styling. The y title is the variable text, or the first list item when none
                    ' is selected.
                    For Each iaxis As Integer In {1, 2}
                        With CType(Choose(iaxis, .AxisX, .AxisY), DataVisualization.Charting.Axis)
                            .Title = CStr(Choose(iaxis, "Date-Time", IIf(lstVariables.SelectedIndex = -1, lstVariables.Items(0), lstVariables.Text)))
                            .TitleFont = New System.Drawing.Font("Segoe UI", 12)
                            .MajorGrid.LineDashStyle = DataVisualization.Charting.ChartDashStyle.Dash
                            .MajorGrid.LineColor = Drawing.Color.Gray
                            .MajorTickMark.TickMarkStyle = DataVisualization.Charting.TickMarkStyle.AcrossAxis
                            .MinorGrid.LineDashStyle = DataVisualization.Charting.ChartDashStyle.Dot
                            .MinorGrid.LineColor = Drawing.Color.LightGray
                            .MinorTickMark.TickMarkStyle = DataVisualization.Charting.TickMarkStyle.AcrossAxis
                            .MinorGrid.Enabled = True
                            .LabelStyle = New DataVisualization.Charting.LabelStyle With {.Font = New System.Drawing.Font("Segoe UI", 8)}
                            .ScaleView.Zoomable = True
                        End With
                    Next
                    .AxisX.IntervalType = DataVisualization.Charting.DateTimeIntervalType.Auto
                    .BackColor = Drawing.Color.LightYellow
                    .BorderDashStyle = DataVisualization.Charting.ChartDashStyle.Solid
                    .BorderColor = Drawing.Color.Black
                End With
                ' Clears earlier automatic scale values so the axes fit the new series.
                chtBMD.ResetAutoValues()
                chtBMD.Refresh()
                chtBMD.Show()
            End With
        Catch ex As Exception
            Call ErrorMsg("", ex)
        Finally
            ' The form may have closed while `DoEvents` ran, so its controls are touched only if
            ' it is still open.
            If Not IsClosed Then
                Me.Refresh()
                ProgressBar.Visible = False
                Call UpdateStatus()
            End If
            Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Raising `IsCancelled` ends any chart loop still running before the visible tab is rebuilt.
    ''' </summary>
    Private Sub ResetTab()
        IsCancelled = True
        Select Case TabControl1.SelectedIndex
            Case 0
                ResetInfo()
            Case 1
                ResetGraph()
            Case 2
                ResetData()
        End Select
    End Sub

    Private Sub RunBatch(ByVal FenreTiaFile As String, ByVal CloseWhenComplete As Boolean)
        ' The batch file must begin with "[", an ini section header; anything else is rejected
        ' before any file is closed.
        If Not My.Computer.FileSystem.ReadAllText(FenreTiaFile).StartsWith("[") Then
            Call WarningMsg("The FenreTia batch file is not in the expected format. Please recreate it.")
            Exit Sub
        End If
        ' All open files are closed first, so the batch input becomes the only dataset.
        mnuFileCloseAll.PerformClick()
        Dim outFile As String = "" : Dim strOperation As String = "" : Dim strSection As String = ""
        Dim FileFormat As Integer = 0
        Dim batchIni As New WRDB.IniFile.clsIniFile(FenreTiaFile, False)
        Dim Section As String = "General"
        Dim inFile As String = batchIni.GetKeyText(Section, "Input")
        If String.IsNullOrEmpty(inFile) OrElse Not My.Computer.FileSystem.FileExists(inFile) Then
            Call WarningMsg("Input file was not found: {0}", inFile)
            Exit Sub
        Else
            Call OpenDta(inFile)
        End If
        outFile = batchIni.GetKeyText(Section, "Output")
        FileFormat = CInt(batchIni.GetKeyText(Section, "FileFormat"))
        Dim keyText As String = batchIni.GetKeyText(Section, "Segments")
        lstSegments.ClearSelected()
        ' Segment and variable names are comma-separated and must match list items exactly; names
        ' with no match are ignored.
        Dim Segs() As String = keyText.Split(","c)
        For i As Integer = 0 To lstSegments.Items.Count - 1
            If Segs.Contains(CStr(lstSegments.Items(i))) Then lstSegments.SetSelected(i, True)
        Next
        keyText = batchIni.GetKeyText(Section, "Variables")
        lstVariables.ClearSelected()
        Dim lstVars() As String = keyText.Split(","c)
        For i As Integer = 0 To lstVariables.Items.Count - 1
            If lstVars.Contains(CStr(lstVariables.Items(i))) Then lstVariables.SetSelected(i, True)
        Next
        keyText = batchIni.GetKeyText(Section, "Dates")
        Dim lstDates() As String = keyText.Split(","c)
        ' Exactly two parseable dates are required, start then end.
        If lstDates.Length <> 2 OrElse Not IsDate(lstDates(0)) OrElse Not IsDate(lstDates(1)) Then
            Call WarningMsg("Invalid entry for dates: {0}", keyText)
            Exit Sub
        End If
        dtStarting.Value = CDate(lstDates(0)) : dtEnding.Value = CDate(lstDates(1))
        strOperation = batchIni.GetKeyText(Section, "Operation").ToUpper
        ' Only `EXTRACT` and `AGGREGATE` are accepted. `EXTRACT` needs no preparation here.
        Select Case strOperation
            Case "EXTRACT"
            Case "AGGREGATE"
                ' The batch's LastBatch section is copied into fenretia.ini in the user's
                ' application data folder. The aggregate form then loads it by section name.
                Dim ini As New WRDB.IniFile.clsIniFile(IO.Path.Combine(My.Computer.FileSystem.SpecialDirectories.CurrentUserApplicationData, "fenretia.ini"), True)
                strSection = "LastBatch"
                For Each Key As String In batchIni.GetKeyNames(strSection)
                    ini.SetKeyText("LastBatch", Key, batchIni.GetKeyText(strSection, Key), "alwayscreate")
                Next
                ini.Save("")
            Case Else
                Call WarningMsg("Invalid entry for Operation: {0}", strOperation)
                Exit Sub
        End Select
        ' `lstDta` is still empty if `OpenDta` did not load the input.
        If lstDta.Count = 0 Then
            Call WarningMsg("You must specify an input file.")
            Exit Sub
        ElseIf strOperation <> "" AndAlso outFile = "" Then
            Call WarningMsg("You must specify an output file where the results of the {0} operation will be saved.", strOperation.ToLower)
            Exit Sub
        End If
        ' With nothing selected in either list, the select-all link is clicked before running.
        If lstSegments.SelectedIndices.Count = 0 Or lstVariables.SelectedIndices.Count = 0 Then lnkSelectAll.PerformClick()
        Select Case strOperation
            Case "EXTRACT"
                Call ExtractSelected(outFile, FileFormat)
                If CloseWhenComplete Then Me.Close()
            Case "AGGREGATE"
                ' The aggregate form works on the first dataset. It is shown owned by this form
                ' and loads the `LastBatch` settings written above before extracting to the output
                ' file.
                Dim frm As New frmCalcAggregate(lstDta(0))
                frm.Show(Me)
                If Not frm.LoadSettings(strSection) Then
                    Call WarningMsg("Unable to load specified settings: {0}", strSection)
                    Exit Sub
                End If
                frm.ExtractData(outFile, FileFormat)
                frm.Close()
                If CloseWhenComplete Then Me.Close()
                frm = Nothing
        End Select
    End Sub
#End Region

#Region "BMD event handlers"
    ''' <summary>
    ''' Switching tabs redraws the newly shown tab and cancels any chart loop.
    ''' </summary>
    Private Sub TabControl1_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles TabControl1.SelectedIndexChanged
        Call ResetTab()
    End Sub

    ''' <summary>
    ''' Fills the info tree lazily: the clicked node's text prefix picks what to list. Its children
    ''' are cleared first, so re-clicking rebuilds them.
    ''' </summary>
    Private Sub tvInfo_NodeMouseClick(sender As Object, e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvInfo.NodeMouseClick
        Try
            Cursor = Cursors.WaitCursor
            Application.DoEvents()
            tvInfo.BeginUpdate()
            With e.Node
                If .Text.StartsWith("Segments") Then
                    .Nodes.Clear()
                    For iseg As Long = 0 To dta.NumSegments - 1
                        Dim tn As TreeNode = .Nodes.Add(dta.SegmentName(iseg))
                        ' `BMD2` files add per-segment metadata lines. Every type except `HYD`
                        ' then lists each variable's min and max in `E3` format, such as
                        ' 5.000E+000 - 9.000E+000.
                        If dta.DataType = clsDataSource.enumDataType.BMD2 Then
                            Dim ar() As String = dta.SegmentMetadata(iseg)
                            For Each s As String In ar : tn.Nodes.Add(s) : Next
                        End If
                        For ivar As Long = 0 To dta.NumVars - 1
                            If dta.DataType <> clsDataSource.enumDataType.HYD Then
                                tn.Nodes.Add(String.Format("{0}:  {1:E3} - {2:E3}", dta.VarName(ivar), dta.VarSegMin(CInt(ivar), CInt(iseg)), dta.VarSegMax(CInt(ivar), CInt(iseg))))
                            End If
                        Next
                    Next
                ElseIf .Text.StartsWith("Times") Then
                    .Nodes.Clear()
                    ' First and last times use a fixed month/day/year format, not the user's date
                    ' setting.
                    .Nodes.Add(String.Format("First: {0}", dta.Time(0).ToString("MM/dd/yyyy HH:mm")))
                    .Nodes.Add(String.Format("Last: {0}", dta.Time(dta.NumTimes - 1).ToString("MM/dd/yyyy HH:mm")))
                ElseIf .Text.StartsWith("Descriptions") Then
                    .Nodes.Clear()
                    For j As Integer = 0 To dta.Descriptions().Length - 1
                        .Nodes.Add(dta.Descriptions()(j))
                    Next
                ElseIf .Text.StartsWith("Flow Paths") Then
                    .Nodes.Clear()
                    For j As Integer = 0 To dta.NumFlowPaths - 1
                        .Nodes.Add(dta.FlowPaths()(j))
                    Next
                End If
            End With
        Catch ex As Exception
            Call ErrorMsg("", ex)
        Finally
            tvInfo.EndUpdate()
            Cursor = Cursors.Default
            Application.DoEvents()
        End Try
    End Sub
#End Region

#Region "UI event handlers"
    ''' <summary>
    ''' Non-empty text puts the status bar in busy mode: the link reads Cancel and `IsCancelled` is
    ''' reset. Empty text shows the selection summary and restores Select All.
    ''' </summary>
    Friend Sub UpdateStatus(Optional ByVal Text As String = "")
        If Text <> "" Then
            StatusText.Text = Text
            lnkSelectAll.Text = "Cancel"
            IsCancelled = False
        Else
            Dim numSeg As Long, numVar As Long, numTimes As Long, numData As Long, numOrig As Long
            If dta Is Nothing Then
                StatusText.Text = "No BMD files open."
            Else
                Call GetNumSelected(numSeg, numVar, numTimes, numData, numOrig)
                ' Percent is selected values over original values: 500 of 2000 shows 25%.
                StatusText.Text = String.Format("Number of Selected Segments: {0:N0}; Variables: {1:N0}; Times: {2:N0}; Values: {3:N0} ({4:0}%)", numSeg, numVar, numTimes, numData, numData * 100.0 / numOrig)
            End If
            lnkSelectAll.Text = "Select All"
        End If
        StatusStrip1.Refresh()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' The property grid edits a clone, so Cancel discards the edits; on OK a further clone becomes
    ''' `Options`.
    ''' </summary>
    Private Sub mnuFileOptions_Click(sender As Object, e As System.EventArgs) Handles mnuFileOptions.Click, tbOptions.Click
        Dim frm As New frmOptions
        Dim objOptions As clsOptions = Options.Clone()
        frm.pgFenreTia.SelectedObject = objOptions
        If frm.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Options = objOptions.Clone()
        End If
        frm.Dispose()
        ' Cloning pushed the defaults into the libraries, so the kept settings are pushed again.
        Options.SetProperties()
        frm = Nothing
    End Sub

    Private Sub mnuHelpVersion_Click(sender As Object, e As EventArgs) Handles mnuHelpVersion.Click
        ' Looks for the version history under a Help folder beside the executable and opens it
        ' with its associated program.
        Dim ReadMeFile As String = My.Application.Info.DirectoryPath & "\Help\Version History-FenreTia.txt"
        If My.Computer.FileSystem.FileExists(ReadMeFile) Then
            System.Diagnostics.Process.Start(ReadMeFile)
        Else
            Call WarningMsg(StringFormat("The file '{0}' could not be found.", ReadMeFile))
        End If
    End Sub

    Private Sub mnuFilter_Click(sender As Object, e As EventArgs) Handles mnuFilter.Click
        ' One context menu serves both lists; its `SourceControl` tells which list opened it.
        Dim lst As ListBox = CType(CType(CType(sender, ToolStripMenuItem).GetCurrentParent, ContextMenuStrip).SourceControl, ListBox)
        If lst Is lstSegments Then
            btnSegments.PerformClick()
        Else
            btnVariables.PerformClick()
        End If
    End Sub

    Private Sub btnSegments_Click(sender As Object, e As EventArgs) Handles btnSegments.Click
        ' Each button keeps its own `Static` filter string between clicks. `FilterList` writes the
        ' accepted filter back through `ByRef`.
        Static strFilter As String = ""
        FilterList(lstSegments, dta.GetSegmentTable, strFilter)
    End Sub

    Private Sub btnVariables_Click(sender As Object, e As EventArgs) Handles btnVariables.Click
        Static strFilter As String = ""
        FilterList(lstVariables, dta.GetVariableTable, strFilter)
    End Sub

    ''' <summary>
    ''' On OK the list is replaced by the dialog's selected items and the filter string is kept. On
    ''' Cancel both are left as they were. The dialog is disposed either way.
    ''' </summary>
    Private Sub FilterList(lst As ListBox, dt As DataTable, ByRef FilterString As String)
        Dim frm As New frmFilter(dt)
        frm.FilterString = FilterString
        If frm.ShowDialog(Me) = DialogResult.OK Then
            FilterString = frm.FilterString
            lst.SuspendLayout()
            lst.Items.Clear()
            For Each varname As String In frm.SelectedItems
                lst.Items.Add(varname)
            Next
            lst.ResumeLayout()
        End If
        frm.Dispose()
        frm = Nothing
    End Sub

    Private Sub txt_Enter(sender As Object, e As System.EventArgs) Handles txtSegments.Enter, txtVariables.Enter
        ' `SelectAll` is posted to run after focus handling finishes, so a mouse click placing the
        ' caret does not undo the selection.
        Me.BeginInvoke(Sub()
                           CType(sender, TextBox).SelectAll()
                       End Sub)
    End Sub

    Private Sub txt_TextChanged(sender As Object, e As System.EventArgs) Handles txtSegments.TextChanged, txtVariables.TextChanged
        ' Each keystroke rebuilds the lists, dates and visible tab.
        Call RefreshForm()
    End Sub
#End Region

#Region "Menu event handlers"
    ''' <summary>
    ''' Reachable only while `EnableDifferences` has the menu enabled.
    ''' </summary>
    Private Sub mnuViewDifferences_Click(sender As Object, e As System.EventArgs) Handles mnuViewDifferences.Click
        Call CreateDifferencesDataset()
    End Sub
#End Region

#Region "Designer procedure and declarations"
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' `Finally` makes sure the base `Dispose` runs even if disposing the components throws.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

#End Region
End Class
