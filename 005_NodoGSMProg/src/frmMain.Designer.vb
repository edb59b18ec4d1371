<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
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
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.mnArchivo = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnAbrir = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnGuardar = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnSalir = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnEdicion = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnBuscar = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnReemplazar = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnPrograma = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnCompilar = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnEstadistica = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnInspEQU = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnDescompilar = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnPLC = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnPuerto = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnBuscarPLC = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnInfo = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnOperadoras = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnMonitor = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnEnviarPrg = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnRecibirPrg = New System.Windows.Forms.ToolStripMenuItem()
        Me.tabPrg = New System.Windows.Forms.TabControl()
        Me.lstMsg = New System.Windows.Forms.ListBox()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.lbPuerto = New System.Windows.Forms.ToolStripStatusLabel()
        Me.lbPLC = New System.Windows.Forms.ToolStripStatusLabel()
        Me.lbOperadora = New System.Windows.Forms.ToolStripStatusLabel()
        Me.lbArchivo = New System.Windows.Forms.ToolStripStatusLabel()
        Me.MenuStrip1.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnArchivo, Me.mnEdicion, Me.mnPrograma, Me.mnPLC})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(784, 24)
        Me.MenuStrip1.TabIndex = 0
        '
        'mnArchivo
        '
        Me.mnArchivo.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnAbrir, Me.mnGuardar, Me.mnSalir})
        Me.mnArchivo.Name = "mnArchivo"
        Me.mnArchivo.Text = "&Archivo"
        '
        'mnAbrir
        '
        Me.mnAbrir.Name = "mnAbrir"
        Me.mnAbrir.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.O), System.Windows.Forms.Keys)
        Me.mnAbrir.Text = "&Abrir..."
        '
        'mnGuardar
        '
        Me.mnGuardar.Name = "mnGuardar"
        Me.mnGuardar.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.S), System.Windows.Forms.Keys)
        Me.mnGuardar.Text = "&Guardar"
        '
        'mnSalir
        '
        Me.mnSalir.Name = "mnSalir"
        Me.mnSalir.Text = "&Salir"
        '
        'mnEdicion
        '
        Me.mnEdicion.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnBuscar, Me.mnReemplazar})
        Me.mnEdicion.Name = "mnEdicion"
        Me.mnEdicion.Text = "&Edición"
        '
        'mnBuscar
        '
        Me.mnBuscar.Name = "mnBuscar"
        Me.mnBuscar.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.F), System.Windows.Forms.Keys)
        Me.mnBuscar.Text = "&Buscar..."
        '
        'mnReemplazar
        '
        Me.mnReemplazar.Name = "mnReemplazar"
        Me.mnReemplazar.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.H), System.Windows.Forms.Keys)
        Me.mnReemplazar.Text = "&Reemplazar..."
        '
        'mnPrograma
        '
        Me.mnPrograma.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnCompilar, Me.mnEstadistica, Me.mnInspEQU, Me.mnDescompilar})
        Me.mnPrograma.Name = "mnPrograma"
        Me.mnPrograma.Text = "&Programa"
        '
        'mnCompilar
        '
        Me.mnCompilar.Name = "mnCompilar"
        Me.mnCompilar.ShortcutKeys = System.Windows.Forms.Keys.F5
        Me.mnCompilar.Text = "&Compilar"
        '
        'mnEstadistica
        '
        Me.mnEstadistica.Name = "mnEstadistica"
        Me.mnEstadistica.Text = "&Estadística de instrucciones"
        '
        'mnInspEQU
        '
        Me.mnInspEQU.Name = "mnInspEQU"
        Me.mnInspEQU.Text = "&Inspeccionar EQU"
        '
        'mnDescompilar
        '
        Me.mnDescompilar.Name = "mnDescompilar"
        Me.mnDescompilar.Text = "&Descompilar..."
        '
        'mnPLC
        '
        Me.mnPLC.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnPuerto, Me.mnBuscarPLC, Me.mnInfo, Me.mnOperadoras, Me.mnMonitor, Me.mnEnviarPrg, Me.mnRecibirPrg})
        Me.mnPLC.Name = "mnPLC"
        Me.mnPLC.Text = "P&LC"
        '
        'mnPuerto
        '
        Me.mnPuerto.Name = "mnPuerto"
        Me.mnPuerto.Text = "&Puerto"
        '
        'mnBuscarPLC
        '
        Me.mnBuscarPLC.Name = "mnBuscarPLC"
        Me.mnBuscarPLC.Text = "&Buscar PLC..."
        '
        'mnInfo
        '
        Me.mnInfo.Name = "mnInfo"
        Me.mnInfo.Text = "&Información"
        '
        'mnOperadoras
        '
        Me.mnOperadoras.Name = "mnOperadoras"
        Me.mnOperadoras.Text = "&Operadoras"
        '
        'mnMonitor
        '
        Me.mnMonitor.Name = "mnMonitor"
        Me.mnMonitor.Text = "&Monitor..."
        '
        'mnEnviarPrg
        '
        Me.mnEnviarPrg.Name = "mnEnviarPrg"
        Me.mnEnviarPrg.Text = "&Enviar programa..."
        '
        'mnRecibirPrg
        '
        Me.mnRecibirPrg.Name = "mnRecibirPrg"
        Me.mnRecibirPrg.Text = "&Recibir programa..."
