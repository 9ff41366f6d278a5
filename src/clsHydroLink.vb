' Wraps the native hydrolink library through P/Invoke so that hyd files can be opened, read and
' written through one object. Each wrapper passes the stored handle and the shared errcode field
' to the library, then checks errcode and throws HydroLinkException carrying the library's last
' error text. The parameterised constructor opens the file, steps once through every moment to
' record its date, then rewinds. The only way to move forward is MomentComplete, which also
' advances currentIndex, so going backward closes the file and reopens it by its remembered name.
' Open must succeed before any property is used, because every call depends on the handle it sets.
Imports System.Runtime.InteropServices

Public Class clsHydroLink

    ''' <summary>
    ''' The message text is fetched from the library when the exception is constructed, so each
    ''' throw in this class comes directly after the native call whose errcode was nonzero.
    ''' </summary>
    Public Class HydroLinkException
        Inherits Exception
        Public Sub New()
            MyBase.New("The following error occurred while accessing the hyd file: " & GetLastError)
        End Sub
    End Class

#Region "Enums"
    ''' <summary>
    ''' Passed as the mode argument of _hlopen, with Read as 0 and Write as 1; Seek always reopens
    ''' with Read.
    ''' </summary>
    Enum enumOpenMode As UInteger
        [Read]
        [Write]
    End Enum

    ''' <summary>
    ''' CurrentMoment uses this value to choose between asking the library for the current moment
    ''' (On) and for the moment at currentIndex (Off).
    ''' </summary>
    Enum enumVarTimeStepType As UInteger
        Off
        [On]
    End Enum

    ''' <summary>
    ''' Implicit values run from 0 to 3 and are read and written through FlowPathConstType.
    ''' </summary>
    Enum enumFpConstType As UInteger
        Flow
        SedFlux1
        SedFlux2
        SedFlux3
    End Enum

    ''' <summary>
    ''' Open always sets C_CPP (0) right after opening, so any other value set through Language
    ''' lasts only until the next Open, including the reopen done by Seek.
    ''' </summary>
    Enum enumLanguage As UInteger
        C_CPP
        Fortran
    End Enum

    ''' <summary>
    ''' The first seven members take 0 to 6, and TEST restates 7; the members after it have explicit
    ''' values with gaps (8 to 11, 16, 17 and 20 have no member), so a value read back by Creator
    ''' may match no named member.
    ''' </summary>
    Enum enumCreator As UInteger
        WASP
        EFDC
        DYNHYD
        RIV1H
        CH3D
        LSPC
        WAMVIEW
        TEST = 7
        WASPEUTRO = 12
        WASPTOXI = 13
        WASPHEAT = 14
        WASPMERC = 15
        WASPSIMPTOX = 18
        WASPNONION = 19
        WASPADVEUTRO = 21
    End Enum

    ''' <summary>
    ''' Held in the shared DebugMode property and handed to the library at the start of every Open
    ''' and test call.
    ''' </summary>
    Enum enumDebugMode As UInteger
        [Release]
        [Debug]
    End Enum

    ''' <summary>
    ''' Implicit values run from 0 to 4 and are read and written through SegmentConstType, one per
    ''' segment constant index.
    ''' </summary>
    Enum enumSegConstType As UInteger
        Volume
        Depth
        Velocity
        Temperature
        Salinity
    End Enum
#End Region

