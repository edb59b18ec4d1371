Imports System.Collections.Concurrent
Imports System.Diagnostics
Imports System.IO
Imports ModBusCom
Imports Nodo_GSM_Prog

' Starts the GSM node stand-in (stubs/nodo.sh) behind ./COM48 and a main window with the GSM
' descriptor loaded as GL.frmMain: clsCPGSM takes the announced size from GL.frmMain.Cmpl.
Public Class EnviaPrgNodo
    Implements IDisposable
    Public Const N As Integer = 48
    Public ReadOnly Main As New frmMain

    Public Sub New()
        NodoFixture.Bash(NodoFixture.Script & " start 1 " & N)
        GL.frmMain = Main
        Assert.True(Main.Cmpl.LoadDescriptor(Path.Combine(NodoFixture.Raiz, "005_NodoGSMProg/src/GSM_ROM_100.DSC")))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Main.Dispose()
        NodoFixture.Bash(NodoFixture.Script & " stop " & N)
    End Sub
End Class

Public Class EnviaPrgTests
    Implements IClassFixture(Of EnviaPrgNodo)
    Private ReadOnly Tam As Integer
    Private ReadOnly Ev As New BlockingCollection(Of String)
    Private ReadOnly Recibidos As New BlockingCollection(Of Byte())
    Private WithEvents EP As New clsEnviaPrg

    Public Sub New(Nodo As EnviaPrgNodo)
        Tam = clsCPGSM._GSM_CFG_SZ + Nodo.Main.Cmpl.MaxCompilado
        EP.PuertoSerie = "COM" & EnviaPrgNodo.N : EP.Baudios = Nodo.Main.Cmpl.BaudiosProg : EP.TiempoBorrado = 512
    End Sub

    Private Sub EP_TransaccionConcluida(Msg As String, Sts As clsEnviaPrg.Modelo_situaciones) Handles EP.TransaccionConcluida
        Ev.Add(Sts.ToString & ": " & Msg)
    End Sub
    Private Sub EP_ProgRecibido(R() As Byte) Handles EP.ProgRecibido
        Recibidos.Add(R)
    End Sub

    ' Sends the bytes as a file and returns what the node's answer says.
    Private Function Envia(Img As Byte()) As String
        EP.ArchivoEnviar = Path.GetTempFileName
        File.WriteAllBytes(EP.ArchivoEnviar, Img)
        Assert.True(EP.Enviar("GSM"), EP.UltimoError)
        Dim e As String = Nothing
        Assert.True(Ev.TryTake(e, 10000), "sin respuesta")
        Return e
    End Function

    Private Function Recibe() As Byte()
        Assert.True(EP.Recibir(), EP.UltimoError)
        Dim R As Byte() = Nothing
        Assert.True(Recibidos.TryTake(R, 10000), "nada recibido")
        Return R
    End Function

    <Fact>
    Sub RecibeLaImagenYLaDevuelve()
        Dim Img As Byte() = Recibe()
        Assert.Equal(Tam, Img.Length)
        ' A config byte changed without its CRC (Enviar computes it) and the last program byte go
        ' to the node and come back.
        Img(10) = Img(10) Xor &H5A : Img(Tam - 1) = Img(Tam - 1) Xor &HA5
        Assert.Equal("Exitoso: Programa enviado exitosamente", Envia(Img))
        Dim c As UInt16 = New clsCRC16().CRC16(Img, clsCPGSM._GSM_CFG_SZ - 2, 0)
        Img(clsCPGSM._GSM_CFG_SZ - 2) = c And &HFF : Img(clsCPGSM._GSM_CFG_SZ - 1) = c >> 8
        Assert.Equal(Img, Recibe())
    End Sub

    <Fact>
    Sub ElNodoRechazaUnaImagenMasLarga()
        EP.TiempoBorrado = 0 ' the property's default: no erase wait
        Assert.Equal("ErrEnvio: El programa es demasiado largo", Envia(New Byte(Tam) {}))
    End Sub

    ' The test plays a node on its own pty pair (COM50): socat's second address answers. Returns
    ' what the transfer reported, and ends the node.
    Private Function ConDispositivo(Direccion As String, Transferencia As Func(Of String)) As String
        File.Delete("COM50")
        Dim P = Process.Start(New ProcessStartInfo("socat", "pty,raw,echo=0,link=COM50 " & Direccion) With {.UseShellExecute = False})
        Try
            Do Until File.Exists("COM50") : Threading.Thread.Sleep(20) : Loop
            EP.PuertoSerie = "COM50"
            Return Transferencia()
        Finally
            If Not P.HasExited Then P.Kill()
            File.Delete("COM50")
        End Try
    End Function

    <Fact>
    Sub UnEnvioSinRespuestaNoCierraElPuertoDelSiguiente()
        ' The close command of a send waits 4096 bytes at 19200 baud plus 0.5 s: 2.6 s, after the
        ' 2 s that end the wait for an answer.
        EP.Baudios = 19200
        Assert.Equal("SinRta: No hay respuesta", ConDispositivo("""SYSTEM:cat >/dev/null""", Function() ' reads all, answers nothing
                                                                                    Envia(New Byte(Tam - 1) {})
                                                                                    Return Envia(New Byte(Tam - 1) {})
                                                                                End Function))
        EP.PuertoSerie = "COM" & EnviaPrgNodo.N
        Assert.Equal(Tam, Recibe().Length)
    End Sub

    <Fact>
    Sub UnaRespuestaCortaSinCRC()
        Assert.Equal("ErrorCom: Recibido no da CRC", ConDispositivo("""SYSTEM:head -c 16 >/dev/null; printf abc; sleep 9""",
                                                                   Function()
                                                                       Assert.True(EP.Recibir())
                                                                       Dim e As String = Nothing
                                                                       Ev.TryTake(e, 10000)
                                                                       Return e
                                                                   End Function))
    End Sub

    <Fact>
    Sub SinArchivoOSinPuerto()
        EP.ArchivoEnviar = ""
        Assert.False(EP.Enviar("GSM"))
        Assert.Equal("SinArchivo: No se halla el archivo a enviar: ", Ev.Take)
        EP.ArchivoEnviar = Path.GetTempFileName : EP.PuertoSerie = "COM99"
        Assert.False(EP.Enviar("GSM"))
        Assert.Equal("ErrorCom: No se puede abrir el puerto COM99", Ev.Take)
        Assert.False(EP.Recibir())
        Assert.StartsWith("PuertoOcupado: No se pudo usar el puerto COM99", Ev.Take)
    End Sub
End Class
