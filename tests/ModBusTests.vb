Imports System.Collections.Concurrent
Imports System.Diagnostics
Imports System.IO
Imports clsModBus
Imports ModBusCom

' Starts the GSM node stand-in (stubs/nodo.sh) as slave ID 3 behind ./COM47 for the ModBus1 tests.
' SerialPort opens a pty on Mono only with the config from `stubs/nodo.sh config` (test.sh sets it).
Public Class NodoFixture
    Implements IDisposable
    Public Const ID As Byte = 3, N As Integer = 47
    ' The repository's root (the tests run from tests/bin/Debug/net48) and the stand-in's script.
    Public Shared ReadOnly Raiz As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../.."))
    ''' <summary>
    ''' Every start and stop below goes through this script; it is resolved from Raiz, so it does
    ''' not depend on the working directory.
    ''' </summary>
    Public Shared ReadOnly Script As String = Path.Combine(Raiz, "stubs/nodo.sh")

    Public Sub New()
        ' Without MONO_CONFIG the port could not be opened on the pty, and every test would fail
        ' on a timeout instead of on this clear message.
        If Environment.GetEnvironmentVariable("MONO_CONFIG") Is Nothing Then
            Throw New InvalidOperationException("Ejecutar con MONO_CONFIG=$(stubs/nodo.sh config)")
        End If
        Bash(Script & " start " & ID & " " & N)
    End Sub

    ''' <summary>
    ''' The command is wrapped in double quotes inside bash -c, so cmd itself must not contain a
    ''' double quote.
    ''' </summary>
    Public Shared Sub Bash(cmd As String)
        ' Standard output is redirected and then read to the end before waiting, so the child
        ' never blocks on a full pipe while this process waits for it to exit.
        Dim p = Process.Start(New ProcessStartInfo("bash", "-c """ & cmd & """") With {
            .UseShellExecute = False, .RedirectStandardOutput = True})
        p.StandardOutput.ReadToEnd() : p.WaitForExit()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Stopping needs only the port number, not the slave ID.
        Bash(Script & " stop " & N)
    End Sub
End Class

Public Class ModBusTests
    Implements IClassFixture(Of NodoFixture), IDisposable
    Const ID As Byte = NodoFixture.ID
    ''' <summary>
    ''' The handlers below may run on the port's thread, so events are queued here and Rta takes
    ''' them off in arrival order.
    ''' </summary>
    Private ReadOnly Ev As New BlockingCollection(Of String)
    ''' <summary>
    ''' WithEvents is what lets the Handles clauses below attach to this instance.
    ''' </summary>
    Private WithEvents MB As New ModBus1

    Public Sub New()
        MB.Baudios = 9600 : MB.Paridad = Ports.Parity.None : MB.StopBits = 1 : MB.Puerto = NodoFixture.N
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The port is released explicitly before disposal so that the next test can open the same
        ' device.
        MB.ReleaseCOM() : MB.Dispose()
    End Sub

    ' Sends one request and returns the events it raised, joined with "|".
    Private Function Rta(envio As Func(Of ModBus1.Modelo_Estados_Lectura), Optional nEventos As Integer = 1) As String
        ' Anything other than Frame_Sent means nothing went out, so no event is waited for.
        Assert.Equal(ModBus1.Modelo_Estados_Lectura.Frame_Sent, envio())
        Dim L As New List(Of String), e As String = Nothing
        For i As Integer = 1 To nEventos
            ' Each event gets its own 3-second wait, and a failure reports the events already
            ' collected, which shows where the sequence stopped.
            Assert.True(Ev.TryTake(e, 3000), "sin evento tras " & String.Join("|", L)) : L.Add(e)
        Next
        Return String.Join("|", L)
    End Function

    Private Sub MB_Recibido4x(data() As Short, n As Integer) Handles MB.Recibido4x
        Ev.Add("4x " & String.Join(",", data))
    End Sub
    Private Sub MB_Recibido0x(data() As Byte, n As Integer) Handles MB.Recibido0x
        Ev.Add("0x " & String.Join(",", data))
    End Sub
    Private Sub MB_RtdoEscrit(Rtdo As Boolean) Handles MB.RtdoEscrit
        Ev.Add("RtdoEscrit " & Rtdo)
    End Sub
    Private Sub MB_EscrituraExitosa(Area As ModBus1.AreasModBus) Handles MB.EscrituraExitosa
        Ev.Add("EscrituraExitosa")
    End Sub
    Private Sub MB_Identific(Msg As String, NextMsg As Integer) Handles MB.Identific
        Ev.Add("Identific " & Msg & " " & NextMsg)
    End Sub
    Private Sub MB_RtaCmdUsuario(data() As Byte, n As Integer) Handles MB.RtaCmdUsuario
        Ev.Add("Usr " & BitConverter.ToString(data))
    End Sub
    Private Sub MB_ErrorComunicacion(n As Integer, RxBytes() As Byte, Causa As ModBus1.Enu_Causa_Error) Handles MB.ErrorComunicacion
        Ev.Add("Error " & Causa.ToString)
    End Sub
    Private Sub MB_ErrorCRC(n As Integer, RxBytes() As Byte) Handles MB.ErrorCRC
        Ev.Add("ErrorCRC " & n)
    End Sub

    ''' <summary>
    ''' A successful write raises two events, in this order.
    ''' </summary>
    Const Ok As String = "EscrituraExitosa|RtdoEscrit True"

    <Fact>
    Public Sub Registros_escritos_se_leen_de_vuelta()
        ' Register 1 becomes 0x1234, which the bit writes below then change.
        Assert.Equal(Ok, Rta(Function() MB.Wr4x(ID, 1, &H1234), 2))
        ' Each register takes its bytes low byte first: 78,56 makes register 2 0x5678 = 22136, and
        ' BC,9A makes register 3 0x9ABC.
        Assert.Equal(Ok, Rta(Function() MB.Wr4xBytes(ID, 2, {&H78, &H56, &HBC, &H9A}), 2))
        ' 0x1234 with bit 3 set and bit 4 cleared is 0x122C; 0x9ABC is -25924 as Int16.
        Assert.Equal(Ok, Rta(Function() MB.Wr4xBit(ID, 1, 3, True), 2))
        Assert.Equal(Ok, Rta(Function() MB.Wr4xBit(ID, 1, 4, False), 2))
        ' The three values read back are registers 1, 2 and 3 from the writes above.
        Assert.Equal("4x 4652,22136,-25924", Rta(Function() MB.Leer(ID, 1, 3, ModBus1.AreasModBus.x4)))
        ' A broadcast (ID 0) is answered with the device's own ID, as FormBuscaPLC's search relies on.
        Assert.Equal("4x 22136", Rta(Function() MB.Leer(0, 2, 1, ModBus1.AreasModBus.x4)))
        ' IdEnRespuesta holds the address of the reply's sender, not the address the request was
        ' sent to.
        Assert.Equal(ID, MB.IdEnRespuesta)
    End Sub

    <Fact>
    Public Sub Coils_escritos_se_leen_de_vuelta()
        Assert.Equal(Ok, Rta(Function() MB.Wr0xCoils(ID, 1, CByte(1)), 2))
        ' These nine values fill coils 3 to 11, and coil 2 stays 0.
        Assert.Equal(Ok, Rta(Function() MB.Wr0xCoils(ID, 3, New Byte() {1, 0, 1, 1, 0, 0, 0, 0, 1}), 2))
        ' Coils 1..11: 1,0,1,0,1,1,0,0 | 0,0,1.
        Assert.Equal("0x 53,4", Rta(Function() MB.Leer(ID, 1, 11, ModBus1.AreasModBus.x0)))
        ' The test expects discrete input 11 to read 1, the same as coil 11 written above.
        Assert.Equal("0x 1", Rta(Function() MB.Leer(ID, 11, 1, ModBus1.AreasModBus.x1)))
    End Sub

    <Fact>
    Public Sub Identificacion_y_comando_de_usuario()
        ' Each answer gives the object's text and the number of the next object to ask for: object
        ' 1 leads to 2, and object 6 leads to 7.
        Assert.Equal("Identific GSM 2", Rta(Function() MB.DeviceIdentification(ID, 1)))
        Assert.Equal("Identific 1.00 7", Rta(Function() MB.DeviceIdentification(ID, 6)))
        ' The write to register 99 (0x63) is echoed as sent; the first 22 characters cover "Usr "
        ' plus the six frame bytes, so the CRC that follows is not compared.
        Assert.Equal("Usr 03-06-00-63-AB-CD-", Rta(Function() MB.UsrCmd(ID, 6, {0, 99, &HAB, &HCD})).Substring(0, 22))
        ' The read of register 99 returns the value AB CD just written by the previous command.
        Assert.StartsWith("Usr 03-03-02-AB-CD-", Rta(Function() MB.UsrCmd(ID, 3, {0, 99, 0, 1})))
    End Sub

    <Fact>
    Public Sub Puertos_y_TestCom()
        ' The device path is checked in the port list only when the tests run as root.
        If Environment.UserName = "root" Then Assert.Contains("/dev/ttyUSB" & NodoFixture.N, MB.Puertos)
        MB.Puerto = 99
        Assert.Equal("No se puede usar el puerto COM99", MB.TestCom())
        MB.Puerto = NodoFixture.N
        Assert.Equal("Puerto disponible", MB.TestCom())
        ' After a request the port stays open, so TestCom then reports it as in use.
        Rta(Function() MB.Leer(ID, 1, 1, ModBus1.AreasModBus.x3))
        Assert.Equal("El puerto está en uso", MB.TestCom())
    End Sub

    <Fact>
    Public Sub Errores_sin_respuesta_ocupado_y_datos()
        ' Address 0 and a count of 48 are refused with Err_Datos before anything is sent, so no
        ' event is waited for.
        Assert.Equal(ModBus1.Modelo_Estados_Lectura.Err_Datos, MB.Leer(ID, 0, 1, ModBus1.AreasModBus.x3))
        Assert.Equal(ModBus1.Modelo_Estados_Lectura.Err_Datos, MB.Leer(ID, 1, 48, ModBus1.AreasModBus.x3))
        Assert.Equal(ModBus1.Modelo_Estados_Lectura.Err_Datos, MB.Wr4x(ID, 0, 1))
        ' Another slave ID gets no answer: SinRta once the timeout runs out; meanwhile the port is busy.
        Dim t = Stopwatch.StartNew()
        ' The two writes inside the function run while the unanswered read is still pending.
        Assert.Equal("Error SinRta", Rta(Function()
                                             Dim r = MB.Leer(ID + 1, 1, 1, ModBus1.AreasModBus.x3)
                                             Assert.Equal(ModBus1.Modelo_Estados_Lectura.Ocupado, MB.Wr4x(ID, 1, 1))
                                             Assert.Equal(ModBus1.Modelo_Estados_Lectura.Ocupado, MB.Wr0xCoils(ID, 1, CByte(1)))
                                             Return r
                                         End Function))
        ' The elapsed time bounds the reply timeout at 9600 baud: at least 90 ms and no more than
        ' 2 s.
        Assert.InRange(t.ElapsedMilliseconds, 90, 2000)
        ' A port that takes no setting (no baud rate) leaves it free for the next request.
        MB.Baudios = 0 : Assert.Equal(9, CInt(MB.UsrCmd(ID, 3, {0, 0, 0, 1}))) : MB.Baudios = 9600
        ' This normal read must succeed, which shows that neither the failed open nor the timeout
        ' left the port stuck.
        Assert.StartsWith("4x ", Rta(Function() MB.Leer(ID, 2, 1, ModBus1.AreasModBus.x3)))
    End Sub

    ' The test plays the device on its own pty pair: a reply with a bad CRC, and a reply that
    ' follows an echo of the request (as a two-wire adapter gives).
    <Fact>
    Public Sub Respuesta_con_CRC_erroneo_y_con_eco()
        Dim Lejos = "/tmp/nodo-test-lejos"
        ' Old links from an earlier run are removed, otherwise the loop below could see them
        ' before socat has made new ones.
        File.Delete("COM49") : File.Delete(Lejos)
        ' socat joins two ptys: ModBus1 opens ./COM49, and the test plays the device on Lejos.
        Dim socat = Process.Start(New ProcessStartInfo("socat", "pty,raw,echo=0,link=COM49 pty,raw,echo=0,link=" & Lejos) With {.UseShellExecute = False})
        Try
            ' socat creates both links some time after it starts; both must exist before either
            ' end is opened.
            Do Until File.Exists("COM49") And File.Exists(Lejos) : Threading.Thread.Sleep(20) : Loop
            MB.Puerto = 49 : MB.Baudios = 1200 ' a longer reply timeout (800 ms) for this slower device
            Using Dev As New Ports.SerialPort(Lejos) With {.ReadTimeout = 2000}
                Dev.Open()
                Dim Responde = Function(eco As Boolean, dañar As Boolean) As Func(Of ModBus1.Modelo_Estados_Lectura)
                                   Return Function()
                                              Dim r = MB.Leer(ID, 1, 1, ModBus1.AreasModBus.x4)
                                              If r <> ModBus1.Modelo_Estados_Lectura.Frame_Sent Then Return r
                                              Dim Q(7) As Byte, n As Integer, P As New List(Of Byte)
                                              ' Read may return fewer bytes than asked for, so the
                                              ' loop runs until the whole 8-byte request has
                                              ' arrived.
                                              Do While n < 8 : n += Dev.Read(Q, n, 8 - n) : Loop
                                              Assert.Equal(3, Q(1)) ' holding registers (4x): function 3
                                              If eco Then P.AddRange(Q)
                                              ' The reply holds the address, function 3, a byte
                                              ' count of 2 and the value 0x1234, with its last two
                                              ' bytes left for the CRC.
                                              Dim R2 As Byte() = {ID, 3, 2, &H12, &H34, 0, 0}
                                              ' The CRC covers only the first five bytes.
                                              Dim c = New clsCRC16().CRC16(R2, 5, 0)
                                              ' The high CRC byte goes first here; when dañar is
                                              ' set, flipping bit 0 of the last byte makes the
                                              ' check fail.
                                              R2(5) = c >> 8 : R2(6) = (c And &HFF) Xor If(dañar, 1, 0)
                                              P.AddRange(R2)
                                              Dev.Write(P.ToArray(), 0, P.Count)
                                              Return r
                                          End Function
                               End Function
                ' 7 is the number of bytes received in the rejected reply.
                Assert.Equal("ErrorCRC 7", Rta(Responde(False, True)))
                ' The 8-byte echo comes before the real reply, and the expected 4660 (0x1234)
                ' shows the echo being skipped.
                Assert.Equal("4x 4660", Rta(Responde(True, False)))
            End Using
        Finally
            ' Killing socat and removing the links happens even when an assertion fails, so the
            ' next run starts clean.
            socat.Kill() : File.Delete("COM49") : File.Delete(Lejos)
        End Try
    End Sub
End Class
