''' <summary>
''' Runs a small search dialog: OK and Cancel each set DialogResult before closing, so the caller
''' can tell which button ended it; on load, the search box takes focus and selects its text, so
''' typing replaces it.
''' </summary>
Public Class DialogFind
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub DialogFind_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        txtSrch.Focus()
        txtSrch.SelectAll()
    End Sub
End Class
