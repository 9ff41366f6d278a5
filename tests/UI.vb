Imports System.IO
Imports System.Reflection
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs the program as a user does: its main window starts as My.Application starts it, and
''' every modal dialog that opens while a test runs is answered by Answer (file dialogs get a
''' file name typed in), so no test waits on a person.
''' </summary>
Friend Module UI

    ''' <summary>Fills in a dialog and returns how it is closed; Nothing leaves it open.</summary>
    Friend Answer As Func(Of Form, DialogResult?)
    ''' <summary>Whether a question (a message with OK and Cancel) is answered OK.</summary>
    Friend Confirm As Boolean
    ''' <summary>The text of every message box and error window that was answered.</summary>
    Friend ReadOnly Messages As New List(Of String)
    ''' <summary>The file names typed into file dialogs, in order; "N|name" also picks the
    ''' dialog's Nth (1-based) file type.</summary>
    Friend ReadOnly FileNames As New Queue(Of String)
    Private WithEvents Ticker As Timer

    Private Function Field(obj As Object, name As String) As Object
        Dim t As Type = obj.GetType
        Do
            Dim f As FieldInfo = t.GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance)
            If f IsNot Nothing Then Return f.GetValue(obj)
            t = t.BaseType
        Loop
    End Function

    Private Sub Ticker_Tick(sender As Object, e As EventArgs) Handles Ticker.Tick
        For Each frm As Form In Application.OpenForms.Cast(Of Form).ToList
            If Not frm.Visible OrElse frm.Tag = "answered" Then Continue For
            Select Case frm.GetType.Name
                Case "MessageBoxForm"
                    frm.Tag = "answered"
                    Messages.Add(CStr(Field(frm, "msgbox_text")))
                    frm.DialogResult = If(Messages.Last.Contains("?") AndAlso Not Confirm, DialogResult.Cancel, DialogResult.OK)
                Case "frmError"
                    frm.Tag = "answered"
                    Messages.Add("Error: " & frm.Controls.Find("txtErrorDescription", True)(0).Text)
                    frm.BeginInvoke(Sub() frm.Close())
                Case "DialogForm"
                    If FileNames.Count = 0 Then Continue For
                    frm.Tag = "answered"
                    Dim dlg As Object = Field(frm, "owner")
                    Dim name As String() = FileNames.Dequeue.Split("|"c)
                    If name.Length = 2 Then CType(Field(dlg, "fileTypeComboBox"), ComboBox).SelectedIndex = CInt(name(0)) - 1
                    CType(Field(dlg, "fileNameComboBox"), ComboBox).Text = name.Last
                    CType(Field(dlg, "openSaveButton"), Button).PerformClick()
                Case Else
                    If frm.Modal AndAlso Answer IsNot Nothing Then
                        Dim result As DialogResult? = Answer(frm)
                        If result.HasValue Then frm.Tag = "answered" : frm.DialogResult = result.Value
                    End If
            End Select
        Next
    End Sub

    ''' <summary>Starts the program's main window as My.Application does, with no batch to run.</summary>
    Friend Function Start() As frmFenreTia
        Messages.Clear() : FileNames.Clear() : Answer = Nothing : Confirm = False
        Ticker = New Timer With {.Interval = 100, .Enabled = True}
        Dim main As New frmFenreTia
        main.Show()
        Pump()
        Return main
    End Function

    ''' <summary>Lets the window process what is queued.</summary>
    Friend Sub Pump()
        For i As Integer = 1 To 5
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Next
    End Sub

    Friend Sub Finish(main As frmFenreTia)
        main.Close()
        Pump()
        Ticker.Enabled = False
    End Sub

    Friend Function TempName(ext As String) As String
        Return Path.Combine(Path.GetTempPath, "fenretia-test-" & Guid.NewGuid.ToString("N") & ext)
    End Function

    ''' <summary>The value the test files hold at time t, segment s and variable v.</summary>
    Friend Function Value(t As Integer, s As Integer, v As Integer) As Single
        Return CSng(t * 100 + s * 10 + v + 0.5)
    End Function

    Friend ReadOnly Seed As New Date(2020, 1, 1)
    ''' <summary>The segments and variables of the test files.</summary>
    Friend ReadOnly Segs As String() = {"SEG1", "SEG2", "SEG3"}
    Friend ReadOnly Vars As String() = {"DO", "TEMP"}

    ''' <summary>Writes a .bmd file with the program's own clsBMD: hourly times from Seed.</summary>
    Friend Function WriteBmd(segments() As String, variables() As String, times As Integer, Optional start As Date = Nothing) As String
        Dim file As String = TempName(".bmd")
        If start = Nothing Then start = Seed
        Dim bmd As New clsBMD(file, True, 1970, False, times, segments.Length, variables.Length)
        With bmd
            For s As Integer = 0 To segments.Length - 1 : .SegmentName(s) = segments(s) : Next
            For v As Integer = 0 To variables.Length - 1 : .VarName(v) = variables(v) : .VarUnits(v) = "mg/L" : Next
            For t As Integer = 0 To times - 1
                .Time(t) = start.AddHours(t)
                Dim grid(segments.Length - 1, variables.Length - 1) As Single
                For s As Integer = 0 To segments.Length - 1
                    For v As Integer = 0 To variables.Length - 1 : grid(s, v) = Value(t, s, v) : Next
                Next
                .Conc(t, False) = grid
            Next
            .Close()
        End With
        Return file
    End Function

    ''' <summary>Writes a .bmd2 file through the BMD2Net library, as another model would.</summary>
    Friend Function WriteBmd2(segments() As String, variables() As String, times As Integer, Optional optimization As BMD2Net.clsBMD2.enumOptimization = BMD2Net.clsBMD2.enumOptimization.OnRead) As String
        Dim file As String = TempName(".bmd2")
        Dim bmd2 As New BMD2Net.clsBMD2(file, segments.Length, variables.Length, times, Seed, optimization)
        With bmd2
            For s As Integer = 0 To segments.Length - 1
                .SegmentName(s) = segments(s)
                .SegmentMetaData(s, "RIVERMILE") = CStr(s * 1.5)
            Next
            For v As Integer = 0 To variables.Length - 1 : .VariableName(v) = variables(v) : .VariableUnits(v) = "mg/L" : Next
            .MetaData("MODEL") = "Test model"
            .BeginFrames()
            For t As Integer = 0 To times - 1
                Dim frame(variables.Length - 1, segments.Length - 1) As Single
                For s As Integer = 0 To segments.Length - 1
                    For v As Integer = 0 To variables.Length - 1 : frame(v, s) = Value(t, s, v) : Next
                Next
                .SetNextFrame(Seed.AddHours(t), frame)
            Next
            .EndFrames()
            .Close()
        End With
        Return file
    End Function

    ''' <summary>Writes a .hyd file in the layout the hydrolink stand-in reads.</summary>
    Friend Function WriteHyd(segments() As String, constTypes() As Integer, times As Integer) As String
        Dim file As String = TempName(".hyd")
        Dim sb As New Text.StringBuilder
        sb.AppendLine("HYDROLINK").AppendLine("2020 1 1 0 0 0")
        sb.AppendLine($"{segments.Length} {constTypes.Length} 2 {times} 2")
        sb.AppendLine("Linkage written by a test").AppendLine("Second description")
        For Each s As String In segments : sb.AppendLine(s) : Next
        sb.AppendLine(String.Join(" ", constTypes))
        sb.AppendLine("1 2 1").AppendLine("2 3 1")
        For t As Integer = 0 To times - 1
            Dim m As Date = Seed.AddHours(t)
            sb.AppendLine($"{m.Year} {m.Month} {m.Day} {m.Hour} {m.Minute} {m.Second}")
            For s As Integer = 0 To segments.Length - 1
                Dim time As Integer = t, seg As Integer = s
                sb.AppendLine(String.Join(" ", Enumerable.Range(0, constTypes.Length).Select(Function(v) Value(time, seg, v).ToString(Globalization.CultureInfo.InvariantCulture))))
            Next
        Next
        IO.File.WriteAllText(file, sb.ToString)
        Return file
    End Function

End Module
