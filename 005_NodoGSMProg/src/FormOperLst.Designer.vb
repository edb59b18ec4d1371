<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormOperLst
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormOperLst))
        Me.trvOp = New System.Windows.Forms.TreeView()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.cmdAcept = New System.Windows.Forms.Button()
        Me.imlOpers = New System.Windows.Forms.ImageList(Me.components)
        Me.lbOper = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'trvOp
        '
        Me.trvOp.ImageIndex = 0
        Me.trvOp.ImageList = Me.imlOpers
        Me.trvOp.Location = New System.Drawing.Point(12, 12)
        Me.trvOp.Name = "trvOp"
        Me.trvOp.SelectedImageIndex = 0
        Me.trvOp.Size = New System.Drawing.Size(216, 449)
        Me.trvOp.TabIndex = 0
        '
        'cmdCancel
        '
        Me.cmdCancel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdCancel.ImageIndex = 1
        Me.cmdCancel.ImageList = Me.ImageList1
        Me.cmdCancel.Location = New System.Drawing.Point(478, 430)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(81, 31)
        Me.cmdCancel.TabIndex = 1
        Me.cmdCancel.Text = "Cancelar"
        Me.cmdCancel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "action_check.png")
        Me.ImageList1.Images.SetKeyName(1, "action_delete.png")
        Me.ImageList1.Images.SetKeyName(2, "save.png")
        '
        'cmdAcept
        '
        Me.cmdAcept.Enabled = False
        Me.cmdAcept.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdAcept.ImageKey = "action_check.png"
        Me.cmdAcept.ImageList = Me.ImageList1
        Me.cmdAcept.Location = New System.Drawing.Point(373, 430)
        Me.cmdAcept.Name = "cmdAcept"
        Me.cmdAcept.Size = New System.Drawing.Size(81, 31)
        Me.cmdAcept.TabIndex = 2
        Me.cmdAcept.Text = "Aceptar"
        Me.cmdAcept.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdAcept.UseVisualStyleBackColor = True
        '
        'imlOpers
        '
        Me.imlOpers.ImageStream = CType(resources.GetObject("imlOpers.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imlOpers.TransparentColor = System.Drawing.Color.Magenta
        Me.imlOpers.Images.SetKeyName(0, "vacio_f.bmp")
        Me.imlOpers.Images.SetKeyName(1, "claro")
        Me.imlOpers.Images.SetKeyName(2, "movistar")
        Me.imlOpers.Images.SetKeyName(3, "vodafone")
        Me.imlOpers.Images.SetKeyName(4, "personal")
        Me.imlOpers.Images.SetKeyName(5, "orange")
        Me.imlOpers.Images.SetKeyName(6, "telefonica")
        Me.imlOpers.Images.SetKeyName(7, "entel pcs")
        Me.imlOpers.Images.SetKeyName(8, "antel")
        Me.imlOpers.Images.SetKeyName(9, "telcel")
        '
        'lbOper
        '
        Me.lbOper.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbOper.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbOper.Location = New System.Drawing.Point(234, 12)
        Me.lbOper.Name = "lbOper"
        Me.lbOper.Size = New System.Drawing.Size(325, 120)
        Me.lbOper.TabIndex = 3
        '
        'FormOperLst
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(572, 473)
        Me.Controls.Add(Me.lbOper)
        Me.Controls.Add(Me.cmdAcept)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.trvOp)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormOperLst"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Operadoras"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents trvOp As System.Windows.Forms.TreeView
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents cmdAcept As System.Windows.Forms.Button
    Friend WithEvents imlOpers As System.Windows.Forms.ImageList
    Friend WithEvents lbOper As System.Windows.Forms.Label
End Class
