<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormInterInfo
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormInterInfo))
        Me.Label1000 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label0 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.txtSegL = New NumericTextBox.NumericTextBox1()
        Me.txtSegH = New NumericTextBox.NumericTextBox1()
        Me.txtFlags = New NumericTextBox.NumericTextBox1()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.lbSeg = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.lbD = New System.Windows.Forms.Label()
        Me.lbH = New System.Windows.Forms.Label()
        Me.lbM = New System.Windows.Forms.Label()
        Me.lbS = New System.Windows.Forms.Label()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.lbY = New System.Windows.Forms.Label()
        Me.cmdExit = New System.Windows.Forms.Button()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.txtAntena = New NumericTextBox.NumericTextBox1()
        Me.pgAntena = New System.Windows.Forms.ProgressBar()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'Label1000
        '
        Me.Label1000.AutoSize = True
        Me.Label1000.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1000.Location = New System.Drawing.Point(12, 9)
        Me.Label1000.Name = "Label1000"
        Me.Label1000.Size = New System.Drawing.Size(114, 16)
        Me.Label1000.TabIndex = 0
        Me.Label1000.Text = "Flags del sistema"
        '
        'Label8
        '
        Me.Label8.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label8.Enabled = False
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(15, 235)
        Me.Label8.Margin = New System.Windows.Forms.Padding(3, 1, 3, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(303, 23)
        Me.Label8.TabIndex = 1
        Me.Label8.Text = "Falta tarjeta SIM"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label1
        '
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label1.Enabled = False
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(15, 67)
        Me.Label1.Margin = New System.Windows.Forms.Padding(3, 1, 3, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(303, 23)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Procesando/Analizando SMS"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label0
        '
        Me.Label0.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label0.Enabled = False
        Me.Label0.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label0.Location = New System.Drawing.Point(15, 43)
        Me.Label0.Margin = New System.Windows.Forms.Padding(3, 1, 3, 0)
        Me.Label0.Name = "Label0"
        Me.Label0.Size = New System.Drawing.Size(303, 23)
        Me.Label0.TabIndex = 3
        Me.Label0.Text = "Reintentando procedimiento"
        Me.Label0.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label2
        '
        Me.Label2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label2.Enabled = False
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(15, 91)
        Me.Label2.Margin = New System.Windows.Forms.Padding(3, 1, 3, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(303, 23)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "Error en el procedimiento"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label3
        '
        Me.Label3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label3.Enabled = False
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(15, 115)
        Me.Label3.Margin = New System.Windows.Forms.Padding(3, 1, 3, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(303, 23)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "Configuración GSM está correcta"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label4
        '
        Me.Label4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label4.Enabled = False
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(15, 139)
        Me.Label4.Margin = New System.Windows.Forms.Padding(3, 1, 3, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(303, 23)
        Me.Label4.TabIndex = 8
        Me.Label4.Text = "GSM/Radio encendido"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label5
        '
        Me.Label5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label5.Enabled = False
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(15, 163)
        Me.Label5.Margin = New System.Windows.Forms.Padding(3, 1, 3, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(303, 23)
        Me.Label5.TabIndex = 9
        Me.Label5.Text = "Conexión a internet activa"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label6
        '
        Me.Label6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label6.Enabled = False
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(15, 187)
        Me.Label6.Margin = New System.Windows.Forms.Padding(3, 1, 3, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(303, 23)
        Me.Label6.TabIndex = 10
        Me.Label6.Text = "Programa PLC está correcto"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label7
        '
        Me.Label7.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label7.Enabled = False
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(15, 211)
        Me.Label7.Margin = New System.Windows.Forms.Padding(3, 1, 3, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(303, 23)
        Me.Label7.TabIndex = 11
        Me.Label7.Text = "Corrupción de parámetros retenidos"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label9
        '
        Me.Label9.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label9.Enabled = False
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(15, 259)
        Me.Label9.Margin = New System.Windows.Forms.Padding(3, 1, 3, 0)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(303, 23)
        Me.Label9.TabIndex = 12
        Me.Label9.Text = "SIM bloqueado o error"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label10
        '
        Me.Label10.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label10.Enabled = False
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(15, 283)
        Me.Label10.Margin = New System.Windows.Forms.Padding(3, 1, 3, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(303, 23)
        Me.Label10.TabIndex = 13
        Me.Label10.Text = "Último socket fue vía GPRG"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label11
        '
        Me.Label11.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label11.Enabled = False
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(15, 307)
        Me.Label11.Margin = New System.Windows.Forms.Padding(3, 1, 3, 0)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(303, 23)
        Me.Label11.TabIndex = 14
        Me.Label11.Text = "ErrorGSM/Radio: no enciende, no responde, etc"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label12
        '
        Me.Label12.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label12.Enabled = False
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(15, 331)
        Me.Label12.Margin = New System.Windows.Forms.Padding(3, 1, 3, 0)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(303, 23)
        Me.Label12.TabIndex = 15
        Me.Label12.Text = "Error en programa durante ejecución"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(350, 15)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(118, 16)
        Me.Label13.TabIndex = 16
        Me.Label13.Text = "Segundos marcha"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(546, 15)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(12, 16)
        Me.Label14.TabIndex = 19
        Me.Label14.Text = "/"
        '
        'txtSegL
        '
        Me.txtSegL.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSegL.Text = "0"
        Me.txtSegL.Location = New System.Drawing.Point(564, 12)
        Me.txtSegL.Name = "txtSegL"
        Me.txtSegL.Size = New System.Drawing.Size(67, 22)
        Me.txtSegL.TabIndex = 18
        Me.txtSegL.Text = "0"
        '
        'txtSegH
        '
        Me.txtSegH.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSegH.Text = "0"
        Me.txtSegH.Location = New System.Drawing.Point(473, 12)
        Me.txtSegH.Name = "txtSegH"
        Me.txtSegH.Size = New System.Drawing.Size(67, 22)
        Me.txtSegH.TabIndex = 17
        Me.txtSegH.Text = "0"
        Me.txtSegH.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtFlags
        '
        Me.txtFlags.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFlags.Text = "0"
        Me.txtFlags.Location = New System.Drawing.Point(132, 6)
        Me.txtFlags.Name = "txtFlags"
        Me.txtFlags.Size = New System.Drawing.Size(77, 22)
        Me.txtFlags.TabIndex = 5
        Me.txtFlags.Text = "0"
        Me.txtFlags.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(350, 48)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(87, 16)
        Me.Label15.TabIndex = 21
        Me.Label15.Text = "En segundos"
        '
        'lbSeg
        '
        Me.lbSeg.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbSeg.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbSeg.Location = New System.Drawing.Point(473, 43)
        Me.lbSeg.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.lbSeg.Name = "lbSeg"
        Me.lbSeg.Size = New System.Drawing.Size(158, 23)
        Me.lbSeg.TabIndex = 22
        Me.lbSeg.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label17.Location = New System.Drawing.Point(350, 72)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(68, 16)
        Me.Label17.TabIndex = 23
        Me.Label17.Text = "En tiempo"
        '
        'lbD
        '
        Me.lbD.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbD.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbD.Location = New System.Drawing.Point(473, 69)
        Me.lbD.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.lbD.Name = "lbD"
        Me.lbD.Size = New System.Drawing.Size(62, 23)
        Me.lbD.TabIndex = 24
        Me.lbD.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lbH
        '
        Me.lbH.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbH.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbH.Location = New System.Drawing.Point(541, 69)
        Me.lbH.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.lbH.Name = "lbH"
        Me.lbH.Size = New System.Drawing.Size(26, 23)
        Me.lbH.TabIndex = 25
        Me.lbH.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbM
        '
        Me.lbM.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbM.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbM.Location = New System.Drawing.Point(573, 69)
        Me.lbM.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.lbM.Name = "lbM"
        Me.lbM.Size = New System.Drawing.Size(26, 23)
        Me.lbM.TabIndex = 26
        Me.lbM.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbS
        '
        Me.lbS.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbS.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbS.Location = New System.Drawing.Point(605, 69)
        Me.lbS.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.lbS.Name = "lbS"
        Me.lbS.Size = New System.Drawing.Size(26, 23)
        Me.lbS.TabIndex = 27
        Me.lbS.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label22.Location = New System.Drawing.Point(350, 98)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(114, 16)
        Me.Label22.TabIndex = 28
        Me.Label22.Text = "Aproximado años"
        '
        'lbY
        '
        Me.lbY.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbY.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbY.Location = New System.Drawing.Point(473, 95)
        Me.lbY.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.lbY.Name = "lbY"
        Me.lbY.Size = New System.Drawing.Size(84, 23)
        Me.lbY.TabIndex = 29
        Me.lbY.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmdExit
        '
        Me.cmdExit.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdExit.Image = CType(resources.GetObject("cmdExit.Image"), System.Drawing.Image)
        Me.cmdExit.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdExit.Location = New System.Drawing.Point(526, 307)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.Size = New System.Drawing.Size(105, 51)
        Me.cmdExit.TabIndex = 30
        Me.cmdExit.Text = "Salir"
        Me.cmdExit.UseVisualStyleBackColor = True
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.Location = New System.Drawing.Point(350, 146)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(50, 16)
        Me.Label16.TabIndex = 31
        Me.Label16.Text = "Antena"
        '
        'txtAntena
        '
        Me.txtAntena.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtAntena.Text = "0"
        Me.txtAntena.Location = New System.Drawing.Point(406, 143)
        Me.txtAntena.Name = "txtAntena"
        Me.txtAntena.Size = New System.Drawing.Size(33, 22)
        Me.txtAntena.TabIndex = 32
        Me.txtAntena.Text = "0"
        Me.txtAntena.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'pgAntena
        '
        Me.pgAntena.Location = New System.Drawing.Point(445, 144)
        Me.pgAntena.Maximum = 31
        Me.pgAntena.Name = "pgAntena"
        Me.pgAntena.Size = New System.Drawing.Size(186, 11)
        Me.pgAntena.TabIndex = 33
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label18.Location = New System.Drawing.Point(520, 163)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(34, 16)
        Me.Label18.TabIndex = 34
        Me.Label18.Text = "50%"
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label19.Location = New System.Drawing.Point(442, 163)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(27, 16)
        Me.Label19.TabIndex = 35
        Me.Label19.Text = "0%"
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label20.Location = New System.Drawing.Point(602, 163)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(41, 16)
        Me.Label20.TabIndex = 36
        Me.Label20.Text = "100%"
        '
        'FormInterInfo
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(650, 370)
        Me.Controls.Add(Me.Label20)
        Me.Controls.Add(Me.Label19)
        Me.Controls.Add(Me.Label18)
        Me.Controls.Add(Me.pgAntena)
        Me.Controls.Add(Me.txtAntena)
        Me.Controls.Add(Me.Label16)
        Me.Controls.Add(Me.cmdExit)
        Me.Controls.Add(Me.lbY)
        Me.Controls.Add(Me.Label22)
        Me.Controls.Add(Me.lbS)
        Me.Controls.Add(Me.lbM)
        Me.Controls.Add(Me.lbH)
        Me.Controls.Add(Me.lbD)
        Me.Controls.Add(Me.Label17)
        Me.Controls.Add(Me.lbSeg)
        Me.Controls.Add(Me.Label15)
        Me.Controls.Add(Me.Label14)
        Me.Controls.Add(Me.txtSegL)
        Me.Controls.Add(Me.txtSegH)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtFlags)
        Me.Controls.Add(Me.Label0)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Label1000)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormInterInfo"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Info del nodo"
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1000 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label0 As System.Windows.Forms.Label
    Friend WithEvents txtFlags As NumericTextBox.NumericTextBox1
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents txtSegH As NumericTextBox.NumericTextBox1
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents txtSegL As NumericTextBox.NumericTextBox1
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents lbSeg As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents lbD As System.Windows.Forms.Label
    Friend WithEvents lbH As System.Windows.Forms.Label
    Friend WithEvents lbM As System.Windows.Forms.Label
    Friend WithEvents lbS As System.Windows.Forms.Label
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents lbY As System.Windows.Forms.Label
    Friend WithEvents cmdExit As System.Windows.Forms.Button
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents txtAntena As NumericTextBox.NumericTextBox1
    Friend WithEvents pgAntena As System.Windows.Forms.ProgressBar
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
End Class
