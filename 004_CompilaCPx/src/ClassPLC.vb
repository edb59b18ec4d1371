Namespace Global.ClassPLC

    ''' <summary>
    ''' Escribe el programa compilado (.obj): encabezado de 16 bytes, código y menú (formato en el
    ''' README). Hermana de clsCPGSM.SaveAsBin121; su lector es clsDescompilaCP121.
    ''' </summary>
    Public Class clsCP121

        ''' <summary>Pide el nombre del modelo de ModPLC; se contesta en NombreModelo.</summary>
        Public Event Nombre_del_modelo(ByVal Modelo As Integer)
        ''' <summary>Pide la versión del compilador; se contesta en VersionCompilador.</summary>
        Public Event Version_del_compilador()

        Public Property ModPLC As Integer
        Public Property RomReq As Integer
        Public Property BaudiosCOM2 As Integer
        Public Property PassProg As Integer
        Public Property VersionCompilador As Integer
        Public Property OffsetJumps As Integer
        Public Property NombreModelo As String

        Private DemCom(1) As Byte
        Private _Paridad As String = "n"
        Private _stopBits As String = "1"

        Public Property DemoraRtaCom(ByVal Index As Integer) As Byte
            Get
                Return DemCom(Index)
            End Get
            Set(ByVal value As Byte)
                DemCom(Index) = value
            End Set
        End Property

        Public Property ParidadCOM2 As String
            Get
                Return _Paridad
            End Get
            Set(ByVal value As String)
                _Paridad = (value & "").Trim.ToLower
            End Set
        End Property

        Public Property StopBitsCOM2 As String
            Get
                Return _stopBits
            End Get
            Set(ByVal value As String)
                _stopBits = (value & "").Trim.ToLower
            End Set
        End Property

        ''' <summary>
        ''' Compilado tiene el código (nBytes), luego el menú (bytesMenu) y luego los bloques IO
        ''' (bytesExp), que se escriben sólo con usaExp. Devuelve False sin escribir nada si el
        ''' modelo ModPLC no tiene nombre.
        ''' </summary>
        Public Function SaveAsBin121(ByVal nBytes As Integer, ByVal bytesMenu As Integer, ByVal bytesExp As Integer, ByVal usaExp As Boolean,
                                     ByVal nLineas As Integer, ByVal Compilado() As Byte, ByVal IdPLC As Byte, ByVal NArch As String) As Boolean
            NombreModelo = Nothing
            RaiseEvent Nombre_del_modelo(ModPLC)
            If String.IsNullOrEmpty(NombreModelo) Then Return False
            RaiseEvent Version_del_compilador()

            If Not usaExp Then bytesExp = 0
            ' La cola que sigue al código (menú y bloques IO) se anota como largo del menú, para que
            ' el lector halle el fin del código.
            Dim Cola As Integer = bytesMenu + bytesExp
            Dim SalPRG(15 + nBytes + Cola) As Byte
            SalPRG(2) = IdPLC
            ' bits 0 y 1: paridad (n 0, o 1, e 2, m 3); bit 2: dos bits de stop
            Select Case _Paridad
                Case "o" : SalPRG(3) = 1
                Case "e" : SalPRG(3) = 2
                Case "m" : SalPRG(3) = 3
            End Select
            If _stopBits = "2" Then SalPRG(3) = SalPRG(3) Or &H4
            SalPRG(4) = BaudiosCOM2 And &HFF
            SalPRG(5) = (BaudiosCOM2 \ 256) And &HFF
            SalPRG(6) = DemCom(0)
            SalPRG(7) = DemCom(1)
            SalPRG(8) = SalPRG.Length And &HFF
            SalPRG(9) = (SalPRG.Length \ 256) And &HFF
            ' Fecha como en MS-DOS: día bits 0-4, mes 5-8, años desde 1980 9-15.
            Dim d As Integer = (((DateTime.Today.Year - 1980) << 4) Or DateTime.Today.Month) << 5 Or DateTime.Today.Day
            SalPRG(10) = d And &HFF
            SalPRG(11) = (d \ 256) And &HFF
            SalPRG(12) = Cola And &HFF
            SalPRG(13) = (Cola \ 256) And &HFF
            SalPRG(14) = VersionCompilador And &HFF
            SalPRG(15) = (VersionCompilador \ 256) And &HFF
            Array.Copy(Compilado, 0, SalPRG, 16, nBytes + Cola)

            ' El CRC cubre del byte 2 al final, con los bytes 0 y 1 aún en cero.
            Dim crc As Integer = New ModBusCom.clsCRC16().CRC16(SalPRG, SalPRG.Length, 2)
            SalPRG(0) = crc And &HFF
            SalPRG(1) = (crc \ 256) And &HFF
            IO.File.WriteAllBytes(NArch, SalPRG)
            Return True
        End Function

    End Class

End Namespace
