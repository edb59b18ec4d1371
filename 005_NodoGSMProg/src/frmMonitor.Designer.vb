<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMonitor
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.nmDir = New System.Windows.Forms.NumericUpDown()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cbTipo = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.nmBit = New System.Windows.Forms.NumericUpDown()
        Me.cmdAgregar = New System.Windows.Forms.Button()
        Me.lvItems = New System.Windows.Forms.ListView()
        Me.chFila = New System.Windows.Forms.ColumnHeader()
        Me.chDir = New System.Windows.Forms.ColumnHeader()
        Me.chTipo = New System.Windows.Forms.ColumnHeader()
        Me.chBit = New System.Windows.Forms.ColumnHeader()
        Me.chValor = New System.Windows.Forms.ColumnHeader()
        Me.cmdIniciar = New System.Windows.Forms.Button()
        Me.cmdDetener = New System.Windows.Forms.Button()
        Me.cmdBorrar = New System.Windows.Forms.Button()
        Me.cmdDisplay = New System.Windows.Forms.Button()
        Me.tmrMon = New System.Windows.Forms.Timer(Me.components)
        CType(Me.nmDir, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nmBit, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "Dirección"
        '
        'nmDir
        '
        Me.nmDir.Location = New System.Drawing.Point(70, 12)
        Me.nmDir.Maximum = New Decimal(New Integer() {65535, 0, 0, 0})
        Me.nmDir.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nmDir.Name = "nmDir"
        Me.nmDir.Size = New System.Drawing.Size(70, 20)
        Me.nmDir.TabIndex = 0
        Me.nmDir.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(150, 15)
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "Tipo"
        '
        'cbTipo
        '
        Me.cbTipo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbTipo.Items.AddRange(New Object() {"Bit", "Word", "DWord", "Flt"})
        Me.cbTipo.Location = New System.Drawing.Point(185, 12)
        Me.cbTipo.Name = "cbTipo"
        Me.cbTipo.Size = New System.Drawing.Size(70, 21)
        Me.cbTipo.TabIndex = 1
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(265, 15)
        Me.Label3.Name = "Label3"
        Me.Label3.Text = "Bit"
        '
        'nmBit
        '
        Me.nmBit.Location = New System.Drawing.Point(290, 12)
        Me.nmBit.Maximum = New Decimal(New Integer() {15, 0, 0, 0})
        Me.nmBit.Name = "nmBit"
        Me.nmBit.Size = New System.Drawing.Size(45, 20)
        Me.nmBit.TabIndex = 2
        '
        'cmdAgregar
        '
        Me.cmdAgregar.Location = New System.Drawing.Point(350, 10)
        Me.cmdAgregar.Name = "cmdAgregar"
        Me.cmdAgregar.Size = New System.Drawing.Size(75, 23)
        Me.cmdAgregar.TabIndex = 3
        Me.cmdAgregar.Text = "Agregar"
        Me.cmdAgregar.UseVisualStyleBackColor = True
        '
        'lvItems
        '
        Me.lvItems.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chFila, Me.chDir, Me.chTipo, Me.chBit, Me.chValor})
        Me.lvItems.FullRowSelect = True
        Me.lvItems.GridLines = True
        Me.lvItems.HideSelection = False
        Me.lvItems.Location = New System.Drawing.Point(12, 45)
        Me.lvItems.MultiSelect = False
        Me.lvItems.Name = "lvItems"
        Me.lvItems.Size = New System.Drawing.Size(413, 220)
        Me.lvItems.TabIndex = 4
        Me.lvItems.UseCompatibleStateImageBehavior = False
        Me.lvItems.View = System.Windows.Forms.View.Details
        '
        'columnas
        '
        Me.chFila.Text = "Fila"
        Me.chFila.Width = 40
        Me.chDir.Text = "Dirección"
        Me.chDir.Width = 70
        Me.chTipo.Text = "Tipo"
        Me.chTipo.Width = 60
        Me.chBit.Text = "Bit"
        Me.chBit.Width = 40
        Me.chValor.Text = "Valor"
        Me.chValor.Width = 180
        '
        'cmdIniciar
        '
        Me.cmdIniciar.Location = New System.Drawing.Point(12, 275)
        Me.cmdIniciar.Name = "cmdIniciar"
        Me.cmdIniciar.Size = New System.Drawing.Size(95, 30)
        Me.cmdIniciar.TabIndex = 5
        Me.cmdIniciar.Text = "Iniciar"
        Me.cmdIniciar.UseVisualStyleBackColor = True
        '
        'cmdDetener
        '
        Me.cmdDetener.Enabled = False
        Me.cmdDetener.Location = New System.Drawing.Point(118, 275)
        Me.cmdDetener.Name = "cmdDetener"
        Me.cmdDetener.Size = New System.Drawing.Size(95, 30)
        Me.cmdDetener.TabIndex = 6
        Me.cmdDetener.Text = "Detener"
        Me.cmdDetener.UseVisualStyleBackColor = True
        '
        'cmdBorrar
        '
        Me.cmdBorrar.Location = New System.Drawing.Point(224, 275)
        Me.cmdBorrar.Name = "cmdBorrar"
        Me.cmdBorrar.Size = New System.Drawing.Size(95, 30)
        Me.cmdBorrar.TabIndex = 7
        Me.cmdBorrar.Text = "Borrar lista"
        Me.cmdBorrar.UseVisualStyleBackColor = True
        '
        'cmdDisplay
        '
        Me.cmdDisplay.Location = New System.Drawing.Point(330, 275)
        Me.cmdDisplay.Name = "cmdDisplay"
        Me.cmdDisplay.Size = New System.Drawing.Size(95, 30)
        Me.cmdDisplay.TabIndex = 8
        Me.cmdDisplay.Text = "Display"
        Me.cmdDisplay.UseVisualStyleBackColor = True
        '
        'tmrMon
        '
        Me.tmrMon.Interval = 50
        '
        'frmMonitor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(437, 317)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.nmDir)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.cbTipo)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.nmBit)
        Me.Controls.Add(Me.cmdAgregar)
        Me.Controls.Add(Me.lvItems)
        Me.Controls.Add(Me.cmdIniciar)
        Me.Controls.Add(Me.cmdDetener)
        Me.Controls.Add(Me.cmdBorrar)
        Me.Controls.Add(Me.cmdDisplay)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "frmMonitor"
        Me.Text = "Monitor"
        CType(Me.nmDir, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nmBit, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents nmDir As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cbTipo As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents nmBit As System.Windows.Forms.NumericUpDown
    Friend WithEvents cmdAgregar As System.Windows.Forms.Button
    Friend WithEvents lvItems As System.Windows.Forms.ListView
    Friend WithEvents chFila As System.Windows.Forms.ColumnHeader
    Friend WithEvents chDir As System.Windows.Forms.ColumnHeader
    Friend WithEvents chTipo As System.Windows.Forms.ColumnHeader
    Friend WithEvents chBit As System.Windows.Forms.ColumnHeader
    Friend WithEvents chValor As System.Windows.Forms.ColumnHeader
    Friend WithEvents cmdIniciar As System.Windows.Forms.Button
    Friend WithEvents cmdDetener As System.Windows.Forms.Button
    Friend WithEvents cmdBorrar As System.Windows.Forms.Button
    Friend WithEvents cmdDisplay As System.Windows.Forms.Button
    Friend WithEvents tmrMon As System.Windows.Forms.Timer
End Class
