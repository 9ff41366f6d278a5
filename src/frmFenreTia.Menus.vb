' Menu and toolbar handlers for the main form: they open and close data files, merge several
' time-sequential files into one BMD file, extract the selected segments and variables, write and
' run batch files, and show help and summary dialogs. lstDta holds the open datasets, and cboDta
' lists them at the same indices. Combo entries starting with "(" are computed views that these
' handlers add or remove in cboDta only, never in lstDta. dta is the dataset now in use, and its
' segment and variable selection drives merge, extract and batch saving. Most handlers end by
' calling EnableDifferences and RefreshForm, so the form's controls follow the changed file list.
Imports BMD2Net, WRDB, System.IO, System.Text

Partial Public Class frmFenreTia
    Inherits Form


    ''' <summary>
    ''' Merges the open files in time order into one new BMD file. It keeps only the segments and
    ''' variables selected on the form, and the user sets where each file's records begin.
    ''' </summary>
    Private Sub mnuExtractMerged_Click(sender As Object, e As EventArgs) Handles mnuExtractMerged.Click

        Try
            If lstDta.Count < 2 Then
                WarningMsg("This feature is intended to merge two or more similar files containing data from subsequent time periods. You must open additional files to use this feature.")
                Exit Sub
            End If
            Dim blnError As Boolean = False
            For i = 1 To cboDta.Items.Count - 1
                ' A combo entry starting with "(" short-circuits the test to True before lstDta(i)
                ' is read. Any other entry fails if its segment or variable count differs from the
                ' first file's.
                If Not (Not cboDta.Items(i).StartsWith("(") _
                    AndAlso lstDta(i).NumSegments = lstDta(0).NumSegments) _
                    OrElse lstDta(i).NumVars <> lstDta(0).NumVars Then
                    blnError = True
                    Exit For
                End If
            Next
            If blnError Then
                WarningMsg("Unable to merge files because the numbers of segments and variables are not identical or one of them is computed.")
                Exit Sub
            End If
            Dim dlgSave As New SaveFileDialog
            With dlgSave
                .AddExtension = True
                .CheckPathExists = True
                .DefaultExt = "bmd"
                .Filter = "Binary Modeling Data|*.bmd"
            End With
            If dlgSave.ShowDialog(Me) = DialogResult.OK Then
                Dim strOutput As String = dlgSave.FileName
                With ProgressBar
                    .Value = 0
                    .Maximum = 100
                    .Visible = True
                    Me.Cursor = Cursors.WaitCursor
                End With
                ' Keying by each file's first time sorts the files in time order. Two files that
                ' start at the same time make Add throw, and the outer Catch reports it.
                Dim lst As New SortedDictionary(Of DateTime, Integer)
                For i = 0 To lstDta.Count - 1
                    lst.Add(lstDta(i).Time(0), i)
                Next
                Dim dlg As New frmMerge
                Dim ed As New WRDB.Controls.DGVEditor(dlg.dgMerge)
                With ed
                    ' The grid has one row per file in time order: file name, an editable start
                    ' date and a read-only end date.
                    .SetHeadings("FileName~Starting Date~Ending Date", , lstDta.Count)
                    .SetColumnFormat(WRDB.Controls.DGVEditor.enumColumnTypes.DateTime, 1)
                    .SetColumnFormat(WRDB.Controls.DGVEditor.enumColumnTypes.DateTime, 2)
                    .DataGridView.Columns(0).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                    .DataGridView.Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                    .AutoResizeColumnsEqual(1, 2, DataGridViewAutoSizeColumnMode.ColumnHeader, "MM/DD/YYYY HH:MM XXXXX")
                    .ReadOnlyColumn(2) = True
                    .DataGridView.RowHeadersVisible = False
                    For i = 0 To lst.Count - 1
                        Dim fileIndex As Integer = lst.ElementAt(i).Value
                        .DataGridView(0, i).Value = Path.GetFileName(lstDta(fileIndex).FileName)
                        If i = 0 Then
                            .DataGridView(1, i).Value = lstDta(fileIndex).Time(0)
                        Else
                            Dim prev As Integer = lst.ElementAt(i - 1).Value
                            ' A later file's default start is midnight on the day after the
                            ' previous file's last time. For example, a previous file ending 3/31
                            ' 23:00 gives a start of 4/1 00:00.
                            .DataGridView(1, i).Value = lstDta(prev).Time(lstDta(prev).NumTimes - 1).Date.AddDays(1)
                        End If
                        .DataGridView(2, i).Value = lstDta(fileIndex).Time(lstDta(fileIndex).NumTimes - 1)
                    Next
                    ' The first file always starts at its own first record, so its start cell is
                    ' locked and greyed.
                    With .DataGridView(1, 0)
                        .ReadOnly = True
                        .Style.ForeColor = Color.Gray
                    End With
                End With
                If dlg.ShowDialog(Me) = DialogResult.OK Then
                    Dim lstTimes As New List(Of DateTime)
                    Dim ds As clsBMD
                    Dim intCountSelectedSegments As Long = 0
                    Dim intCountSelectedVars As Long = 0
                    Dim intCountTimes As Long = 0
                    Dim lngValues As Long = 0
                    Dim lngMaxValues As Long = 0
                    ' Fills the selected segment, variable and time counts. Only the segment and
                    ' variable counts are used below; the time count comes from the grid dates.
                    GetNumSelected(intCountSelectedSegments, intCountSelectedVars, intCountTimes, _
                                   lngValues, lngMaxValues)
                    Dim intCumTimes As Integer = 0
                    ' Both arrays are indexed by the file's position in lstDta, not by its
                    ' chronological position.
                    Dim StartIndex(lstDta.Count - 1) As Integer
                    Dim StopIndex(lstDta.Count - 1) As Integer
                    ' A file is copied from the index of its row's start date up to the last time, in
                    ' the same file, before the next row's start date. The last file is copied to its
                    ' final time. For example, start 0 and stop 23 adds 24 records to intCumTimes.
                    For j = 0 To lst.Count - 1
                        Dim i = lst.ElementAt(j).Value
                        ' The start index of each file comes from its own row's start date. The
                        ' stop index comes from the next row's start date, or from the file's last
                        ' record for the final row.
                        Dim intStart As Integer = CInt(lstDta(i).TimeIndex(CDate(dlg.dgMerge(1, j).Value)))
                        Dim intStop As Integer = CInt(lstDta(i).NumTimes - 1)
                        If j < lst.Count - 1 Then
                            intStop = CInt(lstDta(i).TimeIndex(CDate(dlg.dgMerge(1, j + 1).Value)))
                            ' The next row's start date is copied from the next file only.
                            If lstDta(i).Time(intStop) >= CDate(dlg.dgMerge(1, j + 1).Value) Then intStop -= 1
                        End If
                        StartIndex(i) = intStart
                        StopIndex(i) = intStop
                        intCumTimes += intStop - intStart + 1
                    Next
                    ' The output file is created at its full size before any data is written. That
                    ' size is the total record count from the loop above and the selected segment
                    ' and variable counts.
                    ds = New clsBMD(strOutput, True, 1970, False, intCumTimes, _
                      CInt(intCountSelectedSegments), CInt(intCountSelectedVars))
                    With ds
                        Dim intTime As Integer = 0
                        Dim intSegments As List(Of Integer) = Nothing
                        Dim intVars As List(Of Integer) = Nothing
                        For n = 0 To lst.Count - 1
                            Dim i = lst.ElementAt(n).Value
                            UpdateStatus("Merging selected data from " & lstDta(i).FileName & "...")
                            ' Index maps and the names and units are set up once, from the
                            ' earliest file. Every file passed the count check, so the same
                            ' indices are applied to all of them.
                            If n = 0 Then
                                intSegments = New List(Of Integer)
                                intVars = New List(Of Integer)
                                .BypassBoundsChecking = True
                                ' When every segment is selected the map is the identity (0, 1, 2,
                                ' ...). Otherwise the selected names are turned into indices
                                ' through dta, the current dataset.
                                If intCountSelectedSegments = dta.NumSegments Then
                                    For s As Long = 0 To intCountSelectedSegments - 1
                                        intSegments.Add(CInt(s))
                                    Next
                                Else
                                    For s = 0 To lstSegments.SelectedIndices.Count - 1
                                        intSegments.Add(dta.SegmentIndex(CStr(lstSegments.SelectedItems(s))))
                                    Next
                                End If
                                If intCountSelectedVars = dta.NumVars Then
                                    For v As Long = 0 To intCountSelectedVars - 1
                                        intVars.Add(CInt(v))
                                    Next
                                Else
                                    For v = 0 To lstVariables.SelectedIndices.Count - 1
                                        intVars.Add(dta.VarIndex(CStr(lstVariables.SelectedItems(v))))
                                    Next
                                End If
                                For s As Long = 0 To intCountSelectedSegments - 1
                                    .SegmentName(CInt(s)) = lstDta(i).SegmentName(intSegments(CInt(s)))
                                Next
                                For v As Long = 0 To intCountSelectedVars - 1
                                    .VarName(CInt(v)) = lstDta(i).VarName(intVars(CInt(v)))
                                    .VarUnits(CInt(v)) = lstDta(i).VarUnits(intVars(CInt(v)))
                                Next
                            End If
                            Dim lastPct As Integer = 0
                            Dim intStart As Integer = StartIndex(i)
                            Dim intStop As Integer = StopIndex(i)
                            ' The flag is reset for each file; a cancel stops the rest of the
                            ' current file's time steps and the files after it.
                            IsCancelled = False
                            ' Times for the whole range are queued before any values are copied.
                            ' After a cancel, the surplus is trimmed further down using intTime.
                            For k = intStart To intStop
                                lstTimes.Add(lstDta(i).Time(k))
                            Next
                            For j = intStart To intStop
                                If IsCancelled Then
                                    Exit For
                                End If
                                ' The second argument is True only for the first time step taken
                                ' from each file.
                                Dim values As Single(,) = lstDta(i).Conc(j, j = intStart)
                                ' A fresh array is built for each time step. Position (idx, m)
                                ' holds the value of the idx-th selected segment and the m-th
                                ' selected variable.
                                Dim selectedValues As Single(,) = New Single(CInt(intCountSelectedSegments - 1), CInt(intCountSelectedVars - 1)) {}
                                For idx = 0 To intSegments.Count - 1
                                    For m = 0 To intVars.Count - 1
                                        selectedValues(idx, m) = values(intSegments(idx), intVars(m))
                                    Next
                                Next
                                ' intTime runs on across files, so each file's records follow the
                                ' previous file's in the output.
                                ds(intTime, False) = selectedValues
                                intTime += 1
                                ' Progress is the share of this file's range done. For example,
                                ' start 0, stop 99 and j = 50 give 50. The bar and DoEvents are
                                ' touched only when the whole percent changes, which limits UI
                                ' updates.
                                Dim intPct As Integer = CInt((j - intStart) * 100.0 / (intStop - intStart + 1))
                                If intPct <> lastPct Then
                                    ProgressBar.Value = intPct
                                    Application.DoEvents()
                                    lastPct = intPct
                                End If
                            Next
                            If IsCancelled Then Exit For
                        Next
                        ' After a cancel, only the times of the records written are kept.
                        lstTimes.RemoveRange(intTime, lstTimes.Count - intTime)
                        .Times = lstTimes.ToArray
                        .Close()
                    End With
                    ' The merged file is opened as one more dataset, so it appears in the list at
                    ' once.
                    OpenDta(strOutput)
                End If
                dlg.Dispose()
                dlg = Nothing
            End If
            dlgSave.Dispose()
            dlgSave = Nothing

        Catch ex As Exception
            ErrorMsg("", ex)
        Finally
            ProgressBar.Visible = False
            UpdateStatus("")
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' intDefaultIndex is Static, so the save dialog reopens on the format chosen last time this
    ''' handler ran.
    ''' </summary>
    Private Sub mnuExtractSelected_Click(sender As Object, e As EventArgs) _
        Handles mnuExtractSelected.Click, tbExtract.Click
        Static intDefaultIndex As Integer = 1
        Try
            If dta Is Nothing Then Exit Sub
            With dta
                If .DataType = clsDataSource.enumDataType.HYD Then
                    WarningMsg("You cannot extract data from a HYD file.")
                    Exit Sub
                ElseIf IsCalculated Then
                    WarningMsg("You cannot extract data from a calculated dataset. If you want to extract the differences" _
                    & " between the first two BMD files, first select one of those files from the drop-down list, select the" & _
                    " desired segment and variable names (or Select All on status bar) and then select File | Extract | " _
                    & "Differences...")
                    Exit Sub
                End If
                Dim dlgSave As New SaveFileDialog
                With dlgSave
                    .AddExtension = True
                    .CheckPathExists = True
                    .DefaultExt = "bmd"
                    .Filter = "Binary Modeling Data|*.bmd|Binary Modeling Data Version 2|*.bmd2|Tab-separated Text File|*.txt|Comma-separated Text File|*.csv|WRDB Import File|*.txt|R Data Frame|*.txt"
                    .FilterIndex = intDefaultIndex
                    If .ShowDialog(Me) = DialogResult.OK Then
                        intDefaultIndex = .FilterIndex
                        ' Choose is 1-based like FilterIndex, and the extension is always replaced
                        ' to match the chosen filter. Three filters share ".txt", so
                        ' ExtractSelected gets the 0-based filter position as the format code. For
                        ' example, WRDB Import File is FilterIndex 5, which gives "txt" and format
                        ' 4.
                        Dim strOutput As String = Path.ChangeExtension(.FileName, _
                            Choose(.FilterIndex, "bmd", "bmd2", "txt", "csv", "txt", "txt"))
                        ExtractSelected(strOutput, .FilterIndex - 1)
                    End If
                End With
                dlgSave.Dispose()
                dlgSave = Nothing
            End With
        Catch ex As Exception
            ErrorMsg("", ex)
        Finally
            ProgressBar.Visible = False
            UpdateStatus("")
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub mnuFileClose_Click(sender As Object, e As EventArgs) Handles mnuFileClose.Click, tbClose.Click
        CloseFile()
    End Sub

    ''' <summary>
    ''' Closes the file selected in cboDta and removes it from both lists at the same index. When a
    ''' computed third entry exists, that entry is removed first.
    ''' </summary>
    Friend Sub CloseFile()
        Try
            If lstDta.Count = 0 Then Exit Sub
            ' With exactly three entries and a computed third one, the computed entry is dropped.
            ' If it was the selected entry, the first file is selected and no file is closed.
            If cboDta.Items.Count = 3 _
                AndAlso cboDta.Items(2).StartsWith("(") Then
                Dim i As Integer = cboDta.SelectedIndex
                cboDta.Items.RemoveAt(2)
                If i > cboDta.Items.Count - 1 Then
                    cboDta.SelectedIndex = 0
                    Exit Sub
                End If
            End If
            ' The dataset is closed before its list slot is released. The same
            ' cboDta.SelectedIndex is used for lstDta and then for cboDta. Removing the combo
            ' entry first would change that index.
            lstDta(cboDta.SelectedIndex).Close()
            lstDta(cboDta.SelectedIndex) = Nothing
            GC.Collect()
            lstDta.RemoveAt(cboDta.SelectedIndex)
            cboDta.Items.RemoveAt(cboDta.SelectedIndex)
            ' After a close, the first remaining file becomes current. With none left, dta is
            ' cleared.
            If cboDta.Items.Count > 0 Then
                cboDta.SelectedIndex = 0
            Else
                dta = Nothing
            End If
            TabControl1.SelectedIndex = 0
            RefreshForm()
        Catch ex As Exception
            ErrorMsg("", ex)
        Finally
            EnableDifferences()
        End Try

    End Sub


    Private Sub mnuFileCloseAll_Click(sender As Object, e As EventArgs) Handles mnuFileCloseAll.Click, tbCloseAll.Click
        Try
            ' Every dataset is closed before both lists are cleared. IsCalculated is reset, since
            ' no computed view can remain.
            For i = lstDta.Count - 1 To 0 Step -1
                lstDta(i).Close()
            Next
            lstDta.Clear()
            IsCalculated = False
            cboDta.Items.Clear()
            dta = Nothing
            GC.Collect()
            TabControl1.SelectedIndex = 0
            EnableDifferences()
            RefreshForm()
        Catch ex As Exception
            ErrorMsg("", ex)
        End Try
    End Sub

    Private Sub mnuFileExit_Click(sender As Object, e As EventArgs) Handles mnuFileExit.Click
        Me.Close()
    End Sub

    Private Sub mnuFileOpen_Click(sender As Object, e As EventArgs) Handles mnuFileOpen.Click, tbOpen.Click
        Try
            Dim dlgOpen As New OpenFileDialog
            With dlgOpen
                .AddExtension = True
                .CheckFileExists = True
                .CheckPathExists = True
                .DefaultExt = "bmd"
                .Filter = "All Supported Files|*.bmd;*.bmd2;*.hyd" & _
                    "|Binary Modeling Data|*.bmd|Binary Modeling Data Version 2|*.bmd2|WASP Hydrodynamic Linkage|*.hyd"
                .Multiselect = True
                If .ShowDialog(Me) = DialogResult.OK Then
                    ' All files picked in the multi-select dialog are passed to OpenDta in one
                    ' call.
                    OpenDta(dlgOpen.FileNames)
                    Application.DoEvents()
                End If
            End With
            dlgOpen.Dispose()
            dlgOpen = Nothing

        Catch ex As Exception
            ErrorMsg("", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Writes a .FenreTia batch file (an INI file) describing the open file and the current
    ''' selection. Its own Static intDefaultIndex remembers the last output format chosen here. It
    ''' needs exactly one open file, because the Input key names lstDta(0).
    ''' </summary>
    Private Sub mnuFileSaveBatch_Click(sender As Object, e As EventArgs) Handles mnuFileSaveBatch.Click
        Static intDefaultIndex As Integer = 1
        Try

            If lstDta.Count <> 1 Then
                WarningMsg("You must open exactly one file for processing.")
                Exit Sub
            End If
            Dim dlgSave As New SaveFileDialog
            With dlgSave
                .AddExtension = True
                .CheckPathExists = True
                .DefaultExt = ".FenreTia"
                .Filter = "FenreTia Batch Files|*.FenreTia"
                .OverwritePrompt = True
                .Title = "Save for FenreTia Batch Processing"
                .ValidateNames = True
                If .ShowDialog(Me) = DialogResult.OK Then
                    Dim strBatchFile As String = .FileName
                    Dim strMode As String = ""
                    Dim strLastBatch As String = ""
                    ' Button1 saves an extract operation. Button2 saves an aggregate operation and
                    ' then asks which named settings to use. Cancel ends without writing anything.
                    Select Case frmSelectOption.SelectOption(Me, "Save for Batch", _
                    StringFormat("A total of {0} segments and {1} variables have been selected. " _
                    & "What type of operation do you want to save for later batch processing?", _
                    lstSegments.SelectedIndices.Count, lstVariables.SelectedIndices.Count), "", _
                    "Extract data to new data file", "Aggregate data and save in new data file")
                        Case frmSelectOption.enumResult.Button1
                            strMode = "EXTRACT"
                        Case frmSelectOption.enumResult.Button2
                            strMode = "AGGREGATE"
                            ' Aggregation settings are named sections in the per-user fenretia.ini.
                            ' Saving an aggregate batch is refused when none have been saved.
                            Dim ini As New IniFile.clsIniFile(Path.Combine(My.Computer.FileSystem.SpecialDirectories.CurrentUserApplicationData, _
                                "fenretia.ini"), True)
                            Dim dlg As New frmSelect(False, "Select Aggregation Settings")
                            dlg.lstItems.Items.AddRange(ini.GetSectionNames.ToArray)
                            If dlg.lstItems.Items.Count = 0 Then
                                WarningMsg("You must have previously defined and saved a set of named aggregation settings.")
                                Exit Sub
                            End If
                            If dlg.ShowDialog(Me) = DialogResult.OK Then
                                strLastBatch = dlg.lstItems.Text
                            Else
                                Exit Sub
                            End If
                            dlg = Nothing
                        Case frmSelectOption.enumResult.Cancel
                            Exit Sub
                    End Select
                    Dim dlgSave2 As New SaveFileDialog
                    With dlgSave2
                        .AddExtension = True
                        .CheckPathExists = True
                        .DefaultExt = "bmd"
                        .Title = "Specify name of output file to be saved to"
                        .Filter = "Binary Modeling Data|*.bmd|Binary Modeling Data Version 2|*.bmd2|Tab-separated Text File|*.txt|Comma-separated Text File|*.csv|WRDB Import File|*.txt|R Data Frame|*.txt"
                        .FilterIndex = intDefaultIndex
                        If .ShowDialog(Me) = DialogResult.OK Then
                            intDefaultIndex = .FilterIndex
                            Dim strOutput As String = Path.ChangeExtension(.FileName, _
                                Choose(.FilterIndex, "bmd", "bmd2", "txt", "csv", "txt", "txt"))
                            ' Any existing batch file is deleted first, so the new INI holds only
                            ' the sections written below.
                            If My.Computer.FileSystem.FileExists(strBatchFile) Then
                                My.Computer.FileSystem.DeleteFile(strBatchFile)
                            End If
                            Dim ini As New IniFile.clsIniFile(strBatchFile, True)
                            Dim strGeneral As String = "General"
                            ini.AddSection(strGeneral)
                            ini.AddKey("Input", lstDta(0).FileName, strGeneral)
                            ' Fileformat is the 0-based filter position, the same code that
                            ' ExtractSelected gets from the interactive extract.
                            ini.AddKey("Fileformat", CStr(.FilterIndex - 1), strGeneral)
                            ini.AddKey("Output", strOutput, strGeneral)
                            Dim strTo As New StringBuilder
                            ' Selected segment names are joined with commas and no trailing
                            ' separator. For example, A, B and C become "A,B,C". Variables are
                            ' joined the same way below.
                            For i = 0 To lstSegments.SelectedItems.Count - 1
                                strTo.Append(IIf(i = 0, "", ",") & lstSegments.SelectedItems(i))
                            Next
                            ini.AddKey("Segments", strTo.ToString, strGeneral)
                            strTo.Clear()
                            For i = 0 To lstVariables.SelectedItems.Count - 1
                                strTo.Append(IIf(i = 0, "", ",") & lstVariables.SelectedItems(i))
                            Next
                            ini.AddKey("Variables", strTo.ToString, strGeneral)
                            ' The date range is written from the form's start and end pickers
                            ' using their default string form.
                            ini.AddKey("Dates", dtStarting.Value.ToString & "," & dtEnding.Value.ToString, strGeneral)
                            ini.AddKey("Operation", strMode, strGeneral)
                            ' All keys of the chosen named settings are copied into a LastBatch
                            ' section, so the batch file needs nothing from fenretia.ini.
                            If strMode = "AGGREGATE" Then
                                ini.AddSection("LastBatch")
                                Dim settingsIni As New IniFile.clsIniFile(Path.Combine( _
                                    My.Computer.FileSystem.SpecialDirectories.CurrentUserApplicationData, "fenretia.ini"), False)
                                For Each str As String In settingsIni.GetKeyNames(strLastBatch)
                                    ini.AddKey(str, settingsIni.GetKeyText(strLastBatch, str), "LastBatch")
                                Next
                            End If
                            ini.Save()
                        End If
                    End With
                    dlgSave2.Dispose()
                    dlgSave2 = Nothing
                End If
            End With
            dlgSave.Dispose()
            dlgSave = Nothing
        Catch ex As Exception
            ErrorMsg("", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Asks for one .FenreTia file and hands it to RunBatch, which does the processing.
    ''' </summary>
    Private Sub mnuFileRunBatch_Click(sender As Object, e As EventArgs) Handles mnuFileRunBatch.Click, tbRunBatch.Click
        Try
            Dim dlgOpen As New OpenFileDialog
            With dlgOpen
                .AddExtension = True
                .CheckPathExists = True
                .DefaultExt = ".FenreTia"
                .Filter = "FenreTia Batch Files|*.FenreTia"
                .Title = "Open for FenreTia Batch Processing"
                .Multiselect = False
                .ValidateNames = True
                If .ShowDialog(Me) = DialogResult.OK Then
                    RunBatch(.FileName, False)
                End If
            End With
            dlgOpen.Dispose()
            dlgOpen = Nothing
        Catch ex As Exception
            ErrorMsg("", ex)
        End Try
    End Sub


    Private Sub mnuHelpAbout_Click(sender As Object, e As EventArgs) Handles mnuHelpAbout.Click
        Try
            Dim dlg As New frmAbout
            dlg.ShowDialog(Me)
            dlg.Dispose()
            dlg = Nothing
        Catch ex As Exception
            ErrorMsg("", ex)
        End Try
    End Sub

    Private Sub mnuHelpContents_Click(sender As Object, e As EventArgs) Handles mnuHelpContents.Click, tbHelpContents.Click
        Try
            ' The PDF is opened through the shell with the program linked to .pdf files. A missing
            ' file raises an error that ErrorMsg reports.
            Process.Start(Path.Combine(My.Application.Info.DirectoryPath, "Help", "FenreTia.pdf"))
        Catch ex As Exception
            ErrorMsg("", ex)
        End Try
    End Sub

    Private Sub mnuViewSummary_Click(sender As Object, e As EventArgs) Handles mnuViewSummary.Click, tbSummary.Click
        Try
            Dim dta1 As clsDataSource = Nothing
            Dim dta2 As clsDataSource = Nothing
            ' A calculated view is summarised from the first two open files. Otherwise only the
            ' current dataset is passed, and the second argument stays Nothing.
            If IsCalculated Then
                dta1 = lstDta(0)
                dta2 = lstDta(1)
            Else
                dta1 = dta
            End If
            Dim dlg As New frmSummaryRpt(dta1, dta2)
            dlg.ShowDialog(Me)
            dlg = Nothing
        Catch ex As Exception
            ErrorMsg("", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Lets a single path use the same loading path as a multi-select open.
    ''' </summary>
    Friend Sub OpenDta(ByVal FileName As String)
        OpenDta(New String() {FileName})
    End Sub

    Friend Sub OpenDta(ByVal FileNames() As String)
        Try
            TabControl1.SelectedIndex = 0
            ' Computed "(" entries are removed from cboDta before any file is added. The loop runs
            ' backwards so removals do not shift the indices still to be checked.
            For i = cboDta.Items.Count - 1 To 0 Step -1
                If cboDta.Items(i).ToString.StartsWith("(") Then cboDta.Items.RemoveAt(i)
            Next

            For Each strFile As String In FileNames
                UpdateStatus("Adding " & strFile & "...")
                Me.Cursor = Cursors.WaitCursor
                Application.DoEvents()
                lstDta.Add(New clsDataSource(strFile))
                With lstDta.Last
                    ' A file with no time steps is closed and removed again. Exit Sub also skips
                    ' any files after it in FileNames, but files added earlier stay open.
                    If .NumTimes = 0 Then
                        WarningMsg("This file contains no data and will not be loaded.")
                        .Close()
                        lstDta.Remove(lstDta.Last)
                        Exit Sub
                    End If

                    ' The progress handler is attached only after the empty-file check, so
                    ' rejected files never get it.
                    AddHandler lstDta.Last.Progress, AddressOf ProgressHandler
                    .CheckOptimization()
                    modCommon.WriteProgress(Me)
                End With
                ' The new file is added to cboDta at the same index as in lstDta. Setting Text
                ' selects it as the current entry.
                cboDta.Items.Add(strFile)
                cboDta.Text = strFile
            Next
            ' The first tab is selected whichever tab was showing when loading finished.
            If TabControl1.SelectedIndex = 0 Then
            Else
                TabControl1.SelectedIndex = 0
            End If
        Catch ex As Exception
            ErrorMsg("", ex)
        Finally
            ' EnableDifferences runs even when a load fails, so the controls follow whatever files
            ' ended up open.
            EnableDifferences()
            UpdateStatus("")
            Me.Cursor = Cursors.Default
        End Try
    End Sub

End Class
