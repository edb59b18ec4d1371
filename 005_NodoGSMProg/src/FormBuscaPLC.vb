' Scans a serial port for a Modbus device by trying each checked baud rate and, optionally, each
' slave ID from the chosen one up to 255, then reads the device's identification strings. A timer
' drives the work: in the search stage each tick reads holding register 9001 with the current
' port, baud rate and ID. ModBus1 error events move to the next baud/ID pair, while a reply
' switches the stage to identification. Identification ticks request seven steps in turn, and the
' Identific event stores the model and ROM text. Once the stage reaches Terminado the timer stops,
' and if a model, a ROM and a nonzero ID were gathered, the user can raise ID_Modelo with a file
' name built from them.
Imports System.IO.Ports
Imports clsModBus

Public Class FormBuscaPLC
    ''' <summary>
    ''' The stage tmrTOut_Tick switches on. Terminado is set by Stop, by NextItemSearch when no
    ''' candidates remain, or after the last identification step, and the next tick then stops the
    ''' timer.
    ''' </summary>
    Private Enum E_Etapa
        Busca_ID = 0
        Identificando = 1
        Terminado = 255
    End Enum
    Private WithEvents MB As New ModBus1
    ''' <summary>
    ''' Rebuilt from the check boxes by ArmaBusqueda on every search. iB indexes it and returns to 0
    ''' whenever the ID advances.
    ''' </summary>
    Private cBaud As New List(Of Integer)
    Private iB As Integer           'índice a cBaud
    Private ID As Byte              'ID que se está usando en el momento
    Private Puerto As String        'Puerto usado en el momento
    Private Completado As Boolean
    Private Etapa As E_Etapa        ''Terminado' indica que ya no debe buscar más
    Private PasoIde As Integer      'número de pedido/identificación
    Private _Modelo As String       'Modelo recibido del ID
    Private _ROM As String          'No serie ROM (seguida de .bin)

#Region "Interface"
    Private Delegate Sub DelClick()
    ''' <summary>
    ''' When called off the button's thread it re-enters itself through Invoke, so the stop logic
    ''' runs on the UI thread.
    ''' </summary>
    Public Sub ClickStop()
        If cmdDetener.InvokeRequired Then
            Dim MyDelegate As New DelClick(AddressOf ClickStop)
            Me.Invoke(MyDelegate)
        Else
            cmdDetener.PerformClick()
        End If
    End Sub

    Private Delegate Sub DelMsg(ByVal M As String)
    Public Sub MsgDele(ByVal M As String)
        If lstRtdo.InvokeRequired Then
            Dim MyDelegate As New DelMsg(AddressOf MsgDele)
            Me.Invoke(MyDelegate, New Object() {M})
        Else
            lstRtdo.Items.Add(M)
        End If
    End Sub

    Private Delegate Sub DelLb(ByVal M As String, ByVal Sender As Object)
    ''' <summary>
    ''' Sender is typed Object, so InvokeRequired and text are resolved late, at run time.
    ''' </summary>
    Public Sub LbDele(ByVal M As String, ByVal Sender As Object)
        If Sender.InvokeRequired Then
            Dim MyDelegate As New DelLb(AddressOf LbDele)
            Me.Invoke(MyDelegate, New Object() {M, Sender})
        Else
            Sender.text = M
        End If
    End Sub
