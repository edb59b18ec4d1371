' Builds the 16-byte command frames and byte buffers used to move a program or configuration image
' to and from a device over a serial link. SaveAsBin121 writes a file made of a 16-byte header
' (CRC, device id, COM2 settings, total length, packed date, size) followed by compiled bytes.
' PreparaParaEnvio loads a file into PRG, stores a CRC at the end of its first 2048-byte block and
' builds a function 3 header. PreparaParaRecibir builds a function 4 header and sizes PRG for
' incoming data. The COM2 parity, stop bits, baud and delay properties must be set before
' SaveAsBin121 reads them.
Option Explicit On

Imports ModBusCom
Public Class clsCPGSM
    Private lHeader() As Byte
    Private lPRG() As Byte
    Private lMsg As String
    Private lBaudiosCom1 As Integer
    Private lBaudiosCom2 As Integer
    'Parametros de comunicacion
    Private DemCom() As Byte
    Private _stopBits As String
    Private _Paridad As String
    ''' <summary>
    ''' Size of the configuration block at the start of PRG; its last two bytes hold the block's
    ''' CRC.
    ''' </summary>
    Public Const _GSM_CFG_SZ As Integer = 2048

    Public Function SaveAsBin121(nBytes As Integer, ModeloIO() As Byte, nLineas As Integer, Compilado() As Byte, IdPLC As Byte, NArch As String, BtMn As Integer) As Boolean
        Dim i As Integer
        Dim crc As Integer
        Dim c As clsCRC16
        Dim Buffer() As Byte
        Dim d As UShort
        Dim fs As New System.IO.FileStream(NArch, IO.FileMode.Create, IO.FileAccess.Write, IO.FileShare.None)
        ' Upper bound 15 + nBytes gives 16 header bytes plus nBytes of compiled code.
        Dim SalPRG(15 + nBytes) As Byte 'Salida de Programa

        ' The CRC bytes stay zero until the CRC over the finished buffer is computed and written
        ' back at the end.
        SalPRG(0) = 0 'CRC a cero
        SalPRG(1) = 0 'CRC a cero
        SalPRG(2) = IdPLC
        SalPRG(3) = 0 'Definiciones de Puerto Serie
        'bits 0y1 00-> par
        '     10-> Impar
        Select Case _Paridad
            Case "n"
            Case "o"
                SalPRG(3) = SalPRG(3) Or &H1
            Case "e"
                SalPRG(3) = SalPRG(3) Or &HA
            Case "m"
                SalPRG(3) = SalPRG(3) Or &HB
        End Select

        ' bit 2: 0 1
        '       0-> 1 bit de Stop
        '       1-> 2 bits de stop
        Select Case _stopBits
            Case "1"
                SalPRG(3) = SalPRG(3) And Not &H4
            Case "2"
                SalPRG(3) = SalPRG(3) Or &H4
        End Select
        ' Baud rate is stored low byte first, so 9600 becomes &H80, &H25.
        SalPRG(4) = lBaudiosCom2 And &HFF
        SalPRG(5) = lBaudiosCom2 \ 256
        SalPRG(6) = DemCom(0)
        SalPRG(7) = DemCom(1)
        ' Total file length, low byte first; with nBytes = 100 the value 116 gives 116, 0.
        SalPRG(8) = (16 + nBytes) And &HFF
        SalPRG(9) = ((16 + nBytes) \ 256) And &HFF
        ' Date is packed with the year offset from 1980 in bits 9 to 15, the month in bits 5 to 8
        ' and the day in bits 0 to 4.
        d = (DateTime.Today.Year - 1980) << 4
        d = d Or DateTime.Today.Month
        d = d << 5
        d = d Or DateTime.Today.Day
        SalPRG(10) = d And &HFF
        SalPRG(11) = d \ 256
        ' Only the two low bytes of BtMn are kept, so values above 65535 are truncated.
        Buffer = System.BitConverter.GetBytes(BtMn)
        SalPRG(12) = Buffer(0) 'Byte menos significativo
        SalPRG(13) = Buffer(1) 'Byte mas significativo
        SalPRG(14) = 0
        SalPRG(15) = 0
        ' Compilado must hold at least nBytes entries.
        For i = 0 To nBytes - 1
            SalPRG(16 + i) = Compilado(i)
        Next
        'Calcula CRC
        c = New clsCRC16
        crc = c.CRC16(SalPRG, SalPRG.Length, 2)
        SalPRG(0) = crc And &HFF
        SalPRG(1) = (crc \ 256) And &HFF
        'Salva el programa
        For i = 0 To SalPRG.GetUpperBound(0)
            fs.WriteByte(SalPRG(i))
        Next
        fs.Close()

        Return True
    End Function

    Public Function PreparaParaRecibir(nBytes As Integer) As Boolean
        Dim i As Integer
        ' Clears every header byte so fields from an earlier frame do not carry over.
        For i = 0 To lHeader.GetUpperBound(0)
            lHeader(i) = 0
        Next i
        i = 0
        lHeader(0) = &HAA 'Encabezado
        lHeader(i + 1) = 1 'numero de comando
        lHeader(i + 2) = 4 'Funcion 04
        lHeader(i + 4) = 32
        lHeader(i + 5) = 23
        ' Byte 15 is the XOR of bytes 1 to 14; the &HAA start byte is left out.
        lHeader(15) = 0
        For i = 1 To 14
            lHeader(15) = lHeader(15) Xor lHeader(i)
        Next
        ' ReDim with upper bound nBytes gives nBytes + 1 elements.
        ReDim lPRG(nBytes)
        Return True
    End Function

    Public Function PreparaParaEnvio(NombreArch As String, nBytesOmitidos As Integer, Optional RecalculaCRC As Boolean = False, Optional OtroID As Byte = 0) As Boolean
        Dim i As Integer
        Dim BtMn As Integer
        Dim Buffer() As Byte
        Dim crc As Integer
        Dim c As clsCRC16

        'lHeader
        '0 AA
        '1 nro de xfer
        '2 nro de funcion
        '3(4) Nro. de memoria (Alta), (Baja)
        '5(6) Posicion de memoria
        '7(8) CRC Programa
        If Not System.IO.File.Exists(NombreArch) Then
            lMsg = NombreArch.ToUpper & " no fue hallado"
            Return False
        End If

        Dim fs As New System.IO.FileStream(NombreArch, IO.FileMode.Open)
        ' PRG receives the whole file after skipping the first nBytesOmitidos bytes.
        ReDim lPRG(CInt(fs.Length - nBytesOmitidos - 1))
        fs.Seek(nBytesOmitidos, System.IO.SeekOrigin.Begin)
        fs.Read(lPRG, 0, CInt(fs.Length - nBytesOmitidos))
        fs.Close()
        fs.Dispose()
        c = New clsCRC16
        ' CRC covers the first 2046 loaded bytes, so the file must supply at least 2048 bytes
        ' after the skipped ones. It is stored at positions 2046 and 2047 through PRG, which
        ' returns lPRG itself.
        crc = c.CRC16(lPRG, _GSM_CFG_SZ - 2, 0)
        PRG(_GSM_CFG_SZ - 2) = crc And &HFF
        PRG(_GSM_CFG_SZ - 1) = (crc \ 256) And &HFF
        ' Size announced to the device: the configuration block plus the compiler's maximum
        ' compiled size.
        BtMn = _GSM_CFG_SZ + ModuleMain.GL.frmMain.Cmpl.MaxCompilado
        Buffer = System.BitConverter.GetBytes(BtMn)
        For i = 0 To lHeader.GetUpperBound(0)
            lHeader(i) = 0
        Next i
        i = 0
        lHeader(0) = &HAA 'Encabezado
        lHeader(i + 1) = 1 'numero de comando
        lHeader(i + 2) = 3 'Funcion 03
        lHeader(i + 4) = 32
        lHeader(i + 5) = Buffer(0) 'Byte LSB
        lHeader(i + 6) = Buffer(1) 'Byte MSB
        ' The header repeats the configuration CRC just stored in PRG.
        lHeader(i + 7) = lPRG(_GSM_CFG_SZ - 2)
        lHeader(i + 8) = lPRG(_GSM_CFG_SZ - 1)
        lHeader(15) = 0
        For i = 1 To 14
            lHeader(15) = lHeader(15) Xor lHeader(i)
        Next
        Return True
    End Function

    ''' <summary>
    ''' Accepts R only when clsCRC16 over the whole array, including any trailing CRC bytes, returns
    ''' 0.
    ''' </summary>
    Public Function VerificaCRC(R() As Byte) As Boolean
        Dim crc As clsCRC16
        Dim Z As Int32

        crc = New clsCRC16
        Z = crc.CRC16(R, R.Length, 0)
        If Z = 0 Then Return True
        Return False
    End Function

