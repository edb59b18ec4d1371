Option Explicit On
Option Infer Off
Imports System.IO

Public Class clsDescompilaCP121

#Region "Miembros Globales"

    Public Advertencias As New List(Of String)
    Private CRC As New clsCRC16 'As clsCRC16
    Private BN() As Byte ' Binary Nodo in BYTEs, just few lines
    Private LC As S_locales

    ''' <summary>
    ''' Header at file start: CRC at 0, Id at 2, COM2 config at 3, baud at 4, delays at 6 and 7,
    ''' size at 8, date at 10, menu length at 12; code begins at 16.
    ''' </summary>
    Structure S_Encabezado
        Dim CRC As UInt16
        Dim IdPLC As Byte
        Dim Com2Cfg As String
        Dim Com2Bau As Integer
        Dim Com1Dem As Byte
        Dim Com2Dem As Byte
        Dim Tamaño As Integer
        Dim FechaPr As String
        Dim MenuLng As Integer
    End Structure

    Private Structure S_locales
        Public Descriptor As ClassInstDesc.Descriptor
        Dim Head As S_Encabezado
        Dim JmpLbl As List(Of String)
        Dim JmpAdr As List(Of UInt16)
        Public FEQ_sm As List(Of String)
        Public FEQ_na As List(Of String)

    End Structure

