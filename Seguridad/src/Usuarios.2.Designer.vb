Partial Class Usuarios
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Verifica si usuario tiene caduca contraseña
    ''' </summary>
    Friend WithEvents ContraseñaCaducidad As System.Windows.Forms.CheckBox
    Friend WithEvents Fecha1 As Fecha.Fecha
    Friend WithEvents diasCaducidad As System.Windows.Forms.TextBox
    Friend WithEvents PassCaducidad As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents chbAccTotSuc As System.Windows.Forms.CheckBox

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#Region " Windows Form Designer generated code "


    Friend WithEvents txtDesUsuario As System.Windows.Forms.TextBox
    Friend WithEvents txtPassUsuario As System.Windows.Forms.TextBox
    Friend WithEvents txtNivelCuenta As System.Windows.Forms.TextBox
    Friend WithEvents gbNivelesRoles As System.Windows.Forms.GroupBox
    Friend WithEvents rbAdministrador As System.Windows.Forms.RadioButton
    Friend WithEvents rbSupervisor As System.Windows.Forms.RadioButton
    Friend WithEvents rbOperador As System.Windows.Forms.RadioButton
    Friend WithEvents ttAyudaBotones As System.Windows.Forms.ToolTip
    Friend WithEvents lblNivelCuenta As System.Windows.Forms.Label
    Friend WithEvents lblPassUsuario As System.Windows.Forms.Label
    Friend WithEvents lblDesUsuario As System.Windows.Forms.Label
    Friend WithEvents cbSucursal As vbWindowsUI.FlatComboBox
    Friend WithEvents lblNombreSucursal As System.Windows.Forms.Label
    Private components As System.ComponentModel.IContainer
    Friend WithEvents TopLeftColor As LaMarvin.Windows.Forms.ColorPicker
    Friend WithEvents BottomRightColor As LaMarvin.Windows.Forms.ColorPicker
    Friend WithEvents cmdReporte As System.Windows.Forms.Button
    Friend WithEvents cmdEliminar As System.Windows.Forms.Button
    Friend WithEvents cmdCancelar As System.Windows.Forms.Button
    Friend WithEvents cmdModificar As System.Windows.Forms.Button
    Friend WithEvents cmdNuevo As System.Windows.Forms.Button
    Friend WithEvents cmdGrabar As System.Windows.Forms.Button
    Friend WithEvents cmdBuscar As System.Windows.Forms.Button
    Friend WithEvents cmdUltimo As System.Windows.Forms.Button
    Friend WithEvents cmdSiguiente As System.Windows.Forms.Button
    Friend WithEvents cmdAnterior As System.Windows.Forms.Button
    Friend WithEvents cmdPrimero As System.Windows.Forms.Button
    Friend WithEvents cmdContrasena As System.Windows.Forms.Button
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Usuarios))
        Me.TopLeftColor = New LaMarvin.Windows.Forms.ColorPicker()
        Me.BottomRightColor = New LaMarvin.Windows.Forms.ColorPicker()
        Me.cmdReporte = New System.Windows.Forms.Button()
        Me.cmdEliminar = New System.Windows.Forms.Button()
        Me.cmdCancelar = New System.Windows.Forms.Button()
        Me.cmdModificar = New System.Windows.Forms.Button()
        Me.cmdNuevo = New System.Windows.Forms.Button()
        Me.cmdGrabar = New System.Windows.Forms.Button()
        Me.cmdBuscar = New System.Windows.Forms.Button()
        Me.cmdUltimo = New System.Windows.Forms.Button()
        Me.cmdSiguiente = New System.Windows.Forms.Button()
        Me.cmdAnterior = New System.Windows.Forms.Button()
        Me.cmdPrimero = New System.Windows.Forms.Button()
        Me.lblNivelCuenta = New System.Windows.Forms.Label()
        Me.txtNivelCuenta = New System.Windows.Forms.TextBox()
        Me.lblPassUsuario = New System.Windows.Forms.Label()
        Me.lblDesUsuario = New System.Windows.Forms.Label()
        Me.txtPassUsuario = New System.Windows.Forms.TextBox()
        Me.txtDesUsuario = New System.Windows.Forms.TextBox()
        Me.gbNivelesRoles = New System.Windows.Forms.GroupBox()
        Me.rbOperador = New System.Windows.Forms.RadioButton()
        Me.rbSupervisor = New System.Windows.Forms.RadioButton()
        Me.rbAdministrador = New System.Windows.Forms.RadioButton()
        Me.ttAyudaBotones = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdContrasena = New System.Windows.Forms.Button()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.cbSucursal = New vbWindowsUI.FlatComboBox()
        Me.lblNombreSucursal = New System.Windows.Forms.Label()
        Me.chbAccTotSuc = New System.Windows.Forms.CheckBox()
        Me.ContraseñaCaducidad = New System.Windows.Forms.CheckBox()
        Me.Fecha1 = New Fecha.Fecha()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.diasCaducidad = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.PassCaducidad = New System.Windows.Forms.CheckBox()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.gbNivelesRoles.SuspendLayout()
        Me.SuspendLayout()
        '
        'TopLeftColor
        '
        Me.TopLeftColor.Color = System.Drawing.SystemColors.Control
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
        Me.BottomRightColor.Color = System.Drawing.SystemColors.Control
        Me.BottomRightColor.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.BottomRightColor.ForeColor = System.Drawing.Color.Cyan
        Me.BottomRightColor.Location = New System.Drawing.Point(734, 267)
        Me.BottomRightColor.Name = "BottomRightColor"
        Me.BottomRightColor.Size = New System.Drawing.Size(12, 12)
        Me.BottomRightColor.TabIndex = 11
        Me.BottomRightColor.Text = "ColorPicker1"
        Me.BottomRightColor.TextDisplayed = False
        '
        'cmdReporte
        '
        Me.cmdReporte.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdReporte.BackColor = System.Drawing.Color.Transparent
        Me.cmdReporte.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdReporte.ForeColor = System.Drawing.Color.SteelBlue
        Me.cmdReporte.Location = New System.Drawing.Point(632, 136)
        Me.cmdReporte.Name = "cmdReporte"
        Me.cmdReporte.Size = New System.Drawing.Size(96, 23)
        Me.cmdReporte.TabIndex = 10
        Me.cmdReporte.Text = "&Reporte"
        Me.cmdReporte.UseVisualStyleBackColor = False
        '
        'cmdEliminar
        '
        Me.cmdEliminar.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdEliminar.BackColor = System.Drawing.Color.Transparent
        Me.cmdEliminar.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdEliminar.ForeColor = System.Drawing.Color.SteelBlue
        Me.cmdEliminar.Location = New System.Drawing.Point(537, 112)
        Me.cmdEliminar.Name = "cmdEliminar"
        Me.cmdEliminar.Size = New System.Drawing.Size(96, 23)
        Me.cmdEliminar.TabIndex = 4
        Me.cmdEliminar.Text = "&Eliminar"
        Me.cmdEliminar.UseVisualStyleBackColor = False
        '
        'cmdCancelar
        '
        Me.cmdCancelar.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancelar.BackColor = System.Drawing.Color.Transparent
        Me.cmdCancelar.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdCancelar.ForeColor = System.Drawing.Color.SteelBlue
        Me.cmdCancelar.Location = New System.Drawing.Point(537, 88)
        Me.cmdCancelar.Name = "cmdCancelar"
        Me.cmdCancelar.Size = New System.Drawing.Size(96, 23)
        Me.cmdCancelar.TabIndex = 3
        Me.cmdCancelar.Text = "&Cancelar"
        Me.cmdCancelar.UseVisualStyleBackColor = False
        '
        'cmdModificar
        '
        Me.cmdModificar.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdModificar.BackColor = System.Drawing.Color.Transparent
        Me.cmdModificar.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdModificar.ForeColor = System.Drawing.Color.SteelBlue
        Me.cmdModificar.Location = New System.Drawing.Point(537, 40)
        Me.cmdModificar.Name = "cmdModificar"
        Me.cmdModificar.Size = New System.Drawing.Size(96, 23)
        Me.cmdModificar.TabIndex = 1
        Me.cmdModificar.Text = "&Modificar"
        Me.cmdModificar.UseVisualStyleBackColor = False
        '
        'cmdNuevo
        '
        Me.cmdNuevo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdNuevo.BackColor = System.Drawing.Color.Transparent
        Me.cmdNuevo.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdNuevo.ForeColor = System.Drawing.Color.SteelBlue
        Me.cmdNuevo.Location = New System.Drawing.Point(537, 16)
        Me.cmdNuevo.Name = "cmdNuevo"
        Me.cmdNuevo.Size = New System.Drawing.Size(96, 23)
        Me.cmdNuevo.TabIndex = 0
        Me.cmdNuevo.Text = "&Nuevo"
        Me.cmdNuevo.UseVisualStyleBackColor = False
        '
        'cmdGrabar
        '
        Me.cmdGrabar.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdGrabar.BackColor = System.Drawing.Color.Transparent
        Me.cmdGrabar.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdGrabar.ForeColor = System.Drawing.Color.SteelBlue
        Me.cmdGrabar.Location = New System.Drawing.Point(537, 64)
        Me.cmdGrabar.Name = "cmdGrabar"
        Me.cmdGrabar.Size = New System.Drawing.Size(96, 23)
        Me.cmdGrabar.TabIndex = 2
        Me.cmdGrabar.Text = "&Grabar"
        Me.cmdGrabar.UseVisualStyleBackColor = False
        '
        'cmdBuscar
        '
        Me.cmdBuscar.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdBuscar.BackColor = System.Drawing.Color.Transparent
        Me.cmdBuscar.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdBuscar.ForeColor = System.Drawing.Color.SteelBlue
        Me.cmdBuscar.Location = New System.Drawing.Point(632, 112)
        Me.cmdBuscar.Name = "cmdBuscar"
        Me.cmdBuscar.Size = New System.Drawing.Size(96, 23)
        Me.cmdBuscar.TabIndex = 9
        Me.cmdBuscar.Text = "&Buscar"
        Me.cmdBuscar.UseVisualStyleBackColor = False
        '
        'cmdUltimo
        '
        Me.cmdUltimo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdUltimo.BackColor = System.Drawing.Color.Transparent
        Me.cmdUltimo.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdUltimo.ForeColor = System.Drawing.Color.SteelBlue
        Me.cmdUltimo.Location = New System.Drawing.Point(632, 88)
        Me.cmdUltimo.Name = "cmdUltimo"
        Me.cmdUltimo.Size = New System.Drawing.Size(96, 23)
        Me.cmdUltimo.TabIndex = 8
        Me.cmdUltimo.Text = "&Ultimo"
        Me.cmdUltimo.UseVisualStyleBackColor = False
        '
        'cmdSiguiente
        '
        Me.cmdSiguiente.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSiguiente.BackColor = System.Drawing.Color.Transparent
        Me.cmdSiguiente.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdSiguiente.ForeColor = System.Drawing.Color.SteelBlue
        Me.cmdSiguiente.Location = New System.Drawing.Point(632, 64)
        Me.cmdSiguiente.Name = "cmdSiguiente"
        Me.cmdSiguiente.Size = New System.Drawing.Size(96, 23)
        Me.cmdSiguiente.TabIndex = 7
        Me.cmdSiguiente.Text = "&Siguiente"
        Me.cmdSiguiente.UseVisualStyleBackColor = False
        '
        'cmdAnterior
        '
        Me.cmdAnterior.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdAnterior.BackColor = System.Drawing.Color.Transparent
        Me.cmdAnterior.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdAnterior.ForeColor = System.Drawing.Color.SteelBlue
        Me.cmdAnterior.Location = New System.Drawing.Point(632, 40)
        Me.cmdAnterior.Name = "cmdAnterior"
        Me.cmdAnterior.Size = New System.Drawing.Size(96, 23)
        Me.cmdAnterior.TabIndex = 6
        Me.cmdAnterior.Text = "&Anterior"
        Me.cmdAnterior.UseVisualStyleBackColor = False
        '
        'cmdPrimero
        '
        Me.cmdPrimero.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdPrimero.BackColor = System.Drawing.Color.Transparent
        Me.cmdPrimero.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdPrimero.ForeColor = System.Drawing.Color.SteelBlue
        Me.cmdPrimero.Location = New System.Drawing.Point(632, 16)
        Me.cmdPrimero.Name = "cmdPrimero"
        Me.cmdPrimero.Size = New System.Drawing.Size(96, 23)
        Me.cmdPrimero.TabIndex = 5
        Me.cmdPrimero.Text = "&Primero"
        Me.cmdPrimero.UseVisualStyleBackColor = False
        '
        'lblNivelCuenta
        '
        Me.lblNivelCuenta.BackColor = System.Drawing.Color.Transparent
        Me.lblNivelCuenta.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblNivelCuenta.Location = New System.Drawing.Point(0, 64)
        Me.lblNivelCuenta.Name = "lblNivelCuenta"
        Me.lblNivelCuenta.Size = New System.Drawing.Size(160, 20)
        Me.lblNivelCuenta.TabIndex = 122
        Me.lblNivelCuenta.Text = "Label3"
        Me.lblNivelCuenta.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtNivelCuenta
        '
        Me.txtNivelCuenta.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtNivelCuenta.Location = New System.Drawing.Point(168, 64)
        Me.txtNivelCuenta.MaxLength = 20
        Me.txtNivelCuenta.Name = "txtNivelCuenta"
        Me.txtNivelCuenta.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtNivelCuenta.Size = New System.Drawing.Size(184, 20)
        Me.txtNivelCuenta.TabIndex = 15
        Me.txtNivelCuenta.Text = "txtNivelCuenta"
        '
        'lblPassUsuario
        '
        Me.lblPassUsuario.BackColor = System.Drawing.Color.Transparent
        Me.lblPassUsuario.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPassUsuario.Location = New System.Drawing.Point(0, 40)
        Me.lblPassUsuario.Name = "lblPassUsuario"
        Me.lblPassUsuario.Size = New System.Drawing.Size(160, 20)
        Me.lblPassUsuario.TabIndex = 121
        Me.lblPassUsuario.Text = "Label2"
        Me.lblPassUsuario.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblDesUsuario
        '
        Me.lblDesUsuario.BackColor = System.Drawing.Color.Transparent
        Me.lblDesUsuario.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDesUsuario.Location = New System.Drawing.Point(0, 16)
        Me.lblDesUsuario.Name = "lblDesUsuario"
        Me.lblDesUsuario.Size = New System.Drawing.Size(160, 20)
        Me.lblDesUsuario.TabIndex = 120
        Me.lblDesUsuario.Text = "Label1"
        Me.lblDesUsuario.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtPassUsuario
        '
        Me.txtPassUsuario.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtPassUsuario.Location = New System.Drawing.Point(168, 40)
        Me.txtPassUsuario.MaxLength = 20
        Me.txtPassUsuario.Name = "txtPassUsuario"
        Me.txtPassUsuario.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassUsuario.Size = New System.Drawing.Size(184, 20)
        Me.txtPassUsuario.TabIndex = 14
        Me.txtPassUsuario.Text = "txtPassUsuario"
        '
        'txtDesUsuario
        '
        Me.txtDesUsuario.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtDesUsuario.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtDesUsuario.Location = New System.Drawing.Point(168, 16)
        Me.txtDesUsuario.MaxLength = 60
        Me.txtDesUsuario.Name = "txtDesUsuario"
        Me.txtDesUsuario.Size = New System.Drawing.Size(360, 20)
        Me.txtDesUsuario.TabIndex = 13
        Me.txtDesUsuario.Text = "TXTDESUSUARIO"
        '
        'gbNivelesRoles
        '
        Me.gbNivelesRoles.BackColor = System.Drawing.Color.Transparent
        Me.gbNivelesRoles.Controls.Add(Me.rbOperador)
        Me.gbNivelesRoles.Controls.Add(Me.rbSupervisor)
        Me.gbNivelesRoles.Controls.Add(Me.rbAdministrador)
        Me.gbNivelesRoles.Location = New System.Drawing.Point(405, 72)
        Me.gbNivelesRoles.Name = "gbNivelesRoles"
        Me.gbNivelesRoles.Size = New System.Drawing.Size(112, 72)
        Me.gbNivelesRoles.TabIndex = 123
        Me.gbNivelesRoles.TabStop = False
        '
        'rbOperador
        '
        Me.rbOperador.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rbOperador.Location = New System.Drawing.Point(8, 48)
        Me.rbOperador.Name = "rbOperador"
        Me.rbOperador.Size = New System.Drawing.Size(176, 16)
        Me.rbOperador.TabIndex = 2
        Me.rbOperador.Text = "rbOperador"
        '
        'rbSupervisor
        '
        Me.rbSupervisor.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rbSupervisor.Location = New System.Drawing.Point(8, 32)
        Me.rbSupervisor.Name = "rbSupervisor"
        Me.rbSupervisor.Size = New System.Drawing.Size(176, 16)
        Me.rbSupervisor.TabIndex = 1
        Me.rbSupervisor.Text = "rbSupervisor"
        '
        'rbAdministrador
        '
        Me.rbAdministrador.Checked = True
        Me.rbAdministrador.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rbAdministrador.Location = New System.Drawing.Point(8, 16)
        Me.rbAdministrador.Name = "rbAdministrador"
        Me.rbAdministrador.Size = New System.Drawing.Size(176, 16)
        Me.rbAdministrador.TabIndex = 0
        Me.rbAdministrador.TabStop = True
        Me.rbAdministrador.Text = "rbAdministrador"
        '
        'cmdContrasena
        '
        Me.cmdContrasena.BackColor = System.Drawing.Color.Transparent
        Me.cmdContrasena.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdContrasena.ForeColor = System.Drawing.Color.SteelBlue
        Me.cmdContrasena.Location = New System.Drawing.Point(376, 40)
        Me.cmdContrasena.Name = "cmdContrasena"
        Me.cmdContrasena.Size = New System.Drawing.Size(152, 20)
        Me.cmdContrasena.TabIndex = 128
        Me.cmdContrasena.Text = "&Ver Contraseña"
        Me.cmdContrasena.UseVisualStyleBackColor = False
        '
        'cbSucursal
        '
        Me.cbSucursal.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbSucursal.Location = New System.Drawing.Point(168, 130)
        Me.cbSucursal.Name = "cbSucursal"
        Me.cbSucursal.Size = New System.Drawing.Size(184, 21)
        Me.cbSucursal.TabIndex = 130
        '
        'lblNombreSucursal
        '
        Me.lblNombreSucursal.BackColor = System.Drawing.Color.Transparent
        Me.lblNombreSucursal.Location = New System.Drawing.Point(56, 129)
        Me.lblNombreSucursal.Name = "lblNombreSucursal"
        Me.lblNombreSucursal.Size = New System.Drawing.Size(104, 23)
        Me.lblNombreSucursal.TabIndex = 129
        Me.lblNombreSucursal.Text = "&Sucursal"
        Me.lblNombreSucursal.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chbAccTotSuc
        '
        Me.chbAccTotSuc.AutoSize = True
        Me.chbAccTotSuc.BackColor = System.Drawing.Color.Transparent
        Me.chbAccTotSuc.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chbAccTotSuc.ForeColor = System.Drawing.Color.Red
        Me.chbAccTotSuc.Location = New System.Drawing.Point(148, 101)
        Me.chbAccTotSuc.Name = "chbAccTotSuc"
        Me.chbAccTotSuc.Size = New System.Drawing.Size(249, 19)
        Me.chbAccTotSuc.TabIndex = 131
        Me.chbAccTotSuc.Text = "Permitir acceder a todas las Sucursales?"
        Me.chbAccTotSuc.UseVisualStyleBackColor = False
        '
        'ContraseñaCaducidad
        '
        Me.ContraseñaCaducidad.AutoSize = True
        Me.ContraseñaCaducidad.BackColor = System.Drawing.Color.Transparent
        Me.ContraseñaCaducidad.Location = New System.Drawing.Point(148, 165)
        Me.ContraseñaCaducidad.Name = "ContraseñaCaducidad"
        Me.ContraseñaCaducidad.Size = New System.Drawing.Size(135, 17)
        Me.ContraseñaCaducidad.TabIndex = 132
        Me.ContraseñaCaducidad.Text = "Contraseña Caduca en"
        Me.ContraseñaCaducidad.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ContraseñaCaducidad.UseVisualStyleBackColor = False
        '
        'Fecha1
        '
        Me.Fecha1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Fecha1.FechaDate = New Date(1900, 1, 1, 0, 0, 0, 0)
        Me.Fecha1.Location = New System.Drawing.Point(257, 195)
        Me.Fecha1.MaxLength = 10
        Me.Fecha1.Name = "Fecha1"
        Me.Fecha1.Size = New System.Drawing.Size(95, 20)
        Me.Fecha1.TabIndex = 133
        Me.Fecha1.Text = "Fecha1"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Location = New System.Drawing.Point(145, 198)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(106, 13)
        Me.Label1.TabIndex = 134
        Me.Label1.Text = "Fecha de Caducidad"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'diasCaducidad
        '
        Me.diasCaducidad.Location = New System.Drawing.Point(289, 165)
        Me.diasCaducidad.Name = "diasCaducidad"
        Me.diasCaducidad.Size = New System.Drawing.Size(30, 20)
        Me.diasCaducidad.TabIndex = 135
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Location = New System.Drawing.Point(324, 166)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(28, 13)
        Me.Label2.TabIndex = 136
        Me.Label2.Text = "días"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'PassCaducidad
        '
        Me.PassCaducidad.AutoSize = True
        Me.PassCaducidad.Location = New System.Drawing.Point(148, 165)
        Me.PassCaducidad.Name = "PassCaducidad"
        Me.PassCaducidad.Size = New System.Drawing.Size(135, 17)
        Me.PassCaducidad.TabIndex = 132
        Me.PassCaducidad.Text = "Contraseña Caduca en"
        Me.PassCaducidad.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.PassCaducidad.UseVisualStyleBackColor = True
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.BackColor = System.Drawing.Color.Transparent
        Me.CheckBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBox1.ForeColor = System.Drawing.Color.Black
        Me.CheckBox1.Location = New System.Drawing.Point(405, 150)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(82, 19)
        Me.CheckBox1.TabIndex = 137
        Me.CheckBox1.Text = "Habilitado"
        Me.CheckBox1.UseVisualStyleBackColor = False
        '
        'Usuarios
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(744, 278)
        Me.Controls.Add(Me.CheckBox1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.diasCaducidad)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Fecha1)
        Me.Controls.Add(Me.ContraseñaCaducidad)
        Me.Controls.Add(Me.chbAccTotSuc)
        Me.Controls.Add(Me.cbSucursal)
        Me.Controls.Add(Me.lblNombreSucursal)
        Me.Controls.Add(Me.cmdContrasena)
        Me.Controls.Add(Me.gbNivelesRoles)
        Me.Controls.Add(Me.lblNivelCuenta)
        Me.Controls.Add(Me.txtNivelCuenta)
        Me.Controls.Add(Me.txtPassUsuario)
        Me.Controls.Add(Me.txtDesUsuario)
        Me.Controls.Add(Me.lblPassUsuario)
        Me.Controls.Add(Me.lblDesUsuario)
        Me.Controls.Add(Me.cmdReporte)
        Me.Controls.Add(Me.cmdEliminar)
        Me.Controls.Add(Me.cmdCancelar)
        Me.Controls.Add(Me.cmdModificar)
        Me.Controls.Add(Me.cmdNuevo)
        Me.Controls.Add(Me.cmdGrabar)
        Me.Controls.Add(Me.cmdBuscar)
        Me.Controls.Add(Me.cmdUltimo)
        Me.Controls.Add(Me.cmdSiguiente)
        Me.Controls.Add(Me.cmdAnterior)
        Me.Controls.Add(Me.cmdPrimero)
        Me.Controls.Add(Me.BottomRightColor)
        Me.Controls.Add(Me.TopLeftColor)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Name = "Usuarios"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Usuarios"
        Me.gbNivelesRoles.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#End Region
End Class