#Region "PROPIEDADES"
    ''' <summary>
    ''' Trama a enviar
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property Header As Byte()
        Get
            Return lHeader
        End Get
    End Property

    ''' <summary>
    ''' Programa a cargar en el PLC
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property PRG As Byte()
        Get
            Return lPRG
        End Get
    End Property

    ''' <summary>
    ''' Devuelve el último error
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property LastErr As String
        Get
            Return lMsg
        End Get
    End Property

    ''' <summary>
    ''' Baudios para COM2
    ''' </summary>
    ''' <returns></returns>
    Public Property BaudiosCOM2 As Integer
        Get
            Return lBaudiosCom2
        End Get
        Set(value As Integer)
            lBaudiosCom2 = value
        End Set
    End Property

    ''' <summary>
    ''' Only indexes 0 and 1 exist; they are written to header bytes 6 and 7 by SaveAsBin121.
    ''' </summary>
    Public Property DemoraRtaCom(Index As Integer) As Byte
        Get
            Return DemCom(Index)
        End Get
        Set(value As Byte)
            DemCom(Index) = value
        End Set
    End Property

    ''' <summary>
    ''' Blank or Nothing input leaves the previous value, because Trim on Nothing throws and is
    ''' caught. Values other than n, o, e or m leave the parity bits clear in SaveAsBin121.
    ''' </summary>
    Public Property ParidadCOM2 As String
        Get
            Return _Paridad
        End Get
        Set(value As String)
            Try
                value = value.Trim.ToLower
                If value = "" Then Exit Property
            Catch ex As Exception
                Exit Property
            End Try
            _Paridad = value
        End Set
    End Property


    ''' <summary>
    ''' Only "1" or "2" change bit 2 in SaveAsBin121; other values leave it as zero.
    ''' </summary>
    Public Property StopBitsCOM2 As String
        Get
            Return _stopBits
        End Get
        Set(value As String)
            Try
                value = value.Trim.ToLower
                If value = "" Then Exit Property
            Catch ex As Exception
                Exit Property
            End Try
            _stopBits = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' PRG remains unallocated until PreparaParaEnvio or PreparaParaRecibir runs.
    ''' </summary>
    Public Sub New()
        ReDim DemCom(1)
        ReDim lHeader(15)
        DemCom(0) = 0
        DemCom(1) = 0
    End Sub

End Class
