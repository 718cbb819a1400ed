Partial Public Class Acceso
    Inherits MetroFramework.Forms.MetroForm
    ''' <summary>
    ''' Funcion instance that supplies the company and branch lists and the server date used for the
    ''' password expiry check.
    ''' </summary>
    Private sentFuncion As New Funcion.Funcion
    ''' <summary>
    ''' Login attempt counter that starts at 1. Each failed attempt in btnAceptar_Click adds one,
    ''' and once it passes 3 the program ends, so the third failure (1 to 4) terminates.
    ''' </summary>
    Dim veces As Integer = 1
    ''' <summary>
    ''' Second Funcion instance, used only for the user lookup in btnAceptar_Click.
    ''' </summary>
    Dim codusu As New Funcion.Funcion
    Dim b As Integer
    Dim ImagenEncabezado As New System.Windows.Forms.PictureBox
    Dim btnMaximizar1 As New System.Windows.Forms.PictureBox
    Dim btnCerrar As New System.Windows.Forms.PictureBox
    Dim btnMinimizar As New System.Windows.Forms.PictureBox
    Dim btnMaximizar2 As New System.Windows.Forms.PictureBox
    Dim PanBtn As New System.Windows.Forms.Panel
    Dim lblNombre As New MetroFormCustomControls.CustomControl1
    Dim PictureBox6 As New System.Windows.Forms.PictureBox
    Dim Linea1 As New MetroFormCustomControls.CustomControl1
    Dim Linea2 As New MetroFormCustomControls.CustomControl1
    Dim Linea3 As New MetroFormCustomControls.CustomControl1
    ''' <summary>
    ''' The reader is kept as a field so the Try, Catch and Finally blocks of btnAceptar_Click all
    ''' work on the same lookup result.
    ''' </summary>
    Dim dr As SqlClient.SqlDataReader
    Dim color1 As String
    Dim color2 As String
    ''' <summary>
    ''' Connection text loaded on demand by Acceso_KeyDown, edited by CambiaServidor and CambiaBase,
    ''' and written out by Grabar. It stays empty until the first Ctrl+Alt+S or Ctrl+Alt+B.
    ''' </summary>
    Dim total As String
    ''' <summary>
    ''' Scratch fields for the connection edits: servidor and base hold the typed names, aux holds
    ''' the fragment being replaced, and i and longitud hold search positions inside total.
    ''' </summary>
    Dim servidor As String
    Dim base As String
    Dim aux As String
    Dim longitud As Integer
    Dim i As Integer

    ''' <summary>
    ''' Skin runs after InitializeComponent so that Me.Size already holds the designer size, which
    ''' is used to place the header, the edge lines and the color holders.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        Skin()
    End Sub

    Public Sub Skin()
        ' Images are looked up by name in the resources that belong to Madre, not to this form, so
        ' each name used below must exist there.
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Madre))
        ' Layout is suspended while the controls are configured, so the form isn't re-laid out
        ' after every property change.
        PanBtn.SuspendLayout()
        Me.SuspendLayout()
        '
        'ImagenEncabezado
        '
        ImagenEncabezado.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        ImagenEncabezado.Cursor = System.Windows.Forms.Cursors.Default
        ImagenEncabezado.Image = CType(resources.GetObject("ImagenEncabezado.Image"), System.Drawing.Image)
        ImagenEncabezado.Location = New System.Drawing.Point(0, 0)
        ImagenEncabezado.Name = "ImagenEncabezado"
        ' The width is taken from the form at this moment; later resizing relies on the Anchor set
        ' above.
        ImagenEncabezado.Size = New System.Drawing.Size(Me.Size.Width, 19)
        ImagenEncabezado.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        ImagenEncabezado.TabIndex = 5
        ImagenEncabezado.TabStop = False
        '
        'btnMaximizar1
        '
        btnMaximizar1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        btnMaximizar1.Cursor = System.Windows.Forms.Cursors.Default
        btnMaximizar1.Image = CType(resources.GetObject("btnMaximizar1.Image"), System.Drawing.Image)
        btnMaximizar1.Location = New System.Drawing.Point(18, 0)
        btnMaximizar1.Name = "btnMaximizar1"
        btnMaximizar1.Size = New System.Drawing.Size(19, 19)
        btnMaximizar1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        btnMaximizar1.TabIndex = 13
        btnMaximizar1.TabStop = False
        '
        'btnCerrar
        '
        btnCerrar.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        btnCerrar.Cursor = System.Windows.Forms.Cursors.Default
        btnCerrar.Image = CType(resources.GetObject("btnCerrar.Image"), System.Drawing.Image)
        btnCerrar.Location = New System.Drawing.Point(35, 0)
        btnCerrar.Name = "btnCerrar"
        btnCerrar.Size = New System.Drawing.Size(20, 19)
        btnCerrar.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        btnCerrar.TabIndex = 12
        btnCerrar.TabStop = False
        '
        'btnMinimizar
        '
        btnMinimizar.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        btnMinimizar.Cursor = System.Windows.Forms.Cursors.Arrow
        btnMinimizar.Image = CType(resources.GetObject("btnMinimizar.Image"), System.Drawing.Image)
        btnMinimizar.Location = New System.Drawing.Point(0, 0)
        btnMinimizar.Name = "btnMinimizar"
        btnMinimizar.Size = New System.Drawing.Size(19, 19)
        btnMinimizar.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        btnMinimizar.TabIndex = 10
        btnMinimizar.TabStop = False
        '
        'btnMaximizar2
        '
        btnMaximizar2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        btnMaximizar2.Cursor = System.Windows.Forms.Cursors.Default
        btnMaximizar2.Image = CType(resources.GetObject("btnMaximizar2.Image"), System.Drawing.Image)
        btnMaximizar2.Location = New System.Drawing.Point(18, 0)
        btnMaximizar2.Name = "btnMaximizar2"
        btnMaximizar2.Size = New System.Drawing.Size(19, 19)
        btnMaximizar2.TabIndex = 9
        btnMaximizar2.TabStop = False
        btnMaximizar2.Visible = False
        '
        'PanBtn
        '
        PanBtn.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        PanBtn.Controls.Add(btnMaximizar1)
        PanBtn.Controls.Add(btnCerrar)
        PanBtn.Controls.Add(btnMinimizar)
        PanBtn.Controls.Add(btnMaximizar2)
        PanBtn.Cursor = System.Windows.Forms.Cursors.Default
        ' Right-aligned 55-pixel button strip. For a form 400 wide it starts at x = 345, and its
        ' Top|Right anchor keeps it there as the form resizes.
        PanBtn.Location = New System.Drawing.Point(Me.Size.Width - 55, 0)
        PanBtn.Name = "PanBtn"
        PanBtn.Size = New System.Drawing.Size(55, 20)
        PanBtn.TabIndex = 14
        '
        'lblNombre
        '
        lblNombre.Font = New System.Drawing.Font("Times New Roman", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        lblNombre.ForeColor = System.Drawing.Color.White
        lblNombre.Image = CType(resources.GetObject("lblNombre.Image"), System.Drawing.Image)
        lblNombre.Location = New System.Drawing.Point(20, 0)
        lblNombre.Name = "lblNombre"
        lblNombre.Size = New System.Drawing.Size(200, 16)
        lblNombre.TabIndex = 16
        lblNombre.Text = "Acceso a Seguridad"
        '
        'PictureBox6
        '
        PictureBox6.BackColor = System.Drawing.Color.Transparent
        PictureBox6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        PictureBox6.Cursor = System.Windows.Forms.Cursors.Default
        PictureBox6.Image = CType(resources.GetObject("PictureBox6.Image"), System.Drawing.Image)
        PictureBox6.Location = New System.Drawing.Point(0, 0)
        PictureBox6.Name = "PictureBox6"
        PictureBox6.Size = New System.Drawing.Size(19, 19)
        PictureBox6.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        PictureBox6.TabIndex = 15
        PictureBox6.TabStop = False
        '
        'Linea1
        '
        Linea1.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left
        ' Linea1, Linea2 and Linea3 are 2-pixel dark strips on the left, right and bottom edges;
        ' with a width of 400, Linea2 sits at x = 398.
        Linea1.BackColor = System.Drawing.Color.FromArgb(64, 64, 64)
        Linea1.Cursor = System.Windows.Forms.Cursors.Default
        Linea1.Location = New System.Drawing.Point(0, 0)
        Linea1.Name = "Linea1"
        Linea1.Size = New System.Drawing.Size(2, Me.Size.Height)
        Linea1.TabIndex = 272
        '
        'Linea2
        '
        Linea2.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
        Linea2.BackColor = System.Drawing.Color.FromArgb(64, 64, 64)
        Linea2.Cursor = System.Windows.Forms.Cursors.SizeWE
        Linea2.Location = New System.Drawing.Point(Me.Size.Width - 2, 0)
        Linea2.Name = "Linea2"
        Linea2.Size = New System.Drawing.Size(2, Me.Size.Height)
        Linea2.TabIndex = 273
        '
        'Linea3
        '
        Linea3.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Linea3.BackColor = System.Drawing.Color.FromArgb(64, 64, 64)
        Linea3.Cursor = System.Windows.Forms.Cursors.SizeNS
        Linea3.Location = New System.Drawing.Point(0, Me.Size.Height - 2)
        Linea3.Name = "Linea3"
        Linea3.Size = New System.Drawing.Size(Me.Size.Width, 2)
        Linea3.TabIndex = 274
        '
        'TopLeftColor
        '
        TopLeftColor.Color = System.Drawing.Color.Ivory
        TopLeftColor.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        TopLeftColor.ForeColor = System.Drawing.Color.Cyan
        TopLeftColor.Location = New System.Drawing.Point(0, 19)
        TopLeftColor.Name = "TopLeftColor"
        TopLeftColor.Size = New System.Drawing.Size(12, 12)
        TopLeftColor.TabIndex = 277
        TopLeftColor.Text = "ColorPicker1"
        TopLeftColor.TextDisplayed = False
        '
        'BottomRightColor
        '
        BottomRightColor.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
        BottomRightColor.Color = System.Drawing.Color.DarkSeaGreen
        BottomRightColor.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        ' Placed 13 pixels in from the bottom-right corner and anchored there.
        BottomRightColor.Location = New System.Drawing.Point(Me.Size.Width - 13, Me.Size.Height - 13)
        BottomRightColor.Name = "BottomRightColor"
        BottomRightColor.Size = New System.Drawing.Size(12, 12)
        BottomRightColor.TabIndex = 278
        BottomRightColor.Text = "ColorPicker1"
        BottomRightColor.TextDisplayed = False
        '
        'Acceso
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.FromArgb(230, 230, 230)
        Me.ClientSize = New System.Drawing.Size(Me.Size.Width, Me.Size.Height)
        ' Only the three edge lines join the form's Controls here. TopLeftColor and
        ' BottomRightColor are configured above but not added, so they serve as holders for the
        ' gradient colors, which Configuraciones may later overwrite.
        Me.Controls.Add(Linea3)
        Me.Controls.Add(Linea2)
        Me.Controls.Add(Linea1)
        Me.Text = "Acceso"
        Me.ResumeLayout(False)
    End Sub

    ''' <summary>
    ''' Attached to every child control by AsignarEventos. Pressing the asterisk key (ASCII 42) in
    ''' any control moves focus to the password box, and a NUL character is swallowed.
    ''' </summary>
    Private Sub Evento_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        If KeyAscii = 42 Then txtPassword.Focus()
        If KeyAscii = 0 Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Walks the control tree recursively, so children nested inside containers also get the
    ''' handlers. These run in addition to any handler declared with Handles on the same control,
    ''' and calling this twice would attach each handler twice.
    ''' </summary>
    Private Sub AsignarEventos(ByVal elControl As Control)
        For Each ctl As Control In elControl.Controls
            AddHandler ctl.KeyPress, AddressOf Salir
            AddHandler ctl.KeyPress, AddressOf Evento_KeyPress
            AddHandler ctl.KeyDown, AddressOf Acceso_KeyDown
            AsignarEventos(ctl)
        Next
    End Sub

    ''' <summary>
    ''' Esc (ASCII 27) in any control ends the program through the End statement, which stops
    ''' execution without raising the form's closing events.
    ''' </summary>
    Private Sub Salir(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        'CAPTURA KEY ASCII DE ESC
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        If KeyAscii = 27 Then
            End
        End If
    End Sub

    ''' <summary>
    ''' Order matters here. The company list must be loaded before its selected value can choose the
    ''' branches, and settings are read afterwards so window state and colors apply before the form
    ''' shows. Handlers are attached last, once every child control exists.
    ''' </summary>
    Private Sub Acceso_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        b = 0
        limpiar()
        CargarEmpresa()
        ' Skipped when the company list failed to load or came back empty, since there is then no
        ' company code to load branches for.
        If Not cbNombreEmpresa.SelectedValue = Nothing Then
            CargarSucursal(cbNombreEmpresa.SelectedValue)
        End If
        Configuraciones()
        txtPassword.Clear()
        txtUsuario.Clear()
        BringToFront()
        AsignarEventos(Me)
    End Sub

    ''' <summary>
    ''' The binding paths assume Empresa returns a source whose table is named Table, with NOMBRE
    ''' and CODIGO columns. Any exception here is treated as a connection failure.
    ''' </summary>
    Public Sub CargarEmpresa()
        cbNombreEmpresa.DataBindings.Clear()

        Try
            cbNombreEmpresa.DataSource = sentFuncion.Empresa()
            cbNombreEmpresa.DisplayMember = "Table.NOMBRE"
            cbNombreEmpresa.ValueMember = "Table.CODIGO"
        Catch ex As Exception
            ' On failure the list is unbound and emptied, so the SelectedIndex check in
            ' btnAceptar_Click refuses to log in.
            cbNombreEmpresa.DataSource = vbNullString
            limpiar()
            MsgBox("No se pudo realizar la Conexión." & vbCrLf & "Verifique el Servidor.", MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, "Acceso")
            btnAceptar.Focus()

        End Try
    End Sub

    ''' <summary>
    ''' Reloads the branch list for the given company code. Unlike CargarEmpresa, a failure here
    ''' isn't caught.
    ''' </summary>
    Public Sub CargarSucursal(ByVal empresa As Long)
        cbSucursal.DataBindings.Clear()
        cbSucursal.DataSource = sentFuncion.Sucursal(empresa)
        cbSucursal.DisplayMember = "Table.Nombre"
        cbSucursal.ValueMember = "Table.Codigo"
        ' Focus rule: with two or more branches the user box gets focus, and with one or none the
        ' branch list does.
        If cbSucursal.Items.Count > 1 Then
            txtUsuario.Focus()
            txtUsuario.SelectionStart = 0
        Else
            cbSucursal.Focus()
        End If
    End Sub

    ''' <summary>
    ''' InStr returns 0 when the typed character isn't in StringCadena, so only characters listed
    ''' there reach the box. Enter must also be in that list for the jump to the password box to
    ''' happen.
    ''' </summary>
    Private Sub txtUsuario_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtUsuario.KeyPress
        'CONTROLA QUE NO INGRESEN SIMBOLOS
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))

        If InStr(StringCadena, Chr(KeyAscii)) = 0 Then
            KeyAscii = 0
        Else


            If KeyAscii = 13 Then
                txtPassword.Focus()

            End If
        End If

        If KeyAscii = 0 Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Same filter as txtUsuario_KeyPress. Enter here submits the login by clicking btnAceptar, so
    ''' the whole check in btnAceptar_Click runs from the keyboard.
    ''' </summary>
    Private Sub txtPassword_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPassword.KeyPress
        'CONTROLA QUE NO INGRESEN SIMBOLOS
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))

        If InStr(StringCadena, Chr(KeyAscii)) = 0 Then
            KeyAscii = 0
        Else


            If KeyAscii = 13 Then
                btnAceptar.Focus()
                btnAceptar.PerformClick()
            End If
        End If

        If KeyAscii = 0 Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Cancel ends the program at once with End, without closing the form normally.
    ''' </summary>
    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        End
    End Sub

    ''' <summary>
    ''' Only clears the displayed text; both combos keep their bound data sources.
    ''' </summary>
    Public Sub limpiar()
        txtUsuario.Text = ""
        txtPassword.Text = ""
        cbNombreEmpresa.Text = ""
        cbSucursal.Text = ""
    End Sub

    ''' <summary>
    ''' Requires a selected company and branch, then looks up the user. The session is saved and the
    ''' form closed only when UsuCodigo is still set in Finally; any exception counts as a bad
    ''' password.
    ''' </summary>
    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        If cbNombreEmpresa.SelectedIndex = -1 Then
            MsgBox("Debe seleccionar la empresa")
        Else
            If cbSucursal.SelectedIndex = -1 Then
                MsgBox("Debe seleccionar una sucursal")
            Else
                If Not veces > 3 Then
                    ' Only reached while veces is 3 or less.
                    dr = codusu.usuario(txtUsuario.Text, txtPassword.Text, cbNombreEmpresa.SelectedValue)
                    Try
                        ' The result of Read isn't checked, so with no matching row the next field
                        ' access throws and the attempt goes to Catch.
                        dr.Read()
                        ' On a password mismatch the reader is closed, so the field reads that
                        ' follow throw and the attempt ends in Catch with the check-your-password
                        ' message. The disabled-user case below works the same way.
                        If Not txtPassword.Text = dr("password") Then
                            dr.Close()
                        End If
                        Dim caduca As Long = dr("caduca")
                        Dim habilitado As Long = dr("habilitado")
                        Dim fechaCaduca As String = dr("fechaCaducidad")
                        ' habilitado is a Long, so comparing it with False means a value of 0
                        ' marks the user as disabled.
                        If habilitado = False Then
                            MsgBox("USUARIO DESHABILITADO!!...", MsgBoxStyle.Information, "Error")
                            dr.Close()
                        End If
                        ' These globals are filled before the expiry check, so UsuCodigo is
                        ' already set when Finally decides whether the login succeeded.
                        UsuCodigo = dr("codigo")
                        UsuDescripcion = dr("usuario")
                        UsuDescripcion = UsuDescripcion.Trim
                        UsuNivel = dr("nivel")
                        UsuPassword = dr("password")
                        EmpCodigo = dr("empresa")

                        ' Expiry is checked only when caduca is 1. Both dates are parsed with
                        ' CDate in the current culture, and only an expiry strictly earlier than
                        ' the server date counts as expired.
                        If caduca = 1 Then
                            Dim fecha As String = sentFuncion.FunFechaServidor
                            If CDate(fechaCaduca) < CDate(fecha) Then
                                MsgBox("SU CONTRASEÑA HA CADUCADO!!...", MsgBoxStyle.Information, "Error")
                                UsuCodigo = dr("codigo")
                                dr.Close()
                                Dim frm As New UsuariosContraseña
                                ' CStr formats with the current culture, so these globals receive
                                ' 8.25 written with whatever decimal separator that culture uses.
                                TAMANO1 = CStr(8.25)
                                TAMANO2 = CStr(8.25)
                                TAMANO3 = CStr(8.25)
                                TAMANO4 = CStr(8.25)
                                TAMANO5 = CStr(8.25)
                                TAMANO6 = CStr(8.25)
                                frm.ShowDialog()
                                ' The dialog reports back through its Tag. When the Tag is True
                                ' the attempt is dropped, and because Exit Sub still runs Finally
                                ' with UsuCodigo cleared, it counts as a failed attempt.
                                If frm.Tag = True Then
                                    frm.Dispose()
                                    UsuCodigo = Nothing
                                    txtUsuario.Focus()
                                    Exit Sub
                                End If
                                ' Otherwise the fields are cleared and Exit Try passes through
                                ' Finally, where UsuCodigo still holds the user code, so the
                                ' session is saved and the form closes.
                                limpiar()
                                Exit Try
                            End If
                        End If


                        ' Reached only on a full success. The company and branch descriptions come
                        ' from the combos' displayed text, trimmed.
                        EmpDescripcion = cbNombreEmpresa.Text
                        EmpDescripcion = EmpDescripcion.Trim
                        SucCodigo = cbSucursal.SelectedValue
                        SucDescripcion = cbSucursal.Text
                        SucDescripcion = SucDescripcion.Trim
                        Entrar = 1
                    Catch ex As Exception
                        ' Any error in the block above (a missing row, a closed reader or an
                        ' unparsable date) lands here and clears UsuCodigo, so Finally counts a
                        ' failure.
                        MsgBox("Verifique su clave, vuelva a intentarlo",
                               MsgBoxStyle.Information,
                               "Error")
                        UsuCodigo = Nothing
                        Entrar = 0
                    Finally
                        ' UsuCodigo decides the outcome. If it is set, the user is logged in, the
                        ' settings file is updated and the form closes; if it is cleared, one more
                        ' attempt is counted and the fields are emptied.
                        If UsuCodigo <> Nothing Then
                            b = 1
                            AccesoGuardar()
                            Me.Close()
                        Else
                            veces = veces + 1
                            limpiar()
                        End If
                        dr.Close()
                        codusu.usuario(txtUsuario.Text, txtPassword.Text, cbNombreEmpresa.SelectedValue).Close()
                        txtUsuario.Focus()
                    End Try
                Else
                    veces = veces + 1
                    limpiar()
                End If

                ' Trace: veces starts at 1, the third failure raises it to 4, and the program ends
                ' here.
                If veces > 3 Then
                    End
                Else
                    txtUsuario.Focus()
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Every activation puts focus back in the user box.
    ''' </summary>
    Private Sub Acceso_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        txtUsuario.Focus()
    End Sub

    ''' <summary>
    ''' Stops the repaint timer so its Tick no longer calls Refresh on a closing form.
    ''' </summary>
    Private Sub Acceso_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Timer1.Enabled = False
    End Sub


#Region "FONDO DEGRADADO"

    ''' <summary>
    ''' Declared here, but like the other fields it is initialized before the constructor body runs,
    ''' so Skin and Configuraciones can use it.
    ''' </summary>
    Private TopLeftColor As New LaMarvin.Windows.Forms.ColorPicker
    Private BottomRightColor As New LaMarvin.Windows.Forms.ColorPicker

    ''' <summary>
    ''' Paints a diagonal gradient from TopLeftColor at the top-left corner to BottomRightColor at
    ''' the bottom-right, in place of the flat BackColor.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim brush As System.Drawing.Brush = Nothing
        Try
            ' LinearGradientBrush throws for an empty rectangle, as when the form is minimized.
            ' The empty Catch skips painting in that case, and Finally still disposes any brush
            ' that was made.
            brush = New System.Drawing.Drawing2D.LinearGradientBrush(ClientRectangle, TopLeftColor.Color, BottomRightColor.Color, System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal)
            e.Graphics.FillRectangle(brush, ClientRectangle)
        Catch
        Finally
            If brush IsNot Nothing Then brush.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Any BackColor change triggers a repaint so the gradient is redrawn.
    ''' </summary>
    Private Sub Acceso_BackColorChanged(sender As Object, e As System.EventArgs) Handles MyBase.BackColorChanged
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Repaints the gradient periodically while the timer is enabled.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As System.EventArgs) Handles Timer1.Tick
        Me.Refresh()
    End Sub


