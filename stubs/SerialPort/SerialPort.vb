Imports System.Threading

' Stands in for the parts of System.IO.Ports.SerialPort that Mono lacks: Mono never raises
' DataReceived and throws NotImplementedException on setting ReceivedBytesThreshold or DiscardNull
' (here they only hold the value: ModBus1 sets the framework's defaults, 1 and False). Compiled into
' clsModBus, where ModBus1's "As SerialPort" finds this class before the imported System.IO.Ports one;
' everything else is the framework's port. While the port is open a thread watches for received
' bytes and raises DataReceived (its arguments are Nothing: the framework's can't be built).
Friend Class SerialPort
    Inherits System.IO.Ports.SerialPort

    Public Shadows Event DataReceived As IO.Ports.SerialDataReceivedEventHandler
    Public Shadows Property ReceivedBytesThreshold As Integer = 1
    Public Shadows Property DiscardNull As Boolean
    Private Vigia As Thread

    Public Shadows Sub Open()
        MyBase.Open()
        If Vigia IsNot Nothing AndAlso Vigia.IsAlive Then Exit Sub
        Vigia = New Thread(AddressOf Vigilar) With {.IsBackground = True}
        Vigia.Start()
    End Sub

    Private Sub Vigilar()
        Try
            Do While IsOpen
                If BytesToRead >= ReceivedBytesThreshold Then RaiseEvent DataReceived(Me, Nothing)
                Thread.Sleep(2)
            Loop
        Catch ex As Exception ' closed or disposed meanwhile
        End Try
    End Sub
End Class
