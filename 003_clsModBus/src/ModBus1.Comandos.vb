' Builds Modbus RTU request frames, sends them over the serial port and arms the reply timeout;
' ProcesarRx handles the replies later. Every send method follows the same sequence. It returns
' Ocupado while EnviandoPaq or EsperandoRta is set, sets EnviandoPaq, closes the port if NuevaCfg
' asks for new settings and reopens it through CfgCom. It then builds the frame with its CRC,
' stores the frame's first four bytes, length and CRC in GL.Sts for echo detection, clears Rx,
' writes, counts the request in ErRxCnt, switches to EsperandoRta and starts tmrEspera. The
' remaining methods test, release, reset or dispose the port and timers.
Partial Public Class ModBus1

    Public EscrituraEfectuada As Boolean

#Region "Envío de comandos del usuario"

    Public Function UsrCmd(ByVal ID As Byte, ByVal CMD As Byte, Dato() As Byte) As Modelo_Estados_Lectura

        ' Only one request may be outstanding at a time. The flags are cleared again by
        ' ProcesarRx, the tmrEspera timeout, a CfgCom failure, ReleaseCOM, CloseCOM or Reset.
        If GL.Sts.EnviandoPaq Or GL.Sts.EsperandoRta Then
            Return Modelo_Estados_Lectura.Ocupado
        End If

        GL.Sts.EnviandoPaq = True

        GL.Sts.COM = Modelo_Sts_Comunicacion.EnviandoUsrCmd
        GL.Sts.Comunicando = eComunicando.Comunicando
        ' NuevaCfg is raised by the property setters. CfgCom only configures a closed port, so
        ' closing it here is what makes the new baud rate, parity, stop bits or port take effect.
        ' A failure to close is ignored.
        If GL.Sts.NuevaCfg Then
            Try
                If COM.IsOpen Then COM.Close()
            Catch ex As Exception

            End Try
            GL.Sts.NuevaCfg = False
        End If
        ' The literal 9 is returned when the port cannot be configured or opened; CfgCom has
        ' already cleared EnviandoPaq and EsperandoRta by then.
        If Not CfgCom() Then
            LC.LastErr.Id = "UsrCmd_308"
            GL.Sts.COM = Modelo_Sts_Comunicacion.Libre
            GL.Sts.Comunicando = eComunicando.Detenido
            Return 9 'Modelo_Estados_Lectura.PuertoEnUso
        End If

        ' The VB upper bound gives PQ Dato.Length + 4 bytes: ID, CMD, the data, then two CRC
        ' bytes. With 3 data bytes the frame is 7 bytes long and the CRC sits at indices 5 and 6.
        ' Dato must not be Nothing.
        Dim PQ(Dato.Length + 3) As Byte

        PQ(0) = ID
        PQ(1) = CMD
        Dato.CopyTo(PQ, 2)

        Dim crc16 As New clsCRC16
        Dim crc16Union As Modelo_Union

        ' The CRC covers every byte except the last two, and its high byte (Byte1) is written
        ' first. The same value is kept in UltimoTxCRC so that ProcesarRx can recognise a copy of
        ' this frame by its last two bytes.
        crc16Union.uShrt0 = crc16.CRC16(PQ, PQ.Length - 2, 0)
        GL.Sts.UltimoTxCRC = crc16Union.uShrt0
        PQ(PQ.Length - 2) = crc16Union.Byte1
        PQ(PQ.Length - 1) = crc16Union.Byte0

        ' ProcesarRx searches the received bytes for these first four sent bytes to find an echo
        ' of this frame. It uses UltimoTxLen to skip past that echo to the reply.
        Array.Copy(PQ, GL.Sts.UltimoTxParc, 4)
        GL.Sts.UltimoTxLen = PQ.Length


        ' Rx is emptied before writing so that leftovers from earlier traffic are not parsed as
        ' this reply.
        Rx.Clear()

        GL.Sts.COM_Ultimo_Evento = Modelo_Sts_Comunicacion.EnviandoUsrCmd
        Try
            ' Unlike the other senders, which go through WrCom, this method writes directly. A
            ' write failure is therefore returned as Falla, with the exception message in LastErr.
            COM.Write(PQ, 0, PQ.Length)
        Catch ex As Exception
            GL.Sts.EnviandoPaq = False
            GL.Sts.COM = Modelo_Sts_Comunicacion.Libre
            LC.LastErr.Msg = ex.Message
            LC.LastErr.Id = "UsrCmd_335"
            Return Modelo_Estados_Lectura.Falla
        End Try
        ' ErRxCnt goes up on every frame sent and down in ProcesarRx for each reply that passes
        ' the CRC check, so it counts requests left without a valid reply.
        ErRxCnt += 1

        GL.Sts.EsperandoRta = True
        GL.Sts.EnviandoPaq = False
        ' ProcesarRx routes the reply by this state; with EnviandoUsrCmd the whole received buffer
        ' goes out through RtaCmdUsuario.
        GL.Sts.COM = Modelo_Sts_Comunicacion.EnviandoUsrCmd

        ' The reply timeout in milliseconds is 960000 / baud: 100 ms at 9600 baud and 50 ms at
        ' 19200. The division is done in Double, so Baudios must be nonzero or the conversion to
        ' Integer overflows.
        Dim tmrEsperaSet As Integer = 960000 / GL.COM.Baudios '8*12*10000/Baudios
        ' After disposal the timer is not armed and Libre is returned, even though the frame has
        ' already been written.
        If LC.IsDisposed Then Return Modelo_Estados_Lectura.Libre
        tmrEspera.Interval = tmrEsperaSet
        tmrEspera.Start()
        Return Modelo_Estados_Lectura.Frame_Sent
    End Function

