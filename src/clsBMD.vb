' Reads and writes a binary BMD results file that holds single-precision values indexed by time
' step, segment and variable. The file is laid out as a fixed 78-byte header, 30-byte variable
' records, the value block, a time table, min/max statistics and 15-byte segment names; after
' Optimize runs, a second copy of the values follows, regrouped into one contiguous time series
' per variable and segment. Initialize either opens an existing file, where ReadHeader loads the
' header, names and statistics, or creates a new one; the Num* setters, Time and the Conc indexers
' then fill it, and Close writes everything except the values still on disk. Values are either
' held in the _Conc array, which is loaded lazily and falls back to direct file access when memory
' runs out, or read and written at offsets that ComputeLocs derives from the current dimensions.
' Times are stored as day offsets from a seed date and are returned rounded to the nearest second.
Imports System.IO
Imports System.Runtime.InteropServices

Public Class clsBMD : Implements IDisposable

    ''' <summary>
    ''' Raised by ReadConcs and RedimConcs when allocating or filling the in-memory value block runs
    ''' out of memory. By the time it fires, _Conc is released and later reads go straight to the
    ''' file.
    ''' </summary>
    Public Event RevertingToDiskBased()
    ''' <summary>
    ''' Carries a status text and a percentage from 0 to 100; Optimize, its timer handler and
    ''' DataOverTime raise it.
    ''' </summary>
    Public Event Progress(ByVal status As String, ByVal pct As Integer)

    ''' <summary>
    ''' 78 bytes is the sum of the fields WriteHeader emits: 3+1+1 chars, four 4-byte fields, 1 flag
    ''' char, 28 spaces, three Int32 counts and two Doubles. This equals locVars in enumLocation.
    ''' </summary>
    Private Const HeaderSize = 78
    Private Const SpaceSize = 28

    ''' <summary>
    ''' Each variable record is an 18-char name followed by 12 chars of units, both padded with null
    ''' chars.
    ''' </summary>
    Private Const VarSize = 30
    Private Const VarNameSize = 18
    Private Const VarUnitSize = 12

    ''' <summary>
    ''' Bytes per stored value (Single) and per stored time (Double); every offset calculation below
    ''' multiplies counts by these.
    ''' </summary>
    Private Const ConcSize = 4
    Private Const TimeSize = 8

    ''' <summary>
    ''' NullString forces the last of these 15 chars to null, so 14 characters of a segment name
    ''' survive a write.
    ''' </summary>
    Private Const SegNameSize = 15

    ''' <summary>
    ''' The large buffer serves the read-only streams used for reading and optimizing; the small one
    ''' serves the random-access read-write stream of a created file.
    ''' </summary>
    Private Const BufferSize_Large = 100 * 1024 '100Kb
    Private Const BufferSize_Small = 128

    Private Const MemoryError = "Insufficient memory available to process this BMD file in RAM; configure software to use disk-based option."

    ''' <summary>
    ''' Absolute byte offsets of each file section. They are valid only for the dimensions in
    ''' _Header at the last ComputeLocs call, so any seek after a dimension change needs a recompute
    ''' first.
    ''' </summary>
    Private locConc As Int64
    Private locMinMaxOverVars As Int64
    Private locMinMaxOverVarSegs As Int64
    Private locSegmentNames As Int64
    Private locTimes As Int64

    Private _BR As BinaryReader
    Private _BW As BinaryWriter
    Private _File As FileStream

    ''' <summary>
    ''' Decides whether Close writes the header, times, statistics and names, or only releases the
    ''' streams.
    ''' </summary>
    Private _CreateFile As Boolean
    ''' <summary>
    ''' When True, values go through _Conc; when False, every Conc get or set seeks and reads or
    ''' writes the file directly.
    ''' </summary>
    Private _InRam As Boolean
    Public Property FileName As String
    Public Property BypassBoundsChecking As Boolean = False

    ''' <summary>
    ''' In-memory copy of the header. NumTimes here can grow while values or times are written past
    ''' the current end.
    ''' </summary>
    Private _Header As structBMDHeader
    Private _VarNames() As String
    Private _VarUnits() As String
    ''' <summary>
    ''' Indexed (time, segment, variable). Because Buffer.BlockCopy walks a multi-dimensional array
    ''' in row-major order, this index order matches the value block's byte order on disk.
    ''' </summary>
    Private _Conc(,,) As Single
    ''' <summary>
    ''' Day offsets from _SeedDate. On a created file the array can hold spare slots beyond
    ''' NumTimes, and only the first NumTimes of them are written.
    ''' </summary>
    Private _Times() As Double

    ''' <summary>
    ''' Minimum and maximum per variable over all segments and times, stored on disk as min/max
    ''' pairs.
    ''' </summary>
    Private _MinOverVars() As Single
    Private _MaxOverVars() As Single
    ''' <summary>
    ''' Minimum and maximum per variable and segment over all times, indexed (variable, segment).
    ''' </summary>
    Private _MinOverVarSegs(,) As Single
    Private _MaxOverVarSegs(,) As Single

    Private _SegmentNames() As String

    Private _SeedDate As Date 'used to calc dates stored as doubles in file

    ''' <summary>
    ''' Byte offsets of the header fields, in the order ReadHeader reads them. For example,
    ''' NumSegments sits at 50 because the 22 bytes before the spaces plus the 28 spaces come first.
    ''' </summary>
    Private Enum enumLocation
        locSeedTime = 9
        locNumSegments = 50
        locNumTimes = 54
        locNumVars = 58
        locStartTime = 62
        locEndTime = 70
        locVars = 78
    End Enum

    ''' <summary>
    ''' Opens an existing file or creates a new one. On create, the dimensions may be given now or
    ''' set later through the Num* properties. On open, the dimensions must be zero because they
    ''' come from the header.
    ''' </summary>
    Public Sub Initialize(ByVal Filename As String, _
                          ByVal CreateFile As Boolean, _
                          Optional ByVal SeedYear As Integer = 1970, _
                          Optional ByVal InRam As Boolean = True, _
                          Optional NumTimes As Integer = 0, _
                          Optional NumSegments As Integer = 0, _
                          Optional NumVars As Integer = 0)
        _FileName = Filename
        _CreateFile = CreateFile

        With _Header

            If CreateFile Then

                ' FileMode.CreateNew below throws if the file already exists, so any old file is
                ' deleted first.
                If IO.File.Exists(Filename) Then IO.File.Delete(Filename)

                .OldSeedTime = 0
                ' A new file records its seed as a Julian day plus seconds with OldSeedTime left
                ' at zero, which is the combination ReadHeader's first branch expects.
                _SeedDate = New Date(SeedYear, 1, 1)
                .SeedJDay = GregorianToJulian(_SeedDate)
                .SeedSecond = 0
                .IsOptimized = False
                .Spaces = "".PadRight(SpaceSize, " ")

                .NumTimes = NumTimes 'unknown ...add time-series as they get set
                .NumSegments = NumSegments
                .NumVars = NumVars
                Try
                    If (.NumVars > 0) Then
                        ReDim _VarNames(.NumVars - 1)
                        ReDim _VarUnits(.NumVars - 1)
                        ReDim _MinOverVars(.NumVars - 1)
                        ReDim _MaxOverVars(.NumVars - 1)
                    Else
                        ' With no variable count yet, six name slots are reserved; the NumVars
                        ' setter reallocates them when the count is known.
                        ReDim _VarNames(5)
                        ReDim _VarUnits(5)
                    End If
                    If (.NumSegments > 0) Then
                        ReDim _SegmentNames(.NumSegments - 1)
                    Else
                        ReDim _SegmentNames(5)
                    End If
                    ' The per-segment statistics need both counts, so without them they are left
                    ' for the NumVars and NumSegments setters, which call ResetMinMax.
                    If (.NumVars > 0 And .NumSegments > 0) Then
                        ' The statistics start as the Num* setters start them.
                        ResetMinMax()
                    End If
                    If (.NumTimes > 0) Then
                        ReDim _Times(.NumTimes - 1)
                    Else
                        ReDim _Times(500) 'a decent default allocation
                    End If
                Catch ex As OutOfMemoryException
                    Throw New OutOfMemoryException(MemoryError, ex)
                End Try

                ' Offsets come from the dimensions given. With all counts zero, every section
                ' starts at byte 78 until the dimensions are set.
                ComputeLocs()

                ' The stream is opened read-write so that disk-mode getters can read back values
                ' already written. Only this branch assigns a writer.
                _File = New FileStream(_FileName, FileMode.CreateNew, _
                                       FileAccess.ReadWrite, FileShare.ReadWrite, BufferSize_Small, FileOptions.RandomAccess)
                _BR = New BinaryReader(_File, System.Text.Encoding.ASCII)
                _BW = New BinaryWriter(_File, System.Text.Encoding.ASCII)
                ' Values read back while creating come from this read-write stream.
                IsFileOpen = True

            Else
                ' InRam is stored only when opening. A created file keeps _InRam at its current
                ' value (False on a new object) unless the InRam property sets it, so its Conc
                ' setters take the disk path.
                _InRam = InRam

                If NumTimes + NumSegments + NumVars <> 0 Then
                    Throw New ApplicationException("clsBMD.Initialize: do not specify dimensions unless CreateFile is true!")
                End If

                If Not IO.File.Exists(Filename) Then Throw New FileNotFoundException
                ' Opened read-only with no writer, so disk-mode setters cannot be used on an
                ' opened file; Optimize swaps in a read-write stream when it needs one.
                _File = New FileStream(_FileName, FileMode.Open, FileAccess.Read, FileShare.Read, BufferSize_Large, FileOptions.RandomAccess)
                _BR = New BinaryReader(_File, System.Text.Encoding.ASCII)
                IsFileOpen = True
                ' On any failure, ReadHeader closes the streams itself and throws
                ' InvalidDataException.
                ReadHeader()

            End If

        End With

    End Sub

    ''' <summary>
    ''' Delegates to Initialize, so a constructed object is already open or created.
    ''' </summary>
    Public Sub New(ByVal FileName As String,
                   ByVal CreateFile As Boolean,
                   Optional ByVal SeedYear As Integer = 1970,
                   Optional ByVal InRam As Boolean = True,
                   Optional NumTimes As Integer = 0,
                   Optional NumSegments As Integer = 0,
                   Optional NumVars As Integer = 0)
        Initialize(FileName, CreateFile, SeedYear, InRam, NumTimes, NumSegments, NumVars)
    End Sub

    ''' <summary>
    ''' Opens nothing. Initialize must run before any member that touches the file or the header.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Adds TimeValue days to the seed. With a seed of 1/1/1970 and TimeValue 1.5, the result is
    ''' 1/2/1970 12:00:00.
    ''' </summary>
    Private Function GetDate(ByVal TimeValue As Double) As Date
        'Rounds to the nearest second
        Return RoundDateTime(_SeedDate.AddDays(TimeValue))
    End Function

    ''' <summary>
    ''' Inverse of GetDate without rounding. With a seed of 1/1/1970, 1/2/1970 06:00 gives 1.25.
    ''' </summary>
    Private Function GetDouble(ByVal DateTime As Date) As Double
        Return DateTime.Subtract(_SeedDate).TotalDays
    End Function

    ''' <summary>
    ''' Restores a read-only stream after Close. The header is read again and the cached values and
    ''' times are dropped, so they reload lazily from the file.
    ''' </summary>
    Public Sub Reopen()

        ' With KeepFileOpen set, an already open file is a no-op. Without it, Reopen must follow a
        ' Close, and calling it on an open file throws.
        If KeepFileOpen Then
            If IsFileOpen Then Exit Sub
        Else
            If IsFileOpen Then Throw New IOException("Tried to reopen BMD file that had not been closed")
        End If

        _File = New FileStream(_FileName, FileMode.Open, FileAccess.Read, FileShare.Read, BufferSize_Large, FileOptions.RandomAccess)
        _BR = New BinaryReader(_File, System.Text.Encoding.ASCII)
        ' Clearing these makes ReadConcs and ReadTimes reload from the reopened file on next use.
        _Conc = Nothing
        _Times = Nothing
        ReadHeader()
        ComputeLocs()
        IsFileOpen = True

    End Sub

    ''' <summary>
    ''' For a created file, writes every section except the values already on disk, then releases
    ''' the streams. For an opened file, it only releases them.
    ''' </summary>
    Public Sub Close()
        Dim byte_array() As Byte = Nothing

        If _CreateFile Then
            With _Header
                ' The header goes first at offset 0 with the current dimensions. ComputeLocs then
                ' reflects any growth of NumTimes from writes past the end before the sections are
                ' placed.
                WriteHeader()
                ComputeLocs()

                If _InRam Then
                    'write concs to disk (only if RAM is being used):
                    If _Conc Is Nothing Then
                        ' If no value was ever set in RAM, a zero-filled block of the full size is
                        ' written.
                        ReDim _Conc(.NumTimes - 1, .NumSegments - 1, .NumVars - 1)
                    End If
                    _File.Seek(locConc, SeekOrigin.Begin)

                    Try
                        ' One byte array holds the whole block. For example, 4 times × 3 segments
                        ' × 2 variables × 4 bytes gives 96 bytes.
                        byte_array = New Byte((_Header.NumTimes * _Header.NumSegments * _Header.NumVars * ConcSize) - 1) {}
                        Buffer.BlockCopy(_Conc, 0, byte_array, 0, byte_array.Length)
                        _BW.Write(byte_array, 0, byte_array.Length)
                    Catch ex As OutOfMemoryException
                        Throw New OutOfMemoryException(MemoryError, ex)
                    Finally
                        If byte_array IsNot Nothing Then
                            Array.Clear(byte_array, 0, byte_array.Length)
                        End If
                    End Try

                    ' The statistics are rebuilt from the in-memory values before the writes below
                    ' store them; disk mode instead updated them on every write.
                    RecalcMinMax()
                Else
                    _File.Seek(locTimes, SeekOrigin.Begin) 'seek to position where _File.Write next so that data are written sequentially
                End If

                Try
                    ' After the RAM branch, the stream already sits at locTimes, so the times
                    ' follow the values without a seek. Only the first NumTimes entries are
                    ' copied, which drops spare slots.
                    byte_array = New Byte((_Header.NumTimes * TimeSize) - 1) {}
                    Buffer.BlockCopy(_Times, 0, byte_array, 0, byte_array.Length)
                    _BW.Write(byte_array, 0, byte_array.Length)
                Catch ex As OutOfMemoryException
                    Throw New OutOfMemoryException(MemoryError, ex)
                Finally
                    If byte_array IsNot Nothing Then
                        Array.Clear(byte_array, 0, byte_array.Length)
                    End If
                End Try

                ' Min then max for each variable, the pair order ReadHeader reads back.
                For i As Integer = 0 To .NumVars - 1
                    _BW.Write(_MinOverVars(i))
                    _BW.Write(_MaxOverVars(i))
                Next

                ' Variable outer and segment inner, with min before max. This matches ReadHeader's
                ' TempMinMaxs(var, seg, 0/1) layout.
                For i As Integer = 0 To .NumVars - 1
                    For j As Integer = 0 To .NumSegments - 1
                        _BW.Write(_MinOverVarSegs(i, j))
                        _BW.Write(_MaxOverVarSegs(i, j))
                    Next
                Next

                ' Each name takes exactly SegNameSize chars, and a name must not be Nothing here.
                For i As Integer = 0 To .NumSegments - 1
                    _BW.Write(NullString(_SegmentNames(i), SegNameSize))
                Next

            End With
        End If

        'technically, only need to call _File.Close()...:
        If _BR IsNot Nothing Then _BR.Close()
        If _BW IsNot Nothing Then _BW.Close()
        ' Clearing this flag lets a later Reopen proceed instead of throwing.
        IsFileOpen = False
        _File.Close()

    End Sub

    Public Function SeedDate() As DateTime
        Return _SeedDate
    End Function

    Public Function IsOptimized() As Boolean
        Return _Header.IsOptimized
    End Function

    Public Shared Property Optimization As Boolean

    ''' <summary>
    ''' Pads or truncates to length and sets the last char to null. For example, "Reach 1" with
    ''' length 15 becomes 7 letters followed by 8 nulls, and a 20-char name keeps its first 14
    ''' chars. A Nothing string throws.
    ''' </summary>
    Private Function NullString(ByVal s As String, ByVal length As Integer) As Char()
        Dim ret() As Char = s.ToCharArray
        ReDim Preserve ret(length - 1)
        ret(length - 1) = vbNullChar
        Return ret
    End Function

    ''' <summary>
    ''' Places each section after the previous one. With 2 variables, 3 segments and 4 times: values
    ''' at 138, times at 234, per-variable statistics at 266, per-segment statistics at 282 and
    ''' names at 330.
    ''' </summary>
    Private Sub ComputeLocs()
        With _Header
            ' CLng makes each product 64-bit. For example, 10,000 times × 1,000 segments × 100
            ' variables × 4 bytes is 4e9, which would overflow Integer arithmetic.
            locConc = HeaderSize + (CLng(.NumVars) * VarSize)
            locTimes = locConc + (CLng(.NumVars) * .NumSegments * .NumTimes * ConcSize)
            locMinMaxOverVars = locTimes + (CLng(.NumTimes) * TimeSize)
            locMinMaxOverVarSegs = locMinMaxOverVars + (CLng(.NumVars) * ConcSize * 2)
            locSegmentNames = locMinMaxOverVarSegs + (CLng(.NumVars) * .NumSegments * ConcSize * 2)
        End With
    End Sub

