''' <summary>
''' Monitor: lee por turno los ítems de la lista con un solo ModBus1 y escribe entre lecturas el
''' valor pedido (clsMonitor.Wr). Los eventos de ModBus1 llegan en hilos de timer y pasan al de la
''' ventana con BeginInvoke.
''' </summary>
Public Class frmMonitor
    ''' <summary>
    ''' One instance carries both reads and writes, so only one request may be outstanding at a
    ''' time, and Esperando enforces that.
    ''' </summary>
    Private WithEvents MB As New clsModBus.ModBus1
    Private Mon As New clsMonitor
    Private BigMon As FormBigMon
    ''' <summary>
    ''' Set in tmrMon_Tick after each send and cleared by Recibido, Escrito, Fallo or
    ''' cmdDetener_Click. While it is set, ticks send nothing, and once it is cleared any late
    ''' answer is dropped.
    ''' </summary>
    Private Esperando As Boolean        'Pedido enviado, a la espera de respuesta o error
    ''' <summary>
    ''' Taken from WrPendiente when the request is sent, so a write queued by Escribir while a read
    ''' is in flight does not make the read's answer look like a write confirmation.
    ''' </summary>
    Private Escribiendo As Boolean      'El pedido en curso es la escritura pendiente
    ''' <summary>
    ''' Counters compare with &gt;, so an item is marked on its fourth consecutive failure: retry
    ''' counts 1, 2 and 3 pass, and 4 exceeds 3.
    ''' </summary>
    Private Const MaxReint As Integer = 3   'Reintentos antes de marcar el ítem con error

    Private Sub frmMonitor_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        ' The combo index is used directly as an E_Tipo_a_leer value here and in cmdAgregar_Click,
        ' so the combo entries must follow the enum order.
        cbTipo.SelectedIndex = clsMonitor.E_Tipo_a_leer.Word
    End Sub

    Private Sub cmdAgregar_Click(sender As System.Object, e As System.EventArgs) Handles cmdAgregar.Click
        Dim it As clsMonitor.S_ItemLeer
        it.Dir = nmDir.Value : it.Tipo = cbTipo.SelectedIndex : it.nBit = nmBit.Value
        Mon.AddItem(it)
        ' Rows are appended and cleared together with Mon's items, so row index equals item index.
        ' Muestra relies on this and writes the value into column 4.
        lvItems.Items.Add(New ListViewItem(New String() {(Mon.Count - 1).ToString, it.Dir.ToString, it.Tipo.ToString,
                                                         If(it.Tipo = clsMonitor.E_Tipo_a_leer.Bit, it.nBit.ToString, ""), ""}))
    End Sub

    Private Sub cmdBorrar_Click(sender As System.Object, e As System.EventArgs) Handles cmdBorrar.Click
        Mon.ClearItems()
        lvItems.Items.Clear()
    End Sub

    Private Sub cmdIniciar_Click(sender As System.Object, e As System.EventArgs) Handles cmdIniciar.Click
        ' A zero rate means no PLC descriptor has been loaded yet.
        If GL.frmMain.Cmpl.BaudiosMon = 0 Then
            MsgBox("Cargue antes el descriptor del PLC (abra un programa o busque el PLC)", MsgBoxStyle.Exclamation)
            Exit Sub
        End If
        Iniciar(GL.frmMain.lbPuerto.Text, GL.frmMain.Cmpl.BaudiosMon, GL.frmMain.Cmpl.IdPLC)
    End Sub

    Public Sub Iniciar(ByVal Puerto As String, ByVal Baudios As Integer, ByVal ID As Byte)
        MB.PuertoN = Puerto : MB.Baudios = Baudios : MB.Paridad = IO.Ports.Parity.None : MB.StopBits = 1
        ' Each start polls again from item 0 with cleared read retries.
        Mon.IdPLC = ID : Mon.i = 0 : Mon.Reintentos = 0
        ' Clears any request left pending from a previous run so the first tick can send.
        Esperando = False
        tmrMon.Start()
        cmdIniciar.Enabled = False : cmdDetener.Enabled = True : cmdBorrar.Enabled = False
    End Sub

    ''' <summary>
    ''' Detiene el sondeo y libera el puerto. Lo que llegue después se descarta.
    ''' </summary>
    Private Sub cmdDetener_Click(sender As System.Object, e As System.EventArgs) Handles cmdDetener.Click
        tmrMon.Stop()
        ' With Esperando cleared, Recibido, Escrito and Fallo all return at their first check, so
        ' answers that arrive later change nothing.
        Esperando = False
        MB.ReleaseCOM()
        cmdIniciar.Enabled = True : cmdDetener.Enabled = False : cmdBorrar.Enabled = True
    End Sub

    Private Sub frmMonitor_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Stops the timer and releases the port before MB is disposed.
        cmdDetener_Click(Me, e)
        MB.Dispose()
    End Sub

    Private Sub cmdDisplay_Click(sender As System.Object, e As System.EventArgs) Handles cmdDisplay.Click
        If BigMon Is Nothing OrElse BigMon.IsDisposed Then BigMon = New FormBigMon
        ' nmRow picks the row whose value Muestra also copies into the big display.
        If lvItems.SelectedIndices.Count > 0 Then BigMon.nmRow.Value = lvItems.SelectedIndices(0)
        BigMon.Show(Me)
    End Sub

    Private Sub lvItems_DoubleClick(sender As Object, e As System.EventArgs) Handles lvItems.DoubleClick
        If lvItems.SelectedIndices.Count = 0 Then Exit Sub
        Dim n As Integer = lvItems.SelectedIndices(0)
        Dim f As New frmInputMonVal
        ' Bounds follow the item type: Bit 0 to 1, Word the signed 16-bit range, DWord the signed
        ' 32-bit range. Any other type sets only a minimum and 3 decimals.
        Select Case Mon(n).Tipo
            Case clsMonitor.E_Tipo_a_leer.Bit : f.nmValor.Maximum = 1
            Case clsMonitor.E_Tipo_a_leer.Word : f.nmValor.Minimum = Short.MinValue : f.nmValor.Maximum = Short.MaxValue
            Case clsMonitor.E_Tipo_a_leer.DWord : f.nmValor.Minimum = Integer.MinValue : f.nmValor.Maximum = Integer.MaxValue
            Case Else : f.nmValor.Minimum = Integer.MinValue : f.nmValor.DecimalPlaces = 3
        End Select
        If f.ShowDialog(Me) = DialogResult.OK Then Escribir(n, f.nmValor.Value)
        f.Dispose()
    End Sub

    ''' <summary>
    ''' Deja en cola la escritura del ítem n; se envía entre dos lecturas.
    ''' </summary>
    Public Sub Escribir(ByVal n As Integer, ByVal Valor As Decimal)
        Dim W As clsMonitor.S_ItemEscribir
        W.nItem = n : W.Val = Valor : W.Dir = Mon(n).Dir : W.nBit = Mon(n).nBit : W.Tipo = Mon(n).Tipo
        ' There is a single write slot, so a newer write that has not been sent yet replaces the
        ' queued one, and its retry count starts at 0.
        Mon.Wr = W : Mon.ReintEscr = 0 : Mon.WrPendiente = True
    End Sub

    Private Sub tmrMon_Tick(sender As System.Object, e As System.EventArgs) Handles tmrMon.Tick
        ' The timer only sets the pace; no new request goes out until the previous one is settled.
        If Esperando Or Mon.Count = 0 Then Exit Sub
        Dim K As clsModBus.ModBus1.Modelo_Estados_Lectura
        ' A pending write takes priority over reads and is resent on each tick until it is
        ' confirmed or discarded. Mon.i is left alone, so reading resumes at the same item.
        Escribiendo = Mon.WrPendiente
        If Escribiendo Then
            Dim W As clsMonitor.S_ItemEscribir = Mon.Wr
            Select Case W.Tipo
                Case clsMonitor.E_Tipo_a_leer.Bit : K = MB.Wr4xBit(Mon.IdPLC, W.Dir, W.nBit, W.Val <> 0)
                ' The mask keeps the low 16 bits, so a negative value is sent as two's complement:
                ' -2 becomes &HFFFE, which is 65534.
                Case clsMonitor.E_Tipo_a_leer.Word : K = MB.Wr4x(Mon.IdPLC, W.Dir, CInt(W.Val) And &HFFFF)
                Case clsMonitor.E_Tipo_a_leer.DWord : K = MB.Wr4xBytes(Mon.IdPLC, W.Dir, BitConverter.GetBytes(CInt(W.Val)))
                Case Else : K = MB.Wr4xBytes(Mon.IdPLC, W.Dir, BitConverter.GetBytes(CSng(W.Val)))
            End Select
        Else
            ' Wraps past the last item, and also covers a list that has become shorter than the
            ' saved index.
            If Mon.i >= Mon.Count Then Mon.i = 0
            ' Un Bit se lee como coil (el bit nBit del registro Dir); DWord y Flt ocupan dos
            ' registros, el primero con la palabra baja.
            Dim it As clsMonitor.S_ItemLeer = Mon(Mon.i)
            If it.Tipo = clsMonitor.E_Tipo_a_leer.Bit Then
                ' Example: Dir 3 with nBit 5 gives (3-1)*16+5+1 = 38, a single read of coil 38 in
                ' area x0.
                K = MB.Leer(Mon.IdPLC, (it.Dir - 1) * 16 + it.nBit + 1, 1, clsModBus.ModBus1.AreasModBus.x0)
            Else
                ' Relies on enum order: every type from DWord upward takes two registers.
                K = MB.Leer(Mon.IdPLC, it.Dir, If(it.Tipo >= clsMonitor.E_Tipo_a_leer.DWord, 2, 1), clsModBus.ModBus1.AreasModBus.x4)
            End If
        End If
        ' Set even when sending failed, so that Fallo passes its own guard and counts the failure
        ' as a retry.
        Esperando = True
        ' Status 9 gets its own message; every other status is shown by its enum name.
        If K <> clsModBus.ModBus1.Modelo_Estados_Lectura.Frame_Sent Then Fallo(If(K = 9, "puerto no disponible", K.ToString))
    End Sub

    ''' <summary>
    ''' Texto del valor leído según el tipo del ítem.
    ''' </summary>
    Public Shared Function Valor(ByVal it As clsMonitor.S_ItemLeer, ByVal data() As Short) As String
        Select Case it.Tipo
            Case clsMonitor.E_Tipo_a_leer.Bit : Return (data(0) And 1).ToString
            Case clsMonitor.E_Tipo_a_leer.Word : Return data(0).ToString
        End Select
        Dim B(3) As Byte
        ' On a little-endian machine, data {1, 2} gives bytes 01 00 02 00, so a DWord reads as
        ' 2*65536+1 = 131073.
        BitConverter.GetBytes(data(0)).CopyTo(B, 0) : BitConverter.GetBytes(data(1)).CopyTo(B, 2)
        If it.Tipo = clsMonitor.E_Tipo_a_leer.DWord Then Return BitConverter.ToInt32(B, 0).ToString
        Return BitConverter.ToSingle(B, 0).ToString
    End Function

    Private Sub Muestra(ByVal n As Integer, ByVal Txt As String, ByVal Err As Boolean)
        lvItems.Items(n).SubItems(4).Text = Txt
        lvItems.Items(n).ForeColor = If(Err, Color.Red, SystemColors.WindowText)
        If BigMon IsNot Nothing AndAlso Not BigMon.IsDisposed AndAlso BigMon.nmRow.Value = n Then BigMon.lbDisp.Text = Txt
    End Sub

    Private Sub Recibido(ByVal data() As Short)
        If Not Esperando Or Escribiendo Then Exit Sub
        Esperando = False : Mon.Reintentos = 0
        ' Mon.i still points at the item that was sent, because only Recibido and Fallo move it.
        Muestra(Mon.i, Valor(Mon(Mon.i), data), False)
        Mon.i += 1
    End Sub

    Private Sub Escrito()
        If Not Esperando Or Not Escribiendo Then Exit Sub
        Esperando = False : Mon.WrPendiente = False
    End Sub

    ''' <summary>
    ''' Un pedido sin respuesta válida se repite; pasados MaxReint reintentos el ítem queda marcado
    ''' (o la escritura se descarta) y el sondeo sigue con el siguiente.
    ''' </summary>
    Private Sub Fallo(ByVal Causa As String)
        ' A single request can raise more than one failure event, and only the first one is
        ' counted.
        If Not Esperando Then Exit Sub
        Esperando = False
        If Escribiendo Then
            Mon.ReintEscr += 1
            ' Below the limit the write stays pending and the next tick resends it. On the fourth
            ' failure the write is dropped and its row turns red.
            If Mon.ReintEscr > MaxReint Then Mon.WrPendiente = False : Muestra(Mon.Wr.nItem, "Error al escribir (" & Causa & ")", True)
        Else
            Mon.Reintentos += 1
            ' The index does not advance until retries are exhausted, so the same item is asked
            ' for again.
            If Mon.Reintentos > MaxReint Then Mon.Reintentos = 0 : Muestra(Mon.i, "Error (" & Causa & ")", True) : Mon.i += 1
        End If
    End Sub

#Region "En MB (hilos de timer)"
    Private Sub AlUI(ByVal d As [Delegate], ParamArray a() As Object)
        Try
            ' BeginInvoke does not block the timer thread. The IsDisposed check and the catch
            ' cover a window that is closing or already closed.
            If Not IsDisposed Then BeginInvoke(d, a)
        Catch ex As InvalidOperationException   'ventana cerrada entre tanto
        End Try
    End Sub
    Private Sub MB_Recibido4x(ByVal data() As Short, ByVal nRxBytes As Integer) Handles MB.Recibido4x
        AlUI(New Action(Of Short())(AddressOf Recibido), New Object() {data})
    End Sub
    Private Sub MB_Recibido0x(ByVal data() As Byte, ByVal nRxBytes As Integer) Handles MB.Recibido0x
        ' Only the first reply byte is kept; Valor takes bit 0 of it as the single coil that was
        ' requested.
        AlUI(New Action(Of Short())(AddressOf Recibido), New Object() {New Short() {data(0)}})
    End Sub
    Private Sub MB_RtdoEscrit(ByVal Rtdo As Boolean) Handles MB.RtdoEscrit
        If Rtdo Then AlUI(New Action(AddressOf Escrito))
    End Sub
    Private Sub MB_ErrorComunicacion(ByVal nRxBytes As Integer, ByVal RxBytes() As Byte, ByVal Causa As clsModBus.ModBus1.Enu_Causa_Error) Handles MB.ErrorComunicacion
        AlUI(New Action(Of String)(AddressOf Fallo), Causa.ToString)
    End Sub
    Private Sub MB_ErrorCRC(ByVal nRxBytes As Integer, ByVal RxBytes() As Byte) Handles MB.ErrorCRC
        AlUI(New Action(Of String)(AddressOf Fallo), "CRC")
    End Sub
#End Region
End Class
