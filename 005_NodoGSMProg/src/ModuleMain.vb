Module ModuleMain
    Public Structure S_Operadora
        Dim Pais As String
        Dim Oper As String
    End Structure

    Public Structure S_Global
        Dim frmMain As frmMain
        Dim NomProg As String
        Dim Operadoras As List(Of S_Operadora)
    End Structure
    Public GL As S_Global

    ''' <summary>
    ''' Lee la lista de operadoras: una por línea, país y operadora separados por un tabulador.
    ''' </summary>
    Public Function CargaOperadoras(ByVal Arch As String) As List(Of S_Operadora)
        Dim L As New List(Of S_Operadora)
        If Not IO.File.Exists(Arch) Then Return L
        For Each S As String In IO.File.ReadAllLines(Arch)
            Dim A() As String = Split(S, vbTab)
            If A.Length < 2 Then Continue For
            Dim Op As S_Operadora
            Op.Pais = A(0).Trim : Op.Oper = A(1).Trim
            L.Add(Op)
        Next
        Return L
    End Function
End Module
