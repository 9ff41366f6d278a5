''' <summary> A wrapper form for displaying error information </summary>
Friend Class frmError

    Inherits System.Windows.Forms.Form

    ' Constructors 
    Friend Sub New(ByVal ErrorText As String, Optional ByVal ex As Exception = Nothing)
        ' This call is required by Windows Form Designer
        InitializeComponent()

        With lblErrorText
            ' The caller's text comes first; the full exception is in the description box below.
            If ErrorText <> "" Then
                .Text = ErrorText
            ElseIf ex Is Nothing Then
                .Text = "There was an error.  An entry has been made in the error log."
            Else
                .Text = ex.Message
            End If
        End With
        If ex IsNot Nothing Then txtErrorDescription.Text = ex.ToString
        btnClose.Focus()


    End Sub

    ' Event handlers 
    Private Sub btnClose_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles btnClose.Click
        Beep()
        Me.Close()
    End Sub

    Private Sub btnCopy_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles btnCopy.Click
        txtErrorDescription.SelectAll()
        txtErrorDescription.Copy()
    End Sub

End Class
