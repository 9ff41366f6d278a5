' Presents one query interface over three kinds of model output file, choosing a reader from the
' file extension and routing every call to it. The constructor opens exactly one of three readers
' and records its kind in DataType, and every other method dispatches on DataType to that reader.
' Where a format lacks a feature the method returns a neutral value such as 0, False, an empty
' string or a one-element array holding an empty string. Progress events from the BMD and BMD2
' readers are forwarded through ProgressHandler to this class's own Progress event.
' CheckOptimization can swap in a freshly reopened BMD2 reader, and two methods keep small
' per-instance caches of their last lookup.
Imports BMD2Net

''' <summary>
''' This class wraps access to clsBMD, clsBMD2, and clsHydroLink; providing a generic interface to these various data sources.
''' </summary>
Public Class clsDataSource
    Public Enum enumDataType
        BMD
        BMD2
        HYD
    End Enum

    ''' <summary>
    ''' Set by the constructor from the file extension; every method dispatches on it, so it must
    ''' keep matching the reader that was opened.
    ''' </summary>
    Public Property DataType As enumDataType
    ''' <summary>
    ''' Used again by CheckOptimization to reopen a BMD2 file.
    ''' </summary>
    Public Property FileName As String

    ''' <summary>
    ''' Only the reader that matches DataType is ever created; the other two stay Nothing.
    ''' </summary>
    Private BMD As clsBMD = Nothing
    Private BMD2 As clsBMD2 = Nothing
    Private HYD As clsHydroLink = Nothing

    ''' <summary>
    ''' Creates a new instance of clsDataSource.
    ''' </summary>
    ''' <param name="FileName">Full path to BMD, BMD2, or HYD file.</param>
    Public Sub New(ByVal FileName As String)
        Me.FileName = FileName
        ' The extension is lower-cased first, so "Run.BMD2" and "run.bmd2" both select the BMD2
        ' reader. For any other extension no reader is created and DataType keeps its default, the
        ' first enum member.
        Select Case IO.Path.GetExtension(FileName).ToLower
            Case ".bmd"
                Me.DataType = enumDataType.BMD
                BMD = New clsBMD(FileName, False, 1970, True, 0, 0, 0)
                ' Progress from the reader is relayed through ProgressHandler to this class's
                ' Progress event; the HYD reader gets no such handler.
                AddHandler BMD.Progress, AddressOf ProgressHandler
                BMD.BypassBoundsChecking = True
            Case ".bmd2"
                Me.DataType = enumDataType.BMD2
                BMD2 = New clsBMD2(FileName, False)
                AddHandler BMD2.Progress, AddressOf ProgressHandler
            Case ".hyd"
                Me.DataType = enumDataType.HYD
                HYD = New clsHydroLink(FileName, clsHydroLink.enumOpenMode.Read)
        End Select

    End Sub

    ''' <summary>
    ''' Offers to optimize an unoptimized file after the user confirms through WarningMsg; HYD files
    ''' are left as they are.
    ''' </summary>
    Public Sub CheckOptimization()
        ' Elapsed time goes only to Debug.Print, which writes nothing in a release build.
        Dim sw As New Stopwatch

        Select Case Me.DataType
            Case enumDataType.BMD
                ' For BMD the offer also depends on the shared clsBMD.Optimization flag, so with
                ' that flag off no prompt appears even for an unoptimized file.
                If clsBMD.Optimization AndAlso Not (BMD.IsOptimized) Then
                    If WarningMsg("This file is unoptimized; do you want to optimize it now? If you click 'OK', the file will be optimized to hereafter provide very fast display of time series data, but the file size will double. For files larger than your available RAM, the optimization process may take a long time.") = DialogResult.OK Then
                        sw.Start()
                        BMD.Optimize()
                        Debug.Print("Elapsed optimize: " & sw.Elapsed.TotalSeconds)
                    End If
                End If
            Case enumDataType.BMD2
                If Not (BMD2.IsOptimized) Then
                    If WarningMsg("This file is unoptimized; do you want to optimize it now? If you click 'OK', the file will be optimized to hereafter provide very fast display of time series data, but the file size will double. For files larger than your available RAM, the optimization process may take a long time.") = DialogResult.OK Then
                        sw.Start()
                        ' The open reader is closed before the file is reopened, so the same file
                        ' is never held by two readers at once.
                        BMD2.Close()
                        ' A percent of -1 tells listeners there is a status message but no
                        ' completion figure.
                        RaiseEvent Progress("Please stand by while the file is optimized...", -1)
                        ' Lets the UI repaint and show the status message before the long blocking
                        ' reopen starts.
                        Application.DoEvents()
                        ' The file is reopened once with the second argument True and closed, then
                        ' reopened with False, the same way the constructor opens it, for normal
                        ' reading.
                        BMD2 = New clsBMD2(Me.FileName, True)
                        BMD2.Close()
                        BMD2 = New clsBMD2(FileName, False)
                        ' The new reader is a different object, so the progress handler has to be
                        ' attached again or its events would be lost.
                        AddHandler BMD2.Progress, AddressOf ProgressHandler
                        Debug.Print("Elapsed optimize: " & sw.Elapsed.TotalSeconds)
                    End If
                End If
            Case enumDataType.HYD

        End Select
    End Sub

    ''' <summary>
    ''' HYD files always report False here.
    ''' </summary>
    Public Function IsOptimized() As Boolean
        Select Case Me.DataType
            Case enumDataType.BMD
                Return (BMD.IsOptimized)
            Case enumDataType.BMD2
                Return (BMD2.IsOptimized)
        End Select
        Return False
    End Function

    ''' <summary>
    ''' Only BMD readers can report holding data in memory; every other kind returns False.
    ''' </summary>
    Public Function IsInRAM() As Boolean
        Select Case Me.DataType
            Case enumDataType.BMD
                Return (BMD.InRam)
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Closes underlying CBMD, BMD2, or HyrdoLink file.
    ''' </summary>
    Public Sub Close()
        Select Case Me.DataType
            Case enumDataType.BMD
                BMD.Close()
            Case enumDataType.BMD2
                BMD2.Close()
            Case enumDataType.HYD
                HYD.Close()
        End Select
    End Sub

    ''' <summary>
    ''' BMD2 and HYD call this the seed moment. With no matching reader the result is midnight of
    ''' the earliest Date value.
    ''' </summary>
    Public Function SeedDate() As Date
        Select Case Me.DataType
            Case enumDataType.BMD
                Return (BMD.SeedDate())
            Case enumDataType.BMD2
                Return (BMD2.SeedMoment)
            Case enumDataType.HYD
                Return (HYD.SeedMoment)
            Case Else
                Return (#12:00:00 AM#)
        End Select
    End Function


    ''' <summary>
    ''' Returns compression factor (HYD only).
    ''' </summary>
    Public Function CompressionFactor() As Single
        Select Case Me.DataType
            Case enumDataType.BMD
                Return (0)
            Case enumDataType.BMD2
                Return (0)
            Case enumDataType.HYD
                Return (Me.HYD.CompressionFactor)
            Case Else
                Return (0)
        End Select
    End Function

    ''' <summary>
    ''' Returns number of user-defined file descriptions.
    ''' </summary>
    Public Function NumDescriptions() As Integer
        Select Case DataType
            Case enumDataType.BMD
                Return (0)
            Case enumDataType.BMD2
                Return (Me.BMD2.MetaData.Count)
            Case enumDataType.HYD
                Return (HYD.NumDescriptions())
            Case Else
                Return (0)
        End Select
    End Function

    ''' <summary>
    ''' Returns contents of user-defined file descriptions.
    ''' </summary>
    Public Function Descriptions() As String()
        Select Case DataType
            Case enumDataType.BMD
                ' Unsupported formats return one empty string rather than an empty array, so the
                ' array has length 1 while NumDescriptions reports 0.
                Return ({""})
            Case enumDataType.BMD2
                Dim lst As New List(Of String)
                ' Entries from the shared clsBMD2.GetProperty come first, each prefixed
                ' "Property", followed by this file's MetaData prefixed "Metadata", e.g. "Metadata
                ' Model : X".
                For Each p In clsBMD2.GetProperty
                    lst.Add(String.Format("Property {0} : {1}", p.Key, p.Value))
                Next
                For Each p In Me.BMD2.MetaData
                    lst.Add(String.Format("Metadata {0} : {1}", p.Key, p.Value))
                Next
                Return (lst.ToArray)
            Case enumDataType.HYD
                Dim lst As New List(Of String)
                For i As Integer = 0 To HYD.NumDescriptions - 1
                    lst.Add(HYD.Description(i))
                Next
                Return (lst.ToArray)
            Case Else
                Return ({""})
        End Select
    End Function

    ''' <summary>
    ''' Returns total number of stored flow paths.
    ''' </summary>
    Public Function NumFlowPaths() As Integer
        Select Case DataType
            Case enumDataType.BMD
                Return (0)
            Case enumDataType.BMD2
                Return (0)
            Case enumDataType.HYD
                Return (HYD.NumFlowPaths)
            Case Else
                Return (0)
        End Select
    End Function

    ''' <summary>
    ''' Returns flow paths; formatted as "from seg, to seg, dir".
    ''' </summary>
    Public Function FlowPaths() As String()
        Select Case DataType
            Case enumDataType.BMD
                Return ({""})
            Case enumDataType.BMD2
                Return ({""})
            Case enumDataType.HYD
                ' Each path becomes a line such as "From 3 to 4; Dir 1", built from the path's
                ' From_Seg, To_Seg and Direction.
                Dim lst As New List(Of String)
                For i As Integer = 0 To HYD.NumFlowPaths - 1
                    Dim fp As clsHydroLink.clsFlowPath = HYD.Flowpath(i)
                    lst.Add(String.Format("From {0} to {1}; Dir {2}", fp.From_Seg, fp.To_Seg, fp.Direction))
                    fp = Nothing
                Next
                Return (lst.ToArray)
            Case Else
                Return ({""})
        End Select
    End Function


    ''' <summary>
    ''' Returns number of segments.
    ''' </summary>
    Public Function NumSegments() As Long
        Select Case Me.DataType
            Case enumDataType.BMD
                Return (BMD.NumSegments)
            Case enumDataType.BMD2
                Return (BMD2.NumSegments)
            Case enumDataType.HYD
                Return (HYD.NumSegments)
            Case Else
                Return (0)
        End Select
    End Function

    ''' <summary>
    ''' Returns number of vars (BMD, BMD2) or segment consts (HYD).
    ''' </summary>
    Public Function NumVars() As Long
        Select Case Me.DataType
            Case enumDataType.BMD
                Return (BMD.NumVars)
            Case enumDataType.BMD2
                Return (BMD2.NumVariables)
            Case enumDataType.HYD
                Return (HYD.NumSegmentConsts)
            Case Else
                Return (0)
        End Select
    End Function

    ''' <summary>
    ''' Returns number of times.
    ''' </summary>
    Public Function NumTimes() As Long
        Select Case Me.DataType
            Case enumDataType.BMD
                Return (BMD.NumTimes)
            Case enumDataType.BMD2
                Return (BMD2.NumMoments)
            Case enumDataType.HYD
                Return (HYD.NumMoments)
            Case Else
                Return (0)
        End Select
    End Function

    ''' <summary>
    ''' Returns time at specified time index (zero based).
    ''' </summary>
    Public Function Time(ByVal index As Long) As Date
        Select Case Me.DataType
            Case enumDataType.BMD
                Return (BMD.Time(index))
            Case enumDataType.BMD2
                Return (BMD2.NthMoment(index))
            Case enumDataType.HYD
                Return (HYD.NthMoment(index))
            Case Else
                Return (Now)
        End Select
    End Function

    ''' <summary>
    ''' Returns time index for given date.
    ''' </summary>
    Public Function TimeIndex(ByVal dt As Date) As Long
        ' Static locals in an instance method belong to the instance, so each data source
        ' remembers its own last lookup. Asking again for the same date returns the stored index
        ' without searching the reader.
        Static dtPrevious As Date = #12:00:00 AM#
        Static ndxPrevious As Long = -1
        Dim ndx As Long = 0

        If dt = dtPrevious Then
            Return (ndxPrevious)
        End If

        ndx = 0
        Select Case Me.DataType
            Case enumDataType.BMD
                ndx = BMD.TimeIndex(dt)
            Case enumDataType.BMD2
                ndx = BMD2.MomentIndex(dt)
            Case enumDataType.HYD
                ndx = HYD.MomentIndex(dt)
            Case Else
                ndx = 0
        End Select

        ' The cache is refreshed only after a successful lookup, so an exception from a reader
        ' leaves the previous pair intact.
        dtPrevious = dt
        ndxPrevious = ndx
        Return (ndx)
    End Function

    ''' <summary>
    ''' Returns all segment names.
    ''' </summary>
    Public Function SegmentNames() As String()
        Select Case Me.DataType
            Case enumDataType.BMD
                Return (BMD.SegmentNames)
            Case enumDataType.BMD2
                Return (BMD2.SegmentNames.ToArray)
            Case enumDataType.HYD
                Dim lst As New List(Of String)
                ' HYD has no name array, so names are fetched one index at a time from 0 to
                ' NumSegments - 1.
                For i As Integer = 0 To HYD.NumSegments - 1
                    lst.Add(HYD.SegmentName(i))
                Next
                Return (lst.ToArray)
            Case Else
                Return ({""})
        End Select
    End Function

    ''' <summary>
    ''' Returns names of all vars (BMD, BMD2) or segment consts (HYD).
    ''' </summary>
    Public Function VarNames() As String()
        ' BMD and HYD fill this list and return it at the end; BMD2 returns early, and an
        ' unmatched type returns an empty array rather than the one-empty-string array other
        ' methods use.
        Dim lst As New List(Of String)
        Select Case Me.DataType
            Case enumDataType.BMD
                For i As Integer = 0 To BMD.NumVars - 1
                    lst.Add(BMD.VarName(i))
                Next
            Case enumDataType.BMD2
                Return (BMD2.VariableNames.ToArray)
            Case enumDataType.HYD
                For i As Integer = 0 To HYD.NumSegmentConsts - 1
                    ' The HYD "variable name" is the text form of the segment constant type at
                    ' that position.
                    lst.Add(HYD.SegmentConstType(i).ToString)
                Next
        End Select
        Return (lst.ToArray)
    End Function

    ''' <summary>
    ''' Return name of specified var (BMD, BMD2) or segment const (HYD).
    ''' </summary>
    Public Function VarName(ByVal index As Long) As String
        Select Case Me.DataType
            Case enumDataType.BMD
                Return (BMD.VarName(index))
            Case enumDataType.BMD2
                Return (BMD2.VariableName(index))
            Case enumDataType.HYD
                Return (HYD.SegmentConstType(index).ToString)
            Case Else
                Return ("")
        End Select
    End Function

    ''' <summary>
    ''' Returns name of specified segment.
    ''' </summary>
    Public Function SegmentName(ByVal index As Long) As String
        Select Case Me.DataType
            Case enumDataType.BMD
                Return (BMD.SegmentName(index))
            Case enumDataType.BMD2
                Return (BMD2.SegmentName(index))
            Case enumDataType.HYD
                Return (HYD.SegmentName(index))
            Case Else
                Return ("")
        End Select
    End Function

    ''' <summary>
    ''' Returns all metadata for specified segment; formatted in key value pair.
    ''' </summary>
    Public Function SegmentMetadata(ByVal index As Long) As String()
        Select Case Me.DataType
            Case enumDataType.BMD
                Return ({""})
            Case enumDataType.BMD2
                Dim lst As New List(Of String)
                ' The "NAME" entry is left out because the segment name is already available from
                ' SegmentName; the match is exact, so a key spelled "Name" would still be listed.
                For Each kv In Me.BMD2.SegmentMetaData(index)
                    If kv.Key <> "NAME" Then
                        lst.Add(String.Format("{0} : {1}", kv.Key, kv.Value))
                    End If
                Next
                Return (lst.ToArray)
            Case enumDataType.HYD
                Return ({""})
            Case Else
                Return ({""})
        End Select
    End Function


    ''' <summary>
    ''' Returns index of given var name.
    ''' </summary>
    Public Function VarIndex(ByVal VarName As String) As Integer
        Select Case Me.DataType
            Case enumDataType.BMD
                Return (BMD.VarIndex(VarName))
            Case enumDataType.BMD2
                Return (BMD2.VariableIndex(VarName))
            Case enumDataType.HYD
                ' HYD has no lookup by name, so the full name list is rebuilt on each call and
                ' searched with Array.IndexOf, which is case-sensitive and returns -1 when no name
                ' matches.
                Return (Array.IndexOf(VarNames, VarName))
            Case Else
                Return ("")
        End Select
    End Function

    ''' <summary>
    ''' Returns index of given segment name.
    ''' </summary>
    Public Function SegmentIndex(ByVal SegmentName As String) As Integer
        Select Case Me.DataType
            Case enumDataType.BMD
                Return (BMD.SegmentIndex(SegmentName))
            Case enumDataType.BMD2
                Return (BMD2.SegmentIndex(SegmentName))
            Case enumDataType.HYD
                ' Same approach as VarIndex for HYD: the full segment name list is built on each
                ' call, and -1 means not found.
                Return (Array.IndexOf(SegmentNames, SegmentName))
            Case Else
                Return ("")
        End Select
    End Function

    ''' <summary>
    ''' Returns units divisor for specified var (BMD), var (BMD2), or segment const (HYD).
    ''' </summary>
    Public Function VarUnits(ByVal index As Long) As String
        Select Case Me.DataType
            Case enumDataType.BMD
                Return (BMD.VarUnits(index))
            Case enumDataType.BMD2
                Return (BMD2.VariableUnits(index))
            Case enumDataType.HYD
                Return ("")
            Case Else
                Return ("")
        End Select
    End Function

    ''' <summary>
    ''' Returns minimum value of cache for specified variable and segment.
    ''' </summary>
    Public Function VarSegMin(ByVal v As Integer, ByVal s As Integer) As Single
        Select Case Me.DataType
            Case enumDataType.BMD
                Return (BMD.VarSegMin(v, s))
            Case enumDataType.BMD2
                Dim min As Single, max As Single
                ' The wrapper takes (variable, segment) but the BMD2 reader takes (segment,
                ' variable); both extremes are computed and only the minimum is kept, so calling
                ' VarSegMin and then VarSegMax queries the reader twice.
                BMD2.MinMaxForSegVar(s, v, min, max)
                Return (min)
            Case enumDataType.HYD
                Return (0)
            Case Else
                Return (0)
        End Select
    End Function

    ''' <summary>
    ''' Returns maximum value of cache for specified variable and segment.
    ''' </summary>
    Public Function VarSegMax(ByVal v As Integer, ByVal s As Integer) As Single
        Select Case Me.DataType
            Case enumDataType.BMD
                Return (BMD.VarSegMax(v, s))
            Case enumDataType.BMD2
                Dim min As Single, max As Single
                ' Same call as VarSegMin with the arguments swapped to (segment, variable); here
                ' only the maximum is kept.
                BMD2.MinMaxForSegVar(s, v, min, max)
                Return (max)
            Case enumDataType.HYD
                Return (0)
            Case Else
                Return (0)
        End Select
    End Function

    ''' <summary>
    ''' Returns minimum value of cache for specified variable across all segments.
    ''' </summary>
    Public Function VarMin(ByVal v As Integer) As Single
        Select Case Me.DataType
            Case enumDataType.BMD
                Return (BMD.VarMin(v))
            Case enumDataType.BMD2
                Dim min As Single, max As Single
                ' The reader fills both min and max by reference; only min is returned.
                BMD2.MinMaxForVariable(v, min, max)
                Return (min)
            Case enumDataType.HYD
                Return (0)
            Case Else
                Return (0)
        End Select
    End Function

    ''' <summary>
    ''' Returns maximum value of cache for specified variable across all segments.
    ''' </summary>
    Public Function VarMax(ByVal v As Integer) As Single
        Select Case Me.DataType
            Case enumDataType.BMD
                Return (BMD.VarMax(v))
            Case enumDataType.BMD2
                Dim min As Single, max As Single
                ' Computes both extremes and keeps only the maximum, as VarMin keeps only the
                ' minimum.
                BMD2.MinMaxForVariable(v, min, max)
                Return (max)
            Case enumDataType.HYD
                Return (0)
            Case Else
                Return (0)
        End Select
    End Function

    ''' <summary>
    ''' Returns array of all segment and variable data for given time index.
    ''' </summary>
    Public Function Conc(ByVal t As Integer, Optional ByVal ForceSeek As Boolean = False) As Single(,)
        Select Case Me.DataType
            Case enumDataType.BMD
                Return (BMD.Conc(t, ForceSeek))
            Case enumDataType.BMD2
                ' BMD2 returns its block as (variable, segment), so it is copied into a new
                ' (segment, variable) array. For 3 segments and 2 variables, d is 2x3 and v is
                ' 3x2, with v(2,1) = d(1,2).
                Dim v(BMD2.NumSegments - 1, BMD2.NumVariables - 1) As Single
                Dim d(,) As Single = BMD2.DataAtTime(t)
                For s As Integer = 0 To BMD2.NumSegments - 1
                    For vv As Integer = 0 To BMD2.NumVariables - 1
                        v(s, vv) = d(vv, s)
                    Next
                Next
                Return (v)
            Case enumDataType.HYD
                ' Each NthSegmentInfo call gives one constant for every segment at time t.
                Dim v(HYD.NumSegments - 1, HYD.NumSegmentConsts - 1) As Single
                ' One reader call per constant, with each result spread down one column of the
                ' segment-by-constant array.
                For vv As Integer = 0 To HYD.NumSegmentConsts - 1
                    Dim d() As Single = HYD.NthSegmentInfo(t, vv)
                    For s As Integer = 0 To HYD.NumSegments - 1
                        v(s, vv) = d(s)
                    Next
                Next
                Return (v)
            Case Else
                Return (Nothing)
        End Select
    End Function

    ''' <summary>
    ''' Returns value of specified variable, segment, and time.
    ''' </summary>
    Public Function Conc(ByVal v As Integer, ByVal s As Integer, ByVal t As Integer) As Single
        Select Case Me.DataType
            Case enumDataType.BMD
                Return (BMD.Conc(v, s, t))
            Case enumDataType.BMD2
                ' These statics cache one whole time series per instance, keyed on variable and
                ' segment only. Successive calls that change only t, as when stepping through time
                ' for one series, read from the cached array without going back to the file.
                Static concPrevious() As Single = Nothing
                Static varPrevious As Integer = -1
                Static segPrevious As Integer = -1

                If v <> varPrevious OrElse s <> segPrevious Then
                    ' The ReDim sizes the array to NumMoments, but the next line replaces it with
                    ' the array returned by DataOverTime, so its length is whatever the reader
                    ' returns.
                    ReDim concPrevious(BMD2.NumMoments - 1)
                    concPrevious = BMD2.DataOverTime(s, v)
                    varPrevious = v
                    segPrevious = s
                End If

                ' t indexes the cached series directly, so it must lie between 0 and its length -
                ' 1.
                Return concPrevious(t)
            Case enumDataType.HYD
                With HYD
                    ' NthSegmentInfo fetches the values for every segment at time t, from which
                    ' only segment s is taken; a loop over segments re-reads the whole row on each
                    ' call.
                    Return (.NthSegmentInfo(t, v)(s))
                End With
            Case Else
                Return (0)
        End Select
    End Function

    ''' <summary>
    ''' Returns array of all data for given variable and segment.
    ''' </summary>
    Public Function Conc(ByVal v As Integer, ByVal s As Integer) As Single()
        Select Case Me.DataType
            Case enumDataType.BMD
                ' Like the other series calls, this wrapper takes (variable, segment) and passes
                ' them to the reader as (segment, variable).
                Return (BMD.DataOverTime(s, v))
            Case enumDataType.BMD2
                Return (BMD2.DataOverTime(s, v))
            Case enumDataType.HYD
                Return (HYD.DataOverTime(s, v))
            Case Else
                Return (Nothing)
        End Select
    End Function

    ''' <summary>
    ''' Returns date time for specified time index.
    ''' </summary>
    Public Function Time(ByVal t As Integer) As Date
        Select Case Me.DataType
            Case enumDataType.BMD
                Return (BMD.Time(t))
            Case enumDataType.BMD2
                Return (BMD2.NthMoment(t))
            Case enumDataType.HYD
                Return (HYD.NthMoment(t))
            Case Else
                Return (#12:00:00 AM#)
        End Select
    End Function


    ''' <summary>
    ''' Cancels data retrieval (BMD2 only).
    ''' </summary>
    Public Sub Cancel()
        Select Case DataType
            Case enumDataType.BMD2
                Me.BMD2.Cancel()
        End Select
    End Sub

    ''' <summary>
    ''' Forwards reader progress unchanged, so listeners see one event source whichever reader is in
    ''' use.
    ''' </summary>
    Private Sub ProgressHandler(Status As String, PercentComplete As Integer)
        RaiseEvent Progress(Status, PercentComplete)
    End Sub

    ''' <summary>
    ''' Returns data table of all segment properties.
    ''' </summary>
    Friend Function GetSegmentTable() As DataTable
        Select Case DataType
            Case enumDataType.BMD
                Return (BMD.GetSegmentTable)
            Case enumDataType.BMD2
                Return (BMD2.GetSegmentTable)
            Case enumDataType.HYD
                Return (HYD.GetSegmentTable)
            Case Else
                Return (Nothing)
        End Select
    End Function

    ''' <summary>
    ''' Returns data table of all variable properties.
    ''' </summary>
    Friend Function GetVariableTable() As DataTable
        Select Case DataType
            Case enumDataType.BMD
                Return (BMD.GetVariableTable)
            Case enumDataType.BMD2
                Return (BMD2.GetVariableTable)
            Case enumDataType.HYD
                Return (HYD.GetVariableTable)
            Case Else
                Return (Nothing)
        End Select
    End Function


    ''' <summary>
    ''' Raised for relayed reader progress and directly by CheckOptimization, which sends -1 as
    ''' PercentComplete while a BMD2 file is being reopened.
    ''' </summary>
    Public Event Progress(Status As String, PercentComplete As Integer)
End Class
