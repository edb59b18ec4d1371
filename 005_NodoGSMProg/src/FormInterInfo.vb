''' <summary>
''' Shows decoded device values on a dialog. Two text boxes hold the high and low 16-bit words of a
''' seconds count, which CalcTime turns into days, hours, minutes, seconds and years. A flags value
''' highlights one label per set bit, 0 to 12. An antenna value drives a progress bar clamped to
''' 0–31. Load must fill lbFlags and set _Ready before the flags handler can run.
''' </summary>
Public Class FormInterInfo
    Dim lbFlags As List(Of Label)
    Dim _Ready As Boolean
    Private Sub CalcTime()
        Dim secs, mins, hours, days As Int64
        Dim tmp As Int64
        Dim ss As String
        ' Combines the two words as high × 65536 + low, e.g. H=1 and L=3700 give 69236 seconds.
        tmp = txtSegH.Value_Int64
        tmp = tmp * 65536
        tmp = tmp + txtSegL.Value_Int64
        lbSeg.Text = tmp.ToString

        ' Each step peels off one unit, e.g. 69236 gives 1153 minutes and 56 seconds, then 19
        ' hours and 13 minutes, then 0 days and 19 hours.
        mins = tmp \ 60
        secs = tmp - mins * 60

        hours = mins \ 60
        mins = mins - hours * 60

        days = hours \ 24
        hours = hours - days * 24

        ss = days.ToString
        lbD.Text = ss
        ' Prefixing "00" and keeping the last two characters zero-pads the value, e.g. "005"
        ' becomes "05".
        ss = "00" + hours.ToString
        ss = ss.Substring(ss.Length - 2)
        lbH.Text = ss

        ss = "00" + mins.ToString
        ss = ss.Substring(ss.Length - 2)
        lbM.Text = ss

        ss = "00" + secs.ToString
        ss = ss.Substring(ss.Length - 2)
        lbS.Text = ss

        ' Uses floating division by a 365-day year, so leap days are ignored.
        ss = (days / 365.0).ToString("###0.000")
        lbY.Text = ss
    End Sub
    Private Sub FormInterInfo_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        If e.KeyChar = Chr(Keys.Escape) Then
            Me.Dispose()
        End If
    End Sub

    Private Sub FormInterInfo_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lbFlags = New List(Of Label)
        With lbFlags
            .Add(Label0)
            .Add(Label1)
            .Add(Label2)
            .Add(Label3)
            .Add(Label4)
            .Add(Label5)
            .Add(Label6)
            .Add(Label7)
            .Add(Label8)
            .Add(Label9)
            .Add(Label10)
            .Add(Label11)
            .Add(Label12)

        End With
        ' Setting the flag before assigning txtFlags makes that assignment refresh the labels.
        ' Earlier TextChanged events exit at the _Ready check.
        _Ready = True
        txtFlags.Text = "0"
    End Sub

    Private Sub txtFlags_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFlags.TextChanged
        Dim i As Integer
        Dim nbit As Integer

        If _Ready = False Then
            Exit Sub
        End If
        For i = 0 To 12
            ' The mask for bit i lights lbFlags(i), so list order must match bit order.
            nbit = 2 ^ i
            If (nbit And txtFlags.Value_Int32) = 0 Then
                lbFlags(i).BackColor = System.Drawing.SystemColors.Control
                lbFlags(i).ForeColor = System.Drawing.SystemColors.ControlText
                lbFlags(i).Enabled = False
                lbFlags(i).BorderStyle = Windows.Forms.BorderStyle.None
            Else
                lbFlags(i).BackColor = Color.White
                lbFlags(i).ForeColor = Color.Blue
                lbFlags(i).Enabled = True
                lbFlags(i).BorderStyle = BorderStyle.FixedSingle
            End If
        Next

    End Sub

    Private Sub txtSegH_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSegH.TextChanged
        CalcTime()
    End Sub

    Private Sub txtSegL_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSegL.TextChanged
        CalcTime()
    End Sub

    Private Sub cmdExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExit.Click
        Me.Dispose()
    End Sub

    Private Sub txtAntena_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtAntena.TextChanged
        With txtAntena
            If .Value_Int32 < 0 Then
                pgAntena.Value = 0
            ElseIf .Value_Int32 > 31 Then
                pgAntena.Value = 31
            Else
                pgAntena.Value = .Value_Int32

            End If
        End With
    End Sub
End Class
