' Stand-in for the third-party Mathematical.Expression evaluator named in NumericTextBox1's About
' box, which can't be had. It hands the arithmetic over to System.Data's DataTable.Compute; a comma
' counts as a decimal point, as everywhere in the control. What it cannot evaluate throws.
Namespace Global.Mathematical
    Public Module Expression
        Public Function Evaluate(ByVal Text As String) As Double
            Using T As New System.Data.DataTable
                Return Convert.ToDouble(T.Compute(Text.Replace(",", "."), ""), Globalization.CultureInfo.InvariantCulture)
            End Using
        End Function
    End Module
End Namespace
