<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TerminarTransaccion
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtDireccion As System.Windows.Forms.TextBox
    Friend WithEvents cmdDireccion As System.Windows.Forms.Button
    Friend WithEvents cmdTerminar As System.Windows.Forms.Button
    Friend WithEvents cmdSalir As System.Windows.Forms.Button
    Friend WithEvents dlDireccion As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents Tool As System.Windows.Forms.ToolTip

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtDireccion = New System.Windows.Forms.TextBox
        Me.cmdDireccion = New System.Windows.Forms.Button
        Me.cmdTerminar = New System.Windows.Forms.Button
        Me.cmdSalir = New System.Windows.Forms.Button
        Me.dlDireccion = New System.Windows.Forms.FolderBrowserDialog
        Me.Tool = New System.Windows.Forms.ToolTip(Me.components)
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Location = New System.Drawing.Point(8, 20)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(120, 20)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "Carpeta del detalle"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtDireccion
        '
        Me.txtDireccion.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtDireccion.Location = New System.Drawing.Point(136, 20)
        Me.txtDireccion.Name = "txtDireccion"
        Me.txtDireccion.Size = New System.Drawing.Size(248, 20)
        Me.txtDireccion.TabIndex = 0
        '
        'cmdDireccion
        '
        Me.cmdDireccion.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdDireccion.ForeColor = System.Drawing.Color.SteelBlue
        Me.cmdDireccion.Location = New System.Drawing.Point(388, 19)
        Me.cmdDireccion.Name = "cmdDireccion"
        Me.cmdDireccion.Size = New System.Drawing.Size(28, 22)
        Me.cmdDireccion.TabIndex = 1
        Me.cmdDireccion.Text = "..."
        '
        'cmdTerminar
        '
        Me.cmdTerminar.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdTerminar.ForeColor = System.Drawing.Color.SteelBlue
        Me.cmdTerminar.Location = New System.Drawing.Point(216, 60)
        Me.cmdTerminar.Name = "cmdTerminar"
        Me.cmdTerminar.Size = New System.Drawing.Size(96, 23)
        Me.cmdTerminar.TabIndex = 2
        Me.cmdTerminar.Text = "&Terminar"
        '
        'cmdSalir
        '
        Me.cmdSalir.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdSalir.ForeColor = System.Drawing.Color.SteelBlue
        Me.cmdSalir.Location = New System.Drawing.Point(320, 60)
        Me.cmdSalir.Name = "cmdSalir"
        Me.cmdSalir.Size = New System.Drawing.Size(96, 23)
        Me.cmdSalir.TabIndex = 3
        Me.cmdSalir.Text = "&Salir"
        '
        'TerminarTransaccion
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(428, 96)
        Me.Controls.Add(Me.cmdSalir)
        Me.Controls.Add(Me.cmdTerminar)
        Me.Controls.Add(Me.cmdDireccion)
        Me.Controls.Add(Me.txtDireccion)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.Name = "TerminarTransaccion"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Terminar Transacciones"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
