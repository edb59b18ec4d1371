Partial Public Class ModBus1
    ' Bytes recibidos de la respuesta en curso.
    Private Rx As List(Of Byte)
    ' Escrituras de coils encoladas por Wr0x.
    Private MemWr0x As New Queue(Of Modelo_WrQueue0x)

    Private Structure Modelo_WrQueue0x
        Dim Direc As Integer
        Dim Valor As Byte
    End Structure

    Public Shared Function BuscaEco(ByVal R() As Byte, _
                              ByVal Eco() As Byte, _
                              ByVal Start As Integer _
                              ) As Integer
        'busca el array Eco dentro el array R a partir del byte numero Start
        ' retorna -1 si no lo encuentra sino el número del byte donde comienza.
        Dim Cnt, i As Integer
        Dim Encontre As Boolean

        Cnt = R.Length - Eco.Length
        If Cnt < 0 Then Return -1

        For i = Start To Cnt Step 1
            Encontre = True

            For j As Integer = 0 To Eco.Length - 1
                If R(i + j) <> Eco(j) Then
                    Encontre = False
                    Exit For
                End If
            Next j

            If Encontre Then Exit For

        Next i
        If Encontre Then Return i
        Return -1
    End Function
End Class
