' Holds the frame-level machinery. CfgCom opens the port, WrCom writes, and PackRd builds the
' fixed 8-byte request frames. ProcesarRx runs when tmrByte signals a silent line: it takes the
' received bytes, skips an echo of the sent frame, checks the CRC and raises the event that
' matches GL.Sts.COM. UnPack turns read replies into Recibido0x or Recibido4x data. _Ocupado keeps
' ProcesarRx from running twice at once and makes COM_DataReceived ignore bytes while it runs.
Partial Public Class ModBus1

    ''' <summary>
    ''' The port is opened and configured only if it is closed, which is why callers close it when
    ''' NuevaCfg is set. A failure to configure or open the port clears the busy flags.
    ''' </summary>
    Private Function CfgCom() As Boolean
        Try
            If Not COM.IsOpen Then
                COM.BaudRate = GL.COM.Baudios
                COM.Parity = GL.COM.Paridad
                COM.StopBits = GL.COM.StopBits
                COM.DataBits = 8
                COM.PortName = "COM" & GL.COM.Puerto.ToString
                ' A threshold of 1 raises DataReceived for every byte, which COM_DataReceived
                ' relies on to restart tmrByte after each byte.
                COM.ReceivedBytesThreshold = 1
                COM.DiscardNull = False
                COM.ReadBufferSize = 600
                COM.WriteBufferSize = 260
                COM.DtrEnable = True
                Try
                    COM.Open()

                Catch ex As Exception
                    GL.Sts.EnviandoPaq = False
                    GL.Sts.EsperandoRta = False
                    GL.Sts.COM = Modelo_Sts_Comunicacion.Libre
                    Return False
                End Try
            End If
            Return True
        Catch ex As Exception
            GL.Sts.EnviandoPaq = False
            GL.Sts.EsperandoRta = False
            GL.Sts.COM = Modelo_Sts_Comunicacion.Libre
            Return False
        End Try
    End Function

    'Funciones de Lectura/Escritura

    Private Function WrCom(ByVal C() As Byte, ByVal Z As Integer) As Boolean

        Try
            ' The write timeout is 2 seconds. A failed or timed-out write returns False and is
            ' otherwise swallowed.
            COM.WriteTimeout = 2000
            COM.Write(C, Z, C.Length)
            GL.Sts.Comunicando = eComunicando.Comunicando
            Return True
        Catch 'Error al escribir un puerto
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds an 8-byte request: ID, a function code chosen by Area, address high then low, count
    ''' or value high then low, and the CRC high then low. For example, ID 1, Direc 1, Cant 2 in
    ''' area x4 gives 01 03 00 00 00 02 followed by the CRC. For reads P(4) stays 0, so only the low
    ''' byte of Cant is sent. Area Indefinido leaves the function code at 0.
    ''' </summary>
    Private Function PackRd(ByVal Id As Byte, ByVal Direc As UInt16, ByVal Cant As UInt16, Area As AreasModBus) As Byte()
        Dim P(7) As Byte
        P(0) = Id
        P(2) = (Direc >> 8) And &HFF
        P(3) = Direc And &HFF
        P(4) = 0
        P(5) = Cant And &HFF
        Select Case Area
            Case AreasModBus.x0
                P(1) = &H1
            Case AreasModBus.x1
                P(1) = &H2
            Case AreasModBus.x3
                P(1) = &H4
            Case AreasModBus.x4
                P(1) = &H3
            Case AreasModBus.Wx0
                P(1) = &H5
            Case AreasModBus.Wx4
                P(1) = &H6
                P(4) = (Cant >> 8) And &HFF
            ' DeviceIdent replaces the address bytes with MEI type 0x0E and code 1 and puts the
            ' object id in P(4). P(5) takes Cant, which is 0 when called from
            ' DeviceIdentification.
            Case AreasModBus.DeviceIdent
                P(1) = &H2B
                P(2) = &HE
                P(3) = &H1
                P(4) = &HFF And Direc
        End Select
        Dim crc16 As New clsCRC16
        Dim crc16Union16 As UInt16
        crc16Union16 = crc16.CRC16(P, 6, 0)
        GL.Sts.UltimoTxCRC = crc16Union16
        P(7) = crc16Union16 And &HFF
        P(6) = (crc16Union16 >> 8) And &HFF
        Array.Copy(P, GL.Sts.UltimoTxParc, 4)
        GL.Sts.UltimoTxLen = P.Length
        Return P
    End Function

    ''' <summary>
    ''' Expected data bytes in a register read reply: two per register.
    ''' </summary>
    Private Function Prediccion4x(ByVal nPoints As Byte) As Byte
        Return nPoints * 2
    End Function

    ''' <summary>
    ''' Expected data bytes in a coil read reply: one per eight points, rounded up, so 10 points
    ''' give 2.
    ''' </summary>
    Private Function Prediccion0x(ByVal nPoints As Byte) As Byte
        Dim Cnt As Byte
        Cnt = nPoints \ 8
        If Cnt * 8 < nPoints Then
            Return Cnt + 1
        Else
            Return Cnt
        End If
    End Function

    ''' <summary>
    ''' Runs from tmrByte once no byte has arrived for a full tmrByte interval, so the whole reply
    ''' is expected to be in Rx or still waiting in the port buffer.
    ''' </summary>
    Private Sub ProcesarRx()
        If _Ocupado Then Exit Sub
        _Ocupado = True
        If Not (GL.Sts.EnviandoPaq Or GL.Sts.EsperandoRta) Then
            If GL.Sts.EsperandoRta Then
                RaiseEvent EscrituraExitosa(AreasModBus.Indefinido)
            End If
            _Ocupado = False
            Exit Sub
        Else
            Try
                ' If the port was closed meanwhile, the request is abandoned without raising any
                ' event.
                If Not COM.IsOpen Then
                    _Ocupado = False
                    GL.Sts.EsperandoRta = False
                    GL.Sts.EnviandoPaq = False
                    GL.Sts.COM = Modelo_Sts_Comunicacion.Libre
                    Rx.Clear()
                    Exit Sub
                End If
            Catch ex As Exception

            End Try
            Try
                ' Bytes that arrived after the last DataReceived are drained here, because
                ' DataReceived ignores them while _Ocupado is set.
                If COM.BytesToRead > 0 Then
                    For ct As Integer = 1 To COM.BytesToRead
                        Rx.Add(COM.ReadByte())
                    Next
                End If
            Catch ex As Exception

            End Try
            If Rx.Count < 1 Then _Ocupado = False : Exit Sub
            Dim RxBytes(Rx.Count - 1) As Byte
            For ct As Integer = 0 To Rx.Count - 1
                RxBytes(ct) = Rx(ct)
            Next
            'Algún error de comunicación?
            If GL.Sts.ErrInRxBuff Then
                GL.Sts.ErrInRxBuff = False
                RaiseEvent ErrorComunicacion(Rx.Count, RxBytes, Enu_Causa_Error.UART)
                Select Case GL.Sts.COM
                    Case Modelo_Sts_Comunicacion.EsperandoLectura

                    Case Modelo_Sts_Comunicacion.EsperandoRtdoEsc
                        RaiseEvent RtdoEscrit(False)
                End Select
                GL.Sts.EsperandoRta = False
                GL.Sts.EnviandoPaq = False
                GL.Sts.COM = Modelo_Sts_Comunicacion.Libre
                _Ocupado = False
                Exit Sub
            End If
            ' idxEco is where the four stored sent bytes appear in the buffer, or -1 when they are
            ' not found, that is, when the line returned no copy of the sent frame ahead of the
            ' reply.
            Dim idxEco As Integer = BuscaEco(RxBytes, GL.Sts.UltimoTxParc, 0)

            Dim crc16 As New clsCRC16
            Dim crcTx As UInt16
            Dim LongTrama As Integer

            ' Without an echo the reply is taken to start at 0. LongTrama 1 makes idxEco +
            ' LongTrama = -1 + 1 = 0 for UnPack, and the CRC runs over the whole buffer.
            If idxEco = -1 Then
                crcTx = crc16.CRC16(RxBytes, RxBytes.Length, 0)
                LongTrama = 1
            Else
                ' With an echo, LongTrama is the sent length and the reply is taken to start at
                ' idxEco + LongTrama. A zero result from CRC16 is what marks a valid frame.
                If GL.Sts.EsperandoRta Then
                    LongTrama = GL.Sts.UltimoTxLen
                    ' A buffer shorter than the sent frame is checked from offset 0.
                    If RxBytes.Length < LongTrama Then
                        crcTx = crc16.CRC16(RxBytes, RxBytes.Length, 0)
                    ElseIf RxBytes.Length = LongTrama Then
                        Dim TwoB(1) As Byte
                        'Se partió lo leído
                        TwoB(0) = RxBytes(RxBytes.Length - 1)
                        TwoB(1) = RxBytes(RxBytes.Length - 2)
                        If BitConverter.ToUInt16(TwoB, 0) <> GL.Sts.UltimoTxCRC Then
                            crcTx = crc16.CRC16(RxBytes, RxBytes.Length, 0)
                            ' Otherwise, a buffer that passes the CRC from offset 0 is the reply
                            ' itself rather than an echo, and LongTrama 0 makes the reply start at
                            ' idxEco.
                            If crcTx = 0 Then
                                LongTrama = 0

                            End If
                        End If
                    Else
                        ' For a longer buffer the CRC runs from just after the echo.
                        crcTx = crc16.CRC16(RxBytes, RxBytes.Length, idxEco + LongTrama)
                        If crcTx <> 0 Then
                            Dim TwoB(1) As Byte
                            'Se partió lo leído
                            TwoB(0) = RxBytes(RxBytes.Length - 1)
                            TwoB(1) = RxBytes(RxBytes.Length - 2)
                            Debug.Print(BitConverter.ToUInt16(TwoB, 0))
                            'Si llega una trama que no es la esperada sobre-escribe y causa un error de CRC
                            If BitConverter.ToUInt16(TwoB, 0) = GL.Sts.UltimoTxCRC Then
                                If GL.Sts.UltimoTxLen = RxBytes.Length Then
                                    GL.Sts.EnviandoPaq = False
                                    GL.Sts.EsperandoRta = False
                                    Dim EstadoPrevio As Modelo_Sts_Comunicacion = GL.Sts.COM : GL.Sts.COM = Modelo_Sts_Comunicacion.Libre
                                    RaiseEvent ErrorComunicacion(RxBytes.Length, RxBytes, Enu_Causa_Error.SinRta)
                                    If EstadoPrevio = Modelo_Sts_Comunicacion.EsperandoRtdoEsc Then
                                        RaiseEvent RtdoEscrit(False)
                                    End If
                                    Try
                                        COM.DiscardInBuffer()
                                    Catch ex As Exception

                                    End Try
                                    _Ocupado = False
                                    Exit Sub
                                End If
                            Else
                                ' If the tail is not the sent CRC, the buffer is checked from 0 as
                                ' a reply with no echo, and LongTrama 0 is used when it passes.
                                crcTx = crc16.CRC16(RxBytes, RxBytes.Length, 0)
                                If crcTx = 0 Then
                                    LongTrama = 0
                                End If
                            End If
                        End If
                    End If
                Else
                    ' If an echo is found while only EnviandoPaq is set, fewer than 6 bytes beyond
                    ' the echo's 8 bytes is reported as PocosBytes.
                    If (RxBytes.Length - idxEco - &H8) < 6 Then
                        GL.Sts.EnviandoPaq = False
                        GL.Sts.EsperandoRta = False
                        Dim EstadoPrevio As Modelo_Sts_Comunicacion = GL.Sts.COM : GL.Sts.COM = Modelo_Sts_Comunicacion.Libre
                        RaiseEvent ErrorComunicacion(RxBytes.Length, RxBytes, Enu_Causa_Error.PocosBytes)
                        If EstadoPrevio = Modelo_Sts_Comunicacion.EsperandoRtdoEsc Then
                            RaiseEvent RtdoEscrit(False)
                        End If
                        Try
                            COM.DiscardInBuffer()
                        Catch ex As Exception

                        End Try
                        _Ocupado = False

                        Exit Sub
                    End If

                    LongTrama = GL.Sts.UltimoTxLen
                    crcTx = crc16.CRC16(RxBytes, RxBytes.Length, idxEco + LongTrama)
                End If
            End If
            GL.Sts.EnviandoPaq = False
            GL.Sts.EsperandoRta = False
            ' The state is freed before the events, so a request sent as soon as one arrives keeps its own.
            Dim Estado As Modelo_Sts_Comunicacion = GL.Sts.COM : GL.Sts.COM = Modelo_Sts_Comunicacion.Libre
            ' A nonzero crcTx means the CRC check failed.
            If crcTx Then
                If COM.IsOpen Then
                    Dim BR As Integer
                    Dim BT As Double

                    ' If bytes are still waiting, tmrByte was too short, so its interval grows by
                    ' the per-byte time of what is left. For example, 30 ms over 10 bytes with 5
                    ' waiting gives 3 × 5 + 30 = 45 ms. The new value is applied only below 3000
                    ' ms.
                    BR = COM.BytesToRead
                    BT = tmrByte.Interval / Rx.Count
                    BT = BT * BR + tmrByte.Interval
                    If BT < 3000 Then
                        tmrByte.Interval = BT
                    End If

                End If

                Try
                    COM.DiscardInBuffer()
                Catch ex As Exception

                End Try


                Try
                    COM.DiscardInBuffer()
                Catch ex As Exception

                End Try
                ' Raised after the discards, which would otherwise drop the reply to a request sent from the event.
                If Estado = Modelo_Sts_Comunicacion.EsperandoRtdoEsc Then
                    RaiseEvent RtdoEscrit(False)
                End If
                RaiseEvent ErrorCRC(RxBytes.Length, RxBytes)
                _Ocupado = False
            Else
                ' Valid frame: dispatch on the state the sender left in GL.Sts.COM.
                Select Case Estado
                    Case Modelo_Sts_Comunicacion.EsperandoRtdoEsc
                        RaiseEvent EscrituraExitosa(AreasModBus.Indefinido)
                        RaiseEvent RtdoEscrit(True)
                    Case Modelo_Sts_Comunicacion.EsperandoLectura
                        'Rta 0x, 1x, 3x, 4x 
                        UnPack(RxBytes, idxEco + LongTrama)
                    Case Modelo_Sts_Comunicacion.EsperandoIdent
                        ' In a read device identification reply, offset 6 from the reply start is
                        ' the next object id. Everything from offset 10 to the byte before the CRC
                        ' is turned into characters, including the headers of any further objects.
                        If 6 + LongTrama + idxEco < 0 OrElse 6 + LongTrama + idxEco >= RxBytes.Length Then
                            RaiseEvent ErrorComunicacion(RxBytes.Length, RxBytes, Enu_Causa_Error.PocosBytes)
                            Exit Select
                        End If
                        Dim ms As String = ""
                        For ct As Integer = 10 + LongTrama + idxEco To RxBytes.Length - 3
                            ms += Chr(RxBytes(ct))
                        Next
                        RaiseEvent Identific(ms, RxBytes(6 + LongTrama + idxEco))
                    Case Modelo_Sts_Comunicacion.EnviandoUsrCmd
                        ' User commands receive the raw buffer, including the echo if there was
                        ' one.
                        RaiseEvent RtaCmdUsuario(RxBytes, RxBytes.Length)
                    Case Else
                        Beep()
                End Select
                ' Undoes the count added when the frame was sent.
                ErRxCnt -= 1
                _Ocupado = False
            End If
        End If


    End Sub

    ''' <summary>
    ''' St is where the reply starts in R. Function codes 1 and 2 pass the data bytes on unchanged;
    ''' codes 3 and 4 join byte pairs, high byte first, into Int16. Any other code, including
    ''' exception replies, raises nothing. The subtraction is an Integer, so code 0 gives -1 and
    ''' matches no case.
    ''' </summary>
    Private Sub UnPack(ByVal R() As Byte, ByVal St As Integer)
        If St < 0 OrElse St + 2 >= R.Length Then
            RaiseEvent ErrorComunicacion(R.Length, R, Enu_Causa_Error.PocosBytes)
            Exit Sub
        End If
        Select Case R(St + 1) - 1
            Case 0, 1
                ' R(St + 2) is the byte count, and the data after it must lie inside R.
                Dim Lng As Integer = R(St + 2)
                If St + 3 + Lng > R.Length Then
                    RaiseEvent ErrorComunicacion(R.Length, R, Enu_Causa_Error.PocosBytes)
                    Exit Sub
                End If
                Dim RFrame(Lng - 1) As Byte
                For ct As Integer = 0 To Lng - 1
                    RFrame(ct) = R(St + ct + 3)
                Next
                LC.ID_Rta = R(St)
                LC.CMD_Rta = R(St + 1)
                RaiseEvent Recibido0x(RFrame, RFrame.Length)
            Case 2, 3
                Dim Lng As Integer = R(St + 2)
                ' Lng / 2 is a Double that is rounded on conversion, so Lng 4 gives two registers.
                ' Bytes 01 02 FF FE become 258 and -2, because the shift keeps only 16 bits.
                Dim Ints((Lng / 2) - 1) As Int16
                If St + 3 + Ints.Length * 2 > R.Length Then
                    RaiseEvent ErrorComunicacion(R.Length, R, Enu_Causa_Error.PocosBytes)
                    Exit Sub
                End If
                For ct As Integer = 0 To Ints.Length - 1
                    Ints(ct) = R(St + 3 + (ct << 1))
                    Ints(ct) = Ints(ct) << 8
                    Ints(ct) = Ints(ct) Or (R(St + 4 + (ct << 1)))
                Next
                LC.ID_Rta = R(St)
                LC.CMD_Rta = R(St + 1)
                ' nRxBytes is the length of the whole buffer, not the register count.
                RaiseEvent Recibido4x(Ints, R.Length)
            Case 5
                Debug.Print("1")
        End Select
    End Sub
End Class
