' Stand-in for the GSM node (the Modbus RTU slave the program talks to), for machines without the device.
' It serves the far end of a socat pty pair (see stubs/nodo.sh):
'   mono NodoGSM.exe <puerto> [ID=1] [Modelo=GSM] [DefROM=1.00]
' Every answer is computed from the request and from its own memory, where coil n is bit n Mod 16 of register n \ 16.
Module NodoGSM
    Private ID As Byte = 1
    Private Modelo As String = "GSM", DefROM As String = "1.00"
    Private Regs(65535) As UInt16
    Private ReadOnly CRC As New clsCRC16

    Sub Main(args() As String)
        If args.Length > 1 Then ID = CByte(args(1))
        If args.Length > 2 Then Modelo = args(2)
        If args.Length > 3 Then DefROM = args(3)
        Dim P As New SerialPort(args(0), 9600, Parity.None, 8, StopBits.One)
        P.Open()
        Console.WriteLine("NodoGSM: ID " & ID & " en " & args(0))
        Do
            Dim F As Byte() = LeeTrama(P)
            Dim R As Byte() = If(EsCabecera(F), Transfiere(P, F), Atiende(F))
            If R IsNot Nothing Then P.Write(R, 0, R.Length)
        Loop
    End Sub

    ' A frame ends after 10 ms without a byte (RTU framing by silence).
    Private Function LeeTrama(P As SerialPort) As Byte()
        Dim T As New List(Of Byte), B(511) As Byte
        P.ReadTimeout = SerialPort.InfiniteTimeout
        Do
            Try
                Dim n As Integer = P.Read(B, 0, B.Length)
                T.AddRange(B.Take(n))
            Catch ex As TimeoutException
                Return T.ToArray()
            End Try
            P.ReadTimeout = 10
        Loop
    End Function

    ' The one dispatch by what arrives: a frame for this ID (or the broadcast 0) with a good CRC is
    ' answered with this ID; anything else gets no answer.
    Function Atiende(F As Byte()) As Byte()
        If F.Length < 4 OrElse CRC.CRC16(F, F.Length, 0) <> 0 Then Return Nothing
        If F(0) <> ID AndAlso F(0) <> 0 Then Return Nothing
        Dim Rta As List(Of Byte) = Modbus(F)
        Rta.Insert(0, ID)
        Dim v As UInt16 = CRC.CRC16(Rta.ToArray(), Rta.Count, 0)
        Rta.Add(CByte(v >> 8)) : Rta.Add(CByte(v And &HFF))
        Return Rta.ToArray()
    End Function

    ' Answers one Modbus request: the reply's PDU (function code onward, without ID and CRC).
    Private Function Modbus(F As Byte()) As List(Of Byte)
        Dim Fn As Byte = F(1)
        Dim Dir As Integer = W(F, 2), Cant As Integer = W(F, 4)
        Dim Rta As New List(Of Byte) From {Fn}
        Select Case Fn
            Case 1, 2
                If Dir + Cant > Regs.Length * 16 Then Return Excepcion(Fn, 2)
                Dim Bytes((Cant + 7) \ 8 - 1) As Byte
                For i As Integer = 0 To Cant - 1
                    If Coil(Dir + i) Then Bytes(i \ 8) = Bytes(i \ 8) Or CByte(1 << (i Mod 8))
                Next
                Rta.Add(CByte(Bytes.Length)) : Rta.AddRange(Bytes)
            Case 3, 4
                If Dir + Cant > Regs.Length Then Return Excepcion(Fn, 2)
                Rta.Add(CByte(Cant * 2))
                For i As Integer = 0 To Cant - 1
                    Rta.Add(CByte(Regs(Dir + i) >> 8)) : Rta.Add(CByte(Regs(Dir + i) And &HFF))
                Next
            Case 5
                PonCoil(Dir, F(4) = &HFF)
                Rta.AddRange(F.Skip(2).Take(4))
            Case 6
                Regs(Dir) = CUShort(Cant)
                Rta.AddRange(F.Skip(2).Take(4))
            Case &HF
                If Dir + Cant > Regs.Length * 16 Then Return Excepcion(Fn, 2)
                For i As Integer = 0 To Cant - 1
                    PonCoil(Dir + i, (F(7 + i \ 8) >> (i Mod 8) And 1) = 1)
                Next
                Rta.AddRange(F.Skip(2).Take(4))
            Case &H10
                If Dir + Cant > Regs.Length Then Return Excepcion(Fn, 2)
                For i As Integer = 0 To Cant - 1
                    Regs(Dir + i) = CUShort(W(F, 7 + 2 * i))
                Next
                Rta.AddRange(F.Skip(2).Take(4))
            Case &H16
                ' Mask write: (actual AND And) OR (Or AND NOT And).
                Dim Y As Integer = W(F, 4), O As Integer = W(F, 6)
                Regs(Dir) = CUShort((Regs(Dir) And Y) Or (O And Not Y And &HFFFF))
                Rta.AddRange(F.Skip(2).Take(6))
            Case &H2B
                Return Identificacion(F)
            Case Else
                Return Excepcion(Fn, 1)
        End Select
        Return Rta
    End Function

    ' Read Device Identification (MEI 0x0E): one object per answer, with the next object id.
    Private Function Identificacion(F As Byte()) As List(Of Byte)
        Dim Objetos() As String = {"Simulador", Modelo, "BIOS 1.0", "http://localhost", "Nodo GSM", "Rev. A", DefROM}
        Dim Obj As Integer = F(4)
        If F(2) <> &HE OrElse Obj >= Objetos.Length Then Return Excepcion(F(1), 2)
        Dim Txt As Byte() = Text.Encoding.ASCII.GetBytes(Objetos(Obj))
        Dim Rta As New List(Of Byte) From {&H2B, &HE, F(3), &H82, CByte(If(Obj < Objetos.Length - 1, &HFF, 0)),
                                           CByte(Obj + 1), 1, CByte(Obj), CByte(Txt.Length)}
        Rta.AddRange(Txt)
        Return Rta
    End Function

    Private Function Excepcion(Fn As Byte, Codigo As Byte) As List(Of Byte)
        Return New List(Of Byte) From {CByte(Fn Or &H80), Codigo}
    End Function

    Private Function Coil(n As Integer) As Boolean
        Return (Regs(n \ 16) >> (n Mod 16) And 1) = 1
    End Function

    Private Sub PonCoil(n As Integer, v As Boolean)
        Dim m As Integer = 1 << (n Mod 16)
        Regs(n \ 16) = CUShort(If(v, Regs(n \ 16) Or m, Regs(n \ 16) And Not m And &HFFFF))
    End Sub

    ' Big-endian 16-bit word at F(i).
    Private Function W(F As Byte(), i As Integer) As Integer
        If i + 1 >= F.Length Then Return 0
        Return F(i) * 256 + F(i + 1)
    End Function
End Module
