Imports System.IO
Imports ClassInstDesc

' Descriptor (002): the .DSC files the program ships, CargaDescriptor's error paths and the type names
' that Compila and the decompiler build the variant keys with.
Public Class DescriptorTests

    Friend Shared Function Dsc(nombre As String, <Runtime.CompilerServices.CallerFilePath> Optional f As String = "") As String
        Return Path.Combine(Path.GetDirectoryName(Path.GetDirectoryName(f)), "005_NodoGSMProg", "src", nombre)
    End Function

    <Fact>
    Public Sub CargaLosDescriptoresDelPrograma()
        Dim g As New Descriptor
        Assert.True(g.CargaDescriptor(Dsc("GSM_ROM_100.DSC")))
        Assert.Equal(1101, g.ModeloPLC_Cargado)
        With g.ParaCmpl
            Assert.Equal({100, 2, 16, 1, 256, 16}, {.BIOS, .Radix, .OffsetJumps, .DecTP, .AreaV, .AreaTP})
            Assert.True(.UseModbusExp)
            ' La imagen del nodo (2048 bytes de configuración + código) queda en pocos KB.
            Assert.InRange(2048 + .MaxBytecompilado, 2048, 8192)
        End With
        Assert.Contains("SEGUNDOSÇsm1¨int¨Segundos del reloj|", g.CadenaFEqu)
        ' Inst no distingue mayúsculas: el editor busca con el texto tal como se escribió.
        Dim mov As ClassInstruccion = g.Inst("mov")
        Assert.Equal("MOV", mov.Nombre)
        Dim v As ClassSubInstruccion = mov.SubInstr("MOV__C16,INT,")
        Assert.Equal({&H202US, 2US}, {v.OpC, v.NumArgs})
        Assert.Equal("MOV", v.NombreRaiz)
        Assert.Equal(-32768.0F, v.Argumentos(0).LimInf)
        Dim ton As ClassSubInstruccion = g.Inst("TON").SubInstr("TON__C16,C16,")
        Assert.Equal(ClassSubInstruccion.E_FLAGS.Is_Tp Or ClassSubInstruccion.E_FLAGS.Acepta_CTE_Decimal, ton.Flags)
        Assert.Equal(-3.0F, ton.Argumentos(0).LimSup)
        Assert.True(g.Inst("EU").SubInstr("EU__INT,").Argumentos(0).IsHide)
        Assert.Equal(0, g.Inst("RET").SubInstr("RET__").NumArgs)
        Assert.Equal(ClassSubInstruccion.E_Grupo.CADENA, g.Inst("SMS").Grupo)

        Dim c As New Descriptor
        Assert.True(c.CargaDescriptor(Dsc("CP121_ROM_100.DSC")))
        Assert.Equal(121, c.ModeloPLC_Cargado)
        ' El descompilador toma la primera variante con el opcode: ninguno se repite.
        For Each d As Descriptor In {g, c}
            Dim ops = d.Inst.Values.SelectMany(Function(i) i.SubInstr.Values).Select(Function(s) s.OpC).ToList
            Assert.Equal(ops.Count, ops.Distinct.Count)
        Next
    End Sub

    <Theory>
    <InlineData(Nothing)>
    <InlineData("[OTRA]")>
    <InlineData("[PARAMETROS]~AreaV 10")>
    <InlineData("[PARAMETROS]~NoExiste = 1")>
    <InlineData("[PARAMETROS]~AreaV = diez")>
    <InlineData("[FEQU]~X = sm1")>
    <InlineData("[INSTRUCCION X]~Variante = uno | INT")>
    <InlineData("[INSTRUCCION X]~Variante = 1 | ENTERO")>
    <InlineData("[INSTRUCCION X]~Variante = 1 | C16 5")>
    <InlineData("[INSTRUCCION X]~Flags = Is_Nada")>
    <InlineData("[INSTRUCCION X]~Variante = 1 | INT~Variante = 2 | INT")>
    <InlineData("[INSTRUCCION X]~[INSTRUCCION x]")>
    Public Sub LineaMalaDevuelveFalseYConservaLoCargado(texto As String)
        Dim d As New Descriptor
        Assert.True(d.CargaDescriptor(Dsc("GSM_ROM_100.DSC")))
        Dim n As Integer = d.Inst.Count
        Dim arch As String = Path.Combine(Path.GetTempPath(), "dsc_malo.DSC")
        File.Delete(arch)
        If texto IsNot Nothing Then File.WriteAllText(arch, "[PARAMETROS]" & vbLf & "AreaV = 7" & vbLf & texto.Replace("~"c, vbLf))
        Assert.False(d.CargaDescriptor(arch))
        Assert.Equal(256, d.ParaCmpl.AreaV)
        Assert.Equal(n, d.Inst.Count)
        Assert.Contains("SEGUNDOS", d.CadenaFEqu)
        File.Delete(arch)
    End Sub

    <Fact>
    Public Sub NombresDeTipoSonLosDeLasClaves()
        ' Compila arma las claves con [Enum].GetName y con Descriptor.E_TipoVariable: cada valor
        ' tiene un solo nombre, el que usan las claves del .DSC.
        Dim d As New Descriptor
        Dim valores = [Enum].GetValues(GetType(ClassSubInstruccion.E_TipoVariable)).Cast(Of ClassSubInstruccion.E_TipoVariable).ToList
        Assert.Equal(valores.Count, valores.Distinct.Count)
        Assert.Equal({"NO", "BOOL", "BYTE", "INT", "LNG", "SNG", "C8", "C16", "C32", "CF", "JUMPTO", "TEXTO"},
                     valores.Select(Function(t) d.E_TipoVariable(t)).ToArray)
        ' Los nombres del compilador para saltos y llamadas son los mismos bits de 002.
        Assert.Equal({1, 2, 4, 8}, {CInt(ClassSubInstruccion.E_FLAGS.F_JMP), CInt(ClassSubInstruccion.E_FLAGS.F_RET),
                                    CInt(ClassSubInstruccion.E_FLAGS.F_END), CInt(ClassSubInstruccion.E_FLAGS.F_CALL)})
        Assert.Equal(2.5, d.KillComma("2,5"))
        Assert.Equal(-1, New Descriptor().ModeloPLC_Cargado)
    End Sub

End Class
