''' <summary>
''' Archivos > Empresa: the companies (EMPRESA), kept the way Sucursal keeps SUCURSAL. The code is
''' given by the data part when the company is created.
''' </summary>
Public Class Empresa
	''' <summary>
	''' The data part for EMPRESA. Inserts, updates, deletes and reads all go through it.
	''' </summary>
	Dim SentEmpresa As New SentEmpresa.Empresa
	''' <summary>
	''' True means dtCodigo must be fetched again at the next navigation. It starts True, save,
	''' cancel and delete set it again, and VerificarDatos clears it.
	''' </summary>
	Dim CargarDatos As Boolean = True
	''' <summary>
	''' The list of company codes that the navigation buttons walk through by BindingContext
	''' position.
	''' </summary>
	Dim dtCodigo As DataTable
	''' <summary>
	''' Holds the single row of the company being shown, refilled by Mostrar.
	''' </summary>
	Dim dtDescripcion As DataTable
	''' <summary>
	''' Assigned only in ColorChanged, and written back to the settings file by _Closing.
	''' </summary>
	Dim Color1, Color2 As String

	Private Sub ColorChanged(ByVal sender As Object, ByVal e As EventArgs) _
	Handles TopLeftColor.ColorChanged, BottomRightColor.ColorChanged
		' Repaints so the gradient uses the new colours at once.
		Refresh()
		Color1 = Me.TopLeftColor.Color.Name.ToString
		Color2 = Me.BottomRightColor.Color.Name.ToString
	End Sub

	Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
		Dim lgb As Drawing.Brush = Nothing
		Try
			' LinearGradientBrush throws on a zero-sized client area, as when minimized. The empty
			' Catch then leaves the background unpainted for that pass.
			lgb = New System.Drawing.Drawing2D.LinearGradientBrush(Me.ClientRectangle, Me.TopLeftColor.Color, Me.BottomRightColor.Color, System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal)
			e.Graphics.FillRectangle(lgb, Me.ClientRectangle)
		Catch
		Finally
			If Not (lgb Is Nothing) Then lgb.Dispose()
		End Try
	End Sub

	Private Sub _Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
		' Repaints the whole form so the gradient spans the new size.
		Refresh()
	End Sub

	''' <summary>
	''' For a form whose Name is Empresa, reads the keys "Empresa", "EmpresaColor1" and
	''' "EmpresaColor2" from ElriVo.xml. A missing file or element throws out of Load.
	''' </summary>
	Private Sub Configuraciones()
		Dim pConfig As New System.IO.FileInfo(System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location) & "\ElriVo.xml")
		Dim doc As New Xml.XmlDocument
		doc.Load(pConfig.FullName)
		For Each NodoHijo As Xml.XmlNode In doc("configuration")("Usuario")
			If NodoHijo.Name = "add" Then
				If NodoHijo.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
					' Any value other than "1" gives a normal window.
					If NodoHijo.Attributes.GetNamedItem("value").Value = "1" Then
						Me.WindowState = FormWindowState.Maximized
					Else
						Me.WindowState = FormWindowState.Normal
					End If
				End If
				If NodoHijo.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color1" Then
					TopLeftColor.Color = System.Drawing.Color.FromName(NodoHijo.Attributes.GetNamedItem("value").Value.ToString)
				End If
				If NodoHijo.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color2" Then
					BottomRightColor.Color = System.Drawing.Color.FromName(NodoHijo.Attributes.GetNamedItem("value").Value.ToString)
				End If
			End If
		Next
	End Sub

	''' <summary>
	''' Only keys already in the file are updated, and none are added. A minimized window is stored
	''' as "0".
	''' </summary>
	Private Sub _Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
		Dim pConfig As New System.IO.FileInfo(System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location) & "\ElriVo.xml")
		Dim doc As New Xml.XmlDocument
		doc.Load(pConfig.FullName)
		For Each NodoHijo As Xml.XmlNode In doc("configuration")("Usuario")
			If NodoHijo.Name = "add" Then
				If NodoHijo.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
					If Me.WindowState = FormWindowState.Maximized Then
						NodoHijo.Attributes.GetNamedItem("value").Value = "1"
					Else
						NodoHijo.Attributes.GetNamedItem("value").Value = "0"
					End If
				End If
				If NodoHijo.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color1" Then
					NodoHijo.Attributes.GetNamedItem("value").Value = Color1
				End If
				If NodoHijo.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color2" Then
					NodoHijo.Attributes.GetNamedItem("value").Value = Color2
				End If
			End If
		Next
		doc.Save(pConfig.FullName)
	End Sub

	Private Sub Salir(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
		' 27 is the Escape character. This handler is attached in Texto with AddHandler, not with
		' Handles.
		If Asc(e.KeyChar) = 27 Then
			Me.Close()
		End If
	End Sub

	Private Sub HabilitarBotones()
		' Browse mode: everything except Grabar and Cancelar is enabled.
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
	End Sub

	Private Sub DeshabilitarBotones()
		' Edit mode: only Grabar and Cancelar stay enabled, so no navigation can move away from
		' the record being typed.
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
	End Sub

	Private Sub VerificarDatos()
		If CargarDatos = True Then
			' The old rows are cleared and the table is then replaced by the one from
			' DsRecorrerCodigo. AsignarDataBinds then shows the company at the current position.
			dtCodigo.Rows.Clear()
			dtCodigo = SentEmpresa.DsRecorrerCodigo()
			Call AsignarDataBinds()
			CargarDatos = False
		End If
	End Sub

	Private Sub Limpiar()
		' A Tag of 0 means no company is loaded.
		txtCodEmpresa.Tag = 0
		txtCodEmpresa.Text = ""
		txtNomFantasia.Text = ""
		txtRuc.Text = ""
		txtDireccion.Text = ""
		txtTelefono.Text = ""
	End Sub

	Private Sub Texto()
		' The tables are created here, and _Load calls Texto before Limpiar and VerificarDatos.
		' VerificarDatos calls Rows.Clear on dtCodigo, which would fail if the table did not exist
		' yet.
		dtCodigo = New DataTable("CODIGO")
		dtDescripcion = New DataTable("DESCRIPCION")
		lblCodEmpresa.Text = "Código"
		lblNomFantasia.Text = "Nombre de Fantasía"
		lblRuc.Text = "R.U.C."
		lblDireccion.Text = "Dirección"
		lblTelefono.Text = "Teléfono"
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
		AddHandler KeyPress, AddressOf Salir
	End Sub

	Private Sub _Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Call Texto()
		Call Limpiar()
		AsignarEventos(Me)
		Call Configuraciones()
		Call HabilitarBotones()
		' CargarDatos starts True, so this first call loads the list and shows a company.
		Call VerificarDatos()
	End Sub

	Private Sub cmdNuevo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNuevo.Click
		DeshabilitarBotones()
		Limpiar()
		txtNomFantasia.Focus()
	End Sub

	Private Sub cmdModificar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdModificar.Click
		' With no company loaded, as when the Tag is 0, there is nothing to modify.
		If Val(txtCodEmpresa.Tag) = 0 Then Exit Sub
		DeshabilitarBotones()
		' The caption of cmdGrabar works as the mode flag: "&Grabar" inserts and "&Grabar Mod."
		' updates. Grabar and cmdCancelar_Click both read it.
		cmdGrabar.Text = "&Grabar Mod."
		txtNomFantasia.Focus()
	End Sub

	Private Sub cmdGrabar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGrabar.Click
		Call Grabar()
	End Sub

	Private Sub cmdCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancelar.Click
		Call HabilitarBotones()
		cmdNuevo.Focus()
		CargarDatos = True
		If cmdGrabar.Text = "&Grabar Mod." Then
			cmdGrabar.Text = "&Grabar"
			' Cancelling a modification reloads the company from the database, dropping the typed
			' changes.
			Call Mostrar(CLng(Val(txtCodEmpresa.Tag)))
		Else
			Call Limpiar()
			Call VerificarDatos()
		End If
	End Sub

	Private Sub cmdEliminar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEliminar.Click
		Call Eliminar()
	End Sub

	Private Sub cmdPrimero_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrimero.Click
		VerificarDatos()
		' The binding manager keeps Position within 0 to Count-1, so Anterior on the first row and
		' Siguiente on the last stay where they are.
		BindingContext(dtCodigo).Position = 0
		Call AsignarDataBinds()
	End Sub

	Private Sub cmdAnterior_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAnterior.Click
		VerificarDatos()
		BindingContext(dtCodigo).Position -= 1
		Call AsignarDataBinds()
	End Sub

	Private Sub cmdSiguiente_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSiguiente.Click
		VerificarDatos()
		BindingContext(dtCodigo).Position += 1
		Call AsignarDataBinds()
	End Sub

	Private Sub cmdUltimo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUltimo.Click
		VerificarDatos()
		BindingContext(dtCodigo).Position = BindingContext(dtCodigo).Count - 1
		Call AsignarDataBinds()
	End Sub

	Private Sub cmdBuscar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBuscar.Click
		' The chosen key comes back in MdBuscador.Campo_clave_tablas, and 0 is taken as no choice.
		MdBuscador.Buscar_Tabla("EMPRESA", "NOMFANTASIA", "CODEMPRESA", "CODEMPRESA", "Buscar Empresa", "CODEMPRESA > 0", "", "", "RUCCONTRIBUYENTE", "R.U.C.", "", "", "", "", "", "", "")
		If CDbl(MdBuscador.Campo_clave_tablas) <> 0 Then
			' The Tag is set first because Modificar and Eliminar read the code from it.
			txtCodEmpresa.Tag = MdBuscador.Campo_clave_tablas
			Call Mostrar(CLng(MdBuscador.Campo_clave_tablas))
		End If
	End Sub

	Private Sub Grabar()
		' The name is the only required field.
		If txtNomFantasia.Text.Trim = "" Then
			Mensaje("Ingrese una Descripción")
			txtNomFantasia.Focus()
			Exit Sub
		End If
		If cmdGrabar.Text = "&Grabar" Then
			If SentEmpresa.Insertar(txtNomFantasia.Text, txtRuc.Text, txtDireccion.Text, txtTelefono.Text, UsuCodigo, EmpCodigo) = True Then
				Mensaje("Registro guardado correctamente")
			Else
				Mensaje("El registro no se ha guardado")
				' On failure the form stays in edit mode with the typed data, so saving can be
				' retried.
				Exit Sub
			End If
		Else
			If SentEmpresa.Modificar(CLng(Val(txtCodEmpresa.Tag)), txtNomFantasia.Text, txtRuc.Text, txtDireccion.Text, txtTelefono.Text, UsuCodigo, EmpCodigo) = True Then
				Mensaje("Registro Modificado")
			Else
				Mensaje("Registro No se Modifico")
				Exit Sub
			End If
		End If
		Call HabilitarBotones()
		cmdNuevo.Focus()
		CargarDatos = True
		' After a modification the fields keep what was typed and the Tag keeps the code. After an
		' insert the list is reloaded and the last row of it is shown.
		If cmdGrabar.Text = "&Grabar Mod." Then
			cmdGrabar.Text = "&Grabar"
		Else
			Call Limpiar()
			Call VerificarDatos()
			BindingContext(dtCodigo).Position = BindingContext(dtCodigo).Count - 1
			Call AsignarDataBinds()
		End If
	End Sub

	Private Sub Eliminar()
		If Val(txtCodEmpresa.Tag) <> 0 Then
			' The company of the session can't be deleted while it is in use.
			If CLng(Val(txtCodEmpresa.Tag)) = EmpCodigo Then
				Mensaje("No puede eliminar la Empresa en uso")
				Exit Sub
			End If
			Dim frm As New frmMensaje()
			frm.lblMensaje.Text = "¿Está seguro de eliminar este registro?"
			frm.ShowDialog()
			' Only a Yes answer in frmMensaje deletes the company.
			If frm.DialogResult = System.Windows.Forms.DialogResult.Yes Then
				If SentEmpresa.Eliminar(CLng(Val(txtCodEmpresa.Tag)), txtNomFantasia.Text, UsuCodigo, EmpCodigo) = True Then
					Call Limpiar()
					' Forces the list to reload without the deleted company, and VerificarDatos
					' then shows the row at the current position.
					CargarDatos = True
					Call VerificarDatos()
					Mensaje("Registro Eliminado")
				Else
					Mensaje("Registro no fue Eliminado")
				End If
			End If
			frm.Dispose()
		End If
		cmdNuevo.Focus()
	End Sub

	Private Sub AsignarDataBinds()
		txtCodEmpresa.DataBindings.Clear()
		' Adding the binding copies CODEMPRESA of the current row into the Tag. Clearing it at
		' once keeps that value but ties the control to nothing, so later writes to the Tag by
		' Limpiar or the search do not reach dtCodigo.
		txtCodEmpresa.DataBindings.Add(New Binding("Tag", dtCodigo, "CODEMPRESA"))
		txtCodEmpresa.DataBindings.Clear()
		Call Mostrar(CLng(Val(txtCodEmpresa.Tag)))
	End Sub

	''' <summary>Shows the company; the controls keep a copy, saving goes only through SentEmpresa.</summary>
	Private Sub Mostrar(ByVal codigo As Long)
		dtDescripcion.Rows.Clear()
		' The cleared table is replaced by the one that DsRecorrerDescripcion returns for the
		' code.
		dtDescripcion = SentEmpresa.DsRecorrerDescripcion(codigo)
		' An unknown code, such as 0 on an empty list, clears the form and sets the Tag back to 0.
		If dtDescripcion.Rows.Count = 0 Then
			Call Limpiar()
			Exit Sub
		End If
		Dim fila As DataRow = dtDescripcion.Rows(0)
		txtCodEmpresa.Text = fila("CODEMPRESA").ToString
		txtNomFantasia.Text = fila("NOMFANTASIA").ToString
		txtRuc.Text = fila("RUCCONTRIBUYENTE").ToString
		txtDireccion.Text = fila("DIRECCION").ToString
		txtTelefono.Text = fila("TELEFONO").ToString
	End Sub

	Private Sub Campos_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtNomFantasia.KeyPress, txtRuc.KeyPress, txtDireccion.KeyPress, txtTelefono.KeyPress
		Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
		' A character not found in StringCadena is dropped. Enter (13) must be in StringCadena
		' too, or the branch below is never reached.
		If InStr(StringCadena, Chr(KeyAscii)) = 0 Then
			e.Handled = True
		ElseIf KeyAscii = 13 Then
			' Enter moves from name to RUC, to address, to phone and then to Grabar.
			If sender Is txtNomFantasia Then
				txtRuc.Focus()
			ElseIf sender Is txtRuc Then
				txtDireccion.Focus()
			ElseIf sender Is txtDireccion Then
				txtTelefono.Focus()
			Else
				cmdGrabar.Focus()
			End If
		End If
	End Sub

End Class
