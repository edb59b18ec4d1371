<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormBigMon
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lbDisp = New System.Windows.Forms.Label()
        Me.nmRow = New System.Windows.Forms.NumericUpDown()
        CType(Me.nmRow, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lbDisp
        '
        Me.lbDisp.Font = New System.Drawing.Font("Microsoft Sans Serif", 72.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbDisp.Location = New System.Drawing.Point(12, 9)
        Me.lbDisp.Name = "lbDisp"
        Me.lbDisp.Size = New System.Drawing.Size(603, 134)
        Me.lbDisp.TabIndex = 0
        Me.lbDisp.Text = "0"
        Me.lbDisp.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'nmRow
        '
        Me.nmRow.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.nmRow.Location = New System.Drawing.Point(516, 146)
        Me.nmRow.Name = "nmRow"
        Me.nmRow.Size = New System.Drawing.Size(99, 29)
        Me.nmRow.TabIndex = 1
        Me.nmRow.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'FormBigMon
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(627, 185)
        Me.Controls.Add(Me.nmRow)
        Me.Controls.Add(Me.lbDisp)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.Name = "FormBigMon"
        Me.Text = "Display monitor"
        CType(Me.nmRow, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lbDisp As System.Windows.Forms.Label
    Friend WithEvents nmRow As System.Windows.Forms.NumericUpDown
End Class
