<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UsuariosContraseña
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    Friend WithEvents TopLeftColor As LaMarvin.Windows.Forms.ColorPicker
    Friend WithEvents BottomRightColor As LaMarvin.Windows.Forms.ColorPicker
    Friend WithEvents cmdCancelar As System.Windows.Forms.Button
    Friend WithEvents cmdModificar As System.Windows.Forms.Button
    Friend WithEvents cmdGrabar As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TextBox3 As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents Tool1 As System.Windows.Forms.ToolTip
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents cmdBuscar As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TextBox4 As System.Windows.Forms.TextBox
    Friend WithEvents WinPopup1 As WinPopup.WinPopup
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container()
    Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(UsuariosContraseña))
    Me.TopLeftColor = New LaMarvin.Windows.Forms.ColorPicker
    Me.BottomRightColor = New LaMarvin.Windows.Forms.ColorPicker
    Me.cmdCancelar = New System.Windows.Forms.Button
    Me.cmdModificar = New System.Windows.Forms.Button
    Me.cmdGrabar = New System.Windows.Forms.Button
    Me.Label3 = New System.Windows.Forms.Label
    Me.TextBox3 = New System.Windows.Forms.TextBox
    Me.Label2 = New System.Windows.Forms.Label
    Me.Label1 = New System.Windows.Forms.Label
    Me.TextBox2 = New System.Windows.Forms.TextBox
    Me.TextBox1 = New System.Windows.Forms.TextBox
    Me.Tool1 = New System.Windows.Forms.ToolTip(Me.components)
    Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
    Me.cmdBuscar = New System.Windows.Forms.Button
    Me.Label4 = New System.Windows.Forms.Label
    Me.TextBox4 = New System.Windows.Forms.TextBox
    Me.WinPopup1 = New WinPopup.WinPopup
    Me.SuspendLayout()
    '
    'TopLeftColor
    '
    Me.TopLeftColor.Color = System.Drawing.Color.Moccasin
    Me.TopLeftColor.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
    Me.TopLeftColor.ForeColor = System.Drawing.Color.Cyan
    Me.TopLeftColor.Location = New System.Drawing.Point(0, 0)
    Me.TopLeftColor.Name = "TopLeftColor"
    Me.TopLeftColor.Size = New System.Drawing.Size(12, 12)
    Me.TopLeftColor.TabIndex = 12
    Me.TopLeftColor.Text = "ColorPicker1"
    Me.TopLeftColor.TextDisplayed = False
    '
    'BottomRightColor
    '
    Me.BottomRightColor.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.BottomRightColor.Color = System.Drawing.Color.LightCoral
    Me.BottomRightColor.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
    Me.BottomRightColor.ForeColor = System.Drawing.Color.Cyan
    Me.BottomRightColor.Location = New System.Drawing.Point(734, 267)
    Me.BottomRightColor.Name = "BottomRightColor"
    Me.BottomRightColor.Size = New System.Drawing.Size(12, 12)
    Me.BottomRightColor.TabIndex = 11
    Me.BottomRightColor.Text = "ColorPicker1"
    Me.BottomRightColor.TextDisplayed = False
    '
    'cmdCancelar
    '
    Me.cmdCancelar.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.cmdCancelar.BackColor = System.Drawing.Color.Transparent
    Me.cmdCancelar.FlatStyle = System.Windows.Forms.FlatStyle.Popup
    Me.cmdCancelar.ForeColor = System.Drawing.Color.SteelBlue
    Me.cmdCancelar.Location = New System.Drawing.Point(568, 64)
    Me.cmdCancelar.Name = "cmdCancelar"
    Me.cmdCancelar.Size = New System.Drawing.Size(96, 23)
    Me.cmdCancelar.TabIndex = 3
    Me.cmdCancelar.Text = "&Cancelar"
    '
    'cmdModificar
    '
    Me.cmdModificar.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.cmdModificar.BackColor = System.Drawing.Color.Transparent
    Me.cmdModificar.FlatStyle = System.Windows.Forms.FlatStyle.Popup
    Me.cmdModificar.ForeColor = System.Drawing.Color.SteelBlue
    Me.cmdModificar.Location = New System.Drawing.Point(568, 16)
    Me.cmdModificar.Name = "cmdModificar"
    Me.cmdModificar.Size = New System.Drawing.Size(96, 23)
    Me.cmdModificar.TabIndex = 1
    Me.cmdModificar.Text = "&Modificar"
    '
    'cmdGrabar
    '
    Me.cmdGrabar.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.cmdGrabar.BackColor = System.Drawing.Color.Transparent
    Me.cmdGrabar.FlatStyle = System.Windows.Forms.FlatStyle.Popup
    Me.cmdGrabar.ForeColor = System.Drawing.Color.SteelBlue
    Me.cmdGrabar.Location = New System.Drawing.Point(568, 40)
    Me.cmdGrabar.Name = "cmdGrabar"
    Me.cmdGrabar.Size = New System.Drawing.Size(96, 23)
    Me.cmdGrabar.TabIndex = 2
    Me.cmdGrabar.Text = "&Grabar"
    '
    'Label3
    '
    Me.Label3.BackColor = System.Drawing.Color.Transparent
    Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
    Me.Label3.Location = New System.Drawing.Point(0, 88)
    Me.Label3.Name = "Label3"
    Me.Label3.Size = New System.Drawing.Size(160, 20)
    Me.Label3.TabIndex = 122
    Me.Label3.Text = "Confirmar Contraseña"
    Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
    '
    'TextBox3
    '
    Me.TextBox3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
    Me.TextBox3.Location = New System.Drawing.Point(168, 88)
    Me.TextBox3.MaxLength = 20
    Me.TextBox3.Name = "TextBox3"
    Me.TextBox3.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
    Me.TextBox3.Size = New System.Drawing.Size(184, 20)
    Me.TextBox3.TabIndex = 15
    Me.TextBox3.Text = "TEXTBOX3"
    '
    'Label2
    '
    Me.Label2.BackColor = System.Drawing.Color.Transparent
    Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
    Me.Label2.Location = New System.Drawing.Point(0, 64)
    Me.Label2.Name = "Label2"
    Me.Label2.Size = New System.Drawing.Size(160, 20)
    Me.Label2.TabIndex = 121
    Me.Label2.Text = "Nueva Contraseña"
    Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
    '
    'Label1
    '
    Me.Label1.BackColor = System.Drawing.Color.Transparent
    Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
    Me.Label1.Location = New System.Drawing.Point(0, 16)
    Me.Label1.Name = "Label1"
    Me.Label1.Size = New System.Drawing.Size(160, 20)
    Me.Label1.TabIndex = 120
    Me.Label1.Text = "Label1"
    Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
    '
    'TextBox2
    '
    Me.TextBox2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
    Me.TextBox2.Location = New System.Drawing.Point(168, 64)
    Me.TextBox2.MaxLength = 20
    Me.TextBox2.Name = "TextBox2"
    Me.TextBox2.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
    Me.TextBox2.Size = New System.Drawing.Size(184, 20)
    Me.TextBox2.TabIndex = 14
    Me.TextBox2.Text = "TEXTBOX2"
    '
    'TextBox1
    '
    Me.TextBox1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
    Me.TextBox1.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
    Me.TextBox1.Location = New System.Drawing.Point(168, 16)
    Me.TextBox1.MaxLength = 60
    Me.TextBox1.Name = "TextBox1"
    Me.TextBox1.ReadOnly = True
    Me.TextBox1.Size = New System.Drawing.Size(360, 20)
    Me.TextBox1.TabIndex = 13
    Me.TextBox1.Text = "TEXTBOX1"
    '
    'cmdBuscar
    '
    Me.cmdBuscar.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.cmdBuscar.BackColor = System.Drawing.Color.Transparent
    Me.cmdBuscar.FlatStyle = System.Windows.Forms.FlatStyle.Popup
    Me.cmdBuscar.ForeColor = System.Drawing.Color.SteelBlue
    Me.cmdBuscar.Location = New System.Drawing.Point(568, 88)
    Me.cmdBuscar.Name = "cmdBuscar"
    Me.cmdBuscar.Size = New System.Drawing.Size(96, 23)
    Me.cmdBuscar.TabIndex = 129
    Me.cmdBuscar.Text = "&Buscar"
    Me.cmdBuscar.Visible = False
    '
    'Label4
    '
    Me.Label4.BackColor = System.Drawing.Color.Transparent
    Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
    Me.Label4.Location = New System.Drawing.Point(0, 40)
    Me.Label4.Name = "Label4"
    Me.Label4.Size = New System.Drawing.Size(160, 20)
    Me.Label4.TabIndex = 131
    Me.Label4.Text = "Contraseña Actual"
    Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
    '
    'TextBox4
    '
    Me.TextBox4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
    Me.TextBox4.Location = New System.Drawing.Point(168, 40)
    Me.TextBox4.MaxLength = 20
    Me.TextBox4.Name = "TextBox4"
    Me.TextBox4.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
    Me.TextBox4.Size = New System.Drawing.Size(184, 20)
    Me.TextBox4.TabIndex = 130
    Me.TextBox4.Text = "TEXTBOX4"
    '
    'WinPopup1
    '
    Me.WinPopup1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.WinPopup1.BackColor = System.Drawing.SystemColors.ActiveCaption
    Me.WinPopup1.ForeColor = System.Drawing.SystemColors.ControlText
    Me.WinPopup1.ImeMode = System.Windows.Forms.ImeMode.NoControl
    Me.WinPopup1.Location = New System.Drawing.Point(512, 176)
    Me.WinPopup1.Name = "WinPopup1"
    Me.WinPopup1.Size = New System.Drawing.Size(230, 100)
    Me.WinPopup1.TabIndex = 578
    Me.WinPopup1.Visible = False
    Me.WinPopup1.WinPopupAutoHide = False
    Me.WinPopup1.WinPopupAutoShow = False
    Me.WinPopup1.WinPopupGosth = False
    Me.WinPopup1.WinPopupGosthSpeed = 25
    '
    'UsuariosContraseña
    '
    Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
    Me.ClientSize = New System.Drawing.Size(744, 278)
    Me.Controls.Add(Me.WinPopup1)
    Me.Controls.Add(Me.Label4)
    Me.Controls.Add(Me.TextBox4)
    Me.Controls.Add(Me.cmdBuscar)
    Me.Controls.Add(Me.Label3)
    Me.Controls.Add(Me.TextBox3)
    Me.Controls.Add(Me.Label2)
    Me.Controls.Add(Me.Label1)
    Me.Controls.Add(Me.TextBox2)
    Me.Controls.Add(Me.TextBox1)
    Me.Controls.Add(Me.cmdCancelar)
    Me.Controls.Add(Me.cmdModificar)
    Me.Controls.Add(Me.cmdGrabar)
    Me.Controls.Add(Me.BottomRightColor)
    Me.Controls.Add(Me.TopLeftColor)
    Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
    Me.KeyPreview = True
    Me.Name = "UsuariosContraseña"
    Me.ShowInTaskbar = False
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
    Me.Text = "Usuarios"
    Me.ResumeLayout(False)

  End Sub
End Class
