Namespace Global.ClassStrMenu

    ''' <summary>
    ''' Compila el menú del fuente ([SECTION MENU] y [SECTION MENUITEMS]) a los bytes que siguen al
    ''' código (formato en el README). Las direcciones de las variables se dan en la memoria plana
    ''' V, M, I, Q, AI, AQ, SM, TP, CT, con los largos de área que fija Compila.
    ''' </summary>
    Public Class MnStr

        ''' <summary>
        ''' Pide al compilador la variable de una dirección plana; éste la deja en EQU_a_pedido.
        ''' </summary>
        Public Event Dame_EQU_de(ByVal Direcc As Integer)

        Public Structure S_MenuItem
            Dim Msg As String
            Dim Level As Integer
            Dim Var As String
            Dim MaxVal As String
            ''' <summary>Decimales; 128 = los da la variable ("Var"), -1 = sin punto.</summary>
            Dim Punto As Integer
        End Structure

        Public LargoV, LargoM, LargoI, LargoQ, LargoAI, LargoAQ, LargoSM, LargoTP, LargoCT As Integer
        ''' <summary>Largo máximo de cada mensaje del menú (del descriptor); 0 = sin límite.</summary>
        Public MenuExt As Integer
        Public EQUs As ClassEQU.ClassEQU
        Public PassSuper As String
        Public PassAdmin As String
        Public PntVar As ClassEQU.ClassEQU.Modelo_EQU
        Public EQU_a_pedido As ClassEQU.ClassEQU.Modelo_EQU
        Public UltimoError As String = ""

        Private Items As New List(Of S_MenuItem)
        Private Bytes() As Byte

        Public Sub ClearItems()
            Items.Clear()
        End Sub

        Public Sub AddItem(ByVal Mi As S_MenuItem)
            Items.Add(Mi)
        End Sub

        Public ReadOnly Property CompiledMenuBytes As Byte()
            Get
                Return Bytes
            End Get
        End Property

        Public Function Compila() As Boolean
            UltimoError = ""
            Bytes = Nothing
            If Items.Count = 0 Then
                UltimoError = "no hay ítems de menú"
                Return False
            End If
            Dim B As New List(Of Byte)
            AddU16(B, Val(PassSuper))
            AddU16(B, Val(PassAdmin))
            If IsNothing(PntVar.Variable) Then AddU16(B, &HFFFF) Else AddU16(B, DirPlana(PntVar))
            B.Add(CByte(Items.Count))
            For n As Integer = 0 To Items.Count - 1
                Dim Mi As S_MenuItem = Items(n)
                Dim Txt As String = Mi.Msg & ""
                If MenuExt > 0 And Txt.Length > MenuExt Then Txt = Txt.Substring(0, MenuExt)
                B.Add(CByte(Txt.Length))
                B.AddRange(System.Text.Encoding.ASCII.GetBytes(Txt))
                B.Add(CByte(Mi.Level And 255))
                B.Add(CByte(Mi.Punto And 255))
                If Mi.Var = "" Then
                    AddU16(B, &HFFFF)
                    B.Add(255)
                Else
                    Dim EQ As ClassEQU.ClassEQU.Modelo_EQU
                    If IsNumeric(Mi.Var) Then
                        ' Una dirección plana: el compilador dice qué variable hay allí.
                        EQU_a_pedido = Nothing
                        RaiseEvent Dame_EQU_de(CInt(Mi.Var))
                        EQ = EQU_a_pedido
                    Else
                        EQ = EQUs.BuscaEQU(Mi.Var)
                    End If
                    If IsNothing(EQ.Variable) Or EQ.Area = ClassEQU.ClassEQU.Area_de_EQU.NoDef Then
                        UltimoError = "variable '" & Mi.Var & "' no hallada (ítem " & (n + 1).ToString & ")"
                        Return False
                    End If
                    AddU16(B, DirPlana(EQ))
                    B.Add(CByte(EQ.Talla))
                End If
                Dim Mx As Integer = CInt(Val(Mi.MaxVal))
                B.AddRange(BitConverter.GetBytes(Mx))
            Next
            Bytes = B.ToArray
            Return True
        End Function

        ''' <summary>
        ''' Dirección del EQU en la memoria plana; en un bit, (dirección &lt;&lt; 4) + bit.
        ''' </summary>
        Private Function DirPlana(ByVal EQ As ClassEQU.ClassEQU.Modelo_EQU) As Integer
            Dim D As Integer = ClassEQU.ClassEQU.DirPlana(EQ, LargoV, LargoM, LargoI, LargoQ, LargoAI, LargoAQ, LargoSM, LargoTP, LargoCT)
            If EQ.IsBool Then D = (D << 4) + EQ.nBit
            Return D
        End Function

        Private Sub AddU16(ByVal B As List(Of Byte), ByVal V As Integer)
            B.Add(CByte(V And 255))
            B.Add(CByte((V >> 8) And 255))
        End Sub

    End Class

End Namespace