#End Region

    ''' <summary>
    ''' Reads ElriVo.xml from the folder of the running assembly. The file must exist with a
    ''' configuration/Usuario element whose add children each carry key and value attributes, or the
    ''' load or attribute lookups throw to the caller.
    ''' </summary>
    Public Sub Configuraciones()
        Dim asm As Reflection.Assembly = Reflection.Assembly.GetExecutingAssembly
        Dim fullpath As String = asm.Location
        Dim direccion As String = fullpath
        direccion = IO.Path.GetDirectoryName(fullpath)
        Dim fi As New IO.FileInfo(direccion + "\ElriVo.xml")
        Dim xmLd As New Xml.XmlDocument()
        xmLd.Load(fi.FullName)
        For Each nodo As Xml.XmlNode In xmLd("configuration")("Usuario")
            If nodo.Name = "add" Then

                If nodo.Attributes.GetNamedItem("key").Value = "AccesoEstado" Then
                    ' Only the exact text 1 maximizes the form; any other value leaves it in
                    ' normal state.
                    If nodo.Attributes.GetNamedItem("value").Value = "1" Then
                        WindowState = System.Windows.Forms.FormWindowState.Maximized
                    Else
                        WindowState = System.Windows.Forms.FormWindowState.Normal
                    End If
                End If
                If nodo.Attributes.GetNamedItem("key").Value = "AccesoColor1" Then
                    ' Color.FromName turns a stored color name back into a Color; a name it
                    ' doesn't recognize gives a color whose ARGB value is 0.
                    TopLeftColor.Color = Color.FromName(nodo.Attributes.GetNamedItem("value").Value.ToString)
                End If
                If nodo.Attributes.GetNamedItem("key").Value = "AccesoColor2" Then
                    BottomRightColor.Color = Color.FromName(nodo.Attributes.GetNamedItem("value").Value.ToString)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Called after a successful login. It writes the session globals and the current gradient
    ''' colors into the matching add entries of ElriVo.xml and saves the file; keys that aren't
    ''' already present are not created.
    ''' </summary>
    Public Sub AccesoGuardar()

        ' Colors are stored by Name so Configuraciones can rebuild them with Color.FromName on the
        ' next start.
        color1 = TopLeftColor.Color.Name.ToString
        color2 = BottomRightColor.Color.Name.ToString

        Dim asm As Reflection.Assembly = Reflection.Assembly.GetExecutingAssembly
        Dim fullpath As String = asm.Location
        Dim direccion As String = fullpath
        direccion = IO.Path.GetDirectoryName(fullpath)
        Dim fi As New IO.FileInfo(direccion + "\ElriVo.xml")
        Dim xmLd As New Xml.XmlDocument()
        xmLd.Load(fi.FullName)
        For Each nodo As Xml.XmlNode In xmLd("configuration")("Usuario")
            If nodo.Name = "add" Then
                If nodo.Attributes.GetNamedItem("key").Value = "UsuCodigo" Then
                    nodo.Attributes.GetNamedItem("value").Value = UsuCodigo
                End If
                If nodo.Attributes.GetNamedItem("key").Value = "UsuDescripcion" Then
                    nodo.Attributes.GetNamedItem("value").Value = UsuDescripcion
                End If
                If nodo.Attributes.GetNamedItem("key").Value = "UsuNivel" Then
                    nodo.Attributes.GetNamedItem("value").Value = UsuNivel
                End If
                If nodo.Attributes.GetNamedItem("key").Value = "EmpCodigo" Then
                    nodo.Attributes.GetNamedItem("value").Value = EmpCodigo
                End If
                If nodo.Attributes.GetNamedItem("key").Value = "EmpDescripcion" Then
                    nodo.Attributes.GetNamedItem("value").Value = EmpDescripcion
                End If
                If nodo.Attributes.GetNamedItem("key").Value = "SucCodigo" Then
                    nodo.Attributes.GetNamedItem("value").Value = SucCodigo
                End If
                If nodo.Attributes.GetNamedItem("key").Value = "SucDescripcion" Then
                    nodo.Attributes.GetNamedItem("value").Value = SucDescripcion
                End If
                If nodo.Attributes.GetNamedItem("key").Value = "AccesoColor1" Then
                    nodo.Attributes.GetNamedItem("value").Value = color1
                End If
                If nodo.Attributes.GetNamedItem("key").Value = "AccesoColor2" Then
                    nodo.Attributes.GetNamedItem("value").Value = color2
                End If
            End If
        Next
        xmLd.Save(fi.FullName)
    End Sub

    ''' <summary>
    ''' SelectionChangeCommitted fires only for user changes, so binding a new data source in
    ''' CargarEmpresa doesn't trigger a branch reload.
    ''' </summary>
    Private Sub cbNombreEmpresa_SelectionChangeCommitted(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbNombreEmpresa.SelectionChangeCommitted
        CargarSucursal(cbNombreEmpresa.SelectedValue)
    End Sub

    ''' <summary>
    ''' Rewrites total for a new server. For example, "workstation id=PC1;data source=OLD;initial
    ''' catalog=X" with NEW typed becomes "workstation id=NEW;data source=NEW;initial catalog=X". It
    ''' needs a semicolon, plus a lowercase "data source=" followed by a semicolon, or the string
    ''' calls throw. An empty answer or Cancel leaves total unchanged.
    ''' </summary>
    Private Sub CambiaServidor()
        servidor = InputBox("Ingrese el Nombre del Servidor", "Acceso")
        If servidor <> "" Then
            i = total.IndexOf(";")
            total = total.Remove(0, i)
            total = "workstation id=" & servidor & total
            i = total.IndexOf("data source=")
            longitud = total.IndexOf(";", i)
            aux = total.Substring(i, longitud - i)
            total = total.Replace(aux, "data source=" & servidor)
        End If
    End Sub

    ''' <summary>
    ''' Replaces everything from "catalog=" to the end of the string with the new name, so
    ''' "...;initial catalog=OLD;x=1" becomes "...;initial catalog=NEW", dropping whatever followed.
    ''' If total has no "catalog=", Substring throws.
    ''' </summary>
    Private Sub CambiaBase()
        base = InputBox("Ingrese el Nombre de la Base de Datos", "Acceso")
        If base <> "" Then
            i = total.IndexOf("catalog=")
            longitud = total.Length
            aux = total.Substring(i, longitud - i)
            total = total.Replace(aux, "catalog=" & base)
        End If
    End Sub

    ''' <summary>
    ''' Also attached to every child control by AsignarEventos, so these shortcuts work whichever
    ''' control has focus.
    ''' </summary>
    Private Sub Acceso_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' And binds tighter than Or, so this reads as Ctrl+Alt+S or Ctrl+Alt+B. On the first such
        ' press, total is filled from BD.ABD through Leer and Conect before it is edited.
        If e.Control And e.Alt And e.KeyCode = Keys.S Or e.Control And e.Alt And e.KeyCode = Keys.B Then
            If total = "" Then
                Dim ba As New BD.ABD
                ba.Leer()
                total = ba.Conect
            End If
        End If
        If e.Control And e.Alt And e.KeyCode = Keys.S Then
            CambiaServidor()
            e.Handled = True
        End If
        If e.Control And e.Alt And e.KeyCode = Keys.B Then
            CambiaBase()
            e.Handled = True
        End If
        ' Ctrl+Alt+G saves the edited connection text through Grabar.
        If e.Control And e.Alt And e.KeyCode = Keys.G Then
            Grabar()
            e.Handled = True
        End If
        ' Alt+E and Alt+S move focus to the company and branch lists. These checks don't exclude
        ' Ctrl, so Ctrl+Alt+S also focuses the branch list after CambiaServidor runs.
        If e.Alt Then
            If e.KeyCode = Keys.E Then
                cbNombreEmpresa.Focus()
                e.Handled = True
            End If
        End If
        If e.Alt Then
            If e.KeyCode = Keys.S Then
                cbSucursal.Focus()
                e.Handled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Does nothing until total has been loaded. It writes total into the Conect entry of Total.xml
    ''' next to the assembly, saves the file, then clears the fields and reloads the company list.
    ''' </summary>
    Public Sub Grabar()
        If total <> "" Then
            Dim asm As Reflection.Assembly = Reflection.Assembly.GetExecutingAssembly
            Dim fullpath As String = asm.Location
            Dim direccion As String = fullpath
            direccion = IO.Path.GetDirectoryName(fullpath)
            Dim fi As New IO.FileInfo(direccion + "\Total.xml")
            Dim xmLd As New Xml.XmlDocument()
            xmLd.Load(fi.FullName)
            For Each nodo As Xml.XmlNode In xmLd("configuration")("Usuario")
                If nodo.Name = "add" Then
                    If nodo.Attributes.GetNamedItem("key").Value = "Conect" Then
                        nodo.Attributes.GetNamedItem("value").Value = total
                    End If
                End If
            Next
            xmLd.Save(fi.FullName)
            limpiar()
            CargarEmpresa()
        End If
    End Sub

    ''' <summary>
    ''' Arrow navigation: Up goes to the branch list and Down goes to the password box.
    ''' </summary>
    Private Sub txtUsuario_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtUsuario.KeyDown
        If e.KeyCode = Keys.Up Then
            cbSucursal.Focus()
        ElseIf e.KeyCode = Keys.Down Then
            txtPassword.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Down from the password box wraps to the company list, which closes the arrow-key loop
    ''' through the form.
    ''' </summary>
    Private Sub txtPassword_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtPassword.KeyDown
        If e.KeyCode = Keys.Up Then
            txtUsuario.Focus()
        ElseIf e.KeyCode = Keys.Down Then
            cbNombreEmpresa.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Enter in the company list loads its branches and moves on to the branch list, mirroring the
    ''' mouse path through SelectionChangeCommitted.
    ''' </summary>
    Private Sub cbNombreEmpresa_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles cbNombreEmpresa.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        If KeyAscii = 13 Then
            CargarSucursal(cbNombreEmpresa.SelectedValue)
            cbSucursal.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Enter in the branch list moves to the user box, completing the Enter chain from company to
    ''' branch, user, password and login.
    ''' </summary>
    Private Sub cbSucursal_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles cbSucursal.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        If KeyAscii = 13 Then
            txtUsuario.Focus()
        End If
    End Sub

    Private Sub txtPassword_TextChanged(sender As Object, e As EventArgs) Handles txtPassword.TextChanged

    End Sub
End Class
