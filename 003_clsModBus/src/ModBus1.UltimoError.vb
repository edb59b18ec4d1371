' Carries the last error's message and an identifier of where it was raised.
Partial Public Class ModBus1
    Public Structure S_LastErr
        Dim Msg As String
        Dim Id As String
    End Structure
End Class
