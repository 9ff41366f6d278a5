''' <summary>
''' Lets the user pick a name from lstItems; the caller fills the list and reads lstItems.Text.
''' </summary>
Public Class frmSelect

    Sub New(ByVal MultiSelect As Boolean, ByVal Title As String)
        ' This call is required by the designer.
        InitializeComponent()

        lstItems.SelectionMode = If(MultiSelect, SelectionMode.MultiExtended, SelectionMode.One)
        Me.Text = Title
    End Sub

    Private Sub lstItems_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstItems.SelectedIndexChanged
        btnOK.Enabled = lstItems.SelectedIndex <> -1
    End Sub

    Private Sub lstItems_DoubleClick(sender As Object, e As EventArgs) Handles lstItems.DoubleClick
        If lstItems.SelectedIndex <> -1 Then Me.DialogResult = DialogResult.OK
    End Sub

End Class
