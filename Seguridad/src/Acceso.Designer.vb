<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Acceso
    Inherits MetroFramework.Forms.MetroForm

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

    Friend WithEvents btnAceptar As MetroFormCustomControls.CustomButton
    Friend WithEvents btnCancelar As MetroFormCustomControls.CustomButton
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents txtUsuario As System.Windows.Forms.TextBox
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents lblNombreSucursal As MetroFormCustomControls.CustomControl1
    Friend WithEvents lblUsuario As MetroFormCustomControls.CustomControl1
    Friend WithEvents lblNombreEmpresa As MetroFormCustomControls.CustomControl1
    Friend WithEvents lblPassword As MetroFormCustomControls.CustomControl1
    Friend WithEvents cbNombreEmpresa As vbWindowsUI.FlatComboBox
    Friend WithEvents cbSucursal As vbWindowsUI.FlatComboBox
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Acceso))
        Me.lblNombreSucursal = New MetroFormCustomControls.CustomControl1()
        Me.lblUsuario = New MetroFormCustomControls.CustomControl1()
        Me.txtUsuario = New System.Windows.Forms.TextBox()
        Me.txtPassword = New System.Windows.Forms.TextBox()
        Me.btnAceptar = New MetroFormCustomControls.CustomButton()
        Me.btnCancelar = New MetroFormCustomControls.CustomButton()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.lblNombreEmpresa = New MetroFormCustomControls.CustomControl1()
        Me.lblPassword = New MetroFormCustomControls.CustomControl1()
        Me.cbNombreEmpresa = New vbWindowsUI.FlatComboBox()
        Me.cbSucursal = New vbWindowsUI.FlatComboBox()
        Me.MetroPanel1 = New MetroFramework.Controls.MetroPanel()
        Me.SuspendLayout()
        '
        'lblNombreSucursal
        '
        Me.lblNombreSucursal.BackColor = System.Drawing.Color.Transparent
        Me.lblNombreSucursal.BorderColor = System.Drawing.Color.Empty
        Me.lblNombreSucursal.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lblNombreSucursal.Font = New System.Drawing.Font("Yu Gothic", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNombreSucursal.ForeColor = System.Drawing.Color.Black
        Me.lblNombreSucursal.Location = New System.Drawing.Point(58, 119)
        Me.lblNombreSucursal.Name = "lblNombreSucursal"
        Me.lblNombreSucursal.Size = New System.Drawing.Size(100, 23)
        Me.lblNombreSucursal.TabIndex = 0
        Me.lblNombreSucursal.Text = "&Sucursal"
        Me.lblNombreSucursal.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblUsuario
        '
        Me.lblUsuario.BackColor = System.Drawing.Color.Transparent
        Me.lblUsuario.BorderColor = System.Drawing.Color.Empty
        Me.lblUsuario.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lblUsuario.Font = New System.Drawing.Font("Yu Gothic", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUsuario.ForeColor = System.Drawing.Color.Black
        Me.lblUsuario.Location = New System.Drawing.Point(58, 143)
        Me.lblUsuario.Name = "lblUsuario"
        Me.lblUsuario.Size = New System.Drawing.Size(100, 23)
        Me.lblUsuario.TabIndex = 1
        Me.lblUsuario.Text = "Usuario"
        Me.lblUsuario.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtUsuario
        '
        Me.txtUsuario.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtUsuario.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtUsuario.Location = New System.Drawing.Point(170, 143)
        Me.txtUsuario.Name = "txtUsuario"
        Me.txtUsuario.Size = New System.Drawing.Size(176, 20)
        Me.txtUsuario.TabIndex = 2
        Me.txtUsuario.Text = "TXTUSUARIO"
        '
        'txtPassword
        '
        Me.txtPassword.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtPassword.Location = New System.Drawing.Point(170, 167)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword.Size = New System.Drawing.Size(176, 20)
        Me.txtPassword.TabIndex = 3
        Me.txtPassword.Text = "txtPassword"
        '
        'btnAceptar
        '
        Me.btnAceptar.BackColor = System.Drawing.Color.Transparent
        Me.btnAceptar.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnAceptar.Font = New System.Drawing.Font("Yu Gothic UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAceptar.ForeColor = System.Drawing.Color.Black
        Me.btnAceptar.Location = New System.Drawing.Point(127, 214)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.OnHoverBackground = System.Drawing.Color.DarkGray
        Me.btnAceptar.OnHoverFont = New System.Drawing.Font("Yu Gothic", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAceptar.OnHoverForeColor = System.Drawing.Color.White
        Me.btnAceptar.OnHoverImage = Nothing
        Me.btnAceptar.Size = New System.Drawing.Size(88, 24)
        Me.btnAceptar.TabIndex = 4
        Me.btnAceptar.Text = "&Aceptar"
        Me.btnAceptar.UseVisualStyleBackColor = False
        '
        'btnCancelar
        '
        Me.btnCancelar.BackColor = System.Drawing.Color.Transparent
        Me.btnCancelar.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnCancelar.Font = New System.Drawing.Font("Yu Gothic UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCancelar.ForeColor = System.Drawing.Color.Black
        Me.btnCancelar.Location = New System.Drawing.Point(243, 214)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.OnHoverBackground = System.Drawing.Color.DarkGray
        Me.btnCancelar.OnHoverFont = New System.Drawing.Font("Yu Gothic", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCancelar.OnHoverForeColor = System.Drawing.Color.White
        Me.btnCancelar.OnHoverImage = Nothing
        Me.btnCancelar.Size = New System.Drawing.Size(88, 24)
        Me.btnCancelar.TabIndex = 5
        Me.btnCancelar.Text = "&Cancelar"
        Me.btnCancelar.UseVisualStyleBackColor = False
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        Me.Timer1.Interval = 500
        '
        'lblNombreEmpresa
        '
        Me.lblNombreEmpresa.BackColor = System.Drawing.Color.Transparent
        Me.lblNombreEmpresa.BorderColor = System.Drawing.Color.Empty
        Me.lblNombreEmpresa.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lblNombreEmpresa.Font = New System.Drawing.Font("Yu Gothic", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNombreEmpresa.ForeColor = System.Drawing.Color.Black
        Me.lblNombreEmpresa.Location = New System.Drawing.Point(58, 95)
        Me.lblNombreEmpresa.Name = "lblNombreEmpresa"
        Me.lblNombreEmpresa.Size = New System.Drawing.Size(100, 23)
        Me.lblNombreEmpresa.TabIndex = 6
        Me.lblNombreEmpresa.Text = "&Empresa"
        Me.lblNombreEmpresa.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblPassword
        '
        Me.lblPassword.BackColor = System.Drawing.Color.Transparent
        Me.lblPassword.BorderColor = System.Drawing.Color.Empty
        Me.lblPassword.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lblPassword.Font = New System.Drawing.Font("Yu Gothic", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPassword.ForeColor = System.Drawing.Color.Black
        Me.lblPassword.Location = New System.Drawing.Point(58, 167)
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.Size = New System.Drawing.Size(100, 23)
        Me.lblPassword.TabIndex = 7
        Me.lblPassword.Text = "Contraseña"
        Me.lblPassword.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cbNombreEmpresa
        '
        Me.cbNombreEmpresa.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbNombreEmpresa.Location = New System.Drawing.Point(170, 95)
        Me.cbNombreEmpresa.Name = "cbNombreEmpresa"
        Me.cbNombreEmpresa.Size = New System.Drawing.Size(176, 21)
        Me.cbNombreEmpresa.TabIndex = 0
        '
        'cbSucursal
        '
        Me.cbSucursal.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbSucursal.Location = New System.Drawing.Point(170, 119)
        Me.cbSucursal.Name = "cbSucursal"
        Me.cbSucursal.Size = New System.Drawing.Size(176, 21)
        Me.cbSucursal.TabIndex = 1
        '
        'MetroPanel1
        '
        Me.MetroPanel1.BackgroundImage = My.Resources.Resources.ico_seguridad
        Me.MetroPanel1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.MetroPanel1.HorizontalScrollbarBarColor = True
        Me.MetroPanel1.HorizontalScrollbarHighlightOnWheel = False
        Me.MetroPanel1.HorizontalScrollbarSize = 10
        Me.MetroPanel1.Location = New System.Drawing.Point(390, 95)
        Me.MetroPanel1.Name = "MetroPanel1"
        Me.MetroPanel1.Size = New System.Drawing.Size(113, 95)
        Me.MetroPanel1.TabIndex = 8
        Me.MetroPanel1.VerticalScrollbarBarColor = True
        Me.MetroPanel1.VerticalScrollbarHighlightOnWheel = False
        Me.MetroPanel1.VerticalScrollbarSize = 10
        '
        'Acceso
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(526, 277)
        Me.ControlBox = False
        Me.Controls.Add(Me.MetroPanel1)
        Me.Controls.Add(Me.cbSucursal)
        Me.Controls.Add(Me.cbNombreEmpresa)
        Me.Controls.Add(Me.lblPassword)
        Me.Controls.Add(Me.lblNombreEmpresa)
        Me.Controls.Add(Me.btnCancelar)
        Me.Controls.Add(Me.btnAceptar)
        Me.Controls.Add(Me.txtPassword)
        Me.Controls.Add(Me.txtUsuario)
        Me.Controls.Add(Me.lblUsuario)
        Me.Controls.Add(Me.lblNombreSucursal)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Acceso"
        Me.Style = MetroFramework.MetroColorStyle.Purple
        Me.Text = "Acceso"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MetroPanel1 As MetroFramework.Controls.MetroPanel
End Class
