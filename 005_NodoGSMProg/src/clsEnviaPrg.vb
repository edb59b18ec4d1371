Public Class clsEnviaPrg

    Private WithEvents COM As IO.Ports.SerialPort
    Private WithEvents Tmr As Timers.Timer
    Private WithEvents TmrDmr As Timers.Timer
    Public Event TransaccionConcluida(ByVal Msg As String, ByVal Sts As Modelo_situaciones)
    Public Event ProgRecibido(ByVal Recibido() As Byte)

    Public Sub New()
        COM = New IO.Ports.SerialPort
        With COM
            .WriteBufferSize = 16400
            .ReadBufferSize = 16400
            .DataBits = 8
            .Parity = IO.Ports.Parity.Even
            ' DiscardNull and ReceivedBytesThreshold keep their defaults, False and 1 (Mono's setters
            ' throw NotImplementedException). A threshold of 1 makes DataReceived fire on the first
            ' byte. This keeps the idle counter reset while data flows.
            .StopBits = IO.Ports.StopBits.Two
        End With

        LC.ModoPuerto = New List(Of S_ModoPuerto)

        ' Tmr runs from construction onward. Its handler acts only in Recibiendo or RtaTx.
        Tmr = New Timers.Timer(100)
        Tmr.AutoReset = True
        Tmr.Start()
        TmrDmr = New Timers.Timer(100)
        TmrDmr.AutoReset = True
        ' Placeholder 16-byte header until PreparaParaEnvio or PreparaParaRecibir supplies the
        ' real one.
        LC.Hdr = New Byte(15) {}
    End Sub

    Public Property ArchivoEnviar As String
        Get
            Return LC.ArchivoEnviar
        End Get
        Set(value As String)
            LC.ArchivoEnviar = value
        End Set
    End Property

    Public Property PuertoSerie As String
        Get
            Return LC.ComPort
        End Get
        Set(ByVal Value As String)
            LC.ComPort = Value
        End Set
    End Property

    Public ReadOnly Property PuertosSerie As String()
        Get
            Return IO.Ports.SerialPort.GetPortNames()
        End Get
    End Property

    Public Property Baudios As Integer
        Get
            Return LC.Baudios
        End Get
        Set(ByVal Value As Integer)
            LC.Baudios = Value
        End Set
    End Property

    Public ReadOnly Property UltimoError As String
        Get
            Return LC.UltimoError
        End Get
    End Property

    Public Property NumPrimerosByteOmitidos As Integer
        Get
            Return LC.PrimerosByteOmitidos
        End Get
        Set(ByVal Value As Integer)
            LC.PrimerosByteOmitidos = Value
        End Set
    End Property

    Public Property Parent As Windows.Forms.Form
        Get
            Return LC.Parent
        End Get
        Set(ByVal Value As Windows.Forms.Form)
            LC.Parent = Value
        End Set
    End Property

    Public Property TiempoBorrado As Integer
        Get
            Return LC.TiempoBorrado
        End Get
        Set(ByVal Value As Integer)
            LC.TiempoBorrado = Value
        End Set
    End Property

    Public Property ModoPuerto(ByVal Md As S_ModoPuerto) As Object
        Get
            Return LC.ModoPuerto
        End Get
        Set(ByVal Value As Object)
            LC.ModoPuerto = Value
        End Set
    End Property

    Public Function Enviar(ByVal ModeloPLC As String, _
                           Optional ByVal RecalculaCRC As Boolean = False, _
                           Optional ByVal OtroID As Byte = 0) As Boolean
        Dim req As clsCPGSM
        ' Only Enviando and Recibiendo are rejected. A send still waiting for its reply (RtaTx or
        ' RecuperandoRta) does not block a new call.
        If LC.ProcesoEnCurso = Modelo_ProcesoEnCurso.Enviando Then
            LC.UltimoError = "Hay un envío en proceso"
            RaiseEvent TransaccionConcluida(LC.UltimoError, Modelo_situaciones.Enviando)
            Return False
        End If
        If LC.ProcesoEnCurso = Modelo_ProcesoEnCurso.Recibiendo Then
            LC.UltimoError = "Hay una recepción en curso"
            RaiseEvent TransaccionConcluida(LC.UltimoError, Modelo_situaciones.Recibiendo)
            Return False
        End If


        If LC.ArchivoEnviar = "" Or Not IO.File.Exists(LC.ArchivoEnviar) Then
            LC.UltimoError = "No se halla el archivo a enviar: " & LC.ArchivoEnviar
            RaiseEvent TransaccionConcluida(LC.UltimoError, Modelo_situaciones.SinArchivo)
            Return False
        End If

        With COM
            If Not .IsOpen Then
                Try
                    ' PortName is set only while the port is closed, because SerialPort throws if
                    ' it is changed on an open port.
                    .PortName = LC.ComPort
                    .Open()
                Catch ex As Exception
                    LC.UltimoError = "No se puede abrir el puerto " & LC.ComPort.ToString
                    RaiseEvent TransaccionConcluida(LC.UltimoError, Modelo_situaciones.ErrorCom)
                    Return False
                End Try
            End If
            .BaudRate = LC.Baudios
            .BreakState = False
            .Encoding = System.Text.Encoding.Default
            .Handshake = IO.Ports.Handshake.None
        End With
        LC.ProcesoEnCurso = Modelo_ProcesoEnCurso.Enviando
        ' The close command of an earlier unanswered send would close the port during the waits below.
        LC.CmdTmr = E_CMD_timer.Nada
        req = New clsCPGSM
        req.PreparaParaEnvio(LC.ArchivoEnviar, 0, RecalculaCRC, OtroID)
        LC.PRG = req.PRG
        LC.Hdr = req.Header

        With COM
            ' The transfer runs 8N1, overriding the Even/Two set in the constructor. The timeout
            ' at the end of Enviar assumes 10 bits per byte.
            .Parity = IO.Ports.Parity.None
            .StopBits = IO.Ports.StopBits.One
        End With

        If Not COM.IsOpen Then
            Try
                COM.ReadTimeout = 32000
                COM.WriteTimeout = 32000
                COM.Open()
            Catch ex As Exception
                LC.UltimoError = "No se pudo usar el puerto " & COM.PortName & vbCrLf & ex.Message
                LC.ProcesoEnCurso = Modelo_ProcesoEnCurso.Libre
                RaiseEvent TransaccionConcluida(LC.UltimoError, Modelo_situaciones.PuertoOcupado)
                Return False
            End Try
        End If
        ' DTR and RTS are raised and held for the 100 ms wait below before the header is written.
        ' The header comments describe this as the boot pulse on those lines.
        COM.DiscardInBuffer()
        COM.DtrEnable = True
        COM.RtsEnable = True

        ' WAIT RECEPCION 
        'Se pone PC en estado RECEPCION, se escucha.

        TmrDmr.Interval = 100
        TmrDmr.Start()
        Dim SdTmr As Integer

        ' This busy-wait ends only because TmrDmr_Elapsed sets Enabled to False when it first
        ' runs. The handler must keep doing that, or this loop never exits.
        While TmrDmr.Enabled
        End While


        ' HACE BOOT DEL MODULO CON PULSO EN LA ENTRADA DTR O RTS.
        'Se envia el HEADER para entrar al BOOT. 

        Try
            ' On a write failure the port is closed and False returned, and no
            ' TransaccionConcluida event is raised.
            COM.Write(LC.Hdr, 0, LC.Hdr.Length)
        Catch ex As Exception
            COM.Close()
            GC.Collect()
            LC.ProcesoEnCurso = Modelo_ProcesoEnCurso.Libre
            LC.UltimoError = "No se pudo usar el puerto " & COM.PortName & vbCrLf & ex.Message
            Return False
        End Try

        ' WAIT RECEPCION.
        'Se pone PC en estado de RECEPCION. Tcmp=50 ms, espera Te. 

        SdTmr = LC.TiempoBorrado / 512 * 12560
        ' Worked example for the erase wait: TiempoBorrado = 512 gives 12560 above, 13 here after
        ' rounding to Integer, and 20 ms after the 50 % margin below. Timers.Timer rejects an
        ' interval of zero, so a small TiempoBorrado waits 1 ms.
        SdTmr = SdTmr / 1000
        SdTmr = SdTmr + SdTmr / 2
        TmrDmr.Interval = Math.Max(SdTmr, 1)
        TmrDmr.Enabled = True

        ' ENVIA TRANSFERENCIA PC ESTADO RECEPCION  A NODOGSM.

        'Se pone PC a espera de recepción. Eventualmente se recibe el ECO y luego RESPUESTA, 
        'pero no es esperado por el Visual Basic. Se envia Download para escribir el OBJ en 
        'Flash desde 0x4000, el comando borra primero 12K a partir de 0x4200, y graba los 12K 

        While TmrDmr.Enabled
        End While

        ' Should the port have been closed during the waits, it is reopened and DTR/RTS are raised
        ' again before the transfer.
        If Not COM.IsOpen Then
            COM.Open()
            COM.DtrEnable = True
            COM.RtsEnable = True
        End If

        'Flash desde 0x4000, el comando borra primero 12K a partir de 0x4200, y graba los 12K
        'ENVIO CONTENIDO DEL ARCHIVO OBJETO A PUERTO SERIE.

        'Condición: El puerto debe estar abierto, y en modo ENVIO.
        '***********
        ' Se construye el SALUDO y se envia
        '***********
        'El mensaje envió es: 0x01 0x04 0xff 0x02 PRG-low PRG-hi  TAMARCH-low TAMARCH-hi ERR-CRC-low ERR-CRC-hi, donde el 0xff es el ID del CPU y 0x02 el modo de 
        'envio al CPU (ENVIA CODOGSM), PRG es la dirección inicial que se
        'pondrá el programa. TAMARCH es el tamaño del programa, y ErrorCRC es el CRC que debe
        'dar el programa para que el CPU lo acepte. MLDC es el calculado a partir del 6to. byte del PRG.

        '***********
        ' Se transfiere el archivo a Puerto serial
        '***********
        Dim f As New frmPgB
        f.PgB.Maximum = LC.PRG.Length
        f.PgB.Value = 0
        f.Show()
        For SdTmr = 0 To LC.PRG.Length - 1
            COM.BaseStream.WriteByte(LC.PRG(SdTmr))
            ' The progress bar updates every 16 bytes (indices 15, 31, ...), so it can stop up to
            ' 15 short of Maximum.
            If (SdTmr And &HF) = &HF Then
                f.PgB.Value = SdTmr
            End If
        Next
        ' Waits for the driver to drain before discarding input. DoEvents keeps the progress form
        ' painting meanwhile.
        While COM.BytesToWrite > 0
            Application.DoEvents()
        End While
        ' Drops what arrived during the transfer, so the reply parser sees only later bytes.
        COM.DiscardInBuffer()
        ' Tmr adds 1 every 100 ms and gives up at 16. Starting at -4 allows 20 ticks (about 2 s)
        ' for the module to answer after the last byte.
        LC.TicsUltimoRx = -4

        f.Dispose()

        ' Si el modulo responde se pone PC en modo recepción y se espera Te.
        ' El CPU debe recibir un echo del objeto y una respuesta "FA A5 A5" (OK) o "FA A0 A0" (error) 

        Tmr.Start()
        LC.ProcesoEnCurso = Modelo_ProcesoEnCurso.RtaTx

        'Se actualiza la variable de estado para que la subrutina de timer sepan que hacer al 
        'final del tic.
        LC.CmdTmr = E_CMD_timer.Cerrar_puerto_y_liberar
        ' Allows 10 bits per byte (8N1 after the switch above) plus 500 ms. For example, 12288
        ' bytes at 9600 baud gives 12800 + 500 = 13300 ms.
        TmrDmr.Interval = LC.PRG.Length * 10000 / COM.BaudRate + 500
        TmrDmr.Enabled = True
        LC.UltimoError = ""
        Return True

    End Function

    Public Function Recibir() As Boolean
        Dim req As clsCPGSM

        If LC.ProcesoEnCurso = Modelo_ProcesoEnCurso.Enviando Then
            LC.UltimoError = "Hay un envío en proceso"
            RaiseEvent TransaccionConcluida(LC.UltimoError, Modelo_situaciones.Enviando)
            Return False
        End If
        If LC.ProcesoEnCurso = Modelo_ProcesoEnCurso.Recibiendo Then
            LC.UltimoError = "Hay una recepción en curso"
            RaiseEvent TransaccionConcluida(LC.UltimoError, Modelo_situaciones.Recibiendo)
            Return False
        End If

        'Si es modo de recepción, hay que enviar el título de solicitud de programa 
        'y luego hay que ponerse a recibir.
        'La solicitud de programa al CPU debe ser de 5 bytes 0x01 0x04 0x00 0x20 CRC.
        LC.TicsUltimoRx = -13
        req = New clsCPGSM
        req.PreparaParaRecibir(1)
        LC.Hdr = req.Header
        LC.iRx = 0

        If Not COM.IsOpen Then
            With COM
                .PortName = LC.ComPort
                .BaudRate = LC.Baudios
                .Parity = IO.Ports.Parity.None
                .StopBits = IO.Ports.StopBits.One
            End With

            Try
                COM.Open()
            Catch ex As Exception
                LC.UltimoError = "No se pudo usar el puerto " & COM.PortName & vbCrLf & ex.Message
                RaiseEvent TransaccionConcluida(LC.UltimoError, Modelo_situaciones.PuertoOcupado)
                Return False
            End Try
        End If
        COM.DiscardInBuffer()
        COM.DtrEnable = True
        COM.RtsEnable = True
        LC.ProcesoEnCurso = Modelo_ProcesoEnCurso.Recibiendo
        ' The close command of an earlier unanswered send would close the port mid-reception.
        LC.CmdTmr = E_CMD_timer.Nada
        Try
            COM.Write(LC.Hdr, 0, LC.Hdr.Length)
        Catch ex As Exception
            COM.Close()
            GC.Collect()
            LC.ProcesoEnCurso = Modelo_ProcesoEnCurso.Libre
            LC.UltimoError = "No se pudo usar el puerto " & COM.PortName & vbCrLf & ex.Message
            Return False
        End Try

        ' TicsUltimoRx was set to -13, so the module has 29 ticks (about 2.9 s) to start sending
        ' before the silence check can fire.
        Tmr.Start()
        Return True
    End Function

    Private Sub GetDatosRecibidos()
        Dim R() As Byte
        Dim Suma As Byte
        Dim Cnt As Integer
        Dim i, j As Integer
        Dim r1() As Byte
        Dim msg As String
        Dim Resp() As Byte
        Dim ec As Integer
        Dim req As clsCPGSM

        ' A call with nothing in progress just drains the input.
        If LC.ProcesoEnCurso = Modelo_ProcesoEnCurso.Libre Then
            If COM.IsOpen Then COM.DiscardInBuffer()
            Exit Sub
        End If
        ' A closed port records the error but raises no event.
        If Not COM.IsOpen Then
            LC.UltimoError = "Falla de comunicación: respuesta no recibida o fuera de tiempo"
            Exit Sub
        End If

        Select Case LC.ProcesoEnCurso
            Case Modelo_ProcesoEnCurso.RtaTx

                LC.ProcesoEnCurso = Modelo_ProcesoEnCurso.RecuperandoRta
                ' r1 gets one more element than the bytes read. The last element stays zero and is
                ' counted by the length check below.
                ReDim r1(COM.BytesToRead)
                For i = 0 To COM.BytesToRead - 1 Step 1
                    r1(i) = COM.ReadByte()
                Next i
                LC.ProcesoEnCurso = Modelo_ProcesoEnCurso.Libre
                COM.Close()
                GC.Collect()

                If r1.GetLength(0) < 16 Then
                    LC.UltimoError = "No hay respuesta o falla de comunicación"
                    RaiseEvent TransaccionConcluida(LC.UltimoError, Modelo_situaciones.SinRta)
                Else
                    Cnt = r1.GetLength(0) - 17
                    ' A frame has 01 at j+1, 03 at j+2 and 20 at j+4. The 16 bytes j+1..j+16 must
                    ' XOR to zero. A header match with a bad XOR keeps the scan going.
                    For j = 0 To Cnt Step 1
                        'Si está la palabra Eco y la Respuesta modo download
                        If r1(j + 1) = &H1 And r1(j + 2) = &H3 And r1(j + 4) = &H20 Then
                            ' Llegó toda la respuesta
                            ' Buscar el CRC a partir de 9no de r1() que debe ser la DIR del programa.
                            Suma = 0
                            For i = j + 1 To j + 16
                                Suma = Suma Xor r1(i)
                            Next i
                            If Suma = 0 Then
                                ' Byte j+5 = AA means success. Otherwise byte j+6 holds the
                                ' module's error code.
                                If r1(j + 5) = &HAA Then
                                    LC.UltimoError = "Programa enviado exitosamente"
                                    RaiseEvent TransaccionConcluida(LC.UltimoError, Modelo_situaciones.Exitoso)
                                Else
                                    Select Case r1(j + 6)
                                        Case &HE0
                                            LC.UltimoError = "Falla comunicación a nivel UART"
                                        Case &HE1
                                            LC.UltimoError = "El programa recibido no da CRC"
                                        Case &HE2
                                            LC.UltimoError = "Se ha agotado el tiempo para recibir el programa"
                                        Case &HE3
                                            LC.UltimoError = "El programa es demasiado largo"
                                        Case Else
                                            LC.UltimoError = "Falló el envío del programa: no se puede interpretar la respuesta"
                                    End Select
                                    RaiseEvent TransaccionConcluida(LC.UltimoError, Modelo_situaciones.ErrEnvio)

                                End If
                                ' Only the first frame that passes is reported. Leaving the Select
                                ' skips the "No hay respuesta" fallback.
                                Exit Select
                            End If
                        End If
                    Next j
                    LC.UltimoError = "No hay respuesta"
                    RaiseEvent TransaccionConcluida(LC.UltimoError, Modelo_situaciones.SinRta)
                End If

            Case Modelo_ProcesoEnCurso.Recibiendo

                ' TERMINA DE RECIBIR EL ARCHIVO
                ReDim R(COM.BytesToRead - 1)
                Debug.Print(COM.BytesToRead)
                ' Le doy un segundo para que termine.
                COM.ReadTimeout = 1000
                Try
                    COM.Read(R, 0, COM.BytesToRead)
                    ' Mono's SerialPort has no buffer of its own (ReadBufferSize is unused) and a pty
                    ' holds 4095 bytes, so what did not fit is read as the port refills.
                    Threading.Thread.Sleep(100)
                    Do While COM.BytesToRead > 0
                        i = R.Length
                        ReDim Preserve R(i + COM.BytesToRead - 1)
                        ReDim Preserve R(i + COM.Read(R, i, R.Length - i) - 1)
                        Threading.Thread.Sleep(100)
                    Loop
                Catch ex As Exception
                    COM.Close()
                    GC.Collect()
                    LC.ProcesoEnCurso = Modelo_ProcesoEnCurso.Libre
                    MessageBox.Show(ex.Message, "Error recepción", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End Try

                LC.ProcesoEnCurso = Modelo_ProcesoEnCurso.Libre
                COM.DtrEnable = False
                COM.RtsEnable = False
                COM.Close()
                GC.Collect()

                ' Empty when BytesToRead was zero at the ReDim above.
                If R.Length <= 0 Then
                    LC.UltimoError = "No se ha recibido"
                    RaiseEvent TransaccionConcluida(LC.UltimoError, Modelo_situaciones.SinRta)
                    Exit Sub
                End If

                ' A short reply is passed on whole when its CRC checks; else its failure is reported.
                If R.Length < 16 Then
                    msg = "Bytes recibidos " & R.Length.ToString
                    req = New clsCPGSM
                    If Not req.VerificaCRC(R) Then
                        Beep()
                        msg = "Recibido no da CRC"
                        LC.UltimoError = msg
                        RaiseEvent TransaccionConcluida(msg, Modelo_situaciones.ErrorCom)
                        Exit Select
                    End If
                    LC.RecibidoBin = R

                Else
                    ' This is the echo of the request header. When it is found at ec, the program
                    ' starts 15 bytes later. For example, 100 bytes with ec = 0 give 85 bytes
                    ' copied from index 15. If there is no echo, the whole buffer is kept.
                    Resp = {&H1, &H4, &H0, &H20, &H17}
                    ec = clsModBus.ModBus1.BuscaEco(R, Resp, 0)
                    If ec = -1 Then

                        LC.RecibidoBin = New Byte(R.Length - 1) {}
                        Array.Copy(R, 0, LC.RecibidoBin, 0, R.Length)
                    Else
                        LC.RecibidoBin = New Byte(R.Length - 16 - ec) {}
                        Array.Copy(R, ec + 15, LC.RecibidoBin, 0, R.Length - ec - 15)
                    End If
                    msg = "Bytes recibidos " & LC.RecibidoBin.Length.ToString
                End If

                ' TERMINA DE RECIBIR EL ARCHIVO

                LC.UltimoError = msg
                RaiseEvent ProgRecibido(LC.RecibidoBin)

            Case Modelo_ProcesoEnCurso.RecuperandoRta
                Debug.Print(LC.ProcesoEnCurso)
            Case Else
                Debug.Print(LC.ProcesoEnCurso)
                Beep()
                LC.ProcesoEnCurso = Modelo_ProcesoEnCurso.Libre
        End Select
    End Sub

    ''' <summary>
    ''' This runs on a secondary thread. Only states that wait for data reset the idle counter. In
    ''' every other state, including Enviando, incoming bytes are discarded.
    ''' </summary>
    Private Sub COM_DataReceived(ByVal sender As Object, _
                                ByVal e As System.IO.Ports.SerialDataReceivedEventArgs _
                                ) Handles COM.DataReceived
        'Muy Importante: hay 2 ticks de timer seguidos ahora 32 ms y luego 8 ms ?????
        ' Mientras llegan datos rebajo el contador de tics del timer
        If Not COM.IsOpen Then Exit Sub
        Select Case LC.ProcesoEnCurso
            Case Modelo_ProcesoEnCurso.RecuperandoRta
                LC.TicsUltimoRx = 0
            Case Modelo_ProcesoEnCurso.Recibiendo
                LC.TicsUltimoRx = 0
            Case Modelo_ProcesoEnCurso.RtaTx
                LC.TicsUltimoRx = 0
            Case Else
                'ESTAMOS EN MEDIO DE ALGO RADIO....
                ' PERO NO PODEMOS RECIBIR: BORRAR y SEGUIR!
                If COM.IsOpen Then COM.DiscardInBuffer()
        End Select
    End Sub

    ''' <summary>
    ''' Any UART error frees the state so a new operation can start. The port is left as it is.
    ''' </summary>
    Private Sub COM_ErrorReceived(ByVal sender As Object, _
                                  ByVal e As System.IO.Ports.SerialErrorReceivedEventArgs _
                                  ) Handles COM.ErrorReceived
        LC.UltimoError = "Error de comunicación: " & e.EventType.ToString
        LC.ProcesoEnCurso = Modelo_ProcesoEnCurso.Libre
        RaiseEvent TransaccionConcluida(LC.UltimoError, Modelo_situaciones.ErrorCom)
    End Sub

    Private Sub Tmr_Elapsed(ByVal sender As Object, _
                            ByVal e As System.Timers.ElapsedEventArgs _
                            ) Handles Tmr.Elapsed
        Dim ex As Exception
        ' Timers.Timer raises Elapsed on pool threads, and ticks can overlap. The lock serialises
        ' the tick counter and the close logic.
        SyncLock Tmr
            LC.TicsUltimoRx += 1
            If LC.ProcesoEnCurso = Modelo_ProcesoEnCurso.Recibiendo _
                    Or LC.ProcesoEnCurso = Modelo_ProcesoEnCurso.RtaTx Then
                ' DataReceived resets the counter. Reaching 16 ticks of 100 ms means about 1.6 s
                ' of silence. Pending bytes are parsed once here; both timers stop so the port is
                ' not closed under the parser.
                If LC.TicsUltimoRx >= 16 Then
                    'si, No hubo recepcion en los ultimos N tics. Cerrar.
                    LC.TicsUltimoRx = 0
                    If COM.BytesToRead > 0 Then
                        Tmr.Stop()
                        TmrDmr.Stop()
                        LC.CmdTmr = E_CMD_timer.Nada
                        ' It frees the state and closes the port before its events, so an operation
                        ' started from them keeps its own.
                        GetDatosRecibidos()
                    Else
                        LC.ProcesoEnCurso = Modelo_ProcesoEnCurso.Libre
                        Try
                            COM.Close()
                        Catch ex
                        End Try
                        RaiseEvent TransaccionConcluida("No hay respuesta", Modelo_situaciones.SinRta)
                    End If
                End If
            End If
        End SyncLock

    End Sub

    Private Sub TmrDmr_Elapsed(ByVal sender As Object, _
                               ByVal e As System.Timers.ElapsedEventArgs _
                               ) Handles TmrDmr.Elapsed
        'De esta manera me aseguro que espera a que TERMINE la subrutina para llamar
        'de nuevo al timer.
        TmrDmr.Enabled = False
        Dim ex As Exception

        Select Case LC.CmdTmr

            Case E_CMD_timer.Cerrar_puerto_y_liberar
                If COM.IsOpen Then
                    ' In RecuperandoRta the parser is still reading, so the port stays open. Both
                    ' early exits leave CmdTmr unchanged, so the next TmrDmr tick runs this branch
                    ' again.
                    If LC.ProcesoEnCurso = Modelo_ProcesoEnCurso.RecuperandoRta Then
                        Exit Sub
                    End If
                    If LC.ProcesoEnCurso = Modelo_ProcesoEnCurso.RtaTx Then
                        RaiseEvent TransaccionConcluida("No hay respuesta", Modelo_situaciones.SinRta)
                        Exit Sub
                    End If

                    Try
                        LC.ProcesoEnCurso = Modelo_ProcesoEnCurso.Libre
                        COM.Close()
                        GC.Collect()
                    Catch ex
                    End Try
                End If
                LC.CmdTmr = E_CMD_timer.Nada
        End Select

    End Sub

    Private Enum Modelo_ProcesoEnCurso
        Libre
        Enviando
        Recibiendo
        RtaTx
        RecuperandoRta
    End Enum
    Private Enum E_CMD_timer
        Nada
        Cerrar_puerto_y_liberar
    End Enum
    Public Enum Modelo_situaciones
        Recibiendo
        Enviando
        PuertoOcupado
        SinArchivo
        ErrorCom
        Exitoso
        SinRta
        ErrEnvio
        Enviado
        Recibido
    End Enum
    Public Structure S_ModoPuerto
        Dim Paridad As String
        Dim StopBits As String
        Dim Largo As String
        Dim nPort As Integer
    End Structure
    Private Structure Modelo_locales
        Dim ComPort As String
        Dim Baudios As Integer
        Dim Hdr() As Byte
        Dim PRG() As Byte
        Dim i As Integer
        Dim PrimerosByteOmitidos As Integer
        Dim ArchivoEnviar As String
        Dim UltimoError As String
        Dim ProcesoEnCurso As Modelo_ProcesoEnCurso
        Dim TicsUltimoRx As Integer
        Dim RecibidoBin() As Byte
        Dim iRx As Integer
        Dim CmdTmr As E_CMD_timer
        Dim Parent As Windows.Forms.Form
        Dim TiempoBorrado As Integer
        Dim ModoPuerto As List(Of S_ModoPuerto)
    End Structure
    Private LC As Modelo_locales

End Class
