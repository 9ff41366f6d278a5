''' <summary>
''' Asks the user to choose one of two operations, or to cancel.
''' </summary>
Public Class frmSelectOption

    Public Enum enumResult
        Button1
        Button2
        Cancel
    End Enum

    Private Result As enumResult = enumResult.Cancel

    ''' <summary>
    ''' Shows Title and Message (and Note below it, when given) with a button for each option;
    ''' closing the form any other way returns Cancel.
    ''' </summary>
    Public Shared Function SelectOption(ByVal Owner As IWin32Window, ByVal Title As String, ByVal Message As String, ByVal Note As String, ByVal Button1Text As String, ByVal Button2Text As String) As enumResult
        Using frm As New frmSelectOption
            With frm
                .Text = Title
                .lblMessage.Text = Message
                .lblNote.Text = Note
                .btnOption1.Text = Button1Text
                .btnOption2.Text = Button2Text
                .ShowDialog(Owner)
                Return .Result
            End With
        End Using
    End Function

    Private Sub btnOption_Click(sender As Object, e As EventArgs) Handles btnOption1.Click, btnOption2.Click
        Result = If(sender Is btnOption1, enumResult.Button1, enumResult.Button2)
        Me.DialogResult = DialogResult.OK
    End Sub

End Class
