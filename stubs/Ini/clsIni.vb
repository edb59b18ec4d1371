' Stand-in for clsIni, the maker's INI reader (namespace GAKLib.GAKLibCLS, which Compila imports), which
' can't be had. A small INI reader with the members the compiler calls: New, IniFile and GetIni.
Namespace Global.GAKLib.GAKLibCLS

    Public Class clsIni

        Public Property IniFile As String

        ''' <summary>
        ''' Devuelve el valor de Clave en [Seccion] del archivo IniFile, como texto (sin blancos a los
        ''' lados). Secciones y claves se comparan sin distinguir mayúsculas. Si el archivo, la
        ''' sección o la clave faltan devuelve Defecto.
        ''' </summary>
        Public Function GetIni(ByVal Seccion As String, ByVal Clave As String, Optional ByVal Defecto As String = "") As String
            If String.IsNullOrEmpty(IniFile) OrElse Not IO.File.Exists(IniFile) Then Return Defecto
            Dim Actual As String = Nothing
            For Each Linea As String In IO.File.ReadAllLines(IniFile, System.Text.Encoding.Default)
                Dim L As String = Linea.Trim
                If L.StartsWith("[") And L.EndsWith("]") Then
                    Actual = L.Substring(1, L.Length - 2).Trim
                ElseIf String.Equals(Actual, Seccion, StringComparison.OrdinalIgnoreCase) Then
                    Dim p As Integer = L.IndexOf("=")
                    If p > 0 AndAlso String.Equals(L.Substring(0, p).Trim, Clave, StringComparison.OrdinalIgnoreCase) Then
                        Return L.Substring(p + 1).Trim
                    End If
                End If
            Next
            Return Defecto
        End Function

    End Class

End Namespace
