' Maintains access-group records (code, description, level 1 to 3 and last-modified stamp) for the
' current company, and keeps its window state and gradient colours in an XML settings file. On
' load it hooks key and style handlers, loads the list of group keys into ds, reads the saved
' settings and enters new-record mode. Navigation moves the BindingContext position over ds, and
' AsignarDataBinds then fetches that key's full record into DsMover to fill the fields.
' CargarDatos tells VerificarDatos when to reload ds. The caption of cmdGrabar tells Guardar and
' Cancelar whether an insert or a modification is pending.
Imports System.Xml

Public Class GruposAcceso

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#Region " DECLARACION DE VARIABLES "

    ''' <summary>
    ''' Data-access object for the group table; every call on it also passes Principal.EmpCodigo, so
    ''' all reads and writes are scoped to the current company.
    ''' </summary>
    Dim DGrupoAcceso As New SentGrupoAceeso.GrupoAcceso
    Dim i, tipo, indice As Integer
    Dim keyAscii As Integer
    Dim c As System.Windows.Forms.Control
    Dim actualizar As Boolean
    ''' <summary>
    ''' ds holds the ordered list of group keys that navigation walks; DsMover holds only the record
    ''' currently shown and is replaced on every display.
    ''' </summary>
    Private ds, DsMover As New DataSet
    ''' <summary>
    ''' Starts True so the first VerificarDatos loads ds; save, cancel and delete set it back to
    ''' True so the next navigation reloads the list.
    ''' </summary>
    Private CargarDatos As Boolean = True
    ''' <summary>
    ''' Level text returned by the lookup in the binding routines; only "1", "2" and "3" map to a
    ''' radio button.
    ''' </summary>
    Private Grupo_usuario As String = ""
    Private fechaModificacion As String
    ''' <summary>
    ''' Color1 and Color2 are assigned only in ColorChanged; _Closing writes them into the settings
    ''' file.
    ''' </summary>
    Private Color1 As String
    Private Color2 As String

#End Region

