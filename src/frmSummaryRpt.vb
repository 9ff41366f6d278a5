' Builds an HTML summary-statistics report for one or every segment and variable of a loaded
' dataset, optionally side by side with a second dataset, and shows it in the form's browser
' control. Load fills the segment, variable and flow lists from the first dataset, and any option
' change re-enables Refresh, whose click calls CreateReport and puts the returned HTML into
' rptHTML. CreateReport gathers each station's values inside the main form's date window and
' computes plain, flow-weighted and geometric statistics per dataset. When two datasets are given,
' it also computes error statistics between them over their common time steps. IsClosing is shared
' between the close handlers and the report loop so a long report stops once the form starts
' closing, and Copy puts the rendered HTML on the clipboard with the header the HTML clipboard
' format needs.
Imports System.IO
Imports HTMLBuilder
Imports HTMLBuilder.clsHTMLBuilder

Public Class frmSummaryRpt

    ''' <summary>
    ''' Per-dataset results for one station and parameter; Sum through ContainsNAN are filled by one
    ''' CalcStats overload and Percentiles by the other, while PercentileLow and PercentileHigh are
    ''' not assigned in this form.
    ''' </summary>
    Public Structure structStats
        Dim Count As Integer
        Dim Mean As Double
        Dim Sum As Double
        Dim StdDev As Double
        Dim Min As Double
        Dim Max As Double
        Dim PercentileLow As Double
        Dim PercentileHigh As Double
        Dim Percentiles() As Double
        Dim ContainsNAN As Boolean
    End Structure

    ''' <summary>
    ''' Differences between the two datasets for one station and parameter; MinError and MaxError
    ''' are computed directly, and the other fields keep their zero defaults unless the
    ''' least-squares fit succeeds.
    ''' </summary>
    Public Structure structErrorStats
        Dim R2 As Double
        Dim MeanAbsError As Double
        Dim RMSError As Double
        Dim MinError As Double
        Dim MaxError As Double
        Dim NormRMSError As Double
        Dim IndexOfAgreement As Double
    End Structure

    ''' <summary>
    ''' Index 0 always holds the first dataset passed to the constructor; index 1 stays Nothing
    ''' unless a second one is given, and the per-dataset loop stops at the first Nothing entry.
    ''' </summary>
    Friend dta(1) As clsDataSource      'DataArray corresponding to this report.  Allows comparison of 2 datasets.
    ''' <summary>
    ''' True only when a second dataset was supplied; it decides every extra column, row and error
    ''' statistic in the report.
    ''' </summary>
    Friend IsComparison As Boolean
    ''' <summary>
    ''' Set by either close path and checked once per station in CreateReport so report generation
    ''' can stop early.
    ''' </summary>
    Dim IsClosing As Boolean
    Sub New(ByVal dta1 As clsDataSource, Optional ByVal dta2 As clsDataSource = Nothing)
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        dta(0) = dta1
        If (Not dta2 Is Nothing) Then
            dta(1) = dta2
            IsComparison = True
        End If
    End Sub

    ''' <summary>
    ''' Returns an empty string when no segment is selected, so callers can test for "" instead of
    ''' an index.
    ''' </summary>
    Private Function ActiveStation() As String
        If cboSegment.SelectedIndex = -1 Then Return ""
        Return cboSegment.Text
    End Function

    Private Function ActiveParameter() As String
        ' Returns Nothing rather than "" when either list has no selection; in VB a Nothing string
        ' still compares equal to "", so the guard in CreateReport treats both the same way.
        If ActiveStation() = "" OrElse cboVariable.SelectedIndex = -1 Then Return Nothing
        Return cboVariable.Text
    End Function

    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClose.Click
        IsClosing = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' The window position is stored under the same key that Load reads back, so the form reopens
    ''' where it was closed.
    ''' </summary>
    Private Sub frmSummaryRpt_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        SaveWindowPos("FenreTia", Me)
    End Sub

    ''' <summary>
    ''' Also set here so that closing through the title bar, and not only through the button,
    ''' interrupts a report in progress.
    ''' </summary>
    Private Sub frmSummaryRpt_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        IsClosing = True
    End Sub

    Private Sub frmSummaryRpt_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        GetWindowPos("FenreTia", Me)

        ' The lists come from the first dataset only; CreateReport then looks up the same segment
        ' and variable names in the second dataset.
        With dta(0)
            cboSegment.Items.AddRange(.SegmentNames())
            ' The "(All ...)" entry must stay last: CreateReport detects it by its "(All" prefix
            ' and stops one item short of the end when expanding it.
            cboSegment.Items.Add("(All Segments)")
            ' After the Add above, the list always has at least one item, so this selects index 0.
            cboSegment.SelectedIndex = IIf(cboSegment.Items.Count = 0, -1, 0)
            cboVariable.Items.AddRange(.VarNames())
            cboVariable.Items.Add("(All Variables)")
            cboVariable.SelectedIndex = IIf(cboVariable.Items.Count = 0, -1, 0)
            ' The main form's current segment and variable are then applied over that default
            ' selection.
            cboSegment.Text = FenreTiaForm.SelectedSeg
            cboVariable.Text = FenreTiaForm.SelectedVar
            ' The flow list offers every variable and has no "(All" entry, because a single
            ' variable supplies the weights.
            cboFlow.Items.AddRange(.VarNames())
            cboFlow.SelectedIndex = IIf(cboFlow.Items.Count = 0, -1, 0)
            ' Copy stays off until a report has been built; Refresh starts on so the first report
            ' can be requested.
            btnCopy.Enabled = False
            btnRefresh.Enabled = True
        End With
    End Sub

    ''' <summary>
    ''' Any change to the selections or options makes the shown report stale, so Refresh is
    ''' re-enabled; Copy is left as it is.
    ''' </summary>
    Private Sub cbo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboSegment.SelectedIndexChanged, cboVariable.SelectedIndexChanged, chkFlowWeighted.CheckedChanged, chkGeoMeans.CheckedChanged, cboFlow.SelectedIndexChanged
        btnRefresh.Enabled = True
    End Sub

    Private Sub btnCopy_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCopy.Click
        'Copy the CONTENT of the html rpt to the clipboard as HTML format
        'Note that to be recognized as HTML format by apps, the header needs to be in a specific format!
        Dim Head As String = String.Format("Version:1.0{0}" & _
                          "StartHTML:0000000105{0}" & _
                          "EndHTML:{1,10:0}{0}" & _
                          "StartFragment:0000000105{0}" & _
                          "EndFragment:{1,10:0}{0}", _
                          vbCrLf, rptHTML.DocumentText.Length + 105)

        ' Each header line, counted with its CRLF, is 13, 22, 20, 26 and 24 characters long, 105
        ' in all, so the HTML starts right after the header at offset 105 and ends at its length
        ' plus 105. For example, a 2,000-character report gives 2105. The {1,10:0} field pads the
        ' number to ten characters, so the header length never changes with the number.
        Clipboard.SetDataObject(New DataObject(DataFormats.Html, Head & rptHTML.DocumentText))
    End Sub

    ''' <summary>
    ''' Returns the whole report as an HTML string, or "" when either argument is empty or an error
    ''' is caught; Station and Parameter can each be a single name or the matching "(All ...)" list
    ''' entry.
    ''' </summary>
    Public Function CreateReport(ByVal Station As String, ByVal Parameter As String, Optional ByVal FontSize As enumFontSize = enumFontSize.Font_4) As String
        Try
            If Station = "" Or Parameter = "" Then Return ""

            Me.Cursor = Cursors.WaitCursor
            WriteProgress(FenreTiaForm, "Generating report...")

            Dim Stations As New List(Of String)
            ' "(All" expands to every segment in the list except the last entry, with duplicates
            ' dropped and the names sorted; for example, items B, A, B, (All Segments) give A, B.
            If Station.StartsWith("(All") Then
                For i As Integer = 0 To cboSegment.Items.Count - 2 'The last item is the " (all) " item...
                    If Not Stations.Contains(CStr(cboSegment.Items(i))) Then Stations.Add(CStr(cboSegment.Items(i)))
                Next
                Stations.Sort()
            Else
                Stations.Add(Station)
            End If

            Dim Parms As New List(Of String)
            ' Variables expand the same way: duplicates are removed, the trailing "(All" entry is
            ' skipped, and the result is sorted.
            If Parameter.StartsWith("(All") Then
                For i As Integer = 0 To cboVariable.Items.Count - 2 'The last item is the " (all) " item...
                    If Not Parms.Contains(CStr(cboVariable.Items(i))) Then Parms.Add(CStr(cboVariable.Items(i)))
                Next
                Parms.Sort()
            Else
                Parms.Add(Parameter)
            End If

            ' With one station, each parameter gets a vertical table of labelled statistic rows;
            ' with several stations, it gets one row per station under a two-row heading.
            Dim OneStation As Boolean = (Stations.Count = 1)
            Dim ContainsNAN As Boolean = False
            Dim ContainsZeros As Boolean = False    'if any zeros occur when computing GeoMean.  Affects only user notification, since these numbers are treated as 1.0 in the calculation

            With New clsHTMLBuilder
                .AppendFont(FontSize, enumColors.Black)
                .AppendPara(enumAlign.Center, "Summary Statistics")
                ' Each parameter gets its own heading paragraph and its own table, which
                ' AppendTableEnd closes after the station loop.
                For Each Parameter In Parms
                    If OneStation Then
                        .AppendPara(enumAlign.Center, $"Station: {Stations(0)}; Parameter: {Parameter}")
                        .AppendTable(0, enumWidthUnits.Pixels, enumBorderStyle.NarrowBox, 1, enumDividerStyle.None, enumAlign.Center)
                        .AppendTableColumn("Statistic", enumAlign.Center, enumAlign.Center, 0, enumWidthUnits.Pixels, enumColors.White, enumColors.LightGray)
                        .AppendTableColumn(Path.GetFileName(dta(0).FileName), enumAlign.Center, enumAlign.Center, 0, enumWidthUnits.Pixels, enumColors.White, enumColors.LightGray)
                        If Me.IsComparison Then .AppendTableColumn(Path.GetFileName(dta(1).FileName), enumAlign.Center, enumAlign.Center, 0, enumWidthUnits.Pixels, enumColors.White, enumColors.LightGray)
                    Else
                        ' The date range shown is the whole first dataset, from its first to its
                        ' last time step, not the date window used for the statistics.
                        .AppendPara(enumAlign.Center, $"Parameter: {Parameter}; Date Range: {dta(0).Time(0):d} - {dta(0).Time(dta(0).NumTimes - 1):d}")
                        .AppendTable(0, enumWidthUnits.Pixels, enumBorderStyle.NarrowBox, 1, enumDividerStyle.None, enumAlign.Center)
                        .AppendTableRow()
                        .AppendTableColumnHeading("Station", 1, 2, 0, enumWidthUnits.Pixels, enumColors.White, enumColors.LightGray)
                        ' The span of each dataset heading equals the number of statistic columns
                        ' added below for that dataset: four fixed ones (Mean, Median, 5 and 95
                        ' %tile), one more for the weighted mean and two more for the geometric
                        ' means. With both boxes checked, that is 4 + 1 + 2 = 7.
                        .AppendTableColumnHeading(Path.GetFileName(dta(0).FileName), CInt(4 + IIf(chkFlowWeighted.Checked, 1, 0) + IIf(chkGeoMeans.Checked, 2, 0)), 1, 0, enumWidthUnits.Pixels, enumColors.White, enumColors.LightGray)
                        If Me.IsComparison Then
                            .AppendTableColumnHeading(Path.GetFileName(dta(1).FileName), CInt(4 + IIf(chkFlowWeighted.Checked, 1, 0) + IIf(chkGeoMeans.Checked, 2, 0)), 1, 0, enumWidthUnits.Pixels, enumColors.White, enumColors.LightGray)
                            ' The five error headings take the same 1, 2 span arguments as the
                            ' Station heading, and each one is matched by one of the five blank
                            ' columns appended at the end below.
                            .AppendTableColumnHeading("R^2", 1, 2, 0, enumWidthUnits.Pixels, enumColors.White, enumColors.LightGray)
                            .AppendTableColumnHeading("Mean Abs Err", 1, 2, 0, enumWidthUnits.Pixels, enumColors.White, enumColors.LightGray)
                            .AppendTableColumnHeading("RMS Err", 1, 2, 0, enumWidthUnits.Pixels, enumColors.White, enumColors.LightGray)
                            .AppendTableColumnHeading("Norm RMS Err", 1, 2, 0, enumWidthUnits.Pixels, enumColors.White, enumColors.LightGray)
                            .AppendTableColumnHeading("Index of Agrmt", 1, 2, 0, enumWidthUnits.Pixels, enumColors.White, enumColors.LightGray)
                        End If
                        .AppendTableRowEnd()
                        ' This blank column sits under the Station heading; each row puts the
                        ' station name in it.
                        .AppendTableColumn("", enumAlign.Center, enumAlign.Center, 0, enumWidthUnits.Pixels, enumColors.White, enumColors.LightGray)
                        .AppendTableColumn("Mean", enumAlign.Center, enumAlign.Center, 10, enumWidthUnits.Percent, enumColors.White, enumColors.LightGray)
                        If chkGeoMeans.Checked Then .AppendTableColumn("GeoMean", enumAlign.Center, enumAlign.Center, 10, enumWidthUnits.Percent, enumColors.White, enumColors.LightGray)
                        .AppendTableColumn("Median", enumAlign.Center, enumAlign.Center, 10, enumWidthUnits.Percent, enumColors.White, enumColors.LightGray)
                        .AppendTableColumn("5 %tile", enumAlign.Center, enumAlign.Center, 10, enumWidthUnits.Percent, enumColors.White, enumColors.LightGray)
                        .AppendTableColumn("95 %tile", enumAlign.Center, enumAlign.Center, 10, enumWidthUnits.Percent, enumColors.White, enumColors.LightGray)
                        If chkFlowWeighted.Checked Then
                            .AppendTableColumn("Wtd Mean", enumAlign.Center, enumAlign.Center, 10, enumWidthUnits.Percent, enumColors.White, enumColors.LightGray)
                            If chkGeoMeans.Checked Then .AppendTableColumn("Wtd GeoMean", enumAlign.Center, enumAlign.Center, 10, enumWidthUnits.Percent, enumColors.White, enumColors.LightGray)
                        Else
                            If chkGeoMeans.Checked Then .AppendTableColumn("GeoMean", enumAlign.Center, enumAlign.Center, 10, enumWidthUnits.Percent, enumColors.White, enumColors.LightGray)
                        End If
                        ' The second dataset's columns repeat the first dataset's columns in the
                        ' same order, so the row cells below must be appended in that order too.
                        If Me.IsComparison Then
                            .AppendTableColumn("Mean", enumAlign.Center, enumAlign.Center, 10, enumWidthUnits.Percent, enumColors.White, enumColors.LightGray)
                            If chkGeoMeans.Checked Then .AppendTableColumn("GeoMean", enumAlign.Center, enumAlign.Center, 10, enumWidthUnits.Percent, enumColors.White, enumColors.LightGray)
                            .AppendTableColumn("Median", enumAlign.Center, enumAlign.Center, 10, enumWidthUnits.Percent, enumColors.White, enumColors.LightGray)
                            .AppendTableColumn("5 %tile", enumAlign.Center, enumAlign.Center, 10, enumWidthUnits.Percent, enumColors.White, enumColors.LightGray)
                            .AppendTableColumn("95 %tile", enumAlign.Center, enumAlign.Center, 10, enumWidthUnits.Percent, enumColors.White, enumColors.LightGray)
                            If chkFlowWeighted.Checked Then
                                .AppendTableColumn("Wtd Mean", enumAlign.Center, enumAlign.Center, 10, enumWidthUnits.Percent, enumColors.White, enumColors.LightGray)
                                If chkGeoMeans.Checked Then .AppendTableColumn("Wtd GeoMean", enumAlign.Center, enumAlign.Center, 10, enumWidthUnits.Percent, enumColors.White, enumColors.LightGray)
                            Else
                                If chkGeoMeans.Checked Then .AppendTableColumn("GeoMean", enumAlign.Center, enumAlign.Center, 10, enumWidthUnits.Percent, enumColors.White, enumColors.LightGray)
                            End If
                            .AppendTableColumn("", enumAlign.Center, enumAlign.Center, 10, enumWidthUnits.Percent, enumColors.White, enumColors.LightGray)
                            .AppendTableColumn("", enumAlign.Center, enumAlign.Center, 10, enumWidthUnits.Percent, enumColors.White, enumColors.LightGray)
                            .AppendTableColumn("", enumAlign.Center, enumAlign.Center, 10, enumWidthUnits.Percent, enumColors.White, enumColors.LightGray)
                            .AppendTableColumn("", enumAlign.Center, enumAlign.Center, 10, enumWidthUnits.Percent, enumColors.White, enumColors.LightGray)
                            .AppendTableColumn("", enumAlign.Center, enumAlign.Center, 10, enumWidthUnits.Percent, enumColors.White, enumColors.LightGray)
                        End If
                    End If

                    For Each Station In Stations
                        ' Progress reports the station's position in the sorted list; for example,
                        ' the third of ten stations is reported as 2 of 9.
                        If Not OneStation Then WriteProgress(FenreTiaForm, Stations.IndexOf(Station), Stations.Count - 1, "Analyzing data for {0}...", Station)
                        ' Checked before each station, so a close request ends the report without
                        ' processing the remaining stations; the Finally block still runs.
                        If IsClosing Then Return False
                        'First, compute statistics for each data set
                        Dim stats(1) As structStats
                        ' The weighted and geometric means stay 0 when neither option box is
                        ' checked.
                        Dim wtdmean(1) As Double, geomean(1) As Double, wtdgeomean(1) As Double
                        Dim errorstats As New structErrorStats  'If both data arrays are loaded, this is used to report differences between them
                        ' Runs once per loaded dataset; Exit For ends the loop after index 0 when
                        ' there is no second dataset.
                        For i As Integer = 0 To 1
                            If dta(i) Is Nothing Then Exit For
                            ' concs holds the values in time order, so concs(j) belongs to time
                            ' step startindex + j, and the weight lookup below relies on that.
                            Dim concs As New List(Of Double)
                            Dim startindex As Long, endindex As Long
                            ' Both datasets use the main form's date window, but each maps the
                            ' dates through its own TimeIndex, so their counts can differ.
                            With dta(i)
                                Dim j As Long
                                ' Both indexes are clamped to the time steps, and the steps at
                                ' both dates are included. If the start is at or beyond NumTimes
                                ' the loop adds nothing.
                                startindex = Math.Min(.NumTimes, .TimeIndex(FenreTiaForm.dtStarting.Value))
                                endindex = Math.Min(.NumTimes - 1, .TimeIndex(FenreTiaForm.dtEnding.Value))
                                For j = startindex To endindex
                                    concs.Add(.Conc(.VarIndex(Parameter), .SegmentIndex(Station), j))
                                Next
                            End With
                            With stats(i)
                                CalcStats(concs.ToArray, .Sum, .Mean, .StdDev, .Count, .Min, .Max, .ContainsNAN)
                                If .ContainsNAN Then ContainsNAN = True 'Ensure that, even with multiple datasets, if any of them is NAN, we get the message
                                ' The second overload fills Percentiles, which is read below by
                                ' fixed positions.
                                CalcStats(concs.ToArray, .Percentiles)
                                ' Either option needs this pass, because geometric means are
                                ' reported even without flow weighting.
                                If chkFlowWeighted.Checked Or chkGeoMeans.Checked Then
                                    With dta(i)
                                        Dim sum_weight As Double = 0.0, sum_wtdconc As Double = 0.0, sum_logconc As Double = 0.0, sum_logconcwtd As Double = 0.0
                                        For j As Integer = 0 To concs.Count - 1
                                            ' The weight is the flow variable's value at the same
                                            ' segment and time step as the concentration.
                                            Dim Weight As Double = .Conc(.VarIndex(cboFlow.Text), .SegmentIndex(Station), startindex + j)
                                            sum_weight += Weight
                                            sum_wtdconc += concs(j) * Weight
                                            If concs(j) <= 0 Then ContainsZeros = True
                                            ' Values of zero or below are logged as 1, so they add
                                            ' 0 to the log sums but still count in the divisor;
                                            ' for example, 10, 100 and 0 give logs of 1, 2 and 0,
                                            ' a mean of 1, and a geometric mean of 10.
                                            sum_logconc += Math.Log10(IIf(concs(j) <= 0, 1, concs(j)))
                                            sum_logconcwtd += Math.Log10(IIf(concs(j) <= 0, 1, concs(j))) * Weight
                                        Next
                                        ' This is Double division, so a zero weight sum gives NaN
                                        ' or infinity instead of raising an error; an empty window
                                        ' likewise makes the plain geometric mean NaN through 0/0.
                                        wtdmean(i) = sum_wtdconc / sum_weight
                                        geomean(i) = Math.Pow(10, sum_logconc / concs.Count)
                                        ' The weighted geometric mean is 10 raised to the
                                        ' weight-averaged log; for example, weights 1 and 3 on 10
                                        ' and 100 give (1 + 6) / 4 = 1.75, about 56.234.
                                        wtdgeomean(i) = Math.Pow(10, sum_logconcwtd / sum_weight)
                                    End With
                                End If
                            End With
                        Next

                        If Me.IsComparison Then
                            'Determine commonality of the 2 datasets
                            'Note: although the domain of the 2 datasets may differ, the comparison only happens in the range
                            'of the smallest so there will be no exception.
                            Dim cnt As Integer = CInt(Math.Min(dta(0).NumTimes, dta(1).NumTimes))
                            ' Row 0 holds the first dataset and row 1 the second, which is the
                            ' layout passed to ComputeLeastSquares. If either dataset has no time
                            ' steps, cnt is 0, reading vals(1, 0) below raises an exception, and
                            ' the Catch turns it into an error message and an empty report.
                            Dim vals(1, cnt - 1) As Double
                            For i As Integer = 0 To 1
                                For j As Integer = 0 To cnt - 1
                                    With dta(i)
                                        vals(i, j) = dta(i).Conc(.VarIndex(Parameter), .SegmentIndex(Station), j)
                                    End With
                                Next
                            Next
                            ' Both extremes start from the first difference.
                            errorstats.MinError = vals(1, 0) - vals(0, 0) : errorstats.MaxError = errorstats.MinError
                            ' Differences are the second dataset minus the first, so a positive
                            ' MaxError means the second dataset ran higher; for example, 5 against
                            ' 7 gives +2.
                            For i As Integer = 0 To cnt - 1
                                errorstats.MinError = Math.Min(errorstats.MinError, vals(1, i) - vals(0, i))
                                errorstats.MaxError = Math.Max(errorstats.MaxError, vals(1, i) - vals(0, i))
                            Next
                            Dim fs As structFitStats
                            ' When the fit fails, R2 and the other fit-based fields keep the zeros
                            ' from New structErrorStats, and those zeros are still printed.
                            If modProbability.ComputeLeastSquares(vals, enumCurveFit.Linear, fs) Then
                                ' R2 is the square of the correlation coefficient; for example,
                                ' 0.9 gives 0.81.
                                errorstats.R2 = fs.CorrCoef ^ 2
                                errorstats.MeanAbsError = fs.MeanAbsError
                                errorstats.RMSError = fs.RMSError
                                errorstats.NormRMSError = fs.NormRMSError
                                errorstats.IndexOfAgreement = fs.IndexOfAgreement
                            End If
                        End If

                        ' Single-station output adds one row per statistic with the label first,
                        ' matching the Statistic column followed by one column per dataset.
                        If OneStation Then
                            If IsComparison Then
                                .AppendTableRow("Count:", stats(0).Count.ToString("N0"), stats(1).Count.ToString("N0"))
                                .AppendTableRow("Mean:", stats(0).Mean.ToString("N3"), stats(1).Mean.ToString("N3"))
                                ' The percentile array is read by position: 0 = 5 %tile, 1 = 10
                                ' %tile, 9 = median, 17 = 90 %tile, 18 = 95 %tile. Any change to
                                ' what CalcStats fills must keep these positions.
                                .AppendTableRow("Median:", stats(0).Percentiles(9).ToString("N3"), stats(1).Percentiles(9).ToString("N3"))
                                .AppendTableRow("Std Dev:", stats(0).StdDev.ToString("N3"), stats(1).StdDev.ToString("N3"))
                                .AppendTableRow("Min:", stats(0).Min.ToString("N3"), stats(1).Min.ToString("N3"))
                                .AppendTableRow("Max:", stats(0).Max.ToString("N3"), stats(1).Max.ToString("N3"))
                                .AppendTableRow("5 %tile:", stats(0).Percentiles(0).ToString("N3"), stats(1).Percentiles(0).ToString("N3"))
                                .AppendTableRow("10 %tile:", stats(0).Percentiles(1).ToString("N3"), stats(1).Percentiles(1).ToString("N3"))
                                .AppendTableRow("90 %tile:", stats(0).Percentiles(17).ToString("N3"), stats(1).Percentiles(17).ToString("N3"))
                                .AppendTableRow("95 %tile:", stats(0).Percentiles(18).ToString("N3"), stats(1).Percentiles(18).ToString("N3"))
                                ' This follows the same precedence as the headings: with both
                                ' boxes checked the weighted geometric mean replaces the plain
                                ' one, and otherwise the plain geometric mean is shown.
                                If chkFlowWeighted.Checked Then
                                    .AppendTableRow("Wtd Mean:", wtdmean(0).ToString("N3"), wtdmean(1).ToString("N3"))
                                    If chkGeoMeans.Checked Then .AppendTableRow("Wtd GeoMean:", wtdgeomean(0).ToString("N3"), wtdgeomean(1).ToString("N3"))
                                Else
                                    If chkGeoMeans.Checked Then .AppendTableRow("GeoMean:", geomean(0).ToString("N3"), geomean(1).ToString("N3"))
                                End If

                            Else
                                .AppendTableRow("Count:", stats(0).Count.ToString("N0"))
                                .AppendTableRow("Mean:", stats(0).Mean.ToString("N3"))
                                .AppendTableRow("Median:", stats(0).Percentiles(9).ToString("N3"))
                                .AppendTableRow("Std Dev:", stats(0).StdDev.ToString("N3"))
                                .AppendTableRow("Min:", stats(0).Min.ToString("N3"))
                                .AppendTableRow("Max:", stats(0).Max.ToString("N3"))
                                .AppendTableRow("5 %tile:", stats(0).Percentiles(0).ToString("N3"))
                                .AppendTableRow("10 %tile:", stats(0).Percentiles(1).ToString("N3"))
                                .AppendTableRow("90 %tile:", stats(0).Percentiles(17).ToString("N3"))
                                .AppendTableRow("95 %tile:", stats(0).Percentiles(18).ToString("N3"))
                                If chkFlowWeighted.Checked Then
                                    .AppendTableRow("Wtd Mean:", wtdmean(0).ToString("N3"))
                                    If chkGeoMeans.Checked Then .AppendTableRow("Wtd GeoMean:", wtdgeomean(0).ToString("N3"))
                                Else
                                    If chkGeoMeans.Checked Then .AppendTableRow("GeoMean:", geomean(0).ToString("N3"))
                                End If

                            End If
                        Else
                            ' A station with no values in the date window for the first dataset
                            ' gets no row at all, and no comparison cells either, because Continue
                            ' For skips the rest of this pass.
                            If stats(0).Count = 0 Then Continue For
                            .AppendTableRow()
                            .AppendTableCell(Station)
                            ' Cells must follow the heading's column order: station, Mean,
                            ' optional GeoMean, Median, 5 and 95 %tile, then the weighted or
                            ' geometric columns.
                            .AppendTableCell(stats(0).Mean.ToString("N3"))
                            If chkGeoMeans.Checked Then .AppendTableCell(geomean(0).ToString("N3"))
                            .AppendTableCell(stats(0).Percentiles(9).ToString("N3"))
                            .AppendTableCell(stats(0).Percentiles(0).ToString("N3"))
                            .AppendTableCell(stats(0).Percentiles(18).ToString("N3"))
                            If chkFlowWeighted.Checked Then
                                .AppendTableCell(wtdmean(0).ToString("N3"))
                                If chkGeoMeans.Checked Then .AppendTableCell(wtdgeomean(0).ToString("N3"))
                            Else
                                If chkGeoMeans.Checked Then .AppendTableCell(geomean(0).ToString("N3"))
                            End If

                            If IsComparison Then
                                .AppendTableCell(stats(1).Mean.ToString("N3"))
                                If chkGeoMeans.Checked Then .AppendTableCell(geomean(1).ToString("N3"))
                                .AppendTableCell(stats(1).Percentiles(9).ToString("N3"))
                                .AppendTableCell(stats(1).Percentiles(0).ToString("N3"))
                                .AppendTableCell(stats(1).Percentiles(18).ToString("N3"))
                                If chkFlowWeighted.Checked Then
                                    .AppendTableCell(wtdmean(1).ToString("N3"))
                                    If chkGeoMeans.Checked Then .AppendTableCell(wtdgeomean(1).ToString("N3"))
                                Else
                                    If chkGeoMeans.Checked Then .AppendTableCell(geomean(1).ToString("N3"))
                                End If

                            End If
                        End If

                        ' For one station, the error statistics become extra label-and-value rows
                        ' under the statistic table; for several stations, they fill the five
                        ' trailing error columns of the current station's row, which
                        ' AppendTableRowEnd then closes.
                        If IsComparison Then
                            If OneStation Then
                                .AppendTableRow()
                                .AppendTableCell(enumAlign.Center, "Coef Det (R^2):")
                                ' R^2 and the index of agreement are shown with two decimals, and
                                ' the differences and errors with three.
                                .AppendTableCell(enumAlign.Center, 1, 2, $"{errorstats.R2:N2}")
                                .AppendTableRowEnd()

                                .AppendTableRow()
                                .AppendTableCell(enumAlign.Center, "Minimum Difference:")
                                .AppendTableCell(enumAlign.Center, 1, 2, $"{errorstats.MinError:N3}")
                                .AppendTableRowEnd()

                                .AppendTableRow()
                                .AppendTableCell(enumAlign.Center, "Maximum Difference:")
                                .AppendTableCell(enumAlign.Center, 1, 2, $"{errorstats.MaxError:N3}")
                                .AppendTableRowEnd()

                                .AppendTableRow()
                                .AppendTableCell(enumAlign.Center, "Mean Abs Error:")
                                .AppendTableCell(enumAlign.Center, 1, 2, $"{errorstats.MeanAbsError:N3}")
                                .AppendTableRowEnd()

                                .AppendTableRow()
                                .AppendTableCell(enumAlign.Center, "RMS Error:")
                                .AppendTableCell(enumAlign.Center, 1, 2, $"{errorstats.RMSError:N3}")
                                .AppendTableRowEnd()

                                .AppendTableRow()
                                .AppendTableCell(enumAlign.Center, "Norm RMS Error:")
                                .AppendTableCell(enumAlign.Center, 1, 2, $"{errorstats.NormRMSError:N3}")
                                .AppendTableRowEnd()

                                .AppendTableRow()
                                .AppendTableCell(enumAlign.Center, "Index of Agreement:")
                                .AppendTableCell(enumAlign.Center, 1, 2, $"{errorstats.IndexOfAgreement:N2}")
                                .AppendTableRowEnd()
                            Else
                                .AppendTableCell($"{errorstats.R2:N2}")
                                .AppendTableCell($"{errorstats.MeanAbsError:N3}")
                                .AppendTableCell($"{errorstats.RMSError:N3}")
                                .AppendTableCell($"{errorstats.NormRMSError:N3}")
                                .AppendTableCell($"{errorstats.IndexOfAgreement:N2}")
                                .AppendTableRowEnd()
                            End If
                        End If

                    Next
                    ' Closes this parameter's table before the next parameter starts its own
                    ' heading and table.
                    .AppendTableEnd()
                Next
                ' The warnings are shown once, after all tables, because the flags collect across
                ' every parameter, station and dataset.
                If ContainsNAN Then WarningMsg("One or more data series contained invalid (NAN) values which were excluded from the statistics.")
                If chkGeoMeans.Checked And ContainsZeros Then WarningMsg("One or more data series contained invalid (zero or negative) values which were treated as having a value of 1.0 when calculating the geometric means.")
                .AppendFontEnd()
                ' The font is closed before ToString, so the returned string is the finished
                ' document.
                Return .ToString
            End With

        Catch ex As Exception
            ' Any failure shows the error and returns "", which leaves the browser control blank
            ' after Refresh.
            ErrorMsg("", ex)
            Return ""
        Finally
            ' Runs on every exit, including the early "" return and an interrupted report, so the
            ' progress call and the cursor reset always happen.
            WriteProgress(FenreTiaForm) : Me.Cursor = Cursors.Default
        End Try
    End Function

    Private Sub chkFlowWeighted_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkFlowWeighted.CheckedChanged
        ' The flow list matters only for weighting, so it is usable only while the box is checked;
        ' the shared handler also re-enables Refresh.
        cboFlow.Enabled = chkFlowWeighted.Checked
    End Sub

    ''' <summary>
    ''' Always rebuilds the report with the default font size from the current list texts;
    ''' afterwards Refresh stays off until an option changes, and Copy turns on because a report now
    ''' exists.
    ''' </summary>
    Private Sub btnRefresh_Click(sender As Object, e As EventArgs) Handles btnRefresh.Click
        With rptHTML
            .DocumentText = CreateReport(cboSegment.Text, cboVariable.Text)
        End With
        btnRefresh.Enabled = False
        btnCopy.Enabled = True
    End Sub
End Class
