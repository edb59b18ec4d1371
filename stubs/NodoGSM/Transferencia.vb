' Stand-in for the GSM node's program transfer (part of the NodoGSM stand-in, see NodoGSM.vb): what
' the program's clsEnviaPrg sends and receives. A 16-byte header AA 01 fn 00 20 ..., whose byte 15 is the
' XOR of bytes 1 to 14, asks for
'   function 3 (download): the image follows, of the size in bytes 5-6. The answer is that header
'     with AA in byte 5 (stored), or else the error code in byte 6: E0 the header's XOR fails, E1 the
'     config block's CRC (its last two bytes) fails, E2 fewer bytes than announced came in time,
'     E3 more bytes than announced, or more than the memory holds.
'   function 4 (upload): the header echoed, then the stored image.
' The memory holds 2048 (the config block) + MaxBytecompilado bytes, read from
' 005_NodoGSMProg/src/<Modelo>_ROM_<DefROM>.DSC or given as a 5th argument to NodoGSM.exe; it starts
' as zeros with a valid config CRC.
Module Transferencia
    Const CFG_SZ As Integer = 2048
    Private Memoria As Byte()
    Private ReadOnly CRC As New clsCRC16

    Function EsCabecera(F As Byte()) As Boolean
        Return F.Length >= 16 AndAlso F(0) = &HAA AndAlso F(1) = 1 AndAlso (F(2) = 3 Or F(2) = 4)
    End Function

    Function Transfiere(P As SerialPort, F As Byte()) As Byte()
        If Memoria Is Nothing Then Memoria = MemoriaInicial()
        Dim H As Byte() = F.Take(16).ToArray()
        If H(2) = 4 Then Return H.Concat(Memoria).ToArray()
        ' The image ends after half a second without bytes; the program may take a while (it opens
        ' its progress window) before the first one.
        Dim Img As New List(Of Byte)(F.Skip(16)), B(4095) As Byte
        P.ReadTimeout = If(Img.Count > 0, 500, 5000)
        Do
            Try
                Img.AddRange(B.Take(P.Read(B, 0, B.Length)))
            Catch ex As TimeoutException
                Exit Do
            End Try
            P.ReadTimeout = 500
        Loop
        Dim Tam As Integer = H(5) + H(6) * 256
        Dim R(15) As Byte
        Array.Copy(H, R, 5)
        If Xor15(H) <> 0 Then
            R(6) = &HE0
        ElseIf Img.Count > Tam Or Tam > Memoria.Length Then
            R(6) = &HE3
        ElseIf Img.Count < Tam Or Tam < CFG_SZ Then
            R(6) = &HE2
        ElseIf CRC.CRC16(Img.ToArray(), CFG_SZ - 2, 0) <> Img(CFG_SZ - 2) + Img(CFG_SZ - 1) * 256 Then
            R(6) = &HE1
        Else
            Img.CopyTo(Memoria)
            R(5) = &HAA
        End If
        R(15) = Xor15(R)
        Console.WriteLine("NodoGSM: programa de " & Img.Count & " bytes (anunciados " & Tam & "): " & Hex(If(R(5) = 0, R(6), R(5))))
        Return R
    End Function

    ' XOR of bytes 1 to 15 (0 for a good frame; with byte 15 still 0 it is the value that goes there).
    Private Function Xor15(H As Byte()) As Byte
        Dim X As Byte = 0
        For i As Integer = 1 To 15
            X = X Xor H(i)
        Next
        Return X
    End Function

    Private Function MemoriaInicial() As Byte()
        Dim A As String() = Environment.GetCommandLineArgs()   ' NodoGSM.exe puerto ID Modelo DefROM [MaxBytecompilado]
        Dim Max As String = If(A.Length > 5, A(5), Nothing)
        If Max Is Nothing Then
            Dim Dsc As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../005_NodoGSMProg/src",
                                                If(A.Length > 3, A(3), "GSM") & "_ROM_" & If(A.Length > 4, A(4), "1.00").Replace(".", "") & ".DSC")
            Max = IO.File.ReadAllLines(Dsc).First(Function(L) L.Trim.StartsWith("MaxBytecompilado", StringComparison.OrdinalIgnoreCase)).Split("="c)(1)
        End If
        Dim M(CFG_SZ + CInt(Max) - 1) As Byte
        Dim c As UInt16 = CRC.CRC16(M, CFG_SZ - 2, 0)
        M(CFG_SZ - 2) = CByte(c And &HFF) : M(CFG_SZ - 1) = CByte(c >> 8)
        Return M
    End Function
End Module