'
        'tabPrg
        '
        Me.tabPrg.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabPrg.Location = New System.Drawing.Point(0, 24)
        Me.tabPrg.Name = "tabPrg"
        Me.tabPrg.SelectedIndex = 0
        Me.tabPrg.Size = New System.Drawing.Size(784, 393)
        Me.tabPrg.TabIndex = 1
        '
        'lstMsg
        '
        Me.lstMsg.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.lstMsg.FormattingEnabled = True
        Me.lstMsg.HorizontalScrollbar = True
        Me.lstMsg.Location = New System.Drawing.Point(0, 417)
        Me.lstMsg.Name = "lstMsg"
        Me.lstMsg.Size = New System.Drawing.Size(784, 121)
        Me.lstMsg.TabIndex = 2
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lbPuerto, Me.lbPLC, Me.lbOperadora, Me.lbArchivo})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 538)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(784, 24)
        Me.StatusStrip1.TabIndex = 3
        '
        'lbPuerto
        '
        Me.lbPuerto.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Right
        Me.lbPuerto.Name = "lbPuerto"
        Me.lbPuerto.Size = New System.Drawing.Size(80, 19)
        Me.lbPuerto.Text = "(sin puerto)"
        Me.lbPuerto.ToolTipText = "Puerto serie"
        '
        'lbPLC
        '
        Me.lbPLC.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Right
        Me.lbPLC.Name = "lbPLC"
        Me.lbPLC.Size = New System.Drawing.Size(60, 19)
        Me.lbPLC.Text = "PLC: ?"
        '
        'lbOperadora
        '
        Me.lbOperadora.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Right
        Me.lbOperadora.Name = "lbOperadora"
        Me.lbOperadora.Size = New System.Drawing.Size(90, 19)
        Me.lbOperadora.Text = "Operadora: ?"
        '
        'lbArchivo
        '
        Me.lbArchivo.Name = "lbArchivo"
        Me.lbArchivo.Size = New System.Drawing.Size(539, 19)
        Me.lbArchivo.Spring = True
        Me.lbArchivo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(784, 562)
        Me.Controls.Add(Me.tabPrg)
        Me.Controls.Add(Me.lstMsg)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Nodo GSM Prog"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents mnArchivo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnAbrir As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnGuardar As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnSalir As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnEdicion As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnBuscar As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnReemplazar As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnPrograma As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnCompilar As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnEstadistica As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnInspEQU As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnDescompilar As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnPLC As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnPuerto As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnBuscarPLC As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnInfo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnOperadoras As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnMonitor As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnEnviarPrg As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnRecibirPrg As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tabPrg As System.Windows.Forms.TabControl
    Friend WithEvents lstMsg As System.Windows.Forms.ListBox
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents lbPuerto As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents lbPLC As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents lbOperadora As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents lbArchivo As System.Windows.Forms.ToolStripStatusLabel
End Class
