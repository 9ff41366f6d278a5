' Stand-in for the BMD2Net library (clsBMD2), which cannot be had: the project's own small
' replacement, written from FenreTia's calls. It reads and writes a plain binary layout:
'   header   "BMD2", seed moment ticks, segment, variable and moment counts, offset of the
'            time-series copy (0 when the file is not optimized)
'   segments metadata pairs per segment (NAME holds the name)
'   variables name and units
'   metadata file key/value pairs
'   frames   per moment: its ticks, then one Single per variable x segment
'   series   (optimized files only) per segment x variable: one Single per moment
Imports System.IO

Namespace BMD2Net

    Public Class clsBMD2

        Public Enum enumLogLevelThreshold
            None
        End Enum

        Public Enum enumOptimization
            OnRead
            OnClose
        End Enum

        Public Enum enumOnCloseAlgorithm
            CompleteFramesOnly
        End Enum

        Public Enum enumFileAccessMethod
            AutoDetect
        End Enum

        Public Event Progress(Status As String, PercentComplete As Integer)

        Public Shared Property OnCloseAlgorithm As enumOnCloseAlgorithm
        Public Shared Property FileAccessMethod As enumFileAccessMethod
        Public Shared Property LogLevelThreshold As enumLogLevelThreshold

        Private Shared ReadOnly Settings As New SortedDictionary(Of String, String)

        Public Shared Property [Property](Name As String) As String
            Get
                Dim value As String = Nothing
                Settings.TryGetValue(Name.ToUpper, value)
                Return value
            End Get
            Set(value As String)
                Settings(Name.ToUpper) = value
            End Set
        End Property

        Public Shared Function GetProperty() As List(Of KeyValuePair(Of String, String))
            Return Settings.ToList
        End Function

        Private Const HeaderSize As Integer = 4 + 8 + 4 * 3 + 8
        Private fs As FileStream
        Private ReadOnly Writing As Boolean
        Private ReadOnly Optimization As enumOptimization
        Private Segments As New List(Of Dictionary(Of String, String))
        Private Names As New List(Of String)
        Private Units As New List(Of String)
        Private Moments As New List(Of Date)
        Private FramesOffset As Long
        Private SeriesOffset As Long
        Private Cancelled As Boolean
        Private FramesEnded As Boolean
        Private SegVarMin(,), SegVarMax(,) As Single

        Public ReadOnly Property SeedMoment As Date
        Public ReadOnly Property MetaData As New Dictionary(Of String, String)

        ''' <summary>Opens an existing file to read; Optimize adds the time-series copy first.</summary>
        Public Sub New(FileName As String, Optimize As Boolean)
            fs = New FileStream(FileName, FileMode.Open, If(Optimize, FileAccess.ReadWrite, FileAccess.Read), FileShare.Read)
            Dim r As New BinaryReader(fs)
            If New String(r.ReadChars(4)) <> "BMD2" Then
                fs.Close()
                Throw New InvalidDataException("Not a BMD2 file: " & FileName)
            End If
            _SeedMoment = New Date(r.ReadInt64)
            Dim numSeg As Integer = r.ReadInt32, numVar As Integer = r.ReadInt32, numMom As Integer = r.ReadInt32
            SeriesOffset = r.ReadInt64
            For s As Integer = 0 To numSeg - 1
                Dim meta As New Dictionary(Of String, String)
                For k As Integer = 1 To r.ReadInt32
                    meta(r.ReadString) = r.ReadString
                Next
                Segments.Add(meta)
            Next
            For v As Integer = 0 To numVar - 1
                Names.Add(r.ReadString)
                Units.Add(r.ReadString)
            Next
            For k As Integer = 1 To r.ReadInt32
                MetaData(r.ReadString) = r.ReadString
            Next
            FramesOffset = fs.Position
            For t As Integer = 0 To numMom - 1
                fs.Position = FramesOffset + t * FrameSize()
                Moments.Add(New Date(r.ReadInt64))
            Next
            If Optimize AndAlso Not IsOptimized Then WriteSeries()
        End Sub

        ''' <summary>Creates a new file; names are set before BeginFrames, then one SetNextFrame per moment.</summary>
        Public Sub New(FileName As String, NumSegments As Integer, NumVariables As Integer, NumMoments As Integer, SeedMoment As Date, Optimization As enumOptimization)
            fs = New FileStream(FileName, FileMode.Create, FileAccess.ReadWrite)
            Writing = True
            Me.Optimization = Optimization
            _SeedMoment = SeedMoment
            For s As Integer = 0 To NumSegments - 1
                Segments.Add(New Dictionary(Of String, String) From {{"NAME", ""}})
            Next
            For v As Integer = 0 To NumVariables - 1
                Names.Add("")
                Units.Add("")
            Next
        End Sub

        Private Function FrameSize() As Long
            Return 8 + 4L * NumVariables * NumSegments
        End Function

        Public ReadOnly Property IsOptimized As Boolean
            Get
                Return SeriesOffset > 0
            End Get
        End Property

        Public ReadOnly Property NumSegments As Integer
            Get
                Return Segments.Count
            End Get
        End Property

        Public ReadOnly Property NumVariables As Integer
            Get
                Return Names.Count
            End Get
        End Property

        Public ReadOnly Property NumMoments As Integer
            Get
                Return Moments.Count
            End Get
        End Property

        Public ReadOnly Property NthMoment(Index As Integer) As Date
            Get
                Return Moments(Index)
            End Get
        End Property

        ''' <summary>Index of the moment nearest to Moment, clamped to the first and last.</summary>
        Public Function MomentIndex(Moment As Date) As Integer
            If Moments.Count = 0 Then Return -1
            Dim i As Integer = Moments.BinarySearch(Moment)
            If i >= 0 Then Return i
            i = Not i
            If i = 0 Then Return 0
            If i = Moments.Count Then Return i - 1
            Return If(Moment - Moments(i - 1) < Moments(i) - Moment, i - 1, i)
        End Function

        Public ReadOnly Property SegmentNames As List(Of String)
            Get
                Return Segments.Select(Function(m) m("NAME")).ToList
            End Get
        End Property

        Public ReadOnly Property VariableNames As List(Of String)
            Get
                Return New List(Of String)(Names)
            End Get
        End Property

        Public Property SegmentName(Index As Integer) As String
            Get
                Return Segments(Index)("NAME")
            End Get
            Set(value As String)
                Segments(Index)("NAME") = value
            End Set
        End Property

        Public Property VariableName(Index As Integer) As String
            Get
                Return Names(Index)
            End Get
            Set(value As String)
                Names(Index) = value
            End Set
        End Property

        Public Property VariableUnits(Index As Integer) As String
            Get
                Return Units(Index)
            End Get
            Set(value As String)
                Units(Index) = value
            End Set
        End Property

        Public ReadOnly Property SegmentMetaData(Index As Integer) As Dictionary(Of String, String)
            Get
                Return Segments(Index)
            End Get
        End Property

        Public Property SegmentMetaData(Index As Integer, Key As String) As String
            Get
                Dim value As String = ""
                Segments(Index).TryGetValue(Key, value)
                Return value
            End Get
            Set(value As String)
                Segments(Index)(Key) = value
            End Set
        End Property

        Public Function SegmentIndex(Name As String) As Integer
            Return SegmentNames.IndexOf(Name)
        End Function

        Public Function VariableIndex(Name As String) As Integer
            Return Names.IndexOf(Name)
        End Function

        Public Function GetSegmentTable() As DataTable
            Dim dt As New DataTable
            dt.Columns.Add("Name", GetType(String))
            For Each key As String In Segments.SelectMany(Function(m) m.Keys).Distinct.Where(Function(k) k <> "NAME")
                dt.Columns.Add(key, GetType(String))
            Next
            For Each meta In Segments
                Dim row As DataRow = dt.Rows.Add(meta("NAME"))
                For Each kv In meta.Where(Function(p) p.Key <> "NAME")
                    row(kv.Key) = kv.Value
                Next
            Next
            Return dt
        End Function

        Public Function GetVariableTable() As DataTable
            Dim dt As New DataTable
            dt.Columns.Add("Name", GetType(String))
            dt.Columns.Add("Units", GetType(String))
            For v As Integer = 0 To NumVariables - 1
                dt.Rows.Add(Names(v), Units(v))
            Next
            Return dt
        End Function

        ''' <summary>All values at moment Index, as (variable, segment).</summary>
        Public Function DataAtTime(Index As Integer) As Single(,)
            Dim data(NumVariables - 1, NumSegments - 1) As Single
            fs.Position = FramesOffset + Index * FrameSize() + 8
            Dim r As New BinaryReader(fs)
            For v As Integer = 0 To NumVariables - 1
                For s As Integer = 0 To NumSegments - 1
                    data(v, s) = r.ReadSingle
                Next
            Next
            Return data
        End Function

        ''' <summary>The series of one segment and variable: from the time-series copy when the
        ''' file is optimized, else one read per frame.</summary>
        Public Function DataOverTime(Segment As Integer, Variable As Integer) As Single()
            Dim values(NumMoments - 1) As Single
            Dim r As New BinaryReader(fs)
            Cancelled = False
            If IsOptimized Then
                fs.Position = SeriesOffset + (CLng(Segment) * NumVariables + Variable) * NumMoments * 4
                For t As Integer = 0 To NumMoments - 1
                    values(t) = r.ReadSingle
                Next
            Else
                For t As Integer = 0 To NumMoments - 1
                    If Cancelled Then Exit For
                    fs.Position = FramesOffset + t * FrameSize() + 8 + (CLng(Variable) * NumSegments + Segment) * 4
                    values(t) = r.ReadSingle
                    If t Mod 1000 = 999 Then RaiseEvent Progress("Retrieving time series...", CInt(t * 100L \ NumMoments))
                Next
                RaiseEvent Progress("Retrieving time series...", 100)
            End If
            Return values
        End Function

        Public Sub MinMaxForSegVar(Segment As Integer, Variable As Integer, ByRef Min As Single, ByRef Max As Single)
            ScanMinMax()
            Min = SegVarMin(Segment, Variable)
            Max = SegVarMax(Segment, Variable)
        End Sub

        Public Sub MinMaxForVariable(Variable As Integer, ByRef Min As Single, ByRef Max As Single)
            ScanMinMax()
            Min = Single.MaxValue : Max = Single.MinValue
            For s As Integer = 0 To NumSegments - 1
                Min = Math.Min(Min, SegVarMin(s, Variable))
                Max = Math.Max(Max, SegVarMax(s, Variable))
            Next
        End Sub

        Private Sub ScanMinMax()
            If SegVarMin IsNot Nothing Then Return
            ReDim SegVarMin(NumSegments - 1, NumVariables - 1), SegVarMax(NumSegments - 1, NumVariables - 1)
            For s As Integer = 0 To NumSegments - 1
                For v As Integer = 0 To NumVariables - 1
                    SegVarMin(s, v) = Single.MaxValue : SegVarMax(s, v) = Single.MinValue
                Next
            Next
            For t As Integer = 0 To NumMoments - 1
                Dim data(,) As Single = DataAtTime(t)
                For s As Integer = 0 To NumSegments - 1
                    For v As Integer = 0 To NumVariables - 1
                        SegVarMin(s, v) = Math.Min(SegVarMin(s, v), data(v, s))
                        SegVarMax(s, v) = Math.Max(SegVarMax(s, v), data(v, s))
                    Next
                Next
            Next
        End Sub

        ''' <summary>Writes the header, names and metadata; frames follow.</summary>
        Public Sub BeginFrames()
            Dim w As New BinaryWriter(fs)
            fs.Position = 0
            w.Write("BMD2".ToCharArray)
            w.Write(SeedMoment.Ticks)
            w.Write(NumSegments) : w.Write(NumVariables) : w.Write(0) : w.Write(0L)
            For Each meta In Segments
                w.Write(meta.Count)
                For Each kv In meta
                    w.Write(kv.Key) : w.Write(If(kv.Value, ""))
                Next
            Next
            For v As Integer = 0 To NumVariables - 1
                w.Write(Names(v)) : w.Write(If(Units(v), ""))
            Next
            w.Write(MetaData.Count)
            For Each kv In MetaData
                w.Write(kv.Key) : w.Write(kv.Value)
            Next
            w.Flush()
            FramesOffset = fs.Position
        End Sub

        ''' <summary>Appends one frame; Data is (variable, segment).</summary>
        Public Sub SetNextFrame(Moment As Date, Data As Single(,))
            Dim w As New BinaryWriter(fs)
            fs.Position = FramesOffset + Moments.Count * FrameSize()
            w.Write(Moment.Ticks)
            For v As Integer = 0 To NumVariables - 1
                For s As Integer = 0 To NumSegments - 1
                    w.Write(If(v <= Data.GetUpperBound(0) AndAlso s <= Data.GetUpperBound(1), Data(v, s), 0.0F))
                Next
            Next
            Moments.Add(Moment)
        End Sub

        ''' <summary>Records the number of frames written, and optimizes when asked to on close.</summary>
        Public Sub EndFrames()
            If FramesOffset = 0 Then BeginFrames()
            fs.Position = HeaderSize - 12
            Dim w As New BinaryWriter(fs)
            w.Write(NumMoments)
            w.Flush()
            FramesEnded = True
            If Optimization = enumOptimization.OnClose Then WriteSeries()
        End Sub

        ''' <summary>Appends the time-series copy (segment x variable x moment) and records its offset.</summary>
        Private Sub WriteSeries()
            Dim offset As Long = FramesOffset + NumMoments * FrameSize()
            Dim block(NumMoments - 1, NumVariables - 1, NumSegments - 1) As Single
            Cancelled = False
            For t As Integer = 0 To NumMoments - 1
                If Cancelled Then Return
                Dim data(,) As Single = DataAtTime(t)
                For v As Integer = 0 To NumVariables - 1
                    For s As Integer = 0 To NumSegments - 1
                        block(t, v, s) = data(v, s)
                    Next
                Next
                RaiseEvent Progress("Optimizing...", CInt(t * 100L \ NumMoments))
            Next
            Dim w As New BinaryWriter(fs)
            fs.Position = offset
            For s As Integer = 0 To NumSegments - 1
                For v As Integer = 0 To NumVariables - 1
                    For t As Integer = 0 To NumMoments - 1
                        w.Write(block(t, v, s))
                    Next
                Next
            Next
            fs.Position = HeaderSize - 8
            w.Write(offset)
            w.Flush()
            SeriesOffset = offset
            RaiseEvent Progress("Optimizing...", 100)
        End Sub

        ''' <summary>Stops a read or optimization in progress.</summary>
        Public Sub Cancel()
            Cancelled = True
        End Sub

        Public Sub Close()
            If fs Is Nothing Then Return
            If Writing AndAlso Not FramesEnded Then EndFrames()
            fs.Close()
            fs = Nothing
        End Sub

    End Class

End Namespace