#Region " Read methods "

    ''' <summary>
    ''' Start of the optimized series for one segment and variable, placed after the segment names.
    ''' Each series holds NumTimes values. With 3 segments, 4 times and names at 330, segment 1 of
    ''' variable 1 starts at 330 + 45 + (1 + 3) × 4 × 4 = 439.
    ''' </summary>
    Private Function locOptimized(ByVal segIndex As Int64, ByVal varIndex As Int64) As Long
        'return position in ouput file where  optimized data are stored
        'locations at end are for segment names

        Return locSegmentNames + (_Header.NumSegments * SegNameSize) + _
            (segIndex + varIndex * _Header.NumSegments) * _Header.NumTimes * ConcSize

    End Function

    ''' <summary>
    ''' Loads the header, the variable records, both statistics blocks and the segment names,
    ''' skipping over the values and times. It then normalises segment names so that each one is
    ''' unique and can be looked up by SegmentIndex.
    ''' </summary>
    Private Sub ReadHeader()


        Try
            _File.Seek(0, SeekOrigin.Begin)

            With _Header
                .Signature = _BR.ReadChars(3) 'dont use "New String..." because this will complain about an embedded null char
                .SourceType = New String(_BR.ReadChars(1))
                .Producer = New String(_BR.ReadChars(1))
                .Version = _BR.ReadSingle
                .OldSeedTime = _BR.ReadUInt32
                .SeedSecond = _BR.ReadInt32
                .SeedJDay = _BR.ReadInt32
                ' The optimized flag is the single char "1"; WriteHeader writes a space otherwise.
                .IsOptimized = (New String(_BR.ReadChars(1)) = "1")
                .Spaces = New String(_BR.ReadChars(SpaceSize))
                .NumSegments = _BR.ReadInt32
                .NumTimes = _BR.ReadInt32
                .NumVars = _BR.ReadInt32
                .StartTime = _BR.ReadDouble
                .EndTime = _BR.ReadDouble

                ' The seed comes from the Julian day plus seconds when only that is set, from a
                ' seconds count since 1901 when OldSeedTime is set, and otherwise from 1/1/1970.
                If .SeedJDay <> 0 And .OldSeedTime = 0 Then 'Julian day...can convert directly to a date
                    _SeedDate = JulianToGregorian(.SeedJDay).AddSeconds(.SeedSecond)
                ElseIf .OldSeedTime <> 0 Then
                    _SeedDate = #1/1/1901#.AddSeconds(.OldSeedTime)
                Else
                    _SeedDate = #1/1/1970# 'default date for BATTRIBS
                End If

                ReDim _VarNames(.NumVars - 1)
                ReDim _VarUnits(.NumVars - 1)
                For i As Integer = 0 To .NumVars - 1
                    ' Names and units are null-padded on disk, so the nulls are removed and the
                    ' result is trimmed.
                    _VarNames(i) = Replace(New String(_BR.ReadChars(VarNameSize)), vbNullChar, "").Trim
                    _VarUnits(i) = Replace(New String(_BR.ReadChars(VarUnitSize)), vbNullChar, "").Trim
                Next

                ComputeLocs()

                ' Jumps over the value block and the times, which are read only on demand.
                _File.Seek(locMinMaxOverVars, SeekOrigin.Begin)
                ReDim _MinOverVars(.NumVars - 1)
                ReDim _MaxOverVars(.NumVars - 1)
                For i As Integer = 0 To .NumVars - 1
                    _MinOverVars(i) = _BR.ReadSingle
                    _MaxOverVars(i) = _BR.ReadSingle
                Next

                ReDim _MinOverVarSegs(.NumVars - 1, .NumSegments - 1)
                ReDim _MaxOverVarSegs(.NumVars - 1, .NumSegments - 1)

                ' The pairs are read in one block. BlockCopy fills (variable, segment,
                ' 0=min/1=max) in row-major order, matching how Close wrote them.
                Dim TempMinMaxs(,,) As Single = New Single(.NumVars - 1, .NumSegments - 1, 1) {}
                Dim byte_array() As Byte = New Byte((2 * .NumVars * .NumSegments * ConcSize) - 1) {}
                _BR.Read(byte_array, 0, byte_array.Length)
                Buffer.BlockCopy(byte_array, 0, TempMinMaxs, 0, byte_array.Length)

                For i As Integer = 0 To .NumVars - 1
                    For j As Integer = 0 To .NumSegments - 1
                        _MinOverVarSegs(i, j) = TempMinMaxs(i, j, 0)
                        _MaxOverVarSegs(i, j) = TempMinMaxs(i, j, 1)
                    Next
                Next

                ReDim _SegmentNames(.NumSegments - 1)
                ' If the names cannot be read, for example because the file ends early, every
                ' segment gets a generated name instead.
                Try
                    For i As Integer = 0 To .NumSegments - 1
                        _SegmentNames(i) = New String(_BR.ReadChars(SegNameSize))
                        _SegmentNames(i) = _SegmentNames(i).Replace(vbNullChar, "").Trim
                    Next
                Catch ex As Exception
                    For i As Integer = 0 To .NumSegments - 1
                        ' {0:00} gives "Segment 03" for index 3 and "Segment 123" for index 123.
                        _SegmentNames(i) = String.Format("Segment {0:00}", i)
                    Next
                End Try


                ' Handles names of exactly 13 chars such as "I=  5 J= 12 K", where each ? matches
                ' one char. Only the first name decides whether this runs. With zero segments, the
                ' index here fails and surfaces as the InvalidDataException below.
                If _SegmentNames(0) Like "I=??? J=??? K" Then
                    Dim JbndcolCount As Integer = 0
                    Dim JIndex As Integer = Integer.MaxValue
                    Dim IValue As Integer
                    Dim J As Integer

                    ' The first pass counts how often J drops below the previous matching name's
                    ' J; the first match counts because JIndex starts at Integer.MaxValue.
                    For i As Integer = 0 To .NumSegments - 1
                        If _SegmentNames(i) Like "I=??? J=??? K" Then

                            IValue = CInt(_SegmentNames(i).Substring(2, 3))
                            J = CInt(_SegmentNames(i).Substring(8, 3))
                            If J < JIndex Then
                                JbndcolCount += 1
                            End If
                            JIndex = J
                        End If
                    Next

                    JIndex = Integer.MaxValue
                    ' The second pass counts K down, one step per J drop. For J values 1,2,3,1,2,3
                    ' the count is 2, so the first three names get K=2 and the last three get K=1.
                    Dim Kcount As Integer = JbndcolCount + 1
                    For i As Integer = 0 To .NumSegments - 1
                        If _SegmentNames(i) Like "I=??? J=??? K" Then
                            IValue = CInt(_SegmentNames(i).Substring(2, 3))
                            J = CInt(_SegmentNames(i).Substring(8, 3))
                            If J < JIndex Then Kcount -= 1
                            JIndex = J
                            ' Each field is left-aligned in 3 columns and the result is trimmed.
                            ' For example, I=5, J=12, K=2 gives "I=5  J=12 K=2".
                            _SegmentNames(i) = String.Format("I={0,-3}J={1,-3}K={2,-3}", IValue, J, Kcount).Trim
                        End If
                    Next
                End If

                'remove any duplicates
                Dim segmentNames = New List(Of String)()
                ' The set holds the names already used, so duplicate names can be made unique
                ' before lookup.
                Dim segmentNameIndexLookup = New HashSet(Of String)()

                For i As Integer = 0 To .NumSegments - 1
                    Dim index As Integer = 0
                    Dim name As String = _SegmentNames(i)
                    ' A repeated name gets the first free suffix, so three segments named "Outlet"
                    ' become "Outlet", "Outlet (1)" and "Outlet (2)".
                    While segmentNameIndexLookup.Contains(name)
                        index += 1
                        name = String.Format("{0} ({1})", _SegmentNames(i), index)
                    End While
                    segmentNameIndexLookup.Add(name)
                    segmentNames.Add(name)
                Next

                _SegmentNames = segmentNames.ToArray()

            End With

        Catch ex As Exception
            'put this in a try-catch so that we don't leave the streamreader open
            'if an exception occurs:
            If _BR IsNot Nothing Then _BR.Close()
            If _BW IsNot Nothing Then _BW.Close()
            If _File IsNot Nothing Then _File.Close()
            IsFileOpen = False
            ' Every failure above ends here with the streams closed and IsFileOpen False, so
            ' Reopen can be tried later.
            Throw New InvalidDataException("Error occurred trying to read the header of the BMD file named: " & _FileName & "; the file may be corrupted.", ex)
        End Try

    End Sub

