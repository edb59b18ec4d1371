<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormBuscaPLC
    Inherits System.Windows.Forms.Form

    'Form final reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormBuscaPLC))
        Me.opBroad = New System.Windows.Forms.RadioButton()
        Me.opPorID = New System.Windows.Forms.RadioButton()
        Me.chk4800 = New System.Windows.Forms.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.chk9600 = New System.Windows.Forms.CheckBox()
        Me.chk14400 = New System.Windows.Forms.CheckBox()
        Me.chk19200 = New System.Windows.Forms.CheckBox()
        Me.cmdDetener = New System.Windows.Forms.Button()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.cmdPausa = New System.Windows.Forms.Button()
        Me.cmdBuscar = New System.Windows.Forms.Button()
        Me.cmdExit = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.lstRtdo = New System.Windows.Forms.ListBox()
        Me.tmrTOut = New System.Windows.Forms.Timer(Me.components)
        Me.cbPuerto = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.lbBaud = New System.Windows.Forms.Label()
        Me.lbID = New System.Windows.Forms.Label()
        Me.cbIDs = New System.Windows.Forms.ComboBox()
        Me.cmdToROM = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'opBroad
        '
        Me.opBroad.AutoSize = True
        Me.opBroad.Checked = True
        Me.opBroad.Location = New System.Drawing.Point(5, 5)
        Me.opBroad.Name = "opBroad"
        Me.opBroad.Size = New System.Drawing.Size(164, 17)
        Me.opBroad.TabIndex = 0
        Me.opBroad.TabStop = True
        Me.opBroad.Text = "Buscar por broadcast (ID = 0)"
        Me.ToolTip1.SetToolTip(Me.opBroad, "Pregunta a todos y responden todos los que estén conectados." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Solo para identificar de a" & _
        " uno")
        Me.opBroad.UseVisualStyleBackColor = True
        '
        'opPorID
        '
        Me.opPorID.AutoSize = True
        Me.opPorID.Location = New System.Drawing.Point(186, 5)
        Me.opPorID.Name = "opPorID"
        Me.opPorID.Size = New System.Drawing.Size(172, 17)
        Me.opPorID.TabIndex = 1
        Me.opPorID.Text = "Buscar por barrido de ID desde"
        Me.ToolTip1.SetToolTip(Me.opPorID, "Prueba comunicarse con IDs desde éste hasta 255")
        Me.opPorID.UseVisualStyleBackColor = True
        '
        'chk4800
        '
        Me.chk4800.AutoSize = True
        Me.chk4800.Location = New System.Drawing.Point(8, 58)
        Me.chk4800.Name = "chk4800"
        Me.chk4800.Size = New System.Drawing.Size(90, 17)
        Me.chk4800.TabIndex = 2
        Me.chk4800.Text = "4800 baudios"
        Me.chk4800.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(5, 42)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(97, 13)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Velocidades a usar"
        '
        'chk9600
        '
        Me.chk9600.AutoSize = True
        Me.chk9600.Checked = True
        Me.chk9600.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk9600.Location = New System.Drawing.Point(8, 81)
        Me.chk9600.Name = "chk9600"
        Me.chk9600.Size = New System.Drawing.Size(90, 17)
        Me.chk9600.TabIndex = 4
        Me.chk9600.Text = "9600 baudios"
        Me.chk9600.UseVisualStyleBackColor = True
        '
        'chk14400
        '
        Me.chk14400.AutoSize = True
        Me.chk14400.Location = New System.Drawing.Point(8, 104)
        Me.chk14400.Name = "chk14400"
        Me.chk14400.Size = New System.Drawing.Size(96, 17)
        Me.chk14400.TabIndex = 5
        Me.chk14400.Text = "14400 baudios"
        Me.chk14400.UseVisualStyleBackColor = True
        '
        'chk19200
        '
        Me.chk19200.AutoSize = True
        Me.chk19200.Location = New System.Drawing.Point(8, 127)
        Me.chk19200.Name = "chk19200"
        Me.chk19200.Size = New System.Drawing.Size(96, 17)
        Me.chk19200.TabIndex = 6
        Me.chk19200.Text = "19200 baudios"
        Me.chk19200.UseVisualStyleBackColor = True
        '
        'cmdDetener
        '
        Me.cmdDetener.Enabled = False
        Me.cmdDetener.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdDetener.ImageKey = "Stop.bmp"
        Me.cmdDetener.ImageList = Me.ImageList1
        Me.cmdDetener.Location = New System.Drawing.Point(8, 255)
        Me.cmdDetener.Name = "cmdDetener"
        Me.cmdDetener.Size = New System.Drawing.Size(75, 29)
        Me.cmdDetener.TabIndex = 7
        Me.cmdDetener.Text = "Detener"
        Me.cmdDetener.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdDetener.UseVisualStyleBackColor = True
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Fuchsia
        Me.ImageList1.Images.SetKeyName(0, "DataContainer_MoveNext.bmp")
        Me.ImageList1.Images.SetKeyName(1, "Stop.bmp")
        Me.ImageList1.Images.SetKeyName(2, "Pause.bmp")
        Me.ImageList1.Images.SetKeyName(3, "CriticalError.bmp")
        Me.ImageList1.Images.SetKeyName(4, "application_get.png")
        '
        'cmdPausa
        '
        Me.cmdPausa.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdPausa.ImageKey = "Pause.bmp"
        Me.cmdPausa.ImageList = Me.ImageList1
        Me.cmdPausa.Location = New System.Drawing.Point(8, 220)
        Me.cmdPausa.Name = "cmdPausa"
        Me.cmdPausa.Size = New System.Drawing.Size(75, 29)
        Me.cmdPausa.TabIndex = 8
        Me.cmdPausa.Text = "Pausar"
        Me.cmdPausa.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdPausa.UseVisualStyleBackColor = True
        Me.cmdPausa.Visible = False
        '
        'cmdBuscar
        '
        Me.cmdBuscar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdBuscar.ImageKey = "DataContainer_MoveNext.bmp"
        Me.cmdBuscar.ImageList = Me.ImageList1
        Me.cmdBuscar.Location = New System.Drawing.Point(8, 185)
        Me.cmdBuscar.Name = "cmdBuscar"
        Me.cmdBuscar.Size = New System.Drawing.Size(75, 29)
        Me.cmdBuscar.TabIndex = 9
        Me.cmdBuscar.Text = "Buscar"
        Me.cmdBuscar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ToolTip1.SetToolTip(Me.cmdBuscar, "Inicia búsqueda/identificación")
        Me.cmdBuscar.UseVisualStyleBackColor = True
        '
        'cmdExit
        '
        Me.cmdExit.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdExit.ImageKey = "CriticalError.bmp"
        Me.cmdExit.ImageList = Me.ImageList1
        Me.cmdExit.Location = New System.Drawing.Point(349, 255)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.Size = New System.Drawing.Size(83, 29)
        Me.cmdExit.TabIndex = 10
        Me.cmdExit.Text = "Salir"
        Me.cmdExit.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdExit.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Controls.Add(Me.lstRtdo)
        Me.Panel1.Location = New System.Drawing.Point(128, 28)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(304, 186)
        Me.Panel1.TabIndex = 11
        '
        'lstRtdo
        '
        Me.lstRtdo.BackColor = System.Drawing.SystemColors.Control
        Me.lstRtdo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lstRtdo.FormattingEnabled = True
        Me.lstRtdo.Location = New System.Drawing.Point(3, 3)
        Me.lstRtdo.Name = "lstRtdo"
        Me.lstRtdo.Size = New System.Drawing.Size(294, 169)
        Me.lstRtdo.TabIndex = 12
        '
        'cbPuerto
        '
        Me.cbPuerto.FormattingEnabled = True
        Me.cbPuerto.Location = New System.Drawing.Point(5, 153)
        Me.cbPuerto.Name = "cbPuerto"
        Me.cbPuerto.Size = New System.Drawing.Size(92, 21)
        Me.cbPuerto.TabIndex = 12
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(125, 220)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(18, 13)
        Me.Label2.TabIndex = 13
        Me.Label2.Text = "ID"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(203, 219)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(45, 13)
        Me.Label3.TabIndex = 14
        Me.Label3.Text = "Baudios"
        '
        'lbBaud
        '
        Me.lbBaud.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbBaud.Location = New System.Drawing.Point(254, 218)
        Me.lbBaud.Name = "lbBaud"
        Me.lbBaud.Size = New System.Drawing.Size(60, 16)
        Me.lbBaud.TabIndex = 15
        Me.lbBaud.Text = "0"
        Me.lbBaud.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lbID
        '
        Me.lbID.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbID.Location = New System.Drawing.Point(149, 218)
        Me.lbID.Name = "lbID"
        Me.lbID.Size = New System.Drawing.Size(35, 15)
        Me.lbID.TabIndex = 16
        Me.lbID.Text = "0"
        Me.lbID.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cbIDs
        '
        Me.cbIDs.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbIDs.FormattingEnabled = True
        Me.cbIDs.Location = New System.Drawing.Point(364, 4)
        Me.cbIDs.Name = "cbIDs"
        Me.cbIDs.Size = New System.Drawing.Size(68, 21)
        Me.cbIDs.TabIndex = 17
        '
        'cmdToROM
        '
        Me.cmdToROM.Enabled = False
        Me.cmdToROM.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdToROM.ImageKey = "application_get.png"
        Me.cmdToROM.ImageList = Me.ImageList1
        Me.cmdToROM.Location = New System.Drawing.Point(128, 255)
        Me.cmdToROM.Name = "cmdToROM"
        Me.cmdToROM.Size = New System.Drawing.Size(75, 29)
        Me.cmdToROM.TabIndex = 18
        Me.cmdToROM.Text = "a ROM"
        Me.cmdToROM.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ToolTip1.SetToolTip(Me.cmdToROM, "Asume configuración a ID y ROM hallados")
        Me.cmdToROM.UseVisualStyleBackColor = True
        Me.cmdToROM.Visible = False
        '
        'FormBuscaPLC
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(438, 289)
        Me.ControlBox = False
        Me.Controls.Add(Me.cmdToROM)
        Me.Controls.Add(Me.cbIDs)
        Me.Controls.Add(Me.lbID)
        Me.Controls.Add(Me.lbBaud)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.cbPuerto)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.cmdExit)
        Me.Controls.Add(Me.cmdBuscar)
        Me.Controls.Add(Me.cmdPausa)
        Me.Controls.Add(Me.cmdDetener)
        Me.Controls.Add(Me.chk19200)
        Me.Controls.Add(Me.chk14400)
        Me.Controls.Add(Me.chk9600)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.chk4800)
        Me.Controls.Add(Me.opPorID)
        Me.Controls.Add(Me.opBroad)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormBuscaPLC"
        Me.Padding = New System.Windows.Forms.Padding(2)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Buscar PLC"
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents opBroad As System.Windows.Forms.RadioButton
    Friend WithEvents opPorID As System.Windows.Forms.RadioButton
    Friend WithEvents chk4800 As System.Windows.Forms.CheckBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents chk9600 As System.Windows.Forms.CheckBox
    Friend WithEvents chk14400 As System.Windows.Forms.CheckBox
    Friend WithEvents chk19200 As System.Windows.Forms.CheckBox
    Friend WithEvents cmdDetener As System.Windows.Forms.Button
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents cmdPausa As System.Windows.Forms.Button
    Friend WithEvents cmdBuscar As System.Windows.Forms.Button
    Friend WithEvents cmdExit As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents lstRtdo As System.Windows.Forms.ListBox
    Friend WithEvents tmrTOut As System.Windows.Forms.Timer
    Friend WithEvents cbPuerto As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lbBaud As System.Windows.Forms.Label
    Friend WithEvents lbID As System.Windows.Forms.Label
    Friend WithEvents cbIDs As System.Windows.Forms.ComboBox
    Friend WithEvents cmdToROM As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
End Class
