Imports System.Xml
Imports System.IO
Imports System.Reflection
Imports System.ComponentModel
Public Class Usuarios
    ''' <summary>
    ''' Data-access object for user records; this form calls its DsRecorrerCodigo,
    ''' DsRecorrerDescripcion, Insertar, Modificar and Eliminar.
    ''' </summary>
    Dim sentUsuarios As New sentUsuarios.sentUsuarios
    ''' <summary>
    ''' When True, the next VerificarDatos call re-queries the list of user codes. Save, cancel and
    ''' delete set it back to True so that the following navigation sees the current database
    ''' contents.
    ''' </summary>
    Dim CargarDatos As Boolean = True
    ''' <summary>
    ''' dtCodigo holds the list of user codes that the navigation buttons move through via
    ''' BindingContext. dtDescripcion holds the detail row for one code. Both are created in Texto,
    ''' and VerificarDatos and AsignarDataBinds clear their rows, so Texto must run first.
    ''' </summary>
    Dim dtCodigo, dtDescripcion As DataTable
    Dim tipo As Integer
    ''' <summary>
    ''' Counts Timer1 ticks while the password is shown in clear text.
    ''' </summary>
    Dim contador As Integer
    ''' <summary>
    ''' Color1 and Color2 hold the color names that _Closing writes back to the XML file. They are
    ''' assigned only in ColorChanged.
    ''' </summary>
    Private Color1 As String
    Private Color2 As String
    ''' <summary>
    ''' Win32 key-state query used by the lock-key helper functions near the end of the class.
    ''' </summary>
    Public Declare Function GetKeyState Lib "user32.dll" (ByVal nVirtKey As Integer) As Integer

    ''' <summary>
    ''' Refresh repaints the form through OnPaintBackground with the new gradient. The color names
    ''' are kept so that _Closing can persist them.
    ''' </summary>
    Private Sub ColorChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TopLeftColor.ColorChanged, BottomRightColor.ColorChanged
        ' Redraw with new colors
        Me.Refresh()
        Color1 = Me.TopLeftColor.Color.Name.ToString
        Color2 = Me.BottomRightColor.Color.Name.ToString
    End Sub

    ''' <summary>
    ''' Paints the whole client area with a diagonal gradient from TopLeftColor to BottomRightColor.
    ''' The Using block disposes the brush, and any exception from FillRectangle is swallowed so
    ''' that a failed paint does not interrupt the form.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        Using Brush As Brush = New System.Drawing.Drawing2D.LinearGradientBrush(Me.ClientRectangle, Me.TopLeftColor.Color, Me.BottomRightColor.Color, System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal)
            Try
                e.Graphics.FillRectangle(Brush, Me.ClientRectangle)
            Catch
            End Try
        End Using
    End Sub
    ''' <summary>
    ''' The gradient is sized to ClientRectangle, so every resize forces a full repaint.
    ''' </summary>
    Private Sub _Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Reads ElriVo.xml from the folder of the executing assembly and applies the add entries under
    ''' configuration/Usuario whose key matches this form. For a form whose Name is "Usuarios", key
    ''' "Usuarios" with value "1" maximizes the window (any other value gives Normal), and keys
    ''' "UsuariosColor1" and "UsuariosColor2" set the gradient colors through Color.FromName.
    ''' </summary>
    Private Sub Configuraciones()
        Dim objAssembly As Assembly = Assembly.GetExecutingAssembly
        Dim strPathDLL As String = objAssembly.Location
        Dim strRuta As String = strPathDLL
        strRuta = Path.GetDirectoryName(strPathDLL)
        Dim fichero As New FileInfo(strRuta + "\ElriVo.xml")
        Dim archivoXML As New XmlDocument()
        archivoXML.Load(fichero.FullName)
        Dim nodoConfig As XmlNode
        ' The XmlDocument indexers return the first child element with each name, so the file must
        ' contain a configuration element with a Usuario child.
        For Each nodoConfig In archivoXML("configuration")("Usuario")
            If nodoConfig.Name = "add" Then
                If nodoConfig.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
                    If nodoConfig.Attributes.GetNamedItem("value").Value = "1" Then
                        Me.WindowState = FormWindowState.Maximized
                    Else
                        Me.WindowState = FormWindowState.Normal
                    End If
                End If
                If nodoConfig.Attributes.GetNamedItem("key").Value = Me.Name.ToString + "Color1" Then
                    Me.TopLeftColor.Color = System.Drawing.Color.FromName(nodoConfig.Attributes.GetNamedItem("value").Value.ToString)
                End If
                If nodoConfig.Attributes.GetNamedItem("key").Value = Me.Name.ToString + "Color2" Then
                    Me.BottomRightColor.Color = System.Drawing.Color.FromName(nodoConfig.Attributes.GetNamedItem("value").Value.ToString)
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Mirrors Configuraciones: it reloads the same file, overwrites the values of the three keys
    ''' for this form, and saves. Keys missing from the file are not added, so only entries already
    ''' present are persisted.
    ''' </summary>
    Private Sub _Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Dim objAssembly As Assembly = Assembly.GetExecutingAssembly
        Dim strPathDLL As String = objAssembly.Location
        Dim strRuta As String = strPathDLL
        strRuta = Path.GetDirectoryName(strPathDLL)
        Dim fichero As New FileInfo(strRuta + "\ElriVo.xml")
        Dim archivoXML As New XmlDocument()
        archivoXML.Load(fichero.FullName)
        Dim nodoConfig As XmlNode
        For Each nodoConfig In archivoXML("configuration")("Usuario")
            If nodoConfig.Name = "add" Then
                If nodoConfig.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
                    If Me.WindowState = FormWindowState.Maximized Then
                        nodoConfig.Attributes.GetNamedItem("value").Value = "1"
                    Else
                        nodoConfig.Attributes.GetNamedItem("value").Value = "0"
                    End If
                End If
                If nodoConfig.Attributes.GetNamedItem("key").Value = Me.Name.ToString + "Color1" Then
                    nodoConfig.Attributes.GetNamedItem("value").Value = Color1
                End If
                If nodoConfig.Attributes.GetNamedItem("key").Value = Me.Name.ToString + "Color2" Then
                    nodoConfig.Attributes.GetNamedItem("value").Value = Color2
                End If
            End If
        Next
        ' Rewrites the whole file, including the entries that belong to other forms.
        archivoXML.Save(fichero.FullName)
    End Sub
    ''' <summary>
    ''' Attached to the form's KeyPress event in Texto. Pressing Escape closes the form, and the
    ''' close runs _Closing, which saves the settings.
    ''' </summary>
    Private Sub Salir(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim tecla As Short
        tecla = Asc(e.KeyChar)
        If tecla = Keys.Escape Then
            Me.Close()
        End If
    End Sub
    ''' <summary>
    ''' Browse state: navigation, new, modify, delete, search, report and password reveal are
    ''' enabled, and save and cancel are disabled.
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
    ''' Edit state, the inverse of HabilitarBotones. Other handlers detect edit mode from these
    ''' flags: TextBox1_Validated checks cmdNuevo.Enabled and TextBox2_GotFocus checks
    ''' cmdGrabar.Enabled.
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
    ''' Reloads the code list only when CargarDatos is set, then shows the current row. Replacing
    ''' dtCodigo with a new table gives BindingContext a fresh manager, so after a reload the
    ''' position starts at the first record. The password field is re-masked on every call.
    ''' </summary>
    Private Sub VerificarDatos()
        If CargarDatos Then
            dtCodigo.Rows.Clear()
            dtCodigo = sentUsuarios.DsRecorrerCodigo(EmpCodigo)
            AsignarDataBinds()
            CargarDatos = False
        End If
        TextBox2.PasswordChar = "*"
    End Sub
    ''' <summary>
    ''' A Tag of 0 on TextBox1 means "no record selected", which Eliminar relies on. RadioButton3 is
    ''' the default level.
    ''' </summary>
    Private Sub Limpiar()
        TextBox1.Tag = 0
        TextBox1.Text = ""
        TextBox2.Text = ""
        TextBox3.Text = ""
        TextBox3.Tag = 0
        TextBox4.Tag = 0
        TextBox4.Text = ""
        Label5.Text = ""
        RadioButton3.Checked = True
    End Sub

    ''' <summary>
    ''' Creates the two tables that VerificarDatos and AsignarDataBinds clear. _Load calls this
    ''' before VerificarDatos, which touches dtCodigo.Rows.
    ''' </summary>
    Private Sub Texto()
        dtCodigo = New DataTable("CODIGO")
        dtDescripcion = New DataTable("DESCRIPCION")

        Label1.Text = "Descripción"
        Label2.Text = "Contraseña"
        Label3.Text = "Confirmar Contraseña"
        GroupBox1.Text = "Nivel"
        Label4.Text = "Cargo del Usuario"
        RadioButton1.Text = "Administrador"
        RadioButton2.Text = "Supervisor"
        RadioButton3.Text = "Operador"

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

        Tool1.SetToolTip(cmdNuevo, "Crea un registro nuevo")
        Tool1.SetToolTip(cmdModificar, "Modifica un registro")
        Tool1.SetToolTip(cmdGrabar, "Graba los datos introducidos")
        Tool1.SetToolTip(cmdCancelar, "Cancela la acción actual")
        Tool1.SetToolTip(cmdEliminar, "Elimina un registro")
        Tool1.SetToolTip(cmdPrimero, "Se ubica en el primer registro")
        Tool1.SetToolTip(cmdAnterior, "Se ubica en el registro anterior al actual")
        Tool1.SetToolTip(cmdSiguiente, "Se ubica en el siguiente registro al actual")
        Tool1.SetToolTip(cmdUltimo, "Se ubica en el último registro")
        Tool1.SetToolTip(cmdBuscar, "Busca registros")

        AddHandler Me.KeyPress, AddressOf Salir
    End Sub

    ''' <summary>
    ''' The order matters: Texto creates the tables that VerificarDatos needs, and HabilitarBotones
    ''' starts the form in browse mode before the first record is loaded.
    ''' </summary>
    Private Sub _Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Limpiar()
        AsignarEventos(Me)
        Texto()
        Configuraciones()
        HabilitarBotones()
        VerificarDatos()
    End Sub
    Private Sub cmdNuevo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdNuevo.Click
        Nuevo()
    End Sub
    Private Sub cmdModificar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdModificar.Click
        Modificar()
    End Sub
    Private Sub cmdGrabar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdGrabar.Click
        Grabar()
    End Sub
    Private Sub cmdCancelar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancelar.Click
        Cancelar()
    End Sub

    Private Sub cmdEliminar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdEliminar.Click
        Eliminar()
    End Sub

    Private Sub cmdPrimero_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPrimero.Click
        Primero()
    End Sub

    Private Sub cmdAnterior_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAnterior.Click
        Anterior()
    End Sub

    Private Sub cmdSiguiente_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSiguiente.Click
        Siguiente()
    End Sub

    Private Sub cmdUltimo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdUltimo.Click
        Ultimo()
    End Sub

    Private Sub cmdBuscar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBuscar.Click
        Buscar()
    End Sub
    Private Sub cmdReporte_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdReporte.Click
        infUsuario()
    End Sub
    ''' <summary>
    ''' The save caption stays "&amp;Grabar", which Grabar reads as "insert a new record".
    ''' </summary>
    Private Sub Nuevo()
        DeshabilitarBotones()
        Limpiar()
        TextBox1.Focus()
    End Sub
    Private Sub Modificar()
        DeshabilitarBotones()
        ' The caption doubles as the mode flag: Grabar, Cancelar and TextBox1_Validated compare
        ' against "&Grabar Mod." to choose the update path.
        cmdGrabar.Text = "&Grabar Mod."
        TextBox1.Focus()
    End Sub
    ''' <summary>
    ''' Checks the fields in order: description, password, confirmation, password match, cargo. Each
    ''' failure focuses the field and exits with the form still in edit mode. The caption then
    ''' chooses insert or update, and on success the form returns to browse mode.
    ''' </summary>
    Private Sub Grabar()
        If TextBox1.Text.Trim = "" Then
            Mensaje("Ingrese una Descripción")
            TextBox1.Focus()
            Exit Sub
        End If
        If TextBox2.Text.Trim = "" Then
            Mensaje("Ingrese una Cotraseña")
            TextBox2.Focus()
            Exit Sub
        End If
        If TextBox3.Text.Trim = "" Then
            Mensaje("Confirme la Cotraseña")
            TextBox3.Focus()
            Exit Sub
        End If
        ' Maps the selected radio button to level 1, 2 or 3 in TextBox3.Tag. The level is sent as
        ' the numeric argument, and AsignarDataBinds maps it back to a radio button.
        If RadioButton1.Checked = True Then
            TextBox3.Tag = 1
        ElseIf RadioButton2.Checked = True Then
            TextBox3.Tag = 2
        ElseIf RadioButton3.Checked = True Then
            TextBox3.Tag = 3
        End If
        ' Only trailing spaces are ignored, so "abc " and "abc" match, but the untrimmed TextBox2
        ' text is what gets saved.
        If RTrim(TextBox2.Text) <> RTrim(TextBox3.Text) Then
            Mensaje("Vuelva a confirmar la contraseña")
            TextBox3.Text = ""
            TextBox3.Focus()
            Exit Sub
        End If

        If TextBox4.Text.Trim = "" Then
            Mensaje("Ingrese un Cargo de Usuario")
            TextBox4.Focus()
            Exit Sub
        End If
        If cmdGrabar.Text = "&Grabar" Then
            ' TextBox4.Tag holds the cargo code set by the '*' search or by data binding.
            ' UsuCodigo and EmpCodigo are shared values used by the whole program.
            If sentUsuarios.Insertar(TextBox1.Text, TextBox2.Text, Val(TextBox3.Tag), UsuCodigo, EmpCodigo, Val(TextBox4.Tag)) Then
                Mensaje("Registro guardado correctamente")
            Else
                Mensaje("El registro no se ha guardado")
                TextBox3.Text = ""
                Exit Sub
            End If
        Else
            ' TextBox1.Tag is the code of the record being edited, loaded by navigation or by
            ' Buscar.
            If sentUsuarios.Modificar(Val(TextBox1.Tag), TextBox1.Text, TextBox2.Text, Val(TextBox3.Tag), UsuCodigo, EmpCodigo, Val(TextBox4.Tag)) Then
                Mensaje("Registro Modificado")
                TextBox3.Text = ""
            Else
                Mensaje("Registro No se Modifico")
                Exit Sub
            End If
        End If
        HabilitarBotones()
        cmdNuevo.Focus()
        CargarDatos = True
        ' After an update the edited record stays on screen and only the caption is reset. After
        ' an insert the list is reloaded and positioned on its last row.
        If cmdGrabar.Text = "&Grabar Mod." Then
            cmdGrabar.Text = "&Grabar"
        Else
            Limpiar()
            VerificarDatos()
            ' With 5 codes, Count is 5, so Position becomes 4, the last row.
            Me.BindingContext(dtCodigo).Position = Me.BindingContext(dtCodigo).Count - 1
            AsignarDataBinds()
        End If
    End Sub
    ''' <summary>
    ''' In modify mode the record is re-read from the database by TextBox1.Tag, which discards the
    ''' edits. In new mode the form is cleared and the list reloaded, which shows the first record.
    ''' </summary>
    Private Sub Cancelar()
        HabilitarBotones()
        cmdNuevo.Focus()
        CargarDatos = True
        If cmdGrabar.Text = "&Grabar Mod." Then
            cmdGrabar.Text = "&Grabar"
            AsignarDataBindsBuscar(CLng(Val(TextBox1.Tag)))
        Else
            Limpiar()
            VerificarDatos()
        End If
    End Sub
    ''' <summary>
    ''' Runs only when a record is selected (Tag not 0). The confirmation dialog is modal, and it is
    ''' disposed whatever the answer.
    ''' </summary>
    Private Sub Eliminar()
        If Val(TextBox1.Tag) <> 0 Then
            Dim msgResult As frmMensaje = New frmMensaje
            msgResult.lblMensaje.Text = "¿Está seguro de eliminar este registro?"
            msgResult.ShowDialog()
            If msgResult.DialogResult = DialogResult.Yes Then
                If sentUsuarios.Eliminar(Val(TextBox1.Tag), EmpCodigo) Then
                    Limpiar()
                    CargarDatos = True
                    VerificarDatos()
                    Mensaje("Registro Eliminado")
                Else
                    Mensaje("Registro no fue Eliminado")
                End If
            End If
            msgResult.Dispose()
        End If
        cmdNuevo.Focus()
    End Sub
    ''' <summary>
    ''' Every navigation step first makes sure the list is loaded, then moves the binding position,
    ''' then copies that row's fields into the controls.
    ''' </summary>
    Private Sub Primero()
        VerificarDatos()
        Me.BindingContext(dtCodigo).Position = 0
        AsignarDataBinds()
    End Sub
    Private Sub Anterior()
        VerificarDatos()
        ' The binding manager keeps Position within range, so on the first row Anterior stays at
        ' 0, and on the last row Siguiente stays at the last row.
        Me.BindingContext(dtCodigo).Position -= 1
        AsignarDataBinds()
    End Sub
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
    Private Sub Buscar()
        ' The search dialog returns the chosen code in the shared Campo_clave_tablas. A value of 0
        ' means nothing was chosen.
        Buscar_Tabla("USUARIO", "DESUSUARIO", "CODUSUARIO", "CODUSUARIO", "Buscar Usuario", "", "", "", "", "", "", "", "", "", "", "", "")
        If Campo_clave_tablas <> 0 Then
            TextBox1.Tag = Campo_clave_tablas
            ' Loads the detail directly by code without moving dtCodigo's position, so the next
            ' navigation step continues from the earlier position.
            AsignarDataBindsBuscar(Campo_clave_tablas)
        End If
    End Sub
    Private Sub LimpiarDatabinds()
        Me.DataBindings.Clear()
        TextBox1.DataBindings.Clear()
        TextBox2.DataBindings.Clear()
        TextBox3.DataBindings.Clear()
        TextBox4.DataBindings.Clear()
        Label5.DataBindings.Clear()
    End Sub
    ''' <summary>
    ''' Binds TextBox1.Tag to the current row of dtCodigo to read its code, then queries the detail
    ''' for that code. Each binding copies the current value into its control when it is added. The
    ''' level is mapped to a radio button, and the bindings are removed so that later typing does
    ''' not flow back into the tables.
    ''' </summary>
    Private Sub AsignarDataBinds()
        LimpiarDatabinds()
        TextBox1.DataBindings.Add(New Binding("Tag", dtCodigo, "CODUSUARIO"))
        dtDescripcion.Rows.Clear()
        dtDescripcion = sentUsuarios.DsRecorrerDescripcion(Val(TextBox1.Tag))
        TextBox1.DataBindings.Add(New Binding("Text", dtDescripcion, "DESUSUARIO"))
        TextBox2.DataBindings.Add(New Binding("Text", dtDescripcion, "PASSUSUARIO"))
        TextBox3.DataBindings.Add(New Binding("Tag", dtDescripcion, "NIVELCUENTA"))
        TextBox4.DataBindings.Add(New Binding("Tag", dtDescripcion, "CODCARGO"))
        TextBox4.DataBindings.Add(New Binding("Text", dtDescripcion, "NUMCARGO"))
        Label5.DataBindings.Add(New Binding("Text", dtDescripcion, "DESCARGO"))
        ' Tag is an Object compared to a number. If it matches none of 1, 2 or 3, for example when
        ' the detail table is empty, the radio selection is left unchanged.
        If TextBox3.Tag = 1 Then
            RadioButton1.Checked = True
        ElseIf TextBox3.Tag = 2 Then
            RadioButton2.Checked = True
        ElseIf TextBox3.Tag = 3 Then
            RadioButton3.Checked = True
        End If
        LimpiarDatabinds()
    End Sub
    ''' <summary>
    ''' Same field copy as AsignarDataBinds, but for an explicit code and without reading dtCodigo.
    ''' It does not set TextBox1.Tag: Buscar sets it first, and Cancelar already holds it.
    ''' </summary>
    Private Sub AsignarDataBindsBuscar(ByVal parametro As Long)
        LimpiarDatabinds()
        dtDescripcion.Clear()
        dtDescripcion = sentUsuarios.DsRecorrerDescripcion(parametro)
        TextBox1.DataBindings.Add(New Binding("Text", dtDescripcion, "DESUSUARIO"))
        TextBox2.DataBindings.Add(New Binding("Text", dtDescripcion, "PASSUSUARIO"))
        TextBox3.DataBindings.Add(New Binding("Tag", dtDescripcion, "NIVELCUENTA"))
        TextBox4.DataBindings.Add(New Binding("Tag", dtDescripcion, "CODCARGO"))
        TextBox4.DataBindings.Add(New Binding("Text", dtDescripcion, "NUMCARGO"))
        Label5.DataBindings.Add(New Binding("Text", dtDescripcion, "DESCARGO"))
        If TextBox3.Tag = 1 Then
            RadioButton1.Checked = True
        ElseIf TextBox3.Tag = 2 Then
            RadioButton2.Checked = True
        ElseIf TextBox3.Tag = 3 Then
            RadioButton3.Checked = True
        End If
        LimpiarDatabinds()
        TextBox2.PasswordChar = "*"
    End Sub
    ''' <summary>
    ''' Characters not found in the shared StringCadena are suppressed by setting Handled. Enter
    ''' (character code 13) moves to the password only if StringCadena contains it.
    ''' </summary>
    Private Sub TextBox1_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress
        Dim tecla As Short
        tecla = Asc(e.KeyChar)
        If InStr(StringCadena, Chr(tecla)) = 0 Then
            tecla = 0
        Else
            If tecla = 13 Then
                TextBox2.Focus()
            End If
        End If
        If tecla = 0 Then e.Handled = True
    End Sub
    Private Sub TextBox2_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox2.KeyPress
        Dim tecla As Short
        tecla = Asc(e.KeyChar)
        If InStr(StringCadena, Chr(tecla)) = 0 Then
            tecla = 0
        Else
            If tecla = 13 Then
                TextBox3.Focus()
            End If
        End If
        If tecla = 0 Then e.Handled = True
    End Sub
    Private Sub TextBox3_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox3.KeyPress
        Dim tecla As Short
        tecla = Asc(e.KeyChar)
        If InStr(StringCadena, Chr(tecla)) = 0 Then
            tecla = 0
        Else
            If tecla = 13 Then
                TextBox4.Focus()
            End If
        End If
        If tecla = 0 Then e.Handled = True
    End Sub
    ''' <summary>
    ''' The Up and Down arrows move focus around the four fields as a ring, so Up from the first
    ''' field goes to the last.
    ''' </summary>
    Private Sub TextBox1_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                TextBox4.Focus()
                e.Handled = True
            Case Keys.Down
                TextBox2.Focus()
                e.Handled = True
        End Select
    End Sub
    Private Sub TextBox2_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox2.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                TextBox1.Focus()
                e.Handled = True
            Case Keys.Down
                TextBox3.Focus()
                e.Handled = True
        End Select
    End Sub
    Private Sub TextBox3_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox3.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                TextBox2.Focus()
                e.Handled = True
            Case Keys.Down
                TextBox4.Focus()
                e.Handled = True
        End Select
    End Sub
    ''' <summary>
    ''' Checks that the description is unique when the user leaves the field. In new mode (caption
    ''' "&amp;Grabar" and Nuevo disabled), an empty result means the name is free and "0" passes
    ''' silently; anything else clears the field. In browse mode no lookup is made.
    ''' </summary>
    Private Sub TextBox1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.Validated
        Dim Dato As String
        If cmdGrabar.Text = "&Grabar" And cmdNuevo.Enabled = False Then
            Dato = funcion.Descripcion_Tabla("DESUSUARIO", "USUARIO", "DESUSUARIO", TextBox1.Text.Trim, EmpCodigo)
            If Dato = "" Then
                Mensaje("Nuevo Usuario")
            ElseIf Dato <> "0" Then
                Mensaje("Usuario ya existe")
                TextBox1.Text = ""
                TextBox1.Focus()
            End If
        ElseIf cmdGrabar.Text = "&Grabar Mod." Then
            ' The column argument carries an extra condition: with TextBox1.Tag = 5 it becomes
            ' "CODUSUARIO <> 5 AND DESUSUARIO", so the record being edited does not count as a
            ' duplicate of itself.
            Dato = funcion.Descripcion_Tabla("DESUSUARIO", "USUARIO", "CODUSUARIO <> " & TextBox1.Tag & " AND DESUSUARIO", TextBox1.Text.Trim, EmpCodigo)
            If Dato <> "0" AndAlso Dato <> "" Then
                Mensaje("Usuario ya existe")
                TextBox1.Text = ""
                TextBox1.Focus()
            Else
                TextBox2.Focus()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Builds a Crystal Reports viewer over the report object with informe.infUsuarios as its data,
    ''' hides the group tree, and shows it maximized and modeless. Ver and reporte are shared
    ''' variables, so each call replaces them.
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
    ''' Reveals the password and starts a 500 ms timer that re-masks it after five ticks (about 2.5
    ''' seconds). Clicking again while revealed masks it at once and stops the timer.
    ''' </summary>
    Private Sub cmdContrasena_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdContrasena.Click
        If CStr(TextBox2.PasswordChar) = "*" Then
            ' Setting PasswordChar to Nothing assigns the zero character, which shows the text
            ' unmasked.
            TextBox2.PasswordChar = Nothing
            Timer1.Enabled = True
            Timer1.Interval = 500
            contador = 0
        Else
            TextBox2.PasswordChar = "*"
            Timer1.Enabled = False
        End If
    End Sub
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        contador += 1
        ' 5 ticks × 500 ms = 2500 ms of visibility. The counter is reset so the next reveal starts
        ' from zero.
        If contador = 5 Then
            Timer1.Enabled = False
            TextBox2.PasswordChar = "*"
            contador = 0
        End If
    End Sub

    ''' <summary>
    ''' GetKeyState sets the low bit when the key is toggled on and the high bit while it is held
    ''' down. Any nonzero result counts as "on", so a key that is merely held down also reports
    ''' true.
    ''' </summary>
    Function EstaEncendidaBloqMayus() As Boolean
        Return GetKeyState(Keys.CapsLock) <> 0
    End Function

    Function EstaEncendidoBloqueNumerico() As Boolean
        Return GetKeyState(Keys.NumLock) <> 0
    End Function

    Function EstaEncendidoBloqueDesplazamiento() As Boolean
        Return GetKeyState(Keys.Scroll) <> 0
    End Function

    Private Sub TextBox4_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox4.TextChanged
    End Sub
    ''' <summary>
    ''' Warns about Caps Lock when the password field gets focus in edit mode (save enabled).
    ''' </summary>
    Private Sub TextBox2_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox2.GotFocus
        If cmdGrabar.Enabled Then
            If EstaEncendidaBloqMayus() Then
                Mensaje("BloqMayus activado!")
            End If
        End If
    End Sub
    ''' <summary>
    ''' The cargo field accepts only StringCadena characters. An asterisk (character code 42) opens
    ''' the cargo search; a selection fills the code into Tag, the number into Text and the
    ''' description into Label5. Handled stops the asterisk from being typed.
    ''' </summary>
    Private Sub TextBox4_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox4.KeyPress
        Dim tecla As Short
        tecla = Asc(e.KeyChar)
        If InStr(StringCadena, Chr(tecla)) = 0 Then
            tecla = 0
        End If
        If tecla = 13 Then
            cmdGrabar.Focus()
        End If
        If tecla = 42 Then
            Buscar_Tabla("CARGO", "DESCARGO", "CODCARGO", "NUMCARGO", "Cargos", "", "", "", "", "", "", "", "", "", "", "", "")
            If Campo_clave_tablas <> 0 Then
                TextBox4.Tag = Campo_clave_tablas
                TextBox4.Text = Campo_numero_tablas
                Label5.Text = Campo_descripcion_tablas
            End If
            e.Handled = True
        End If
        If tecla = 0 Then
            e.Handled = True
        End If
    End Sub
    Private Sub TextBox3_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox3.TextChanged
    End Sub
    ''' <summary>
    ''' Checks the typed cargo number against the CARGO table through the shared helper, which
    ''' receives the save button, field and label. The text it returns is passed to Mensaje.
    ''' </summary>
    Private Sub TextBox4_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox4.Validated
        Mensaje(funcion.validacion_codigo_tabla_dependiente(cmdGrabar, TextBox4, Label5, "CODCARGO", "CARGO", "DESCARGO", "NUMCARGO", EmpCodigo))
    End Sub

    ''' <summary>
    ''' Closes the arrow-key ring: Down from the last field returns to the first.
    ''' </summary>
    Private Sub TextBox4_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox4.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                TextBox3.Focus()
                e.Handled = True
            Case Keys.Down
                TextBox1.Focus()
                e.Handled = True
        End Select
    End Sub
End Class