#End Region

#Region " Write methods "
    ''' <summary>
    ''' Rewrites the header and the variable records at offset 0 from _Header, _VarNames and
    ''' _VarUnits. Close and Optimize both call it.
    ''' </summary>
    Private Sub WriteHeader()

        _File.Seek(0, SeekOrigin.Begin)

        With _Header
            .Signature = "BMD"
            ' Fixed marker values for the signature, source, producer and version fields; reading
            ' does not check them.
            .SourceType = Chr(15)
            .Producer = vbTab
            .Version = 2

            ' _Times may hold unused slots past the last time set.
            If _Times IsNot Nothing AndAlso .NumTimes > 0 Then
                ' Start and end are taken from the first and last times in use, not from spare
                ' slots.
                .StartTime = _Times(0)
                .EndTime = _Times(.NumTimes - 1)
            End If

            ' The file stream and the writer share one position, so both seeks land on byte 0.
            _BW.Seek(0, SeekOrigin.Begin)
            _BW.Write(.Signature.ToCharArray)
            _BW.Write(.SourceType.ToCharArray)
            _BW.Write(.Producer.ToCharArray)
            _BW.Write(.Version)
            _BW.Write(.OldSeedTime)
            _BW.Write(.SeedSecond)
            _BW.Write(.SeedJDay)
            ' The flag is written as one char, "1" or a space, matching the test in ReadHeader.
            _BW.Write(CStr(IIf(.IsOptimized, "1", " ")).ToCharArray)
            _BW.Write(.Spaces.ToCharArray)
            _BW.Write(.NumSegments)
            _BW.Write(.NumTimes)
            _BW.Write(.NumVars)
            _BW.Write(.StartTime)
            _BW.Write(.EndTime)

            For i As Integer = 0 To .NumVars - 1
                ' Each record is the name null-padded to 18 chars followed by the units
                ' null-padded to 12, for 30 bytes when both fit.
                _BW.Write((modCommon.TestNull(_VarNames(i), "").Trim.PadRight(VarNameSize, vbNullChar) & modCommon.TestNull(_VarUnits(i), "").Trim.PadRight(VarUnitSize, vbNullChar)).ToCharArray)
            Next
        End With

    End Sub
