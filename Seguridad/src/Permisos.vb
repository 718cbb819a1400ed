' Edits the per-module permission flags of one user within the system chosen in FlatComboBox2. The
' user comes from the dtCodigo list, stepped with Anterior/Siguiente, or from a search. Label1
' shows the user's description and Label1.Tag holds the user code, which every later read and
' write uses. AsignarDataBindsGrilla loads the user's rows for that system into dtDetalle through
' objAuditoria. Clicking a flag cell toggles it through sentUsuarios and mirrors "Si"/"No" in the
' row, while the buttons act on every module of the system or on all flags of the current row. The
' gradient colours are read from an XML file beside the assembly on load and written back on
' close.
Imports System.IO
Imports System.Xml
Imports BD.Datos
Imports System.Configuration
Imports VelneLin
Imports sentUsuarios
''' <summary>
''' A Windows Forms window that paints its own gradient background and keeps the user, the grid data
''' and the bulk-action flags in form-level fields.
''' </summary>
Public Class Permisos
    Inherits System.Windows.Forms.Form
    Dim objAuditoria As New VelneLin.Auditoria
    Private sentUsuarios As New sentUsuarios.sentUsuarios
    ''' <summary>
    ''' True until VerificarDatos fills dtCodigo for the first time. After that the user list is
    ''' never reloaded while the form is open.
    ''' </summary>
    Private CargarDatos As Boolean = True
    Private ds1 As New DataSet
    Dim i As Integer
    ''' <summary>
    ''' Grid source. It starts with the schema from MakeTableDetalle and is replaced by the table
    ''' returned from each query in AsignarDataBindsGrilla.
    ''' </summary>
    Dim dtDetalle As DataTable
    ''' <summary>
    ''' User list whose CurrencyManager in BindingContext drives Anterior/Siguiente. Its CODUSUARIO
    ''' column is copied into Label1.Tag.
    ''' </summary>
    Dim dtCodigo As DataTable
    Dim dtSistema As DataTable
    Dim dtModulo As DataTable
    Dim dtDescripcion As DataTable
    Dim dt As DataTable
    Dim newRow As DataRow
    ''' <summary>
    ''' Module code shared by several handlers. Each handler assigns it immediately before its own
    ''' write, so no value carries over between handlers.
    ''' </summary>
    Dim codmodulo As Long
    ''' <summary>
    ''' Flag values for the bulk passes. cmdHabilitar sets them all to 1 and cmdGenerarModulos sets
    ''' them all to 0, then each passes them in this same order to InsertarModuloUsuario or
    ''' ModificarModuloUsuario.
    ''' </summary>
    Dim selects, inserts, updates, deletes, imprimir, vencidas, limiteCredito, descuentos, anular As Long
    ''' <summary>
    ''' Colour names kept for _Closing to write back. Only ColorChanged assigns them.
    ''' </summary>
    Private Color1, Color2 As String
#Region " Código generado por el Diseñador de Windows Forms "

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregar cualquier inicialización después de la llamada a InitializeComponent()

    End Sub

