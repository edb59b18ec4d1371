Imports System.IO
Imports Nodo_GSM_Prog

' The program's jobs as its main window sets them going (under Xvfb: the windows are really created).
' The search for the PLC talks to the device stand-in of NodoFixture (ModBusTests.vb).
Public Class ProgramTests
    Implements IClassFixture(Of NodoFixture), IDisposable
    ''' <summary>
    ''' The example programs and their descriptor files are expected next to the test binaries.
    ''' </summary>
    Private Shared ReadOnly Bin As String = AppDomain.CurrentDomain.BaseDirectory
    ''' <summary>
    ''' The directory is deleted and rebuilt for every test, so edits and compiled files from one
    ''' test never reach the next.
    ''' </summary>
    Private ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "ProgramTests")
    ''' <summary>
    ''' xUnit builds a new instance per test, so each test has its own main window.
    ''' </summary>
    Private ReadOnly F As New frmMain

    Public Sub New()
        If Directory.Exists(Dir) Then Directory.Delete(Dir, True)
        Directory.CreateDirectory(Dir)
        ' The paths keep their subfolder in Bin, but every file lands flat in Dir.
        For Each A As String In {"Ejemplos/Ejemplo_GSM.prg", "GSM_ROM_100.DSC", "Ejemplos/Ejemplo_CP121.prg", "CP121_ROM_100.DSC"}
            File.Copy(Path.Combine(Bin, A), Path.Combine(Dir, Path.GetFileName(A)))
        Next
        F.Show() ' Load: GL.frmMain, the operators, the first serial port
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Closing the form before disposing it runs its closing logic and frees the serial port
        ' for the next test.
        F.Close() : F.Dispose()
    End Sub

    Private ReadOnly Property Prg As String
        Get
            Return Path.Combine(Dir, "Ejemplo_GSM.prg")
        End Get
    End Property

    Private Function Ed(i As Integer) As TextBox
        ' The editor is the first control in each tab page.
        Return CType(F.tabPrg.TabPages(i).Controls(0), TextBox)
    End Function

    ' Line of the editor where the selection starts.
    Private Function LineaSel() As Integer
        Dim E As TextBox = Ed(F.tabPrg.SelectedIndex)
        ' Counting the line feeds before SelectionStart gives a 0-based line number.
        Return E.Text.Substring(0, E.SelectionStart).Count(Function(c) c = vbLf)
    End Function

    ''' <summary>
    ''' Message pumping keeps the windows and the search form working while the condition is polled;
    ''' the wait ends when it holds or the time runs out, without failing.
    ''' </summary>
    Private Sub Espera(Cond As Func(Of Boolean), Segundos As Integer)
        Dim Fin As Date = Now.AddSeconds(Segundos)
        Do Until Cond() OrElse Now > Fin
            Application.DoEvents() : Threading.Thread.Sleep(10)
        Loop
    End Sub

    <Fact>
    Public Sub Abrir_muestra_un_tab_por_numero_y_Guardar_conserva_el_fuente()
        Assert.False(F.Guardar()) ' nothing open yet
        Dim Orig As String = File.ReadAllText(Prg)
        Assert.True(F.Abrir(Prg))
        Assert.Equal(Prg, GL.NomProg)
        ' This program opens in two tabs, and the first one is selected.
        Assert.Equal(2, F.tabPrg.TabCount)
        Assert.Equal(0, F.tabPrg.SelectedIndex)
        Assert.Equal("; Ejemplo GSM: aviso por SMS al abrir la puerta", Ed(0).Lines(0))
        ' The second tab holds the routine's two lines, split on tabs as in the file.
        Assert.Equal({"AVISO" & vbTab & "SMS" & vbTab & """SALDO"", 1", vbTab & "RET"}, Ed(1).Lines)
        Assert.True(F.Guardar())
        ' Saving without an edit writes back exactly the file that was read.
        Assert.Equal(Orig, File.ReadAllText(Prg))

        Ed(1).Text &= vbCrLf & vbTab & "END"
        F.Guardar()
        Dim S As String = File.ReadAllText(Prg)
        ' Everything before the first "00000000 " numbered line is kept as it was.
        Assert.StartsWith(Orig.Substring(0, Orig.IndexOf("00000000 ")), S)
        ' Each saved line is prefixed with an 8-digit number and a space, and the added END
        ' follows RET as a new numbered line.
        Assert.EndsWith("00001001 " & vbTab & "RET" & vbCrLf & "00002001 " & vbTab & "END" & vbCrLf, S)

        ' Another source opened with the focus in the second tab: its tabs are shown, Tab 0 selected
        F.tabPrg.SelectedIndex = 1 : F.Activate() : Ed(1).Focus()
        Assert.True(F.Abrir(Path.Combine(Dir, "Ejemplo_CP121.prg")))
        Assert.Equal(0, F.tabPrg.SelectedIndex)
        ' The window title shows the open file's name.
        Assert.Equal("Nodo GSM Prog - Ejemplo_CP121.prg", F.Text)
    End Sub

    <Fact>
    Public Sub Buscar_y_Reemplazar_con_sus_opciones()
        F.Abrir(Prg)
        ' The arguments after the replacement are: backward, whole word, ignore comments, and all
        ' tabs.
        Assert.True(F.Buscar("puerta", Nothing, False, False, False, False))
        Assert.Equal(0, LineaSel()) ' in the comment
        Ed(0).Select(0, 0)
        ' The search restarts from the top because the selection was reset to 0.
        Assert.True(F.Buscar("puerta", Nothing, False, False, True, False))
        Assert.Equal(1, LineaSel()) ' comments ignored: INICIO LD PUERTA
        ' The lowercase search finds SIRENA, so case does not matter.
        Assert.True(F.Buscar("sirena", Nothing, False, True, False, False))
        Assert.Equal(6, LineaSel()) ' SET SIRENA
        ' The search continues after the current selection.
        Assert.True(F.Buscar("sirena", Nothing, False, True, False, False))
        Assert.Equal(8, LineaSel()) ' whole word: T_SIRENA on line 7 is skipped
        Assert.True(F.Buscar("sirena", Nothing, True, True, False, False))
        Assert.Equal(6, LineaSel()) ' backward
        Assert.Equal("SIRENA", Ed(0).SelectedText)

        ' RET exists only in the second tab, so a search limited to the first fails.
        Assert.False(F.Buscar("RET", Nothing, False, True, False, False))
        Assert.True(F.Buscar("RET", Nothing, False, True, False, True)) ' all tabs
        Assert.Equal(1, F.tabPrg.SelectedIndex)
        ' Going backward over all tabs wraps around to the same match in the second tab.
        Assert.True(F.Buscar("ret", Nothing, True, True, False, True)) ' backward through the tabs, back to itself
        Assert.Equal(1, LineaSel())

        F.tabPrg.SelectedIndex = 0 : Ed(0).Select(0, 0)
        ' With whole word set, only the standalone SIRENA is replaced.
        Assert.True(F.Buscar("SIRENA", "BOCINA", False, True, False, False))
        Assert.Equal(vbTab & "SET" & vbTab & "BOCINA", Ed(0).Lines(6))
        Assert.Equal(vbTab & "TON" & vbTab & "T_SIRENA, 30", Ed(0).Lines(7))
        ' With nothing found, Buscar returns False even with all tabs searched.
        Assert.False(F.Buscar("NOEXISTE", "X", False, False, False, True))
    End Sub

    <Fact>
    Public Sub Compilar_estadistica_EQUs_y_descompilar()
        F.Abrir(Prg)
        ' The decompiler knows no TEXTO operand: SMS leaves the program
        F.Buscar("SMS" & vbTab & """PUERTA"", 2", "MOV" & vbTab & "1, NIVEL", False, False, False, True)
        F.Buscar("SMS" & vbTab & """SALDO"", 1", "MOV" & vbTab & "2, NIVEL", False, False, False, True)
        ' Compilar returns True on success and writes the .obj next to the source.
        Assert.True(F.Compilar())
        Dim Msgs As String() = F.lstMsg.Items.Cast(Of String).ToArray
        Assert.Contains("Compilando...", Msgs)
        Assert.StartsWith("28 líneas compiladas", Msgs.Last)
        Assert.True(File.Exists(Path.Combine(Dir, "Ejemplo_GSM.obj")))
        ' After the two SMS lines become MOVs, the usage report starts with MOV counted 9 times.
        Assert.StartsWith("MOV" & vbTab & vbTab & vbTab & "9" & vbCrLf, F.Cmpl.AnalisisUsoInstrucciones)

        Dim D As String = F.Descompilar(Path.Combine(Dir, "Ejemplo_GSM.obj"))
        Assert.Contains("LD i0.0", D)
        Assert.Contains("MOV 2, v10", D)
        Assert.Equal(D, CType(F.tabPrg.SelectedTab.Controls(0), TextBox).Text)

        ' The export is written to MyDocuments under the program's name with .xls.
        Dim Xls As String = Path.Combine(My.Computer.FileSystem.SpecialDirectories.MyDocuments, "Ejemplo_GSM.xls")
        File.Delete(Xls)
        Using I As New FormInspectEqu
            I.Show() ' an empty list, no row selected: nothing to export or copy
            I.cmdExpXls.PerformClick() : I.cmdExpClp.PerformClick() : I.cmdSel2Clip.PerformClick()
            ' The export to Xls creates the file even when there is nothing to put in it.
            Assert.Empty(File.ReadAllText(Xls)) : File.Delete(Xls)
            F.LlenaEQUs(I.lstvE)
            Dim Fila = Function(n As Integer) I.lstvE.Items(n).SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text).ToArray
            ' The columns are name, EQU number, comment, operand, address, type and a last field.
            Assert.Equal({"NIVEL", "1", "Nivel del tanque", "v10", "11", "INT", "2"}, Fila(1))
            Dim A = F.Cmpl.TamañoAreas
            ' The address of PUERTA is AreaV + AreaM + 1, bit 0, so the inputs come after the V
            ' and M areas.
            Assert.Equal({"PUERTA", "5", "Contacto de puerta", "i0.0", (A.AreaV + A.AreaM + 1).ToString & ".0", "BOOL", "2"}, Fila(5))
            ' The address of tp0 follows every area from V through SM.
            Assert.Equal((A.AreaV + A.AreaM + A.AreaI + A.AreaQ + A.AreaAI + A.AreaAQ + A.AreaSM + 1).ToString, Fila(7)(4)) ' tp0

            I.cmdExpXls.PerformClick()
            Dim L As String() = File.ReadAllLines(Xls)
            ' The export has one line per row, with no header.
            Assert.Equal(8, L.Length)
            ' The exported line has the name, the address and the comment, with an apostrophe
            ' before the comment.
            Assert.Equal("NIVEL" & vbTab & "11" & vbTab & "'Nivel del tanque", L(1))
            I.cmdExpClp.PerformClick()
            ' The clipboard copy is the same text, ending with a final CRLF.
            Assert.Equal(String.Join(vbCrLf, L) & vbCrLf, Clipboard.GetText)
        End Using

        Ed(0).Text &= vbCrLf & "OTRA" & vbTab & "FOO" & vbTab & "v1"
        Assert.False(F.Compilar())
        Msgs = F.lstMsg.Items.Cast(Of String).ToArray
        ' The unknown line reports an error tagged Lin_28_0.
        Assert.Contains(Msgs, Function(m) m.StartsWith("Lin_28_0"))
        ' A failed compile ends its messages with "Compilación con errores".
        Assert.Equal("Compilación con errores", Msgs.Last)
    End Sub

    <Fact>
    Public Sub Buscar_PLC_por_broadcast_y_por_ID_carga_su_descriptor()
        ' The port menu's items exist only after its dropdown has been opened.
        F.mnPuerto.ShowDropDown()
        F.mnPuerto.DropDownItems.Cast(Of ToolStripItem).First(Function(i) i.Text = "/dev/ttyUSB" & NodoFixture.N).PerformClick()
        Assert.Equal("/dev/ttyUSB" & NodoFixture.N, F.lbPuerto.Text)
        ' The PLC is searched once by broadcast and once by ID.
        For Each PorID As Boolean In {False, True}
            F.mnBuscarPLC.PerformClick()
            Dim B As FormBuscaPLC = F.OwnedForms.OfType(Of FormBuscaPLC).Last
            B.opPorID.Checked = PorID
            B.cbIDs.SelectedIndex = NodoFixture.ID - 2 ' from the ID before the node's
            B.cmdBuscar.PerformClick()
            ' The search runs without blocking, and cmdToROM is enabled once it has finished; the
            ' wait gives it up to 20 s.
            Espera(Function() B.cmdToROM.Enabled, 20)
            Dim Lineas As String() = B.lstRtdo.Items.Cast(Of String).ToArray
            Assert.Contains("*   ID = " & NodoFixture.ID, Lineas)
            Assert.Contains("*   Modelo: GSM", Lineas)
            Assert.Contains("*   Definición ROM base prog.: 1.00", Lineas)
            ' Clearing these values first makes it certain that cmdToROM is what sets them.
            F.Cmpl.IdPLC = 0 : F.Cmpl.TipoPLC = ""
            B.cmdToROM.PerformClick()
            Assert.Equal(NodoFixture.ID, F.Cmpl.IdPLC)
            Assert.Equal("GSM", F.Cmpl.TipoPLC)
            ' The loaded descriptor is the GSM_ROM_100.DSC file copied into Dir.
            Assert.Equal("PLC ID " & NodoFixture.ID & " - GSM_ROM_100.DSC", F.lbPLC.Text)
        Next
    End Sub

    <Fact>
    Public Sub Operadoras_informacion_y_cada_ventana_con_sus_imagenes()
        F.mnOperadoras.PerformClick()
        Dim O As FormOperLst = F.OwnedForms.OfType(Of FormOperLst).Last
        Dim Opers = GL.Operadoras.Select(Function(x) x.Oper.ToLower).ToList
        ' Every image key after the first names an operator in GL.Operadoras, in lowercase.
        For Each K As String In O.imlOpers.Images.Keys.Cast(Of String).Skip(1) ' after the blank one
            Assert.Contains(K, Opers)
        Next
        Dim Nd As TreeNode = O.trvOp.Nodes("Chile").Nodes("Entel PCS")
        O.trvOp.SelectedNode = Nd
        Assert.Equal("País: Chile" & vbCrLf & "Operadora: Entel PCS", O.lbOper.Text)
        Assert.Equal("entel pcs", Nd.ImageKey) ' its logo, selected or not
        Assert.Equal("entel pcs", Nd.SelectedImageKey)
        ' A pixel in image 9 has alpha 0, so that image is blank.
        Assert.Equal(0, CType(O.imlOpers.Images(9), Drawing.Bitmap).GetPixel(8, 8).A) ' blank: transparent
        O.cmdAcept.PerformClick()
        Assert.Equal("Chile - Entel PCS", F.lbOperadora.Text)
        ' Accepting closes and disposes the operator form.
        Assert.True(O.IsDisposed)

        F.mnInfo.PerformClick()
        ' The information window opens exactly once, as an owned form.
        Assert.Single(F.OwnedForms.OfType(Of FormInterInfo))

        ' Every form reads its .resx: images of the keys and counts its designer names
        For Each T In {(GetType(FormBuscaPLC), 5), (GetType(FormInspectEqu), 4), (GetType(FormOperLst), 3),
                       (GetType(frmInputMonVal), 2), (GetType(DialogFind), 0), (GetType(FormInterInfo), 0), (GetType(FormBigMon), 0)}
            Using X As Form = CType(Activator.CreateInstance(T.Item1), Form)
                X.Show()
                ' The image list is the one on the first button-type control that has a list.
                Dim Il As ImageList = X.Controls.Cast(Of Control).Select(Function(c) TryCast(c, ButtonBase)?.ImageList).FirstOrDefault(Function(i) i IsNot Nothing)
                Assert.Equal(T.Item2, If(Il Is Nothing, 0, Il.Images.Count))
            End Using
        Next
        Using Dl As New DialogFind
            ' The picture box image is 23 by 24 pixels.
            Assert.Equal(New Drawing.Size(23, 24), Dl.PictureBox1.Image.Size)
        End Using
    End Sub
End Class