#End Region

#Region "Funciones de escritura (4x y 0x)"
    'Enviar una ristra de comandos de escritura
    Public Function Wr4xBytes(ByVal ID As Byte, ByVal Direc As UInt16, ByVal Dato() As Byte) As Modelo_Estados_Lectura

        If GL.Sts.EnviandoPaq Or GL.Sts.EsperandoRta Then
            Return Modelo_Estados_Lectura.Ocupado
        End If

        ' Addresses are 1-based, so Direc 1 is sent as register 0 and 0 is rejected.
        If Direc < 1 Then
            Return Modelo_Estados_Lectura.Err_Datos
        End If

        GL.Sts.EnviandoPaq = True
        GL.Sts.COM = Modelo_Sts_Comunicacion.EnviandoEscrit
        GL.Sts.Comunicando = eComunicando.Comunicando
        If GL.Sts.NuevaCfg Then
            Try
                If COM.IsOpen Then COM.Close()
            Catch ex As Exception

            End Try
            GL.Sts.NuevaCfg = False
        End If
        If Not CfgCom() Then Return 9 'Modelo_Estados_Lectura.PuertoEnUso

        ' The frame is Dato.Length + 9 bytes: ID, function 0x10, start address (2 bytes), register
        ' count (2), byte count (1), data, CRC (2). Four data bytes give a 13-byte frame.
        Dim NuevoPaq(Dato.Length + 8) As Byte
        NuevoPaq(0) = ID '(0-255)
        NuevoPaq(1) = &H10
        Dim uHelper As Modelo_Union
        uHelper.uShrt0 = Direc - 1
        NuevoPaq(2) = uHelper.Byte1
        NuevoPaq(3) = uHelper.Byte0
        ' VB / divides in Double and the UInt16 assignment rounds, so an odd length such as 3
        ' gives a register count of 2. A Dato longer than 255 bytes overflows the byte-count
        ' assignment.
        uHelper.uShrt0 = Dato.Length / 2
        NuevoPaq(4) = uHelper.Byte1
        NuevoPaq(5) = uHelper.Byte0
        NuevoPaq(6) = Dato.Length

        Dato.CopyTo(NuevoPaq, 7)

        ' Each pair of data bytes is swapped, so Dato supplies every register low byte first and
        ' it goes out high byte first. For example, Dato {&H34, &H12} is sent as 12 34, giving
        ' register value &H1234.
        For ct As Integer = 7 To 7 + Dato.Length Step 2
            uHelper.Byte0 = NuevoPaq(ct)
            NuevoPaq(ct) = NuevoPaq(ct + 1)
            NuevoPaq(ct + 1) = uHelper.Byte0
        Next

        Dim crc16 As New clsCRC16
        uHelper.uShrt0 = crc16.CRC16(NuevoPaq, NuevoPaq.Length - 2, 0)
        GL.Sts.UltimoTxCRC = uHelper.uShrt0
        NuevoPaq(NuevoPaq.Length - 2) = uHelper.Byte1
        NuevoPaq(NuevoPaq.Length - 1) = uHelper.Byte0

        Array.Copy(NuevoPaq, GL.Sts.UltimoTxParc, 4)
        GL.Sts.UltimoTxLen = NuevoPaq.Length
        Rx.Clear()
        GL.Sts.COM_Ultimo_Evento = Modelo_Sts_Comunicacion.EnviandoEscrit
        ' The Boolean result of WrCom is not used here. A failed write leaves EsperandoRta set,
        ' and the request ends when tmrEspera raises ErrorComunicacion with SinRta.
        WrCom(NuevoPaq, 0)
        ErRxCnt += 1
        GL.Sts.EsperandoRta = True
        GL.Sts.EnviandoPaq = False
        ' EsperandoRtdoEsc makes ProcesarRx answer a valid reply with EscrituraExitosa and
        ' RtdoEscrit(True), and a CRC failure with RtdoEscrit(False).
        GL.Sts.COM = Modelo_Sts_Comunicacion.EsperandoRtdoEsc
        Dim tmrEsperaSet As Integer = 960000 / GL.COM.Baudios '8*12*10000/Baudios
        If LC.IsDisposed Then Return Modelo_Estados_Lectura.Libre
        tmrEspera.Interval = tmrEsperaSet
        tmrEspera.Start()
        Return Modelo_Estados_Lectura.Frame_Sent

    End Function
    'Enviar un comando
    Public Function Wr4x(ByVal ID As Byte, ByVal Direc As UInt16, ByVal Dato As UInt16) As Modelo_Estados_Lectura
        If GL.Sts.EnviandoPaq Or GL.Sts.EsperandoRta Then
            Return Modelo_Estados_Lectura.Ocupado
        End If

        If Direc < 1 Then
            Return Modelo_Estados_Lectura.Err_Datos
        End If

        GL.Sts.EnviandoPaq = True
        GL.Sts.COM = Modelo_Sts_Comunicacion.EnviandoEscrit
        GL.Sts.Comunicando = eComunicando.Comunicando
        If GL.Sts.NuevaCfg Then
            Try
                If COM.IsOpen Then COM.Close()
            Catch ex As Exception

            End Try
            GL.Sts.NuevaCfg = False
        End If
        If Not CfgCom() Then Return 9 'Modelo_Estados_Lectura.PuertoEnUso
        ' PackRd with Wx4 builds function 6 (write single register): the zero-based address, then
        ' Dato high byte and low byte, then the CRC. PackRd also records the echo data in GL.Sts
        ' itself.
        Dim NuevoPaq() As Byte = PackRd(ID, Direc - 1, Dato, AreasModBus.Wx4)
        Rx.Clear()
        GL.Sts.COM_Ultimo_Evento = Modelo_Sts_Comunicacion.EnviandoEscrit
        WrCom(NuevoPaq, 0)
        ErRxCnt += 1
        GL.Sts.EsperandoRta = True
        GL.Sts.EnviandoPaq = False
        GL.Sts.COM = Modelo_Sts_Comunicacion.EsperandoRtdoEsc
        Dim tmrEsperaSet As Integer = 960000 / GL.COM.Baudios '8*12*10000/Baudios
        If LC.IsDisposed Then Return Modelo_Estados_Lectura.Libre
        tmrEspera.Interval = tmrEsperaSet
        tmrEspera.Start()
        Return Modelo_Estados_Lectura.Frame_Sent
    End Function
    'Enviar un solo BIT
    Public Function Wr4xBit(ByVal ID As Byte, ByVal Direc As UInt16, ByVal nBit As UInt16, ByVal bVal As Boolean) As Modelo_Estados_Lectura
        If GL.Sts.EnviandoPaq Or GL.Sts.EsperandoRta Then
            Return Modelo_Estados_Lectura.Ocupado
        End If

        If Direc < 1 Then
            Return Modelo_Estados_Lectura.Err_Datos
        End If

        GL.Sts.EnviandoPaq = True
        GL.Sts.COM = Modelo_Sts_Comunicacion.EnviandoEscrit
        GL.Sts.Comunicando = eComunicando.Comunicando
        If GL.Sts.NuevaCfg Then
            Try
                If COM.IsOpen Then COM.Close()
            Catch ex As Exception

            End Try
            GL.Sts.NuevaCfg = False
        End If
        If Not CfgCom() Then Return 9 'Modelo_Estados_Lectura.PuertoEnUso
        'Bytes (Preparar el array)
        '0  El ID del device
        '1  Cod de funcion &H16
        '2  Dir ub
        '3  Dir LB
        '4  AND ub
        '5  AND LB
        '6  OR ub
        '7  OR LB
        '8  CRC
        '9  CRC
        Dim NuevoPaq(9) As Byte
        ' Math.Pow returns a Double that is converted to UInt16. With nBit 3 it gives 8, so the
        ' AND mask becomes &HFFF7 and the OR mask is 8 to set the bit or 0 to clear it. An nBit
        ' above 15 overflows the conversion.
        Dim Andval As UInt16 = Math.Pow(2, nBit)
        Andval = Not Andval
        Dim OrVal As UInt16 = 0
        If bVal Then OrVal = Math.Pow(2, nBit)
        NuevoPaq(0) = ID
        ' Function 0x16 is the Modbus mask write register: the device stores (current AND
        ' and-mask) OR (or-mask AND NOT and-mask).
        NuevoPaq(1) = &H16
        Dim rBytes() As Byte
        ' Direc - 1 is an Integer, so GetBytes returns four bytes. On a little-endian machine
        ' index 1 is the high byte and index 0 the low byte of the address.
        rBytes = BitConverter.GetBytes(Direc - 1)
        NuevoPaq(2) = rBytes(1)
        NuevoPaq(3) = rBytes(0)

        rBytes = BitConverter.GetBytes(Andval)
        NuevoPaq(4) = rBytes(1)
        NuevoPaq(5) = rBytes(0)


        rBytes = BitConverter.GetBytes(OrVal)
        NuevoPaq(6) = rBytes(1)
        NuevoPaq(7) = rBytes(0)

        Dim crc16 As New clsCRC16
        ' OrVal is reused to hold the CRC once both masks are in the frame.
        OrVal = crc16.CRC16(NuevoPaq, NuevoPaq.Length - 2, 0)
        GL.Sts.UltimoTxCRC = OrVal
        rBytes = BitConverter.GetBytes(OrVal)
        NuevoPaq(8) = rBytes(1)
        NuevoPaq(9) = rBytes(0)
        Array.Copy(NuevoPaq, GL.Sts.UltimoTxParc, 4)
        GL.Sts.UltimoTxLen = NuevoPaq.Length

        Rx.Clear()
        GL.Sts.COM_Ultimo_Evento = Modelo_Sts_Comunicacion.EnviandoEscrit
        WrCom(NuevoPaq, 0)

        ErRxCnt += 1
        GL.Sts.EsperandoRta = True
        GL.Sts.EnviandoPaq = False
        GL.Sts.COM = Modelo_Sts_Comunicacion.EsperandoRtdoEsc
        Dim tmrEsperaSet As Integer = 960000 / GL.COM.Baudios '8*12*10000/Baudios 
        If LC.IsDisposed Then Return Modelo_Estados_Lectura.Libre
        tmrEspera.Interval = tmrEsperaSet
        tmrEspera.Start()
        Return Modelo_Estados_Lectura.Frame_Sent
    End Function

    ''' <summary>
    ''' Queues a coil value instead of sending it. Direccion must be 1 to 9999 and is stored
    ''' zero-based; values out of range, or a queue already holding 256 entries, are dropped
    ''' silently. Get ignores Direccion and returns the value at the head of MemWr0x.
    ''' </summary>
    Public Property Wr0x(ByVal Direccion As Integer) As Byte
        Get
            Return MemWr0x.Peek.Valor
        End Get
        Set(ByVal value As Byte)
            If Direccion < 1 Or Direccion > 9999 Then
                Exit Property
            Else
                Dim dato As Modelo_WrQueue0x
                If MemWr0x.Count > 255 Then
                    Exit Property
                End If
                dato.Direc = Direccion - 1
                dato.Valor = value
                GL.Sts.EnvioPendiente = True
                GL.Sts.COM_Ultimo_Evento = Modelo_Sts_Comunicacion.EnviandoEscrit
                MemWr0x.Enqueue(dato)
                ' EsperandoRta is set without starting tmrEspera, so every send method returns
                ' Ocupado until another path clears the flag, for example Reset.
                GL.Sts.EsperandoRta = True
                GL.Sts.EnviandoPaq = False
                GL.Sts.COM = Modelo_Sts_Comunicacion.EsperandoRtdoEsc
            End If
        End Set
    End Property

    'Function de escritura que permite colocar un coi o discoi en un solo byte
    Public Function Wr0xCoils(ByVal ID As Byte, ByVal Direc As UInt16, ByVal Dato As Byte) As Modelo_Estados_Lectura
        If GL.Sts.EnviandoPaq Or GL.Sts.EsperandoRta Then
            Return Modelo_Estados_Lectura.Ocupado
        End If

        ' An out-of-range address leaves through Exit Function, which returns the default 0, a
        ' value that matches no Modelo_Estados_Lectura member.
        If Direc < 1 Or Direc > 9999 Then
            Exit Function
        End If

        GL.Sts.EnviandoPaq = True
        GL.Sts.COM = Modelo_Sts_Comunicacion.EnviandoEscrit
        GL.Sts.Comunicando = eComunicando.Comunicando
        If GL.Sts.NuevaCfg Then
            Try
                If COM.IsOpen Then COM.Close()
            Catch ex As Exception

            End Try
            GL.Sts.NuevaCfg = False
        End If
        If Not CfgCom() Then Return 9 'Modelo_Estados_Lectura.PuertoEnUso

        ' Function 5 (write single coil) uses an 8-byte frame: ID, 5, zero-based address, value,
        ' 0, CRC. Any nonzero Dato sends FF 00 (coil on) and zero sends 00 00 (coil off).
        Dim P(7) As Byte
        Dim uHelper As Modelo_Union
        P(0) = ID
        P(1) = &H5

        uHelper.uShrt0 = Direc - 1
        P(2) = uHelper.Byte1
        P(3) = uHelper.Byte0
        If Dato Then
            P(4) = 255
        Else
            P(4) = 0
        End If
        uHelper.uShrt0 = 1
        P(5) = 0


        Dim crc16 As New clsCRC16

        uHelper.uShrt0 = crc16.CRC16(P, P.Length - 2, 0)
        GL.Sts.UltimoTxCRC = uHelper.uShrt0
        P(P.Length - 2) = uHelper.Byte1
        P(P.Length - 1) = uHelper.Byte0
        Array.Copy(P, GL.Sts.UltimoTxParc, 4)
        GL.Sts.UltimoTxLen = P.Length
        Rx.Clear()
        GL.Sts.COM_Ultimo_Evento = Modelo_Sts_Comunicacion.EnviandoEscrit
        WrCom(P, 0)
        ErRxCnt += 1
        GL.Sts.EsperandoRta = True
        GL.Sts.EnviandoPaq = False
        GL.Sts.COM = Modelo_Sts_Comunicacion.EsperandoRtdoEsc
        Dim tmrEsperaSet As Integer = 960000 / GL.COM.Baudios '8*12*10000/Baudios
        If LC.IsDisposed Then Return Modelo_Estados_Lectura.Libre
        tmrEspera.Interval = tmrEsperaSet
        tmrEspera.Start()
        Return Modelo_Estados_Lectura.Frame_Sent
    End Function
    Public Function Wr0xCoils(ByVal ID As Byte, ByVal Direc As UInt16, ByVal Dato() As Byte) As Modelo_Estados_Lectura
        If GL.Sts.EnviandoPaq Or GL.Sts.EsperandoRta Then
            Return Modelo_Estados_Lectura.Ocupado
        End If

        If Direc < 1 Or Direc > 9999 Then
            Exit Function
        End If

        ' At most 64 coils are accepted, because the packing below uses the 64-bit uLng and copies
        ' no more than eight bytes.
        If Dato.Length > 64 Then
            Return Modelo_Estados_Lectura.Falla
        End If

        GL.Sts.EnviandoPaq = True
        GL.Sts.COM = Modelo_Sts_Comunicacion.EnviandoEscrit
        GL.Sts.Comunicando = eComunicando.Comunicando
        If GL.Sts.NuevaCfg Then
            Try
                If COM.IsOpen Then COM.Close()
            Catch ex As Exception

            End Try
            GL.Sts.NuevaCfg = False
        End If
        If Not CfgCom() Then Return 9 'Modelo_Estados_Lectura.PuertoEnUso

        Dim uHelper As Modelo_Union
        ' The byte count is the coil count divided by 8, rounded up: 10 coils give 1 + 1 = 2
        ' bytes. The frame is that count plus 9 bytes.
        uHelper.Short0 = Dato.Length \ 8
        If Dato.Length Mod 8 <> 0 Then
            uHelper.Short0 += 1
        End If
        Dim P(uHelper.Short0 + 8) As Byte
        ' Stored before uHelper is reused for the address.
        P(6) = uHelper.Byte0
        P(0) = ID
        P(1) = &HF
        uHelper.uShrt0 = Direc - 1
        P(2) = uHelper.Byte1
        P(3) = uHelper.Byte0

        uHelper.uShrt0 = Dato.Length
        P(4) = uHelper.Byte1
        P(5) = uHelper.Byte0
        uHelper.uLng = 0
        ' Walking Dato from the last element down, each step shifts the accumulated bits left and
        ' ORs in bit 0 of the element, so Dato(0) ends up in bit 0 of Byte0. For example, Dato
        ' {1,0,1} gives 1, then 2, then 5 (binary 101).
        For ct As Integer = Dato.Length - 1 To 0 Step -1
            uHelper.uLng = CULng(uHelper.uLng * 2)
            uHelper.Byte0 = uHelper.Byte0 Or (Dato(ct) And 1)

        Next
        ' P(6) - 1 is an Integer, so an empty Dato (byte count 0) gives -1 and no data byte is
        ' copied. Cases 0 to 7 copy one to eight bytes, least significant first.
        Select Case P(6) - 1
            Case 0

                P(7) = uHelper.Byte0

            Case 1

                P(7) = uHelper.Byte0
                P(8) = uHelper.Byte1

            Case 2

                P(7) = uHelper.Byte0
                P(8) = uHelper.Byte1
                P(9) = uHelper.Byte2

            Case 3

                P(7) = uHelper.Byte0
                P(8) = uHelper.Byte1
                P(9) = uHelper.Byte2
                P(10) = uHelper.Byte3

            Case 4

                P(7) = uHelper.Byte0
                P(8) = uHelper.Byte1
                P(9) = uHelper.Byte2
                P(10) = uHelper.Byte3
                P(11) = uHelper.Byte4

            Case 5

                P(7) = uHelper.Byte0
                P(8) = uHelper.Byte1
                P(9) = uHelper.Byte2
                P(10) = uHelper.Byte3
                P(11) = uHelper.Byte4
                P(12) = uHelper.Byte5

            Case 6

                P(7) = uHelper.Byte0
                P(8) = uHelper.Byte1
                P(9) = uHelper.Byte2
                P(10) = uHelper.Byte3
                P(11) = uHelper.Byte4
                P(12) = uHelper.Byte5
                P(13) = uHelper.Byte6

            Case 7

                P(7) = uHelper.Byte0
                P(8) = uHelper.Byte1
                P(9) = uHelper.Byte2
                P(10) = uHelper.Byte3
                P(11) = uHelper.Byte4
                P(12) = uHelper.Byte5
                P(13) = uHelper.Byte6
                P(14) = uHelper.Byte7

        End Select

        Dim crc16 As New clsCRC16

        uHelper.uShrt0 = crc16.CRC16(P, P.Length - 2, 0)
        GL.Sts.UltimoTxCRC = uHelper.uShrt0
        P(P.Length - 2) = uHelper.Byte1
        P(P.Length - 1) = uHelper.Byte0
        Array.Copy(P, GL.Sts.UltimoTxParc, 4)
        GL.Sts.UltimoTxLen = P.Length
        Rx.Clear()
        GL.Sts.COM_Ultimo_Evento = Modelo_Sts_Comunicacion.EnviandoEscrit
        WrCom(P, 0)
        ErRxCnt += 1
        GL.Sts.EsperandoRta = True
        GL.Sts.EnviandoPaq = False
        GL.Sts.COM = Modelo_Sts_Comunicacion.EsperandoRtdoEsc
        Dim tmrEsperaSet As Integer = 960000 / GL.COM.Baudios '8*12*10000/Baudios
        If LC.IsDisposed Then Return Modelo_Estados_Lectura.Libre
        tmrEspera.Interval = tmrEsperaSet
        tmrEspera.Start()
        Return Modelo_Estados_Lectura.Frame_Sent
    End Function

#End Region

#Region "Funciones de Lectura"
    ''' <summary>
    ''' Reads Cant points (at most 47) starting at 1-based Direc from the area chosen by Areas. The
    ''' state becomes EsperandoLectura, so ProcesarRx passes the reply to UnPack.
    ''' </summary>
    Public Function Leer(ByVal ID As Byte, ByVal Direc As UInt16, ByVal Cant As UInt16, ByVal Areas As AreasModBus) As Modelo_Estados_Lectura

        If GL.Sts.EnviandoPaq Or GL.Sts.EsperandoRta Then
            Return Modelo_Estados_Lectura.Ocupado
        End If

        ' Comunicando is set before the range check, so a rejected request still leaves it at
        ' Comunicando.
        GL.Sts.Comunicando = eComunicando.Comunicando

        If Direc < 1 Or Cant > 47 Then
            Return Modelo_Estados_Lectura.Err_Datos
        End If
        GL.Sts.EnviandoPaq = True
        GL.Sts.COM = Modelo_Sts_Comunicacion.EnviandoInterr
        If GL.Sts.NuevaCfg Then
            Try
                If COM.IsOpen Then COM.Close()
            Catch ex As Exception

            End Try
            GL.Sts.NuevaCfg = False
        End If

        If Not CfgCom() Then Return 9 'Modelo_Estados_Lectura.PuertoEnUso

        ' PackRd sends only the low byte of Cant for reads, which is enough under the limit of 47.
        Dim NuevoPaq As Byte() = PackRd(ID, Direc - 1, Cant, Areas)

        Rx.Clear()
        GL.Sts.COM_Ultimo_Evento = Modelo_Sts_Comunicacion.EnviandoInterr
        WrCom(NuevoPaq, 0)
        ErRxCnt += 1
        GL.Sts.EsperandoRta = True
        GL.Sts.EnviandoPaq = False
        GL.Sts.COM = Modelo_Sts_Comunicacion.EsperandoLectura
        ' The timeout scales with the reply size, (6 + 2 × Cant) bytes at 120000 / baud ms each.
        ' Cant 10 at 9600 baud gives 26 × 12.5 = 325 ms.
        Dim tmrEsperaSet As Integer = (6 + Cant * 2) * 120000 / GL.COM.Baudios
        If LC.IsDisposed Then Return Modelo_Estados_Lectura.Libre
        tmrEspera.Interval = tmrEsperaSet
        tmrEspera.Start()
        Return Modelo_Estados_Lectura.Frame_Sent

    End Function
#End Region

    ''' <summary>
    ''' Sends a read device identification request (function 0x2B, MEI 0x0E, code 1) for object
    ''' SubId; only the low byte of SubId is sent. The answer arrives through Identific.
    ''' </summary>
    Public Function DeviceIdentification(ByVal ID As Byte, ByVal SubId As UInt16) As Modelo_Estados_Lectura

        If GL.Sts.EnviandoPaq Or GL.Sts.EsperandoRta Then
            Return Modelo_Estados_Lectura.Ocupado
        End If

        GL.Sts.EnviandoPaq = True
        GL.Sts.COM = Modelo_Sts_Comunicacion.EnviandoInterr
        If GL.Sts.NuevaCfg Then
            Try
                If COM.IsOpen Then COM.Close()
            Catch ex As Exception

            End Try
            GL.Sts.NuevaCfg = False
        End If

        If Not CfgCom() Then Return 9 'Modelo_Estados_Lectura.PuertoEnUso

        Dim NuevoPaq As Byte() = PackRd(ID, SubId, 0, AreasModBus.DeviceIdent)

        Rx.Clear()
        GL.Sts.COM_Ultimo_Evento = Modelo_Sts_Comunicacion.EnviandoInterr
        WrCom(NuevoPaq, 0)
        ErRxCnt += 1
        GL.Sts.EsperandoRta = True
        GL.Sts.EnviandoPaq = False
        GL.Sts.COM = Modelo_Sts_Comunicacion.EsperandoIdent
        ' At 9600 baud this gives 456000 / 9600 = 47.5, plus 30 = 77.5, which the Integer
        ' conversion rounds to 78 ms.
        Dim tmrEsperaSet As Integer = 456000 / GL.COM.Baudios + 30
        If LC.IsDisposed Then Return Modelo_Estados_Lectura.Libre
        tmrEspera.Interval = tmrEsperaSet
        tmrEspera.Start()
        Return Modelo_Estados_Lectura.Frame_Sent

    End Function

    ''' <summary>
    ''' Checks whether the port set in Puerto can be opened by opening and then closing it. If this
    ''' instance already has the port open, it reports it as in use without trying. PortName is
    ''' changed as a side effect.
    ''' </summary>
    Public Function TestCom() As String
        If COM.IsOpen Then
            Return "El puerto está en uso"
        Else
            Try
                COM.PortName = "COM" & GL.COM.Puerto.ToString
                COM.Open()
            Catch ex As Exception
                Return "No se puede usar el puerto " & COM.PortName
            End Try
            Try
                COM.Close()
            Catch ex As Exception

            End Try
            Return "Puerto disponible"
        End If
    End Function

    ''' <summary>
    ''' Stops every timer, clears the busy flags and closes the port, printing a close error instead
    ''' of throwing it.
    ''' </summary>
    Public Sub ReleaseCOM()
        GL.Sts.Comunicando = eComunicando.Detenido
        GL.Sts.EnviandoPaq = False
        GL.Sts.EsperandoRta = False
        tmrByte.Stop()
        tmrAlive.Stop()
        tmrEspera.Stop()
        Try
            If COM.IsOpen Then COM.Close()
        Catch ex As Exception
            Debug.Print("ReleaseCOM: " & ex.Message)
        End Try
        _Ocupado = False
    End Sub

    ''' <summary>
    ''' Same as ReleaseCOM, except that an error from closing the port propagates to the caller.
    ''' </summary>
    Public Sub CloseCOM()
        GL.Sts.Comunicando = eComunicando.Detenido
        GL.Sts.EnviandoPaq = False
        GL.Sts.EsperandoRta = False
        tmrByte.Stop()
        tmrAlive.Stop()
        tmrEspera.Stop()
        If COM.IsOpen Then COM.Close()
        _Ocupado = False

    End Sub

    ''' <summary>
    ''' Like CloseCOM, but also clears EnvioPendiente, the flag set by the Wr0x setter.
    ''' </summary>
    Public Sub Reset()
        GL.Sts.Comunicando = eComunicando.Detenido
        tmrByte.Stop()
        tmrAlive.Stop()
        tmrEspera.Stop()
        If COM.IsOpen Then COM.Close()

        GL.Sts.EnviandoPaq = False
        GL.Sts.EnvioPendiente = False
        GL.Sts.EsperandoRta = False
        _Ocupado = False

    End Sub

    Public Sub Dispose()
        ' BaseStream throws when the port is closed; Resume Next lets the remaining timer, state
        ' and port cleanup run anyway.
        On Error Resume Next
        tmrAlive.Enabled = False
        tmrAlive.Dispose()
        tmrByte.Enabled = False
        tmrByte.Dispose()
        tmrEspera.Enabled = False
        tmrEspera.Dispose()
        GL.Sts.Comunicando = eComunicando.Detenido
        GL.Sts.COM = Modelo_Sts_Comunicacion.Libre
        GL.Sts.EnvioPendiente = False
        GL.Sts.EsperandoRta = False
        GL.Sts.COM_Ultimo_Evento = Modelo_Sts_Comunicacion.Libre
        GL.Sts.UltimoTxLen = 0
        COM.BaseStream.Close()
        COM.BaseStream.Dispose()
        COM.Close()
        COM.Dispose()
        On Error GoTo 0
        Finalize()
    End Sub

    Private Sub ComDiscardInBuffer()

    End Sub
End Class
