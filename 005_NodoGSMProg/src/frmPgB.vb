''' <summary>
''' Declares class frmPgB with an empty body, adding no members or behavior of its own.
''' </summary>
Public Class frmPgB

End Class
