<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DialogFind
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DialogFind))
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.txtSrch = New System.Windows.Forms.TextBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.chkBackward = New System.Windows.Forms.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtRepl = New System.Windows.Forms.TextBox()
        Me.chkMach = New System.Windows.Forms.CheckBox()
        Me.chkIgnoraComent = New System.Windows.Forms.CheckBox()
        Me.chkAllTab = New System.Windows.Forms.CheckBox()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.OK_Button.Image = CType(resources.GetObject("OK_Button.Image"), System.Drawing.Image)
        Me.OK_Button.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.OK_Button.Location = New System.Drawing.Point(233, 129)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(87, 31)
        Me.OK_Button.TabIndex = 2
        Me.OK_Button.Text = "Buscar "
        Me.OK_Button.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Image = CType(resources.GetObject("Cancel_Button.Image"), System.Drawing.Image)
        Me.Cancel_Button.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Cancel_Button.Location = New System.Drawing.Point(336, 129)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(87, 31)
        Me.Cancel_Button.TabIndex = 3
        Me.Cancel_Button.Text = "Cancelar "
        Me.Cancel_Button.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtSrch
        '
        Me.txtSrch.Location = New System.Drawing.Point(12, 25)
        Me.txtSrch.Name = "txtSrch"
        Me.txtSrch.Size = New System.Drawing.Size(408, 20)
        Me.txtSrch.TabIndex = 0
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(12, 99)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(23, 24)
        Me.PictureBox1.TabIndex = 2
        Me.PictureBox1.TabStop = False
        '
        'chkBackward
        '
        Me.chkBackward.AutoSize = True
        Me.chkBackward.Location = New System.Drawing.Point(52, 99)
        Me.chkBackward.Name = "chkBackward"
        Me.chkBackward.Size = New System.Drawing.Size(114, 17)
        Me.chkBackward.TabIndex = 4
        Me.chkBackward.Text = "Buscar hacia atrás"
        Me.chkBackward.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(40, 13)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Buscar"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 57)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(84, 13)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "Reemplazar con"
        '
        'txtRepl
        '
        Me.txtRepl.Enabled = False
        Me.txtRepl.Location = New System.Drawing.Point(12, 73)
        Me.txtRepl.Name = "txtRepl"
        Me.txtRepl.Size = New System.Drawing.Size(408, 20)
        Me.txtRepl.TabIndex = 1
        '
        'chkMach
        '
        Me.chkMach.AutoSize = True
        Me.chkMach.Location = New System.Drawing.Point(52, 120)
        Me.chkMach.Name = "chkMach"
        Me.chkMach.Size = New System.Drawing.Size(137, 17)
        Me.chkMach.TabIndex = 5
        Me.chkMach.Text = "Coincidir palabra entera"
        Me.chkMach.UseVisualStyleBackColor = True
        Me.chkMach.Visible = False
        '
        'chkIgnoraComent
        '
        Me.chkIgnoraComent.AutoSize = True
        Me.chkIgnoraComent.Location = New System.Drawing.Point(52, 143)
        Me.chkIgnoraComent.Name = "chkIgnoraComent"
        Me.chkIgnoraComent.Size = New System.Drawing.Size(119, 17)
        Me.chkIgnoraComent.TabIndex = 6
        Me.chkIgnoraComent.Text = "Ignorar comentarios"
        Me.chkIgnoraComent.UseVisualStyleBackColor = True
        Me.chkIgnoraComent.Visible = False
        '
        'chkAllTab
        '
        Me.chkAllTab.AutoSize = True
        Me.chkAllTab.Location = New System.Drawing.Point(214, 99)
        Me.chkAllTab.Name = "chkAllTab"
        Me.chkAllTab.Size = New System.Drawing.Size(118, 17)
        Me.chkAllTab.TabIndex = 7
        Me.chkAllTab.Text = "Todas las pestañas"
        Me.chkAllTab.UseVisualStyleBackColor = True
        Me.chkAllTab.Visible = False
        '
        'DialogFind
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(435, 169)
        Me.Controls.Add(Me.chkAllTab)
        Me.Controls.Add(Me.chkIgnoraComent)
        Me.Controls.Add(Me.chkMach)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtRepl)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Cancel_Button)
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.chkBackward)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.txtSrch)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DialogFind"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Búsqueda"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents txtSrch As System.Windows.Forms.TextBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents chkBackward As System.Windows.Forms.CheckBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtRepl As System.Windows.Forms.TextBox
    Friend WithEvents chkMach As System.Windows.Forms.CheckBox
    Friend WithEvents chkIgnoraComent As System.Windows.Forms.CheckBox
    Friend WithEvents chkAllTab As System.Windows.Forms.CheckBox

End Class