#End Region

    ''' <summary>
    ''' Repaints the form so the gradient reflects the new colour, then records both colour names
    ''' for _Closing.
    ''' </summary>
    Private Sub ColorChanged(ByVal sender As Object, ByVal e As EventArgs) Handles BottomRightColor.ColorChanged, TopLeftColor.ColorChanged
        Me.Refresh()
        Color1 = TopLeftColor.Color.Name.ToString
        Color2 = BottomRightColor.Color.Name.ToString
    End Sub

    ''' <summary>
    ''' Fills the whole client area with a diagonal gradient from TopLeftColor to BottomRightColor.
    ''' The base method is not called, so the default background is never drawn under it.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim x As System.Drawing.Brush
        ' Any drawing error is swallowed so painting never throws. If the brush constructor fails,
        ' x stays Nothing and the Finally block skips Dispose.
        Try
            x = New System.Drawing.Drawing2D.LinearGradientBrush(Me.ClientRectangle, TopLeftColor.Color, BottomRightColor.Color, System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal)
            e.Graphics.FillRectangle(x, Me.ClientRectangle)
        Catch
        Finally
            If Not x Is Nothing Then
                x.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The gradient depends on ClientRectangle, so Refresh repaints it at the new size. The grid
    ''' style is rebuilt first, and any error from that rebuild is ignored.
    ''' </summary>
    Private Sub _Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Try
            MakeStyleDetalle()
        Catch ex As Exception
        End Try
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Looks up the XML file in the folder of the executing assembly and walks the children of
    ''' configuration/Usuario. An add node whose key is the form's Name followed by "Color1" or
    ''' "Color2" sets the matching colour by name. There is no Try here, so a missing file or node
    ''' raises out of _Load.
    ''' </summary>
    Private Sub Configuraciones()

        Dim assem As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly
        Dim ubicacion As String = assem.Location
        Dim carpeta As String = ubicacion
        carpeta = Path.GetDirectoryName(ubicacion)
        ' The path is built by string concatenation with a backslash separator, relative to the
        ' assembly's folder rather than the working directory.
        Dim archivo1 As New System.IO.FileInfo(carpeta + "\OndaNet.xml")

        Dim xmlDoc As New Xml.XmlDocument

        xmlDoc.Load(archivo1.FullName)
        Dim Nodo As Xml.XmlNode

        ' Only direct children of Usuario are examined. Comment nodes and other elements are
        ' skipped by the Name = "add" test.
        For Each Nodo In xmlDoc("configuration")("Usuario")
            If Nodo.Name = "add" Then
                If ((Nodo.Attributes.GetNamedItem("key").Value) = (Me.Name.ToString & "Color1")) Then
                    TopLeftColor.Color = Color.FromName((Nodo.Attributes.GetNamedItem("value").Value.ToString))
                End If

                If ((Nodo.Attributes.GetNamedItem("key").Value) = (Me.Name.ToString & "Color2")) Then
                    BottomRightColor.Color = Color.FromName((Nodo.Attributes.GetNamedItem("value").Value.ToString))
                End If
            End If
        Next


    End Sub

    ''' <summary>
    ''' Mirrors Configuraciones on the same file and keys, but writes instead of reads. Only add
    ''' nodes that already exist are updated; a missing key is not created. The whole document is
    ''' then saved over the file. This runs on every close, including one started by Escape.
    ''' </summary>
    Private Sub _Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Dim assem As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly
        Dim ubicacion As String = assem.Location
        Dim carpeta As String = ubicacion
        carpeta = Path.GetDirectoryName(ubicacion)
        Dim archivo1 As New System.IO.FileInfo(carpeta + "\OndaNet.xml")

        Dim doc As New Xml.XmlDocument
        doc.Load(archivo1.FullName)
        Dim nodo As Xml.XmlNode

        For Each nodo In doc("configuration")("Usuario")
            If nodo.Name = "add" Then
                If ((nodo.Attributes.GetNamedItem("key").Value) = (Me.Name.ToString & "Color1")) Then
                    nodo.Attributes.GetNamedItem("value").Value = Color1
                End If

                If ((nodo.Attributes.GetNamedItem("key").Value) = (Me.Name.ToString & "Color2")) Then
                    nodo.Attributes.GetNamedItem("value").Value = Color2
                End If
            End If
        Next

        doc.Save(archivo1.FullName)

    End Sub

    ''' <summary>
    ''' Attached to the form's KeyPress in Texto. Character code 27 is Escape, which closes the
    ''' form.
    ''' </summary>
    Private Sub Salir(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)

        Dim i As Short
        i = Asc(e.KeyChar)
        If i = 27 Then
            Me.Close()
        End If

    End Sub

    ''' <summary>
    ''' Loads the user list only once, then shows the first user through AsignarDataBinds. Texto
    ''' must run first: it creates the empty dtCodigo whose rows are cleared here, and the table is
    ''' then replaced by the query result.
    ''' </summary>
    Private Sub VerificarDatos()
        If CargarDatos Then
            dtCodigo.Rows.Clear()
            dtCodigo = Me.sentUsuarios.DsRecorrerCodigo(Principal.EmpCodigo)
            Me.AsignarDataBinds()
            CargarDatos = False
        End If
    End Sub
    
    ''' <summary>
    ''' Blanks the user label, leaves the combo with no system selected and empties the grid.
    ''' Because SelectedIndex is -1, the grid query made afterward during _Load receives Nothing as
    ''' the system value.
    ''' </summary>
    Private Sub Limpiar()
        Label1.Text = ""
        FlatComboBox2.SelectedIndex = -1
        dtDetalle.Rows.Clear()
        dgDetalle.DataSource = Nothing
        dgDetalle.TableStyles.Clear()

    End Sub

    ''' <summary>
    ''' Creates the working tables and loads the systems combo before any other step touches them.
    ''' MakeTableDetalle must come first because Limpiar clears dtDetalle's rows right after.
    ''' dtSistema must exist because CargarSistemas clears it before replacing it.
    ''' </summary>
    Private Sub Texto()
        MakeTableDetalle()
        dtCodigo = New DataTable("CODIGO")
        dtDescripcion = New DataTable("DESCRIPCION")
        dtSistema = New DataTable("SISTEMA")

        ' A failure loading systems is shown in a message box and the rest of the setup still
        ' runs, leaving the combo unbound.
        Try
            CargarSistemas()
        Catch ex As Exception
            MsgBox(ex.ToString)

        End Try

        Label1.Font = New Font("Microsoft Sans Serif", 12, FontStyle.Bold)
        Label1.Font = New Font("Microsoft Sans Serif", 12, FontStyle.Bold)
        Label1.ForeColor = Color.IndianRed
        Label2.Text = "Sistema"
        cmdAnterior.Text = "<<"
        cmdSiguiente.Text = ">>"
        cmdBuscar.Text = "&Buscar"

        cmdAnterior.Font = New Font("Microsoft Sans Serif", 12, FontStyle.Bold)
        cmdSiguiente.Font = New Font("Microsoft Sans Serif", 12, FontStyle.Bold)
        cmdAnterior.ForeColor = Color.SteelBlue
        cmdSiguiente.ForeColor = Color.SteelBlue
        cmdBuscar.ForeColor = Color.SteelBlue

        Tool1.SetToolTip(cmdAnterior, "Se ubica en el registro anterior al actual")
        Tool1.SetToolTip(cmdSiguiente, "Se ubica en el siguiente registro al actual")

        ' Escape-to-close is wired here rather than with Handles. Texto is called once, from
        ' _Load, so the handler is attached once.
        AddHandler Me.KeyPress, AddressOf Salir
    End Sub


#Region " Instruccion Load "

    ''' <summary>
    ''' The order matters. Texto builds the tables, Limpiar resets the controls, Configuraciones
    ''' applies the saved colours, and VerificarDatos loads the users and shows the first one with
    ''' its grid.
    ''' </summary>
    Private Sub _Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'usamos el procedimiento existente en Principal para asignar los eventos a los controles de formularios (GotFocus)
        Principal.AsignarEventos(Me)
        'generico
        Texto()
        Limpiar()
        Configuraciones()
        VerificarDatos()

    End Sub

#End Region

#Region " Botones "

    Private Sub cmdAnterior_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAnterior.Click
        Anterior()
    End Sub

    Private Sub cmdSiguiente_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSiguiente.Click
        Siguiente()
    End Sub

    Private Sub cmdBuscar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBuscar.Click
        Buscar()
    End Sub

#End Region

