' A Windows Forms editor for user accounts that shows one record at a time, creates, modifies and
' deletes accounts through sentUsuarios, and keeps the window state and gradient colours in an XML
' settings file. Navigation works in two steps. dtCodigo holds the list of account codes and is
' positioned through the form's BindingContext, then AsignarDataBinds fetches that code's detail
' into dtDescripcion, binds the controls briefly to copy its values, and removes the bindings
' again. CargarDatos tells VerificarDatos when the code list must be reloaded. The button states
' and the caption of cmdGrabar ("&Grabar" or "&Grabar Mod.") mark browse, insert or modify mode,
' and Grabar and the description validation read them.
Imports WinPopup
Imports BD
Imports Funcion

Public Class Usuarios
    ''' <summary>
    ''' Supplies the list, detail, insert, update and delete calls that this form uses for accounts.
    ''' </summary>
    Private sentUsuarios As New sentUsuarios.sentUsuarios
    ''' <summary>
    ''' True means dtCodigo is stale and must be reloaded on the next VerificarDatos call. It starts
    ''' True so that the first load fills the list.
    ''' </summary>
    Private CargarDatos As Boolean = True


    Private sentFuncion As New Funcion.Funcion

    ''' <summary>
    ''' List of account codes (column CODUSUARIO). The CurrencyManager position on this table is the
    ''' current record. Texto creates it, so Texto must run before VerificarDatos.
    ''' </summary>
    Dim dtCodigo As DataTable

    ''' <summary>
    ''' Detail of the single account being shown. AsignarDataBinds and AsignarDataBindsBuscar
    ''' replace it on every display.
    ''' </summary>
    Dim dtDescripcion As DataTable

    Dim tipo As Integer
    ''' <summary>
    ''' Counts Timer1 ticks while the password is shown in clear text.
    ''' </summary>
    Dim contador As Integer

    ''' <summary>
    ''' Colour names taken from the two colour pickers. _Closing writes them back to the settings
    ''' file.
    ''' </summary>
    Dim Color1 As String
    Dim Color2 As String

    Public Sub New()
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Repaints so that the gradient uses the new colour, and records the colour names. Color.Name
    ''' gives names such as "Navy" for known colours, and Configuraciones turns them back into
    ''' colours with Color.FromName.
    ''' </summary>
    Private Sub ColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TopLeftColor.ColorChanged, BottomRightColor.ColorChanged
        Me.Refresh()
        Color1 = TopLeftColor.Color.Name.ToString
        Color2 = BottomRightColor.Color.Name.ToString
    End Sub

    ''' <summary>
    ''' Paints the whole client area with a diagonal gradient from the top-left colour to the
    ''' bottom-right colour. Any exception while creating or drawing the brush is ignored, and the
    ''' brush is disposed in Finally.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim blush As System.Drawing.Brush
        Try
            blush = New System.Drawing.Drawing2D.LinearGradientBrush(Me.ClientRectangle, Me.TopLeftColor.Color, Me.BottomRightColor.Color, System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal)
            e.Graphics.FillRectangle(blush, Me.ClientRectangle)
        Catch
        Finally
            If Not blush Is Nothing Then
                blush.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The gradient is sized to ClientRectangle, so every resize must repaint the full background.
    ''' </summary>
    Private Sub _Resize(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Resize
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Reads the settings file that sits in the folder of the executing assembly. The file must
    ''' contain a configuration/Usuario element, or the Load or the Item lookup fails. The method
    ''' looks only at "add" children whose key matches this form's Name. Example: for a form named
    ''' Usuarios, key "Usuarios" with value "1" maximizes the window and any other value restores
    ''' it. Key "UsuariosColor1" with value "Navy" sets the top-left colour.
    ''' </summary>
    Private Sub Configuraciones()
        Dim sentAssemblyInfo As System.Reflection.Assembly

        Dim sentAppPath As String
        Dim sentPath As String
        Dim sentUserSettingsConfigFilename As IO.FileInfo
        Dim sentUserSettingsConfig As New System.Xml.XmlDocument
        Dim sentSetting As System.Xml.XmlNode

        sentAssemblyInfo = System.Reflection.Assembly.GetExecutingAssembly()
        sentAppPath = sentAssemblyInfo.Location
        sentPath = sentAppPath
        sentPath = System.IO.Path.GetDirectoryName(sentAppPath)

        sentUserSettingsConfigFilename = New IO.FileInfo(sentPath & "\" & "ElriVo.xml")
        sentUserSettingsConfig.Load(sentUserSettingsConfigFilename.FullName)
        For Each sentSetting In sentUserSettingsConfig.Item("configuration").Item("Usuario")
            If sentSetting.Name = "add" Then
                If sentSetting.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
                    If sentSetting.Attributes.GetNamedItem("value").Value = "1" Then
                        Me.WindowState = FormWindowState.Maximized
                    Else
                        Me.WindowState = FormWindowState.Normal
                    End If
                End If
                If sentSetting.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color1" Then TopLeftColor.Color = Color.FromName(sentSetting.Attributes.GetNamedItem("value").Value.ToString)
                If sentSetting.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color2" Then BottomRightColor.Color = Color.FromName(sentSetting.Attributes.GetNamedItem("value").Value.ToString)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Before the form closes, writes the current window state ("1" maximized, "0" otherwise) and
    ''' the two colour names into the matching "add" entries, then overwrites the settings file.
    ''' Only entries that already exist are updated, and no new entries are created.
    ''' </summary>
    Private Sub _Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Dim sentAssemblyInfo As System.Reflection.Assembly
        Dim sentAppPath As String
        Dim sentPath As String
        Dim sentUserSettingsConfigFilename As IO.FileInfo
        Dim sentUserSettingsConfig As New System.Xml.XmlDocument
        Dim sentSetting As System.Xml.XmlNode

        sentAssemblyInfo = System.Reflection.Assembly.GetExecutingAssembly()
        sentAppPath = sentAssemblyInfo.Location
        sentPath = sentAppPath
        sentPath = System.IO.Path.GetDirectoryName(sentAppPath)

        sentUserSettingsConfigFilename = New IO.FileInfo(sentPath & "\" & "ElriVo.xml")
        sentUserSettingsConfig.Load(sentUserSettingsConfigFilename.FullName)
        For Each sentSetting In sentUserSettingsConfig.Item("configuration").Item("Usuario")
            If sentSetting.Name = "add" Then
                If sentSetting.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
                    If Me.WindowState = FormWindowState.Maximized Then
                        sentSetting.Attributes.GetNamedItem("value").Value = "1"
                    Else
                        sentSetting.Attributes.GetNamedItem("value").Value = "0"
                    End If
                End If
                If sentSetting.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color1" Then sentSetting.Attributes.GetNamedItem("value").Value = Color1
                If sentSetting.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color2" Then sentSetting.Attributes.GetNamedItem("value").Value = Color2
            End If
        Next
        sentUserSettingsConfig.Save(sentUserSettingsConfigFilename.FullName)
    End Sub

    ''' <summary>
    ''' Registered in Texto for the form's KeyPress. Escape (ASCII 27) closes the form.
    ''' </summary>
    Private Sub Salir(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim sentKeyAscii As Short
        sentKeyAscii = Asc(e.KeyChar)
        Select Case sentKeyAscii
            Case 27
                Me.Close()
        End Select
    End Sub

    ''' <summary>
    ''' Browse mode: record and navigation actions are on, and Grabar and Cancelar are off.
    ''' txtDesUsuario_Validated reads cmdNuevo.Enabled to tell browsing from inserting.
    ''' </summary>
    Private Sub HabilitarBotones()
        cmdNuevo.Enabled = True
        cmdModificar.Enabled = True
        cmdGrabar.Enabled = False
        cmdCancelar.Enabled = False
        cmdEliminar.Enabled = True
        cmdBuscar.Enabled = True
        cmdPrimero.Enabled = True
        cmdAnterior.Enabled = True
        cmdSiguiente.Enabled = True
        cmdUltimo.Enabled = True
        cmdReporte.Enabled = True
        cmdContrasena.Enabled = True
    End Sub

    ''' <summary>
    ''' Edit mode, the exact opposite of HabilitarBotones: only Grabar and Cancelar are enabled
    ''' while an insert or a modification is pending.
    ''' </summary>
    Private Sub DeshabilitarBotones()
        cmdNuevo.Enabled = False
        cmdModificar.Enabled = False
        cmdGrabar.Enabled = True
        cmdCancelar.Enabled = True
        cmdEliminar.Enabled = False
        cmdBuscar.Enabled = False
        cmdPrimero.Enabled = False
        cmdAnterior.Enabled = False
        cmdSiguiente.Enabled = False
        cmdUltimo.Enabled = False
        cmdReporte.Enabled = False
        cmdContrasena.Enabled = False
    End Sub

    ''' <summary>
    ''' Reloads the code list only when CargarDatos is set, then shows the current record. A reload
    ''' assigns a new DataTable, which gets its own CurrencyManager starting at position 0. Callers
    ''' that want a different record set Position afterwards, as Grabar does for the last row.
    ''' </summary>
    Private Sub VerificarDatos()
        If CargarDatos Then
            dtCodigo.Rows.Clear()
            dtCodigo = sentUsuarios.DsRecorrerCodigo(EmpCodigo)
            AsignarDataBinds()
            CargarDatos = False
        End If
        ' Contraseña
        txtPassUsuario.PasswordChar = "*"
    End Sub

    ''' <summary>
    ''' Blanks the editor. A Tag of 0 on txtDesUsuario means no record is selected, which Eliminar
    ''' checks. The level defaults to Operador.
    ''' </summary>
    Private Sub Limpiar()
        txtDesUsuario.Tag = 0
        txtDesUsuario.Text = ""
        txtPassUsuario.Text = ""
        txtNivelCuenta.Text = ""
        diasCaducidad.Text = ""
        txtNivelCuenta.Tag = 0
        rbOperador.Checked = True
        chbAccTotSuc.Checked = False
        ContraseñaCaducidad.Checked = False
        CheckBox1.Checked = False
        Fecha1.Text = ""
    End Sub

    ''' <summary>
    ''' Creates the two tables and sets the Spanish captions and tooltips. The tables must exist
    ''' before VerificarDatos and AsignarDataBinds clear their rows.
    ''' </summary>
    Private Sub Texto()

        dtCodigo = New DataTable("CODIGO")
        dtDescripcion = New DataTable("DESCRIPCION")

        lblDesUsuario.Text = "Descripción"
        lblPassUsuario.Text = "Contraseña"
        lblNivelCuenta.Text = "Confirmar Contraseña"

        gbNivelesRoles.Text = "Nivel"

        rbAdministrador.Text = "Administrador"
        rbSupervisor.Text = "Supervisor"
        rbOperador.Text = "Operador"

        cmdNuevo.Text = "&Nuevo"
        cmdModificar.Text = "&Modificar"
        cmdGrabar.Text = "&Grabar"
        cmdCancelar.Text = "&Cancelar"
        cmdEliminar.Text = "&Eliminar"
        cmdBuscar.Text = "&Buscar"
        cmdPrimero.Text = "&Primero"
        cmdAnterior.Text = "&Anterior"
        cmdSiguiente.Text = "&Siguiente"
        cmdUltimo.Text = "&Ultimo"

        ttAyudaBotones.SetToolTip(cmdNuevo, "Crea un registro nuevo")
        ttAyudaBotones.SetToolTip(cmdModificar, "Modifica un registro")
        ttAyudaBotones.SetToolTip(cmdGrabar, "Graba los datos introducidos")
        ttAyudaBotones.SetToolTip(cmdCancelar, "Cancela la acción actual")
        ttAyudaBotones.SetToolTip(cmdEliminar, "Elimina un registro")
        ttAyudaBotones.SetToolTip(cmdPrimero, "Se ubica en el primer registro")
        ttAyudaBotones.SetToolTip(cmdAnterior, "Se ubica en el registro anterior al actual")
        ttAyudaBotones.SetToolTip(cmdSiguiente, "Se ubica en el siguiente registro al actual")
        ttAyudaBotones.SetToolTip(cmdUltimo, "Se ubica en el último registro")
        ttAyudaBotones.SetToolTip(cmdBuscar, "Busca registros")

        AddHandler Me.KeyPress, AddressOf Salir

    End Sub

    ''' <summary>
    ''' The order matters. Texto creates the tables, Configuraciones applies the saved window state
    ''' and colours, HabilitarBotones enters browse mode, and VerificarDatos loads the list and
    ''' shows the first record.
    ''' </summary>
    Private Sub _Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

        AsignarEventos(Me)

        Limpiar()
        Texto()
        Configuraciones()
        HabilitarBotones()
        VerificarDatos()

    End Sub

    Private Sub cmdNuevo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNuevo.Click
        Nuevo()
    End Sub

    Private Sub cmdModificar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdModificar.Click
        Modificar()
    End Sub

    Private Sub cmdGrabar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGrabar.Click
        Grabar()

    End Sub

    Private Sub cmdCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancelar.Click
        Cancelar()
    End Sub

    Private Sub cmdEliminar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEliminar.Click
        Eliminar()
    End Sub

    Private Sub cmdPrimero_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrimero.Click
        Primero()
    End Sub

    Private Sub cmdAnterior_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAnterior.Click
        Anterior()
    End Sub

    Private Sub cmdSiguiente_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSiguiente.Click
        Siguiente()
    End Sub

    Private Sub cmdUltimo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUltimo.Click
        Ultimo()
    End Sub

    Private Sub cmdBuscar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBuscar.Click
        Buscar()
    End Sub

    ''' <summary>
    ''' Opens the account report.
    ''' </summary>
    Private Sub cmdReporte_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdReporte.Click
        infUsuario()
    End Sub


    ''' <summary>
    ''' Insert mode. Checking CheckBox1 makes CheckBox1_CheckedChanged set its Tag to 1, so new
    ''' accounts are saved as enabled unless the user unchecks it.
    ''' </summary>
    Private Sub Nuevo()
        DeshabilitarBotones()
        Limpiar()

        CheckBox1.Checked = True

        txtDesUsuario.Focus()
    End Sub

    ''' <summary>
    ''' Modify mode. The displayed values stay on screen, and the changed caption is what tells
    ''' Grabar and txtDesUsuario_Validated to perform an update.
    ''' </summary>
    Private Sub Modificar()
        DeshabilitarBotones()
        cmdGrabar.Text = "&Grabar Mod."
        txtDesUsuario.Focus()

    End Sub

    ''' <summary>
    ''' Checks the input in a fixed order. Each failure shows a message, focuses the field and
    ''' leaves the form in edit mode. txtNivelCuenta holds the confirmation text, while its Tag
    ''' holds the level: 1 Administrador, 2 Supervisor, 3 Operador.
    ''' </summary>
    Private Sub Grabar()

        Dim accTotSuc As String = ""

        If txtDesUsuario.Text.Trim = "" Then
            Mensaje("Ingrese una Descripción") : txtDesUsuario.Focus() : Exit Sub
        End If

        If txtPassUsuario.Text.Trim = "" Then
            Mensaje("Ingrese una Cotraseña") : txtPassUsuario.Focus() : Exit Sub
        End If

        If txtNivelCuenta.Text.Trim = "" Then
            Mensaje("Confirme la Cotraseña") : txtNivelCuenta.Focus() : Exit Sub
        End If

        If rbAdministrador.Checked Then
            txtNivelCuenta.Tag = 1
        ElseIf rbSupervisor.Checked Then
            txtNivelCuenta.Tag = 2
        ElseIf rbOperador.Checked Then
            txtNivelCuenta.Tag = 3
        End If

        ' RTrim means trailing spaces are ignored: "abc " confirms "abc". The untrimmed text is
        ' still what gets saved.
        If RTrim(txtPassUsuario.Text) <> RTrim(txtNivelCuenta.Text) Then
            Mensaje("Vuelva a confirmar la contraseña")
            txtNivelCuenta.Text = ""
            txtNivelCuenta.Focus()
            Exit Sub
        End If
        ' An expiring password needs a day count other than empty or "0", and an expiry date.
        If ContraseñaCaducidad.Checked Then
            If diasCaducidad.Text.Length = 0 Or diasCaducidad.Text = "0" Or Fecha1.FechaCadena = "" Then
                Mensaje("Si la contraseña caduca, debe ingresar Frecuencia y Fecha de Caducidad")
                diasCaducidad.Focus()
                Exit Sub
            End If
        End If
        ' Pasa todas las directivas, graba Usuarios
        'Si no seleccionó acceso a todas las sucursales

        If chbAccTotSuc.Checked = True Then
            ' The literal string "null" is sent to mean access to all branches. Otherwise the
            ' selected branch code is sent.
            accTotSuc = "null"
        Else
            ' With no selection, SelectedValue is Nothing. VB compares Nothing as equal to 0, so
            ' an empty combo is rejected here too.
            If cbSucursal.SelectedValue = 0 Then
                Mensaje("Restricción de Sucursal desamrcada. Debe seleccionar la Sucursal para el usuario")
                cbSucursal.Focus()
                Exit Sub
            End If
            accTotSuc = cbSucursal.SelectedValue
        End If

        ' The caption decides the operation. "&Grabar" inserts and any other caption updates the
        ' record whose code is in txtDesUsuario.Tag.
        If cmdGrabar.Text = "&Grabar" Then
            If sentUsuarios.Insertar(txtDesUsuario.Text, txtPassUsuario.Text, Val(txtNivelCuenta.Tag), UsuCodigo, EmpCodigo, accTotSuc, _
                                     ContraseñaCaducidad.Checked(), diasCaducidad.Text, Fecha1.Text, CheckBox1.Tag) Then
                Mensaje("Registro guardado correctamente")
            Else
                Mensaje("El registro no se ha guardado")
                txtNivelCuenta.Text = ""
                Exit Sub
            End If
        Else
            If sentUsuarios.Modificar(CLng(Val(txtDesUsuario.Tag)), txtDesUsuario.Text, txtPassUsuario.Text, _
                                       CInt(Val(txtNivelCuenta.Tag)), UsuCodigo, EmpCodigo, accTotSuc, _
                                       ContraseñaCaducidad.Checked(), diasCaducidad.Text, Fecha1.Text, CheckBox1.Tag) Then
                Mensaje("Registro Modificado")
                txtNivelCuenta.Text = ""
            Else
                Mensaje("Registro No se Modifico")
                Exit Sub
            End If
        End If


        ' After a successful save, return to browse mode and mark the code list stale.
        HabilitarBotones()
        cmdNuevo.Focus()
        CargarDatos = True

        ' After a modification the record stays on screen and only the caption is restored. After
        ' an insert the list is reloaded and the last row is shown.
        If cmdGrabar.Text = "&Grabar Mod." Then
            cmdGrabar.Text = "&Grabar"
        Else
            Limpiar()

            VerificarDatos()
            Me.BindingContext(dtCodigo).Position = Me.BindingContext(dtCodigo).Count - 1
            AsignarDataBinds()
        End If

    End Sub

    ''' <summary>
    ''' Leaves edit mode without saving. After a modification the caption is restored, and after an
    ''' insert the fields are cleared. Either way the list is reloaded, which starts a new
    ''' CurrencyManager at position 0, so the first record is shown.
    ''' </summary>
    Private Sub Cancelar()
        HabilitarBotones()

        cmdNuevo.Focus()
        CargarDatos = True

        If cmdGrabar.Text = "&Grabar Mod." Then
            cmdGrabar.Text = "&Grabar"
        Else
            Limpiar()
        End If
        VerificarDatos()
    End Sub

    ''' <summary>
    ''' Does nothing when no record is selected (Tag 0). Otherwise it asks for confirmation and
    ''' deletes only on Yes. A successful delete reloads the list and shows the first record.
    ''' </summary>
    Private Sub Eliminar()
        If Val(txtDesUsuario.Tag) = 0 Then
        Else
            Dim frmMen As New frmMensaje
            frmMen.lblMensaje.Text = "¿Está seguro de eliminar este registro?"
            frmMen.ShowDialog()
            If frmMen.DialogResult = DialogResult.Yes Then
                If sentUsuarios.Eliminar(CLng(Val(txtDesUsuario.Tag)), EmpCodigo) Then
                    Limpiar()
                    CargarDatos = True
                    VerificarDatos()
                    Mensaje("Registro Eliminado")
                Else
                    Mensaje("Registro no fue Eliminado")
                End If

            End If
            frmMen.Dispose()
        End If
        cmdNuevo.Focus()

    End Sub

    ''' <summary>
    ''' VerificarDatos runs first so that a stale list is reloaded before the position changes.
    ''' </summary>
    Private Sub Primero()
        VerificarDatos()
        Me.BindingContext(dtCodigo).Position = 0
        AsignarDataBinds()

    End Sub

    ''' <summary>
    ''' The CurrencyManager keeps Position in range, so moving back from the first record stays at
    ''' 0.
    ''' </summary>
    Private Sub Anterior()
        VerificarDatos()
        Me.BindingContext(dtCodigo).Position -= 1
        AsignarDataBinds()

    End Sub

    ''' <summary>
    ''' Moving past the end stays put. Example: with 3 codes at position 2, setting 3 leaves the
    ''' position at 2.
    ''' </summary>
    Private Sub Siguiente()
        VerificarDatos()
        Me.BindingContext(dtCodigo).Position += 1
        AsignarDataBinds()

    End Sub

    Private Sub Ultimo()
        VerificarDatos()
        Me.BindingContext(dtCodigo).Position = Me.BindingContext(dtCodigo).Count - 1
        AsignarDataBinds()

    End Sub


    ''' <summary>
    ''' Buscar_Tabla leaves the chosen code in Campo_clave_tablas. A nonzero code is shown directly
    ''' by AsignarDataBindsBuscar. The dtCodigo position is not moved, so the next navigation step
    ''' starts from the previous record.
    ''' </summary>
    Private Sub Buscar()
        Buscar_Tabla("USUARIO", "DESUSUARIO", "CODUSUARIO", "CODUSUARIO", "Buscar Usuario", "", "", "", "", "", "", "", "", "", "", "", "")
        If Campo_clave_tablas <> 0 Then
            txtDesUsuario.Tag = Campo_clave_tablas
            AsignarDataBindsBuscar(Campo_clave_tablas)
        End If
    End Sub

    ''' <summary>
    ''' Detaches every edited control from its data source while keeping the values already shown.
    ''' Adding a second binding for the same property throws, so this must run before each rebind.
    ''' </summary>
    Private Sub LimpiarDatabinds()
        Me.DataBindings.Clear()

        txtDesUsuario.DataBindings.Clear()
        txtPassUsuario.DataBindings.Clear()
        txtNivelCuenta.DataBindings.Clear()
        ' Contraseña
        ContraseñaCaducidad.DataBindings.Clear()
        Fecha1.DataBindings.Clear()
        diasCaducidad.DataBindings.Clear()
        CheckBox1.DataBindings.Clear()
    End Sub

    ''' <summary>
    ''' First binds txtDesUsuario.Tag to CODUSUARIO so that the Tag receives the current row's code.
    ''' That code is then used to fetch the detail. The detail bindings copy the values into the
    ''' controls, and the Tags are then turned into checkbox and radio states. At the end all
    ''' bindings are removed, so the user's edits never write back into the tables.
    ''' </summary>
    Private Sub AsignarDataBinds()
        LimpiarDatabinds()
        txtDesUsuario.DataBindings.Add(New Binding("Tag", dtCodigo, "CODUSUARIO"))

        dtDescripcion.Rows.Clear()
        dtDescripcion = sentUsuarios.DsRecorrerDescripcion(CLng(Val(txtDesUsuario.Tag)))

        txtDesUsuario.DataBindings.Add(New Binding("Text", dtDescripcion, "DESUSUARIO"))
        txtPassUsuario.DataBindings.Add(New Binding("Text", dtDescripcion, "PASSUSUARIO"))
        txtNivelCuenta.DataBindings.Add(New Binding("Tag", dtDescripcion, "NIVELCUENTA"))

        ' Contraseña

        ContraseñaCaducidad.DataBindings.Add(New Binding("Tag", dtDescripcion, "CADUCA"))
        ' Tag 0 means the password does not expire, and any other value means it does.
        If ContraseñaCaducidad.Tag = 0 Then
            ContraseñaCaducidad.Checked = False
        Else
            ContraseñaCaducidad.Checked = True
        End If
        CheckBox1.DataBindings.Add(New Binding("Tag", dtDescripcion, "HABILITADO"))
        If CheckBox1.Tag = 0 Then
            CheckBox1.Checked = False
        Else
            CheckBox1.Checked = True
        End If
        Fecha1.DataBindings.Add(New Binding("Text", dtDescripcion, "FECHACADUCIDAD"))

        ' Maps the stored level to its radio button. A value other than 1, 2 or 3 leaves the
        ' current choice unchanged.
        If txtNivelCuenta.Tag = 1 Then
            rbAdministrador.Checked = True

        ElseIf txtNivelCuenta.Tag = 2 Then
            rbSupervisor.Checked = True

        ElseIf txtNivelCuenta.Tag = 3 Then
            rbOperador.Checked = True

        End If
        ' The branch lookup runs inside Try, and any exception from it is ignored.
        Try
            If EmpCodigo() <> 0 Then

                CargarSucursal(EmpCodigo())
                ' No matching branch leaves SelectedValue empty, which is shown as access to all
                ' branches.
                If String.IsNullOrEmpty(cbSucursal.SelectedValue) Then
                    chbAccTotSuc.Checked = True

                Else
                    chbAccTotSuc.Checked = False
                End If
            End If
        Catch ex As Exception
        End Try
        LimpiarDatabinds()
    End Sub

    ''' <summary>
    ''' Same display as AsignarDataBinds, but for a code given by the caller rather than the list
    ''' position, so CODUSUARIO is not bound. Buscar sets txtDesUsuario.Tag before calling this,
    ''' which CargarSucursal then uses to look up the user's branch.
    ''' </summary>
    Private Sub AsignarDataBindsBuscar(ByVal [parametro] As Long)
        LimpiarDatabinds()
        dtDescripcion.Clear()
        dtDescripcion = sentUsuarios.DsRecorrerDescripcion([parametro])

        txtDesUsuario.DataBindings.Add(New Binding("Text", dtDescripcion, "DESUSUARIO"))
        txtPassUsuario.DataBindings.Add(New Binding("Text", dtDescripcion, "PASSUSUARIO"))
        txtNivelCuenta.DataBindings.Add(New Binding("Tag", dtDescripcion, "NIVELCUENTA"))
        ' Contraseña
        ContraseñaCaducidad.DataBindings.Add(New Binding("Tag", dtDescripcion, "CADUCA"))
        If ContraseñaCaducidad.Tag = 0 Then
            ContraseñaCaducidad.Checked = False
        Else
            ContraseñaCaducidad.Checked = True
        End If
        Fecha1.DataBindings.Add(New Binding("Text", dtDescripcion, "FECHACADUCIDAD"))

        If txtNivelCuenta.Tag = 1 Then
            rbAdministrador.Checked = True
        ElseIf txtNivelCuenta.Tag = 2 Then
            rbSupervisor.Checked = True
        ElseIf txtNivelCuenta.Tag = 3 Then
            rbOperador.Checked = True
        End If

        CheckBox1.DataBindings.Add(New Binding("Tag", dtDescripcion, "HABILITADO"))
        If CheckBox1.Tag = 0 Then
            CheckBox1.Checked = False
        Else
            CheckBox1.Checked = True
        End If
        Try
            If EmpCodigo() <> 0 Then
                CargarSucursal(EmpCodigo())
                If String.IsNullOrEmpty(cbSucursal.SelectedValue) Then
                    chbAccTotSuc.Checked = True

                Else
                    chbAccTotSuc.Checked = False
                End If
            End If
        Catch ex As Exception
        End Try

        LimpiarDatabinds()

        ' Contraseña
        txtPassUsuario.PasswordChar = "*"

    End Sub

    ''' <summary>
    ''' Fills the branch combo. The member paths "Table.NOMBRE" and "Table.CODIGO" point into a
    ''' table named Table inside the returned source. With more than one branch, the user's branch
    ''' is selected through UsuarioSucursal using the code in txtDesUsuario.Tag. Otherwise focus
    ''' goes to the combo, whose only item, if there is one, is already selected by binding.
    ''' </summary>
    Sub CargarSucursal(ByVal empresa As Long)
        cbSucursal.DataBindings.Clear()
        cbSucursal.DataSource = sentFuncion.Sucursal(empresa)
        cbSucursal.DisplayMember = "Table.NOMBRE"
        cbSucursal.ValueMember = "Table.CODIGO"
        If cbSucursal.Items.Count > 1 Then
            cbSucursal.SelectedValue = sentFuncion.UsuarioSucursal(empresa, txtDesUsuario.Tag)
            txtDesUsuario.Focus()
        Else
            cbSucursal.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Characters missing from StringCadena are swallowed by setting Handled. Enter (13) moves on
    ''' only if StringCadena contains it, because the filter runs first. Enter chains from
    ''' description to password to confirmation to the expiry checkbox.
    ''' </summary>
    Private Sub txtDesUsuario_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtDesUsuario.KeyPress
        Dim sentKeyAscii As Short
        sentKeyAscii = Asc(e.KeyChar)
        If InStr(StringCadena, Chr(sentKeyAscii)) = 0 Then
            sentKeyAscii = 0
        Else
            Select Case sentKeyAscii
                Case 13
                    txtPassUsuario.Focus()
            End Select
        End If
        If sentKeyAscii = 0 Then e.Handled = True
    End Sub

    ''' <summary>
    ''' Same filter. Enter moves to the confirmation field.
    ''' </summary>
    Private Sub txtPassUsuario_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPassUsuario.KeyPress
        Dim sentKeyAscii As Short
        sentKeyAscii = Asc(e.KeyChar)
        If InStr(StringCadena, Chr(sentKeyAscii)) = 0 Then
            sentKeyAscii = 0
        Else
            Select Case sentKeyAscii
                Case 13
                    txtNivelCuenta.Focus()
            End Select
        End If
        If sentKeyAscii = 0 Then e.Handled = True
    End Sub
    ''' <summary>
    ''' Same filter. Enter moves to the expiry checkbox.
    ''' </summary>
    Private Sub txtNivelCuenta_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtNivelCuenta.KeyPress
        Dim sentKeyAscii As Short
        sentKeyAscii = Asc(e.KeyChar)
        If InStr(StringCadena, Chr(sentKeyAscii)) = 0 Then
            sentKeyAscii = 0
        Else
            Select Case sentKeyAscii
                Case 13
                    ContraseñaCaducidad.Focus()
            End Select
        End If
        If sentKeyAscii = 0 Then e.Handled = True
    End Sub
    ''' <summary>
    ''' Up and Down arrows move through the fields. Up from the description wraps to the
    ''' confirmation field.
    ''' </summary>
    Private Sub txtDesUsuario_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtDesUsuario.KeyDown
        Select Case e.KeyCode
            Case Keys.Up : txtNivelCuenta.Focus() : e.Handled = True
            Case Keys.Down : txtPassUsuario.Focus() : e.Handled = True
        End Select
    End Sub

    Private Sub txtPassUsuario_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtPassUsuario.KeyDown
        Select Case e.KeyCode
            Case Keys.Up : txtDesUsuario.Focus() : e.Handled = True
            Case Keys.Down : txtNivelCuenta.Focus() : e.Handled = True
        End Select
    End Sub
    ''' <summary>
    ''' Down from the confirmation field goes to the branch combo.
    ''' </summary>
    Private Sub txtNivelCuenta_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtNivelCuenta.KeyDown
        Select Case e.KeyCode
            Case Keys.Up : txtPassUsuario.Focus() : e.Handled = True
            Case Keys.Down : cbSucursal.Focus() : e.Handled = True
        End Select
    End Sub

    ''' <summary>
    ''' Checks that the account name is unique. In insert mode (caption "&amp;Grabar" and Nuevo
    ''' disabled), an empty result is announced as a new user, and any result other than "0" clears
    ''' the name as a duplicate. In modify mode the current code is excluded from the lookup, so
    ''' keeping the same name passes. In browse mode nothing is checked.
    ''' </summary>
    Private Sub txtDesUsuario_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDesUsuario.Validated
        Dim Valor As String
        If cmdGrabar.Text = "&Grabar" And Not cmdNuevo.Enabled Then
            Valor = funcion.Descripcion_Tabla("DESUSUARIO", "USUARIO", "DESUSUARIO", txtDesUsuario.Text.Trim, EmpCodigo)
            If Valor = "" Then
                Mensaje("Nuevo Usuario") : Exit Sub
            End If
            If Valor <> "0" Then
                Mensaje("Usuario ya existe")
                txtDesUsuario.Text = "" : txtDesUsuario.Focus() : Exit Sub
            End If
        ElseIf cmdGrabar.Text = "&Grabar Mod." Then
            Valor = funcion.Descripcion_Tabla("DESUSUARIO", "USUARIO", "CODUSUARIO <> " & txtDesUsuario.Tag & " AND DESUSUARIO", txtDesUsuario.Text.Trim, EmpCodigo)
            If Valor <> "0" AndAlso Valor <> "" Then
                Mensaje("Usuario ya existe")
                txtDesUsuario.Text = "" : txtDesUsuario.Focus() : Exit Sub
            End If
            txtPassUsuario.Focus()
        End If
    End Sub
    ''' <summary>
    ''' Shows the account report in a maximized viewer without the group tree. Show is not modal, so
    ''' this form stays usable.
    ''' </summary>
    Private Sub infUsuario()
        Ver = New VerInformes
        reporte = New Reportes.infUsuario
        reporte.SetDataSource(informe.infUsuarios)
        Ver.MyCrystalReportViewer1.DisplayGroupTree = False
        Ver.MyCrystalReportViewer1.ReportSource = reporte
        Ver.WindowState = FormWindowState.Maximized
        Ver.Show()
    End Sub
    ''' <summary>
    ''' Toggles the password between masked and clear text. When revealed, the timer ticks every 500
    ''' ms, and Timer1_Tick hides it again after 5 ticks, about 2.5 seconds. Pressing the button
    ''' again hides it at once and stops the timer.
    ''' </summary>
    Private Sub cmdContrasena_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdContrasena.Click
        If txtPassUsuario.PasswordChar = "*" Then
            txtPassUsuario.PasswordChar = ""
            Timer1.Enabled = True
            Timer1.Interval = 500
            contador = 0
        Else
            txtPassUsuario.PasswordChar = "*"
            Timer1.Enabled = False
        End If

    End Sub
    ''' <summary>
    ''' The fifth tick masks the password again and resets the counter for the next reveal.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        contador += 1
        If contador = 5 Then
            Timer1.Enabled = False
            txtPassUsuario.PasswordChar = "*"
            contador = 0
        End If
    End Sub

    ''' <summary>
    ''' Win32 GetKeyState reports a virtual key's toggle state in the low bit and its pressed state
    ''' in the high bit.
    ''' </summary>
    Public Declare Function GetKeyState Lib "user32.dll" (ByVal nVirtKey As Integer) As Integer

    ''' <summary>
    ''' Any nonzero state, whether the key is toggled or held down, gives True.
    ''' </summary>
    Function EstaEncendidaBloqMayus() As Boolean
        Const VK_CAPITAL = &H14
        EstaEncendidaBloqMayus = CBool(GetKeyState(VK_CAPITAL))
    End Function
    Function EstaEncendidoBloqueNumerico() As Boolean
        Const VK_NUMLOCK = &H90
        EstaEncendidoBloqueNumerico = CBool(GetKeyState(VK_NUMLOCK))
    End Function
    Function EstaEncendidoBloqueDesplazamiento() As Boolean
        Const VK_SCROLL = &H91
        EstaEncendidoBloqueDesplazamiento = CBool(GetKeyState(VK_SCROLL))
    End Function

    ''' <summary>
    ''' Warns about Caps Lock only in edit mode, when the password is being typed.
    ''' </summary>
    Private Sub txtPassUsuario_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPassUsuario.GotFocus
        If cmdGrabar.Enabled Then
            If EstaEncendidaBloqMayus() Then
                Mensaje("BloqMayus activado!")
            End If
        End If
    End Sub


    ''' <summary>
    ''' Access to all branches disables the combo and clears its selection. Grabar then sends "null"
    ''' instead of a branch code.
    ''' </summary>
    Private Sub chbAccTotSuc_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chbAccTotSuc.CheckedChanged
        If chbAccTotSuc.Checked = True Then
            cbSucursal.Enabled = False
            cbSucursal.SelectedIndex = -1
        Else
            cbSucursal.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Arrow navigation: Up goes to the branch combo and Down goes to the expiry date.
    ''' </summary>
    Private Sub diasCaducidad_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles diasCaducidad.KeyDown
        Select Case e.KeyCode
            Case Keys.Up : cbSucursal.Focus() : e.Handled = True
            Case Keys.Down : Fecha1.Focus() : e.Handled = True
        End Select
    End Sub

    ''' <summary>
    ''' Same character filter as the text fields. Enter moves to the expiry date.
    ''' </summary>
    Private Sub diasCaducidad_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles diasCaducidad.KeyPress
        Dim sentKeyAscii As Short
        sentKeyAscii = Asc(e.KeyChar)
        If InStr(StringCadena, Chr(sentKeyAscii)) = 0 Then
            sentKeyAscii = 0
        Else
            Select Case sentKeyAscii
                Case 13
                    Fecha1.Focus()
            End Select
        End If
        If sentKeyAscii = 0 Then e.Handled = True
    End Sub
    ''' <summary>
    ''' Turns a day count into an expiry date counted from now. Example: "30" gives the short date
    ''' 30 days from today. Val reads leading digits, and non-numeric text gives 0, which means
    ''' today.
    ''' </summary>
    Private Sub diasCaducidad_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles diasCaducidad.Validated
        If diasCaducidad.Text.Length > 0 And diasCaducidad.Text <> "0" Then
            Fecha1.Text = Now.AddDays(Val(diasCaducidad.Text)).ToShortDateString
        End If
    End Sub
    Private Sub Fecha1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Fecha1.KeyDown
        Select Case e.KeyCode
            Case Keys.Up : diasCaducidad.Focus() : e.Handled = True
            Case Keys.Down : cmdGrabar.Focus() : e.Handled = True
        End Select
    End Sub

    ''' <summary>
    ''' Same filter. Enter jumps to the save button.
    ''' </summary>
    Private Sub Fecha1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Fecha1.KeyPress
        Dim sentKeyAscii As Short
        sentKeyAscii = Asc(e.KeyChar)
        If InStr(StringCadena, Chr(sentKeyAscii)) = 0 Then
            sentKeyAscii = 0
        Else
            Select Case sentKeyAscii
                Case 13
                    cmdGrabar.Focus()
            End Select
        End If
        If sentKeyAscii = 0 Then e.Handled = True
    End Sub

    Private Sub Fecha1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Fecha1.TextChanged

    End Sub

    ''' <summary>
    ''' Keeps the Tag equal to 1 when checked and 0 when unchecked. Grabar sends this Tag as the
    ''' enabled flag, and setting Checked in AsignarDataBinds passes through here too.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged

        With CheckBox1
            If .Checked Then
                .Tag = 1
            Else
                .Tag = 0
            End If
        End With

    End Sub
End Class