#Region "dll declares"
    ''' <summary>
    ''' The library fills the caller's buffer; GetLastError supplies a builder with capacity 512.
    ''' </summary>
    <DllImport("hydrolink.dll", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Sub _hlgetlasterror(<MarshalAs(UnmanagedType.LPStr)> ByVal message As System.Text.StringBuilder)
    End Sub

    ''' <summary>
    ''' As in most declarations below, every scalar argument is passed ByRef, so the native side
    ''' receives a pointer and can write results straight into the caller's variable.
    ''' </summary>
    <DllImport("hydrolink.dll", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Sub _hlgetcreator(ByRef handle As UInt32, ByRef creator As enumCreator, ByRef errcode As UInt32)
    End Sub

    <DllImport("hydrolink.dll", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Sub _hlsetcreator(ByRef handle As UInt32, ByRef creator As enumCreator, ByRef errcode As UInt32)
    End Sub

    ''' <summary>
    ''' The handle and errcode variables are filled by the library; Open passes the instance fields,
    ''' so a successful call sets the handle that every later call reuses.
    ''' </summary>
    <DllImport("hydrolink.dll", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Sub _hlopen(<MarshalAs(UnmanagedType.LPStr)> ByVal filename As System.Text.StringBuilder, ByRef mode As UInt32, ByRef handle As UInt32, ByRef errcode As UInt32)
    End Sub

    <DllImport("hydrolink.dll", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Sub _hlclose(ByRef handle As UInt32, ByRef errcode As UInt32)
    End Sub

    ''' <summary>
    ''' The mode is passed by reference, so whatever the library leaves in it is copied back; Open
    ''' and test store that value back into DebugMode.
    ''' </summary>
    <DllImport("hydrolink.dll", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Sub _hlsetdebug(ByRef hl_debug As enumDebugMode)
    End Sub

    <DllImport("hydrolink.dll", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Sub _hlgetdebug(ByRef hl_debug As UInt32)
    End Sub

    <DllImport("hydrolink.dll", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Sub _hlsetlanguage(ByRef handle As UInt32, ByRef hl_language As UInt32, ByRef errcode As UInt32)
    End Sub

    <DllImport("hydrolink.dll", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Sub _hlgetlanguage(ByRef handle As UInt32, ByRef hl_language As UInt32, ByRef errcode As UInt32)
    End Sub

    <DllImport("hydrolink.dll", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Sub _hladddescription(ByRef handle As UInt32, ByRef id As UInt32, <MarshalAs(UnmanagedType.LPStr)> ByVal description As System.Text.StringBuilder, ByRef errcode As UInt32)
    End Sub

    <DllImport("hydrolink.dll", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Sub _hlgetnumdescriptions(ByRef handle As UInt32, ByRef numdesc As UInt32, ByRef errcode As UInt32)
    End Sub

    ''' <summary>
    ''' Marked Out so the text the library writes into the builder comes back to the caller; the
    ''' index selects the description and id receives its identifier.
    ''' </summary>
    <DllImport("hydrolink.dll", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Sub _hlgetdescription(ByRef handle As UInt32, ByRef desc_index As UInt32, ByRef id As UInt32, <Out(), MarshalAs(UnmanagedType.LPStr)> ByVal description As System.Text.StringBuilder, ByRef errcode As UInt32)
    End Sub

    <DllImport("hydrolink.dll", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Sub _hlsetseedmoment(ByRef handle As UInt32, ByRef month As UInt32, ByRef day As UInt32, ByRef year As UInt32, ByRef hour As UInt32, ByRef minute As UInt32, ByRef second As UInt32, ByRef errcode As UInt32)
    End Sub

    <DllImport("hydrolink.dll", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Sub _hlgetseedmoment(ByRef handle As UInt32, ByRef month As UInt32, ByRef day As UInt32, ByRef year As UInt32, ByRef hour As UInt32, ByRef minute As UInt32, ByRef second As UInt32, ByRef elapsed_days As Single, <MarshalAs(UnmanagedType.LPStr)> ByVal description As System.Text.StringBuilder, ByRef errcode As UInt32)
    End Sub

    <DllImport("hydrolink.dll", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Sub _hlgetendmoment(ByRef handle As UInt32, ByRef month As UInt32, ByRef day As UInt32, ByRef year As UInt32, ByRef hour As UInt32, ByRef minute As UInt32, ByRef second As UInt32, ByRef elapsed_days As Single, <MarshalAs(UnmanagedType.LPStr)> ByVal description As System.Text.StringBuilder, ByRef errcode As UInt32)
    End Sub

    ''' <summary>
    ''' Used by CurrentMoment when variable time steps are off, with moment_index taken from
    ''' currentIndex.
    ''' </summary>
    <DllImport("hydrolink.dll", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Sub _hlgetnthmoment(ByRef handle As UInt32, ByRef moment_index As UInt32, ByRef month As UInt32, ByRef day As UInt32, ByRef year As UInt32, ByRef hour As UInt32, ByRef minute As UInt32, ByRef second As UInt32, ByRef elapsed_days As Single, <MarshalAs(UnmanagedType.LPStr)> ByVal description As System.Text.StringBuilder, ByRef errcode As UInt32)
    End Sub

    <DllImport("hydrolink.dll", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Sub _hlgetcurrentmoment(ByRef handle As UInt32, ByRef month As UInt32, ByRef day As UInt32, ByRef year As UInt32, ByRef hour As UInt32, ByRef minute As UInt32, ByRef second As UInt32, ByRef elapsed_days As Single, <MarshalAs(UnmanagedType.LPStr)> ByVal description As System.Text.StringBuilder, ByRef errcode As UInt32)
    End Sub

    <DllImport("hydrolink.dll", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Sub _hlgetnumsegments(ByRef handle As UInt32, ByRef numsegs As UInt32, ByRef errcode As UInt32)
    End Sub

    <DllImport("hydrolink.dll", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Sub _hlsetnumsegments(ByRef handle As UInt32, ByRef numsegs As UInt32, ByRef errcode As UInt32)
    End Sub

    <DllImport("hydrolink.dll", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Sub _hlgetsegname(ByRef handle As UInt32, ByRef segment_index As UInt32, <MarshalAs(UnmanagedType.LPStr)> ByVal segname As System.Text.StringBuilder, ByRef errcode As UInt32)
    End Sub

    <DllImport("hydrolink.dll", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Sub _hlsetsegname(ByRef handle As UInt32, ByRef segment_index As UInt32, <MarshalAs(UnmanagedType.LPStr)> ByVal segname As System.Text.StringBuilder, ByRef errcode As UInt32)
    End Sub

    <DllImport("hydrolink.dll", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Sub _hlgetnumflowpaths(ByRef handle As UInt32, ByRef numfp As UInt32, ByRef errcode As UInt32)
    End Sub

    <DllImport("hydrolink.dll", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Sub _hlsetnumflowpaths(ByRef handle As UInt32, ByRef numfp As UInt32, ByRef errcode As UInt32)
    End Sub

    <DllImport("hydrolink.dll", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Sub _hlgetnumsegconsts(ByRef handle As UInt32, ByRef numsc As UInt32, ByRef errcode As UInt32)
    End Sub

    <DllImport("hydrolink.dll", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Sub _hlsetnumsegconsts(ByRef handle As UInt32, ByRef numsc As UInt32, ByRef errcode As UInt32)
    End Sub

    <DllImport("hydrolink.dll", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Sub _hlgetnumfpconsts(ByRef handle As UInt32, ByRef numfpc As UInt32, ByRef errcode As UInt32)
    End Sub

    <DllImport("hydrolink.dll", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Sub _hlsetnumfpconsts(ByRef handle As UInt32, ByRef numfpc As UInt32, ByRef errcode As UInt32)
    End Sub

    <DllImport("hydrolink.dll", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Sub _hlgetsegconsttype(ByRef handle As UInt32, ByRef sc_index As UInt32, ByRef sc_type As UInt32, ByRef errcode As UInt32)
    End Sub

    <DllImport("hydrolink.dll", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Sub _hlsetsegconsttype(ByRef handle As UInt32, ByRef sc_index As UInt32, ByRef sc_type As UInt32, ByRef errcode As UInt32)
    End Sub

    <DllImport("hydrolink.dll", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Sub _hlgetfpconsttype(ByRef handle As UInt32, ByRef fp_index As UInt32, ByRef fp_type As UInt32, ByRef errcode As UInt32)
    End Sub

    <DllImport("hydrolink.dll", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Sub _hlsetfpconsttype(ByRef handle As UInt32, ByRef fp_index As UInt32, ByRef fp_type As UInt32, ByRef errcode As UInt32)
    End Sub

    <DllImport("hydrolink.dll", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Sub _hlgetvartimestep(ByRef handle As UInt32, ByRef vartimestep As UInt32, ByRef errcode As UInt32)
    End Sub

    <DllImport("hydrolink.dll", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Sub _hlsetvartimestep(ByRef handle As UInt32, ByRef vartimestep As UInt32, ByRef errcode As UInt32)
    End Sub

    <DllImport("hydrolink.dll", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Sub _hlgethydtimestep(ByRef handle As UInt32, ByRef timestep As Single, ByRef errcode As UInt32)
    End Sub

    <DllImport("hydrolink.dll", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Sub _hlsethydtimestep(ByRef handle As UInt32, ByRef timestep As Single, ByRef errcode As UInt32)
    End Sub

    <DllImport("hydrolink.dll", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Sub _hlgetupdateint(ByRef handle As UInt32, ByRef updateinterval As Single, ByRef errcode As UInt32)
    End Sub

    <DllImport("hydrolink.dll", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Sub _hlsetupdateint(ByRef handle As UInt32, ByRef updateinterval As Single, ByRef errcode As UInt32)
    End Sub

    <DllImport("hydrolink.dll", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Sub _hlgethydtowaspratio(ByRef handle As UInt32, ByRef ratio As UInt32, ByRef errcode As UInt32)
    End Sub

    <DllImport("hydrolink.dll", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Sub _hlsethydtowaspratio(ByRef handle As UInt32, ByRef ratio As UInt32, ByRef errcode As UInt32)
    End Sub

    <DllImport("hydrolink.dll", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Sub _hlgetnumlayers(ByRef handle As UInt32, ByRef numlayers As UInt32, ByRef errcode As UInt32)
    End Sub

    <DllImport("hydrolink.dll", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Sub _hlsetnumlayers(ByRef handle As UInt32, ByRef numlayers As UInt32, ByRef errcode As UInt32)
    End Sub

    <DllImport("hydrolink.dll", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Sub _hlgetflowpath(ByRef handle As UInt32, ByRef flow_index As UInt32, ByRef from_seg As UInt32, ByRef to_seg As UInt32, ByRef direction As UInt32, ByRef errcode As UInt32)
    End Sub

    <DllImport("hydrolink.dll", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Sub _hlsetflowpath(ByRef handle As UInt32, ByRef flow_index As UInt32, ByRef from_seg As UInt32, ByRef to_seg As UInt32, ByRef direction As UInt32, ByRef errcode As UInt32)
    End Sub

    ''' <summary>
    ''' The array is marshalled as a pointer to its first element, so the library sees no length;
    ''' the FlowInfo getter sizes it to NumFlowPaths before the call.
    ''' </summary>
    <DllImport("hydrolink.dll", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Sub _hlgetflowinfo(ByRef handle As UInt32, ByRef const_index As UInt32, ByVal values As Single(), ByRef errcode As UInt32)
    End Sub

    <DllImport("hydrolink.dll", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Sub _hlsetflowinfo(ByRef handle As UInt32, ByRef const_index As UInt32, ByVal values As Single(), ByRef errcode As UInt32)
    End Sub

    ''' <summary>
    ''' As with flow info, only a pointer is passed; the SegmentInfo and NthSegmentInfo getters size
    ''' the array to NumSegments.
    ''' </summary>
    <DllImport("hydrolink.dll", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Sub _hlgetseginfo(ByRef handle As UInt32, ByRef segconst_index As UInt32, ByVal values As Single(), ByRef errcode As UInt32)
    End Sub

    <DllImport("hydrolink.dll", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Sub _hlsetseginfo(ByRef handle As UInt32, ByRef segconst_index As UInt32, ByVal values As Single(), ByRef errcode As UInt32)
    End Sub

    <DllImport("hydrolink.dll", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Sub _hlgettimestep(ByRef handle As UInt32, ByRef value As Single, ByRef errcode As UInt32)
    End Sub

    <DllImport("hydrolink.dll", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Sub _hlsettimestep(ByRef handle As UInt32, ByRef value As Single, ByRef errcode As UInt32)
    End Sub

    ''' <summary>
    ''' Wrapped by MomentComplete, which is the one place currentIndex is increased.
    ''' </summary>
    <DllImport("hydrolink.dll", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Sub _hlmomentcomplete(ByRef handle As UInt32, ByRef errcode As UInt32)
    End Sub

    <DllImport("hydrolink.dll", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Sub _hlgetnummoments(ByRef handle As UInt32, ByRef num_moments As UInt32, ByRef errcode As UInt32)
    End Sub

    <DllImport("hydrolink.dll", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Sub _hlsetnummoments(ByRef handle As UInt32, ByRef num_moments As UInt32, ByRef errcode As UInt32)
    End Sub

    <DllImport("hydrolink.dll", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Sub _hlgetcompfact(ByRef handle As UInt32, ByRef value As Single, ByRef errcode As UInt32)
    End Sub

    <DllImport("hydrolink.dll", CallingConvention:=CallingConvention.Cdecl)>
    Private Shared Sub _hlsetcompressionlevel(ByRef handle As UInt32, ByRef complevel As UInt32, ByRef errcode As UInt32)
    End Sub
#End Region

#Region "private data"
    ''' <summary>
    ''' Remembered after a successful open so Seek can reopen the same file when it needs to go
    ''' backward.
    ''' </summary>
    Private filename As String = ""
    ''' <summary>
    ''' Zero until _hlopen writes a value; every wrapper passes this field.
    ''' </summary>
    Private handle As UInt32 = 0
    ''' <summary>
    ''' Shared by every call in the instance, so each native call overwrites the result of the one
    ''' before; checks must follow each call directly.
    ''' </summary>
    Private errcode As UInt32 = 0
    ''' <summary>
    ''' Counts MomentComplete calls since the last Open; in read mode Open makes one call and then
    ''' resets this to 0, so index 0 means the state after that first step.
    ''' </summary>
    Private currentIndex As UInt32 = 0
    ''' <summary>
    ''' Filled by the parameterised constructor in moment order; NthMoment and MomentIndex read only
    ''' this list and make no native call.
    ''' </summary>
    Private lstMoments As New List(Of Date)
#End Region

#Region "public functions"
#Region "dll functions"
    ''' <summary>
    ''' Reads the library's last error message into a 512-character buffer; used only when building
    ''' HydroLinkException.
    ''' </summary>
    Private Shared Function GetLastError() As String
        Dim msg As New System.Text.StringBuilder(512)
        _hlgetlasterror(msg)
        Return msg.ToString
    End Function

    ''' <summary>
    ''' Opens nothing, so the handle stays 0 and lstMoments stays empty until Open is called.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Opens the file in mode 0 (Read) with local variables, throws if that fails, then closes it;
    ''' the instance handle, filename and index are left untouched.
    ''' </summary>
    Public Sub test(filename As String)
        Dim debug As enumDebugMode = DebugMode
        _hlsetdebug(debug)
        DebugMode = debug

        ' The explicit Chr(0) terminates the name on the native side; the capacity of 512 grows if
        ' the text is longer.
        Dim szFilename As New System.Text.StringBuilder(filename & Chr(0), 512)
        Dim lMode As UInt32 = 0
        Dim lHandle As UInt32 = 0
        Dim lErrCode As UInt32 = 0
        _hlopen(szFilename, lMode, lHandle, lErrCode)
        If lErrCode <> 0 Then 'If the open failed throw an exception
            Throw (New HydroLinkException())
        End If
        ' The errcode from closing is not examined, so only a failed open raises an exception
        ' here.
        _hlclose(lHandle, lErrCode)
    End Sub

    ''' <summary>
    ''' After a successful open, Seek(i) with rising i costs one MomentComplete per step, and each
    ''' date is read from CurrentMoment. For example, with three moments: Seek(0) does nothing,
    ''' Seek(1) and Seek(2) each step once, and the final Seek(0) is backward, so the file is closed
    ''' and reopened. If Open returns False the list stays empty.
    ''' </summary>
    Public Sub New(filename As String, mode As enumOpenMode)
        If Me.Open(filename, mode) Then
            'add in the dates for each moment
            lstMoments.Clear()
            For i As Long = 0 To NumMoments - 1
                Me.Seek(i)
                lstMoments.Add(Me.CurrentMoment)
            Next
            Me.Seek(0)
        End If
    End Sub

    ''' <summary>
    ''' Returns False instead of throwing: a nonzero errcode raises HydroLinkException inside the
    ''' Try, and the general Catch reports it through modCommon.ErrorMsg.
    ''' </summary>
    Public Function Open(filename As String, mode As enumOpenMode) As Boolean
        Try
            Dim debug As enumDebugMode = DebugMode
            _hlsetdebug(debug)
            DebugMode = debug

            Dim szFilename As New System.Text.StringBuilder(filename + Chr(0), 512)
            ' The mode enum is converted to the UInt32 the declaration expects; handle and errcode
            ' are the instance fields.
            _hlopen(szFilename, mode, handle, errcode)

            If errcode <> 0 Then 'If the open failed throw an exception
                Throw (New HydroLinkException())
            End If

            Me.filename = filename

            ' In read mode one MomentComplete is made right away, and the counter is reset
            ' afterwards so the moment reached by that call is numbered 0.
            If mode = enumOpenMode.Read Then
                'If we've opened it as read only then mark it as momentcomplete
                MomentComplete()
            End If
            currentIndex = 0

            'set the language to c++ always
            Dim Language As enumLanguage = enumLanguage.C_CPP
            ' The value passed is C_CPP, which is 0; it is set on every open, including the reopen
            ' that Seek triggers.
            _hlsetlanguage(handle, Language, errcode)

            If errcode <> 0 Then 'If we failed to set the language throw an exception
                Throw (New HydroLinkException())
            End If

            ' Only reached when both native calls succeeded, so the result here is always True.
            Return errcode = 0
        Catch ex As BadImageFormatException
            modCommon.ErrorMsg("WASP HYD files can only be read using a 32-bit program.", Nothing)
            Return False
        Catch ex As Exception
            modCommon.ErrorMsg("", ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Unlike Open, a failure here throws to the caller; the handle field is not cleared, so
    ''' another Open is needed before further use.
    ''' </summary>
    Public Function Close() As Boolean
        _hlclose(handle, errcode)
        If errcode <> 0 Then
            Throw (New HydroLinkException())
        End If
        Return errcode = 0
    End Function
#End Region
#Region "Creator"
    ''' <summary>
    ''' The getter returns whatever the library writes into c; the setter throws if the library
    ''' reports a failure.
    ''' </summary>
    Public Property Creator As enumCreator
        Get
            Dim c As enumCreator
            _hlgetcreator(handle, c, errcode)
            Return c
        End Get
        Set(ByVal value As enumCreator)
            _hlsetcreator(handle, value, errcode)
            If errcode <> 0 Then
                Throw (New HydroLinkException())
            End If
        End Set
    End Property
#End Region
#Region "debug"
    ''' <summary>
    ''' Shared by all instances, so changing it affects the next Open or test on any object; its
    ''' default is Release (0).
    ''' </summary>
    Public Shared Property DebugMode As enumDebugMode

#End Region
#Region "compression"
    ''' <summary>
    ''' Read-only view of a value kept by the library; throws if the call fails.
    ''' </summary>
    Public ReadOnly Property CompressionFactor As Single
        Get
            Dim res As Single = 0
            _hlgetcompfact(handle, res, errcode)
            If errcode <> 0 Then Throw (New HydroLinkException())
            Return res
        End Get
    End Property

    ''' <summary>
    ''' Write-only; the Integer is converted for the UInt32 argument of the native call.
    ''' </summary>
    Public WriteOnly Property CompressionLevel As Integer
        Set(value As Integer)
            _hlsetcompressionlevel(handle, CInt(value), errcode)
            If errcode <> 0 Then Throw (New HydroLinkException())
        End Set
    End Property
#End Region
#Region "language"
    ''' <summary>
    ''' Both directions go straight to the library; the enum is converted to and from the UInt32
    ''' parameter type.
    ''' </summary>
    Public Property Language As enumLanguage
        Get
            Dim res As enumLanguage
            _hlgetlanguage(handle, res, errcode)
            If errcode <> 0 Then Throw (New HydroLinkException())
            Return res
        End Get
        Set(value As enumLanguage)
            _hlsetlanguage(handle, value, errcode)
            If errcode <> 0 Then Throw (New HydroLinkException())
        End Set
    End Property
#End Region
#Region "description"
    ''' <summary>
    ''' The UInt32 count from the library is narrowed to Integer on return.
    ''' </summary>
    Public ReadOnly Property NumDescriptions As Integer
        Get
            Dim numdesc As UInt32 = 0
            _hlgetnumdescriptions(handle, numdesc, errcode)
            If errcode <> 0 Then Throw (New HydroLinkException())
            Return numdesc
        End Get
    End Property

    ''' <summary>
    ''' Default property, so an instance indexed directly returns a description; the identifier the
    ''' library returns in id is discarded and only the text, up to the 512-character buffer, is
    ''' returned.
    ''' </summary>
    Default Public ReadOnly Property Description(index As Integer) As String
        Get
            Dim szValue As New System.Text.StringBuilder(512)
            Dim id As UInt32 = 999
            _hlgetdescription(handle, index, id, szValue, errcode)
            If errcode <> 0 Then Throw (New HydroLinkException())
            Return (szValue.ToString)
        End Get
    End Property

    ''' <summary>
    ''' The text is null-terminated for the native side; a failure throws, so the Boolean result is
    ''' True whenever the method returns.
    ''' </summary>
    Public Function AddDescription(id As Integer, desc As String) As Boolean
        Dim szDesc As New System.Text.StringBuilder(desc & Chr(0), 512)
        _hladddescription(handle, id, szDesc, errcode)
        If errcode <> 0 Then Throw (New HydroLinkException())
        Return errcode = 0
    End Function
#End Region
#Region "segments"
    ''' <summary>
    ''' This count sizes the arrays built by SegmentInfo, NthSegmentInfo and DataOverTime, and
    ''' bounds the GetSegmentTable loop.
    ''' </summary>
    Public Property NumSegments As Integer
        Get
            Dim value As UInt32 = 0
            _hlgetnumsegments(handle, value, errcode)
            If errcode <> 0 Then Throw (New HydroLinkException())
            Return value
        End Get
        Set(value As Integer)
            _hlsetnumsegments(handle, value, errcode)
            If errcode <> 0 Then Throw (New HydroLinkException())
        End Set
    End Property

    ''' <summary>
    ''' The index is passed unchanged to the library; names are read into a 512-character buffer and
    ''' written with an explicit terminator.
    ''' </summary>
    Property SegmentName(index As Integer) As String
        Get
            Dim szValue As New System.Text.StringBuilder(512)
            _hlgetsegname(handle, index, szValue, errcode)
            If errcode <> 0 Then Throw (New HydroLinkException())
            Return szValue.ToString
        End Get
        Set(value As String)
            Dim szValue As New System.Text.StringBuilder(value & Chr(0), 512)
            _hlsetsegname(handle, index, szValue, errcode)
            If errcode <> 0 Then Throw (New HydroLinkException())
        End Set
    End Property
#End Region

#Region "flowpaths"
    ''' <summary>
    ''' The three fields are passed ByRef directly to the native flowpath calls, so the library
    ''' writes into and reads from them in place.
    ''' </summary>
    Class clsFlowPath
        Public From_Seg As UInt32 = 0
        Public To_Seg As UInt32 = 0
        Public Direction As UInt32 = 0
    End Class

    ''' <summary>
    ''' This count sizes the array that the FlowInfo getter hands to the library.
    ''' </summary>
    Public Property NumFlowPaths As Integer
        Get
            Dim value As UInt32 = 0
            _hlgetnumflowpaths(handle, value, errcode)
            If errcode <> 0 Then Throw (New HydroLinkException())
            Return value
        End Get
        Set(value As Integer)
            _hlsetnumflowpaths(handle, value, errcode)
            If errcode <> 0 Then Throw (New HydroLinkException())
        End Set
    End Property

    ''' <summary>
    ''' The getter builds a new clsFlowPath on each call, so changing the returned object has no
    ''' effect on the file until it is assigned back through the setter.
    ''' </summary>
    Property Flowpath(Index As Integer) As clsFlowPath
        Get
            Dim fp As New clsFlowPath
            With fp
                _hlgetflowpath(handle, Index, .From_Seg, .To_Seg, .Direction, errcode)
                If errcode <> 0 Then Throw (New HydroLinkException())
            End With
            Return fp
        End Get
        Set(value As clsFlowPath)
            With value
                _hlsetflowpath(handle, Index, .From_Seg, .To_Seg, .Direction, errcode)
                If errcode <> 0 Then Throw (New HydroLinkException())
            End With

        End Set
    End Property
#End Region
#End Region
#Region "Values"
    ''' <summary>
    ''' The getter allocates NumFlowPaths elements, an empty array when the count is 0, for the
    ''' library to fill. The setter passes the caller's array as it is, so its length is not checked
    ''' here.
    ''' </summary>
    Property FlowInfo(const_index As Integer) As Single()
        Get
            Dim Values(Me.NumFlowPaths - 1) As Single
            _hlgetflowinfo(handle, const_index, Values, errcode)
            If errcode <> 0 Then Throw (New HydroLinkException())
            Return Values
        End Get
        Set(value As Single())
            _hlsetflowinfo(handle, const_index, value, errcode)
            If errcode <> 0 Then Throw (New HydroLinkException())
        End Set
    End Property

    ''' <summary>
    ''' Moves the file position as a side effect: after this call currentIndex equals time_index,
    ''' and a smaller index than the current one triggers a close and reopen.
    ''' </summary>
    ReadOnly Property NthFlowInfo(time_index As Long, const_index As Integer) As Single()
        Get
            Seek(time_index)
            Return Me.FlowInfo(const_index)
        End Get
    End Property

    ''' <summary>
    ''' Going forward costs one MomentComplete per step; going backward reopens the file in Read
    ''' mode, which resets currentIndex to 0 before stepping. For example, from 5 to 2: reopen to 0,
    ''' then two steps; from 5 to 7: two steps without reopening.
    ''' </summary>
    Private Sub Seek(time_index As Long)
        If time_index < currentIndex Then
            'if we're trying to go backward close the file and reopen it.
            Close()
            Open(filename, enumOpenMode.Read)
        End If

        While currentIndex < time_index
            MomentComplete()
        End While
    End Sub

    ''' <summary>
    ''' Works like the index version but compares dates; CurrentMoment is queried again on each
    ''' pass, so the loop stops at the first moment not earlier than datetime.
    ''' </summary>
    Private Sub Seek(datetime As Date)
        If datetime < CurrentMoment Then
            'if we going to go backward close the file and reopen it.
            Close()
            Open(filename, enumOpenMode.Read)
        End If

        While CurrentMoment < datetime
            MomentComplete()
        End While
    End Sub
#End Region

#Region "segment constants"
    ''' <summary>
    ''' Bounds the loop in GetVariableTable; each index from 0 to this count minus 1 has a type
    ''' given by SegmentConstType.
    ''' </summary>
    Public Property NumSegmentConsts As Integer
        Get
            Dim value As UInt32 = 0
            _hlgetnumsegconsts(handle, value, errcode)
            If errcode <> 0 Then Throw (New HydroLinkException())
            Return value
        End Get
        Set(value As Integer)
            _hlsetnumsegconsts(handle, value, errcode)
            If errcode <> 0 Then Throw (New HydroLinkException())
        End Set
    End Property

    ''' <summary>
    ''' The initial value is replaced by whatever the library writes for this index.
    ''' </summary>
    Property SegmentConstType(index As Integer) As enumSegConstType
        Get
            Dim scType As enumSegConstType = enumSegConstType.Velocity
            _hlgetsegconsttype(handle, index, scType, errcode)
            If errcode <> 0 Then Throw (New HydroLinkException())
            Return scType
        End Get
        Set(value As enumSegConstType)
            _hlsetsegconsttype(handle, index, value, errcode)
            If errcode <> 0 Then Throw (New HydroLinkException())
        End Set
    End Property

#End Region
#Region "seg info"
    ''' <summary>
    ''' segconstindex selects which segment constant to read, and its type is given by
    ''' SegmentConstType at the same index. The result has one value per segment, ordered by segment
    ''' index.
    ''' </summary>
    Property SegmentInfo(segconstindex As Integer) As Single()
        Get
            Dim value(NumSegments - 1) As Single
            _hlgetseginfo(handle, segconstindex, value, errcode)
            If errcode <> 0 Then Throw (New HydroLinkException())
            Return value
        End Get
        Set(value As Single())
            _hlsetseginfo(handle, segconstindex, value, errcode)
            If errcode <> 0 Then Throw (New HydroLinkException())
        End Set
    End Property

    ''' <summary>
    ''' Same read as SegmentInfo, preceded by a Seek, so the current position changes to time_index.
    ''' </summary>
    ReadOnly Property NthSegmentInfo(time_index As Long, segconstindex As Integer) As Single()
        Get
            Seek(time_index)
            Dim value(NumSegments - 1) As Single
            _hlgetseginfo(handle, segconstindex, value, errcode)
            If errcode <> 0 Then Throw (New HydroLinkException())
            Return value
        End Get
    End Property

    ''' <summary>
    ''' Seek(0) first ensures that the loop then only steps forward, so each NthSegmentInfo call
    ''' costs at most one MomentComplete. Every step reads the whole segment array and keeps element
    ''' segindex. For example, with four moments there are four reads and three steps, and the file
    ''' is left at the last moment.
    ''' </summary>
    Public Function DataOverTime(segindex As Integer, varindex As Integer) As Single()
        Seek(0)
        Dim values(NumMoments - 1) As Single
        For i As Integer = 0 To NumMoments - 1
            values(i) = Me.NthSegmentInfo(i, varindex)(segindex)
        Next
        Return values
    End Function
#End Region
#Region "flowpath constants"
    ''' <summary>
    ''' Gives the number of flowpath constants; the type of each is read through FlowPathConstType.
    ''' </summary>
    Public Property NumFlowPathConsts As Integer
        Get
            Dim value As UInt32 = 0
            _hlgetnumfpconsts(handle, value, errcode)
            If errcode <> 0 Then Throw (New HydroLinkException())
            Return value
        End Get
        Set(value As Integer)
            _hlsetnumfpconsts(handle, value, errcode)
            If errcode <> 0 Then Throw (New HydroLinkException())
        End Set
    End Property

    ''' <summary>
    ''' The enum is converted to and from the UInt32 parameter of the native call.
    ''' </summary>
    Property FlowPathConstType(index As Integer) As enumFpConstType
        Get
            Dim fpType As enumFpConstType
            _hlgetfpconsttype(handle, index, fpType, errcode)
            If errcode <> 0 Then Throw (New HydroLinkException())
            Return fpType
        End Get
        Set(value As enumFpConstType)
            _hlsetfpconsttype(handle, index, value, errcode)
            If errcode <> 0 Then Throw (New HydroLinkException())
        End Set
    End Property
#End Region
#Region "layers"
    ''' <summary>
    ''' Read and written straight through the library; throws on failure.
    ''' </summary>
    Public Property NumLayers As Integer
        Get
            Dim value As UInt32 = 0
            _hlgetnumlayers(handle, value, errcode)
            If errcode <> 0 Then Throw (New HydroLinkException())
            Return value
        End Get
        Set(value As Integer)
            _hlsetnumlayers(handle, value, errcode)
            If errcode <> 0 Then Throw (New HydroLinkException())
        End Set
    End Property
#End Region
#Region "various moments"
    ''' <summary>
    ''' The six parts from the library are combined into a Date, and elapsed days and description
    ''' are discarded; Date's constructor throws ArgumentOutOfRangeException if a part is out of
    ''' range, such as month 0. The setter sends whole seconds, so fractions of a second are
    ''' dropped.
    ''' </summary>
    Public Property SeedMoment As Date
        Get
            Dim month As UInt32
            Dim day As UInt32
            Dim year As UInt32
            Dim hour As UInt32
            Dim minute As UInt32
            Dim second As UInt32
            Dim elapsed_days As Single
            Dim description As New System.Text.StringBuilder(512)
            _hlgetseedmoment(handle, month, day, year, hour, minute, second, elapsed_days, description, errcode)
            If errcode <> 0 Then Throw (New HydroLinkException())
            Return (New Date(year, month, day, hour, minute, second))
        End Get
        Set(value As Date)
            _hlsetseedmoment(handle, value.Month, value.Day, value.Year, value.Hour, value.Minute, value.Second, errcode)
            If errcode <> 0 Then Throw (New HydroLinkException())
        End Set
    End Property

    ''' <summary>
    ''' Built the same way as SeedMoment; the same Date range rules apply to the parts returned.
    ''' </summary>
    Public ReadOnly Property EndMoment As Date
        Get
            Dim month As UInt32
            Dim day As UInt32
            Dim year As UInt32
            Dim hour As UInt32
            Dim minute As UInt32
            Dim second As UInt32
            Dim elapsed_days As Single
            Dim description As New System.Text.StringBuilder(512)
            _hlgetendmoment(handle, month, day, year, hour, minute, second, elapsed_days, description, errcode)
            If errcode <> 0 Then Throw (New HydroLinkException())
            Return (New Date(year, month, day, hour, minute, second))
        End Get
    End Property

    ''' <summary>
    ''' Served from the list filled at construction without touching the file, so it does not move
    ''' the position; an index outside the list throws from List.Item.
    ''' </summary>
    Public ReadOnly Property NthMoment(index As Long) As Date
        Get
            Return lstMoments.Item(index)
        End Get
    End Property

#End Region
#Region "moments"
    ''' <summary>
    ''' With variable time steps on, the library's current moment is used; otherwise the date is
    ''' looked up by currentIndex, so it is correct only while currentIndex matches the number of
    ''' MomentComplete calls made since the open.
    ''' </summary>
    Public ReadOnly Property CurrentMoment As Date
        Get
            'get whether we are using variable time steps or not
            Dim vts As enumVarTimeStepType = enumVarTimeStepType.Off
            _hlgetvartimestep(handle, vts, errcode)
            If errcode <> 0 Then Throw (New HydroLinkException())
            Dim month As UInt32
            Dim day As UInt32
            Dim year As UInt32
            Dim hour As UInt32
            Dim minute As UInt32
            Dim second As UInt32
            Dim elapsed_days As Single
            Dim description As New System.Text.StringBuilder(512)
            If vts = enumVarTimeStepType.On Then
                _hlgetcurrentmoment(handle, month, day, year, hour, minute, second, elapsed_days, description, errcode)
                If errcode <> 0 Then Throw (New HydroLinkException())
            Else
                _hlgetnthmoment(handle, CurrentMomentIndex, month, day, year, hour, minute, second, elapsed_days, description, errcode)
                If errcode <> 0 Then Throw (New HydroLinkException())
            End If
            Return (New Date(year, month, day, hour, minute, second))
        End Get
    End Property

    ''' <summary>
    ''' Exposes the counter kept by MomentComplete and reset by Open.
    ''' </summary>
    Public ReadOnly Property CurrentMomentIndex As Long
        Get
            Return currentIndex
        End Get
    End Property

    ''' <summary>
    ''' Returns the index of the recorded moment nearest to dt, clamping dates outside the list to
    ''' the first or last index; BinarySearch depends on lstMoments being in ascending order, as the
    ''' constructor records it.
    ''' </summary>
    Public Function MomentIndex(dt As Date) As Long
        If lstMoments.Count = 0 OrElse dt < lstMoments(0) Then
            Return 0
        ElseIf dt > lstMoments.Last Then
            Return lstMoments.Count - 1
        End If
        Dim i As Integer = lstMoments.BinarySearch(dt)

        ' When no exact match exists, BinarySearch returns the bitwise complement of the insertion
        ' point, and Xor -1 turns it back into that point.
        If i < 0 Then i = i Xor -1
        If i > lstMoments.Count - 1 Then
            Return lstMoments.Count - 1
        End If

        ' Compares the gap to the previous moment with the gap to the insertion point. With
        ' moments at 00:00, 01:00 and 02:00, a dt of 00:20 gives insertion point 1, with gaps of
        ' 1200 s and 2400 s, so the result is 0; at 00:30 the gaps are equal, the test is strict,
        ' and 1 is kept.
        If i > 0 Then
            If dt.Subtract(lstMoments(i - 1)).TotalSeconds < lstMoments(i).Subtract(dt).TotalSeconds Then
                'we want the lower index
                i = i - 1
            End If
        End If
        Return i
    End Function
#End Region
#Region "variable timestep"
    ''' <summary>
    ''' The same flag CurrentMoment reads to decide how to fetch the current date.
    ''' </summary>
    Public Property VariableTimeSteps As enumVarTimeStepType
        Get
            Dim vartimestep As enumVarTimeStepType = enumVarTimeStepType.Off
            _hlgetvartimestep(handle, vartimestep, errcode)
            If errcode <> 0 Then Throw (New HydroLinkException())
            Return vartimestep
        End Get
        Set(value As enumVarTimeStepType)
            _hlsetvartimestep(handle, value, errcode)
            If errcode <> 0 Then Throw (New HydroLinkException())
        End Set
    End Property
#End Region
#Region "hydromac"
    ''' <summary>
    ''' Read and written through the library; throws on failure.
    ''' </summary>
    Public Property HydTimeStep As Single
        Get
            Dim value As Single = 0
            _hlgethydtimestep(handle, value, errcode)
            If errcode <> 0 Then Throw (New HydroLinkException())
            Return value
        End Get
        Set(value As Single)
            _hlsethydtimestep(handle, value, errcode)
            If errcode <> 0 Then Throw (New HydroLinkException())
        End Set
    End Property

    ''' <summary>
    ''' Read and written through the library; throws on failure.
    ''' </summary>
    Public Property UpdateInterval As Single
        Get
            Dim value As Single = 0
            _hlgetupdateint(handle, value, errcode)
            If errcode <> 0 Then Throw (New HydroLinkException())
            Return value
        End Get
        Set(value As Single)
            _hlsetupdateint(handle, value, errcode)
            If errcode <> 0 Then Throw (New HydroLinkException())
        End Set
    End Property

    ''' <summary>
    ''' The UInt32 from the library is narrowed to Integer on return.
    ''' </summary>
    Public Property HydToWaspRatio As Integer
        Get
            Dim value As UInt32 = 0
            _hlgethydtowaspratio(handle, value, errcode)
            If errcode <> 0 Then Throw (New HydroLinkException())
            Return value
        End Get
        Set(value As Integer)
            _hlsethydtowaspratio(handle, value, errcode)
            If errcode <> 0 Then Throw (New HydroLinkException())
        End Set
    End Property

    ''' <summary>
    ''' Uses _hlgettimestep and _hlsettimestep, separate from the calls behind HydTimeStep.
    ''' </summary>
    Public Property TimeStep As Single
        Get
            Dim value As Single = 0
            _hlgettimestep(handle, value, errcode)
            If errcode <> 0 Then Throw (New HydroLinkException())
            Return value
        End Get
        Set(value As Single)
            _hlsettimestep(handle, value, errcode)
            If errcode <> 0 Then Throw (New HydroLinkException())
        End Set
    End Property

    ''' <summary>
    ''' The counter is increased only after the library reports success, because a nonzero errcode
    ''' throws first, so currentIndex never counts a failed step.
    ''' </summary>
    Public Sub MomentComplete()
        _hlmomentcomplete(handle, errcode)
        If errcode <> 0 Then Throw (New HydroLinkException())
        'increment the moment index
        currentIndex += 1
    End Sub

    ''' <summary>
    ''' The Static local is kept per instance and set by the first successful query, so later calls,
    ''' including after a reopen by Seek, return the cached count. If the native call itself throws,
    ''' 0 is returned without caching, and the next call queries again.
    ''' </summary>
    Public ReadOnly Property NumMoments As Long
        Get
            Static num_moments As Long = -1
            If num_moments = -1 Then
                'the first time we get the number of moments
                Dim tmp As UInt32 = 0
                Try
                    _hlgetnummoments(handle, tmp, errcode)
                Catch ex As Exception
                    Return 0
                End Try
                If errcode <> 0 Then Throw (New HydroLinkException())
                num_moments = tmp
                Return tmp
            Else
                Return num_moments
            End If
        End Get
    End Property
#End Region

#Region "support functions"
    ''' <summary>
    ''' One String column named Name and one row per segment in index order, so row i holds
    ''' SegmentName(i).
    ''' </summary>
    Public Function GetSegmentTable() As DataTable
        Dim dt As New DataTable
        dt.Columns.Add("Name", GetType(String))
        For i As Integer = 0 To Me.NumSegments - 1
            dt.Rows.Add(Me.SegmentName(i))
        Next
        Return dt
    End Function

    ''' <summary>
    ''' One row per segment constant in index order, each holding the type that SegmentConstType
    ''' returns for that index.
    ''' </summary>
    Public Function GetVariableTable() As DataTable
        Dim dt As New DataTable
        dt.Columns.Add("Name", GetType(String))
        For i As Integer = 0 To Me.NumSegmentConsts - 1
            dt.Rows.Add(Me.SegmentConstType(i))
        Next
        Return dt
    End Function
#End Region
End Class
