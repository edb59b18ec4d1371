''' <summary>
''' Shows the operators in GL.Operadoras as a two-level tree, with countries at the root and
''' operators under them, and gives each operator the image in imlOpers keyed by its lowercased
''' name. The tree is built once on Load. Picking an operator node enables the accept button and
''' raises InfoDe with country and operator. Accepting raises Aceptar with the same pair, then
''' reuses the cancel button, which disposes the form. Escape at form level also triggers cancel.
''' </summary>
Public Class FormOperLst

    Private Sub FormOperLst_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        If e.KeyChar = Chr(Keys.Escape) Then
            cmdCancel.PerformClick()
        End If
    End Sub

    Private Sub FormOperLst_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        Call Op2Tree()
    End Sub
   
    Public Event Aceptar(Pais As String, Oper As String)
    Public Event InfoDe(Pais As String, Oper As String)
  
    ''' <summary>
    ''' Node keys equal their text, so a non-recursive Find by key tells whether a country or
    ''' operator node already exists. A repeated country/operator pair adds no second node; for
    ''' example, two entries with the same Pais and different Oper give one country node with two
    ''' children.
    ''' </summary>
    Private Sub Op2Tree()
        Dim Nd As TreeNode
        Dim Nds As TreeNode()
        Dim PNd1 As TreeNode
        Dim op As S_Operadora
        For i = 0 To GL.Operadoras.Count - 1
            op = GL.Operadoras(i)
            Nds = trvOp.Nodes.Find(op.Pais, False)
            If Nds.Length = 0 Then
                PNd1 = trvOp.Nodes.Add(op.Pais, op.Pais)
                With PNd1
                    Nd = .Nodes.Add(op.Oper, op.Oper)
                    Call SetLogo(Nd:=Nd, Op:=op.Oper)
                End With
            Else
                PNd1 = Nds(0)
                Nds = PNd1.Nodes.Find(op.Oper, False)
                If Nds.Length = 0 Then
                    With PNd1
                        Nd = .Nodes.Add(op.Oper, op.Oper)
                        Call SetLogo(Nd:=Nd, Op:=op.Oper)
                    End With
                End If
            End If
        Next
    End Sub


    ''' <summary>
    ''' Level 0 nodes are countries and keep no image. The lookup uses the lowercased operator name,
    ''' and an empty key clears the image when none matches.
    ''' </summary>
    Public Sub SetLogo(ByRef Nd As TreeNode, Op As String)
        If Nd.Level = 0 Then
            Return
        End If
        Op = Op.ToLower
        If imlOpers.Images.IndexOfKey(Op) >= 0 Then
            Nd.ImageKey = Op.ToLower
            Nd.SelectedImageKey = Op.ToLower

        Else
            Nd.ImageKey = ""
            Nd.SelectedImageKey = ""
        End If
    End Sub

    Private Sub cmdCancel_Click(sender As System.Object, e As System.EventArgs) Handles cmdCancel.Click
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Only operator nodes (level 1) are valid choices, so selecting a country disables accept and
    ''' clears the label.
    ''' </summary>
    Private Sub trvOp_AfterSelect(sender As Object, e As System.Windows.Forms.TreeViewEventArgs) Handles trvOp.AfterSelect
        If e.Node.Level = 0 Then
            cmdAcept.Enabled = False
            lbOper.Text = ""
        Else
            cmdAcept.Enabled = True
            RaiseEvent InfoDe(e.Node.Parent.Text, e.Node.Text)
        End If
    End Sub
    ''' <summary>
    ''' Relies on the selected node being an operator, since AfterSelect enables this button only
    ''' then; a root node would have no Parent.
    ''' </summary>
    Private Sub cmdAcept_Click(sender As System.Object, e As System.EventArgs) Handles cmdAcept.Click
        Dim Nd As TreeNode = trvOp.SelectedNode
        RaiseEvent Aceptar(Nd.Parent.Text, Nd.Text)
        ' Closes the form through the cancel handler after listeners have handled Aceptar.
        cmdCancel.PerformClick()
    End Sub
End Class
