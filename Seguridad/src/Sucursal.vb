' Maintains branch records ("Sucursal") for the company in EmpCodigo: create, modify, delete,
' browse first, previous, next and last, search, and print a report. Browsing runs over dtCodigo,
' a list of keys from SentSucursal.DsRecorrerCodigo. Each move fetches the one current row through
' DsRecorrerDescripcion and copies its fields into the controls by binding them and then clearing
' the bindings. The CargarDatos flag marks that key list as stale, so VerificarDatos reloads it
' before the next use. Window state and gradient colours are read from ElriVo.xml on load and
' written back on close.
Imports Funcion

Public Class Sucursal
	''' <summary>
	''' Data-access object behind every query, insert, update and delete on this form.
	''' </summary>
	Dim SentSucursal As New SentSucursal.Sucursal
	''' <summary>
	''' True means dtCodigo is stale. VerificarDatos reloads it only while this is set; Grabar,
	''' Cancelar and Eliminar set it again after changing data.
	''' </summary>
	Dim CargarDatos As Boolean = True
	''' <summary>
	''' Key list whose BindingContext position is the current record; dtDescripcion holds only that
	''' record's detail row, and dtZona feeds the zone combo.
	''' </summary>
	Dim dtCodigo As DataTable
	Dim dtDescripcion As DataTable
	Dim dtZona As DataTable
	''' <summary>
	''' Report order passed to informe.infSucursal: 1 for numeric order, 0 otherwise; set by
	''' right-clicking cmdReporte.
	''' </summary>
	Dim tipo As Integer
	''' <summary>
	''' Colour names captured when a gradient colour changes; _Closing writes them back under the
	''' Color1 and Color2 keys.
	''' </summary>
	Dim Color1, Color2 As String


	''' <summary>
	''' Repaints so the background gradient picks up the new colour, and keeps the colour names for
	''' _Closing to persist.
	''' </summary>
	Private Sub ColorChanged(ByVal sender As Object, ByVal e As EventArgs) _
	Handles TopLeftColor.ColorChanged, BottomRightColor.ColorChanged
		Refresh()
		Color1 = Me.TopLeftColor.Color.Name.ToString
		Color2 = Me.BottomRightColor.Color.Name.ToString
	End Sub

	''' <summary>
	''' Fills the client area with a diagonal gradient from TopLeftColor to BottomRightColor.
	''' LinearGradientBrush throws for a zero-width or zero-height rectangle, as when the form is
	''' minimized, so the empty Catch skips painting in that case. Finally disposes the brush only
	''' if it was created.
	''' </summary>
	Protected Overrides Sub OnPaintBackground(ByVal e As _
	System.Windows.Forms.PaintEventArgs)
		Dim lgb As Drawing.Brush
		Try
			lgb = New _
			System.Drawing.Drawing2D.LinearGradientBrush(Me.ClientRectangle, _
			Me.TopLeftColor.Color, Me.BottomRightColor.Color, _
			System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal)
			e.Graphics.FillRectangle(lgb, Me.ClientRectangle)
		Catch
		Finally
			If Not (lgb Is Nothing) Then lgb.Dispose()
		End Try
	End Sub
	''' <summary>
	''' The gradient is sized to ClientRectangle, so every resize needs a full repaint.
	''' </summary>
	Private Sub _Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
		Refresh()
	End Sub
	''' <summary>
	''' Reads ElriVo.xml from the folder of the executing assembly and scans the "add" elements
	''' under configuration/Usuario. For a form named "Sucursal", key "Sucursal" with value "1"
	''' maximizes it (any other value restores it to normal), and keys "SucursalColor1" and
	''' "SucursalColor2" set the gradient colours by name. A missing file or element throws out of
	''' _Load.
	''' </summary>
	Private Sub Configuraciones()
		Dim pAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly
		Dim pRutaesp As String = pAssembly.Location
		Dim pRutaDir As String = pRutaesp
		pRutaDir = System.IO.Path.GetDirectoryName(pRutaesp)
		Dim pConfig As New System.IO.FileInfo(pRutaDir & "\ElriVo.xml")
		Dim doc As New Xml.XmlDocument
		doc.Load(pConfig.FullName)
		Dim NodoHijo As Xml.XmlNode
		' Each element is tested against all three keys independently, so the keys may appear in
		' any order.
		For Each NodoHijo In doc("configuration")("Usuario")
			If NodoHijo.Name = "add" Then
				If NodoHijo.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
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
	''' Mirrors Configuraciones in reverse: it only overwrites the values of existing "add"
	''' elements, writing "1" or "0" for the window state and the captured colour names, then saves
	''' the whole file. A form with no matching keys saves nothing new.
	''' </summary>
	Private Sub _Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
		Dim pAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly
		Dim pRutaesp As String = pAssembly.Location
		Dim pRutaDir As String = pRutaesp
		pRutaDir = System.IO.Path.GetDirectoryName(pRutaesp)
		Dim pConfig As New System.IO.FileInfo(pRutaDir & "\ElriVo.xml")
		Dim doc As New Xml.XmlDocument
		doc.Load(pConfig.FullName)
		Dim NodoHijo As Xml.XmlNode
		For Each NodoHijo In doc("configuration")("Usuario")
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

	''' <summary>
	''' Attached to the form's KeyPress in Texto; Escape (27) closes the form.
	''' </summary>
	Private Sub Salir(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
		Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
		Select Case KeyAscii
			Case 27
				Me.Close()
		End Select
	End Sub
	''' <summary>
	''' Browse mode: navigation, search, report and record actions are on, while Grabar and Cancelar
	''' are off until an edit starts.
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
	End Sub
	''' <summary>
	''' Edit mode, the exact inverse of HabilitarBotones: only Grabar and Cancelar stay usable, so
	''' navigation cannot move away from unsaved input.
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
	End Sub
	''' <summary>
	''' Reloads the key list only when CargarDatos is set. A new DataTable gets a new
	''' CurrencyManager at position 0, so after a reload the first record is shown, which is why
	''' Grabar repositions afterwards.
	''' </summary>
	Private Sub VerificarDatos()
		If CargarDatos = True Then
			dtCodigo.Rows.Clear()
			dtCodigo = SentSucursal.DsRecorrerCodigo(EmpCodigo)
			Call AsignarDataBinds()
			CargarDatos = False
		End If
	End Sub
	''' <summary>
	''' Zero Tags mean "no record": Eliminar skips a zero key, and inserts pass
	''' Val(txtCodSucursal.Tag) as 0 for "no parent". The zone list is reloaded on every clear.
	''' Selecting index 0 throws when the list is empty, and that error is ignored, leaving no
	''' selection.
	''' </summary>
	Private Sub Limpiar()
		txtNumSucursal.Tag = 0
		txtNumSucursal.Text = ""
		txtDesSucursal.Text = ""
		txtDireccion.Text = ""
		txtTelefono.Text = ""
		txtCodSucursal.Text = ""
		txtCodSucursal.Tag = 0
		Label7.Text = ""
		Try
			CargarZona()
			fcbCodZona.SelectedIndex = 0
		Catch ex As Exception

		End Try
	End Sub
	''' <summary>
	''' Must run first in _Load: it creates the three DataTables that Limpiar, CargarZona and
	''' VerificarDatos call Rows.Clear on.
	''' </summary>
	Private Sub Texto()
		dtCodigo = New DataTable("CODIGO")
		dtDescripcion = New DataTable("DESCRIPCION")
		dtZona = New DataTable("ZONA")
		lblNumSucursal.Text = "Código"
		lblDescSuc.Text = "Descripción"
		lblCodZona.Text = "Zona"
		lblDireccion.Text = "Direccion"
		lblTelefono.Text = "Telefono"
		lblCodSucursal.Text = "Pertenece a Sucursal"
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
		AddHandler KeyPress, AddressOf Salir
	End Sub
	''' <summary>
	''' Order matters: Texto creates the tables, Limpiar loads zones, saved settings are applied,
	''' browse mode is set, then the key list loads and the first record is displayed.
	''' </summary>
	Private Sub _Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Call Texto()
		Call Limpiar()
		AsignarEventos(CType(Me, Form))
		Call Configuraciones()
		Call HabilitarBotones()
		Call VerificarDatos()
	End Sub
	Private Sub cmdNuevo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNuevo.Click
		Call Nuevo()
	End Sub
	Private Sub cmdModificar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdModificar.Click
		Call Modificar()
	End Sub
	Private Sub cmdGrabar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGrabar.Click
		Call Grabar()
	End Sub
	Private Sub cmdCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancelar.Click
		Call Cancelar()
	End Sub
	Private Sub cmdEliminar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEliminar.Click
		Call Eliminar()
	End Sub
	Private Sub cmdPrimero_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrimero.Click
		Call Primero()
	End Sub
	Private Sub cmdAnterior_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAnterior.Click
		Call Anterior()
	End Sub
	Private Sub cmdSiguiente_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSiguiente.Click
		Call Siguiente()
	End Sub
	Private Sub cmdUltimo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUltimo.Click
		Call Ultimo()
	End Sub
	Private Sub cmdBuscar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBuscar.Click
		Call Buscar()
	End Sub
	Private Sub cmdReporte_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdReporte.Click
		Call infSucursal()
	End Sub

	''' <summary>
	''' Leaves the Grabar caption as "&amp;Grabar", which makes Grabar take the insert path.
	''' </summary>
	Private Sub Nuevo()
		DeshabilitarBotones()
		Limpiar()
		txtNumSucursal.Focus()
	End Sub
	''' <summary>
	''' The code field is locked, and the "&amp;Grabar Mod." caption is the flag that Grabar and
	''' Cancelar test to choose the update path.
	''' </summary>
	Private Sub Modificar()
		txtNumSucursal.ReadOnly = True
		DeshabilitarBotones()
		cmdGrabar.Text = "&Grabar Mod."
		txtDesSucursal.Focus()
	End Sub
	''' <summary>
	''' Requires a code and a description. A parent branch, if given, may not be the branch itself.
	''' This is checked two ways: by comparing the typed numbers, and by asking Validar_Tabla for
	''' the chosen parent's CODSUCURSALPERTENECE. For example, when editing key 5 and choosing
	''' parent key 8, a result of 5 equals this record's Tag and is rejected.
	''' </summary>
	Private Sub Grabar()
		If txtNumSucursal.Text.Trim = "" Then
			Mensaje("Ingrese un código")
			txtNumSucursal.Focus()
		ElseIf txtDesSucursal.Text.Trim = "" Then
			Mensaje("Ingrese una Descripción")
			txtDesSucursal.Focus()
		Else
			If txtCodSucursal.Text <> "" Then
				If txtCodSucursal.Text = txtNumSucursal.Text Then
					Mensaje("No puede pertenecer a la misma Sucursal")
					txtCodSucursal.ResetText()
					Label7.Text = ""
					txtCodSucursal.Focus()
					Exit Sub
				End If
				Dim i As Integer = funcion.Validar_Tabla("CODSUCURSALPERTENECE", "SUCURSAL", "CODSUCURSAL", txtCodSucursal.Tag,
														 EmpCodigo)
				If i > 0 Then
					If Val(txtNumSucursal.Tag) = i Then
						Mensaje("No puede pertenecer a la misma Sucursal")
						txtCodSucursal.ResetText()
						Label7.Text = ""
						txtCodSucursal.Focus()
						Exit Sub
					End If
				End If
			End If
			' The button caption decides insert versus update; the record key for an update comes
			' from txtNumSucursal.Tag.
			If cmdGrabar.Text = "&Grabar" Then
				If SentSucursal.Insertar(txtNumSucursal.Text, txtDesSucursal.Text, fcbCodZona.SelectedValue, txtDireccion.Text, txtTelefono.Text, UsuCodigo,
										 EmpCodigo, Val(txtCodSucursal.Tag)) = True Then
					Mensaje("Registro guardado correctamente")
				Else
					Mensaje("El registro no se ha guardado")
					Exit Sub
				End If
			Else
				If SentSucursal.Modificar(CLng(Val(txtNumSucursal.Tag)), txtNumSucursal.Text, txtDesSucursal.Text, fcbCodZona.SelectedValue, txtDireccion.Text,
										  txtTelefono.Text, UsuCodigo, EmpCodigo, Val(txtCodSucursal.Tag)) = True Then
					Mensaje("Registro Modificado")
				Else
					Mensaje("Registro No se Modifico")
					Exit Sub
				End If
			End If
			' After any successful save, the form returns to browse mode and marks the key list
			' stale.
			txtNumSucursal.ReadOnly = False
			Call HabilitarBotones()
			cmdNuevo.Focus()
			CargarDatos = True
			' After an update the edited values stay on screen. After an insert the list is
			' reloaded, which shows position 0, then it moves to the last key and displays that
			' record.
			If cmdGrabar.Text = "&Grabar Mod." Then
				cmdGrabar.Text = "&Grabar"
			Else
				Call Limpiar()
				Call VerificarDatos()
				BindingContext(dtCodigo).Position = BindingContext(dtCodigo).Count - 1
				Call AsignarDataBinds()
			End If
		End If
	End Sub
	''' <summary>
	''' Cancelling a modification re-reads the record by its key to discard the edits; cancelling a
	''' new record clears the fields and reloads, showing the first record.
	''' </summary>
	Private Sub Cancelar()
		txtNumSucursal.ReadOnly = False
		Call HabilitarBotones()
		cmdNuevo.Focus()
		CargarDatos = True
		If cmdGrabar.Text = "&Grabar Mod." Then
			cmdGrabar.Text = "&Grabar"
			AsignarDataBindsBuscar(CLng(Val(txtNumSucursal.Tag)))
		Else
			Call Limpiar()
			Call VerificarDatos()
		End If
	End Sub
	''' <summary>
	''' Acts only when a record is loaded (nonzero Tag) and the user answers Yes. On success the key
	''' list reloads and the first record is shown; the dialog is disposed either way.
	''' </summary>
	Private Sub Eliminar()
		If Val(txtNumSucursal.Tag) <> 0 Then
			Dim frm As New frmMensaje()
			frm.lblMensaje.Text = "¿Está seguro de eliminar este registro?"
			frm.ShowDialog()
			If frm.DialogResult = System.Windows.Forms.DialogResult.Yes Then
				If (SentSucursal.Eliminar(CLng(Val(txtNumSucursal.Tag)), txtNumSucursal.Text, txtDesSucursal.Text, UsuCodigo, EmpCodigo) = True) Then
					Call Limpiar()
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
	''' <summary>
	''' The CurrencyManager clamps Position to 0..Count-1, so Anterior on the first row and
	''' Siguiente on the last row leave the position unchanged.
	''' </summary>
	Private Sub Primero()
		VerificarDatos()
		BindingContext(dtCodigo).Position = 0
		Call AsignarDataBinds()
	End Sub
	Private Sub Anterior()
		VerificarDatos()
		BindingContext(dtCodigo).Position -= 1
		Call AsignarDataBinds()
	End Sub
	Private Sub Siguiente()
		VerificarDatos()
		BindingContext(dtCodigo).Position += 1
		Call AsignarDataBinds()
	End Sub
	Private Sub Ultimo()
		VerificarDatos()
		BindingContext(dtCodigo).Position = BindingContext(dtCodigo).Count - 1
		Call AsignarDataBinds()
	End Sub
	''' <summary>
	''' Searches branches joined to their zone, showing the zone description as an extra column. A
	''' nonzero Campo_clave_tablas means a selection was made. Only the displayed record changes:
	''' dtCodigo's position is not moved, so the next navigation continues from the earlier
	''' position.
	''' </summary>
	Private Sub Buscar()
		MdBuscador.Buscar_Tabla("SUCURSAL S LEFT OUTER JOIN ZONA Z ON S.CODZONA = Z.CODZONA", "S.DESSUCURSAL", "S.CODSUCURSAL", "S.NUMSUCURSAL", "Buscar Sucursal",
							 "S.CODEMPRESA = ", "", "", "ISNULL(RTRIM(Z.DESZONA),' ')", "Zona", "", "", "", "", "", "", "")

		If CDbl(MdBuscador.Campo_clave_tablas) <> 0 Then
			txtNumSucursal.Tag = MdBuscador.Campo_clave_tablas
			AsignarDataBindsBuscar(CLng(MdBuscador.Campo_clave_tablas))
		End If
	End Sub

	''' <summary>
	''' Removing every binding turns the values just shown into plain control contents, so later
	''' edits are never written back into dtCodigo or dtDescripcion.
	''' </summary>
	Private Sub LimpiarDatabinds()
		DataBindings.Clear()
		txtNumSucursal.DataBindings.Clear()
		txtDesSucursal.DataBindings.Clear()
		txtDireccion.DataBindings.Clear()
		txtTelefono.DataBindings.Clear()
		txtCodSucursal.DataBindings.Clear()
		Label7.DataBindings.Clear()
		fcbCodZona.DataBindings.Clear()
	End Sub

	Private Sub AsignarDataBinds()
		Call LimpiarDatabinds()
		txtNumSucursal.DataBindings.Add(New Binding("Tag", dtCodigo, "CODSUCURSAL"))
		dtDescripcion.Rows.Clear()
		dtDescripcion = SentSucursal.DsRecorrerDescripcion(Val(txtNumSucursal.Tag))
		txtNumSucursal.DataBindings.Add(New Binding("Text", dtDescripcion, "NUMSUCURSAL"))
		txtDesSucursal.DataBindings.Add(New Binding("Text", dtDescripcion, "DESSUCURSAL"))
		txtDireccion.DataBindings.Add(New Binding("Text", dtDescripcion, "DIRECCION"))
		txtTelefono.DataBindings.Add(New Binding("Text", dtDescripcion, "TELEFONO"))

		fcbCodZona.DataBindings.Add(New Binding("Tag", dtDescripcion, "CODZONA"))
		' A zone code that Val turns into 0 leaves the combo with no selection instead of a wrong
		' zone.
		If Val(fcbCodZona.Tag) <> 0 Then
			fcbCodZona.SelectedValue = Val(fcbCodZona.Tag)
		Else
			fcbCodZona.SelectedIndex = -1
		End If
		txtCodSucursal.DataBindings.Add(New Binding("Tag", dtDescripcion, "CODSUCURSALPERTENECE"))
		txtCodSucursal.DataBindings.Add(New Binding("Text", dtDescripcion, "NUMSUCURSALPERTENECE"))
		Label7.DataBindings.Add(New Binding("Text", dtDescripcion, "DESSUCURSALPERTENECE"))

		Call LimpiarDatabinds()
	End Sub

	''' <summary>
	''' Same copy as AsignarDataBinds, but for a key passed in. txtNumSucursal.Tag is not rebound
	''' here, so callers must set it themselves: Buscar does, and Cancelar passes the Tag already in
	''' place.
	''' </summary>
	Private Sub AsignarDataBindsBuscar(ByVal parametro As Long)
		Call LimpiarDatabinds()
		dtDescripcion.Clear()
		dtDescripcion = SentSucursal.DsRecorrerDescripcion(parametro)
		txtNumSucursal.DataBindings.Add(New Binding("Text", dtDescripcion, "NUMSUCURSAL"))
		txtDesSucursal.DataBindings.Add(New Binding("Text", dtDescripcion, "DESSUCURSAL"))
		txtDireccion.DataBindings.Add(New Binding("Text", dtDescripcion, "DIRECCION"))
		txtTelefono.DataBindings.Add(New Binding("Text", dtDescripcion, "TELEFONO"))

		fcbCodZona.DataBindings.Add(New Binding("Tag", dtDescripcion, "CODZONA"))
		If Val(fcbCodZona.Tag) <> 0 Then
			fcbCodZona.SelectedValue = Val(fcbCodZona.Tag)
		Else
			fcbCodZona.SelectedIndex = -1
		End If
		txtCodSucursal.DataBindings.Add(New Binding("Tag", dtDescripcion, "CODSUCURSALPERTENECE"))
		txtCodSucursal.DataBindings.Add(New Binding("Text", dtDescripcion, "NUMSUCURSALPERTENECE"))
		Label7.DataBindings.Add(New Binding("Text", dtDescripcion, "DESSUCURSALPERTENECE"))

		Call LimpiarDatabinds()
	End Sub

	''' <summary>
	''' Characters missing from StringCadena are swallowed by setting Handled. Enter moves focus to
	''' the next field, but only if character 13 is itself in StringCadena. The same pattern repeats
	''' for each field below.
	''' </summary>
	Private Sub txtNumSucursal_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtNumSucursal.KeyPress
		Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
		If InStr(StringCadena, Chr(KeyAscii)) = 0 Then
			KeyAscii = 0
		Else
			Select Case KeyAscii
				Case 13
					txtDesSucursal.Focus()
			End Select
		End If
		If KeyAscii = 0 Then
			e.Handled = True
		End If
	End Sub
	Private Sub txtDesSucursal_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtDesSucursal.KeyPress
		Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
		If InStr(StringCadena, Chr(KeyAscii)) = 0 Then
			KeyAscii = 0
		Else
			Select Case KeyAscii
				Case 13
					fcbCodZona.Focus()
			End Select
		End If
		If KeyAscii = 0 Then
			e.Handled = True
		End If
	End Sub
	Private Sub fcbCodZona_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles fcbCodZona.KeyPress
		Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
		If InStr(StringCadena, Chr(KeyAscii)) = 0 Then
			KeyAscii = 0
		Else
			Select Case KeyAscii
				Case 13
					txtDireccion.Focus()
			End Select
		End If
		If KeyAscii = 0 Then
			e.Handled = True
		End If
	End Sub
	Private Sub txtDireccion_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtDireccion.KeyPress
		Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
		If InStr(StringCadena, Chr(KeyAscii)) = 0 Then
			KeyAscii = 0
		Else
			Select Case KeyAscii
				Case 13
					txtTelefono.Focus()
			End Select
		End If
		If KeyAscii = 0 Then
			e.Handled = True
		End If
	End Sub
	Private Sub txtTelefono_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtTelefono.KeyPress
		Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
		If InStr(StringCadena, Chr(KeyAscii)) = 0 Then
			KeyAscii = 0
		Else
			Select Case KeyAscii
				Case 13
					txtCodSucursal.Focus()
			End Select
		End If
		If KeyAscii = 0 Then
			e.Handled = True
		End If
	End Sub
	''' <summary>
	''' Besides Enter, '*' (42) opens a search over the company's other branches, excluding the
	''' current code; single quotes are doubled for the SQL literal. A selection fills the parent's
	''' key, number and description, and the '*' itself is always suppressed.
	''' </summary>
	Private Sub txtCodSucursal_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtCodSucursal.KeyPress
		Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
		If InStr(StringCadena, Chr(KeyAscii)) = 0 Then
			KeyAscii = 0
		Else
			Select Case KeyAscii
				Case 13
					cmdGrabar.Focus()
				Case 42
					MdBuscador.Buscar_Tabla("SUCURSAL", "DESSUCURSAL", "CODSUCURSAL", "NUMSUCURSAL", "Buscar Sucursal", "NUMSUCURSAL <> '" & txtNumSucursal.Text.Replace("'", "''") & "' AND CODEMPRESA = ", "", "", "", "", "", "", "", "", "", "", "")
					If CDbl(MdBuscador.Campo_clave_tablas) <> 0 Then
						txtCodSucursal.Tag = MdBuscador.Campo_clave_tablas
						txtCodSucursal.Text = MdBuscador.Campo_numero_tablas
						Label7.Text = MdBuscador.Campo_descripcion_tablas
					End If
					KeyAscii = 0
			End Select
		End If
		If KeyAscii = 0 Then
			e.Handled = True
		End If
	End Sub
	''' <summary>
	''' Up and Down arrows move around a ring of fields: number, description, zone, address, phone,
	''' parent, and back to number.
	''' </summary>
	Private Sub txtNumSucursal_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtNumSucursal.KeyDown
		Select Case e.KeyCode
			Case Keys.Up
				txtCodSucursal.Focus()
				e.Handled = True
			Case Keys.Down
				txtDesSucursal.Focus()
				e.Handled = True
		End Select
	End Sub
	Private Sub txtDesSucursal_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtDesSucursal.KeyDown
		Select Case e.KeyCode
			Case Keys.Up
				txtNumSucursal.Focus()
				e.Handled = True
			Case Keys.Down
				fcbCodZona.Focus()
				e.Handled = True
		End Select
	End Sub
	Private Sub fcbCodZona_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles fcbCodZona.KeyDown
		Select Case e.KeyCode
			Case Keys.Up
				txtDesSucursal.Focus()
				e.Handled = True
			Case Keys.Down
				txtDireccion.Focus()
				e.Handled = True
		End Select
	End Sub
	Private Sub txtDireccion_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtDireccion.KeyDown
		Select Case e.KeyCode
			Case Keys.Up
				fcbCodZona.Focus()
				e.Handled = True
			Case Keys.Down
				txtTelefono.Focus()
				e.Handled = True
		End Select
	End Sub
	Private Sub txtTelefono_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtTelefono.KeyDown
		Select Case e.KeyCode
			Case Keys.Up
				txtDireccion.Focus()
				e.Handled = True
			Case Keys.Down
				txtCodSucursal.Focus()
				e.Handled = True
		End Select
	End Sub
	Private Sub txtCodSucursal_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtCodSucursal.KeyDown
		Select Case e.KeyCode
			Case Keys.Up
				txtTelefono.Focus()
				e.Handled = True
			Case Keys.Down
				txtNumSucursal.Focus()
				e.Handled = True
		End Select

	End Sub

	''' <summary>
	''' Shows whatever message crear_validated_codigo returns for the typed code, then repeats the
	''' parent-differs-from-self check in case the code changed after a parent was chosen.
	''' </summary>
	Private Sub txtNumSucursal_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNumSucursal.Validated
		Dim MensajeError As String = funcion.crear_validated_codigo(cmdGrabar, txtNumSucursal, txtDesSucursal, "CODSUCURSAL", "SUCURSAL", "NUMSUCURSAL", EmpCodigo)
		Mensaje(MensajeError)
		If txtCodSucursal.Text <> "" Then
			If txtCodSucursal.Text = txtNumSucursal.Text Then
				Mensaje("No puede pertenecer a la misma Sucursal")
				txtCodSucursal.ResetText()
				txtCodSucursal.Focus()
			End If
		End If
	End Sub
	''' <summary>
	''' Validates the typed parent number against SUCURSAL, filling Label7 through the shared
	''' helper. It then applies the same two self-parent checks as Grabar, clearing the parent
	''' fields on failure.
	''' </summary>
	Private Sub txtCodSucursal_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCodSucursal.Validated
		Dim Mensajeerror As String = funcion.validacion_codigo_tabla_dependiente(cmdGrabar, txtCodSucursal, Label7, "CODSUCURSAL", "SUCURSAL", "DESSUCURSAL", "NUMSUCURSAL", EmpCodigo)
		Mensaje(Mensajeerror)
		If txtCodSucursal.Text <> "" Then
			If txtCodSucursal.Text = txtNumSucursal.Text Then
				Mensaje("No puede pertenecer a la misma Sucursal")
				txtCodSucursal.ResetText()
				Label7.Text = ""
				txtCodSucursal.Focus()
				Exit Sub
			End If
			Dim i As Integer = funcion.Validar_Tabla("CODSUCURSALPERTENECE", "SUCURSAL", "CODSUCURSAL", txtCodSucursal.Tag,
													 EmpCodigo)
			If i > 0 Then
				If Val(txtNumSucursal.Tag) = i Then
					Mensaje("No puede pertenecer a la misma Sucursal")
					txtCodSucursal.ResetText()
					Label7.Text = ""
					txtCodSucursal.Focus()
				End If
			End If
		End If
	End Sub
	''' <summary>
	''' Builds the branch report from informe.infSucursal in the order held in tipo and shows it in
	''' a maximized, non-modal viewer.
	''' </summary>
	Private Sub infSucursal()
		Ver = New VerInformes
		reporte = New Reportes.infSucursal
		reporte.SetDataSource(informe.infSucursal(CByte(tipo)))
		Ver.MyCrystalReportViewer1.DisplayGroupTree = False
		Ver.MyCrystalReportViewer1.ReportSource = reporte
		Ver.WindowState = FormWindowState.Maximized
		Ver.Show()
	End Sub

	''' <summary>
	''' Right-clicking asks for the order: "2" selects tipo 1, and any other answer, including the
	''' empty string InputBox returns on cancel, selects 0.
	''' </summary>
	Private Sub cmdReporte_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmdReporte.MouseDown
		If e.Button = Windows.Forms.MouseButtons.Right Then
			If InputBox("Ingrese el orden del reporte" & vbNewLine & "1 Orden Alfabético" & vbNewLine & "2 Orden Numerico") = "2" Then
				tipo = 1
			Else
				tipo = 0
			End If
		End If
	End Sub

	''' <summary>
	''' Replaces the zone table on each call and rebinds the combo, with CODIGO as the value and
	''' DESCRIPCION as the displayed text.
	''' </summary>
	Private Sub CargarZona()
		If dtZona.Rows.Count > 0 Then
			dtZona.Rows.Clear()
		End If
		dtZona = SentSucursal.Zona(EmpCodigo)
		fcbCodZona.DataSource = dtZona
		fcbCodZona.ValueMember = "CODIGO"
		fcbCodZona.DisplayMember = "DESCRIPCION"
	End Sub
End Class