#End Region

#Region " Date methods "
    ''' <summary>
    ''' Added to the day count since 1/1/0001 to form the day number stored in SeedJDay.
    ''' </summary>
    Private Const DATESHIFT As Integer = 1721439

    ''' <summary>
    ''' Days since 1/1/0001 plus DATESHIFT. For example, 1/11/0001 gives 10 + 1721439 = 1721449.
    ''' Seed dates are midnights, so the day count is whole.
    ''' </summary>
    Private Function GregorianToJulian(ByVal DateTime As Date) As Integer

        Dim BaseDate As Date = #1/1/0001#
        Dim TimeSpan As TimeSpan = New TimeSpan(DateTime.Ticks - BaseDate.Ticks)

        Return TimeSpan.TotalDays + DATESHIFT

    End Function

    ''' <summary>
    ''' Inverse of GregorianToJulian. For example, 1721449 gives 1/11/0001.
    ''' </summary>
    Private Function JulianToGregorian(ByVal Julian As Integer) As Date

        Dim Gregorian As Integer = Julian - DATESHIFT
        Return New Date(1, 1, 1).AddDays(Gregorian)

    End Function

#End Region

#Region " Ram-based methods "
    ''' <summary>
    ''' Loads the NumTimes doubles at locTimes into _Times in one read. Time, Times and TimeIndex
    ''' call it lazily.
    ''' </summary>
    Private Sub ReadTimes()

        With _Header

            _File.Seek(locTimes, SeekOrigin.Begin)

            Dim byte_array() As Byte = Nothing
            Try
                ReDim _Times(.NumTimes - 1)
                byte_array = New Byte((.NumTimes * TimeSize) - 1) {}
                _BR.Read(byte_array, 0, byte_array.Length)
                Buffer.BlockCopy(byte_array, 0, _Times, 0, byte_array.Length)
            Catch ex As OutOfMemoryException
                Throw New OutOfMemoryException(MemoryError, ex)
            Finally
                If byte_array IsNot Nothing Then
                    Array.Clear(byte_array, 0, byte_array.Length)
                End If
            End Try

        End With

    End Sub

    ''' <summary>
    ''' Loads the whole value block into _Conc once; later calls return at once. It returns False
    ''' when memory runs out, and callers then read from the file.
    ''' </summary>
    Private Function ReadConcs() As Boolean
        'returns true if successful; false otherwise (out of memory)

        If _Conc IsNot Nothing Then Return True
        If Not RedimConcs() Then Return False

        With _Header

            _File.Seek(locConc, SeekOrigin.Begin)

            Dim byte_array() As Byte = Nothing
            Try
                byte_array = New Byte((.NumVars * .NumSegments * .NumTimes * ConcSize) - 1) {}
                _BR.Read(byte_array, 0, byte_array.Length)
                Buffer.BlockCopy(byte_array, 0, _Conc, 0, byte_array.Length)
            Catch ex As OutOfMemoryException
                ' The partly built array is dropped and the object switches to disk mode for all
                ' later access.
                _Conc = Nothing
                _InRam = False
                RaiseEvent RevertingToDiskBased()
                Return False
            Finally
                If byte_array IsNot Nothing Then
                    Array.Clear(byte_array, 0, byte_array.Length)
                End If
            End Try

        End With

        Return True

    End Function

    ''' <summary>
    ''' Allocates _Conc in RAM mode. It returns True when nothing is needed, either because the
    ''' array exists or because the object is in disk mode.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Private Function RedimConcs() As Boolean
        'returns true if successful; false otherwise (e.g., had to switch to disk-based storage)

        If _Conc IsNot Nothing Or Not _InRam Then Return True

        With _Header
            Try
                ReDim _Conc(.NumTimes - 1, .NumSegments - 1, .NumVars - 1)
                Return True
            Catch ex As OutOfMemoryException
                ' After a failed allocation, the streams are closed and reopened read-only, then
                ' disk mode takes over.
                Close()
                Reopen()
                RaiseEvent RevertingToDiskBased()
                _InRam = False
                Return False
            End Try
        End With

    End Function

    ''' <summary>
    ''' Sets each minimum to Single.MaxValue and each maximum to Single.MinValue, so the first value
    ''' seen replaces both. The arrays are reallocated to the current dimensions.
    ''' </summary>
    Private Sub ResetMinMax()
        With _Header
            ReDim _MinOverVars(.NumVars - 1)
            ReDim _MaxOverVars(.NumVars - 1)
            For i As Integer = 0 To .NumVars - 1
                _MinOverVars(i) = Single.MaxValue
                _MaxOverVars(i) = Single.MinValue
            Next

            ReDim _MinOverVarSegs(.NumVars - 1, .NumSegments - 1)
            ReDim _MaxOverVarSegs(.NumVars - 1, .NumSegments - 1)
            For i As Integer = 0 To .NumVars - 1
                For j As Integer = 0 To .NumSegments - 1
                    _MinOverVarSegs(i, j) = Single.MaxValue
                    _MaxOverVarSegs(i, j) = Single.MinValue
                Next
            Next
        End With
    End Sub

    ''' <summary>
    ''' Rebuilds every statistic from _Conc. It does nothing in disk mode, where the statistics were
    ''' updated on each write.
    ''' </summary>
    Private Sub RecalcMinMax()
        If Not _InRam Then Exit Sub

        ResetMinMax()
        ' The statistics are shared by every time step, so one step updates them at a time.
        Parallel.For(0, _Header.NumTimes, Sub(t)
                                              ' ResetMinMax replaces _MinOverVars before the loop,
                                              ' so every iteration locks the same array instance.
                                              SyncLock _MinOverVars
                                                  For j As Integer = 0 To _Header.NumSegments - 1
                                                      For k As Integer = 0 To _Header.NumVars - 1
                                                          RecalcMinMax(k, j, _Conc(t, j, k))
                                                      Next
                                                  Next
                                              End SyncLock
                                          End Sub)
    End Sub

    ''' <summary>
    ''' Folds one value into the variable-wide and per-segment extremes. It has no lock of its own,
    ''' so concurrent callers need the caller's SyncLock.
    ''' </summary>
    Private Sub RecalcMinMax(ByVal VarIndex As Integer, ByVal SegIndex As Integer, ByVal Conc As Single)
        _MinOverVars(VarIndex) = Math.Min(_MinOverVars(VarIndex), Conc)
        _MaxOverVars(VarIndex) = Math.Max(_MaxOverVars(VarIndex), Conc)
        _MinOverVarSegs(VarIndex, SegIndex) = Math.Min(_MinOverVarSegs(VarIndex, SegIndex), Conc)
        _MaxOverVarSegs(VarIndex, SegIndex) = Math.Max(_MaxOverVarSegs(VarIndex, SegIndex), Conc)
    End Sub

#End Region

#Region " Concs "

    'by var seg time
    Default Public Property Conc(ByVal VarName As String, ByVal SegName As String, ByVal TimeIndex As Integer) As Single
        Get
            ' Names map to indices by exact match. An unknown name gives -1, which CheckIndices
            ' rejects unless BypassBoundsChecking is set.
            Return Conc(VarIndex(VarName), SegmentIndex(SegName), TimeIndex)
        End Get
        Set(value As Single)
            Conc(VarIndex(VarName), SegmentIndex(SegName), TimeIndex) = value
        End Set
    End Property

    'by var, Date at each segment:
    Default Public ReadOnly Property Conc(ByVal VarName As String, ByVal DateTime As Date) As Single()
        Get
            Return Conc(VarIndex(VarName), DateTime)
        End Get
    End Property
    'by var, Date at each segment:
    Default Public ReadOnly Property Conc(ByVal VarIndex As Integer, ByVal DateTime As Date) As Single()
        Get
            ' TimeIndex picks the nearest stored time and clamps dates outside the series to the
            ' first or last step.
            Dim tempTimeIndex As Integer = TimeIndex(DateTime)

            CheckIndices(VarIndex, , tempTimeIndex)

            With _Header

                ' Segments the loop does not fill keep the value zero.
                Dim ret(.NumSegments - 1) As Single
                If (tempTimeIndex >= 0 And tempTimeIndex <= _Header.NumTimes - 1) Then
                    For i As Integer = 0 To .NumSegments - 1
                        ret(i) = Conc(VarIndex, i, tempTimeIndex)
                    Next
                End If

                Return ret

            End With

        End Get
    End Property

    ''' <summary>
    ''' Integer.MinValue marks an index the caller does not want checked, so each property can
    ''' validate only the dimensions it uses.
    ''' </summary>
    Private Sub CheckIndices(Optional ByVal VarIndex As Integer = Integer.MinValue, _
                             Optional ByVal SegIndex As Integer = Integer.MinValue, _
                             Optional ByVal TimeIndex As Integer = Integer.MinValue)
        If BypassBoundsChecking Then Exit Sub

        With _Header
            If (VarIndex <> Integer.MinValue AndAlso (VarIndex < 0 OrElse VarIndex > .NumVars - 1)) OrElse _
                (SegIndex <> Integer.MinValue AndAlso (SegIndex < 0 OrElse SegIndex > .NumSegments - 1)) OrElse _
                (TimeIndex <> Integer.MinValue AndAlso (TimeIndex < 0 OrElse TimeIndex > .NumTimes - 1)) Then

                'this should only be typically thrown when the library is attempting to read
                'a time series using negative indices (i.e. the file is empty or corrupted)

                Debug.Print("Vars: {0}/{1}; Segs: {2}/{3}; Times: {4}/{5}", VarIndex, .NumVars, SegIndex, .NumSegments, TimeIndex, .NumTimes)
                Throw New ApplicationException("Out of bounds exception: invalid indices were used when trying to retrieve concentration; the data file is most likely corrupted or empty.")
            End If
        End With

    End Sub

    'by var seg time
    Default Public Property Conc(ByVal VarIndex As Integer, ByVal SegIndex As Integer, ByVal TimeIndex As Integer) As Single
        Get
            ' In RAM mode, the first get loads the whole block. If that load fails, the code falls
            ' through to a direct read.
            If Not BypassBoundsChecking Then CheckIndices(VarIndex, SegIndex, TimeIndex)

            If (_InRam) Then
                If (_Conc IsNot Nothing OrElse ReadConcs()) Then
                    Return _Conc(TimeIndex, SegIndex, VarIndex)
                End If
            End If

            ' The value block is ordered time, then segment, then variable. For 3 segments and 2
            ' variables, time 1, segment 2, variable 1 sits at locConc + ((1×3+2)×2+1)×4 = locConc
            ' + 44.
            Dim Position As Long = locConc + (((CLng(TimeIndex) * _Header.NumSegments) + SegIndex) * _Header.NumVars + VarIndex) * ConcSize

            ' Lets a get work after Close by reopening the file read-only.
            If Not IsFileOpen Then Reopen()
            _File.Seek(Position, SeekOrigin.Begin)
            Return _BR.ReadSingle

        End Get
        Set(ByVal value As Single)
            If _InRam AndAlso RedimConcs() Then

                CheckIndices(VarIndex, SegIndex, TimeIndex)

                ' The statistics are not updated here; Close rebuilds them from _Conc.
                _Conc(TimeIndex, SegIndex, VarIndex) = value
            Else
                ' TimeIndex is left unchecked so writes can extend the series. Because time is the
                ' outermost dimension, time step NumTimes lands just past the existing block.
                CheckIndices(VarIndex, SegIndex)

                Dim Position As Long = locConc + (((CLng(TimeIndex) * _Header.NumSegments) + SegIndex) * _Header.NumVars + VarIndex) * ConcSize
                _File.Seek(Position, SeekOrigin.Begin)
                _BW.Write(value)
                RecalcMinMax(VarIndex, SegIndex, value)
                ' For example, with NumTimes at 10, writing time 10 makes it 11. Close recomputes
                ' the section offsets from the new count.
                If (TimeIndex + 1) > _Header.NumTimes Then _Header.NumTimes = TimeIndex + 1
            End If

        End Set
    End Property

    'by seg, time
    Default Public Property Conc(ByVal SegName As String, ByVal TimeIndex As Integer) As Single()
        Get
            Return Conc(SegmentIndex(SegName), TimeIndex)
        End Get
        Set(ByVal value As Single())
            Conc(SegmentIndex(SegName), TimeIndex) = value
        End Set
    End Property

    'by var, seg:
    Default Public ReadOnly Property Conc(ByVal SegName As String, ByVal VarName As String) As Single()
        Get
            ' Builds the full time series for one segment and variable through the single-value
            ' getter, which does one seek per step in disk mode.
            With _Header
                Dim SegIndex As Integer = SegmentIndex(SegName)
                Dim VarIdx As Integer = VarIndex(VarName)
                Dim ret(.NumTimes - 1) As Single
                For i As Integer = 0 To .NumTimes - 1
                    ret(i) = Conc(VarIdx, SegIndex, i)
                Next
                Return ret
            End With
        End Get
    End Property

    'by seg, time
    Default Public Property Conc(ByVal SegIndex As Integer, ByVal TimeIndex As Integer) As Single()
        Get
            With _Header

                CheckIndices(, SegIndex, TimeIndex)

                Dim ret(.NumVars - 1) As Single

                If _InRam AndAlso ReadConcs() Then
                    For i As Integer = 0 To .NumVars - 1
                        ret(i) = _Conc(TimeIndex, SegIndex, i)
                    Next
                    Return ret
                End If

                ' All variables for one time and segment are contiguous on disk, so a single read
                ' of NumVars×4 bytes fills the result.
                _File.Seek(locConc + (((CLng(TimeIndex) * .NumSegments) + SegIndex) * .NumVars) * ConcSize, SeekOrigin.Begin)

                Dim byte_array() As Byte = Nothing

                byte_array = New Byte((.NumVars * ConcSize) - 1) {}
                _BR.Read(byte_array, 0, byte_array.Length)
                Buffer.BlockCopy(byte_array, 0, ret, 0, byte_array.Length)

                Return ret

            End With
        End Get
        Set(ByVal value() As Single)

            If _InRam AndAlso RedimConcs() Then

                CheckIndices(, SegIndex, TimeIndex)

                For i As Integer = 0 To _Header.NumVars - 1
                    _Conc(TimeIndex, SegIndex, i) = value(i)
                Next

            Else

                CheckIndices(, SegIndex)

                _File.Seek(locConc + (((CLng(TimeIndex) * _Header.NumSegments) + SegIndex) * _Header.NumVars) * ConcSize, SeekOrigin.Begin)

                Dim byte_array() As Byte = New Byte((_Header.NumVars * ConcSize) - 1) {}
                ' The value array must hold at least NumVars elements, or BlockCopy throws.
                Buffer.BlockCopy(value, 0, byte_array, 0, _Header.NumVars * ConcSize)
                _BW.Write(byte_array)

                For i As Integer = 0 To _Header.NumVars - 1
                    RecalcMinMax(i, SegIndex, value(i))
                Next
                ' As with the single-value setter, writing past the last step grows NumTimes.
                If (TimeIndex + 1) > _Header.NumTimes Then _Header.NumTimes = TimeIndex + 1

            End If

        End Set
    End Property

    ''' <summary>
    ''' Returns every segment × variable value for one time step. In disk mode it seeks only for
    ''' time 0 or when ForceSeek is set; otherwise it continues from where the previous slice ended.
    ''' Reading time 5 right after time 3 without ForceSeek therefore returns the slice for time 4.
    ''' </summary>
    Default Public Property Conc(ByVal TimeIndex As Integer, Optional ByVal ForceSeek As Boolean = False) As Single(,)
        Get
            CheckIndices(, , TimeIndex)

            ' The same array is returned on every call and overwritten by the next one, so callers
            ' that keep a slice must copy it. Its shape is fixed by the dimensions at the first
            ' call.
            Static timeSlice(,) As Single

            If timeSlice Is Nothing Then
                ReDim timeSlice(_Header.NumSegments - 1, _Header.NumVars - 1)
            End If

            If _InRam AndAlso ReadConcs() Then
                For j As Integer = 0 To _Header.NumVars - 1
                    For i As Integer = 0 To _Header.NumSegments - 1
                        timeSlice(i, j) = _Conc(TimeIndex, i, j)
                    Next
                Next
                Return timeSlice
            End If

            If (TimeIndex = 0 OrElse ForceSeek) Then
                _File.Seek(locConc + (CLng(TimeIndex) * _Header.NumSegments * _Header.NumVars * ConcSize), SeekOrigin.Begin)
            End If

            Static byte_array() As Byte

            Try
                If (byte_array Is Nothing) Then
                    byte_array = New Byte((_Header.NumVars * _Header.NumSegments * ConcSize) - 1) {}
                End If
                _BR.Read(byte_array, 0, byte_array.Length)
                ' The slice is ordered (segment, variable), which matches one time step's bytes on
                ' disk.
                Buffer.BlockCopy(byte_array, 0, timeSlice, 0, byte_array.Length)
            Catch ex As OutOfMemoryException
                Throw New OutOfMemoryException(MemoryError, ex)
            Finally
            End Try

            Return timeSlice

        End Get
        Set(ByVal value(,) As Single)

            If _InRam AndAlso RedimConcs() Then
                CheckIndices(, , TimeIndex)
                For j As Integer = 0 To _Header.NumVars - 1
                    For i As Integer = 0 To _Header.NumSegments - 1
                        _Conc(TimeIndex, i, j) = value(i, j)
                    Next
                Next
            Else

                ' As in the getter, sequential writes rely on the stream position left by the
                ' previous call; time 0 or ForceSeek reset it.
                If (TimeIndex = 0 OrElse ForceSeek) Then
                    _File.Seek(locConc + (CLng(TimeIndex) * _Header.NumSegments * _Header.NumVars * ConcSize), SeekOrigin.Begin)
                End If

                ' This Static buffer belongs to the setter and is separate from the getter's
                ' buffer.
                Static byte_array() As Byte
                Try
                    If (byte_array Is Nothing) Then
                        byte_array = New Byte((_Header.NumVars * _Header.NumSegments * ConcSize) - 1) {}
                    End If
                    Buffer.BlockCopy(value, 0, byte_array, 0, byte_array.Length)
                    _BW.Write(byte_array, 0, byte_array.Length)
                Catch ex As OutOfMemoryException
                    Throw New OutOfMemoryException(MemoryError, ex)
                Finally
                End Try

                ' The statistics are updated cell by cell, and NumTimes grows to include the
                ' written step.
                For y As Integer = 0 To _Header.NumSegments - 1
                    For x As Integer = 0 To _Header.NumVars - 1
                        RecalcMinMax(x, y, value(y, x))
                        If (TimeIndex + 1) > _Header.NumTimes Then _Header.NumTimes = TimeIndex + 1
                    Next
                Next

            End If

        End Set
    End Property

