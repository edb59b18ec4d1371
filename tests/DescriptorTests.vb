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

    ' Compila (004) escribe el .obj y clsDescompilaCP121 (005) lo lee con el mismo descriptor: las
    ' mismas instrucciones y operandos (las direcciones salen como área + número, las etiquetas como
    ' L_ + desplazamiento en hex y las SM de palabra con su nombre de FEQU).
    <Fact>
    Public Sub ProgramaCompiladoSeDescompilaIgual()
        Dim dir As String = Path.Combine(Path.GetTempPath(), "dsc_ida_vuelta")
        Directory.CreateDirectory(dir)
        Dim prog() As String = {"LD i0.0", "AND m1.3", "OUT q0.1", "LD PULSO_1S", "SET q0.2", "MOV 100, v1",
            "MOV v1, v2", "MOV SEGUNDOS, v5", "MOV 100000, TOTAL", "MOV 2.5, NIVEL", "MOV 5, NIVEL", "BMOV v1, v20, 8",
            "TON tp1, 2.5", "TON tp2, v3", "CALL SUB1", "JMP FIN", "FIN2 LD i0.1", "JMP FIN2", "FIN END", "SUB1 LD i0.2", "RET"}
        Dim fte As New List(Of String) From {"[DESCRIPTION]", "CPU=CP121", "ID=1", "ROM=100", "[SECTION EQU]",
            "TOTAL EQU v10¨lng", "NIVEL EQU v12¨sng", "[SECTION PROGRAM]"}
        For i As Integer = 0 To prog.Length - 1
            fte.Add(i.ToString("00000") & If(prog(i).StartsWith("FIN") Or prog(i).StartsWith("SUB1"), "000 ", "001 ") & prog(i).Replace(" ", vbTab))
        Next
        File.WriteAllLines(Path.Combine(dir, "ida.txt"), fte, Text.Encoding.Default)
        Dim c As New CompilaCPx.Compila
        Assert.True(c.LoadDescriptor(Dsc("CP121_ROM_100.DSC")))
        Assert.True(c.LoadFuente(Path.Combine(dir, "ida.txt")))
        Assert.True(c.CompilarAhora(False, True))

        Dim dc As New Nodo_GSM_Prog.clsDescompilaCP121 With {.Descriptor = c.Desc}
        Dim txt As String = Nothing
        Dim cultura = Threading.Thread.CurrentThread.CurrentCulture
        ' Un opcode desconocido abriría un MessageBox: el hilo no debe quedar esperando.
        Dim h As New Threading.Thread(Sub()
                                          Threading.Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.InvariantCulture
                                          txt = dc.Descompila(c.ArchivoCompilado)
                                      End Sub) With {.IsBackground = True}
        h.Start()
        Assert.True(h.Join(20000))
        Dim lineas = Split(txt, vbCrLf).Where(Function(l) l.Trim <> "" And Not l.StartsWith(";")).
                     Select(Function(l) Text.RegularExpressions.Regex.Replace(l.Trim, "\s+", " ")).ToArray
        Assert.Equal({"LD i0.0", "AND m1.3", "OUT q0.1", "LD sm0.1", "SET q0.2", "MOV 100, v1", "MOV v1, v2",
            "MOV SEGUNDOS, v5", "MOV 100000, v10", "MOV 2.5, v12", "MOV 5.0, v12", "BMOV v1, v20, 8", "TON tp1, 2.5", "TON tp2, v3",
            "CALL L_63", "JMP L_61", "L_59 LD i0.1", "JMP L_59", "L_61 END", "L_63 LD i0.2", "RET"}, lineas)
    End Sub
End Class