#Region " Navegación "

    ''' <summary>
    ''' Steps the user list back one row and reloads the label and grid for it. Setting Position
    ''' past either end is clamped by the CurrencyManager. For example, at position 0, -= 1 leaves
    ''' it at 0 and the same user is simply reloaded.
    ''' </summary>
    Private Sub Anterior()

        VerificarDatos()
        With Me.BindingContext(dtCodigo)
            .Position -= 1
        End With
        Me.AsignarDataBinds()

    End Sub

    ''' <summary>
    ''' Same as Anterior, one row forward. At the last row (Count - 1) the position stays put.
    ''' </summary>
    Private Sub Siguiente()

        VerificarDatos()
        With Me.BindingContext(dtCodigo)
            .Position += 1
        End With
        Me.AsignarDataBinds()

    End Sub

    ''' <summary>
    ''' The code treats Campo_clave_tablas after Buscar_Tabla as the chosen user code, with 0
    ''' meaning nothing was chosen. The dtCodigo position is not moved, so a later
    ''' Anterior/Siguiente continues from the previous list position, not from the found user.
    ''' </summary>
    Private Sub Buscar()

        Buscar_Tabla("USUARIO", "DESUSUARIO", "CODUSUARIO", "CODUSUARIO", "Buscar Usuario")
        If Campo_clave_tablas <> 0 Then
            ' The search sets Tag directly because AsignarDataBindsBuscar binds only Text, and the
            ' grid query reads the user from Tag.
            Label1.Tag = Campo_clave_tablas
            AsignarDataBindsBuscar(Campo_clave_tablas)
        End If

    End Sub

    ''' <summary>
    ''' Removes every binding from the form and from Label1. The values already pushed into Tag and
    ''' Text stay on the control.
    ''' </summary>
    Private Sub LimpiarDatabinds()
        Me.DataBindings.Clear()
        Label1.DataBindings.Clear()
    End Sub

    ''' <summary>
    ''' Adding the Tag binding pushes CODUSUARIO of the current dtCodigo row into Label1.Tag, which
    ''' then selects the description row bound to Text. Both bindings are cleared straight away, so
    ''' they act as one-shot copies. Later navigation does not update the label until this runs
    ''' again.
    ''' </summary>
    Private Sub AsignarDataBinds()

        LimpiarDatabinds()
        Label1.DataBindings.Add(New Binding("Tag", dtCodigo, "CODUSUARIO"))
        dtDescripcion.Rows.Clear()
        dtDescripcion = Me.sentUsuarios.DsRecorrerDescripcion(Val(Label1.Tag))
        Label1.DataBindings.Add(New Binding("Text", dtDescripcion, "DESUSUARIO"))
        LimpiarDatabinds()
        AsignarDataBindsGrilla()

    End Sub

    ''' <summary>
    ''' Variant for a search result. The user code comes from the parameter instead of from a
    ''' dtCodigo binding, and the caller has already put it in Label1.Tag.
    ''' </summary>
    Private Sub AsignarDataBindsBuscar(ByVal parametro As Long)

        LimpiarDatabinds()
        dtDescripcion.Clear()
        dtDescripcion = Me.sentUsuarios.DsRecorrerDescripcion(parametro)
        Label1.DataBindings.Add(New Binding("Text", dtDescripcion, "DESUSUARIO"))
        LimpiarDatabinds()
        AsignarDataBindsGrilla()

    End Sub

    ''' <summary>
    ''' Reloads the grid for the user in Label1.Tag and the system in FlatComboBox2. If the query
    ''' throws, the error is shown and dtDetalle stays the old table, already emptied, so the grid
    ''' is cleared.
    ''' </summary>
    Private Sub AsignarDataBindsGrilla()
        dtDetalle.Rows.Clear()
        Try
            dtDetalle = objAuditoria.DsRecorrerModuloUsuario(Val(Label1.Tag), FlatComboBox2.SelectedValue, Principal.EmpCodigo)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ' The style is rebuilt before binding. It only takes effect when the returned table is
            ' named MODULOUSUARIO, the MappingName set in MakeStyleDetalle.
            MakeStyleDetalle()
            ' Comparing Count with Nothing means Count <> 0. With 12 rows, for example, the
            ' current cell becomes row 11, column 0, and focus moves to cmdSiguiente so no cell
            ' stays in edit.
            If dtDetalle.Rows.Count <> Nothing Then
                dgDetalle.DataSource = dtDetalle
                With dtDetalle
                    Dim numeroFilas As Integer
                    numeroFilas = .Rows.Count - 1
                    Dim celda As New DataGridCell(numeroFilas, 0)
                    dgDetalle.CurrentCell = celda
                    cmdSiguiente.Focus()
                End With
            Else
                dgDetalle.TableStyles.Clear()
                dgDetalle.DataSource = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Defines the MODULOUSUARIO schema. The grid style and the mouse handler address its columns
    ''' by these exact names. CODMODULO is the row's key and has no column style, so it stays
    ''' hidden.
    ''' </summary>
    Private Sub MakeTableDetalle()
        dtDetalle = New DataTable("MODULOUSUARIO")
        dtDetalle.Clear()

        Dim ciid_modulo As New DataColumn("CODMODULO", GetType(Long))
        Dim cides_modulo As New DataColumn("DESMODULO", GetType(String))
        Dim ciide_insert As New DataColumn("INSERTS", GetType(String))
        Dim ciide_update As New DataColumn("UPDATES", GetType(String))
        Dim ciide_delete As New DataColumn("DELETES", GetType(String))
        Dim ciide_select As New DataColumn("SELECTS", GetType(String))
        Dim ciides_print As New DataColumn("PRINTS", GetType(String))
        Dim ciide_anular As New DataColumn("ANULAR", GetType(String))
        Dim ciide_vencidas As New DataColumn("VENCIDAS", GetType(String))
        Dim ciide_limitecredito As New DataColumn("LIMITECREDITO", GetType(String))
        Dim ciide_descuentos As New DataColumn("DESCUENTOS", GetType(String))

        dtDetalle.Columns.Add(ciid_modulo)
        dtDetalle.Columns.Add(cides_modulo)
        dtDetalle.Columns.Add(ciide_insert)
        dtDetalle.Columns.Add(ciide_update)
        dtDetalle.Columns.Add(ciide_delete)
        dtDetalle.Columns.Add(ciide_select)
        dtDetalle.Columns.Add(ciides_print)
        dtDetalle.Columns.Add(ciide_anular)
        dtDetalle.Columns.Add(ciide_vencidas)
        dtDetalle.Columns.Add(ciide_limitecredito)
        dtDetalle.Columns.Add(ciide_descuentos)
    End Sub

    ''' <summary>
    ''' The displayed column order fixes the indexes dgDetalle_MouseUp relies on: 0 DESMODULO, 1
    ''' INSERTS, 2 UPDATES, 3 DELETES, 4 SELECTS, 5 PRINTS, 6 ANULAR, 7 VENCIDAS, 8 LIMITECREDITO, 9
    ''' DESCUENTOS. Reordering the blocks below changes which permission a click toggles.
    ''' </summary>
    Private Sub MakeStyleDetalle()

        Dim tablesty As New DataGridTableStyle
        tablesty.MappingName = "MODULOUSUARIO"
        tablesty.AlternatingBackColor = Color.LightGray
        ' With sorting off, a grid row index is also the dtDetalle row index. The mouse and
        ' per-row handlers index dtDetalle.Rows with the grid's row numbers.
        tablesty.AllowSorting = False
        Dim column As DataGridTextBoxColumn

        column = New DataGridTextBoxColumn
        column.MappingName = "DESMODULO"
        column.HeaderText = "Módulo"
        column.Width = 250
        column.ReadOnly = True
        tablesty.GridColumnStyles.Add(column)

        column = New DataGridTextBoxColumn
        column.MappingName = "INSERTS"
        column.HeaderText = "Insert"
        column.Width = 60
        column.ReadOnly = False
        tablesty.GridColumnStyles.Add(column)

        column = New DataGridTextBoxColumn
        column.MappingName = "UPDATES"
        column.HeaderText = "Update"
        column.Width = 60
        column.ReadOnly = False
        tablesty.GridColumnStyles.Add(column)

        column = New DataGridTextBoxColumn
        column.MappingName = "DELETES"
        column.HeaderText = "Delete"
        column.Width = 60
        column.ReadOnly = False
        tablesty.GridColumnStyles.Add(column)

        column = New DataGridTextBoxColumn
        column.MappingName = "SELECTS"
        column.HeaderText = "Select"
        column.Width = 60
        column.ReadOnly = False
        tablesty.GridColumnStyles.Add(column)

        column = New DataGridTextBoxColumn
        column.MappingName = "PRINTS"
        column.HeaderText = "Print"
        column.Width = 60
        column.ReadOnly = False
        tablesty.GridColumnStyles.Add(column)

        column = New DataGridTextBoxColumn
        column.MappingName = "ANULAR"
        column.HeaderText = "Anular"
        column.Width = 60
        column.ReadOnly = False
        tablesty.GridColumnStyles.Add(column)

        column = New DataGridTextBoxColumn
        column.MappingName = "VENCIDAS"
        column.HeaderText = "Vencidas"
        column.Width = 60
        column.ReadOnly = False
        tablesty.GridColumnStyles.Add(column)

        column = New DataGridTextBoxColumn
        column.MappingName = "LIMITECREDITO"
        column.HeaderText = "Limite de Crédito"
        column.Width = 100
        column.ReadOnly = False
        tablesty.GridColumnStyles.Add(column)

        column = New DataGridTextBoxColumn
        column.MappingName = "DESCUENTOS"
        column.HeaderText = "Descuentos"
        column.Width = 70
        column.ReadOnly = False
        tablesty.GridColumnStyles.Add(column)

        tablesty.SelectionBackColor = Color.SteelBlue
        tablesty.HeaderFont = New Font("Microsoft Sans Serif", 8, FontStyle.Bold)
        dgDetalle.TableStyles.Clear()
        dgDetalle.TableStyles.Add(tablesty)
        ' The grid as a whole is read-only, so flags cannot be typed. They change only through
        ' clicks and buttons, which write to the database first.
        dgDetalle.ReadOnly = True
        
    End Sub

    ''' <summary>
    ''' Toggles one permission of the clicked row: ht.Column picks the flag and its current
    ''' "Si"/"No" picks the new value (1 or 0). For example, a click on the Update cell of a row
    ''' showing "No" gives inser = 2, sends "[UPDATE]" with 1, and shows "Si" on success. On failure
    ''' the row keeps its old value. A click on column 0, or on a cell holding any other text,
    ''' matches no branch and does nothing.
    ''' </summary>
    Private Sub dgDetalle_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dgDetalle.MouseUp
        Try
            Dim ht As System.Windows.Forms.DataGrid.HitTestInfo

            Dim grilla As DataGrid = CType(sender, DataGrid)
            Dim escogido As Long
            Dim inser As Integer
            ht = grilla.HitTest(e.X, e.Y)
            ' Row and column come from the hit test, not from CurrentCell, so the click position
            ' alone decides the target. Headers or empty space give row -1, and the indexer below
            ' then throws the IndexOutOfRangeException that is silently caught.
            grilla.Select(ht.Row)

            inser = ht.Column
            codmodulo = dtDetalle.Rows.Item(ht.Row)("CODMODULO")

            ' And does not short-circuit, so each test reads its column even when inser points to
            ' another one. The branches are checked in column order until one matches.
            If dtDetalle.Rows.Item(ht.Row)("INSERTS") = "No" And inser = 1 Then

                escogido = 1
                If Me.sentUsuarios.ModificarModuloPermiso(codmodulo, Val(Label1.Tag), "[INSERT]", escogido, Principal.EmpCodigo) Then
                    Principal.Mensaje("Modificaciones Establecidas con éxito")
                    dtDetalle.Rows.Item(ht.Row)("INSERTS") = "Si"
                    cmdSiguiente.Focus()
                Else
                    Principal.Mensaje("Ocurrió un error al establecer las modificaciones")
                End If

            ElseIf dtDetalle.Rows.Item(ht.Row)("INSERTS") = "Si" And inser = 1 Then

                escogido = 0
                If Me.sentUsuarios.ModificarModuloPermiso(codmodulo, Val(Label1.Tag), "[INSERT]", escogido, Principal.EmpCodigo) Then
                    Principal.Mensaje("Modificaciones Establecidas con éxito")
                    dtDetalle.Rows.Item(ht.Row)("INSERTS") = "No"
                    cmdSiguiente.Focus()
                Else
                    Principal.Mensaje("Ocurrió un error al establecer las modificaciones")
                    cmdSiguiente.Focus()
                End If


            ElseIf dtDetalle.Rows.Item(ht.Row)("UPDATES") = "No" And inser = 2 Then

                escogido = 1
                If Me.sentUsuarios.ModificarModuloPermiso(codmodulo, Val(Label1.Tag), "[UPDATE]", escogido, Principal.EmpCodigo) Then
                    Principal.Mensaje("Modificaciones Establecidas con éxito")
                    dtDetalle.Rows.Item(ht.Row)("UPDATES") = "Si"
                    cmdSiguiente.Focus()
                Else
                    Principal.Mensaje("Ocurrió un error al establecer las modificaciones")
                    cmdSiguiente.Focus()
                End If

            ElseIf dtDetalle.Rows.Item(ht.Row)("UPDATES") = "Si" And inser = 2 Then

                escogido = 0
                If Me.sentUsuarios.ModificarModuloPermiso(codmodulo, Val(Label1.Tag), "[UPDATE]", escogido, Principal.EmpCodigo) Then
                    Principal.Mensaje("Modificaciones Establecidas con éxito")
                    dtDetalle.Rows.Item(ht.Row)("UPDATES") = "No"
                    cmdSiguiente.Focus()
                Else
                    Principal.Mensaje("Ocurrió un error al establecer las modificaciones")
                    cmdSiguiente.Focus()
                End If

            ElseIf dtDetalle.Rows.Item(ht.Row)("DELETES") = "No" And inser = 3 Then

                escogido = 1
                If Me.sentUsuarios.ModificarModuloPermiso(codmodulo, Val(Label1.Tag), "[DELETE]", escogido, Principal.EmpCodigo) Then
                    Principal.Mensaje("Modificaciones Establecidas con éxito")
                    dtDetalle.Rows.Item(ht.Row)("DELETES") = "Si"
                    cmdSiguiente.Focus()
                Else
                    Principal.Mensaje("Ocurrió un error al establecer las modificaciones")
                    cmdSiguiente.Focus()
                End If

            ElseIf dtDetalle.Rows.Item(ht.Row)("DELETES") = "Si" And inser = 3 Then

                escogido = 0
                If Me.sentUsuarios.ModificarModuloPermiso(codmodulo, Val(Label1.Tag), "[DELETE]", escogido, Principal.EmpCodigo) Then
                    Principal.Mensaje("Modificaciones Establecidas con éxito")
                    dtDetalle.Rows.Item(ht.Row)("DELETES") = "No"
                    cmdSiguiente.Focus()
                Else
                    Principal.Mensaje("Ocurrió un error al establecer las modificaciones")
                    cmdSiguiente.Focus()
                End If

            ElseIf dtDetalle.Rows.Item(ht.Row)("SELECTS") = "No" And inser = 4 Then

                escogido = 1
                If Me.sentUsuarios.ModificarModuloPermiso(codmodulo, Val(Label1.Tag), "[SELECT]", escogido, Principal.EmpCodigo) Then
                    Principal.Mensaje("Modificaciones Establecidas con éxito")
                    dtDetalle.Rows.Item(ht.Row)("SELECTS") = "Si"
                    cmdSiguiente.Focus()
                Else
                    Principal.Mensaje("Ocurrió un error al establecer las modificaciones")
                    cmdSiguiente.Focus()
                End If

            ElseIf dtDetalle.Rows.Item(ht.Row)("SELECTS") = "Si" And inser = 4 Then

                escogido = 0
                If Me.sentUsuarios.ModificarModuloPermiso(codmodulo, Val(Label1.Tag), "[SELECT]", escogido, Principal.EmpCodigo) Then
                    Principal.Mensaje("Modificaciones Establecidas con éxito")
                    dtDetalle.Rows.Item(ht.Row)("SELECTS") = "No"
                    cmdSiguiente.Focus()
                Else
                    Principal.Mensaje("Ocurrió un error al establecer las modificaciones")
                    cmdSiguiente.Focus()
                End If

            ElseIf dtDetalle.Rows.Item(ht.Row)("PRINTS") = "No" And inser = 5 Then

                escogido = 1
                If Me.sentUsuarios.ModificarModuloPermiso(codmodulo, Val(Label1.Tag), "[PRINT]", escogido, Principal.EmpCodigo) Then
                    Principal.Mensaje("Modificaciones Establecidas con éxito")
                    dtDetalle.Rows.Item(ht.Row)("PRINTS") = "Si"
                    cmdSiguiente.Focus()
                Else
                    Principal.Mensaje("Ocurrió un error al establecer las modificaciones")
                    cmdSiguiente.Focus()
                End If

            ElseIf dtDetalle.Rows.Item(ht.Row)("PRINTS") = "Si" And inser = 5 Then

                escogido = 0
                If Me.sentUsuarios.ModificarModuloPermiso(codmodulo, Val(Label1.Tag), "[PRINT]", escogido, Principal.EmpCodigo) Then
                    Principal.Mensaje("Modificaciones Establecidas con éxito")
                    dtDetalle.Rows.Item(ht.Row)("PRINTS") = "No"
                    cmdSiguiente.Focus()
                Else
                    Principal.Mensaje("Ocurrió un error al establecer las modificaciones")
                    cmdSiguiente.Focus()
                End If

            ElseIf dtDetalle.Rows.Item(ht.Row)("ANULAR") = "No" And inser = 6 Then

                escogido = 1
                ' The name sent for this column has no brackets, unlike
                ' Insert/Update/Delete/Select/Print. Columns 6 and 7 send "ANULAR" and "VENCIDAS",
                ' and column 9 sends "[DESC]".
                If Me.sentUsuarios.ModificarModuloPermiso(codmodulo, Val(Label1.Tag), "ANULAR", escogido, Principal.EmpCodigo) Then
                    Principal.Mensaje("Modificaciones Establecidas con éxito")
                    dtDetalle.Rows.Item(ht.Row)("ANULAR") = "Si"
                    cmdSiguiente.Focus()
                Else
                    Principal.Mensaje("Ocurrió un error al establecer las modificaciones")
                    cmdSiguiente.Focus()
                End If

            ElseIf dtDetalle.Rows.Item(ht.Row)("ANULAR") = "Si" And inser = 6 Then

                escogido = 0
                If Me.sentUsuarios.ModificarModuloPermiso(codmodulo, Val(Label1.Tag), "ANULAR", escogido, Principal.EmpCodigo) Then
                    Principal.Mensaje("Modificaciones Establecidas con éxito")
                    dtDetalle.Rows.Item(ht.Row)("ANULAR") = "No"
                    cmdSiguiente.Focus()
                Else
                    Principal.Mensaje("Ocurrió un error al establecer las modificaciones")
                    cmdSiguiente.Focus()
                End If

            ElseIf dtDetalle.Rows.Item(ht.Row)("VENCIDAS") = "No" And inser = 7 Then

                escogido = 1
                If Me.sentUsuarios.ModificarModuloPermiso(codmodulo, Val(Label1.Tag), "VENCIDAS", escogido, Principal.EmpCodigo) Then
                    Principal.Mensaje("Modificaciones Establecidas con éxito")
                    dtDetalle.Rows.Item(ht.Row)("VENCIDAS") = "Si"
                    cmdSiguiente.Focus()
                Else
                    Principal.Mensaje("Ocurrió un error al establecer las modificaciones")
                    cmdSiguiente.Focus()
                End If

            ElseIf dtDetalle.Rows.Item(ht.Row)("VENCIDAS") = "Si" And inser = 7 Then

                escogido = 0
                If Me.sentUsuarios.ModificarModuloPermiso(codmodulo, Val(Label1.Tag), "VENCIDAS", escogido, Principal.EmpCodigo) Then
                    Principal.Mensaje("Modificaciones Establecidas con éxito")
                    dtDetalle.Rows.Item(ht.Row)("VENCIDAS") = "No"
                    cmdSiguiente.Focus()
                Else
                    Principal.Mensaje("Ocurrió un error al establecer las modificaciones")
                    cmdSiguiente.Focus()
                End If

            ElseIf dtDetalle.Rows.Item(ht.Row)("LIMITECREDITO") = "No" And inser = 8 Then
                'Modificar Datos 
                escogido = 1
                If Me.sentUsuarios.ModificarModuloPermiso(codmodulo, Val(Label1.Tag), "[LIMITECREDITO]", escogido, Principal.EmpCodigo) Then
                    Principal.Mensaje("Modificaciones Establecidas con éxito")
                    dtDetalle.Rows.Item(ht.Row)("LIMITECREDITO") = "Si"
                    cmdSiguiente.Focus()
                Else
                    Principal.Mensaje("Ocurrió un error al establecer las modificaciones")
                    cmdSiguiente.Focus()
                End If

            ElseIf dtDetalle.Rows.Item(ht.Row)("LIMITECREDITO") = "Si" And inser = 8 Then

                escogido = 0
                If Me.sentUsuarios.ModificarModuloPermiso(codmodulo, Val(Label1.Tag), "[LIMITECREDITO]", escogido, Principal.EmpCodigo) Then
                    Principal.Mensaje("Modificaciones Establecidas con éxito")
                    dtDetalle.Rows.Item(ht.Row)("LIMITECREDITO") = "No"
                    cmdSiguiente.Focus()
                Else
                    Principal.Mensaje("Ocurrió un error al establecer las modificaciones")
                    cmdSiguiente.Focus()
                End If

            ElseIf dtDetalle.Rows.Item(ht.Row)("DESCUENTOS") = "No" And inser = 9 Then

                escogido = 1
                If Me.sentUsuarios.ModificarModuloPermiso(codmodulo, Val(Label1.Tag), "[DESC]", escogido, Principal.EmpCodigo) Then
                    Principal.Mensaje("Modificaciones Establecidas con éxito")
                    dtDetalle.Rows.Item(ht.Row)("DESCUENTOS") = "Si"
                    cmdSiguiente.Focus()
                Else
                    Principal.Mensaje("Ocurrió un error al establecer las modificaciones")
                    cmdSiguiente.Focus()
                End If

            ElseIf dtDetalle.Rows.Item(ht.Row)("DESCUENTOS") = "Si" And inser = 9 Then

                escogido = 0
                If Me.sentUsuarios.ModificarModuloPermiso(codmodulo, Val(Label1.Tag), "[DESC]", escogido, Principal.EmpCodigo) Then
                    Principal.Mensaje("Modificaciones Establecidas con éxito")
                    dtDetalle.Rows.Item(ht.Row)("DESCUENTOS") = "No"
                    cmdSiguiente.Focus()
                Else
                    Principal.Mensaje("Ocurrió un error al establecer las modificaciones")
                    cmdSiguiente.Focus()
                End If

            End If
        Catch ex As IndexOutOfRangeException
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
        End Try
    End Sub

    Private Sub dgDetalle_Scroll(ByVal sender As Object, ByVal e As System.EventArgs)
        cmdSiguiente.Focus()
    End Sub

    ''' <summary>
    ''' Loads the modules of the selected system for Principal.EmpCodigo. On error the message is
    ''' shown and dtModulo stays the empty table created here, so the bulk loops that call this do
    ''' nothing.
    ''' </summary>
    Private Sub LLenarModulos()
        dtModulo = New DataTable("MODULO")
        dtModulo.Rows.Clear()
        Try
            dtModulo = objAuditoria.DsModulos(FlatComboBox2.SelectedValue, Principal.EmpCodigo)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally

        End Try
    End Sub
    ''' <summary>
    ''' DataSource is assigned before ValueMember and DisplayMember. The returned table must have
    ''' CODIGO and DESCRIPCION columns, and CODIGO becomes the SelectedValue used by every
    ''' system-scoped query.
    ''' </summary>
    Private Sub CargarSistemas()
        dtSistema.Rows.Clear()
        dtSistema = objAuditoria.DsSistemas(Principal.EmpCodigo)
        FlatComboBox2.DataSource = dtSistema
        FlatComboBox2.ValueMember = "CODIGO"
        FlatComboBox2.DisplayMember = "DESCRIPCION"


    End Sub

    ''' <summary>
    ''' SelectionChangeCommitted fires only on a user choice, not when code sets SelectedIndex. The
    ''' reset in Limpiar therefore does not reload the grid.
    ''' </summary>
    Private Sub FlatComboBox2_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs) Handles FlatComboBox2.SelectionChangeCommitted
        AsignarDataBindsGrilla()
    End Sub

    ''' <summary>
    ''' Grants everything for every module of the selected system. A module that already has a user
    ''' row has all nine flags updated to 1, and any other module gets a new row with all flags at
    ''' 1. For example, with three modules of which one exists, there is one update, two inserts and
    ''' three messages. The grid is reloaded at the end.
    ''' </summary>
    Private Sub cmdHabilitar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdHabilitar.Click
        selects = 1
        inserts = 1
        updates = 1
        deletes = 1
        imprimir = 1
        vencidas = 1
        limiteCredito = 1
        descuentos = 1
        anular = 1
        LLenarModulos()
        Dim i As Integer
        Dim existe As Long
        For i = 0 To dtModulo.Rows.Count - 1 Step 1
            codmodulo = dtModulo.Rows(i)("CODIGO")
            existe = sentUsuarios.ExisteModuloUsuario(Val(FlatComboBox2.SelectedValue), Label1.Tag, codmodulo, Principal.EmpCodigo)

            ' A Long compared with Nothing is a test against 0, so any non-zero result from
            ' ExisteModuloUsuario counts as an existing row.
            If existe <> Nothing Then
                If Me.sentUsuarios.ModificarModuloUsuario(codmodulo, Val(Label1.Tag), selects, inserts, updates, deletes, imprimir, vencidas, limiteCredito, descuentos, anular, Principal.EmpCodigo) Then
                    Principal.Mensaje("Modificaciones Establecidas con éxito")
                Else
                    Principal.Mensaje("Ocurrió un error al establecer las modificaciones")
                End If
            Else
                If Me.sentUsuarios.InsertarModuloUsuario(codmodulo, Label1.Tag, selects, inserts, updates, deletes, imprimir, vencidas, limiteCredito, descuentos, anular, Principal.EmpCodigo) Then
                    Principal.Mensaje("Regristro grabado con éxito")
                Else
                    Principal.Mensaje("El registro no fue grabado")
                End If
            End If
        Next
        AsignarDataBindsGrilla()
    End Sub

    ''' <summary>
    ''' Removes the user's row for each module of the system that has one. Modules without a row are
    ''' skipped, and no flags are written.
    ''' </summary>
    Private Sub cmdDeshabilitar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDeshabilitar.Click
        LLenarModulos()
        Dim i As Integer
        Dim existe As Long
        Dim codigo As Long
        For i = 0 To dtModulo.Rows.Count - 1 Step 1
            codigo = dtModulo.Rows(i)("CODIGO")
            existe = sentUsuarios.ExisteModuloUsuario(Val(FlatComboBox2.SelectedValue), Label1.Tag, codigo, Principal.EmpCodigo)
            If existe <> Nothing Then
                If Me.sentUsuarios.EliminarModuloUsuario(Label1.Tag, codigo, Principal.EmpCodigo) Then
                    Principal.Mensaje("Modificaciones Establecidas con éxito")
                Else
                    Principal.Mensaje("Ocurrió un error al establecer las modificaciones")
                End If
            End If
        Next
        AsignarDataBindsGrilla()
    End Sub

    ''' <summary>
    ''' Creates the missing user rows for the system's modules with all flags at 0. Unlike
    ''' cmdHabilitar, it leaves existing rows and their flags untouched, so it can be run repeatedly
    ''' without changing granted permissions.
    ''' </summary>
    Private Sub cmdGenerarModulos_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cdmGenerarModulos.Click
        selects = 0
        inserts = 0
        updates = 0
        deletes = 0
        imprimir = 0
        vencidas = 0
        limiteCredito = 0
        descuentos = 0
        anular = 0
        LLenarModulos()
        Dim i As Integer
        Dim existe As Long

        For i = 0 To dtModulo.Rows.Count - 1 Step 1
            codmodulo = dtModulo.Rows(i)("CODIGO")
            existe = sentUsuarios.ExisteModuloUsuario(Val(FlatComboBox2.SelectedValue), Label1.Tag, codmodulo, Principal.EmpCodigo)

            If existe = Nothing Then
                If Me.sentUsuarios.InsertarModuloUsuario(codmodulo, Label1.Tag, selects, inserts, updates, deletes, imprimir, vencidas, limiteCredito, descuentos, anular, Principal.EmpCodigo) Then
                    Principal.Mensaje("Regristro grabado con éxito")
                Else
                    Principal.Mensaje("El registro no fue grabado")
                End If
            End If
        Next
        AsignarDataBindsGrilla()
    End Sub

    ''' <summary>
    ''' Runs only when a system is selected. The chosen module code is matched against CODMODULO in
    ''' dtDetalle, and the matching grid row becomes current and selected. If the module has no row
    ''' for this user, the grid is left as it was.
    ''' </summary>
    Private Sub cmdBuscarModulo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdBuscarModulo.Click
        If Val(FlatComboBox2.SelectedValue) <> 0 Then
            Buscar_Tabla("MODULOS", "DESMODULO", "CODMODULO", "CODMODULO", "Buscar Módulo", "CODSISTEMAS = " & Val(FlatComboBox2.SelectedValue) & "  AND CODEMPRESA = ")
            If Campo_clave_tablas <> 0 Then
                ' The loop uses the form-level field i as its counter and does not stop at the
                ' first match. With duplicate codes, the last match ends up current.
                For i = 0 To dtDetalle.Rows.Count - 1 Step 1
                    If dtDetalle.Rows.Item(i)("CODMODULO") = Campo_clave_tablas Then
                        dgDetalle.UnSelect(dgDetalle.CurrentRowIndex)
                        Dim celda As New DataGridCell(i, 0)
                        dgDetalle.CurrentCell = celda
                        dgDetalle.Select(i)
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets all nine flags of the current grid row to 1 in one ModificarModuloUsuario call. The
    ''' displayed row is updated only after that call succeeds. CurrentRowIndex is -1 when the grid
    ''' has no rows, and then nothing happens. The row must already exist in the database, since
    ''' only the update method is called.
    ''' </summary>
    Private Sub cmdHabilitarModulo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdHabilitarModulo.Click
        If dgDetalle.CurrentRowIndex <> -1 Then

            Dim escogido As Integer = 1
            codmodulo = dtDetalle.Rows.Item(dgDetalle.CurrentRowIndex)("CODMODULO")

            If Me.sentUsuarios.ModificarModuloUsuario(codmodulo, Val(Label1.Tag), escogido, escogido, escogido, escogido, escogido, escogido, escogido, escogido, escogido, Principal.EmpCodigo) Then
                Principal.Mensaje("Modificaciones Establecidas con éxito")
                dtDetalle.Rows.Item(dgDetalle.CurrentRowIndex)("INSERTS") = "Si"
                dtDetalle.Rows.Item(dgDetalle.CurrentRowIndex)("UPDATES") = "Si"
                dtDetalle.Rows.Item(dgDetalle.CurrentRowIndex)("DELETES") = "Si"
                dtDetalle.Rows.Item(dgDetalle.CurrentRowIndex)("SELECTS") = "Si"
                dtDetalle.Rows.Item(dgDetalle.CurrentRowIndex)("PRINTS") = "Si"
                dtDetalle.Rows.Item(dgDetalle.CurrentRowIndex)("ANULAR") = "Si"
                dtDetalle.Rows.Item(dgDetalle.CurrentRowIndex)("VENCIDAS") = "Si"
                dtDetalle.Rows.Item(dgDetalle.CurrentRowIndex)("LIMITECREDITO") = "Si"
                dtDetalle.Rows.Item(dgDetalle.CurrentRowIndex)("DESCUENTOS") = "Si"
                cmdSiguiente.Focus()
            Else
                Principal.Mensaje("Ocurrió un error al establecer las modificaciones")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirror of cmdHabilitarModulo_Click with 0. All nine flags of the current row are cleared in
    ''' one call, and the row then shows "No" everywhere.
    ''' </summary>
    Private Sub cdmDeshabilitarModulo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cdmDeshabilitarModulo.Click
        If dgDetalle.CurrentRowIndex <> -1 Then

            Dim escogido As Integer = 0
            codmodulo = dtDetalle.Rows.Item(dgDetalle.CurrentRowIndex)("CODMODULO")

            If Me.sentUsuarios.ModificarModuloUsuario(codmodulo, Val(Label1.Tag), escogido, escogido, escogido, escogido, escogido, escogido, escogido, escogido, escogido, Principal.EmpCodigo) Then
                Principal.Mensaje("Modificaciones Establecidas con éxito")
                dtDetalle.Rows.Item(dgDetalle.CurrentRowIndex)("INSERTS") = "No"
                dtDetalle.Rows.Item(dgDetalle.CurrentRowIndex)("UPDATES") = "No"
                dtDetalle.Rows.Item(dgDetalle.CurrentRowIndex)("DELETES") = "No"
                dtDetalle.Rows.Item(dgDetalle.CurrentRowIndex)("SELECTS") = "No"
                dtDetalle.Rows.Item(dgDetalle.CurrentRowIndex)("PRINTS") = "No"
                dtDetalle.Rows.Item(dgDetalle.CurrentRowIndex)("ANULAR") = "No"
                dtDetalle.Rows.Item(dgDetalle.CurrentRowIndex)("VENCIDAS") = "No"
                dtDetalle.Rows.Item(dgDetalle.CurrentRowIndex)("LIMITECREDITO") = "No"
                dtDetalle.Rows.Item(dgDetalle.CurrentRowIndex)("DESCUENTOS") = "No"
                cmdSiguiente.Focus()
            Else
                Principal.Mensaje("Ocurrió un error al establecer las modificaciones")
            End If
        End If
    End Sub

    ''' <summary>
    ''' After the grid scrolls, focus moves to cmdSiguiente so no grid cell stays focused.
    ''' </summary>
    Private Sub dgDetalle_Scroll1(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDetalle.Scroll
        cmdSiguiente.Focus()
    End Sub

#End Region

End Class