#End Region

#Region " Header data "

    ''' <summary>
    ''' Stored as days from the seed. WriteHeader overwrites it with the last time in use whenever
    ''' times exist.
    ''' </summary>
    Public Property EndTime As DateTime
        Get
            Return GetDate(_Header.EndTime)
        End Get
        Set(ByVal value As DateTime)
            _Header.EndTime = GetDouble(value)
        End Set
    End Property

    Public Property NumSegments As Integer
        Get
            Return _Header.NumSegments
        End Get
        Set(ByVal value As Integer)
            ' Reallocating discards any existing segment names and, in RAM mode, all values and
            ' statistics.
            _Header.NumSegments = value
            ReDim _SegmentNames(value - 1)
            If _InRam Then
                ' The RAM array takes its shape from the current NumTimes and NumVars, and
                ' RedimConcs keeps any existing array, so those two should be set before
                ' NumSegments.
                ReDim _Conc(_Header.NumTimes - 1, _Header.NumSegments - 1, _Header.NumVars - 1)
            End If
            ComputeLocs()
            ResetMinMax()
        End Set
    End Property

    Public Property NumTimes As Integer
        Get
            Return _Header.NumTimes
        End Get
        Set(ByVal value As Integer)
            ' The existing times are discarded; times must be set after the count.
            _Header.NumTimes = value
            ReDim _Times(value - 1)
            ComputeLocs()

        End Set
    End Property

    Public Property NumVars As Integer
        Get
            Return _Header.NumVars
        End Get
        Set(ByVal value As Integer)
            _Header.NumVars = value
            ' Names and units are discarded and the statistics reset. _Conc keeps its old shape.
            ReDim _VarNames(value - 1)
            ReDim _VarUnits(value - 1)
            ComputeLocs()
            ResetMinMax()
        End Set
    End Property

    Public Property SegmentName(ByVal SegIndex As Integer) As String
        Get
            ' There is no bounds check; an invalid index throws IndexOutOfRangeException.
            Return _SegmentNames(SegIndex)
        End Get
        Set(ByVal Value As String)
            _SegmentNames(SegIndex) = Value
        End Set
    End Property

    Public ReadOnly Property SegmentNames() As String()
        Get
            ' Returns the internal array itself, so changes made through it change the names used
            ' for lookups and writes.
            Return _SegmentNames
        End Get
    End Property
    Public Function SegmentIndex(ByVal SegmentName As String) As Integer
        ' Exact, case-sensitive match, returning -1 when absent. After reading, duplicate names
        ' carry suffixes such as " (1)".
        Return Array.IndexOf(_SegmentNames, SegmentName)
    End Function

    Public Property StartTime As DateTime
        Get
            Return GetDate(_Header.StartTime)
        End Get
        Set(ByVal value As DateTime)
            _Header.StartTime = GetDouble(value)

        End Set
    End Property

    Public Property VarName(ByVal VarIndex As Integer) As String
        Get
            Return _VarNames(VarIndex)
        End Get
        Set(ByVal Value As String)
            _VarNames(VarIndex) = Value
        End Set
    End Property

    Public Property VarUnits(ByVal VarIndex As Integer) As String
        Get
            Return _VarUnits(VarIndex)
        End Get
        Set(ByVal Value As String)
            _VarUnits(VarIndex) = Value
        End Set
    End Property

    Public Function VarIndex(ByVal VarName As String) As Integer
        ' Exact, case-sensitive match against the variable names, returning -1 when absent.
        Return Array.IndexOf(_VarNames, VarName)
    End Function

    Public Property Time(ByVal TimeIndex As Integer) As Date
        Get
            If _Times Is Nothing Then
                ReadTimes()
            End If
            If TimeIndex < 0 Or TimeIndex > _Header.NumTimes - 1 Then
                ' An index outside the series returns a fixed 1901 date instead of throwing.
                Return CDate("1/1/1901")
            Else
                Return GetDate(_Times(TimeIndex))
            End If
        End Get
        Set(ByVal value As Date)

            ' The array grows in steps of 500 slots, so an index may be at most 500 past the
            ' current upper bound. For example, a bound of 500 becomes 1000 when index 501 is set.
            If TimeIndex > UBound(_Times) Then
                ReDim Preserve _Times(UBound(_Times) + 500)
            End If
            ' Setting a time past the end extends NumTimes, which WriteHeader then uses for
            ' StartTime and EndTime.
            If TimeIndex + 1 > _Header.NumTimes Then _Header.NumTimes = TimeIndex + 1

            _Times(TimeIndex) = GetDouble(value)

        End Set
    End Property

    Public Property Times() As Date()
        Get
            If _Times Is Nothing Then
                ReadTimes()
            End If
            With _Header
                Dim ret(.NumTimes - 1) As Date
                For i As Integer = 0 To .NumTimes - 1
                    ret(i) = GetDate(_Times(i))
                Next
                Return ret
            End With
        End Get
        Set(ByVal value() As Date)
            With _Header
                ' Replaces the whole table and sets NumTimes to its length. Value offsets move
                ' with it.
                ReDim _Times(value.Length - 1)
                For i As Integer = 0 To value.Length - 1
                    _Times(i) = GetDouble(value(i))
                Next
                .NumTimes = value.Length
                ComputeLocs()
            End With
        End Set
    End Property
    ''' <summary>
    ''' Finds the nearest stored time and assumes the first NumTimes entries are sorted ascending.
    ''' </summary>
    Public Function TimeIndex(ByVal DateTime As Date) As Integer
        If _Times Is Nothing Then ReadTimes()

        Dim dbl As Double = GetDouble(DateTime)

        With _Header
            'Below is necessary as qbasic software often used the end (or hour late) times for parameters with daily time step.
            'following handles descripancies between input and output times in file
            If dbl < _Times(0) Then
                Return 0
            ElseIf dbl > _Times(.NumTimes - 1) Then
                Return .NumTimes - 1
            Else
                ' For times 0, 1 and 2 days and a query of 1.4, BinarySearch returns -3.
                Dim ind As Integer = Array.BinarySearch(_Times, 0, .NumTimes, dbl)

                If ind < 0 Then
                    ' Xor -1 is the bitwise complement, so -3 becomes insertion point 2, the first
                    ' larger entry.
                    ind = ind Xor -1
                End If
                If ind > _Header.NumTimes - 1 Then
                    Return _Header.NumTimes - 1
                End If
                If ind > 0 Then
                    ' The earlier neighbour wins only when it is strictly closer. In the example,
                    ' 0.4 < 0.6 gives index 1, and an exact tie keeps the later index.
                    If Math.Abs(_Times(ind - 1) - dbl) < Math.Abs(_Times(ind) - dbl) Then ind -= 1
                End If
                Return ind

            End If

        End With

    End Function

#End Region

#Region " Min/max data "

    Public Property VarMin(ByVal VarName As String) As Single
        Get
            ' Looked up by name. An unknown name yields index -1 and an IndexOutOfRangeException
            ' from the array access.
            Return VarMin(VarIndex(VarName))
        End Get
        Set(ByVal value As Single)
            VarMin(VarIndex(VarName)) = value
        End Set
    End Property

    Public Property VarMax(ByVal VarName As String) As Single
        Get
            Return VarMax(VarIndex(VarName))
        End Get
        Set(ByVal value As Single)
            VarMax(VarIndex(VarName)) = value
        End Set
    End Property

    Public Property VarSegMin(ByVal VarName As String, ByVal SegName As String) As Single
        Get
            Return VarSegMin(VarIndex(VarName), SegmentIndex(SegName))
        End Get
        Set(ByVal value As Single)
            VarSegMin(VarIndex(VarName), SegmentIndex(SegName)) = value
        End Set
    End Property

    Public Property VarSegMax(ByVal VarName As String, ByVal SegName As String) As Single
        Get
            Return VarSegMax(VarIndex(VarName), SegmentIndex(SegName))
        End Get
        Set(ByVal value As Single)
            VarSegMax(VarIndex(VarName), SegmentIndex(SegName)) = value
        End Set
    End Property


    'setter/getters for accessing max over entire time series and segments
    Public Property VarMax(ByVal VarIndex As Integer) As Single
        Get
            ' Direct array access with no bounds check. Values set here are written by Close, but
            ' in RAM mode Close first rebuilds them from _Conc.
            Return _MaxOverVars(VarIndex)
        End Get
        Set(ByVal Value As Single)
            _MaxOverVars(VarIndex) = Value
        End Set
    End Property
    'Min
    Public Property VarMin(ByVal VarIndex As Integer) As Single
        Get
            Return _MinOverVars(VarIndex)
        End Get
        Set(ByVal Value As Single)
            _MinOverVars(VarIndex) = Value
        End Set
    End Property
    'Max
    'setter/getters for accessing max over entire time series
    Public Property VarSegMax(ByVal VarIndex As Integer, ByVal SegIndex As Integer) As Single
        Get
            Return _MaxOverVarSegs(VarIndex, SegIndex)
        End Get
        Set(ByVal Value As Single)
            _MaxOverVarSegs(VarIndex, SegIndex) = Value
        End Set
    End Property
    'Min
    Public Property VarSegMin(ByVal VarIndex As Integer, ByVal SegIndex As Integer) As Single
        Get
            Return _MinOverVarSegs(VarIndex, SegIndex)
        End Get
        Set(ByVal Value As Single)
            _MinOverVarSegs(VarIndex, SegIndex) = Value
        End Set
    End Property

#End Region

#Region " InRam "
    Public Property InRam As Boolean
        Get
            Return _InRam
        End Get
        Set(ByVal value As Boolean)
            ' Only the flag changes. Already loaded values stay in _Conc until Reopen or Dispose.
            _InRam = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Drops the sub-second part and rounds half a second up. For example, 12:00:00.600 becomes
    ''' 12:00:01 and 12:00:00.499 becomes 12:00:00.
    ''' </summary>
    Private Function RoundDateTime(ByVal Original As Date) As Date
        If Original.Millisecond >= 500 Then Original = Original.AddSeconds(1)
        Return New Date(Original.Year, _
                        Original.Month, _
                        Original.Day, _
                        Original.Hour, _
                        Original.Minute, _
                        Original.Second)
    End Function

    Private _KeepFileOpen As Boolean = False

    ''' <summary>
    ''' When True, Reopen on an open file is a no-op instead of an error.
    ''' </summary>
    Public Property KeepFileOpen As Boolean
        Get
            Return _KeepFileOpen
        End Get
        Set(ByVal value As Boolean)
            _KeepFileOpen = value
            ' Clearing the flag closes the file at once. For a created file, that includes writing
            ' the header, times, statistics and names.
            If Not _KeepFileOpen Then Close()
        End Set
    End Property

    ''' <summary>
    ''' Tracks whether the streams are usable; Reopen, Close and the single-value getter consult it.
    ''' </summary>
    Private Property IsFileOpen As Boolean = False

#Region " Optimization "

    ''' <summary>
    ''' Read by the timer handler to report progress.
    ''' </summary>
    Private OptPercentComplete As Integer
    Private WithEvents OptTimer As Timer

    ''' <summary>
    ''' Appends a copy of the values after the segment names as one contiguous time series per
    ''' variable and segment, then sets the optimized flag in the header. It processes the value
    ''' block in pages of time steps so that each page fits in memory.
    ''' </summary>
    Public Sub Optimize()

        'The method below does optimization in place, with no safeguards against an interrupted process, and it
        'is a source of locking issues. Given that optimization is a one-time operation, may be prudent to write
        'to a temporary file and rename (you would need 3 times the storage capacity of the file temporarily).
        'An even safer option is to write to a separate folder (again, you would need 3 times the storage capacity
        'of the file temporarily, but you could still recover in some way in the event of a power outage, even if
        'the file was corrupted by missing data for the last incompleted segment that was being flushed.

        ' A file opened for reading has no writer, so its read-only stream is swapped for a
        ' read-write one.
        If _BW Is Nothing Then
            ' An opened file has only a reader, so it is reopened read-write before writing.
            _File.Close()
            _File = New FileStream(_FileName, FileMode.Open, FileAccess.ReadWrite, FileShare.Read, BufferSize_Large, FileOptions.RandomAccess)
            _BR = New BinaryReader(_File, System.Text.Encoding.ASCII)
            _BW = New BinaryWriter(_File, System.Text.Encoding.ASCII)
        End If

        Dim totalLength As Int64 = CLng(_Header.NumTimes) * _Header.NumSegments * _Header.NumVars * ConcSize
        ' Available memory is capped at 2e9 bytes to size the pages.
        Dim availMem As UInt64 = Math.Min(My.Computer.Info.AvailablePhysicalMemory, 2000000000.0)
        Debug.Print("avail mem (GB): " & availMem / 1000000000)
        availMem = Math.Min(availMem, 2000000000.0)
        ' For 1000 times, 50 segments and 10 variables, totalLength is 2,000,000. That gives 0.001
        ' + 1, converted to 1, then doubled to 2 pages.
        Dim numPages As Integer = (totalLength / availMem) + 1
        numPages *= 2
        Debug.Print("numpages: " & numPages)
        ' In that example, 1000/2 + 1 gives 501 times per page, and pageLength is 1,002,000 bytes.
        Dim pageTimes As Long = CInt((_Header.NumTimes / numPages) + 1)
        Dim pageLength As Long = pageTimes * _Header.NumSegments * _Header.NumVars * ConcSize

        Dim bigWatch As New Stopwatch()
        bigWatch.Start()
        Dim smallWatch As New Stopwatch()
        smallWatch.Start()
        Dim deep As New Stopwatch()
        deep.Start()

        ' One page is indexed (time, segment, variable), the same order as the bytes on disk.
        Dim pageConc(pageTimes - 1, _Header.NumSegments - 1, _Header.NumVars - 1) As Single
        Dim byte_array(pageConc.Length * ConcSize) As Byte
        Dim array(pageTimes - 1) As Single
        Dim writingIndex As Integer = 0
        Dim writingMax As Integer = numPages * _Header.NumVars

        OptTimer = New Timer()
        OptTimer.Interval = 100

        For page As Integer = 0 To numPages - 1
            ' With few times the doubled page count can pass the last time.
            If page * pageTimes >= _Header.NumTimes Then Exit For
            RaiseEvent Progress("Optimizing file...", (page * 100) / numPages)
            Application.DoEvents()

            Debug.Print("Starting page " & page)
            deep.Restart()
            Debug.Print("Seek/Read")
            ' Each page starts page × pageTimes time steps into the value block.
            _File.Seek(locConc + (page * (pageTimes * _Header.NumSegments * _Header.NumVars * ConcSize)), SeekOrigin.Begin)

            ' The last page can be shorter. In the example, page 1 reads 998,000 bytes, which is
            ' 499 time steps.
            Dim length As Long = Math.Min(pageLength, totalLength - (page * pageLength))
            Dim segTimes As Integer = Math.Min(pageTimes, _Header.NumTimes - (page * pageTimes))
            Dim byte_array2(segTimes * ConcSize - 1) As Byte
            _BR.Read(byte_array, 0, length)
            Buffer.BlockCopy(byte_array, 0, pageConc, 0, length)
            Debug.Print("Write")
            For var As Integer = 0 To _Header.NumVars - 1

                RaiseEvent Progress("Optimizing...", (writingIndex * 100) / writingMax)
                writingIndex += 1

                ' For each segment, this page's values are gathered and written at page ×
                ' pageTimes × 4 bytes into that variable and segment's series. Page 1 in the
                ' example starts 2004 bytes in.
                For seg As Integer = 0 To _Header.NumSegments - 1

                    For t As Integer = 0 To pageTimes - 1
                        array(t) = pageConc(t, seg, var)
                    Next t

                    ' Only segTimes values are copied; entries past that in array are not written.
                    Buffer.BlockCopy(array, 0, byte_array2, 0, byte_array2.Length)

                    'write data
                    _File.Seek(locOptimized(seg, var) + (page * pageTimes * ConcSize), SeekOrigin.Begin)
                    _BW.Write(byte_array2, 0, byte_array2.Length)
                Next

            Next
            Debug.Print("End page: " & deep.ElapsedMilliseconds / 1000)
            Application.DoEvents()
        Next
        OptTimer.Stop()

        RaiseEvent Progress("Optimizing...", 100)
        ' The flag is set only after every page is written. WriteHeader then rewrites the header
        ' and variable records at the start of the file.
        _Header.IsOptimized = True
        WriteHeader()

    End Sub
    ''' <summary>
    ''' Forwards the current OptPercentComplete as a Progress event.
    ''' </summary>
    Private Sub OptTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OptTimer.Tick
        Debug.Print("timer.tick=" & OptPercentComplete)
        RaiseEvent Progress("Optimizing...", OptPercentComplete)
        Application.DoEvents()
    End Sub