#Region " VARIABLES PARA COLORES EN PANTALA"
    ''' <summary>
    ''' Repaints so OnPaintBackground uses the new colours, and records their names so _Closing can
    ''' persist them.
    ''' </summary>
    Private Sub ColorChanged(ByVal sender As Object, _
        ByVal e As System.EventArgs) _
        Handles TopLeftColor.ColorChanged, _
        BottomRightColor.ColorChanged
        Me.Refresh()
        Color1 = TopLeftColor.Color.Name.ToString
        Color2 = BottomRightColor.Color.Name.ToString
    End Sub

    ''' <summary>
    ''' Fills the whole client area with a diagonal gradient between the two colour pickers; any
    ''' exception while painting is swallowed, and Finally disposes the brush on every path.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
        Dim brush As Brush = Nothing
        Try
            brush = New System.Drawing.Drawing2D. _
                LinearGradientBrush(Me.ClientRectangle, _
                TopLeftColor.Color, _
                BottomRightColor.Color, _
                System.Drawing.Drawing2D.LinearGradientMode. _
                    ForwardDiagonal)
            e.Graphics.FillRectangle(brush, Me.ClientRectangle)
        Catch
        Finally
            If Not brush Is Nothing Then
                brush.Dispose()
            End If

        End Try
    End Sub

    ''' <summary>
    ''' The gradient is sized to the client rectangle, so a resize needs a full repaint or the old
    ''' gradient would remain stretched or clipped.
    ''' </summary>
    Private Sub _Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Reads ElriVo.xml next to the executing assembly. Under configuration/Usuario, "add" entries
    ''' are keyed by the form Name. For example, key "GruposAcceso" with value "1" opens maximized,
    ''' and keys "GruposAccesoColor1" and "GruposAccesoColor2" hold colour names. A missing file or
    ''' missing section throws, and so does an "add" entry without key or value.
    ''' </summary>
    Private Sub Configuraciones()
        Dim asm As Reflection.Assembly = Reflection.Assembly.GetExecutingAssembly()
        Dim ubicacion_path As String = asm.Location
        Dim direc As String = ubicacion_path
        direc = System.IO.Path.GetDirectoryName(ubicacion_path)
        Dim NodoItem As XmlNode
        Dim ArchivoXml As System.IO.FileInfo = New System.IO.FileInfo(direc & "\ElriVo.xml")
        Dim doc As XmlDocument = New XmlDocument()
        ' With no resolver, external references in the settings file are not fetched while
        ' loading.
        doc.XmlResolver = Nothing
        doc.Load(ArchivoXml.FullName)
        For Each NodoItem In doc.Item("configuration").Item("Usuario")
            If NodoItem.Name = "add" Then
                If NodoItem.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
                    If NodoItem.Attributes.GetNamedItem("value").Value = "1" Then
                        Me.WindowState = FormWindowState.Maximized
                    Else
                        Me.WindowState = FormWindowState.Normal
                    End If
                End If
                If NodoItem.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color1" Then _
                    Me.TopLeftColor.Color = Color.FromName((NodoItem.Attributes.GetNamedItem("value").Value.ToString))
                If NodoItem.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color2" Then _
                    Me.BottomRightColor.Color = Color.FromName((NodoItem.Attributes.GetNamedItem("value").Value.ToString))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Mirrors Configuraciones but writes back. It only updates "add" entries that already exist
    ''' and never creates one. Maximized saves "1"; any other state, minimized included, saves "0".
    ''' </summary>
    Private Sub _Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Dim asm As Reflection.Assembly = Reflection.Assembly.GetExecutingAssembly()
        Dim ubicacion_path As String = asm.Location
        Dim direc As String = ubicacion_path
        direc = System.IO.Path.GetDirectoryName(ubicacion_path)
        Dim NodoItem As XmlNode
        Dim ArchivoXml As System.IO.FileInfo = New System.IO.FileInfo(direc & "\ElriVo.xml")
        Dim doc As XmlDocument = New XmlDocument()
        doc.XmlResolver = Nothing
        doc.Load(ArchivoXml.FullName)
        For Each NodoItem In doc.Item("configuration").Item("Usuario")
            If NodoItem.Name = "add" Then
                If NodoItem.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
                    If Me.WindowState = FormWindowState.Maximized Then
                        NodoItem.Attributes.GetNamedItem("value").Value = "1"
                    Else
                        NodoItem.Attributes.GetNamedItem("value").Value = "0"
                    End If
                End If
                If NodoItem.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color1" Then _
                    NodoItem.Attributes.GetNamedItem("value").Value = Color1
                If NodoItem.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color2" Then _
                    NodoItem.Attributes.GetNamedItem("value").Value = Color2
            End If
        Next
        ' Rewrites the whole settings file in place, keeping every other entry as it was loaded.
        doc.Save(ArchivoXml.FullName)
    End Sub

#End Region

#Region " CARGA DEL FORMULARIO"

    ''' <summary>
    ''' Attached by AsignarEventos to the KeyPress of each direct child control; character code 27
    ''' (Esc) closes the form.
    ''' </summary>
    Private Sub Salir(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim keyAscii As Short = CShort(Asc(e.KeyChar))
        If keyAscii = 27 Then Me.Close()
    End Sub

    ''' <summary>
    ''' Order matters: handlers and styles come first, and VerificarDatos loads ds and shows the
    ''' record at position 0. Configuraciones then applies window state and colours. Nuevo runs last
    ''' and clears the fields again, so the form opens ready for a new entry rather than showing
    ''' that record.
    ''' </summary>
    Private Sub ABMGrupoAcceso_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Call AsignarEventos(Me)
        Call Limpiar()
        Call Texto()
        Call VerificarDatos()
        Call Configuraciones()
        Call Nuevo()
    End Sub

#Region " EVENTOS "

    ''' <summary>
    ''' Walks only the direct children of elControl, not nested ones, and matches by exact type
    ''' name. Inputs, radios and combos get size 1 and colour 1; labels and group boxes get size 2
    ''' and colour 2; check boxes get size 1 and colour 4; buttons get size 3 and colour 3. Each
    ''' size is the Principal value plus 0.25 point, and each colour is rebuilt from its red, green
    ''' and blue parts.
    ''' </summary>
    Private Sub AsignarEventos(ByVal elControl As Control)
        Dim unControl As Control
        Dim Funcion As New Funcion.Funcion
        Dim Fuente1 As Single = CSng(Principal.TAMANO1 + 0.25)
        Dim Fuente2 As Single = CSng(Principal.TAMANO2 + 0.25)
        Dim Fuente3 As Single = CSng(Principal.TAMANO3 + 0.25)
        Dim Fuente4 As Single = CSng(Principal.TAMANO4 + 0.25)
        For Each unControl In elControl.Controls
            AddHandler unControl.KeyPress, AddressOf Salir
            If unControl.GetType.Name = "TextBox" Or unControl.GetType.Name = "RadioButton" Or unControl.GetType.Name = "TxtConta" Or unControl.GetType.Name = "ComboBox" Then
                unControl.Font = New System.Drawing.Font("Microsoft Sans Serif", Fuente1, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
                unControl.ForeColor = System.Drawing.Color.FromArgb(CType(CType(Funcion.ColorRed(Principal.CONCOLOR1), Byte), Integer), CType(CType(Funcion.ColorGreen(Principal.CONCOLOR1), Byte), Integer), CType(CType(Funcion.ColorBlue(Principal.CONCOLOR1), Byte), Integer))
            End If
            If unControl.GetType.Name = "Label" Or unControl.GetType.Name = "GroupBox" Then

                unControl.Font = New System.Drawing.Font("Microsoft Sans Serif", Fuente2, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
                unControl.ForeColor = System.Drawing.Color.FromArgb(CType(CType(Funcion.ColorRed(Principal.CONCOLOR2), Byte), Integer), CType(CType(Funcion.ColorGreen(Principal.CONCOLOR2), Byte), Integer), CType(CType(Funcion.ColorBlue(Principal.CONCOLOR2), Byte), Integer))
            End If
            If unControl.GetType.Name = "CheckBox" Then
                unControl.Font = New System.Drawing.Font("Microsoft Sans Serif", Fuente1, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
                unControl.ForeColor = System.Drawing.Color.FromArgb(CType(CType(Funcion.ColorRed(Principal.CONCOLOR4), Byte), Integer), CType(CType(Funcion.ColorGreen(Principal.CONCOLOR4), Byte), Integer), CType(CType(Funcion.ColorBlue(Principal.CONCOLOR4), Byte), Integer))

            End If
            If unControl.GetType.Name = "Button" Then
                unControl.Font = New System.Drawing.Font("Microsoft Sans Serif", Fuente3, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
                unControl.ForeColor = System.Drawing.Color.FromArgb(CType(CType(Funcion.ColorRed(Principal.CONCOLOR3), Byte), Integer), CType(CType(Funcion.ColorGreen(Principal.CONCOLOR3), Byte), Integer), CType(CType(Funcion.ColorBlue(Principal.CONCOLOR3), Byte), Integer))

            End If
        Next
    End Sub


    ''' <summary>
    ''' Tag 0 marks that no record is loaded; Eliminar checks it before deleting.
    ''' </summary>
    Private Sub Limpiar()
        TextBox1.Tag = 0
        TextBox1.Text = ""
        TextBox2.Text = ""
        Label100.Text = ""
        RadioButton1.Checked = False
        RadioButton2.Checked = False
        RadioButton3.Checked = False
    End Sub


#End Region


    ''' <summary>
    ''' Sets label captions and the tooltips of the toolbar buttons.
    ''' </summary>
    Private Sub Texto()
        Label1.Text = "Código"
        Label2.Text = "Descripción"
        Label3.Text = "Modificado"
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

#End Region

#Region " METODOS "

    ''' <summary>
    ''' Browse state: every action except Grabar and Cancelar is enabled. DeshabilitarBotones sets
    ''' the exact opposite for edit state.
    ''' </summary>
    Public Sub HabilitarBotones()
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

    Public Sub DeshabilitarBotones()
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
    ''' The text "0" is ignored and shows no popup; any other text appears in a popup that shows and
    ''' hides by itself.
    ''' </summary>
    Public Sub Mensaje(ByVal mensaje_desplegar As String)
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
    ''' Clearing bindings leaves the controls with the values they last displayed, so they then
    ''' behave as plain unbound fields.
    ''' </summary>
    Private Sub LimpiarDatabinds()
        Me.DataBindings.Clear()
        TextBox1.DataBindings.Clear()
        TextBox2.DataBindings.Clear()
        Label100.DataBindings.Clear()
    End Sub

    ''' <summary>
    ''' Reloads only when CargarDatos is set. ds is replaced by a new DataSet object, so
    ''' BindingContext gets a fresh position of 0 for it, and AsignarDataBinds shows the first key.
    ''' </summary>
    Private Sub VerificarDatos()
        If CargarDatos = True Then
            ds.Clear()
            ds = DGrupoAcceso.DsRecorrerCodigo(Principal.EmpCodigo)
            Call AsignarDataBinds(ds)
            CargarDatos = False
        End If
    End Sub

    ''' <summary>
    ''' Two-step display. Binding Tag to ds makes Tag take CODIGO_GRUPO from the row at the current
    ''' position, and that key loads the full record into DsMover for the text bindings. Example:
    ''' position 2 holds key 15, so Tag becomes 15 and DsMover holds group 15. All bindings are
    ''' cleared at the end, so edits never write back into either DataSet.
    ''' </summary>
    Private Sub AsignarDataBinds(ByVal ds As DataSet)

        LimpiarDatabinds()
        ' BindingContext compares data member names without regard to case, so "TABLE" here
        ' follows the position set through BindingContext(ds, "Table") by the navigation methods.
        TextBox1.DataBindings.Add(New Binding("Tag", ds, "TABLE.CODIGO_GRUPO"))
        DsMover.Dispose()
        DsMover.Clear()
        ' Val turns an empty or non-numeric Tag into 0, so the fetch then asks for key 0.
        DsMover = DGrupoAcceso.DsRecorrerDescripcion(CLng(Val(TextBox1.Tag)), Principal.EmpCodigo)
        TextBox1.DataBindings.Add(New Binding("Text", DsMover, "TABLE.NUMGRUPO"))
        TextBox2.DataBindings.Add(New Binding("Text", DsMover, "TABLE.DESCRIPCION"))
        Label100.DataBindings.Add(New Binding("Text", DsMover, "TABLE.FECGRA"))
        Grupo_usuario = Principal.funcion.Descripcion_Tabla("NIVELGRUPO", "GRUPO_ACCESO", "CODIGO_GRUPO", TextBox1.Tag, Principal.EmpCodigo)
        ' The level comes from a separate lookup. A value other than 1, 2 or 3 leaves all radio
        ' buttons unchecked.
        RadioButton1.Checked = False : RadioButton2.Checked = False : RadioButton3.Checked = False
        If Grupo_usuario = "1" Then RadioButton1.Checked = True
        If Grupo_usuario = "2" Then RadioButton2.Checked = True
        If Grupo_usuario = "3" Then RadioButton3.Checked = True
        LimpiarDatabinds()
    End Sub

    ''' <summary>
    ''' Same display as AsignarDataBinds, but it takes the key already in TextBox1.Tag instead of
    ''' reading it from ds. The ds position is left unchanged.
    ''' </summary>
    Private Sub AsignarDataBindsBuscar(ByVal parametro As Long)

        LimpiarDatabinds()
        DsMover.Dispose()
        DsMover.Clear()
        DsMover = DGrupoAcceso.DsRecorrerDescripcion(CLng(Val(TextBox1.Tag)), Principal.EmpCodigo)
        TextBox1.DataBindings.Add(New Binding("Text", DsMover, "TABLE.NUMGRUPO"))
        TextBox2.DataBindings.Add(New Binding("Text", DsMover, "TABLE.DESCRIPCION"))
        Label100.DataBindings.Add(New Binding("Text", DsMover, "TABLE.FECGRA"))
        Grupo_usuario = Principal.funcion.Descripcion_Tabla("NIVELGRUPO", "GRUPO_ACCESO", "CODIGO_GRUPO", TextBox1.Tag, Principal.EmpCodigo)
        RadioButton1.Checked = False : RadioButton2.Checked = False : RadioButton3.Checked = False
        If Grupo_usuario = "1" Then RadioButton1.Checked = True
        If Grupo_usuario = "2" Then RadioButton2.Checked = True
        If Grupo_usuario = "3" Then RadioButton3.Checked = True
        LimpiarDatabinds()

    End Sub

    ''' <summary>
    ''' Enables the code box only for a new entry. Limpiar resets Tag to 0, so Eliminar does nothing
    ''' until a record is loaded again.
    ''' </summary>
    Private Sub Nuevo()
        DeshabilitarBotones() : Limpiar() : TextBox1.Enabled = True : TextBox1.Focus()
    End Sub

    ''' <summary>
    ''' The new button caption is the mode flag that Guardar and Cancelar read; the code box keeps
    ''' its current enabled state.
    ''' </summary>
    Private Sub Modificar()
        DeshabilitarBotones() : cmdGrabar.Text = "&Grabar Mod." : TextBox2.Focus()
    End Sub

    ''' <summary>
    ''' Level is 1, 2 or 3 from the checked radio button, or 0 when none is checked. On a failed
    ''' insert or update it returns early and stays in edit state so the user can correct the
    ''' fields.
    ''' </summary>
    Private Sub Guardar()
        Dim exito As Boolean
        Dim nivel As Integer
        If ValidarCampos() = False Then Exit Sub
        nivel = 0
        If RadioButton1.Checked = True Then nivel = 1
        If RadioButton2.Checked = True Then nivel = 2
        If RadioButton3.Checked = True Then nivel = 3

        If cmdGrabar.Text = "&Grabar" Then
            exito = DGrupoAcceso.Insertar(TextBox1.Text.Trim(), _
            TextBox2.Text, Principal.UsuCodigo, _
            Principal.EmpCodigo, nivel)
            If exito = True Then
                Mensaje("Registro guardado correctamente")
            Else
                Mensaje("El registro no ha sido guardado.. Verifique los campos")
                Exit Sub
            End If
        Else
            exito = DGrupoAcceso.Modificar(TextBox1.Text, _
            TextBox2.Text, Principal.UsuCodigo, _
            Principal.EmpCodigo, nivel, Val(TextBox1.Tag))
            If exito = True Then
                Mensaje("Registro modificado correctamente")
            Else
                Mensaje("El registro no ha sido modificado.. Verifique los campos")
                Exit Sub
            End If
        End If

        ' Success in either mode returns to browse state and sets CargarDatos so the list is
        ' reloaded.
        Call HabilitarBotones() : cmdNuevo.Focus() : CargarDatos = True

        ' After a modification the edited values stay on screen. After an insert the list is
        ' reloaded and the last row of the new list is shown.
        If cmdGrabar.Text = "&Grabar Mod." Then
            cmdGrabar.Text = "&Grabar"
        Else
            Limpiar() : VerificarDatos() : TextBox1.Enabled = False
            Me.BindingContext.Item(ds, "Table").Position = Me.BindingContext.Item(ds, "Table").Count - 1
            AsignarDataBinds(ds)
        End If
    End Sub

    ''' <summary>
    ''' In modify mode the record is fetched again by Tag, discarding unsaved edits. Otherwise the
    ''' fields are cleared and the list reloads at position 0, so cancelling a new entry shows the
    ''' first group.
    ''' </summary>
    Private Sub Cancelar()
        HabilitarBotones() : cmdNuevo.Focus() : CargarDatos = True

        If cmdGrabar.Text = "&Grabar Mod." Then
            cmdGrabar.Text = "&Grabar"
            Call AsignarDataBindsBuscar(CLng(Val(TextBox1.Tag)))
        Else
            Call Limpiar() : VerificarDatos()
        End If
        TextBox1.Enabled = False
    End Sub

    ''' <summary>
    ''' Does nothing when Tag is 0, meaning no record is loaded. After a confirmed delete the list
    ''' reloads and shows the first group.
    ''' </summary>
    Private Sub Eliminar()

        If Val(TextBox1.Tag) = 0 Then Exit Sub

        If MsgBox("¿Está seguro de eliminar este registro?", _
        MsgBoxStyle.Question + MsgBoxStyle.YesNo, _
        "Grupos de Acceso") = MsgBoxResult.Yes Then

            If DGrupoAcceso.Eliminar(TextBox1.Tag, Principal.EmpCodigo, _
            Principal.UsuCodigo, TextBox2.Text.Trim()) = True Then
                Limpiar() : CargarDatos = True : VerificarDatos()
                Mensaje("Registro Eliminado")
            Else
                Mensaje("Registro no fue Eliminado")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Each navigation method first calls VerificarDatos so a pending reload happens before the
    ''' position moves; AsignarDataBinds then shows the row at the new position.
    ''' </summary>
    Public Sub Primero()
        VerificarDatos()
        Me.BindingContext.Item(ds, "Table").Position = 0
        AsignarDataBinds(ds)

    End Sub

    ''' <summary>
    ''' The position setter clamps out-of-range values, so Anterior at position 0 stays at 0.
    ''' </summary>
    Public Sub Anterior()
        VerificarDatos()
        With Me.BindingContext.Item(ds, "Table")
            .Position = .Position - 1
        End With
        AsignarDataBinds(ds)
    End Sub

    ''' <summary>
    ''' Likewise Siguiente on the last row stays on it; with 5 rows, position 4 plus 1 is clamped
    ''' back to 4.
    ''' </summary>
    Public Sub Siguiente()
        VerificarDatos()
        With Me.BindingContext.Item(ds, "Table")
            .Position = .Position + 1
        End With
        AsignarDataBinds(ds)
    End Sub

    Public Sub Ultimo()
        VerificarDatos()
        Me.BindingContext.Item(ds, "Table").Position = Me.BindingContext.Item(ds, "Table").Count - 1
        AsignarDataBinds(ds)

    End Sub

    ''' <summary>
    ''' A key of 0 from the search dialog means nothing was chosen. A chosen key is shown through
    ''' Tag without moving the ds position, so the next Anterior or Siguiente steps from the
    ''' previous list row.
    ''' </summary>
    Private Sub Buscar()

        MdBuscador.Buscar_Tabla("GRUPO_ACCESO", "RTRIM(LTRIM(DESCRIPCION))", "CODIGO_GRUPO", "NUMGRUPO", "Buscar Grupos", "", "", "", "", "", "", "", "", "", "", "", "")
        If MdBuscador.Campo_clave_tablas = 0 Then
            Exit Sub
        Else
            TextBox1.Tag = MdBuscador.Campo_clave_tablas
            Call AsignarDataBindsBuscar(MdBuscador.Campo_clave_tablas)
        End If
    End Sub

    ''' <summary>
    ''' Builds a new viewer and report through shared fields on Principal, fills the report for the
    ''' current company and branch, and shows it maximized without blocking this form.
    ''' </summary>
    Private Sub Reportes()

        Principal.Ver = New VerInformes()
        Principal.reporte = New Reportes.InfGrupoUsuario

        Principal.reporte.SetDataSource(Principal.informe.infGrupoUsuarios(Principal.EmpCodigo, _
         Principal.EmpDescripcion, Principal.SucCodigo, Principal.SucDescripcion, "", _
         "", 0))

        Principal.Ver.MyCrystalReportViewer1.DisplayGroupTree = False
        Principal.Ver.MyCrystalReportViewer1.ReportSource = Principal.reporte
        Principal.Ver.WindowState = FormWindowState.Maximized
        Principal.Ver.Show()
    End Sub

    ''' <summary>
    ''' Checks only for empty text, so text made only of spaces passes. The level is not required,
    ''' and Guardar sends 0 when no radio button is checked.
    ''' </summary>
    Private Function ValidarCampos() As Boolean
        If TextBox1.Text = "" Then Mensaje("Ingrese Código") : TextBox1.Focus() : Return False
        If TextBox2.Text = "" Then Mensaje("Ingrese Descripción") : TextBox2.Focus() : Return False
        Return True
    End Function

#End Region

#Region " EVENTOS GENERADOS POR EL USUARIO "

#Region " TOOL BAR "

    Private Sub cmdNuevo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdNuevo.Click
        Call Nuevo()
    End Sub

    Private Sub cmdPrimero_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPrimero.Click
        Call Primero()
    End Sub

    Private Sub cmdModificar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdModificar.Click
        Call Modificar()
    End Sub

    Private Sub cmdAnterior_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAnterior.Click
        Call Anterior()
    End Sub

    Private Sub cmdGrabar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdGrabar.Click
        Call Guardar()
    End Sub

    Private Sub cmdSiguiente_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSiguiente.Click
        Call Siguiente()
    End Sub

    Private Sub cmdCancelar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancelar.Click
        Call Cancelar()
    End Sub

    Private Sub cmdUltimo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdUltimo.Click
        Call Ultimo()
    End Sub

    Private Sub cmdEliminar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdEliminar.Click
        Call Eliminar()
    End Sub

    Private Sub cmdBuscar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdBuscar.Click
        Call Buscar()
    End Sub

    Private Sub cmdReporte_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdReporte.Click
        Call Reportes()
    End Sub

    Private Sub Button12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()

    End Sub

#End Region

    ''' <summary>
    ''' Up, Down and Enter all move focus to the description box; TextBox2_KeyDown1 sends focus
    ''' back, so these keys toggle between the two fields.
    ''' </summary>
    Private Sub TextBox1_KeyDown1(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                e.Handled = True
                TextBox2.Focus()
            Case Keys.Down
                e.Handled = True
                TextBox2.Focus()
            Case Keys.Enter
                e.Handled = True
                TextBox2.Focus()
        End Select
    End Sub

    Private Sub TextBox2_KeyDown1(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox2.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                e.Handled = True
                TextBox1.Focus()
            Case Keys.Down
                e.Handled = True
                TextBox1.Focus()
            Case Keys.Enter
                e.Handled = True
                TextBox1.Focus()
        End Select
    End Sub

    ''' <summary>
    ''' Only characters found in Principal.StringCadena are accepted, because InStr returns 0 when
    ''' not found and any other key is swallowed. Enter moves on to the description only if that
    ''' string contains character 13.
    ''' </summary>
    Private Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress
        Dim keyAscii As Short = CShort(Asc(e.KeyChar))
        If InStr(Principal.StringCadena, Chr(keyAscii)) = 0 Then
            keyAscii = 0
        Else
            If keyAscii = 13 Then TextBox2.Focus()
        End If
        If keyAscii = 0 Then e.Handled = True
    End Sub

    ''' <summary>
    ''' Same filter as the code box, except that an accepted Enter moves focus to the save button.
    ''' </summary>
    Private Sub TextBox2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox2.KeyPress
        Dim keyAscii As Short = CShort(Asc(e.KeyChar))
        If InStr(Principal.StringCadena, Chr(keyAscii)) = 0 Then
            keyAscii = 0
        Else
            If keyAscii = 13 Then cmdGrabar.Focus()
        End If
        If keyAscii = 0 Then e.Handled = True
    End Sub

    ''' <summary>
    ''' Looks up the typed code. An empty result shows "Nuevo Usuario", and "0" shows nothing. Any
    ''' other result means the code exists, so the box is cleared and refocused.
    ''' </summary>
    Private Sub TextBox1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.Validated
        Dim existe_usuario As String
        existe_usuario = Principal.funcion.Descripcion_Tabla("CODIGO_GRUPO", "GRUPO_ACCESO", "NUMGRUPO", TextBox1.Text.Trim(), Principal.EmpCodigo)
        If existe_usuario = "" Then
            Call Mensaje("Nuevo Usuario")
        Else
            If existe_usuario <> "0" Then
                Call Mensaje("Usuario ya existe")
                TextBox1.Text = ""
                TextBox1.Focus()
            End If
        End If
    End Sub

#End Region

End Class
