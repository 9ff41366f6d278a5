' Holds the user-editable settings for BMD, BMD2 and HYD handling and copies them into shared
' settings on clsBMD2, clsBMD and clsHydroLink. The System.ComponentModel attributes group and
' label each property so it can be shown in a property grid. The constructor sets defaults and
' applies them at once. Clone copies every value into a new instance. SetProperties must be called
' after any edit for the change to reach the shared settings.
Imports System.ComponentModel

Public Class clsOptions
  <Category("BMD Settings")> _
  <DisplayName(" 1. Optimization:")> _
  <Description("If True, will prompt to perform BMD optimization. This will double the size of the BMD file but increase display performance. This is experimental and not supported by all applications.")> _
  Public Property BMD_Optimization As Boolean

  <Category("BMD2 Settings")> _
  <DisplayName(" 1. Log Level:")> _
  <Description("Select type of information placed in log files.")> _
  Public Property BMD2_LogLevel As BMD2Net.clsBMD2.enumLogLevelThreshold

  <Category("BMD2 Settings")> _
  <DisplayName(" 2. Optimization:")> _
  <Description("Select optimization method when creating new file. (OnRead on valid when reading existing, unoptimized files)")> _
  Public Property BMD2_Optimization As BMD2Net.clsBMD2.enumOptimization

  <Category("BMD2 Settings")> _
  <DisplayName(" 3. Close Algorithm:")> _
  <Description("Select type of algorithm to use during optimization (only if Optimization set to OnClose).")> _
  Public Property BMD2_OnCloseAlgorithm As BMD2Net.clsBMD2.enumOnCloseAlgorithm

  <Category("BMD2 Settings")> _
  <DisplayName(" 4. File Access Method:")> _
  <Description("Select type of file access method to use.")> _
  Public Property BMD2_FileAccessMethod As BMD2Net.clsBMD2.enumFileAccessMethod

  <Category("BMD2 Settings")> _
  <DisplayName(" 5. Max View Buffer Size:")> _
  <Description("Enter number of MB for maximum size of view buffer. Set to 0 to not impose a limit.")> _
  Public Property BMD2_MaxViewBufferSize As Integer

  <Category("BMD2 Settings")> _
  <DisplayName(" 6. Min VST View Frames:")> _
  <Description("Enter minimum number of VST frames per view.")> _
  Public Property BMD2_MinVSTViewFrames As Integer

  <Category("BMD2 Settings")> _
  <DisplayName(" 7. Max VST View Frames:")> _
  <Description("Enter maximum number of VST frames per view.")> _
  Public Property BMD2_MaxVSTViewFrames As Integer

  <Category("BMD2 Settings")> _
  <DisplayName(" 8. Min TVS View Frames:")> _
  <Description("Enter minimum number of TVS frames per view.")> _
  Public Property BMD2_MinTVSViewFrames As Integer

  <Category("BMD2 Settings")> _
  <DisplayName(" 9. Max TVS View Frames:")> _
  <Description("Enter maximum number of TVS frames per view.")> _
  Public Property BMD2_MaxTVSViewFrames As Integer

  <Category("BMD2 Settings")> _
  <DisplayName("10. Max Threads:")> _
  <Description("Enter integer number of threads to use during optimization.")> _
  Public Property BMD2_MaxThreads As Integer


  <Category("HYD Settings")> _
  <DisplayName(" 1. Debug Log:")> _
  <Description("If True will generate a debug log file.")> _
  Public Property HYD_Debug As Boolean

  ''' <summary>
  ''' Sets the defaults, then calls SetProperties so the shared settings match a new instance from
  ''' the start.
  ''' </summary>
  Public Sub New()
    Me.BMD_Optimization = False
    Me.BMD2_LogLevel = BMD2Net.clsBMD2.enumLogLevelThreshold.None
    Me.BMD2_Optimization = BMD2Net.clsBMD2.enumOptimization.OnRead
    Me.BMD2_OnCloseAlgorithm = BMD2Net.clsBMD2.enumOnCloseAlgorithm.CompleteFramesOnly
    Me.BMD2_FileAccessMethod = BMD2Net.clsBMD2.enumFileAccessMethod.AutoDetect
    Me.BMD2_MaxViewBufferSize = 256
    Me.BMD2_MinTVSViewFrames = 1
    Me.BMD2_MaxTVSViewFrames = 500
    Me.BMD2_MinVSTViewFrames = 1
    Me.BMD2_MaxVSTViewFrames = 500
    Me.BMD2_MaxThreads = 1
    Me.HYD_Debug = False

    Me.SetProperties()
  End Sub

  ''' <summary>
  ''' Copies all twelve properties. The New call has already run SetProperties with default values,
  ''' so after cloning the shared settings hold defaults until SetProperties is called again.
  ''' </summary>
  Public Function Clone() As clsOptions
    Dim r As New clsOptions
    r.BMD_Optimization = Me.BMD_Optimization
    r.BMD2_OnCloseAlgorithm = Me.BMD2_OnCloseAlgorithm
    r.BMD2_FileAccessMethod = Me.BMD2_FileAccessMethod
    r.BMD2_LogLevel = Me.BMD2_LogLevel
    r.BMD2_MaxThreads = Me.BMD2_MaxThreads
    r.BMD2_MaxTVSViewFrames = Me.BMD2_MaxTVSViewFrames
    r.BMD2_MaxViewBufferSize = Me.BMD2_MaxViewBufferSize
    r.BMD2_MaxVSTViewFrames = Me.BMD2_MaxVSTViewFrames
    r.BMD2_MinTVSViewFrames = Me.BMD2_MinTVSViewFrames
    r.BMD2_MinVSTViewFrames = Me.BMD2_MinVSTViewFrames
    r.BMD2_Optimization = Me.BMD2_Optimization
    r.HYD_Debug = Me.HYD_Debug
    Return r
  End Function

  ''' <summary>
  ''' Writes through shared members rather than instance state, so the most recent call decides the
  ''' settings for every instance.
  ''' </summary>
  Public Sub SetProperties()
    BMD2Net.clsBMD2.OnCloseAlgorithm = Me.BMD2_OnCloseAlgorithm
    BMD2Net.clsBMD2.FileAccessMethod = Me.BMD2_FileAccessMethod
    BMD2Net.clsBMD2.LogLevelThreshold = Me.BMD2_LogLevel
    ' Numeric limits go through the keyed Property setter as text, so a MaxThreads of 1 is sent as
    ' "1".
    BMD2Net.clsBMD2.Property("MAXTHREADS") = Me.BMD2_MaxThreads.ToString
    ' The size gets a unit suffix: the default 256 is sent as "256MB", and 0, meaning no limit, as
    ' "0MB".
    BMD2Net.clsBMD2.Property("MAXVIEWBUFFERSIZE") = Me.BMD2_MaxViewBufferSize & "MB"
    BMD2Net.clsBMD2.Property("MINTVSVIEWFRAMES") = Me.BMD2_MinTVSViewFrames.ToString
    BMD2Net.clsBMD2.Property("MAXTVSVIEWFRAMES") = Me.BMD2_MaxTVSViewFrames.ToString
    BMD2Net.clsBMD2.Property("MINVSTVIEWFRAMES") = Me.BMD2_MinVSTViewFrames.ToString
    BMD2Net.clsBMD2.Property("MAXVSTVIEWFRAMES") = Me.BMD2_MaxVSTViewFrames.ToString

    clsBMD.Optimization = Me.BMD_Optimization

    ' IIf returns Object, so the chosen enum value is converted with CUInt. True selects Debug and
    ' False selects Release.
    clsHydroLink.DebugMode = CUInt(IIf(Me.HYD_Debug, clsHydroLink.enumDebugMode.Debug, clsHydroLink.enumDebugMode.Release))

  End Sub

End Class