#End Region


    ''' <summary>
    ''' Returns every time step for one segment and variable. An optimized file needs one seek and
    ''' one read, while any other file needs one Conc get per step.
    ''' </summary>
    Public Function DataOverTime(ByVal SegIndex As Integer, ByVal VarIndex As Integer) As Single()
        Dim ret(_Header.NumTimes - 1) As Single

        If IsOptimized() Then

            Dim byte_array() As Byte = New Byte((ret.Length * ConcSize) - 1) {}

            'read optimized data stored in blocks along segments/variables
            _File.Seek(locOptimized(SegIndex, VarIndex), SeekOrigin.Begin)
            ' The series is contiguous at locOptimized, so NumTimes×4 bytes fill the result
            ' directly.
            _BR.Read(byte_array, 0, byte_array.Length)
            System.Buffer.BlockCopy(byte_array, 0, ret, 0, byte_array.Length)

        Else

            'will have to read values one at a time...oh well
            For i As Integer = 0 To _Header.NumTimes - 1
                ret(i) = Conc(VarIndex, SegIndex, i)
                ' Progress is raised once per time step. For 200 steps, step 50 reports 25.
                RaiseEvent Progress("Retrieving time series...", (i * 100) / _Header.NumTimes)
            Next

        End If

        Return ret

    End Function

    ''' <summary>
    ''' One row per segment with its current name, in index order.
    ''' </summary>
    Public Function GetSegmentTable() As DataTable

        Dim tbl As New DataTable
        tbl.Columns.Add("Name", GetType(String))

        For j As Integer = 0 To NumSegments - 1
            tbl.Rows.Add(New Object() {SegmentName(j)})
        Next

        Return tbl

    End Function

    ''' <summary>
    ''' One row per variable with its name and units, in index order.
    ''' </summary>
    Public Function GetVariableTable() As DataTable

        Dim tbl As New DataTable
        tbl.Columns.Add("Name", GetType(String))
        tbl.Columns.Add("Units", GetType(String))

        For j As Integer = 0 To NumVars - 1
            tbl.Rows.Add(New Object() {VarName(j), VarUnits(j)})
        Next

        Return tbl

    End Function

