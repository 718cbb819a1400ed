<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMensaje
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

    Friend WithEvents lblMensaje As System.Windows.Forms.Label
    Friend WithEvents cmdSi As System.Windows.Forms.Button
    Friend WithEvents cmdNo As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblMensaje = New System.Windows.Forms.Label
        Me.cmdSi = New System.Windows.Forms.Button
        Me.cmdNo = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'lblMensaje
        '
        Me.lblMensaje.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMensaje.Location = New System.Drawing.Point(12, 12)
        Me.lblMensaje.Name = "lblMensaje"
        Me.lblMensaje.Size = New System.Drawing.Size(336, 48)
        Me.lblMensaje.TabIndex = 2
        Me.lblMensaje.Text = "lblMensaje"
        Me.lblMensaje.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmdSi
        '
        Me.cmdSi.DialogResult = System.Windows.Forms.DialogResult.Yes
        Me.cmdSi.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdSi.ForeColor = System.Drawing.Color.SteelBlue
        Me.cmdSi.Location = New System.Drawing.Point(84, 72)
        Me.cmdSi.Name = "cmdSi"
        Me.cmdSi.Size = New System.Drawing.Size(88, 24)
        Me.cmdSi.TabIndex = 0
        Me.cmdSi.Text = "&Si"
        '
        'cmdNo
        '
        Me.cmdNo.DialogResult = System.Windows.Forms.DialogResult.No
        Me.cmdNo.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdNo.ForeColor = System.Drawing.Color.SteelBlue
        Me.cmdNo.Location = New System.Drawing.Point(188, 72)
        Me.cmdNo.Name = "cmdNo"
        Me.cmdNo.Size = New System.Drawing.Size(88, 24)
        Me.cmdNo.TabIndex = 1
        Me.cmdNo.Text = "&No"
        '
        'frmMensaje
        '
        Me.AcceptButton = Me.cmdSi
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.cmdNo
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.ClientSize = New System.Drawing.Size(360, 108)
        Me.ControlBox = False
        Me.Controls.Add(Me.cmdNo)
        Me.Controls.Add(Me.cmdSi)
        Me.Controls.Add(Me.lblMensaje)
        Me.Name = "frmMensaje"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Seguridad"
        Me.ResumeLayout(False)

    End Sub

End Class