#End Region

    Private Sub FormBuscaPLC_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        If e.KeyChar = Chr(Keys.Escape) Then
            ' Buscar is disabled while a search runs, so Escape stops a running search and
            ' otherwise closes the form.
            If Not cmdBuscar.Enabled Then cmdDetener.PerformClick() Else cmdExit.PerformClick()
        End If
        If e.KeyChar = Chr(Keys.Enter) Then
            If cmdBuscar.Enabled Then cmdBuscar.PerformClick()
        End If
    End Sub

    Private Sub FormBuscaPLC_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        cbPuerto.Items.AddRange(MB.Puertos)
        If cbPuerto.Items.Count <> 0 Then
            cbPuerto.SelectedIndex = 0
            ' Prefers the port shown on the main form. If that port is not listed, the first port
            ' stays selected. Selecting a port also sets Puerto through SelectedIndexChanged.
            Dim P As String = GL.frmMain.lbPuerto.Text
            Dim i As Integer = cbPuerto.FindStringExact(P, 0)
            If i >= 0 Then cbPuerto.SelectedIndex = i
        Else
            MsgDele("No hay puertos serie disponibles")
            cmdBuscar.Enabled = False
        End If

        ' Index 0 holds ID 1, so the default starting ID is 1.
        For i As Integer = 1 To 255
            cbIDs.Items.Add(i.ToString)
        Next
        cbIDs.SelectedIndex = 0
    End Sub

    Private Sub cmdExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExit.Click
        MB.Dispose()
        tmrTOut.Enabled = False
        Me.Dispose()
    End Sub

#Region "Busca"
    Private Sub cmdBuscar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBuscar.Click
        ' ArmaBusqueda returns False when no baud rate is checked, leaving the buttons as they
        ' were.
        If Not ArmaBusqueda() Then Exit Sub
        cmdBuscar.Enabled = False
        cmdDetener.Enabled = True
        cmdToROM.Enabled = False
        _Modelo = "" : _ROM = ""
        iB = 0
        ID = CByte(Val(cbIDs.Text))
        Completado = False
        Etapa = E_Etapa.Busca_ID
        lstRtdo.Items.Clear()
        MsgDele("Buscando...")
        ' Each 300 ms tick issues either one probe read or one identification step.
        tmrTOut.Interval = 300 : tmrTOut.Start()
        Debug.Print(tmrTOut.Enabled)
    End Sub

    Private Sub cmdPausa_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPausa.Click

    End Sub

    Private Sub cmdDetener_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDetener.Click
        cmdBuscar.Enabled = True : cmdDetener.Enabled = False
        ' Terminado makes the next tick stop the timer.
        Completado = True
        Etapa = E_Etapa.Terminado
        MB.ReleaseCOM()
        MsgDele("Detenido")
    End Sub
