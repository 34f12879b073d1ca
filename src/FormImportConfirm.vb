''' <summary>
''' Reports the user's choice as Yes or No through the form's DialogResult; when the form is shown
''' with ShowDialog, setting it closes the form and returns that value.
''' </summary>
Public Class FormImportConfirm

    Private Sub YesButton_Click(sender As Object, e As EventArgs) Handles YesButton.Click

        Me.DialogResult = DialogResult.Yes
    End Sub

    Private Sub NoButton_Click(sender As Object, e As EventArgs) Handles NoButton.Click
        Me.DialogResult = DialogResult.No

    End Sub

End Class
