<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormInspectEqu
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormInspectEqu))
        Me.lstvE = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader4 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader5 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader6 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader7 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.cmsLstEQU = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnCopiarNombreEqu = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmdExit = New System.Windows.Forms.Button()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.cmdExpXls = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.chkIndex = New System.Windows.Forms.CheckBox()
        Me.chkDesc = New System.Windows.Forms.CheckBox()
        Me.chkDir = New System.Windows.Forms.CheckBox()
        Me.chkMB = New System.Windows.Forms.CheckBox()
        Me.chkTipo = New System.Windows.Forms.CheckBox()
        Me.chkBytes = New System.Windows.Forms.CheckBox()
        Me.chkComent = New System.Windows.Forms.CheckBox()
        Me.txtComent = New System.Windows.Forms.TextBox()
        Me.txtSelItm = New System.Windows.Forms.TextBox()
        Me.cmdExpClp = New System.Windows.Forms.Button()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.pb1 = New System.Windows.Forms.ToolStripProgressBar()
        Me.lbInf = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdSel2Clip = New System.Windows.Forms.Button()
        Me.cmsLstEQU.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'lstvE
        '
        Me.lstvE.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3, Me.ColumnHeader4, Me.ColumnHeader5, Me.ColumnHeader6, Me.ColumnHeader7})
        Me.lstvE.ContextMenuStrip = Me.cmsLstEQU
        Me.lstvE.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstvE.FullRowSelect = True
        Me.lstvE.GridLines = True
        Me.lstvE.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lstvE.HideSelection = False
        Me.lstvE.Location = New System.Drawing.Point(12, 12)
        Me.lstvE.MultiSelect = False
        Me.lstvE.Name = "lstvE"
        Me.lstvE.Size = New System.Drawing.Size(741, 631)
        Me.lstvE.TabIndex = 0
        Me.lstvE.UseCompatibleStateImageBehavior = False
        Me.lstvE.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Nombre EQU"
        Me.ColumnHeader1.Width = 180
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Index"
        Me.ColumnHeader2.Width = 45
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "Descripción"
        Me.ColumnHeader3.Width = 248
        '
        'ColumnHeader4
        '
        Me.ColumnHeader4.Text = "Dirección"
        Me.ColumnHeader4.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'ColumnHeader5
        '
        Me.ColumnHeader5.Text = "Modbus"
        Me.ColumnHeader5.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'ColumnHeader6
        '
        Me.ColumnHeader6.Text = "Tipo"
        Me.ColumnHeader6.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.ColumnHeader6.Width = 50
        '
        'ColumnHeader7
        '
        Me.ColumnHeader7.Text = "Bytes"
        '
        'cmsLstEQU
        '
        Me.cmsLstEQU.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnCopiarNombreEqu})
        Me.cmsLstEQU.Name = "cmsLstEQU"
        Me.cmsLstEQU.Size = New System.Drawing.Size(110, 26)
        '
        'mnCopiarNombreEqu
        '
        Me.mnCopiarNombreEqu.Name = "mnCopiarNombreEqu"
        Me.mnCopiarNombreEqu.Size = New System.Drawing.Size(109, 22)
        Me.mnCopiarNombreEqu.Text = "Copiar"
        '
        'cmdExit
        '
        Me.cmdExit.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdExit.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdExit.ImageKey = "Critical.bmp"
        Me.cmdExit.ImageList = Me.ImageList1
        Me.cmdExit.Location = New System.Drawing.Point(890, 604)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.Size = New System.Drawing.Size(114, 39)
        Me.cmdExit.TabIndex = 1
        Me.cmdExit.Text = "Cerrar"
        Me.cmdExit.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ToolTip1.SetToolTip(Me.cmdExit, "Cerrar inspección de EQUs")
        Me.cmdExit.UseVisualStyleBackColor = True
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Fuchsia
        Me.ImageList1.Images.SetKeyName(0, "Critical.bmp")
        Me.ImageList1.Images.SetKeyName(1, "OK.bmp")
        Me.ImageList1.Images.SetKeyName(2, "XLS.bmp")
        Me.ImageList1.Images.SetKeyName(3, "clipboard.bmp")
        '
        'cmdExpXls
        '
        Me.cmdExpXls.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdExpXls.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdExpXls.ImageKey = "XLS.bmp"
        Me.cmdExpXls.ImageList = Me.ImageList1
        Me.cmdExpXls.Location = New System.Drawing.Point(890, 12)
        Me.cmdExpXls.Name = "cmdExpXls"
        Me.cmdExpXls.Size = New System.Drawing.Size(114, 39)
        Me.cmdExpXls.TabIndex = 2
        Me.cmdExpXls.Text = "Exportar"
        Me.cmdExpXls.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ToolTip1.SetToolTip(Me.cmdExpXls, "Exportar lista a Excel")
        Me.cmdExpXls.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(759, 159)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(107, 16)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Datos a exportar"
        '
        'chkIndex
        '
        Me.chkIndex.AutoSize = True
        Me.chkIndex.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkIndex.Location = New System.Drawing.Point(759, 187)
        Me.chkIndex.Name = "chkIndex"
        Me.chkIndex.Size = New System.Drawing.Size(63, 20)
        Me.chkIndex.TabIndex = 4
        Me.chkIndex.Text = "Índice"
        Me.chkIndex.UseVisualStyleBackColor = True
        '
        'chkDesc
        '
        Me.chkDesc.AutoSize = True
        Me.chkDesc.Checked = True
        Me.chkDesc.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkDesc.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkDesc.Location = New System.Drawing.Point(759, 317)
        Me.chkDesc.Name = "chkDesc"
        Me.chkDesc.Size = New System.Drawing.Size(99, 20)
        Me.chkDesc.TabIndex = 5
        Me.chkDesc.Text = "Descripción"
        Me.chkDesc.UseVisualStyleBackColor = True
        '
        'chkDir
        '
        Me.chkDir.AutoSize = True
        Me.chkDir.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkDir.Location = New System.Drawing.Point(759, 213)
        Me.chkDir.Name = "chkDir"
        Me.chkDir.Size = New System.Drawing.Size(112, 20)
        Me.chkDir.TabIndex = 6
        Me.chkDir.Text = "Dirección PLC"
        Me.chkDir.UseVisualStyleBackColor = True
        '
        'chkMB
        '
        Me.chkMB.AutoSize = True
        Me.chkMB.Checked = True
        Me.chkMB.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkMB.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkMB.Location = New System.Drawing.Point(759, 239)
        Me.chkMB.Name = "chkMB"
        Me.chkMB.Size = New System.Drawing.Size(136, 20)
        Me.chkMB.TabIndex = 7
        Me.chkMB.Text = "Dirección Modbus"
        Me.chkMB.UseVisualStyleBackColor = True
        '
        'chkTipo
        '
        Me.chkTipo.AutoSize = True
        Me.chkTipo.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkTipo.Location = New System.Drawing.Point(759, 265)
        Me.chkTipo.Name = "chkTipo"
        Me.chkTipo.Size = New System.Drawing.Size(55, 20)
        Me.chkTipo.TabIndex = 8
        Me.chkTipo.Text = "Tipo"
        Me.chkTipo.UseVisualStyleBackColor = True
        '
        'chkBytes
        '
        Me.chkBytes.AutoSize = True
        Me.chkBytes.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkBytes.Location = New System.Drawing.Point(759, 291)
        Me.chkBytes.Name = "chkBytes"
        Me.chkBytes.Size = New System.Drawing.Size(132, 20)
        Me.chkBytes.TabIndex = 9
        Me.chkBytes.Text = "Tamaño en bytes"
        Me.chkBytes.UseVisualStyleBackColor = True
        '
        'chkComent
        '
        Me.chkComent.AutoSize = True
        Me.chkComent.Checked = True
        Me.chkComent.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkComent.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkComent.Location = New System.Drawing.Point(759, 343)
        Me.chkComent.Name = "chkComent"
        Me.chkComent.Size = New System.Drawing.Size(230, 20)
        Me.chkComent.TabIndex = 10
        Me.chkComent.Text = "Anteponer un            en descripción"
        Me.chkComent.UseVisualStyleBackColor = True
        '
        'txtComent
        '
        Me.txtComent.Location = New System.Drawing.Point(862, 343)
        Me.txtComent.MaxLength = 2
        Me.txtComent.Name = "txtComent"
        Me.txtComent.Size = New System.Drawing.Size(26, 20)
        Me.txtComent.TabIndex = 11
        Me.txtComent.Text = "'"
        Me.txtComent.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txtSelItm
        '
        Me.txtSelItm.Location = New System.Drawing.Point(759, 384)
        Me.txtSelItm.Multiline = True
        Me.txtSelItm.Name = "txtSelItm"
        Me.txtSelItm.Size = New System.Drawing.Size(245, 65)
        Me.txtSelItm.TabIndex = 12
        '
        'cmdExpClp
        '
        Me.cmdExpClp.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdExpClp.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdExpClp.ImageKey = "clipboard.bmp"
        Me.cmdExpClp.ImageList = Me.ImageList1
        Me.cmdExpClp.Location = New System.Drawing.Point(890, 57)
        Me.cmdExpClp.Name = "cmdExpClp"
        Me.cmdExpClp.Size = New System.Drawing.Size(114, 39)
        Me.cmdExpClp.TabIndex = 13
        Me.cmdExpClp.Text = "Exportar"
        Me.cmdExpClp.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ToolTip1.SetToolTip(Me.cmdExpClp, "Exportar lista al portapapeles")
        Me.cmdExpClp.UseVisualStyleBackColor = True
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.pb1, Me.lbInf})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 646)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(1016, 22)
        Me.StatusStrip1.TabIndex = 14
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'pb1
        '
        Me.pb1.Name = "pb1"
        Me.pb1.Size = New System.Drawing.Size(100, 16)
        '
        'lbInf
        '
        Me.lbInf.Name = "lbInf"
        Me.lbInf.Size = New System.Drawing.Size(899, 17)
        Me.lbInf.Spring = True
        '
        'cmdSel2Clip
        '
        Me.cmdSel2Clip.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdSel2Clip.ImageKey = "clipboard.bmp"
        Me.cmdSel2Clip.ImageList = Me.ImageList1
        Me.cmdSel2Clip.Location = New System.Drawing.Point(971, 455)
        Me.cmdSel2Clip.Name = "cmdSel2Clip"
        Me.cmdSel2Clip.Size = New System.Drawing.Size(33, 29)
        Me.cmdSel2Clip.TabIndex = 15
        Me.cmdSel2Clip.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ToolTip1.SetToolTip(Me.cmdSel2Clip, "Copiar al portapapeles")
        Me.cmdSel2Clip.UseVisualStyleBackColor = True
        '
        'FormInspectEqu
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1016, 668)
        Me.Controls.Add(Me.cmdSel2Clip)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.cmdExpClp)
        Me.Controls.Add(Me.txtSelItm)
        Me.Controls.Add(Me.txtComent)
        Me.Controls.Add(Me.chkComent)
        Me.Controls.Add(Me.chkBytes)
        Me.Controls.Add(Me.chkTipo)
        Me.Controls.Add(Me.chkMB)
        Me.Controls.Add(Me.chkDir)
        Me.Controls.Add(Me.chkDesc)
        Me.Controls.Add(Me.chkIndex)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cmdExpXls)
        Me.Controls.Add(Me.cmdExit)
        Me.Controls.Add(Me.lstvE)
        Me.KeyPreview = True
        Me.Name = "FormInspectEqu"
        Me.Text = "Inspección de EQUs"
        Me.cmsLstEQU.ResumeLayout(False)
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lstvE As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents cmdExit As System.Windows.Forms.Button
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader5 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents cmdExpXls As System.Windows.Forms.Button
    Friend WithEvents ColumnHeader6 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader7 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents chkIndex As System.Windows.Forms.CheckBox
    Friend WithEvents chkDesc As System.Windows.Forms.CheckBox
    Friend WithEvents chkDir As System.Windows.Forms.CheckBox
    Friend WithEvents chkMB As System.Windows.Forms.CheckBox
    Friend WithEvents chkTipo As System.Windows.Forms.CheckBox
    Friend WithEvents chkBytes As System.Windows.Forms.CheckBox
    Friend WithEvents chkComent As System.Windows.Forms.CheckBox
    Friend WithEvents txtComent As System.Windows.Forms.TextBox
    Friend WithEvents txtSelItm As System.Windows.Forms.TextBox
    Friend WithEvents cmdExpClp As System.Windows.Forms.Button
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents pb1 As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents lbInf As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents cmdSel2Clip As System.Windows.Forms.Button
    Friend WithEvents cmsLstEQU As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnCopiarNombreEqu As System.Windows.Forms.ToolStripMenuItem
End Class
