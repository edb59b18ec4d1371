''' <summary>
''' A form that disposes itself, closing its window, when Escape is pressed; its load handler does
''' nothing.
''' </summary>
Public Class FormBigMon

    Private Sub FormBigMon_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        If e.KeyChar = ChrW(Keys.Escape) Then Me.Dispose()
    End Sub

    Private Sub FormBigMon_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load

    End Sub

End Class
