''' <summary>
''' Asks for a numeric value in a NumericUpDown that can switch between decimal and hexadecimal
''' display through a check box. Enter and Escape, pressed either in the value box or at form level,
''' trigger the OK and Cancel buttons, whose click handlers hold no code. On focus the current value
''' is highlighted so typing replaces it.
''' </summary>
Public Class frmInputMonVal

    Private Sub nmValor_GotFocus(sender As Object, e As System.EventArgs) Handles nmValor.GotFocus
        ' The selection length is taken from the decimal text of Value.
        nmValor.Select(0, nmValor.Value.ToString.Length)
    End Sub

    Private Sub nmValor_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles nmValor.KeyPress
        If e.KeyChar = Chr(Keys.Enter) Then
            Me.cmdOK.PerformClick()
        End If
        If e.KeyChar = Chr(Keys.Escape) Then
            Me.cmdCancel.PerformClick()
        End If
    End Sub

    Private Sub nmValor_ValueChanged(sender As Object, e As System.EventArgs) Handles nmValor.ValueChanged

    End Sub

    ''' <summary>
    ''' Before toggling Hexadecimal, the value is copied into a temporary NumericUpDown with the
    ''' same Minimum and Maximum. It is then written back, so the number is kept across the display
    ''' change, and the temporary control is disposed afterwards.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(sender As Object, e As System.EventArgs) Handles CheckBox1.CheckedChanged
        Dim val As New NumericUpDown
        val.Minimum = nmValor.Minimum
        val.Maximum = nmValor.Maximum
        val.Value = nmValor.Value
        If CheckBox1.Checked Then
            nmValor.Hexadecimal = True
        Else
            nmValor.Hexadecimal = False
        End If
        nmValor.Value = val.Value
        val.Dispose()
    End Sub

    Private Sub cmdCancel_Click(sender As System.Object, e As System.EventArgs) Handles cmdCancel.Click

    End Sub

    Private Sub frmInputMonVal_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        If e.KeyChar = Chr(Keys.Escape) Then
            Me.cmdCancel.PerformClick()
        End If
        If e.KeyChar = Chr(Keys.Enter) Then
            Me.cmdOK.PerformClick()
        End If
    End Sub

    Private Sub cmdOK_Click(sender As System.Object, e As System.EventArgs) Handles cmdOK.Click

    End Sub
End Class