#End Region

    Public Sub New()
        LC.JmpAdr = New List(Of UInt16)
        LC.JmpLbl = New List(Of String)
        LC.FEQ_sm = New List(Of String)
        LC.FEQ_na = New List(Of String)
    End Sub

    Public Property Descriptor() As ClassInstDesc.Descriptor
        Get
            Return LC.Descriptor
        End Get
        Set(value As ClassInstDesc.Descriptor)
            LC.Descriptor = value
            ' The FEQ lists are rebuilt only here, so a later change to CadenaFEqu is not seen
            ' until Descriptor is set again.
            ExtractFEQ()
        End Set
    End Property

    Public Function Descompila(ByVal FName As String) As String
        Dim Out As String
        Dim Sout As String
        Dim ln() As String
        Dim i As Integer
        Dim Cad As String
        Dim Opc As UInt16
        Dim Tmp As String
        Dim Obj As ClassInstDesc.ClassSubInstruccion
        Dim Dec As Integer     ' decimal point readjust of nodo var
        Dim AVal As Integer    ' auxiliar
        Dim LVal As Long       ' auxiliar
        Dim FVal As Single     ' auxiliar
        Dim Des As DateTime
        Dim Tms() As String
        Dim Msk As ClassInstDesc.Descriptor.s_Param_compil
        Dim iVar As Integer
        Dim FVar As Integer
        Dim Tipo As String
        Dim SVal As Int16
        Dim DVal As Double
        Dim SGLE As Single
        Dim LinAdr As New List(Of Integer)  ' offset and position in Out of each line written
        Dim LinPos As New List(Of Integer)

        If Not IO.File.Exists(FName) Then Return Nothing

        ' The header reads below need at least 14 bytes, or BitConverter throws.
        BN = File.ReadAllBytes(FName)

        '--- Converts file's header
        LC.Head.CRC = BitConverter.ToUInt16(BN, 0)

        LC.Head.IdPLC = BN(2)    ' gets  Id

        ' COM2 configuration [parity, data, stop, baudrate]
        Select Case (BN(3) And &H3)   'bit0, bit1: parity
            Case 0
                Tmp = "n,"
            Case 1
                Tmp = "o,"
            Case 2
                Tmp = "e,"
            Case 3
                Tmp = "m,"
        End Select

        If (BN(3) And &H4) = 0 Then   'bit2: stop (1 o 2), como lo escribe ClassPLC.clsCP121
            Tmp = Tmp & "1"
        Else
            Tmp = Tmp & "2"
        End If
        LC.Head.Com2Cfg = Tmp

        LC.Head.Com2Bau = BitConverter.ToUInt16(BN, 4)      ' baudrate

        LC.Head.Com1Dem = BN(6)    ' demoras
        LC.Head.Com2Dem = BN(7)
        LC.Head.Tamaño = BitConverter.ToUInt16(BN, 8)      ' File's size

        ' Packed as an MS-DOS date: bits 0-4 day, 5-8 month, 9-15 years since 1980. Day and month
        ' are printed without padding.
        AVal = BitConverter.ToUInt16(BN, 10)        'Date of compilation
        i = AVal And &H1F      'Day
        Tmp = i.ToString & "/"
        i = (AVal >> 5) And &HF    'Month
        Tmp = Tmp & i.ToString & "/"
        i = ((AVal >> 9) And &H7F) + 1980
        LC.Head.FechaPr = Tmp & i.ToString
        LC.Head.MenuLng = BitConverter.ToUInt16(BN, 12)

        ' print header 
        '
        Out = "; Ralvovel S.R.L." & VbCrLf
        Out = Out & "; --------------------------------------------------" & VbCrLf
        Out = Out & ";  " & VbCrLf
        Out = Out & "; Descompilado el " & Now.Date.ToString() & VbCrLf
        Out = Out & "; --------------------------------------------------" & VbCrLf
        Out = Out & "; Fecha prog. " & LC.Head.FechaPr & VbCrLf
        Out = Out & "; Config. COM2 " & LC.Head.Com2Bau.ToString & "," & LC.Head.Com2Cfg & VbCrLf
        Out = Out & ";  " & VbCrLf
        Out = Out & "; --------------------------------------------------" & VbCrLf
        Out = Out & ";  " & VbCrLf


        ' Jump lists are per file; without clearing, labels from an earlier file would attach to
        ' matching offsets here.
        LC.JmpLbl.Clear()
        LC.JmpAdr.Clear()

        ' 10 raised to DecTP, e.g. DecTP 2 gives 100. Descriptor must be assigned before
        ' Descompila is called.
        Dec = 10 ^ LC.Descriptor.ParaCmpl.DecTP

        iVar = 16 ' offset to BN start after header  '
        ' Last offset before the trailing menu block of MenuLng bytes, e.g. a 200-byte file with
        ' MenuLng 40 stops at 159.
        FVar = BN.Length - 1 - (LC.Head.MenuLng)

        While (iVar <= FVar)

            ' Start offset of this instruction, kept for the jump-label match.
            AVal = iVar
            Opc = BitConverter.ToUInt16(BN, iVar)
            iVar = iVar + 2

            Obj = Opc2SbI(Opc)

            If IsNothing(Obj) Then   'No existe esa OpCode
                ' The reported offset is two past the opcode's start, since iVar has already moved
                ' over it.
                Sout = "No se puede descompilar el valor 0x" & Hex(Opc) & " @ " & iVar.ToString
                MessageBox.Show(Sout, "Error", MessageBoxButtons.OK, MessageBoxIcon.Hand)
                ' Decoding stops at the first unknown opcode and returns the text built so far,
                ' unlike the Nothing returned for a missing file.
                Return Out
            End If

            Tmp = vbTab & vbTab & Obj.NombreRaiz & " "    'Defoult 2 tabs
            ' The name must contain "__"; the part after it lists operand types in the order their
            ' bytes follow the opcode.
            ln = Split(Obj.Nombre, "__")   ' better rigth side 
            ' Variables orders are separated with commas or ends 
            If ln(1).EndsWith(",") Then ln(1) = ln(1).Substring(0, ln(1).Length - 1)  'Remove end comma 
            ln = Split(ln(1), ",")

            ' Widths per type: BYTE and C8 1, C32 and CF 4, the rest 2. A width that
            ' differs from the compiled file misaligns every following opcode.
            For i = 0 To ln.Length - 1

                Select Case ln(i)
                    Case LC.Descriptor.E_TipoVariable(ClassInstDesc.ClassSubInstruccion.E_TipoVariable.[BYTE]).ToUpper
                        Tmp = Tmp & BN(iVar).ToString & ", "
                        iVar = iVar + 1

                    Case LC.Descriptor.E_TipoVariable(ClassInstDesc.ClassSubInstruccion.E_TipoVariable.C16).ToUpper

                        ' With flg_tp the first operand prints as a "tp" name and the second as a
                        ' scaled value with no trailing comma; a later operand of this type prints
                        ' nothing but still consumes 2 bytes.
                        If (Obj.Flags And ClassInstDesc.ClassSubInstruccion.E_FLAGS.Is_Tp) = ClassInstDesc.ClassSubInstruccion.E_FLAGS.Is_Tp Then
                            Select Case i
                                Case 0
                                    Tmp = Tmp & "tp" & BitConverter.ToInt16(BN, iVar).ToString & ", "
                                Case 1
                                    SVal = BitConverter.ToInt16(BN, iVar)
                                    ' Division gives a floating result, e.g. raw 1234 with Dec 100
                                    ' prints 12.34, using the current culture's decimal mark.
                                    Tmp = Tmp & (SVal / Dec).ToString
                            End Select
                        Else
                            Tmp = Tmp & BitConverter.ToInt16(BN, iVar).ToString & ", "
                        End If
                        iVar = iVar + 2

                    Case LC.Descriptor.E_TipoVariable(ClassInstDesc.ClassSubInstruccion.E_TipoVariable.C32).ToUpper
                        Tmp = Tmp & BitConverter.ToInt32(BN, iVar).ToString & ", "
                        iVar = iVar + 4

                    Case LC.Descriptor.E_TipoVariable(ClassInstDesc.ClassSubInstruccion.E_TipoVariable.C8).ToUpper
                        Tmp = Tmp & BN(iVar).ToString & ", "
                        iVar = iVar + 1

                    Case LC.Descriptor.E_TipoVariable(ClassInstDesc.ClassSubInstruccion.E_TipoVariable.CF).ToUpper
                        SGLE = BitConverter.ToSingle(BN, iVar)
                        Sout = SGLE.ToString
                        ' ToString follows the current culture, so the decimal mark may be a
                        ' comma; both are checked before ".0" is added.
                        If Not (Sout.Contains(".") Or Sout.Contains(",")) Then Sout = Sout & ".0" ' Esto es para que lo reconozca como single y no int
                        ' ya que eso puede traer problemas en categorar el cambio entre OpCodes
                        Tmp = Tmp & Sout & ", "
                        iVar = iVar + 4


                    Case LC.Descriptor.E_TipoVariable(ClassInstDesc.ClassSubInstruccion.E_TipoVariable.BOOL).ToUpper
                        Tmp = Tmp & Dir2Name(iVar, ClassInstDesc.ClassSubInstruccion.E_TipoVariable.BOOL) & ", "
                        iVar = iVar + 2

                    Case LC.Descriptor.E_TipoVariable(ClassInstDesc.ClassSubInstruccion.E_TipoVariable.INT).ToUpper
                        Tmp = Tmp & Dir2Name(iVar, ClassInstDesc.ClassSubInstruccion.E_TipoVariable.INT) & ", "
                        iVar = iVar + 2

                    Case LC.Descriptor.E_TipoVariable(ClassInstDesc.ClassSubInstruccion.E_TipoVariable.JUMPTO).ToUpper
                        Tmp = Tmp & Dir2Name(iVar, ClassInstDesc.ClassSubInstruccion.E_TipoVariable.JUMPTO) & ", "
                        iVar = iVar + 2

                    Case LC.Descriptor.E_TipoVariable(ClassInstDesc.ClassSubInstruccion.E_TipoVariable.LNG).ToUpper
                        Tmp = Tmp & Dir2Name(iVar, ClassInstDesc.ClassSubInstruccion.E_TipoVariable.LNG) & ", "
                        iVar = iVar + 2

                    ' Consumes no bytes and prints nothing; VB does not fall through into the
                    ' SNG case below.
                    Case LC.Descriptor.E_TipoVariable(ClassInstDesc.ClassSubInstruccion.E_TipoVariable.No).ToUpper
                    Case LC.Descriptor.E_TipoVariable(ClassInstDesc.ClassSubInstruccion.E_TipoVariable.SNG).ToUpper
                        Tmp = Tmp & Dir2Name(iVar, ClassInstDesc.ClassSubInstruccion.E_TipoVariable.SNG) & ", "
                        iVar = iVar + 2

                    Case Else
                        ' An unknown type name consumes no bytes, so later operands are read from
                        ' the same offset; the descriptor must name every operand type it uses.
                        Debug.Print(ln(i))

                End Select

            Next

            Tmp = Tmp.TrimEnd
            ' Drops the comma left by the last operand.
            If Tmp.EndsWith(",") Then Tmp = Tmp.Substring(0, Tmp.Length - 1)

            If LC.JmpAdr.Count Then

                ' A label is attached here when a jump naming this address was decoded earlier
                ' (forward jumps); backward jumps get theirs after the loop. The match uses the raw
                ' stored address, which must equal the instruction's file offset counted from the
                ' header start.
                i = LC.JmpAdr.IndexOf(AVal)
                If i >= 0 Then
                    ' Aca viene la autocorreccion del espaciado, en si no se calcula, se sabe que si pasa los tres 
                    ' se tiene que arreglar sumando un caracter o x'0d'
                    If LC.JmpLbl(i).Length >= 4 Then Tmp = Tmp.Replace(vbTab & vbTab, vbTab)
                    Tmp = LC.JmpLbl(i) & Tmp
                End If
            End If

            LinAdr.Add(AVal) : LinPos.Add(Out.Length)
            Out = Out & Tmp & VbCrLf

        End While

        ' Lines named only by later (backward) jumps still start with a tab: they get their label,
        ' from the last line up so the positions before stay valid.
        For k As Integer = LinAdr.Count - 1 To 0 Step -1
            i = LC.JmpAdr.IndexOf(LinAdr(k))
            If i >= 0 AndAlso Out.Chars(LinPos(k)) = vbTab Then
                Out = Out.Insert(LinPos(k), LC.JmpLbl(i))
                If LC.JmpLbl(i).Length >= 4 Then Out = Out.Remove(LinPos(k) + LC.JmpLbl(i).Length, 1)
            End If
        Next

        Return Out

    End Function 'Descompila

    ''' <summary>
    ''' D is Int16, so an operand offset above 32767 overflows when iVar is passed in.
    ''' </summary>
    Private Function Dir2Name(ByVal D As Int16, ByVal T As ClassInstDesc.ClassSubInstruccion.E_TipoVariable) As String

        Dim Dir As UInt16
        Dim Aux As UInt16
        Dim Cnt As UInt16

        Dir2Name = ""

        Select Case T
            Case ClassInstDesc.ClassSubInstruccion.E_TipoVariable.BOOL
                Dir = BitConverter.ToUInt16(BN, D)    'get value
                ' Low 4 bits are the bit number and the upper 12 the area address, e.g. 0x0123
                ' names address 0x12 (18), bit 3.
                Cnt = Dir And &HF   ' gets counter
                Aux = Dir >> 4     ' gets area
                Dir2Name = AreaDePertenencia(Aux)
                Dir2Name = Dir2Name & "." & Cnt.ToString


            Case ClassInstDesc.ClassSubInstruccion.E_TipoVariable.INT
                Dir = BitConverter.ToUInt16(BN, D)
                Dir2Name = AreaDePertenencia(Dir)


            Case ClassInstDesc.ClassSubInstruccion.E_TipoVariable.JUMPTO    ' O OJO
                ' tratado como salto, solo funciona si lleva sufijo L_
                ' se espera "#L_####" where ellos son direcciones hexadecimales
                Dir = BitConverter.ToUInt16(BN, D)
                ' The raw address is kept for that match, while the label shows it minus
                ' OffsetJumps in hex, e.g. raw 0x50 with OffsetJumps 0x10 gives "L_40".
                LC.JmpAdr.Add(Dir)
                Dir = Dir - LC.Descriptor.ParaCmpl.OffsetJumps
                Dir2Name = "L_" & Hex(Dir)
                LC.JmpLbl.Add(Dir2Name)

            Case ClassInstDesc.ClassSubInstruccion.E_TipoVariable.LNG
                Dir = BitConverter.ToUInt16(BN, D)
                Dir2Name = AreaDePertenencia(Dir)

            Case ClassInstDesc.ClassSubInstruccion.E_TipoVariable.SNG
                Dir = BitConverter.ToUInt16(BN, D)
                Dir2Name = AreaDePertenencia(Dir)

        End Select
    End Function

    ' Gets sub instruction with the OpCode
    ' 
    Private Function Opc2SbI(ByVal Opc As UInt16) As ClassInstDesc.ClassSubInstruccion
        Dim Inst As ClassInstDesc.ClassInstruccion
        Dim SInst As ClassInstDesc.ClassSubInstruccion

        ' The first sub-instruction with this opcode wins; Nothing if none matches, which the
        ' caller treats as a decode error.
        For Each Inst In LC.Descriptor.Inst.Values
            For Each SInst In Inst.SubInstr.Values
                If SInst.OpC = Opc Then Return SInst
            Next
        Next

        Return Nothing
    End Function

    Private Function AreaDePertenencia(ByVal Arg As UInt16) As String
        ' returns the name of a var in the PLC, using F.M. Areas
        Dim Ind As Integer
        Dim Tmp As String

        With LC.Descriptor.ParaCmpl
            ' Areas lie back to back in the order V, M, I, Q, AI, AQ, SM, TP, CT and each name
            ' carries the offset inside its area, e.g. AreaV 100 and AreaM 50 make 120 "m20".
            ' Addresses past CT give "?".
            If Arg < .AreaV Then
                Return "v" & Arg.ToString
            ElseIf Arg < (.AreaV + .AreaM) Then
                Return "m" & (Arg - .AreaV).ToString
            ElseIf Arg < (.AreaV + .AreaM + .AreaI) Then
                Return "i" & (Arg - .AreaM - .AreaV).ToString
            ElseIf Arg < (.AreaV + .AreaM + .AreaI + .AreaQ) Then
                Return "q" & (Arg - .AreaM - .AreaV - .AreaI).ToString
            ElseIf Arg < (.AreaV + .AreaM + .AreaI + .AreaQ + .AreaAI) Then
                Return "ai" & (Arg - .AreaM - .AreaV - .AreaI - .AreaQ).ToString
            ElseIf Arg < (.AreaV + .AreaM + .AreaI + .AreaQ + .AreaAI + .AreaAQ) Then
                Return "aq" & (Arg - .AreaM - .AreaV - .AreaI - .AreaQ - .AreaAI).ToString
            ElseIf Arg < (.AreaV + .AreaM + .AreaI + .AreaQ + .AreaAI + .AreaAQ + .AreaSM) Then

                ' An sm address listed in the FEQ table is shown by its name; FEQ_sm and FEQ_na
                ' are parallel, so one index serves both.
                Tmp = "sm" & (Arg - .AreaM - .AreaV - .AreaI - .AreaQ - .AreaAI - .AreaAQ).ToString
                Ind = LC.FEQ_sm.IndexOf(Tmp)
                If Ind >= 0 Then
                    Return LC.FEQ_na(Ind)
                Else
                    Return "sm" & (Arg - .AreaM - .AreaV - .AreaI - .AreaQ - .AreaAI - .AreaAQ).ToString
                End If

            ElseIf Arg < (.AreaV + .AreaM + .AreaI + .AreaQ + .AreaAI + .AreaAQ + .AreaSM + .AreaTP) Then
                Return "tp" & (Arg - .AreaM - .AreaV - .AreaI - .AreaQ - .AreaAI - .AreaAQ - .AreaSM).ToString
            ElseIf Arg < (.AreaV + .AreaM + .AreaI + .AreaQ + .AreaAI + .AreaAQ + .AreaSM + .AreaTP + .AreaCT) Then
                Return "ct" & (Arg - .AreaM - .AreaV - .AreaI - .AreaQ - .AreaAI - .AreaAQ - .AreaSM - .AreaTP).ToString
            Else
                Return "?"
            End If

        End With

    End Function

    ' Summary description for String 
    '--------------------------------------------------------------------
    ' Carga los FEQ a partir de las strings en formato
    '  CV1|NODO_SM41¨CNT1Ç$DEF$|NODO_SM42¨CNT2Ç$DEF$|
    '   NombreArea1¨Etiq1Ç..|NombreArea2¨Etiq2Ç..||
    Private Sub ExtractFEQ()
        Dim ln() As String
        Dim ld() As String
        Dim i As Integer
        Dim k As Integer

        LC.FEQ_sm.Clear()
        LC.FEQ_na.Clear()

        ln = Split(LC.Descriptor.CadenaFEqu, "|")

        ' The last piece is skipped, matching a string that ends in "|". Each other piece must
        ' contain "Ç", or ld(1) is out of range.
        For i = 0 To ln.Length - 2

            ' Text before "Ç" becomes the display name and text after it, up to "¨", the key
            ' matched against "smN"; one Add to each list keeps them parallel.
            ld = Split(ln(i), "Ç")          ' separa area de nombre virtual
            LC.FEQ_na.Add(ld(0))            ' Cloca un area 


            ld = Split(ld(1), "¨")          ' separa NV (nombre virtual) de NR (Nombre real)
            LC.FEQ_sm.Add(ld(0))

        Next

    End Sub

End Class
