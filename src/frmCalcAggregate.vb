' Lets the user group data-source segments under typed aggregation names, choose a temporal
' operation for each variable, and write the aggregated series to a new file. RefreshForm or
' FilterList fills the two grids from dta. btnCalc asks for an output path and format, then
' ExtractData reads the grids and averages each group's segments at every time step, optionally
' weighted by another variable. It then collapses each series into time blocks through
' InterpTimeSeries.Aggregate and writes a BMD file. Save and Load keep the grid contents and seven
' combo boxes as a named section of an INI file in the user's application data folder. IsCancelled
' is shared between the close handlers and ExtractData's loop, so a close request during the loop
' ends the run.
Imports WRDB

Public Class frmCalcAggregate
    ''' <summary>
    ''' Source of segment, variable and time data, passed to the constructor; every grid row and
    ''' weighting choice comes from it.
    ''' </summary>
    Private dta As clsDataSource = Nothing
    Private dgvSegments As WRDB.Controls.DGVEditor
    Private dgvVariables As WRDB.Controls.DGVEditor
    ''' <summary>
    ''' Set by Cancel and by FormClosing, and checked once per group/variable pair in ExtractData,
    ''' which resets it to False before its loop starts.
    ''' </summary>
    Private IsCancelled As Boolean = False
    ''' <summary>
    ''' Output path, set only when ExtractData returns True, so a caller can read it after an OK
    ''' DialogResult.
    ''' </summary>
    Public FileName As String = ""

    ''' <summary>
    ''' cboAggregation.SelectedIndex is cast straight to this enum and then by number to
    ''' InterpTimeSeries.enumAggregate, so the combo's items must stay in this order.
    ''' </summary>
    Private Enum enumAggregate
        None = 0
        Hour = 1
        Day = 2
        Week = 3
        Month = 4
        CalendarYear = 5
        WaterYear = 6
        ClimaticYear = 7
        Growing = 8
    End Enum
    ''' <summary>
    ''' Values are cast by number to InterpTimeSeries.enumOperation. The grid text in frmCalcAggregate_Load
    ''' maps to them in ExtractData.
    ''' </summary>
    Private Enum enumOperation
        None = 0
        Mean = 1
        GeoMean = 2
        Median = 3
        Sum = 4
        Interpolate = 5
    End Enum

    Sub New(ByVal dta As clsDataSource)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.dta = dta
    End Sub
    ''' <summary>
    ''' Marks the run cancelled before closing, so an ExtractData loop that is still checking the
    ''' flag returns False.
    ''' </summary>
    Private Sub btnCancel_Click(sender As System.Object, e As System.EventArgs) Handles btnCancel.Click
        IsCancelled = True
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
    ''' <summary>
    ''' Every close sets the flag, including the one after a finished btnCalc; ExtractData clears it
    ''' at its start, so it only affects a run already in progress.
    ''' </summary>
    Private Sub frmCalcAggregate_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        IsCancelled = True
    End Sub

    ''' <summary>
    ''' Wraps the designer grids in DGVEditor helpers, sets their headings and column behaviour,
    ''' fills the weighting list, then fills the rows through RefreshForm.
    ''' </summary>
    Private Sub frmCalcAggregate_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        Try
            dgvSegments = New WRDB.Controls.DGVEditor(Me.dgSegments)
            With dgvSegments
                .DataGridView.SuspendLayout()
                .SetHeadings("Segment Name~Aggregation Name", False)
                ' Column 0 holds the source segment name; only column 1, the aggregation name, can
                ' be edited.
                .set_ReadOnlyColumn(0, True)
                .DataGridView.Columns.Item(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                .DataGridView.Columns.Item(1).ValueType = GetType(String)
                .DataGridView.Columns.Item(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                .DataGridView.Columns.Item(1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                .AutoResizeColumnsEqual(0, 0, DataGridViewAutoSizeColumnMode.AllCells)
                .DataGridView.ResumeLayout()
            End With
            dgvVariables = New WRDB.Controls.DGVEditor(Me.dgVariables)
            With dgvVariables
                .DataGridView.SuspendLayout()
                .SetHeadings("Variable Name~Temporal Aggregation Operation", False)
                .set_ReadOnlyColumn(0, True)
                .DataGridView.Columns.Item(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                .DataGridView.Columns.Item(1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill

                Dim v As New List(Of String)
                ' These display strings are matched literally in ExtractData's Select Case and
                ' stored verbatim by btnSave, so renaming one here breaks both.
                v.AddRange({"None", "Arithmetic Mean", "Geometric Mean", "Median", "Sum", "Interpolate"})
                .SetColumnFormat(1, 1, v)

                .AutoResizeColumnsEqual(0, 0, DataGridViewAutoSizeColumnMode.AllCells)

                ' Item 0 is "None", so item k > 0 stands for dta variable k - 1; ExtractData
                ' depends on this offset when it reads the weighting column.
                cboWeightingVar.Items.Add("None")
                For n As Long = 0 To dta.NumVars - 1
                    cboWeightingVar.Items.Add(dta.VarName(n))
                Next

                .DataGridView.ResumeLayout()
                .DataGridView.EditMode = DataGridViewEditMode.EditOnEnter
            End With

            ' Fill lists with dta values
            RefreshForm()
            ' Defaults are no weighting, the first aggregation option (None, which hides the
            ' growing-season pickers) and the first assigned-time option.
            cboWeightingVar.SelectedIndex = 0

            cboAggregation.SelectedIndex = 0
            cboAssignedDateTime.SelectedIndex = 0
            If cboAssignedDateTime.SelectedIndex = -1 Then cboAssignedDateTime.SelectedIndex = 1
        Catch ex As System.Exception
            ErrorMsg(, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the grids again once the form is visible, which also resets every aggregation name
    ''' and operation to its default.
    ''' </summary>
    Private Sub frmCalcAggregate_Shown(sender As Object, e As System.EventArgs) Handles Me.Shown
        RefreshForm()
    End Sub

    ''' <summary>
    ''' Rebuilds both grids from dta, keeping only names that contain the filter text regardless of
    ''' case. Each aggregation name is reset to the segment's own name and each operation to "None",
    ''' so any edits in the grids are lost.
    ''' </summary>
    Private Sub RefreshForm()
        Me.Enabled = False
        With dgSegments
            .SuspendLayout()
            .Rows.Clear()
            For n As Integer = 0 To dta.NumSegments - 1
                Dim seg As String = dta.SegmentName(n)

                ' Like with "*" on both sides matches a substring. For example, typing "seg1"
                ' keeps "Seg10" and "MySeg1". The characters ?, # and [ in the filter text keep
                ' their Like meaning.
                If txtSegments.Text.Trim = "" Or seg.ToUpper Like "*" & txtSegments.Text.ToUpper & "*" Then
                    .RowCount += 1
                    .Item(0, .RowCount - 1).Value = seg
                    ' The default aggregation name is the segment name, so without edits every
                    ' segment forms its own one-member group.
                    .Item(1, .RowCount - 1).Value = seg
                End If
            Next
            If .RowCount > 0 Then .CurrentCell = .Item(1, 0)
            .ResumeLayout()
        End With
        With dgVariables
            .ScrollBars = Windows.Forms.ScrollBars.None
            .SuspendLayout()
            .Rows.Clear()
            For n As Integer = 0 To dta.NumVars - 1
                Dim var As String = dta.VarName(n)
                If txtVariables.Text.Trim = "" Or var.ToUpper Like "*" & txtVariables.Text.ToUpper & "*" Then
                    .RowCount += 1
                    .Item(0, .RowCount - 1).Value = var
                    ' Every operation starts as "None", which ExtractData skips, so the user must
                    ' choose at least one before calculating.
                    .Item(1, .RowCount - 1).Value = "None"
                End If
            Next
            If .RowCount > 0 Then .CurrentCell = .Item(1, 0)
            .ResumeLayout()
            .EditMode = DataGridViewEditMode.EditOnEnter
            .ScrollBars = Windows.Forms.ScrollBars.Both
            .Dock = DockStyle.Fill
            .AutoSize = False
        End With
        Me.Enabled = True
    End Sub
    ''' <summary>
    ''' Only the Growing choice shows the season start and end pickers, prefilled from saved
    ''' registry values or March 15 to November 15 by default. Other choices hide them, but
    ''' ExtractData still reads their SelectedIndex for every aggregation type.
    ''' </summary>
    Private Sub cboAggregation_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles cboAggregation.SelectedIndexChanged
        If cboAggregation.Text.StartsWith("Growing") Then
            lblDate1.Text = "Growing Season Starting Date:"
            cboMonth1.Text = GetSetting("FenreTia", Me.Name, "GrowingMonth1", "March")
            cboDay1.Text = GetSetting("FenreTia", Me.Name, "GrowingDay1", 15)
            cboMonth2.Visible = True
            cboDay2.Visible = True
            cboMonth2.Text = GetSetting("FenreTia", Me.Name, "GrowingMonth2", "November")
            cboDay2.Text = GetSetting("FenreTia", Me.Name, "GrowingDay2", 15)

            lblDate1.Visible = True
            cboMonth1.Visible = True
            cboDay1.Visible = True
            lblDate2.Visible = True
            cboMonth2.Visible = True
            cboDay2.Visible = True


        Else
            lblDate1.Visible = False
            cboMonth1.Visible = False
            cboDay1.Visible = False
            lblDate2.Visible = False
            cboMonth2.Visible = False
            cboDay2.Visible = False

        End If
    End Sub
    ''' <summary>
    ''' Shows fixed usage instructions and changes nothing on the form.
    ''' </summary>
    Private Sub lnkHelp_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkHelp.LinkClicked
        MessageBox.Show(StringFormat("You can aggregate data spatially and/or temporally. To aggregate data from multiple stations into new Aggregation Names, replace the default segment name with the desired Aggregation Name next to all stations that are to be aggregated. You can copy and paste or right-click on the grid for advanced features.\n\nData from all stations in a group are averaged or you can select a weighting variable (like Volume) so that a weighted average will be computed.\n\nFor example, you may wish to aggregate Seg1 and Seg2 into Seg1-2 and Seg7, Seg8 and Seg9 into Seg7-9. All segments that do not have Aggregation names next to them are ignored.\n\nNext, use the Variables tab to select which variables you want to include. You must also select the aggregration math operation and time periods.\n\nUse the Load and Save buttons to manage frequently used aggregation settings. Named settings are stored in the application configuration file %AppData%\Welneria Engineering\FenreTia\FenreTia.ini"), "How To Aggregate Data", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub
    ''' <summary>
    ''' Saves the grids and combos as a section named by the user. Each grid becomes one key named
    ''' after its grid control, and each combo one key named after that combo.
    ''' </summary>
    Private Sub btnSave_Click(sender As Object, e As System.EventArgs) Handles btnSave.Click

        Dim keyName As String = InputBox("Enter the name to save these aggregation settings to:", "Save Settings")
        ' InputBox returns an empty string on Cancel, so cancelling also ends here.
        If keyName.Trim = "" Then Exit Sub
        Dim ini As New IniFile.clsIniFile(System.IO.Path.Combine(My.Computer.FileSystem.SpecialDirectories.CurrentUserApplicationData, "fenretia.ini"), True)
        If ini.GetSectionNames.Contains(keyName) Then
            ' Only Cancel stops the save; any other answer overwrites the existing section.
            If WarningMsg("This aggregation settings name already exists; overwrite?") = Windows.Forms.DialogResult.Cancel Then
                Exit Sub
            End If
        End If

        With dgSegments
            Dim val As String = ""
            For n As Integer = 0 To dgSegments.RowCount - 1
                ' Rows with a blank aggregation name are left out, so LoadSettings later clears
                ' those rows.
                If .Item(0, n).Value.trim <> "" AndAlso TestNull(.Item(1, n).Value, "").trim <> "" Then
                    ' Entries are written as "name,aggname;". For example, rows Seg1→A and Seg2→A
                    ' give "Seg1,A;Seg2,A;". LoadSettings keeps only entries that split into
                    ' exactly two parts, so a name containing a comma is not restored.
                    val &= String.Format("{0},{1};", .Item(0, n).Value, .Item(1, n).Value)
                End If
            Next
            ini.SetKeyText(keyName, .Name, val, "alwayscreate")
        End With
        With dgVariables
            Dim val As String = ""
            For n As Integer = 0 To dgVariables.RowCount - 1
                ' Only variables with an operation other than None are stored.
                If .Item(0, n).Value.trim <> "" AndAlso .Item(1, n).Value <> "None" Then
                    val &= String.Format("{0},{1};", .Item(0, n).Value, .Item(1, n).Value)
                End If
            Next
            ini.SetKeyText(keyName, .Name, val, "alwayscreate")
        End With

        ' Choose is 1-based over the same seven controls that LoadSettings reads. Each key is the
        ' control's Name, so renaming a control orphans its saved value.
        For n As Integer = 1 To 7
            With CType(Choose(n, cboWeightingVar, cboAggregation, cboMonth1, cboDay1, cboMonth2, cboDay2, Me.cboAssignedDateTime), ComboBox)
                ini.SetKeyText(keyName, .Name, .Text, "alwayscreate")
            End With
        Next
        ini.Save("")
    End Sub
    ''' <summary>
    ''' Lists every section name in the INI file and applies the one picked; the selected list text
    ''' is used as the section name.
    ''' </summary>
    Private Sub btnLoad_Click(sender As Object, e As System.EventArgs) Handles btnLoad.Click
        Try
            Dim ini As New IniFile.clsIniFile(System.IO.Path.Combine(My.Computer.FileSystem.SpecialDirectories.CurrentUserApplicationData, "fenretia.ini"), True)
            Dim fChoose As New frmSelect(False, "")
            fChoose.lstItems.Items.AddRange(ini.GetSectionNames.ToArray)
            fChoose.Text = "Select Name of Saved Aggregation Settings"
            If fChoose.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then LoadSettings(fChoose.lstItems.Text)
            fChoose = Nothing
        Catch ex As Exception
            WarningMsg("Unable to load aggregation settings.")
        End Try
    End Sub
    ''' <summary>
    ''' Applies a named section to the current grid rows. Returns False if the file cannot be opened
    ''' or the section is missing, and True otherwise. Rows are matched by their column-0 name, so
    ''' only the rows now shown change and saved entries for other names are ignored.
    ''' </summary>
    Friend Function LoadSettings(SettingName As String) As Boolean
        Dim ini As IniFile.clsIniFile = Nothing
        Try
            ini = New IniFile.clsIniFile(System.IO.Path.Combine(My.Computer.FileSystem.SpecialDirectories.CurrentUserApplicationData, "fenretia.ini"), True)
        Catch ex As Exception
            WarningMsg("Unable to load aggregation settings.")
            Return False
        End Try
        If ini.GetSectionNames.Contains(SettingName) = False Then Return False

        With dgSegments
            Dim savedValues As New Dictionary(Of String, String)
            ' Splitting "a,b;c,d;" on ";" leaves a trailing empty entry, which splits into one
            ' part and fails the Length = 2 test.
            Dim vals() As String = ini.GetKeyText(SettingName, .Name).Split(";")
            For Each v As String In vals
                Dim item() As String = v.Split(",")
                If item.Length = 2 Then savedValues.Add(item(0), item(1))
            Next

            For n As Integer = 0 To .RowCount - 1
                ' A segment missing from the saved section gets DBNull, which ExtractData treats
                ' as blank and leaves out of every group.
                If savedValues.ContainsKey(.Item(0, n).Value) Then .Item(1, n).Value = savedValues(.Item(0, n).Value) Else .Item(1, n).Value = DBNull.Value
            Next
        End With
        With dgVariables
            ' The current cell is being edited (EditOnEnter); ending that edit first keeps its
            ' editor from writing the old operation back over the loaded one.
            .EndEdit()
            Dim savedValues As New Dictionary(Of String, String)
            Dim vals() As String = ini.GetKeyText(SettingName, .Name).Split(";")
            For Each v As String In vals
                Dim item() As String = v.Split(",")
                If item.Length = 2 Then savedValues.Add(item(0), item(1))
            Next

            For n As Integer = 0 To .RowCount - 1
                ' Unlike segments, variables missing from the saved section keep their current
                ' operation.
                If savedValues.ContainsKey(.Item(0, n).Value) Then .Item(1, n).Value = savedValues(.Item(0, n).Value)
            Next
        End With
        For n As Integer = 1 To 7
            With CType(Choose(n, cboWeightingVar, cboAggregation, cboMonth1, cboDay1, cboMonth2, cboDay2, Me.cboAssignedDateTime), ComboBox)
                ' Text is set rather than SelectedIndex; ExtractData reads SelectedIndex, so the
                ' stored text must match a combo item for the index to follow.
                .Text = ini.GetKeyText(SettingName, .Name)
            End With
        Next
        Return True
    End Function
    ''' <summary>
    ''' Asks for an output path and format, then runs ExtractData. The form closes whether or not
    ''' extraction succeeded, but Cancel in the file dialog leaves it open.
    ''' </summary>
    Private Sub btnCalc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCalc.Click
        Try
            ' A Static local keeps the last chosen format for this form instance across clicks.
            Static bmdtype As Integer = 1
            Dim sfd As New SaveFileDialog()
            With sfd
                .AddExtension = True
                .CheckPathExists = True
                .DefaultExt = "bmd"
                .Filter = "Binary Modeling Data|*.bmd|Binary Modeling Data Version 2|*.bmd2|Tab-separated Text File|*.txt|Comma-separated Text File|*.csv|WRDB Import File|*.txt|R Data Frame|*.txt"
                .FilterIndex = bmdtype
                If .ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                    bmdtype = .FilterIndex
                    ' FilterIndex is 1-based. Entries 3, 5 and 6 all map to .txt. FilterIndex - 1
                    ' is passed as frmFenreTia.enumFileFormat, so the filter order must match that
                    ' enum.
                    Dim fn As String = System.IO.Path.ChangeExtension(.FileName, Choose(.FilterIndex, "bmd", "bmd2", "txt", "csv", "txt", "txt"))

                    ' The file name and OK are given only when the file was written.
                    If ExtractData(fn, .FilterIndex - 1) Then
                        FileName = fn
                        Me.DialogResult = Windows.Forms.DialogResult.OK
                    End If
                    ' When ExtractData returned False, DialogResult is not set to OK, so the
                    ' caller sees a non-OK result.
                    Me.Close()
                End If
                .Dispose()
            End With

        Catch ex As Exception
            ErrorMsg("", ex)
        Finally
            ' Runs on every exit path, errors included, so the progress display and cursor are
            ' reset.
            WriteProgress(FenreTiaForm)
            Me.Cursor = Cursors.Default
        End Try
    End Sub
    ''' <summary>
    ''' Only the rows currently shown in the grids take part in the extraction. Aggregation names
    ''' are trimmed and upper-cased, so grouping ignores case and surrounding spaces. Segments with
    ''' a blank name are skipped. Returns False when nothing was written or the run was cancelled.
    ''' </summary>
    Friend Function ExtractData(ByVal fn As String, FileFormat As frmFenreTia.enumFileFormat) As Boolean
        ' Keys are aggregation names, and each value lists the source segments under that name in
        ' grid order. For example, Seg1→A, Seg2→a and Seg3→B give A:[Seg1, Seg2] and B:[Seg3].
        Dim segments As New Dictionary(Of String, List(Of String))
        For n As Integer = 0 To dgSegments.RowCount - 1
            Dim AggName As String = CStr(TestNull(dgSegments.Item(1, n).Value, "")).Trim.ToUpper
            If AggName <> "" Then
                If segments.ContainsKey(AggName) = False Then segments.Add(AggName, New List(Of String))
                segments(AggName).Add(dgSegments.Item(0, n).Value)
            End If
        Next
        If segments.Count = 0 Then
            WarningMsg("You must enter one or more Aggregation Names to identify how segments will be grouped.")
            Return False
        End If

        ' Keys are variables with an operation other than None; a variable listed twice keeps its
        ' first operation.
        Dim variables As New Dictionary(Of String, enumOperation)
        For n As Integer = 0 To dgVariables.RowCount - 1
            Dim VarName As String = dgVariables.Item(0, n).Value
            Dim VarOper As String = dgVariables.Item(1, n).Value
            Dim VarOp As enumOperation
            Select Case VarOper

                Case "None" : VarOp = enumOperation.None
                Case "Arithmetic Mean" : VarOp = enumOperation.Mean
                Case "Geometric Mean" : VarOp = enumOperation.GeoMean
                Case "Median" : VarOp = enumOperation.Median
                Case "Sum" : VarOp = enumOperation.Sum
                Case "Interpolate" : VarOp = enumOperation.Interpolate
            End Select
            If VarOp <> 0 AndAlso variables.ContainsKey(VarName) = False Then variables.Add(VarName, VarOp)
        Next
        If variables.Count = 0 Then
            WarningMsg("You must select a Temporal Aggregation Operation other than None for at least one variable.")
            Return False
        End If

        ' The form is hidden, not closed, so its controls can still be read during the run below.
        Me.Hide()

        Dim aggtype As enumAggregate = cboAggregation.SelectedIndex
        WriteProgress(FenreTiaForm, "Aggregating selected data and saving to " & fn & "...")

        Dim bmdfn As String = ""
        ' Every format other than .bmd is written to a temporary BMD first, then exported through
        ' FenreTiaForm and deleted.
        If IO.Path.GetExtension(fn).ToUpper = ".BMD" Then
            bmdfn = fn
        Else
            bmdfn = CreateTempFile("BU", ".BMD")
        End If
        Dim bmd As clsBMD = Nothing
        Dim maxrow As Integer = 0
        ' Cleared after Hide, so only a Cancel or close that arrives during the loop stops the
        ' run.
        IsCancelled = False


        ' Outer loop over groups, inner loop over variables; each pair builds one aggregated
        ' series and fills its cells of the BMD.
        For i As Integer = 0 To segments.Count - 1
            For c As Integer = 0 To variables.Count - 1

                ' Percent done before this pair. For example, 2 groups × 3 variables at i = 1, c =
                ' 1 gives (1*3+1)*100/6 = 66.67, which the Integer conversion rounds to 67.
                Dim pctval As Integer = ((i * variables.Count + c) * 100) / (segments.Count * variables.Count)
                WriteProgress(FenreTiaForm, pctval, 100, "Segment: {0}; Variable: {1}", segments.Keys(i), variables.Keys(c))
                ' A cancelled run closes any partly written BMD and returns False without opening
                ' or exporting it.
                If IsCancelled = True Then
                    If bmd IsNot Nothing Then bmd.Close()
                    Return False
                End If

                Dim vari As Integer = dta.VarIndex(variables.Keys(c))
                Dim agg As New InterpTimeSeries
                ' Every pair uses the main form's start and end pickers, covering rows StartRow
                ' through EndRow inclusive.
                Dim StartRow As Integer = dta.TimeIndex(FenreTiaForm.dtStarting.Value)
                Dim EndRow As Integer = dta.TimeIndex(FenreTiaForm.dtEnding.Value)
                For r As Integer = StartRow To EndRow
                    ' The second argument is True only for the first row of the range.
                    Dim conc(,) As Single = dta.Conc(r, r = StartRow)
                    Dim SumConc As Single = 0
                    Dim SumQ As Single = 0
                    For Each s As String In segments.Values(i)
                        Dim seg As Integer = dta.SegmentIndex(s)
                        Dim wq As Single = 1
                        ' The weighting column is the combo index minus one because item 0 is
                        ' "None". Without weighting, each segment counts 1, which gives a plain
                        ' mean.
                        If cboWeightingVar.SelectedIndex > 0 Then wq = conc(seg, cboWeightingVar.SelectedIndex - 1)
                        SumConc += conc(seg, vari) * wq
                        SumQ += wq
                    Next
                    ' Weighted mean Σ(conc·w)/Σw. For example, concentrations 2 and 4 with weights
                    ' 1 and 3 give (2 + 12)/4 = 3.5. If all weights are zero, the Single division
                    ' yields NaN rather than throwing.
                    agg.Add(dta.Time(r), SumConc / SumQ)
                Next

                ' Now do the aggregation
                Dim aggregated As New InterpTimeSeries
                ' The first block starts at the earliest sample time, snapped back to the start of
                ' its hour, day, week, month or year.
                Dim TimeBlock As DateTime = agg.Keys(0)
                With aggregated
                    Select Case aggtype
                        Case enumAggregate.None
                        Case enumAggregate.Hour : TimeBlock = New DateTime(TimeBlock.Year, TimeBlock.Month, TimeBlock.Day, TimeBlock.Hour, 0, 0)
                        Case enumAggregate.Day : TimeBlock = New DateTime(TimeBlock.Year, TimeBlock.Month, TimeBlock.Day, 0, 0, 0)
                        ' DayOfWeek is 0 for Sunday, so weeks begin on Sunday; a Wednesday moves
                        ' back 3 days.
                        Case enumAggregate.Week : TimeBlock = TimeBlock.Date.AddDays(-TimeBlock.Date.DayOfWeek)
                        Case enumAggregate.Month : TimeBlock = New DateTime(TimeBlock.Year, TimeBlock.Month, 1)
                        ' All three year types start their first block on 1 January of the first
                        ' sample's year.
                        Case enumAggregate.CalendarYear To enumAggregate.ClimaticYear : TimeBlock = New DateTime(TimeBlock.Year, 1, 1)
                        ' Month and day indexes are 0-based, hence + 1. For example, indexes 2 and
                        ' 14 give March 15 of the first sample's year.
                        Case enumAggregate.Growing : TimeBlock = New DateTime(TimeBlock.Year, cboMonth1.SelectedIndex + 1, cboDay1.SelectedIndex + 1)
                    End Select

                    ' The loop ends once TimeBlock is past the last sample time; only the None
                    ' branch advances TimeBlock inside this loop.
                    Do
                        Dim SumConc As Single
                        If aggtype = enumAggregate.None Then
                            ' With no aggregation, each original value is copied unchanged.
                            SumConc = agg.Item(TimeBlock)
                        Else
                            ' Both enums are cast by number to their InterpTimeSeries
                            ' counterparts, and the growing-season dates are passed as 1-based
                            ' month and day for every aggregation type.
                            SumConc = agg.Aggregate(TimeBlock, CType(variables.Values(c), InterpTimeSeries.enumOperation), CType(aggtype, InterpTimeSeries.enumAggregate), cboMonth1.SelectedIndex + 1, cboDay1.SelectedIndex + 1, cboMonth2.SelectedIndex + 1, cboDay2.SelectedIndex + 1)
                        End If
                        Dim assigndate As DateTime
                        ' Assigned-time indexes 0, 1 and 2 mean roughly a whole block earlier, the
                        ' middle of the previous block, and the block time itself. For example,
                        ' for Hour they shift by -60, -30 and 0 minutes.
                        Select Case aggtype
                            Case enumAggregate.None : assigndate = TimeBlock
                            Case enumAggregate.Hour : assigndate = TimeBlock.AddMinutes(Choose(cboAssignedDateTime.SelectedIndex + 1, -60, -30, 0))
                            Case enumAggregate.Day : assigndate = TimeBlock.AddHours(Choose(cboAssignedDateTime.SelectedIndex + 1, -24, -12, 0))
                            Case enumAggregate.Week : assigndate = TimeBlock.AddDays(Choose(cboAssignedDateTime.SelectedIndex + 1, -7, -7 / 2, 0))
                            ' Index 1 goes back one month and then forward 14 days, so a block at
                            ' 1 June is stamped 15 May.
                            Case enumAggregate.Month : assigndate = TimeBlock.AddMonths(CInt(Choose(cboAssignedDateTime.SelectedIndex + 1, -1, -1, 0))).AddDays(Choose(cboAssignedDateTime.SelectedIndex + 1, 0, 15 - 1, 0))
                            Case enumAggregate.CalendarYear To enumAggregate.ClimaticYear
                                assigndate = TimeBlock.AddYears(CInt(Choose(cboAssignedDateTime.SelectedIndex + 1, -1, -1, 0)))
                                ' The mid-year option uses fixed days counted from the year
                                ' already moved back by one: 1 July for calendar years, 1 April of
                                ' the next year for water years, and 1 October for climatic years.
                                If cboAssignedDateTime.SelectedIndex = 1 Then
                                    Select Case aggtype
                                        Case enumAggregate.CalendarYear : assigndate = New DateTime(assigndate.Year, 7, 1)
                                        Case enumAggregate.WaterYear : assigndate = New DateTime(assigndate.Year + 1, 4, 1)
                                        Case enumAggregate.ClimaticYear : assigndate = New DateTime(assigndate.Year, 10, 1)
                                    End Select
                                End If
                            ' Indexes 0 and 1 both give the season start in the year before
                            ' TimeBlock's year; index 2 keeps TimeBlock.
                            Case enumAggregate.Growing : assigndate = Choose(cboAssignedDateTime.SelectedIndex + 1, New DateTime(TimeBlock.Year - 1, cboMonth1.SelectedIndex + 1, cboDay1.SelectedIndex + 1), New DateTime(TimeBlock.Year - 1, cboMonth1.SelectedIndex + 1, cboDay1.SelectedIndex + 1), TimeBlock)
                        End Select
                        aggregated.Add(assigndate, SumConc)
                        ' With no aggregation each sample keeps its own time, and the loop ends after the last.
                        If aggtype = enumAggregate.None Then If TimeBlock = agg.Keys.Last Then Exit Do Else TimeBlock = agg.Keys(agg.IndexOfKey(TimeBlock) + 1)
                        If TimeBlock > agg.Keys.Last Then Exit Do
                    Loop

                    ' The BMD is created on the first pair, and its size and time axis come from
                    ' that pair's series; later pairs write into the same row positions.
                    If bmd Is Nothing Then
                        ' Define the class and write everything to it
                        bmd = New clsBMD(bmdfn, True, 1970, False, aggregated.Count, segments.Count, variables.Count)
                        With bmd
                            .BypassBoundsChecking = True
                            For isegs As Integer = 0 To segments.Count - 1
                                .SegmentName(isegs) = segments.Keys(isegs)
                            Next
                            For ivar As Integer = 0 To variables.Count - 1
                                .VarName(ivar) = variables.Keys(ivar)
                                ' Units are copied from the source variable of the same name.
                                .VarUnits(ivar) = dta.VarUnits(dta.VarIndex(.VarName(ivar)))
                            Next
                            For r As Integer = 0 To aggregated.Count - 1
                                .Time(r) = aggregated.Keys(r)
                            Next
                        End With
                    End If
                    For r As Integer = 0 To aggregated.Count - 1
                        ' The indexer order is variable, group, time row.
                        bmd(c, i, r) = aggregated.Values(r)
                    Next

                End With
            Next
        Next

        ' Both dictionaries were checked as non-empty above, so the first pair created bmd before
        ' this Close.
        bmd.Close()
        ' The new BMD is opened in the main form; for .bmd output it stays loaded there.
        FenreTiaForm.OpenDta(bmdfn)
        If IO.Path.GetExtension(fn).ToUpper <> ".BMD" Then
            With FenreTiaForm
                ' For other formats, the whole temporary dataset is selected and exported in the
                ' chosen format. The temporary file is then closed and deleted, and the main
                ' form's file list moves to its last entry.
                .SelectAll()
                .ExtractSelected(fn, FileFormat)
                .cboDta.Text = bmdfn
                .CloseFile()
                .cboDta.SelectedIndex = .cboDta.Items.Count - 1
                My.Computer.FileSystem.DeleteFile(bmdfn)
            End With
        End If
        Return True
    End Function

    ''' <summary>
    ''' Column 0 is read-only, so in practice this upper-cases the aggregation names. An empty
    ''' cell, or one a loaded setting left DBNull, becomes "".
    ''' </summary>
    Private Sub dgSegments_CellEndEdit(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgSegments.CellEndEdit
        dgSegments.Item(e.ColumnIndex, e.RowIndex).Value = CStr(TestNull(dgSegments.Item(e.ColumnIndex, e.RowIndex).Value, "")).ToUpper
    End Sub

    Private Sub txt_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSegments.Enter, txtVariables.Enter
        ' BeginInvoke delays SelectAll until the focus change has finished, so a mouse click that
        ' placed the caret doesn't undo the selection.
        Me.BeginInvoke(New Action(Sub() CType(sender, TextBox).SelectAll()))
    End Sub

    ''' <summary>
    ''' Each keystroke rebuilds both grids and discards any aggregation names or operations entered
    ''' so far.
    ''' </summary>
    Private Sub txt_TextChanged(sender As Object, e As System.EventArgs) Handles txtVariables.TextChanged, txtSegments.TextChanged
        RefreshForm()
    End Sub

    ''' <summary>
    ''' The Static keeps this button's last filter across clicks on this form instance.
    ''' </summary>
    Private Sub btnSegments_Click(sender As System.Object, e As System.EventArgs) Handles btnSegments.Click
        Static FilterString As String = ""
        FilterList(dgSegments, dta.GetSegmentTable, FilterString)
    End Sub
    Private Sub btnVariables_Click(sender As System.Object, e As System.EventArgs) Handles btnVariables.Click
        Static FilterString As String = ""
        FilterList(dgVariables, dta.GetVariableTable, FilterString)
    End Sub
    ''' <summary>
    ''' Replaces the grid's rows with the items picked in frmFilter. FilterString is ByRef, so the
    ''' caller's Static keeps the new filter only when the dialog returns OK.
    ''' </summary>
    Private Sub FilterList(dg As DataGridView, dt As DataTable, ByRef FilterString As String)
        Dim filter As New frmFilter(dt)
        filter.FilterString = FilterString
        If filter.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            FilterString = filter.FilterString
            With dg
                .SuspendLayout()
                .Rows.Clear()
                For Each item As String In filter.SelectedItems
                    .RowCount += 1
                    .Item(0, .RowCount - 1).Value = item
                    ' Segment rows default their aggregation name to the item itself and variable
                    ' rows to "None", as RefreshForm does.
                    .Item(1, .RowCount - 1).Value = IIf(dg Is dgSegments, item, "None")
                Next
                .ResumeLayout()
            End With
        End If
        filter.Dispose()
        filter = Nothing
    End Sub

    Private Sub TabControl1_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles TabControl1.SelectedIndexChanged
        ' Whenever the second tab is selected, the variables grid's scroll bars are set to
        ' vertical only, in place of the Both set by RefreshForm.
        If TabControl1.SelectedIndex = 1 Then
            With dgVariables
                .ScrollBars = Windows.Forms.ScrollBars.None
                .ScrollBars = Windows.Forms.ScrollBars.Vertical
            End With
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the grids with default names and operations and puts the three combos back on their
    ''' first item; the text filters are kept.
    ''' </summary>
    Private Sub lnkReset_Click(sender As System.Object, e As System.EventArgs) Handles lnkReset.Click
        RefreshForm()
        cboWeightingVar.SelectedIndex = 0
        cboAggregation.SelectedIndex = 0
        cboAssignedDateTime.SelectedIndex = 0
    End Sub
End Class
