' Fills the info tree on the first tab with a summary of the current data source: file name, size,
' flags, and counts of descriptions, segments, variables, times, values and flow paths. Nodes for
' descriptions, segments, times and flow paths get only a placeholder child here, while the
' variable node is filled at once. When a list of loaded files exists and IsCalculated is set, the
' first two files are compared time by time on a worker thread, and the largest signed difference
' is added as a last node. IsCancelled is reset before the comparison and checked after each time
' step.
Imports BMD2Net

Partial Public Class frmFenreTia
    Inherits System.Windows.Forms.Form

#Region " Enumerations "

    ''' <summary>
    ''' Members take the default values 0 through 5 in declaration order, so BMD is 0 and R is 5.
    ''' </summary>
    Friend Enum enumFileFormat
        BMD
        BMD2
        TXT
        CSV
        WRDB
        R
    End Enum

#End Region

#Region " Private Subroutines "

    ''' <summary>
    ''' Async Sub, so callers cannot await it. Errors are caught here, and the status line is
    ''' cleared in Finally on every path, including the early Exit Sub.
    ''' </summary>
    Private Async Sub ResetInfo()
        Dim fileSize As Double
        Dim sizeUnit As String
        Dim ndDescr As TreeNode, ndSegs As TreeNode, ndVars As TreeNode, ndTimes As TreeNode, ndFlows As TreeNode
        Dim varNum As Long

        Try
            ' On any other tab nothing is cleared or rebuilt, so the tree keeps its previous
            ' content.
            If TabControl1.SelectedIndex = 0 Then
                tvInfo.Nodes.Clear()

                If dta Is Nothing Then Exit Sub

                tvInfo.Nodes.Add(String.Format("Filename: {0}", dta.FileName))
                ' The strict greater-than tests step the unit at most three times. For example,
                ' 5,000,000 bytes becomes 4,882.81 KB and then 4.77 MB, and stops there. Exactly
                ' 1024 bytes stays "1,024.00 B".
                fileSize = My.Computer.FileSystem.GetFileInfo(dta.FileName).Length
                sizeUnit = "B"
                If fileSize > 1024 Then
                    fileSize /= 1024 : sizeUnit = "KB"
                End If
                If fileSize > 1024 Then
                    fileSize /= 1024 : sizeUnit = "MB"
                End If
                If fileSize > 1024 Then
                    fileSize /= 1024 : sizeUnit = "GB"
                End If
                tvInfo.Nodes.Add(String.Format("File Size: {0:N2} {1}", fileSize, sizeUnit))
                tvInfo.Nodes.Add(String.Format("File is Optimized: {0}", IIf(dta.IsOptimized, "Yes", "No")))
                tvInfo.Nodes.Add(String.Format("Data Stored in RAM: {0}", IIf(dta.IsInRAM, "Yes", "No")))
                If dta.DataType = clsDataSource.enumDataType.HYD Or dta.DataType = clsDataSource.enumDataType.BMD2 Then
                    ndDescr = tvInfo.Nodes.Add(String.Format("Descriptions: {0}", dta.NumDescriptions))
                    ' The placeholder child makes the node show an expand arrow before any real
                    ' children exist.
                    ndDescr.Nodes.Add("Stand by...")
                    ndDescr = Nothing
                End If
                ndSegs = tvInfo.Nodes.Add(String.Format("Segments: {0}", dta.NumSegments.ToString("N0")))
                ndSegs.Nodes.Add("Stand by...")
                ndSegs = Nothing
                ndVars = tvInfo.Nodes.Add(String.Format("Variables: {0}", dta.NumVars.ToString("N0")))
                ' HYD sources list names only. Other sources add units and the minimum and maximum
                ' in E3 format, so 0.00123 shows as 1.230E-003.
                For varNum = 0 To dta.NumVars - 1
                    If dta.DataType = clsDataSource.enumDataType.HYD Then
                        ndVars.Nodes.Add(String.Format("{0}", dta.VarName(varNum)))
                    Else
                        ndVars.Nodes.Add(String.Format("{0} ({1}):  {2:E3} - {3:E3}", dta.VarName(varNum), dta.VarUnits(varNum), dta.VarMin(CInt(varNum)), dta.VarMax(CInt(varNum))))
                    End If
                Next
                ndVars = Nothing
                ndTimes = tvInfo.Nodes.Add(String.Format("Times: {0}", dta.NumTimes.ToString("N0")))
                ndTimes.Nodes.Add("Stand by...")
                ndTimes = Nothing
                ' Product of the three counts, e.g. 10 segments × 3 variables × 100 times gives
                ' 3,000.
                tvInfo.Nodes.Add(String.Format("Values: {0}", (dta.NumSegments * dta.NumVars * dta.NumTimes).ToString("N0")))
                If dta.DataType = clsDataSource.enumDataType.HYD Then
                    ndFlows = tvInfo.Nodes.Add(String.Format("Flow Paths: {0}", dta.NumFlowPaths))
                    ndFlows.Nodes.Add("Stand by...")
                    ndFlows = Nothing
                End If

                Dim k = 0
                If (lstDta.Count > 0) AndAlso IsCalculated Then
                    Dim maxDelta As Single = 0
                    Dim maxSegIndex As Integer = -1
                    Dim maxVarIndex As Integer = -1

                    IsCancelled = False
                    ' Compare the first two loaded files off the UI thread. The largest difference in
                    ' size, up or down, is kept with its sign.
                    Await Task.Run(Sub()
                                       ' These limits are inclusive loop bounds, hence the minus
                                       ' one.
                                       Dim numSegs As Integer = CInt(lstDta(0).NumSegments - 1)
                                       Dim numVars As Integer = CInt(lstDta(0).NumVars - 1)
                                       Dim conc0(,) As Single
                                       Dim conc1(,) As Single
                                       ' Only the time steps present in both files are compared,
                                       ' up to the shorter file's count.
                                       Dim numTimes As Integer = CInt(Math.Min(lstDta(0).NumTimes, lstDta(1).NumTimes) - 1)
                                       For t As Integer = 0 To numTimes
                                           ' Each call returns one time step's values as a
                                           ' segment-by-variable array for that file.
                                           conc0 = lstDta(0).Conc(t, False)
                                           conc1 = lstDta(1).Conc(t, False)
                                           ' Parallel.For takes an exclusive upper bound, so
                                           ' numSegs + 1 covers the last segment.
                                           Parallel.For(0, numSegs + 1, Sub(s As Integer)
                                                                            For v As Integer = 0 To numVars
                                                                                Dim delta As Single = conc1(s, v) - conc0(s, v)
                                                                                ' Segments run in parallel, so a larger difference is checked again and set,
                                                                                ' with its place, under the lock; smaller ones never take it.
                                                                                If Math.Abs(delta) > Math.Abs(maxDelta) Then
                                                                                    SyncLock lstDta
                                                                                        If Math.Abs(delta) > Math.Abs(maxDelta) Then
                                                                                            maxDelta = delta
                                                                                            maxSegIndex = s
                                                                                            maxVarIndex = v
                                                                                        End If
                                                                                    End SyncLock
                                                                                End If
                                                                            Next
                                                                        End Sub)
                                           ' Return leaves the worker lambda, so a cancel or a
                                           ' cleared IsCalculated takes effect only after the
                                           ' current time step finishes.
                                           If Not IsCalculated Or IsCancelled Then Return
                                       Next
                                   End Sub)

                    ' The result node is added only when the comparison ran to its end with
                    ' IsCalculated still set.
                    If IsCalculated And Not IsCancelled Then
                        Dim strMsg As String = "Files identical"
                        ' maxVarIndex stays -1 when no value in file 1 differs from file 0 at any
                        ' compared time.
                        If Not maxVarIndex = -1 Then strMsg = dta.VarName(maxVarIndex) & " at " & dta.SegmentName(maxSegIndex)
                        ' maxDelta keeps its sign and is shown with three decimals, e.g. -0.5
                        ' appears as -0.500.
                        tvInfo.Nodes.Add(String.Format("{0}: {1:N3} ({2})", "Max. Difference:", maxDelta, strMsg))
                    End If
                End If

            End If
        Catch ex As Exception
            ' Any exception from building the tree or from the comparison is passed to ErrorMsg
            ' with an empty first argument.
            ErrorMsg("", ex)
        Finally
            UpdateStatus("")
        End Try
    End Sub

#End Region

End Class
