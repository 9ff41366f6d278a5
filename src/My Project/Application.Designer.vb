Namespace My
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.FenreTia.frmFenreTia
        End Sub
    End Class
End Namespace