#Region " IDisposable Support "
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Dispose does not call Close. For a created file, the header, times, statistics and names
        ' reach disk only if Close ran first.
        If Not Me.disposedValue Then
            If disposing Then
                If _BR IsNot Nothing Then
                    _BR.Dispose()
                    _BR = Nothing
                End If
                If _BW IsNot Nothing Then
                    _BW.Dispose()
                    _BW = Nothing
                End If
                If _File IsNot Nothing Then
                    _File.Dispose()
                    _File = Nothing
                End If
                ' Resets the header to its default, zeroing every count.
                _Header = Nothing
                _VarNames = Nothing
                _VarUnits = Nothing
                _Conc = Nothing
                _Times = Nothing
                _MinOverVars = Nothing
                _MaxOverVars = Nothing
                _MinOverVarSegs = Nothing
                _MaxOverVarSegs = Nothing
                _SegmentNames = Nothing
            End If
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

#End Region


    ''' <summary>
    ''' In-memory form of the header. ReadHeader and WriteHeader move it field by field, and the
    ''' field sizes on disk add up to HeaderSize.
    ''' </summary>
    Private Structure structBMDHeader

        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=3)> <VBFixedString(3)> _
        Public Signature As String
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=1)> <VBFixedString(1)> _
        Public SourceType As String
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=1)> <VBFixedString(1)> _
        Public Producer As String
        Public Version As Single
        Public OldSeedTime As UInt32
        Public SeedSecond As Int32
        Public SeedJDay As Int32
        Public IsOptimized As Boolean
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=SpaceSize)> <VBFixedString(SpaceSize)> _
        Public Spaces As String

        Public NumSegments As Integer
        Public NumTimes As Integer
        Public NumVars As Integer
        Public StartTime As Double
        Public EndTime As Double

    End Structure

End Class
