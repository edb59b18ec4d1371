Imports System.IO
Imports System.IO.Ports

Public Class frmMain
    Public WithEvents Cmpl As New CompilaCPx.Compila
    Private WithEvents fBusca As FormBuscaPLC
    Private WithEvents fOper As FormOperLst
    Private WithEvents EnviaPrg As New clsEnviaPrg
    Private DlgF As New DialogFind
    ''' <summary>
    ''' Stored with LF line ends only; Guardar turns them back into CRLF and writes this text
    ''' unchanged ahead of the tab lines.
    ''' </summary>
    Private Secciones As String = ""    'el fuente hasta la línea [SECTION PROGRAM] inclusive

    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        GL.frmMain = Me
        GL.NomProg = ""
        ' A missing list file gives an empty list rather than an error.
        GL.Operadoras = CargaOperadoras(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Operadoras.txt"))
        Dim P() As String = SerialPort.GetPortNames
        ' With no serial ports the label keeps its current text.
        If P.Length > 0 Then lbPuerto.Text = P(0)
    End Sub

#Region "Archivo"
    Private Sub mnAbrir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnAbrir.Click
        Dim Dlg As New OpenFileDialog
        Dlg.Filter = "Programas (*.prg)|*.prg|Todos los archivos (*.*)|*.*"
        If Dlg.ShowDialog(Me) = DialogResult.OK Then Abrir(Dlg.FileName)
    End Sub

    ''' <summary>
    ''' Carga el descriptor del PLC que nombra el fuente (CPU y ROM sin puntos, p. ej. GSM_ROM_100.DSC,
    ''' de la carpeta del fuente o del programa), luego el fuente, y muestra una pestaña por cada
    ''' número de tab de [SECTION PROGRAM].
    ''' </summary>
    Public Function Abrir(ByVal Arch As String) As Boolean
        ' The name is stored only after descriptor and source load, so a failed open leaves
        ' Guardar writing to the previously opened file.
        If Not CargaFuente(Arch) Then Return False
        GL.NomProg = Arch
        ' Normalising to LF lets the section cut and the line split below work on a single
        ' separator character.
        Dim Txt As String = File.ReadAllText(Arch, System.Text.Encoding.Default).Replace(vbCrLf, vbLf)
        Dim p As Integer = Txt.ToUpper.IndexOf("[SECTION PROGRAM]")
        Dim Prg As String = ""
        If p < 0 Then
            ' Without the header, one is appended so the next save produces a file that has it;
            ' Prg stays empty, which yields a single empty Tab 0.
            Secciones = Txt & vbLf & "[SECTION PROGRAM]" & vbLf
        Else
            ' End of the header line; if the header is the last text with no newline, p becomes
            ' the last index, Secciones takes the whole text and Prg is empty.
            p = Txt.IndexOf(vbLf, p)
            If p < 0 Then p = Txt.Length - 1
            Secciones = Txt.Substring(0, p + 1)
            Prg = Txt.Substring(p + 1)
        End If
        ' Sorted by tab number, so pages appear in ascending order whatever the order of the lines
        ' in the file.
        Dim Tabs As New SortedDictionary(Of Integer, List(Of String))
        For Each L As String In Split(Prg, vbLf)
            ' Line layout: characters 0-4 are the line number (ignored on load), 5-7 the tab
            ' number, 8 a space and the text from 9 on; e.g. "00012003 LD x" goes to tab 3 as "LD
            ' x". Lines under 8 characters are dropped, and a non-numeric tab field gives tab 0.
            If L.Length < 8 Then Continue For
            Dim nTab As Integer = Val(L.Substring(5, 3))
            If Not Tabs.ContainsKey(nTab) Then Tabs.Add(nTab, New List(Of String))
            Tabs(nTab).Add(If(L.Length > 9, L.Substring(9), ""))
        Next
        ' An empty program still gets one editable page, Tab 0.
        If Tabs.Count = 0 Then Tabs.Add(0, New List(Of String))
        tabPrg.SelectedIndex = 0    'con el foco en una pestaña posterior, Clear deja a tabPrg leer una pestaña ya quitada
        tabPrg.TabPages.Clear()
        For Each T As KeyValuePair(Of Integer, List(Of String)) In Tabs
            ' The integer key becomes the page Tag, which Guardar writes back as the tab number.
            NuevaPestaña("Tab " & T.Key.ToString, String.Join(vbCrLf, T.Value.ToArray), T.Key)
        Next
        ' NuevaPestaña selected each page as it was added, leaving the last one active; this
        ' returns to the first.
        tabPrg.SelectedIndex = 0
        lbArchivo.Text = Arch
        Me.Text = "Nodo GSM Prog - " & Path.GetFileName(Arch)
        Return True
    End Function

    Private Function CargaFuente(ByVal Arch As String) As Boolean
        ' The descriptor is looked for beside the source first, then in the program folder; if it
        ' is in neither, LoadDescriptor receives the program-folder path and its failure is
        ' reported below.
        Dim Dsc As String = Cmpl.Nombre_del_modelo(Cmpl.DetectaModeloPLC(Arch)) & "_ROM_" & Cmpl.DetectaVersBIOS(Arch).Replace(".", "") & ".DSC"
        Dim ArchDsc As String = Path.Combine(Path.GetDirectoryName(Path.GetFullPath(Arch)), Dsc)
        If Not File.Exists(ArchDsc) Then ArchDsc = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, Dsc)
        If Not Cmpl.LoadDescriptor(ArchDsc) Then
            MessageBox.Show("No se pudo cargar el descriptor " & Dsc, "Abrir", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If
        Return Cmpl.LoadFuente(Arch)
    End Function

    Private Function NuevaPestaña(ByVal Titulo As String, ByVal Texto As String, ByVal nTab As Object) As TextBox
        Dim Tp As New TabPage(Titulo)
        Dim Ed As New TextBox
        Ed.Multiline = True : Ed.ScrollBars = ScrollBars.Both : Ed.WordWrap = False : Ed.AcceptsTab = True
        Ed.HideSelection = False : Ed.Dock = DockStyle.Fill : Ed.Font = New Font("Courier New", 10)
        Ed.Text = Texto : Ed.ReadOnly = nTab Is Nothing
        Tp.Tag = nTab
        Tp.Controls.Add(Ed)
        tabPrg.TabPages.Add(Tp)
        tabPrg.SelectedTab = Tp
        Return Ed
    End Function

    ''' <summary>
    ''' Relies on the TextBox being the page's first control, as NuevaPestaña builds it.
    ''' </summary>
    Private Function Editor(ByVal Tp As TabPage) As TextBox
        Return CType(Tp.Controls(0), TextBox)
    End Function

    Private Sub mnGuardar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnGuardar.Click
        Guardar()
    End Sub

    ''' <summary>
    ''' Escribe las demás secciones tal como se leyeron y, tras [SECTION PROGRAM], cada línea de cada
    ''' pestaña como número de línea (5 dígitos), número de tab (3 dígitos), un espacio y el texto.
    ''' </summary>
    Public Function Guardar() As Boolean
        ' No file opened yet; returning False also stops Compilar.
        If GL.NomProg = "" Then Return False
        Dim S As New System.Text.StringBuilder(Secciones.Replace(vbLf, vbCrLf))
        For Each Tp As TabPage In tabPrg.TabPages
            If Tp.Tag Is Nothing Then Continue For
            Dim Lin() As String = Editor(Tp).Lines
            Dim n As Integer = Lin.Length
            ' TextBox.Lines ends in an empty element when the text ends with a newline; dropping
            ' it keeps repeated saves from growing a blank line each time.
            If n > 0 AndAlso Lin(n - 1) = "" Then n -= 1
            For i As Integer = 0 To n - 1
                ' Line numbers restart at 0 in every tab; e.g. the third line of tab 2 is written
                ' as "00002002 text". Empty lines are written as 9 characters and reload as empty
                ' lines.
                S.Append(i.ToString("D5") & CInt(Tp.Tag).ToString("D3") & " " & Lin(i) & vbCrLf)
            Next
        Next
        File.WriteAllText(GL.NomProg, S.ToString, System.Text.Encoding.Default)
        Return True
    End Function

    Private Sub mnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnSalir.Click
        Me.Close()
    End Sub
#End Region

#Region "Edición"
    Private Sub mnBuscar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnBuscar.Click, mnReemplazar.Click
        If tabPrg.SelectedTab Is Nothing Then Exit Sub
        ' One handler serves both menu items; the sender decides whether the replacement box is
        ' enabled and used.
        Dim Reempl As Boolean = sender Is mnReemplazar
        With DlgF
            .txtRepl.Enabled = Reempl
            .OK_Button.Text = If(Reempl, "Reemplazar ", "Buscar ")
            .chkMach.Visible = True : .chkIgnoraComent.Visible = True : .chkAllTab.Visible = True
            If .ShowDialog(Me) <> DialogResult.OK Or .txtSrch.Text = "" Then Exit Sub
            ' Replacement text is passed only in replace mode; Nothing means search only, while an
            ' empty replacement deletes the match.
            If Not Buscar(.txtSrch.Text, If(Reempl, .txtRepl.Text, Nothing), .chkBackward.Checked, .chkMach.Checked, .chkIgnoraComent.Checked, .chkAllTab.Checked) Then
                MessageBox.Show("No se encontró '" & .txtSrch.Text & "'", "Búsqueda", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Busca Txt desde la selección actual (sin distinguir mayúsculas) y lo selecciona; con Repl lo
    ''' reemplaza. Con Todas sigue por las demás pestañas, volviendo a la actual por el otro lado.
    ''' </summary>
    Public Function Buscar(ByVal Txt As String, ByVal Repl As String, ByVal Atras As Boolean, ByVal Palabra As Boolean, ByVal SinComent As Boolean, ByVal Todas As Boolean) As Boolean
        Dim nT As Integer = tabPrg.TabPages.Count
        Dim t0 As Integer = tabPrg.SelectedIndex
        ' With Todas the loop runs nT + 1 times, so the starting page is visited again at the end
        ' and its text on the far side of the caret is searched too.
        For k As Integer = 0 To If(Todas, nT, 0)
            ' VB Mod keeps the sign of the dividend, so nT is added before the second Mod; e.g. t0
            ' 0, k 1 backwards with 3 pages gives ((-1 Mod 3) + 3) Mod 3 = 2.
            Dim t As Integer = ((t0 + If(Atras, -k, k)) Mod nT + nT) Mod nT
            Dim Ed As TextBox = Editor(tabPrg.TabPages(t))
            Dim S As String = Ed.Text
            Dim p As Integer
            ' On the starting page the search begins after the current selection (forward) or just
            ' before it (backward), so repeating a search moves on; other pages start from their
            ' end or beginning.
            If k = 0 Then p = If(Atras, Ed.SelectionStart - 1, Ed.SelectionStart + Ed.SelectionLength) Else p = If(Atras, S.Length - 1, 0)
            Do
                If Atras Then
                    ' Math.Min keeps the start index inside the text; LastIndexOf only finds
                    ' matches lying wholly at or before that index.
                    p = If(p < 0, -1, S.LastIndexOf(Txt, Math.Min(p, S.Length - 1), StringComparison.OrdinalIgnoreCase))
                Else
                    p = If(p > S.Length, -1, S.IndexOf(Txt, p, StringComparison.OrdinalIgnoreCase))
                End If
                If p < 0 Then Exit Do
                ' A match that fails the whole-word or outside-comment test is skipped and the
                ' search continues past it.
                If (Not Palabra OrElse EsPalabra(S, p, Txt.Length)) AndAlso (Not SinComent OrElse Not EnComentario(S, p)) Then
                    tabPrg.SelectedIndex = t
                    Ed.Select(p, Txt.Length)
                    ' On a read-only page the match is only selected, and True is still returned.
                    If Repl IsNot Nothing And Not Ed.ReadOnly Then
                        Ed.Text = S.Substring(0, p) & Repl & S.Substring(p + Txt.Length)
                        ' The replaced text is selected, so a following forward search starts
                        ' after it.
                        Ed.Select(p, Repl.Length)
                    End If
                    Ed.ScrollToCaret()
                    Return True
                End If
                ' Backwards, the next window ends one character before the rejected match's last
                ' character; e.g. a 4-character match at 10 (ending at 13) gives start 12, so the
                ' next hit begins at 9 or earlier.
                p += If(Atras, Txt.Length - 2, 1)
            Loop
        Next
        Return False
    End Function

    Private Function EsPalabra(ByVal S As String, ByVal p As Integer, ByVal n As Integer) As Boolean
        ' Letters, digits and underscore count as word characters, and positions outside the text
        ' count as boundaries; e.g. "X1" inside "X10" is rejected because "0" follows.
        Dim Fuera = Function(i As Integer) i < 0 OrElse i >= S.Length OrElse Not (Char.IsLetterOrDigit(S(i)) Or S(i) = "_"c)
        Return Fuera(p - 1) And Fuera(p + n)
    End Function

    ''' <summary>
    ''' Verdadero si en la línea de la posición p hay antes una marca de comentario (; ' o (*).
    ''' </summary>
    Private Function EnComentario(ByVal S As String, ByVal p As Integer) As Boolean
        ' i is the LF ending the previous line, or -1 on the first line, so Antes is the text from
        ' the line start up to p; e.g. in "a;b" at p 2 Antes is "a;" and the match counts as a
        ' comment.
        Dim i As Integer = If(p = 0, -1, S.LastIndexOf(vbLf, p - 1))
        Dim Antes As String = S.Substring(i + 1, p - i - 1)
        Return Antes.Contains(";") Or Antes.Contains("'") Or Antes.Contains("(*")
    End Function
#End Region

#Region "Programa"
    Private Sub mnCompilar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnCompilar.Click
        Compilar()
    End Sub

    ''' <summary>
    ''' Guarda, vuelve a cargar el fuente y compila; los mensajes del compilador van a lstMsg.
    ''' </summary>
    Public Function Compilar() As Boolean
        ' Saving first makes the compiler read what is in the editors, since the source is
        ' reloaded from the file just written.
        If Not Guardar() Then Return False
        lstMsg.Items.Clear()
        If Not CargaFuente(GL.NomProg) Then Return False
        Dim R As Boolean = Cmpl.CompilarAhora(False)
        ' Detailed messages have already arrived through MsgCmpl; this adds a closing line, the
        ' compiler's last message on success or a generic error line.
        lstMsg.Items.Add(If(R, Cmpl.UltimoError.Msg, "Compilación con errores"))
        lstMsg.TopIndex = lstMsg.Items.Count - 1
        Return R
    End Function

    Private Sub Cmpl_MsgCmpl(ByVal Msg As String) Handles Cmpl.MsgCmpl
        lstMsg.Items.Add(Msg)
    End Sub

    Private Sub mnEstadistica_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnEstadistica.Click
        Dim S As String = Cmpl.AnalisisUsoInstrucciones
        ' An empty result is taken to mean nothing has been compiled yet.
        If S = "" Then
            MessageBox.Show("Compile primero el programa", "Estadística", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            NuevaPestaña("Estadística", "Instrucción" & vbTab & "Usos" & vbCrLf & S, Nothing)
        End If
    End Sub

    Private Sub mnInspEQU_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnInspEQU.Click
        Dim F As New FormInspectEqu
        LlenaEQUs(F.lstvE)
        F.Show(Me)
    End Sub

    ''' <summary>
    ''' Una fila por EQU del usuario: nombre, índice, descripción, dirección PLC, dirección Modbus,
    ''' tipo y bytes.
    ''' </summary>
    Public Sub LlenaEQUs(ByVal L As ListView)
        L.Items.Clear()
        Dim Nombres() As String = Cmpl.ListaEQUs
        For i As Integer = 0 To Nombres.Length - 1
            ' The index column is the name's position in ListaEQUs.
            Dim EQ As ClassEQU.ClassEQU.Modelo_EQU = Cmpl.BuscaEnEQU(Nombres(i))
            Dim Dir As String = EQ.Area.ToString.ToLower & EQ.Direc.ToString & If(EQ.IsBool, "." & EQ.nBit.ToString, "")
            L.Items.Add(New ListViewItem(New String() {Nombres(i), i.ToString, EQ.Desc, Dir, DirModbus(EQ),
                                                       [Enum].GetName(GetType(ClassEQU.ClassEQU.E_Talla), EQ.Talla), EQ.NumBytes.ToString}))
        Next
    End Sub

    ''' <summary>
    ''' Dirección Modbus (desde 1) de la palabra de la variable en el mapa plano V, M, I, Q, AI, AQ,
    ''' SM, TP, CT, con ".bit" para las booleanas. Ej.: AreaV 100, m3.2 da "104.2".
    ''' </summary>
    Public Function DirModbus(ByVal EQ As ClassEQU.ClassEQU.Modelo_EQU) As String
        Dim A As CompilaCPx.Compila.s_AreasSize = Cmpl.TamañoAreas
        ' Areas ordered before V in the enum get no Modbus address.
        If EQ.Area < ClassEQU.ClassEQU.Area_de_EQU.V Then Return ""
        Dim D As Integer = ClassEQU.ClassEQU.DirPlana(EQ, A.AreaV, A.AreaM, A.AreaI, A.AreaQ, A.AreaAI, A.AreaAQ, A.AreaSM, A.AreaTP, A.AreaCT) + 1
        Return D.ToString & If(EQ.IsBool, "." & EQ.nBit.ToString, "")
    End Function

    Private Sub mnDescompilar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnDescompilar.Click
        Dim Dlg As New OpenFileDialog
        Dlg.Filter = "Programas compilados (*.obj)|*.obj|Todos los archivos (*.*)|*.*"
        If Dlg.ShowDialog(Me) = DialogResult.OK Then Descompilar(Dlg.FileName)
    End Sub

    ''' <summary>
    ''' Descompila el .obj con el descriptor cargado y muestra el texto en una pestaña nueva.
    ''' </summary>
    Public Function Descompilar(ByVal Arch As String) As String
        Dim D As New clsDescompilaCP121
        D.Descriptor = Cmpl.Desc
        Dim S As String = D.Descompila(Arch)
        ' Nothing means the file was missing; text cut short at an unknown opcode is still shown.
        If S Is Nothing Then Return Nothing
        NuevaPestaña(Path.GetFileName(Arch), S, Nothing)
        For Each A As String In D.Advertencias
            lstMsg.Items.Add(A)
        Next
        Return S
    End Function
#End Region

#Region "PLC"
    Private Sub mnPuerto_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnPuerto.DropDownOpening
        ' Rebuilt on each opening so ports plugged in since appear; the current port is checked
        ' and clicking one sets the label that PreparaEnviaPrg reads.
        mnPuerto.DropDownItems.Clear()
        For Each P As String In SerialPort.GetPortNames
            Dim Mi As ToolStripMenuItem = mnPuerto.DropDownItems.Add(P)
            Mi.Checked = P = lbPuerto.Text
            AddHandler Mi.Click, Sub(s As Object, a As EventArgs) lbPuerto.Text = CType(s, ToolStripMenuItem).Text
        Next
        ' A disabled placeholder shows that no ports exist.
        If mnPuerto.DropDownItems.Count = 0 Then mnPuerto.DropDownItems.Add("(no hay puertos serie)").Enabled = False
    End Sub

    Private Sub mnBuscarPLC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnBuscarPLC.Click
        fBusca = New FormBuscaPLC
        fBusca.cmdToROM.Visible = True  'el botón "a ROM" pasa al programa el ID y el descriptor hallados
        fBusca.AutoSize = True          'Mono no escala el alto de las ventanas de herramientas
        fBusca.Show(Me)
    End Sub

    Private Sub fBusca_ID_Modelo(ByVal ID As Byte, ByVal DefROM As String) Handles fBusca.ID_Modelo
        ' The ID is stored only when the descriptor found by the search loads.
        If Cmpl.LoadDescriptor(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, DefROM)) Then
            Cmpl.IdPLC = ID
            lbPLC.Text = "PLC ID " & ID.ToString & " - " & DefROM
        Else
            MessageBox.Show("No se pudo cargar el descriptor " & DefROM, "Buscar PLC", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

    Private Sub mnInfo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnInfo.Click
        Dim F As New FormInterInfo
        F.Show(Me)
    End Sub

    Private Sub mnOperadoras_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnOperadoras.Click
        fOper = New FormOperLst
        fOper.Show(Me)
    End Sub

    Private Sub fOper_InfoDe(ByVal Pais As String, ByVal Oper As String) Handles fOper.InfoDe
        fOper.lbOper.Text = "País: " & Pais & vbCrLf & "Operadora: " & Oper
    End Sub

    Private Sub mnMonitor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnMonitor.Click
        Dim F As New frmMonitor
        F.Show(Me)
    End Sub

    Private Sub fOper_Aceptar(ByVal Pais As String, ByVal Oper As String) Handles fOper.Aceptar
        lbOperadora.Text = Pais & " - " & Oper
    End Sub

    Private Sub mnEnviarPrg_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnEnviarPrg.Click
        If Not PreparaEnviaPrg() Then Exit Sub
        Dim Dlg As New OpenFileDialog
        Dlg.Title = "Enviar programa"
        Dlg.Filter = "Imagen del nodo (*.bin)|*.bin|Todos los archivos (*.*)|*.*"
        ' Cancelling the dialog passes an empty file name to the sender.
        EnviaPrg.ArchivoEnviar = If(Dlg.ShowDialog(Me) = DialogResult.OK, Dlg.FileName, "")
        EnviaPrg.Enviar(Cmpl.TipoPLC)
    End Sub

    Private Sub mnRecibirPrg_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnRecibirPrg.Click
        If PreparaEnviaPrg() Then EnviaPrg.Recibir()
    End Sub

    ''' <summary>
    ''' Puerto de la barra de estado y baudios de programación del descriptor cargado. Un tiempo de
    ''' borrado de 512 da 20 ms de espera entre la cabecera y el programa.
    ''' </summary>
    Private Function PreparaEnviaPrg() As Boolean
        ' A zero programming baud rate is taken to mean no descriptor has been loaded.
        If Cmpl.BaudiosProg = 0 Then
            MsgBox("Cargue antes el descriptor del PLC (abra un programa o busque el PLC)", MsgBoxStyle.Exclamation)
            Return False
        End If
        EnviaPrg.PuertoSerie = lbPuerto.Text
        EnviaPrg.Baudios = Cmpl.BaudiosProg
        EnviaPrg.TiempoBorrado = 512
        EnviaPrg.Parent = Me
        Return True
    End Function

    ' Los dos eventos llegan también desde un temporizador: se atienden en el hilo de la ventana.
    Private Sub EnviaPrg_TransaccionConcluida(ByVal Msg As String, ByVal Sts As clsEnviaPrg.Modelo_situaciones) Handles EnviaPrg.TransaccionConcluida
        ' BeginInvoke returns at once; the box appears later on the window thread, with an
        ' information icon only for a successful transaction.
        BeginInvoke(Sub() MessageBox.Show(Me, Msg, "Programa del PLC", MessageBoxButtons.OK,
                                          If(Sts = clsEnviaPrg.Modelo_situaciones.Exitoso, MessageBoxIcon.Information, MessageBoxIcon.Error)))
    End Sub

    Private Sub EnviaPrg_ProgRecibido(ByVal Recibido() As Byte) Handles EnviaPrg.ProgRecibido
        ' The received bytes are captured by the lambda and written only if the user confirms a
        ' file name; the title shows the sender's last error text.
        BeginInvoke(Sub()
                        Dim Dlg As New SaveFileDialog
                        Dlg.Title = "Recibir programa: " & EnviaPrg.UltimoError
                        Dlg.Filter = "Imagen del nodo (*.bin)|*.bin|Todos los archivos (*.*)|*.*"
                        If Dlg.ShowDialog(Me) = DialogResult.OK Then File.WriteAllBytes(Dlg.FileName, Recibido)
                    End Sub)
    End Sub
#End Region
End Class
