Imports Xunit

Public Class StartTests

    <Fact>
    Public Sub StartShowsMainWindowAndUsageForOtherArguments()
        Dim main As frmFenreTia = Start()
        Assert.True(main.Visible)
        Assert.Same(main, FenreTiaForm)
        ' The test host runs with several arguments, which is not one .fenretia file.
        Assert.Contains(Messages, Function(m) m.StartsWith("If you want to run FenreTia from the command line"))
        Finish(main)
    End Sub

End Class
