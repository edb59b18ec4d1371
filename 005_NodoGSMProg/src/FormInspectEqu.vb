' Shows a list of entries and exports them as tab-separated text, either to a .xls file in My
' Documents or to the clipboard, or copies one selected row. Every export path builds its rows
' through MakeLine, so the checkboxes set at the time of export decide which columns go out. Rows
' whose text starts with "--- " pass through unchanged. A progress bar and a status label report
' each export.
Option Strict On
Imports System.IO

Public Class FormInspectEqu

    Private Sub FormInspectEqu_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        If e.KeyChar = ChrW(Keys.Escape) Then
            Me.Dispose()
        End If
    End Sub

    Private Sub FormInspectEqu_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub cmdExit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdExit.Click
        Me.Dispose()
    End Sub

    Private Sub cmdExpXls_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdExpXls.Click

        'Exportación directa a Excel. Este formato crea conflicto si ya existe abierto
        Dim Path As String
        Dim FileName As String
        Dim sr As StreamWriter
        Dim cad As String

        ' Maximum is Count-1 because pb1.Value takes the loop index, which ends at Count-1;
        ' Math.Max keeps it at 0 for an empty list, e.g. 5 items give Maximum 4 and values 0 to 4.
        pb1.Maximum = Math.Max(lstvE.Items.Count - 1, 0)

        pb1.Value = 0
        lbInf.Text = ""

        Path = My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\"
        ' Only the bare name of the path in GL.NomProg is kept, with .xls added, e.g.
        ' "C:\d\prog.nod" becomes "prog.xls".
        FileName = IO.Path.GetFileNameWithoutExtension(IO.Path.GetFileName(GL.NomProg)) & ".xls"

        If File.Exists(Path & FileName) Then
            If MessageBox.Show("El archivo " & FileName & " ya existe" & vbCr & vbLf & "¿Quiere reemplazarlo?", "Reemplazar", MessageBoxButtons.YesNo, MessageBoxIcon.Question) _
            = Windows.Forms.DialogResult.No Then Exit Sub
        End If

        ' False overwrites any existing file; the content is plain tab-separated text written in
        ' the system default encoding, not a real workbook.
        sr = New StreamWriter(Path & FileName, False, System.Text.Encoding.Default)
        For Ix As Integer = 0 To lstvE.Items.Count - 1
            cad = MakeLine(Ix)
            sr.WriteLine(cad)
            pb1.Value = Ix
        Next
        sr.Close()
        lbInf.Text = "Exportado a " & FileName & " en Mis documentos"
    End Sub

    Private Sub cmdExpClp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdExpClp.Click

        'Copia la lista al portapapeles
        Dim cad As String
        Dim Acu As String = ""

        pb1.Maximum = Math.Max(lstvE.Items.Count - 1, 0)

        pb1.Value = 0
        lbInf.Text = ""

        For Ix As Integer = 0 To lstvE.Items.Count - 1
            cad = MakeLine(Ix)
            Acu &= cad & vbCrLf
            pb1.Value = Ix
        Next
        ' Clipboard.SetText throws on an empty string, which an empty list would produce.
        If Acu <> "" Then Clipboard.SetText(Acu)
        lbInf.Text = "Lista de variablex copiada al portapapeles"
    End Sub

    Private Sub lstvE_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstvE.SelectedIndexChanged
        ' The event also fires when the selection is cleared, leaving no index to read.
        If lstvE.SelectedIndices.Count = 0 Then Exit Sub
        txtSelItm.Text = MakeLine(lstvE.SelectedIndices(0))
        lbInf.Text = "Item fila " & lstvE.SelectedIndices(0).ToString
    End Sub

    Private Sub chkDesc_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkDesc.CheckedChanged
        ' The comment prefix is only used together with the description column.
        chkComent.Enabled = chkDesc.Checked
    End Sub

    Private Function MakeLine(ByVal Ix As Integer) As String
        Dim cad As String

        If Ix < 0 Then Return Nothing
        cad = lstvE.Items(Ix).Text
        ' Rows starting with "--- " are exported as their text alone, ignoring every checkbox.
        If lstvE.Items(Ix).Text.StartsWith("--- ") Then Return cad

        ' Sub-items go out in the order 1, 3, 4, 5, 6, with the description (sub-item 2) always
        ' last; e.g. with index and description checked, row "A" with index "3" and description
        ' "foo" gives "A", tab, "3", tab, "foo".
        If chkIndex.Checked Then cad &= vbTab & lstvE.Items(Ix).SubItems(1).Text
        If chkDir.Checked Then cad &= vbTab & lstvE.Items(Ix).SubItems(3).Text
        If chkMB.Checked Then cad &= vbTab & lstvE.Items(Ix).SubItems(4).Text
        If chkTipo.Checked Then cad &= vbTab & lstvE.Items(Ix).SubItems(5).Text
        If chkBytes.Checked Then cad &= vbTab & lstvE.Items(Ix).SubItems(6).Text
        If chkDesc.Checked Then
            cad &= vbTab
            ' The comment text is joined to the description with no separator between them.
            If chkComent.Checked Then cad &= txtComent.Text
            cad &= lstvE.Items(Ix).SubItems(2).Text
        End If

        Return cad
    End Function

    Private Sub cmdSel2Clip_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSel2Clip.Click
        If txtSelItm.Text <> "" Then Clipboard.SetText(txtSelItm.Text)
    End Sub

    Private Sub mnCopiarNombreEqu_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnCopiarNombreEqu.Click
        If lstvE.SelectedIndices.Count = 0 Then Exit Sub
        Clipboard.SetText(lstvE.Items(lstvE.SelectedIndices(0)).Text)
    End Sub

    Private Sub cmsLstEQU_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmsLstEQU.Opening
        ' Copying the name needs a selected row, so the item is disabled when nothing is selected.
        If lstvE.SelectedIndices.Count = 0 Then
            mnCopiarNombreEqu.Enabled = False
        Else
            mnCopiarNombreEqu.Enabled = True
        End If

    End Sub
End Class
