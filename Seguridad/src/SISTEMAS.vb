' A Windows Forms screen for browsing and editing SISTEMAS records, with a gradient background
' whose colours and window state persist in an XML file beside the executable. On load it styles
' the direct child controls, clears the inputs, applies the saved settings and fills ds with the
' code list for Principal.EmpCodigo. Every navigation moves the binding position in ds, reads the
' code there, fetches that record into DsMover, copies its values into the controls through
' temporary bindings, then removes the bindings. Nuevo and Modificar switch the buttons to editing
' mode, and Grabar or Cancelar return them to browsing; the caption of cmdGrabar tells which of
' insert or update is pending. CargarDatos marks ds as stale, and closing writes the settings
' back.
Imports GarvoVex.Sistemas
Imports SentEmpresa.Empresa
Imports Funcion.Funcion
Imports Funcion.Sistema
Public Class SISTEMAS
    Dim objSistemas As New GarvoVex.Sistemas
    Dim sentFuncion As New Funcion.Funcion
    Private ann As New Funcion.Sistema
    ''' <summary>
    ''' True means ds must be refetched before the next navigation; it starts True so the first
    ''' VerificarDatos loads data, and saving, cancelling, deleting and searching set it again.
    ''' </summary>
    Private CargarDatos As Boolean = True
    ''' <summary>
    ''' The list the binding position walks over; only its CODSISTEMAS column is read here, to find
    ''' which record to fetch into DsMover.
    ''' </summary>
    Dim ds As New DataSet
    ''' <summary>
    ''' Holds the full details of the current record, replaced on every rebind.
    ''' </summary>
    Dim DsMover As New DataSet
    ''' <summary>
    ''' Colour names captured when a picker changes, written to the XML file when the form closes.
    ''' </summary>
    Private Color1 As String
    Dim Color2 As String

    ''' <summary>
    ''' Refresh forces a full repaint so OnPaintBackground redraws with the new colours; the colour
    ''' names are stored so Sistemas_Closing can save them and Configuraciones can rebuild them with
    ''' Color.FromName.
    ''' </summary>
    Private Sub ColorChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BottomRightColor.ColorChanged, TopLeftColor.ColorChanged
        ' this is required so the gradient brush will update with the new color
        Me.Refresh()
        Color1 = Me.TopLeftColor.Color.Name.ToString
        Color2 = Me.BottomRightColor.Color.Name.ToString
    End Sub

    ''' <summary>
    ''' Replaces the default background with a diagonal gradient from the top-left colour to the
    ''' bottom-right colour. LinearGradientBrush throws on a zero-width or zero-height rectangle, as
    ''' when the form is minimised; the empty Catch swallows that, and the Finally check handles a
    ''' brush that was never created.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim gradientBrush As System.Drawing.Brush
        Try
            gradientBrush = New System.Drawing.Drawing2D.LinearGradientBrush(Me.ClientRectangle, Me.TopLeftColor.Color, Me.BottomRightColor.Color, System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal)
            ' paint the background with the gradient brush
            e.Graphics.FillRectangle(gradientBrush, Me.ClientRectangle)
        Catch
        Finally
            If gradientBrush IsNot Nothing Then gradientBrush.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' The gradient depends on the client size, so the whole form is repainted; otherwise only
    ''' newly exposed strips would be drawn and the bands would not line up.
    ''' </summary>
    Private Sub Sistemas_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Reads the saved window state and colours from ElriVo.xml in the executable's folder.
    ''' </summary>
    Sub Configuraciones()

        ' The settings file is looked up in the folder of the running assembly, not the current
        ' directory.
        Dim Location, nombreAplicacion As String

        Dim Execute = System.Reflection.Assembly.GetExecutingAssembly
        Location = Execute.Location

        nombreAplicacion = Location
        ' GetDirectoryName drops the file name, so ...\bin\App.exe gives ...\bin, and the file
        ' becomes ...\bin\ElriVo.xml.
        nombreAplicacion = System.IO.Path.GetDirectoryName(Location)

        Dim fi As New System.IO.FileInfo(nombreAplicacion & "\" & "ElriVo.xml")

        Dim xml As New System.Xml.XmlDocument
        ' With no resolver, external DTDs and entities in the file are not fetched while loading.
        xml.XmlResolver = Nothing
        xml.Load(fi.FullName)

        ' Walks the children of configuration/Usuario and reads only "add" elements. Key Sistemas
        ' with value "1" maximises the window and any other value gives Normal. SistemasColor1 and
        ' SistemasColor2 hold colour names. A missing element or key attribute makes this loop
        ' throw.
        For Each node As System.Xml.XmlNode In xml.Item("configuration").Item("Usuario")
            If node.Name = "add" Then

                If CType(node.Attributes.GetNamedItem("key").Value, String) = "Sistemas" Then
                    If CType(node.Attributes.GetNamedItem("value").Value, String) = "1" Then
                        Me.WindowState = FormWindowState.Maximized
                    Else
                        Me.WindowState = FormWindowState.Normal
                    End If
                End If

                If CType(node.Attributes.GetNamedItem("key").Value, String) = "SistemasColor1" Then
                    TopLeftColor.Color = Color.FromName(CType(node.Attributes.GetNamedItem("value").Value, String).ToString)
                End If

                If CType(node.Attributes.GetNamedItem("key").Value, String) = "SistemasColor2" Then
                    BottomRightColor.Color = Color.FromName(CType(node.Attributes.GetNamedItem("value").Value, String).ToString)
                End If

            End If
        Next

    End Sub

    ''' <summary>
    ''' Mirrors Configuraciones on the same file and keys, rewriting value attributes in place and
    ''' saving the whole document. Keys absent from the file are not added, so only existing entries
    ''' persist.
    ''' </summary>
    Private Sub Sistemas_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

        Dim Location, nombreAplicacion As String
        Dim Execute = System.Reflection.Assembly.GetExecutingAssembly
        Location = Execute.Location

        nombreAplicacion = Location
        nombreAplicacion = System.IO.Path.GetDirectoryName(Location)

        Dim fi As New System.IO.FileInfo(nombreAplicacion & "\" & "ElriVo.xml")
        Dim xml As New System.Xml.XmlDocument
        xml.XmlResolver = Nothing
        xml.Load(fi.FullName)

        For Each node As System.Xml.XmlNode In xml.Item("configuration").Item("Usuario")
            If node.Name = "add" Then


                If CType(node.Attributes.GetNamedItem("key").Value, String) = "Sistemas" Then
                    If Me.WindowState = FormWindowState.Maximized Then
                        node.Attributes.GetNamedItem("value").Value = "1"
                    Else
                        node.Attributes.GetNamedItem("value").Value = "0"
                    End If
                End If

                If CType(node.Attributes.GetNamedItem("key").Value, String) = "SistemasColor1" Then
                    node.Attributes.GetNamedItem("value").Value = Color1
                End If

                If CType(node.Attributes.GetNamedItem("key").Value, String) = "SistemasColor2" Then
                    node.Attributes.GetNamedItem("value").Value = Color2
                End If

            End If
        Next
        xml.Save(fi.FullName)

    End Sub

    ''' <summary>
    ''' Restyles only the direct children of the given control; controls nested in a GroupBox or
    ''' panel are not visited. Matching is by the runtime type's Name, so a subclass is only caught
    ''' if listed by name, like TxtConta. Each size is the matching Principal value plus 0.25
    ''' points, e.g. 8 becomes 8.25.
    ''' </summary>
    Private Sub AsignarEventos(ByVal elControl As Control)
        Dim sentFuncion1 = New Funcion.Funcion
        Dim TAMANO1 As Single = Principal.TAMANO1 + 0.25
        Dim TAMANO2 As Single = Principal.TAMANO2 + 0.25
        Dim TAMANO3 As Single = Principal.TAMANO3 + 0.25
        Dim Tamano4 As Single = Principal.TAMANO4 + 0.25

        For Each Cajas As Control In elControl.Controls

            ' Text-entry controls use size 1 and colour 1, labels and group boxes size 2 and
            ' colour 2, check boxes size 1 and colour 4, and buttons size 3 and colour 3; the
            ' colours are built from the red, green and blue parts that sentFuncion1 extracts from
            ' each Principal.CONCOLOR value.
            If Cajas.GetType().Name = "TextBox" Or Cajas.GetType().Name = "RadioButton" Or Cajas.GetType().Name = "TxtConta" Or Cajas.GetType.Name = "ComboBox" Then
                Cajas.Font = New System.Drawing.Font("Microsoft Sans Serif", TAMANO1, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
                Cajas.ForeColor = Color.FromArgb(sentFuncion1.ColorRed(Principal.CONCOLOR1), sentFuncion1.ColorGreen(Principal.CONCOLOR1), sentFuncion1.ColorBlue(Principal.CONCOLOR1))
            End If

            If Cajas.GetType.Name = "Label" Or Cajas.GetType.Name = "GroupBox" Then
                Cajas.Font = New System.Drawing.Font("Microsoft Sans Serif", TAMANO2, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
                Cajas.ForeColor = Color.FromArgb(sentFuncion1.ColorRed(Principal.CONCOLOR2), sentFuncion1.ColorGreen(Principal.CONCOLOR2), sentFuncion1.ColorBlue(Principal.CONCOLOR2))
            End If

            If Cajas.GetType.Name = "CheckBox" Then
                Cajas.Font = New System.Drawing.Font("Microsoft Sans Serif", TAMANO1, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
                Cajas.ForeColor = Color.FromArgb(sentFuncion1.ColorRed(Principal.CONCOLOR4), sentFuncion1.ColorGreen(Principal.CONCOLOR4), sentFuncion1.ColorBlue(Principal.CONCOLOR4))
            End If

            If Cajas.GetType.Name = "Button" Then
                Cajas.Font = New System.Drawing.Font("Microsoft Sans Serif", TAMANO3, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
                Cajas.ForeColor = Color.FromArgb(sentFuncion1.ColorRed(Principal.CONCOLOR3), sentFuncion1.ColorGreen(Principal.CONCOLOR3), sentFuncion1.ColorBlue(Principal.CONCOLOR3))
            End If
        Next Cajas
    End Sub

    ''' <summary>
    ''' Browsing state. DeshabilitarBotones sets the exact opposite value on each of the same eleven
    ''' buttons, so only Grabar and Cancelar are usable while editing.
    ''' </summary>
    Sub HabilitarBotones()
        'habilita los botones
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
    Sub DeshabilitarBotones()
        'deshabilita los botones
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
    ''' "0" means there is nothing to report; TextBox2_Validated relies on this by passing its
    ''' validation result straight in. Any other text shows in a popup that appears and hides
    ''' itself.
    ''' </summary>
    Sub Mensaje(ByVal mensaje_desplegar As String)
        If mensaje_desplegar <> "0" Then
            WinPopup1.WinPopupTitulo = "ElriVo"
            WinPopup1.WinPopupMensaje = mensaje_desplegar
            WinPopup1.WinPopupAutoHide = True
            WinPopup1.WinPopupGosthSpeed = 25
            WinPopup1.WinPopupAutoShow = True
            WinPopup1.WinPopupGosth = True
        End If
    End Sub
    ''' <summary>
    ''' Reloads only when flagged. Replacing ds with a new object also gives it a fresh binding
    ''' context, so after a reload the position starts at 0 and the first record is shown.
    ''' </summary>
    Sub VerificarDatos()
        If CargarDatos = True Then
            ds.Clear()
            ds = objSistemas.DsRecorrerCodigo(Principal.EmpCodigo)
            AsignarDataBinds(ds)
            CargarDatos = False
        End If
    End Sub
    ''' <summary>
    ''' The hidden TextBox1 holds the current code, so blanking it makes Eliminar see no record.
    ''' Parsing the short time string back gives today's date at the current hour and minute; at
    ''' 14:37:52 the picker shows 14:37:00.
    ''' </summary>
    Sub Limpiar()
        TextBox1.Text = ""
        TextBox2.Text = ""
        TextBox3.Text = ""
        TextBox1.Tag = 0
        txtNroVersion.Text = ""
        MonthCalendar1.SelectionStart = Date.Today
        Me.Label5.Text = MonthCalendar1.SelectionStart
        Me.DateTimePicker1.Value = Date.Parse(Now().ToShortTimeString)

    End Sub
    ''' <summary>
    ''' TextBox1 is hidden because the code is only used internally. The "&amp;" marks Alt access
    ''' keys, and the exact "&amp;Grabar" caption is what Grabar compares against to choose insert.
    ''' </summary>
    Sub texto()
        Label1.Text = "Código"
        Label2.Text = "Descripción"
        TextBox1.Visible = False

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

        Tool.SetToolTip(cmdNuevo, "Crea un registro nuevo")
        Tool.SetToolTip(cmdModificar, "Modifica un registro")
        Tool.SetToolTip(cmdGrabar, "Graba los datos introducidos")
        Tool.SetToolTip(cmdCancelar, "Cancela la acción actual")
        Tool.SetToolTip(cmdEliminar, "Elimina un registro")
        Tool.SetToolTip(cmdPrimero, "Se ubica en el primer registro")
        Tool.SetToolTip(cmdAnterior, "Se ubica en el registro anterior al actual")
        Tool.SetToolTip(cmdSiguiente, "Se ubica en el siguiente registro al actual")
        Tool.SetToolTip(cmdUltimo, "Se ubica en el último registro")
        Tool.SetToolTip(cmdBuscar, "Busca registros")
    End Sub

    ''' <summary>
    ''' Styling runs first and Configuraciones after Limpiar; VerificarDatos comes last so the first
    ''' record overwrites the cleared fields.
    ''' </summary>
    Private Sub SISTEMAS_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AsignarEventos(Me)
        Limpiar()
        texto()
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
    ''' Leaves cmdGrabar's caption as "&amp;Grabar", so the next Grabar inserts.
    ''' </summary>
    Sub Nuevo()
        Try
            DeshabilitarBotones()
            Limpiar()
            TextBox2.Focus()
        Catch ex As Exception
            Mensaje("Ha ocurrido un error grave!!")
        End Try
    End Sub
    ''' <summary>
    ''' The code field becomes read-only so the key cannot change during an update. The caption
    ''' "&amp;Grabar Mod." is how Grabar and Cancelar recognise update mode.
    ''' </summary>
    Sub Modificar()
        Try
            TextBox2.ReadOnly = True
            DeshabilitarBotones()
            cmdGrabar.Text = "&Grabar Mod."
            TextBox3.Focus()
        Catch ex As Exception
            Mensaje("Ha ocurrido un error grave!!")
        Finally

        End Try
    End Sub
    ''' <summary>
    ''' Requires a non-blank code and description before saving. Insert or update is chosen by
    ''' cmdGrabar's caption, and both paths then return to browsing and mark ds stale. After an
    ''' update the edited values stay on screen. After an insert the list is reloaded and the last
    ''' row is shown.
    ''' </summary>
    Sub Grabar()
        Dim Dato As Object
        If TextBox2.Text.Trim = "" Then
            Mensaje("Debe cargar un Código")
            TextBox2.Focus()
        Else
            If TextBox3.Text.Trim = "" Then
                Mensaje("Debe cargar una Descripción")
                TextBox3.Focus()
            Else

                Dim ClaseFecha As New Fecha.Fecha

                ' The date comes from the calendar's SelectionStart, not from Label5.
                Dato = Me.MonthCalendar1.SelectionStart
                ClaseFecha.Text = CDate(Dato)

                ' The time is sent as the picker's long time string.
                Dim EsteMaquina = Me.DateTimePicker1.Value.ToLongTimeString

                If Me.cmdGrabar.Text = "&Grabar" Then
                    If objSistemas.Insertar(TextBox2.Text, TextBox3.Text, Principal.UsuCodigo, Principal.EmpCodigo, ClaseFecha.Text, EsteMaquina, txtNroVersion.Text.Trim) = True Then
                        Mensaje("Registro guardado correctamente")
                    Else
                        Mensaje("El registro no se ha guardado")
                        ' A failed insert also clears the fields.
                        Limpiar()
                    End If
                End If
                If Me.cmdGrabar.Text = "&Grabar Mod." Then
                    If objSistemas.Modificar(TextBox2.Text, TextBox3.Text, Principal.UsuCodigo, Principal.EmpCodigo, ClaseFecha.Text, EsteMaquina, txtNroVersion.Text.Trim) = True Then
                        Mensaje("Registro Modificado")
                    Else
                        Mensaje("Registro No se Modifico")
                    End If
                End If
                TextBox2.ReadOnly = False
                HabilitarBotones()
                cmdNuevo.Focus()
                ' Set before the reload below so VerificarDatos really refetches ds.
                CargarDatos = True
                If cmdGrabar.Text = "&Grabar Mod." Then
                    cmdGrabar.Text = "&Grabar"
                Else
                    Limpiar()
                    VerificarDatos()
                    ' With five rows this sets position 4; the rebind then shows that row instead
                    ' of the first one VerificarDatos just displayed.
                    Me.BindingContext(ds, "Table").Position = Me.BindingContext(ds, "Table").Count - 1
                    AsignarDataBinds(ds)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' In update mode, restores the caption and re-reads the record by the hidden code, discarding
    ''' edits; CLng(Val("")) gives 0 if it is empty. In insert mode, clears and reloads, landing on
    ''' the first record.
    ''' </summary>
    Sub Cancelar()
        TextBox2.ReadOnly = False
        HabilitarBotones()
        cmdNuevo.Focus()
        CargarDatos = True
        If cmdGrabar.Text = "&Grabar Mod." Then
            cmdGrabar.Text = "&Grabar"
            AsignarDataBindsBuscar(CLng(Val(TextBox1.Text)))
        Else
            Limpiar()
            VerificarDatos()
        End If

    End Sub
    Sub Eliminar()
        ' Val of an empty or zero code is 0, meaning no record is loaded, so nothing is asked or
        ' deleted.
        If Val(TextBox1.Text) = 0 Then Exit Sub
        Dim dlg As New frmMensaje
        dlg.lblMensaje.Text = "Esta seguro de eliminar el Sistema " & TextBox3.Text & "?"
        dlg.ShowDialog()
        ' The result is read before Dispose so the dialog is no longer needed afterwards.
        Dim respuesta As Windows.Forms.DialogResult = dlg.DialogResult
        dlg.Dispose()
        If respuesta = Windows.Forms.DialogResult.Yes Then
            If objSistemas.Eliminar(CLng(TextBox1.Text)) = True Then
                Limpiar()
                CargarDatos = True
                VerificarDatos()
                Mensaje("Registro Eliminado")
            Else
                Mensaje("Registro no fue Eliminado")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Each navigation refreshes ds if flagged, then moves the position and rebinds. The
    ''' CurrencyManager clamps Position to 0..Count-1, so Anterior on the first row or Siguiente on
    ''' the last stays put.
    ''' </summary>
    Sub Primero()
        VerificarDatos()
        Me.BindingContext(ds, "Table").Position = 0
        AsignarDataBinds(ds)
    End Sub
    Sub Anterior()
        VerificarDatos()
        Me.BindingContext(ds, "Table").Position -= 1
        AsignarDataBinds(ds)
    End Sub
    Sub Siguiente()
        VerificarDatos()
        Me.BindingContext(ds, "Table").Position += 1
        AsignarDataBinds(ds)
    End Sub
    Sub Ultimo()
        VerificarDatos()
        Me.BindingContext(ds, "Table").Position = Me.BindingContext(ds, "Table").Count - 1
        AsignarDataBinds(ds)
    End Sub
    ''' <summary>
    ''' Buscar_Tabla leaves the chosen key in Campo_clave_tablas; a nonzero value loads that record
    ''' directly. The ds position is not moved, so the flag makes the next navigation reload the
    ''' list and restart from the first row.
    ''' </summary>
    Sub Buscar()

        Buscar_Tabla("SISTEMAS", "DESSISTEMAS", "CODSISTEMAS", "NUMSISTEMAS", "Sistema", "", "", "", "", "", "", "", "", "", "", "", "")
        If Campo_clave_tablas <> 0 Then
            Me.TextBox1.Text = Campo_clave_tablas
            AsignarDataBindsBuscar(CLng(Campo_clave_tablas))
            CargarDatos = True
        End If

    End Sub

    ''' <summary>
    ''' Removing the bindings leaves the last values on screen but unlinked, so typing does not
    ''' write into DsMover and the datasets can be replaced without stale bindings.
    ''' </summary>
    Private Sub LimpiarDataBinds()
        TextBox1.DataBindings.Clear()
        TextBox2.DataBindings.Clear()
        TextBox3.DataBindings.Clear()
        MonthCalendar1.DataBindings.Clear()
        DateTimePicker1.DataBindings.Clear()
        txtNroVersion.DataBindings.Clear()
    End Sub
    ''' <summary>
    ''' The temporary binding to ds puts the code at the current position into TextBox1, which
    ''' selects the record fetched into DsMover. Binding the other controls copies that record's
    ''' first row in. The calendar's text is parsed into SelectionStart, and an empty value leaves
    ''' Label5 blank.
    ''' </summary>
    Private Sub AsignarDataBinds(ByVal ds As DataSet)
        LimpiarDataBinds()
        TextBox1.DataBindings.Add(New Binding("Text", ds, "Table.CODSISTEMAS"))
        ' The previous details dataset is disposed and emptied before being replaced.
        DsMover.Dispose()
        DsMover.Clear()
        DsMover = objSistemas.DsRecorrerDescripcion(Val(TextBox1.Text), Principal.EmpCodigo)
        Me.TextBox2.DataBindings.Add(New Binding("Text", DsMover, "Table.NUMSISTEMAS"))
        Me.TextBox3.DataBindings.Add(New Binding("Text", DsMover, "table.DESSISTEMAS"))
        Me.MonthCalendar1.DataBindings.Add(New Binding("Text", DsMover, "table.FECHA"))
        Me.DateTimePicker1.DataBindings.Add(New Binding("Text", DsMover, "table.HORA"))
        Me.txtNroVersion.DataBindings.Add(New Binding("Text", DsMover, "table.NROVERSION"))
        If Me.MonthCalendar1.Text <> "" Then
            MonthCalendar1.SelectionStart = CDate(MonthCalendar1.Text)
            Me.Label5.Text = MonthCalendar1.SelectionStart
        Else
            Me.Label5.Text = ""
        End If
        LimpiarDataBinds()
    End Sub

    ''' <summary>
    ''' Like AsignarDataBinds but takes the code as an argument and ignores the ds position. Label5
    ''' is set even when the fetched date is empty, so it then shows the calendar's previous
    ''' selection.
    ''' </summary>
    Private Sub AsignarDataBindsBuscar(ByVal parametro_busqueda As Long)
        LimpiarDataBinds()
        DsMover.Dispose()
        DsMover.Clear()
        DsMover = objSistemas.DsRecorrerDescripcion(parametro_busqueda, Principal.EmpCodigo)
        Me.TextBox2.DataBindings.Add(New Binding("Text", DsMover, "Table.NUMSISTEMAS"))
        Me.TextBox3.DataBindings.Add(New Binding("Text", DsMover, "table.DESSISTEMAS"))
        Me.MonthCalendar1.DataBindings.Add(New Binding("Text", DsMover, "table.FECHA"))
        Me.DateTimePicker1.DataBindings.Add(New Binding("Text", DsMover, "table.HORA"))
        Me.txtNroVersion.DataBindings.Add(New Binding("Text", DsMover, "table.NROVERSION"))
        If Me.MonthCalendar1.Text <> "" Then
            MonthCalendar1.SelectionStart = CDate(MonthCalendar1.Text)
        End If
        Me.Label5.Text = MonthCalendar1.SelectionStart
        LimpiarDataBinds()
    End Sub
    ''' <summary>
    ''' Drops any key not in the allowed set by marking it handled, so "-" (InStr returns 0) never
    ''' reaches the box. Backspace (8), Enter (13) and space are allowed, and Enter moves to the
    ''' description.
    ''' </summary>
    Private Sub TextBox2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox2.KeyPress
        Dim Teclas As Short
        Teclas = Asc(e.KeyChar)
        Dim Letras As Object
        Letras = "abcdefghijklmnñopqrstuvwxyzABCDEFGHIJKLMNÑOPQRSTUVWXYZáéíóúÁÉÍÓÚ/&#@0123456789" & Chr(8) & Chr(13) & " "
        If InStr(Letras, Chr(Teclas)) = 0 Then
            Teclas = 0
        Else
            If Teclas = 13 Then TextBox3.Focus()
        End If
        If Teclas = 0 Then e.Handled = True
    End Sub
    Private Sub TextBox3_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox3.KeyPress
        Dim Teclas As Short
        Teclas = Asc(e.KeyChar)
        Dim Letras As Object
        ' Same filter as the code field, plus "*". Enter goes to Grabar while editing, otherwise
        ' to Nuevo.
        Letras = "abcdefghijklmnñopqrstuvwxyzABCDEFGHIJKLMNÑOPQRSTUVWXYZáéíóúÁÉÍÓÚ/&#@0123456789" & Chr(8) & Chr(13) & " *"
        If InStr(Letras, Chr(Teclas)) = 0 Then Teclas = 0
        If Teclas = 13 Then
            If cmdGrabar.Enabled = True Then
                cmdGrabar.Focus()
            Else
                cmdNuevo.Focus()
            End If
        End If
        If Teclas = 0 Then e.Handled = True
    End Sub

    ''' <summary>
    ''' Both arrow keys just toggle focus between the two editable fields.
    ''' </summary>
    Private Sub TextBox2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox2.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                TextBox3.Focus()
            Case Keys.Down
                TextBox3.Focus()
        End Select
    End Sub
    Private Sub TextBox3_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox3.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                TextBox2.Focus()
            Case Keys.Down
                TextBox2.Focus()
        End Select
    End Sub
    ''' <summary>
    ''' crear_validated_codigo receives the save button, both fields, the column and table names and
    ''' Principal.EmpCodigo; its returned text is shown unless it is "0".
    ''' </summary>
    Private Sub TextBox2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox2.Validated
        Dim msg1 As String
        msg1 = sentFuncion.crear_validated_codigo(cmdGrabar, TextBox2, TextBox3, "CODSISTEMAS", "SISTEMAS", "NUMSISTEMAS", Principal.EmpCodigo)
        Mensaje(msg1)
    End Sub
    Private Sub cmdReporte_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdReporte.Click
        InformeSistemas()
    End Sub

    ''' <summary>
    ''' Label5 mirrors the calendar's selection for display only.
    ''' </summary>
    Private Sub MonthCalendar1_DateSelected(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DateRangeEventArgs) Handles MonthCalendar1.DateSelected
        Me.Label5.Text = MonthCalendar1.SelectionStart
    End Sub

    Private Sub TextBox2_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox2.TextChanged
    End Sub
End Class
