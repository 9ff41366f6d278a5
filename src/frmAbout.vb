''' <summary>
''' Shows the program's name, version and company, read from the assembly.
''' </summary>
Public Class frmAbout

    Private Sub frmAbout_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        With My.Application.Info
            Me.Text = "About " & .ProductName
            lblProduct.Text = .ProductName
            lblVersion.Text = "Version " & .Version.ToString
            lblCompany.Text = .CompanyName
        End With
    End Sub

End Class
