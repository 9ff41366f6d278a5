Option Explicit On


Imports System.Drawing.Drawing2D
Imports System.Linq
Imports System.Reflection
Imports System.Threading
Imports System.Text
Imports System.Windows.Forms
Imports System.Windows.Forms.DataVisualization.Charting
Imports System.Security.Cryptography
Imports System.IO

Module modCommon
    ''' <summary>
    ''' Application-wide name constant. The settings routines in this module never read it; they
    ''' take their registry application name as the RegAppName parameter instead.
    ''' </summary>
    Friend Const REGAPP As String = "FenreTia"

    ''' <summary>
    ''' Module-level reference to the main form, shared by any code in the project. Nothing in this
    ''' module assigns it.
    ''' </summary>
    Friend FenreTiaForm As frmFenreTia
    ''' <summary>
    ''' Single HelpProvider shared module-wide. ResetHelpText reads and rewrites the help strings
    ''' stored on it.
    ''' </summary>
    Friend HelpProvider As New HelpProvider


    ''' <param name="g">Graphics object to write text on</param>
    ''' <param name="Text">Text to draw</param>
    ''' <param name="X">Left coordinate of where to draw text</param>
    ''' <param name="Y">Top coordinate of where to draw text</param>
    ''' <param name="AngleCCW">Text rotation (counter-clockwise increments from horizontal)</param>
    ''' <param name="HorizontalAlignment">Defaults to StringAlignment.Near (left-justified). Use StringAlignment.Center for center-justified;
    ''' StringAlignment.Far for right-justified. </param>
    ''' <param name="VerticalAlignment">Defaults to StringAlignment.Near (top-justified). Use StringAlignment.Center for middle-justified;
    ''' StringAlignment.Far for bottom-justified. </param>
    <DebuggerStepThrough()>
    Friend Sub DrawText(ByVal g As Drawing.Graphics, ByVal Text As String, ByVal X As Integer, ByVal Y As Integer,
                 Optional ByVal AngleCCW As Single = 0,
                 Optional ByVal HorizontalAlignment As StringAlignment = StringAlignment.Near,
                 Optional ByVal VerticalAlignment As StringAlignment = StringAlignment.Near,
                 Optional ByVal Font As Font = Nothing,
                 Optional ByVal Brush As Brush = Nothing)
        ' When the caller omits them, a new Font and SolidBrush are created on every call.
        If Font Is Nothing Then Font = New Font("Arial", 10)
        If Brush Is Nothing Then Brush = New SolidBrush(Color.Black)

        ' Saving the graphics state keeps the translate and rotate below from leaking into the
        ' caller's later drawing. Restore at the end puts the original transform back.
        Dim State As Drawing2D.GraphicsState = g.Save
        ' Appending the translation moves the origin to (X, Y). The text anchor and the rotation
        ' pivot are then the given point rather than the surface origin.
        g.TranslateTransform(X, Y, Drawing2D.MatrixOrder.Append)
        ' GDI+ rotates clockwise for positive angles, so the angle is negated to get
        ' counter-clockwise. For example, AngleCCW = 90 makes text read from bottom to top around
        ' the anchor.
        g.RotateTransform(-AngleCCW)

        ' Alignment places the text horizontally relative to the anchor and LineAlignment places
        ' it vertically. With Center for both, the middle of the text block sits exactly on (X,
        ' Y).
        Dim StrFmt As New StringFormat
        StrFmt.Alignment = HorizontalAlignment
        StrFmt.LineAlignment = VerticalAlignment

        ' Drawing at (0, 0) is correct because the transform has already moved the origin to the
        ' anchor point.
        g.DrawString(Text, Font, Brush, 0, 0, StrFmt)
        g.Restore(State)
    End Sub

    <DebuggerStepThrough()>
    Friend Sub DrawText(ByVal g As Drawing.Graphics, ByVal Text As String, ByVal Pt As Drawing.PointF,
                 Optional ByVal AngleCCW As Single = 0,
                 Optional ByVal HorizontalAlignment As StringAlignment = StringAlignment.Near,
                 Optional ByVal VerticalAlignment As StringAlignment = StringAlignment.Near,
                 Optional ByVal Font As Font = Nothing,
                 Optional ByVal Brush As Brush = Nothing)

        ' CInt rounds to the nearest integer with ties going to even. So 10.5 becomes 10 and 11.5
        ' becomes 12, which can shift text by one pixel compared with the float point.
        DrawText(g, Text, CInt(Pt.X), CInt(Pt.Y), AngleCCW, HorizontalAlignment,
                 VerticalAlignment, Font, Brush)
    End Sub

    ''' <summary>
    ''' Depth-first, pre-order walk. Each container is added before its children, and the same ByRef
    ''' list is filled across every level of recursion.
    ''' </summary>
    Private Sub GetControls(ByVal Container As Control, ByRef lstControls As List(Of Control))
        lstControls.Add(Container)
        If Container.HasChildren Then
            For Each ctl As Control In Container.Controls
                GetControls(ctl, lstControls)
            Next
        End If
    End Sub

    ''' <summary>
    ''' The result starts with the form itself, followed by every nested control in pre-order. For
    ''' example, a form holding a panel with one button gives [form, panel, button].
    ''' </summary>
    Function GetAllControls(ByVal ParentForm As Form) As List(Of Control)
        Dim lstControls As New List(Of Control)
        GetControls(ParentForm, lstControls)
        Return lstControls
    End Function

    ''' <summary>
    ''' Uses Visual Basic's late-bound equality on Object values, so matching follows runtime
    ''' type-conversion rules rather than reference identity. With no Items the answer is False.
    ''' </summary>
    Function ItemIn(ByVal Target As Object, ByVal ParamArray Items() As Object) As Boolean
        For Each item In Items
            If Target = item Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Compares against each open form's Name property, the design-time name, not its caption text.
    ''' </summary>
    Function FormIsLoaded(ByRef FormName As String) As Boolean
        Dim frm As Form
        For Each frm In Application.OpenForms
            If frm.Name = FormName Then
                Return True
            End If
        Next
        Return False
    End Function


    ''' <summary>
    ''' Shows the error dialog on its own thread while this thread keeps pumping messages. The
    ''' calling window therefore stays painted, and the sub returns only after the dialog has
    ''' closed.
    ''' </summary>
    Sub ErrorMsg(Optional ByVal ErrorText As String = "", Optional ByVal ex As Exception = Nothing)
        Beep()
        ' Turns off the application-wide wait cursor so the user can work the dialog normally.
        Application.UseWaitCursor = False
        Application.DoEvents()
        Dim ep As ParameterizedThreadStart = AddressOf LaunchErrorForm
        Dim t As New Thread(ep)
        ' WinForms windows must run on a single-threaded apartment thread, so the new thread is
        ' set to STA before it starts.
        t.SetApartmentState(ApartmentState.STA)
        ' ParameterizedThreadStart accepts only one argument, so the text and the exception are
        ' packed into one array. LaunchErrorForm unpacks them by position.
        t.Start(New Object() {ErrorText, ex})
        ' Polls twice a second until the dialog thread ends. Because DoEvents runs here, other UI
        ' events can fire and re-enter code while this call waits.
        While t.IsAlive
            Application.DoEvents()
            Thread.Sleep(500)
        End While
    End Sub

    ''' <summary>
    ''' Runs on the worker thread. ShowDialog runs its own message loop there until the form closes,
    ''' and the thread then finishes.
    ''' </summary>
    Private Sub LaunchErrorForm(ByVal Args() As Object)
        ' Index 0 must hold the message and index 1 the exception, which may be Nothing. This
        ' matches the order ErrorMsg packs them in.
        Dim ErrForm As New frmError(CStr(Args(0)), DirectCast(Args(1), Exception))
        ErrForm.BringToFront()
        ErrForm.ShowDialog()
        ErrForm = Nothing
    End Sub

    ''' <summary>
    ''' With no arguments the text skips String.Format, so literal braces survive unchanged. The
    ''' escape translation below runs after formatting, so it also affects text that came in through
    ''' the arguments.
    ''' </summary>
    Friend Function StringFormat(ByVal FormatString As String, ParamArray Arguments() As Object) As String
        If Arguments.Length = 0 Then
            StringFormat = FormatString
        Else
            StringFormat = String.Format(FormatString, Arguments)
        End If
        ' A doubled backslash becomes a forward slash before the other escapes are handled. For
        ' example, "a\\nb" ends up as "a/nb" rather than containing a newline.
        StringFormat = StringFormat.Replace("\\", "/")
        ' Literal \n becomes a newline, \t a tab, and \b a bullet character.
        StringFormat = StringFormat.Replace("\n", vbNewLine).Replace("\t", vbTab).Replace("\b", "•")
    End Function

    Friend Function StringSplit(ByVal StringToSplit As String,
                                ByVal SeparatorString As String,
                                Optional RemoveEmptyEntries As Boolean = False) As String()
        ' Every separator occurrence is swapped for a backtick and the string is then split on
        ' backticks, so a backtick already in the input splits too. Empty removal happens before
        ' trimming. So "a, ,b" with "," gives ["a","","b"] even when RemoveEmptyEntries is True.
        Dim s As String() = StringToSplit.Replace(SeparatorString, "`").Split(New Char() {"`"c}, IIf(RemoveEmptyEntries, StringSplitOptions.RemoveEmptyEntries, StringSplitOptions.None))
        For i As Integer = 0 To s.Length - 1
            s(i) = s(i).Trim
        Next
        Return s
    End Function

    ''' <summary>
    ''' Converts the list to an array and joins it through the array overload.
    ''' </summary>
    Friend Function ListToString(ByVal lst As List(Of String)) As String
        Return ListToString(lst.ToArray)
    End Function

    ''' <summary>
    ''' Joins by prefixing each item with a semicolon and then dropping the first one. An empty
    ''' array gives "". An item that itself contains a semicolon will split into two items when read
    ''' back by StringToList.
    ''' </summary>
    Friend Function ListToString(ByVal lst() As String) As String
        Dim sb As New StringBuilder
        For Each s As String In lst
            sb.Append(";")
            sb.Append(s)
        Next
        If sb.Length > 0 Then sb.Remove(0, 1)
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Null or "" returns an empty list. A list holding a single empty string serialises to "" and
    ''' therefore comes back empty.
    ''' </summary>
    Friend Function StringToList(ByVal s As String) As List(Of String)
        Dim lst As New List(Of String)
        If Not String.IsNullOrEmpty(s) Then
            lst.AddRange(s.Split(";"c))
        End If
        Return lst
    End Function


    Friend Function WarningMsg(ByVal MessageText As String, ByVal ParamArray Arguments() As Object) As DialogResult
        ' The button set is chosen from the raw message: OK/Cancel if it contains "?", otherwise
        ' OK only. The text also passes through StringFormat, so \n escapes become line breaks.
        Return MessageBox.Show(StringFormat(MessageText, Arguments), "Warning",
                   CType(IIf(MessageText.Contains("?"),
                             MessageBoxButtons.OKCancel, MessageBoxButtons.OK), MessageBoxButtons),
                   MessageBoxIcon.Exclamation)
    End Function

    ''' <summary>
    ''' Display warning messagebox with Yes/No/Cancel buttons
    ''' </summary>
    Friend Function WarningMsgYesNoCancel(ByVal MessageText As String,
                                          ByVal ParamArray Arguments() As Object) As DialogResult
        ' Goes through StringFormat, so callers can use \n and \t escapes and {0} placeholders in
        ' the message.
        Return MessageBox.Show(StringFormat(MessageText, Arguments), "Warning",
                                      MessageBoxButtons.YesNoCancel, MessageBoxIcon.Exclamation)
    End Function

    Friend Function SaveChangesWarning(ByVal FileName As String) As DialogResult
        ' Backslashes in the file name are doubled so that StringFormat's "\\" rule turns them
        ' into slashes. Without this, "C:\new" would get a line break at "\n"; with it, the path
        ' shows as "C:/new". An empty name is shown as "Untitled".
        Return MessageBox.Show(
            StringFormat("The information in the {0} file has changed.\n\nDo you want to save the changes?",
                         IIf(FileName = "", "Untitled", FileName.Replace("\", "\\"))), "WRDB",
                               MessageBoxButtons.YesNoCancel, MessageBoxIcon.Exclamation,
                               MessageBoxDefaultButton.Button1)
    End Function


    Function Proper(ByVal s As String) As String
        ' The text is lower-cased first because ToTitleCase leaves all-caps words alone. "HELLO
        ' world" becomes "Hello World".
        Return Threading.Thread.CurrentThread.CurrentCulture.TextInfo.ToTitleCase(s.ToLower)
    End Function

    Function TestNull(ByVal Value As Object, ByVal DefaultValue As Object) As Object
        ' DBNull, Nothing and the empty string all count as missing. A whitespace-only string or a
        ' zero is returned as it is.
        If IsDBNull(Value) OrElse IsNothing(Value) OrElse
               (TypeOf Value Is String AndAlso Value = "") Then Return DefaultValue
        Return Value
    End Function

    Function CreateTempFile(ByVal Prefix As String, ByVal Extension As String) As String
        ' Accepts the extension either with or without its leading dot, so "csv" and ".csv" behave
        ' the same.
        If Not Extension.StartsWith(".") Then Extension = "." & Extension
        ' Temp files go into a dedicated subfolder of the system temp path, which is created on
        ' first use.
        Dim DestPath As String = Path.GetTempPath & "FenreTia\"

        If Not My.Computer.FileSystem.DirectoryExists(DestPath) Then
            My.Computer.FileSystem.CreateDirectory(DestPath)
        End If

        ' The name is the prefix followed by a random file name, with the random extension
        ' replaced by the requested one. For example, prefix "rpt" and extension "csv" give
        ' something like "rptk3v9q2xz1.csv". Only the path is returned; no file is created.
        Return DestPath & Path.ChangeExtension(Prefix & Path.GetRandomFileName(), Extension)
    End Function

    Function CreateTempFile(ByVal FileName As String) As String
        Dim DestPath As String = Path.GetTempPath & "FenreTia\"

        If Not My.Computer.FileSystem.DirectoryExists(DestPath) Then
            My.Computer.FileSystem.CreateDirectory(DestPath)
        End If

        ' The caller's name is used exactly as given. Whether a file already exists at that path
        ' is not checked.
        Return DestPath & FileName
    End Function

    Function RemoveBrackets(ByVal s As String) As String
        ' Removes every square bracket anywhere in the string, not only a surrounding pair.
        Return s.Replace("[", "").Replace("]", "")
    End Function

    ''' <summary>
    ''' Recurses through all descendants of Ctl, but not Ctl itself, turning literal \n and \t in
    ''' help strings into a carriage return and a tab. Running it twice changes nothing more,
    ''' because no literal escapes remain after the first pass.
    ''' </summary>
    Sub FixHelpText(ByRef Ctl As Control, ByRef Hp As HelpProvider)
        Dim HelpText As String
        For Each Child As Control In Ctl.Controls
            HelpText = Hp.GetHelpString(Child)
            If Not String.IsNullOrEmpty(HelpText) Then
                Hp.SetHelpString(Child, HelpText.Replace("\n", vbCr).Replace("\t", vbTab))
            End If
            FixHelpText(Child, Hp)
        Next

    End Sub

    ''' <summary>
    ''' Searches only the form's direct children and stops at the first StatusStrip found. Within
    ''' that strip, the last non-link label and the last progress bar seen are the ones returned.
    ''' Both outputs are reset to Nothing first, so a missing item reads as Nothing.
    ''' </summary>
    Private Sub FindStatusBar(ByRef frm As Form,
                              ByRef tssl As ToolStripStatusLabel,
                              ByRef tspb As ToolStripProgressBar)
        tssl = Nothing
        tspb = Nothing
        For Each Ctl As Control In frm.Controls
            If TypeOf Ctl Is StatusStrip Then
                With CType(Ctl, StatusStrip)
                    For Each tsi As ToolStripItem In .Items
                        ' Link-style labels are skipped so that clickable links are never
                        ' overwritten with progress text.
                        If TypeOf tsi Is ToolStripStatusLabel AndAlso Not DirectCast(tsi, ToolStripStatusLabel).IsLink Then
                            tssl = DirectCast(tsi, ToolStripStatusLabel)
                        ElseIf TypeOf tsi Is ToolStripProgressBar Then
                            tspb = DirectCast(tsi, ToolStripProgressBar)
                        End If
                    Next
                End With
                Exit Sub
            End If
        Next
    End Sub


    ''' <summary>
    ''' Ends a progress run by hiding the bar, clearing the label and restoring both cursors. Unlike
    ''' the other overloads, it has no Nothing check on Frm.
    ''' </summary>
    Sub WriteProgress(ByVal Frm As Object)
        Dim tssl As ToolStripStatusLabel = Nothing
        Dim tspb As ToolStripProgressBar = Nothing
        FindStatusBar(DirectCast(Frm, Form), tssl, tspb)

        If tspb IsNot Nothing Then tspb.Visible = False
        If tssl IsNot Nothing Then
            tssl.Text = ""
            ' Refreshing the owning strip forces an immediate repaint. Long work running on the UI
            ' thread would otherwise keep the new text from appearing.
            tssl.Owner.Refresh()
        End If

        Windows.Forms.Application.UseWaitCursor = False
        DirectCast(Frm, Form).Cursor = Cursors.Default
        Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Text-only progress: the bar is hidden and the wait cursor is shown. Args go through
    ''' String.Format rather than this module's StringFormat, so \n escapes are not translated here.
    ''' </summary>
    Sub WriteProgress(ByVal Frm As Object, ByVal FormatString As String, ByVal ParamArray Args() As Object)
        Dim tssl As ToolStripStatusLabel = Nothing
        Dim tspb As ToolStripProgressBar = Nothing

        If Frm Is Nothing Then Return
        FindStatusBar(DirectCast(Frm, Form), tssl, tspb)

        If tspb IsNot Nothing Then tspb.Visible = False
        If tssl IsNot Nothing Then
            tssl.Text = String.Format(FormatString, Args)
            tssl.Owner.Refresh()
        End If

        Windows.Forms.Application.UseWaitCursor = True
        DirectCast(Frm, Form).Cursor = Cursors.WaitCursor
        Windows.Forms.Application.DoEvents()
    End Sub

    Sub WriteProgress(ByVal Frm As Object,
                      ByVal Value As Integer, ByVal MaxValue As Integer,
                      ByVal FormatString As String, ByVal ParamArray Args() As Object)
        ' The Static tc is shared by every call for every form and is initialised at the first
        ' call. That very first call therefore always finds less than 100 ms elapsed and returns
        ' without updating.
        Static tc As Integer = My.Computer.Clock.TickCount
        If Frm Is Nothing Then Return
        ' Throttles updates to at most one every 100 ms. Calls that arrive inside that window are
        ' dropped entirely rather than queued.
        If My.Computer.Clock.TickCount - tc < 100 Then Return
        Dim tssl As ToolStripStatusLabel = Nothing
        Dim tspb As ToolStripProgressBar = Nothing

        FindStatusBar(DirectCast(Frm, Form), tssl, tspb)

        If tspb IsNot Nothing Then
            With tspb
                ' A Value of -1 switches the bar to marquee style, for work whose total is
                ' unknown.
                If Value = -1 Then
                    .Style = ProgressBarStyle.Marquee
                Else
                    .Style = ProgressBarStyle.Blocks
                    ' Maximum is raised to Value whenever Value exceeds MaxValue, keeping the
                    ' Value assignment in range. For example, Value 120 with MaxValue 100 sets
                    ' Maximum to 120 and shows a full bar.
                    .Maximum = Math.Max(Value, MaxValue)
                    .Value = Value
                End If
                .Visible = True
            End With
        End If

        If tssl IsNot Nothing Then
            tssl.Text = String.Format(FormatString, Args)
            tssl.Owner.Refresh()
        End If

        DirectCast(Frm, Form).Cursor = Cursors.WaitCursor
        Windows.Forms.Application.DoEvents()
        ' The timestamp is taken after the repaint, so the 100 ms gap is measured from the end of
        ' the last update.
        tc = My.Computer.Clock.TickCount
    End Sub

    <DebuggerStepThrough()>
    Friend Sub GetWindowPos(ByVal RegAppName As String, ByVal FormName As String,
                            ByRef x As Integer, ByRef y As Integer,
                            ByRef w As Integer, ByRef h As Integer,
                            ByRef WindowState As FormWindowState)
        ' Reads a saved window size, position and maximized flag from Visual Basic's registry
        ' settings under RegAppName and FormName. The incoming ByRef values act as defaults, and
        ' the result is clamped to fit the screens.
        Dim i As Short

        Dim ScreenWidth As Short
        Dim ScreenHeight As Short

        Dim ScreenArray() As Screen = System.Windows.Forms.Screen.AllScreens
        Dim MaxScreenNum As Short = CShort(ScreenArray.GetUpperBound(0))

        ' Takes the rightmost right edge and the lowest bottom edge across all monitors' working
        ' areas, and uses those as the limits.
        For i = 0 To MaxScreenNum
            Dim screenRect As Rectangle = ScreenArray(i).WorkingArea
            ScreenWidth = Math.Max(ScreenWidth, screenRect.Right)
            ScreenHeight = Math.Max(ScreenHeight, screenRect.Bottom)
        Next

        ' An empty form name is stored under a fixed section name. SaveWindowPos uses the same
        ' substitution, so the two always match.
        If FormName = "" Then FormName = "PrintPreview"
        w = CInt(GetSetting(RegAppName, FormName, "W", CStr(w)))
        h = CInt(GetSetting(RegAppName, FormName, "H", CStr(h)))
        x = CInt(GetSetting(RegAppName, FormName, "X", CStr(x)))
        y = CInt(GetSetting(RegAppName, FormName, "Y", CStr(y)))

        ' The window is first pulled left so its right edge fits, then clamped at zero. For
        ' example, with width 1920, w = 800 and x = 1500, x becomes 1120. A window wider than the
        ' screen ends up at x = 0.
        If x + w > ScreenWidth Then x = ScreenWidth - w
        x = Math.Max(0, x)

        If y + h > ScreenHeight Then y = ScreenHeight - h
        y = Math.Max(0, y)

        ' This can only set Maximized. A stored 0 leaves the caller's WindowState untouched.
        If CInt(GetSetting(RegAppName, FormName, "Maximized", CStr(0))) = 1 Then
            WindowState = FormWindowState.Maximized
        End If
        ' If another form with the same name is already open, the new one cascades from it, offset
        ' by one caption height. The search runs from the newest form backwards.
        For j As Integer = Application.OpenForms.Count - 2 To 0 Step -1 'Skip the main form (frmFenreTia)
            Dim FrmTemp As Form = Application.OpenForms(j)
            If FrmTemp.Name = FormName Then
                x = FrmTemp.Left + SystemInformation.CaptionHeight
                y = FrmTemp.Top + SystemInformation.CaptionHeight
                Exit For
            End If
        Next j
    End Sub

    <DebuggerStepThrough()>
    Sub GetWindowPos(ByVal RegAppName As String, ByRef f As Form)
        With f
            .Visible = False
            Dim State As FormWindowState
            If .IsMdiChild Then
                ' For MDI children, literal zeros are passed for x and y, so any position change
                ' is thrown away. Width and Height are properties, and Visual Basic writes them
                ' back after the ByRef call, so only the size is restored.
                GetWindowPos(RegAppName, .Name, 0, 0, .Width, .Height, State)
            Else
                If f.FormBorderStyle = FormBorderStyle.Sizable Or
                    f.FormBorderStyle = FormBorderStyle.SizableToolWindow Then
                    ' Passing properties ByRef makes Visual Basic copy the adjusted values back
                    ' into Left, Top, Width and Height after the call returns.
                    GetWindowPos(RegAppName, .Name, .Left, .Top, .Width, .Height, State)
                    .WindowState = State
                Else
                    ' Fixed-border forms pass zero width and height, so only their position is
                    ' restored. The clamping then keeps only the top-left corner on screen.
                    GetWindowPos(RegAppName, .Name, .Left, .Top, 0, 0, State)
                End If
            End If

            .Visible = True
        End With
    End Sub

    <DebuggerStepThrough()>
    Friend Sub SaveWindowPos(ByVal RegAppName As String, ByVal FormName As String,
                             ByVal x As Integer, ByVal y As Integer, ByVal w As Integer, ByVal h As Integer,
                             ByRef WindowState As FormWindowState)
        ' Writes the five values that GetWindowPos reads back. The maximized flag is stored as 1
        ' or 0.
        If FormName = "" Then FormName = "PrintPreview"
        SaveSetting(RegAppName, FormName, "W", CStr(w))
        SaveSetting(RegAppName, FormName, "H", CStr(h))
        SaveSetting(RegAppName, FormName, "X", CStr(x))
        SaveSetting(RegAppName, FormName, "Y", CStr(y))
        SaveSetting(RegAppName, FormName, "Maximized", CStr(IIf(WindowState = FormWindowState.Maximized, 1, 0)))
    End Sub

    <DebuggerStepThrough()>
    Sub SaveWindowPos(ByVal RegAppName As String, ByRef f As Form)
        With f
            ' The form is briefly switched to Normal so that Left, Top, Width and Height report
            ' the restored bounds rather than the maximized ones. The real state is saved as the
            ' flag and then reapplied. SuspendLayout limits relayout during the switch.
            .SuspendLayout()
            Dim State As FormWindowState = .WindowState
            .WindowState = FormWindowState.Normal
            SaveWindowPos(RegAppName, .Name, .Left, .Top, .Width, .Height, State)
            .WindowState = State
            .ResumeLayout()
        End With
    End Sub

    Sub GetControlValue(ByVal RegAppName As String, ByRef Cntl As Control, ByVal DefaultValue As String)
        ' The setting is keyed by the parent form's name and the control's name, and its meaning
        ' depends on the control type.
        Dim CntlVal As String = GetSetting(RegAppName, Cntl.FindForm.Name, Cntl.Name, DefaultValue)
        If TypeOf Cntl Is TextBox Then
            CType(Cntl, TextBox).Text = CntlVal
        ElseIf TypeOf Cntl Is CheckBox Then
            If CntlVal = "" Then CntlVal = CStr(False)
            CType(Cntl, CheckBox).Checked = CBool(CntlVal)
        ElseIf TypeOf Cntl Is RadioButton Then
            If CntlVal = "" Then CntlVal = CStr(False)
            ' A radio button is only ever set to checked. A saved False, or no saved value, leaves
            ' it as it is.
            If CBool(CntlVal) Then CType(Cntl, RadioButton).Checked = True
        ElseIf TypeOf Cntl Is ComboBox Then
            ' Combo items are stored separately under the control's name plus "_Items". They are
            ' loaded only into an empty list, so items added at design time are not duplicated.
            ' Val reads a leading number, and any unreadable text becomes 0.
            Dim Items As String = GetSetting(RegAppName, Cntl.FindForm.Name, Cntl.Name & "_Items", "")
            If CntlVal = "" Then CntlVal = "0"
            Dim n As Integer = CInt(Val(CntlVal))
            With CType(Cntl, ComboBox)
                If .Items.Count = 0 AndAlso Items <> "" Then
                    For Each Item As String In Items.Split(";"c)
                        .Items.Add(Item)
                    Next Item
                End If
                ' An index past the end, or a saved -1, leaves nothing selected. For example, n =
                ' 5 with three items gives SelectedIndex = -1.
                If n > .Items.Count - 1 Then
                    .SelectedIndex = -1
                Else
                    .SelectedIndex = n
                End If
            End With
        ElseIf TypeOf Cntl Is ListBox Then
            ' Same logic as the ComboBox branch: items come from the "_Items" setting only when
            ' the list starts empty.
            Dim Items As String = GetSetting(RegAppName, Cntl.FindForm.Name, Cntl.Name & "_Items", "")
            If CntlVal = "" Then CntlVal = "0"
            Dim n As Integer = CInt(Val(CntlVal))
            With CType(Cntl, ListBox)
                If .Items.Count = 0 AndAlso Items <> "" Then
                    For Each Item As String In Items.Split(";"c)
                        .Items.Add(Item)
                    Next Item
                End If
                If n > .Items.Count - 1 Then
                    .SelectedIndex = -1
                Else
                    .SelectedIndex = n
                End If
            End With
        End If
    End Sub

    Sub GetControlValues(ByVal RegAppName As String, ByRef Container As Control)

        ' Every TabIndex in use is visited, however high and with whatever gaps.
        For i As Integer = 0 To Container.Controls.Cast(Of Control).Select(Function(c) c.TabIndex).DefaultIfEmpty(-1).Max

            ' Visits the direct children in ascending TabIndex order and recurses into each one
            ' before moving to the next index. Controls sharing a TabIndex are visited in
            ' collection order. Every control is scanned once per index value.
            For Each Cntl As Control In Container.Controls
                If Cntl.TabIndex = i Then
                    ' With an empty default and no saved value, a text box is cleared, a check box
                    ' is unchecked, and a list selects its first item if it has any.
                    GetControlValue(RegAppName, Cntl, "")
                    GetControlValues(RegAppName, Cntl)
                End If
            Next Cntl
        Next i
    End Sub

    ''' <summary>
    ''' Mirrors GetControlValue. Control types not handled here return without writing anything.
    ''' </summary>
    Sub SaveControlValue(ByVal RegAppName As String, ByRef Cntl As Control)
        Dim CntlVal As String, Items As String
        If TypeOf Cntl Is TextBox Then
            CntlVal = CType(Cntl, TextBox).Text
        ElseIf TypeOf Cntl Is CheckBox Then
            CntlVal = CType(Cntl, CheckBox).Checked.ToString
        ElseIf TypeOf Cntl Is RadioButton Then
            CntlVal = CType(Cntl, RadioButton).Checked.ToString
        ElseIf TypeOf Cntl Is ComboBox Then
            With CType(Cntl, ComboBox)
                ' A SelectedIndex of -1 is saved when nothing is selected, and it restores as no
                ' selection.
                CntlVal = .SelectedIndex.ToString
                Items = ""
                For Each Item As String In .Items
                    ' Items are joined with semicolons to match the split in GetControlValue. An
                    ' item containing a semicolon will come back as two items.
                    Items &= IIf(Items = "", "", ";") & Item
                Next Item
                SaveSetting(RegAppName, Cntl.FindForm.Name, Cntl.Name & "_Items", Items)
            End With
        ElseIf TypeOf Cntl Is ListBox Then
            CntlVal = CType(Cntl, ListBox).SelectedIndex.ToString
        Else
            Exit Sub
        End If
        SaveSetting(RegAppName, Cntl.FindForm.Name, Cntl.Name, CntlVal)
    End Sub

    Sub SaveControlValues(ByVal RegAppName As String, ByRef Container As Control)

        ' Every TabIndex in use is visited, however high and with whatever gaps.
        For i As Integer = 0 To Container.Controls.Cast(Of Control).Select(Function(c) c.TabIndex).DefaultIfEmpty(-1).Max

            ' Uses the same TabIndex-ordered, recursive walk as GetControlValues, so saving and
            ' loading visit controls in the same order.
            For Each Cntl As Control In Container.Controls
                If Cntl.TabIndex = i Then
                    SaveControlValue(RegAppName, Cntl)
                    SaveControlValues(RegAppName, Cntl)
                End If
            Next Cntl
        Next i

    End Sub


    Friend Function MyCDate(ByVal DateString As String) As Date
        ' Parses with the invariant culture, so stored date text reads the same on every locale,
        ' in month-first order.
        Return Date.Parse(DateString, Globalization.CultureInfo.InvariantCulture)
    End Function

    Friend Function MyDateTimeFormat() As String
        ' Appends a 24-hour time to whatever date pattern MyDateFormat picks.
        Return MyDateFormat() & " HH:mm"
    End Function

    Friend Function MyDateFormat() As String
        Dim dtfi As Globalization.DateTimeFormatInfo = Threading.Thread.CurrentThread.CurrentCulture.DateTimeFormat
        ' For en-US, forces two-digit month and day with a four-digit year. Every other culture
        ' uses its own short date pattern.
        Return CStr(IIf(Threading.Thread.CurrentThread.CurrentCulture.Name = "en-US", "MM/dd/yyyy", dtfi.ShortDatePattern))
    End Function
    Friend Function MyMonthDayFormat() As String
        Dim dtfi As Globalization.DateTimeFormatInfo = Threading.Thread.CurrentThread.CurrentCulture.DateTimeFormat
        ' Same rule for month-and-day text: a fixed pattern for en-US and the culture's own
        ' pattern otherwise.
        Return CStr(IIf(Threading.Thread.CurrentThread.CurrentCulture.Name = "en-US", "MM/dd", dtfi.MonthDayPattern))
    End Function


    Friend Function GetRelativePath(ByVal mainDirPath As String, ByVal absoluteFilePath As String) As String
        ' Both paths are trimmed of edge separators and split into parts. The parts are then
        ' compared case-insensitively from the start to count the shared leading folders.
        Dim firstPathParts As String() = mainDirPath.Trim(System.IO.Path.DirectorySeparatorChar).Split(System.IO.Path.DirectorySeparatorChar)
        Dim secondPathParts As String() = absoluteFilePath.Trim(System.IO.Path.DirectorySeparatorChar).Split(System.IO.Path.DirectorySeparatorChar)

        Dim lastCommonRootIndex As Integer = 0

        For index As Integer = 0 To Math.Min(firstPathParts.Length, secondPathParts.Length) - 1
            If Not firstPathParts(index).ToLower.Equals(secondPathParts(index).ToLower) Then
                Exit For
            End If
            lastCommonRootIndex += 1
        Next
        ' Nothing compared with an Integer means zero. With no shared first part, such as paths on
        ' different drives, the absolute path is returned unchanged.
        If lastCommonRootIndex = Nothing Then
            Return absoluteFilePath
        End If

        Dim relativePath As String = String.Empty
        ' Adds one ".." for each main-directory part after the shared prefix. For example, main
        ' C:\a\b with file C:\a\c\d.txt shares two parts and gives "..", and the result becomes
        ' "..\c\d.txt".
        For index As Integer = lastCommonRootIndex To firstPathParts.Length - 1
            If index > lastCommonRootIndex Then
                relativePath &= System.IO.Path.DirectorySeparatorChar
            End If
            relativePath &= ".."
        Next index
        ' Zero length means the file sits under the main directory itself. For C:\a with
        ' C:\a\f.txt the result is ".\f.txt".
        If relativePath.Length = Nothing Then
            relativePath = "."
        End If

        For index As Integer = lastCommonRootIndex To secondPathParts.Length - 1
            relativePath &= System.IO.Path.DirectorySeparatorChar
            relativePath &= secondPathParts(index)
        Next
        Return relativePath
    End Function

    Friend Function EncryptText(ByVal strText As String) As String
        ' Encrypts with a fixed key and returns Base64 text. DecryptText with the same key
        ' reverses it, and empty text stays empty in both directions.
        Return Encrypt(strText, "<ENCRYPTION_KEY>")
    End Function

    <DebuggerStepThrough()>
    Friend Function DecryptText(ByVal strText As String) As String
        Return Decrypt(strText, "<ENCRYPTION_KEY>")
    End Function

    Private Function Encrypt(ByVal strText As String, ByVal strEncrKey As String) As String
        If strText = "" Then Return ""

        Dim byKey() As Byte = {}

        ' The same initialisation vector must also be used in Decrypt, or the round trip fails.
        Dim IV() As Byte = {&H12, &H34, &H56, &H78, &H90, &HAB, &HCD, &HEF}

        ' DES needs an 8-byte key, so only the first eight characters are used. They must encode
        ' to exactly eight UTF-8 bytes, which holds for ASCII text.
        byKey = Encoding.UTF8.GetBytes(Left(strEncrKey, 8))

        Dim des As New DESCryptoServiceProvider

        Dim inputByteArray() As Byte = Encoding.UTF8.GetBytes(strText)

        Dim ms As New MemoryStream

        Dim cs As New CryptoStream(ms, des.CreateEncryptor(byKey, IV), CryptoStreamMode.Write)

        cs.Write(inputByteArray, 0, inputByteArray.Length)

        ' FlushFinalBlock writes the padded last block; without it, the stream would be missing
        ' its final bytes. With the default padding, 5 input bytes become 8 cipher bytes, or 12
        ' Base64 characters.
        cs.FlushFinalBlock()

        Return Convert.ToBase64String(ms.ToArray())

    End Function

    ''' <summary>
    ''' This function decrypts text encrypted with a DES CryptoStream
    ''' </summary>
    <DebuggerStepThrough()>
    Private Function Decrypt(ByVal strText As String, ByVal sDecrKey As String) As String
        If strText = "" Then Return ""

        Dim byKey() As Byte = {}

        Dim IV() As Byte = {&H12, &H34, &H56, &H78, &H90, &HAB, &HCD, &HEF}

        Dim inputByteArray(strText.Length) As Byte

        Try

            byKey = Encoding.UTF8.GetBytes(Left(sDecrKey, 8))

            Dim des As New DESCryptoServiceProvider

            ' Invalid Base64 throws here and lands in the Catch as well. The array allocated above
            ' is replaced by the decoded bytes.
            inputByteArray = Convert.FromBase64String(strText)

            Dim ms As New MemoryStream

            Dim cs As New CryptoStream(ms, des.CreateDecryptor(byKey, IV), CryptoStreamMode.Write)

            cs.Write(inputByteArray, 0, inputByteArray.Length)

            cs.FlushFinalBlock()

            Dim enc As Encoding = Encoding.UTF8

            Return enc.GetString(ms.ToArray())

        Catch ex As Exception

            ' Every failure is rethrown as the same message, and the original exception is not
            ' attached as InnerException.
            Throw New ApplicationException("Unable to decrypt text; please respecify.")

            ' Replace exception type with something more friendly...

            ' This could occur if wrong encryption key is used to attempt to decrypt the string.

            ' Rethrow, since this exception should be properly handled by the caller.

        End Try

    End Function

    ''' <summary>
    ''' Works like FixHelpText but on the module's shared HelpProvider, and converts only \n; tab
    ''' escapes are left as they are.
    ''' </summary>
    Friend Sub ResetHelpText(ByVal ctl As Control)
        Dim holdText As String
        For Each c As Control In ctl.Controls
            holdText = HelpProvider.GetHelpString(c)
            If Not String.IsNullOrEmpty(holdText) Then
                HelpProvider.SetHelpString(c, holdText.Replace("\n", vbCr))
            End If
            ResetHelpText(c)
        Next
    End Sub


    ''' <summary>
    ''' Checks each character against the platform's invalid file-name characters, so path
    ''' separators also fail. An empty name returns True.
    ''' </summary>
    Friend Function IsFileNameValid(ByVal FileName As String) As Boolean
        For Each c As Char In FileName
            If Path.GetInvalidFileNameChars.Contains(c) Then Return False
        Next c
        Return True
    End Function

    Sub FadeIn(ByVal form As Form, ByVal seconds As Double)
        ' Starts fully transparent. Each timer tick adds 1/(seconds×100) to the opacity, and the
        ' tick period is seconds×10 ms. With seconds = 1, that is 100 steps of 0.01 every 10 ms.
        form.Opacity = 0
        Dim interval As Double = 1 / (seconds * 100)
        Dim timer As New Timers.Timer
        timer.Interval = CInt(seconds * 10)
        AddHandler timer.Elapsed,
            Sub(s, e)
                If form Is Nothing Then
                    timer.Dispose()
                    Exit Sub
                End If
                ' Timers.Timer raises Elapsed on a thread-pool thread, so opacity changes are
                ' marshalled to the form's UI thread with Invoke when needed.
                If form.InvokeRequired Then
                    form.Invoke(
                        Sub()
                            form.Opacity += interval
                            ' Disposing the timer stops further ticks once the form is fully
                            ' opaque.
                            If form.Opacity >= 1 Then timer.Dispose()
                        End Sub)
                Else
                    form.Opacity += interval
                    If form.Opacity >= 1 Then timer.Dispose()
                End If
            End Sub
        timer.Start()
    End Sub
    Sub FadeOut(ByVal form As Form, ByVal seconds As Double)
        ' Fades from the current opacity rather than resetting it first, with a fixed 10 ms tick.
        ' For example, seconds = 0.5 gives a step of 0.02 and about 50 ticks.
        Dim interval As Double = 1 / (seconds * 100)
        Dim timer As New Timers.Timer
        timer.Interval = 10
        AddHandler timer.Elapsed,
            Sub(s, e)
                ' Ticks that arrive after the form has been disposed do nothing.
                If form.IsDisposed Then Exit Sub
                If form.InvokeRequired Then
                    form.Invoke(
                        Sub()
                            form.Opacity -= interval
                            If form.Opacity <= 0 Then
                                timer.Dispose()
                                ' The form is closed on its UI thread as soon as it reaches zero
                                ' opacity.
                                form.Close()
                            End If
                        End Sub)
                Else
                    form.Opacity -= interval
                    If form.Opacity <= 0 Then
                        timer.Dispose()
                        form.Close()
                    End If
                End If
            End Sub
        timer.Start()
    End Sub

    ''' <summary>
    ''' Maps coordinates linearly between a user-space rectangle and a pixel clip rectangle.
    ''' Constructors that take only a clip rectangle copy it into user space, which gives an
    ''' identity mapping.
    ''' </summary>
    Friend Class clsScaledPicture

        Private clipRect As Drawing.Rectangle, userRect As Drawing.RectangleF

        Enum ScaleUnits
            UserToPixels
            PixelsToUser
        End Enum

        ''' <summary>
        ''' Leaves both rectangles empty. SetClip and SetUser must be called before scaling, or the
        ''' zero widths produce NaN or infinity rather than an exception.
        ''' </summary>
        Sub New()
        End Sub

        Sub New(ByVal clipLeft As Integer, ByVal clipTop As Integer, ByVal clipRight As Integer, ByVal clipBottom As Integer)
            ' Right and bottom are treated as edges and converted to width and height by
            ' subtraction.
            clipRect = New Rectangle(clipLeft, clipTop, clipRight - clipLeft, clipBottom - clipTop)
            userRect = New RectangleF(clipRect.X, clipRect.Y, clipRect.Width, clipRect.Height)
        End Sub

        Sub New(ByVal clipRectangle As Rectangle)
            clipRect = clipRectangle
            userRect = New RectangleF(clipRect.X, clipRect.Y, clipRect.Width, clipRect.Height)
        End Sub
        Sub New(ByVal clipLeft As Integer, ByVal clipTop As Integer, ByVal clipRight As Integer, ByVal clipBottom As Integer, ByVal userLeft As Single, ByVal userTop As Single, ByVal userRight As Single, ByVal userBottom As Single)
            clipRect = New Rectangle(clipLeft, clipTop, clipRight - clipLeft, clipBottom - clipTop)
            ' If userTop is greater than userBottom, the height is negative, which flips the Y
            ' axis so that larger values plot higher up the picture.
            userRect = New RectangleF(userLeft, userTop, userRight - userLeft, userBottom - userTop)
        End Sub

        Sub New(ByVal clipRectangle As Rectangle, ByVal userRectangle As RectangleF)
            clipRect = clipRectangle
            userRect = userRectangle
        End Sub

        Sub SetClip(ByVal clipLeft As Integer, ByVal clipTop As Integer, ByVal clipRight As Integer, ByVal clipBottom As Integer)
            clipRect = New Rectangle(clipLeft, clipTop, clipRight - clipLeft, clipBottom - clipTop)
        End Sub

        Sub SetClip(ByVal clipRectangle As Rectangle)
            clipRect = clipRectangle
        End Sub

        Sub SetUser(ByVal userLeft As Single, ByVal userTop As Single, ByVal userRight As Single, ByVal userBottom As Single)
            userRect = New RectangleF(userLeft, userTop, userRight - userLeft, userBottom - userTop)
        End Sub

        Sub SetUser(ByVal userRectangle As RectangleF)
            userRect = userRectangle
        End Sub

        Function ScaleX(ByVal X As Single, Optional ByVal ScaleOption As ScaleUnits = ScaleUnits.UserToPixels) As Single
            Select Case ScaleOption
                Case ScaleUnits.UserToPixels
                    ' For example, user 0..10 mapped onto clip 100..300: X = 5 gives 5×200/10+100
                    ' = 200. PixelsToUser reverses this, so 200 maps back to 5.
                    Return CSng((X - userRect.Left) * clipRect.Width / userRect.Width + clipRect.Left)
                Case ScaleUnits.PixelsToUser
                    Return CSng((X - clipRect.Left) * userRect.Width / clipRect.Width + userRect.Left)
            End Select
        End Function

        Function ScaleY(ByVal Y As Single, Optional ByVal ScaleOption As ScaleUnits = ScaleUnits.UserToPixels) As Single
            Select Case ScaleOption
                Case ScaleUnits.UserToPixels
                    ' With the flipped setup of clip 0..100 and user top 10, bottom 0, Y = 10 maps
                    ' to pixel 0 and Y = 0 maps to pixel 100.
                    Return CSng((Y - userRect.Top) * clipRect.Height / userRect.Height + clipRect.Top)
                Case ScaleUnits.PixelsToUser
                    Return CSng((Y - clipRect.Top) * userRect.Height / clipRect.Height + userRect.Top)
            End Select
        End Function

        Function ScaleDistX(ByVal X As Single, Optional ByVal ScaleOption As ScaleUnits = ScaleUnits.UserToPixels) As Single
            Select Case ScaleOption
                Case ScaleUnits.UserToPixels
                    ' Distances use the scale ratio only, without offsets. For example, 2 user
                    ' units at 200 pixels per 10 units gives 40 pixels.
                    Return CSng(X * clipRect.Width / userRect.Width)
                Case ScaleUnits.PixelsToUser
                    Return CSng(X * userRect.Width / clipRect.Width)
            End Select
        End Function

        Function ScaleDistY(ByVal Y As Single, Optional ByVal ScaleOption As ScaleUnits = ScaleUnits.UserToPixels) As Single
            Select Case ScaleOption
                Case ScaleUnits.UserToPixels
                    ' A flipped Y axis makes vertical distances come out negative, so callers
                    ' should expect a sign change.
                    Return CSng(Y * clipRect.Height / userRect.Height)
                Case ScaleUnits.PixelsToUser
                    Return CSng(Y * userRect.Height / clipRect.Height)
            End Select
        End Function


        Function ScalePt(ByVal X As Single, ByVal Y As Single, Optional ByVal ScaleOption As ScaleUnits = ScaleUnits.UserToPixels) As PointF
            Select Case ScaleOption
                Case ScaleUnits.UserToPixels
                    ' Applies the ScaleX and ScaleY formulas together and returns them as one
                    ' point.
                    Return New PointF(CSng((X - userRect.Left) * clipRect.Width / userRect.Width + clipRect.Left),
                                            CSng((Y - userRect.Top) * clipRect.Height / userRect.Height + clipRect.Top))
                Case ScaleUnits.PixelsToUser
                    Return New PointF(CSng((X - clipRect.Left) * userRect.Width / clipRect.Width + userRect.Left),
                                      CSng((Y - clipRect.Top) * userRect.Height / clipRect.Height + userRect.Top))
            End Select
        End Function

        Function ScalePt(ByVal Pt As PointF, Optional ByVal ScaleOption As ScaleUnits = ScaleUnits.UserToPixels) As PointF
            Return ScalePt(Pt.X, Pt.Y, ScaleOption)
        End Function

        Function IsInClipRect(ByVal XPixels As Integer, ByVal YPixels As Integer) As Boolean
            ' Rectangle.Contains excludes the right and bottom edges, so a pixel at clipRight or
            ' clipBottom counts as outside.
            Return clipRect.Contains(XPixels, YPixels)
        End Function

    End Class

End Module