#End Region

    Private Sub tmrTOut_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrTOut.Tick
        Select Case Etapa
            Case E_Etapa.Busca_ID
                With MB
                    .Paridad = Parity.None : .PuertoN = Puerto : .StopBits = 1
                    .Baudios = cBaud(iB)
                    ' Without the by-ID option, ID 0 is sent and the device's real ID is read from
                    ' its reply in MB_Recibido4x.
                    If Not opPorID.Checked Then ID = 0
                    LbDele(ID.ToString, lbID) : LbDele(cBaud(iB).ToString, lbBaud)
                    Dim K As ModBus1.Modelo_Estados_Lectura
                    ' The one-register read in the 4x area is only a probe. Success arrives
                    ' through Recibido4x, and failure through ErrorComunicacion or ErrorCRC.
                    K = .Leer(ID, 9001, 1, clsModBus.ModBus1.AreasModBus.x4)
                    Debug.Print(K)
                End With
            Case E_Etapa.Identificando
                MB.DeviceIdentification(ID, PasoIde)
                PasoIde += 1
                ' PasoIde runs from 0 to 6, so seven requests are sent before the stage ends.
                If PasoIde >= 7 Then Etapa = E_Etapa.Terminado
            Case E_Etapa.Terminado
                tmrTOut.Enabled = False
                ClickStop()
                ' Both strings come from Identific steps 2 and 7. With ID 0 the ROM button stays
                ' disabled.
                If _Modelo <> "" And _ROM <> "" And ID > 0 Then
                    cmdToROM.Enabled = True
                    Debug.Print(_Modelo & "_ROM_" & _ROM & ".DSC")
                End If
            Case Else
        End Select
    End Sub

    ''' <summary>
    ''' Example: with 9600 and 19200 checked and by-ID search starting at 5, the order is 5/9600,
    ''' 5/19200, 6/9600, and so on. Without by-ID, one pass over the rates ends the search. At ID
    ''' 255 the search ends instead of incrementing, so the Byte never overflows.
    ''' </summary>
    Public Sub NextItemSearch()
        iB += 1
        If iB >= cBaud.Count Then       'pasamos a siguiente ID
            iB = 0
            If opPorID.Checked Then
                If ID >= 255 Then
                    Completado = True
                    Etapa = E_Etapa.Terminado
                Else
                    ID += 1
                End If
            Else
                Completado = True
                Etapa = E_Etapa.Terminado
            End If
        End If
    End Sub
    Private Function ArmaBusqueda() As Boolean
        cBaud.Clear()
        If chk4800.Checked Then cBaud.Add(4800)
        If chk9600.Checked Then cBaud.Add(9600)
        If chk14400.Checked Then cBaud.Add(14400)
        If chk19200.Checked Then cBaud.Add(19200)

        If cBaud.Count = 0 Then
            MsgDele("No se ha elegido Baudios")
            ClickStop()
            Return False
        Else
            Return True
        End If
    End Function
#Region "En MB"
    Private Sub MB_ErrorComunicacion(ByVal nRxBytes As Integer, ByVal RxBytes() As Byte, ByVal Causa As clsModBus.ModBus1.Enu_Causa_Error) Handles MB.ErrorComunicacion
        NextItemSearch()
    End Sub
    Private Sub MB_ErrorCRC(ByVal nRxBytes As Integer, ByVal RxBytes() As Byte) Handles MB.ErrorCRC
        NextItemSearch()
    End Sub
    Private Sub MB_Identific(ByVal Msg As String, ByVal NextMsg As Integer) Handles MB.Identific
        Select Case NextMsg
            Case 1 : MsgDele("    Fabricante: " & Msg)
            Case 2 : MsgDele("*   Modelo: " & Msg) : _Modelo = Msg
            Case 3 : MsgDele("    ROM BIOS: " & Msg)
            Case 4 : MsgDele("    web: " & Msg)
            Case 5 : MsgDele("    Nombre: " & Msg)
            Case 6 : MsgDele("    ROM/Hardware rev.: " & Msg)
            ' Dots are stripped, so "1.2" becomes "12" for the .DSC file name.
            Case 7 : MsgDele("*   Definición ROM base prog.: " & Msg) : _ROM = Msg.Replace(".", "")
            Case 8 : MsgDele("7 " & Msg)
        End Select
    End Sub
    Private Sub MB_Recibido4x(ByVal data() As Short, ByVal nRxBytes As Integer) Handles MB.Recibido4x
        Completado = True
        MsgDele("...hallado.")
        ' Taking the ID from the reply gives the real address even when ID 0 was sent.
        ID = MB.IdEnRespuesta : MsgDele("*   ID = " & ID.ToString)
        MsgDele("Identificando...") : PasoIde = 0
        Etapa = E_Etapa.Identificando
    End Sub
    Private Sub MB_WatchDog() Handles MB.WatchDog
    End Sub
#End Region

    Private Sub cbPuerto_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbPuerto.SelectedIndexChanged
        ' Puerto is set only here, so each tick uses whichever port is currently selected.
        Puerto = cbPuerto.Text
    End Sub

    Public Event ID_Modelo(ByVal ID As Byte, ByVal DefROM As String)
    Private Sub cmdToROM_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdToROM.Click
        ' Raises the event with a name such as "M_ROM_12.DSC" for model "M" and ROM "12", then
        ' disposes the form.
        RaiseEvent ID_Modelo(ID, _Modelo & "_ROM_" & _ROM & ".DSC")
        Dispose()
    End Sub
End Class
