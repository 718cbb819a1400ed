Imports System.Drawing.Drawing2D
Imports SentConfiguracion.Configuracion
Imports TextConta.ConvNumeros
Imports System.Drawing.Printing
Imports System.Xml
Imports System.IO
Imports System.ComponentModel
Imports BD.Datos
Imports SentBackup.bkup
Imports Reportes.Documentos
''' <summary>
''' Form that sets, for the group shown in Label1 and the system chosen in FlatComboBox2, which
''' modules the group may use and with which rights. Rights are shown in the grid as "Si"/"No" and
''' stored as 1/0.
''' </summary>
Public Class PermisosGrupo

    'creamos los objetos
    Private objAuditoria As New VelneLin.Auditoria
    Private SentGrupos As New SentGrupoUsuario.GrupoUsuario
    Private sentUsuarios As New sentUsuarios.sentUsuarios
    Private CargarDatos As Boolean = True
    Private ds1 As New DataSet
    Dim i As Integer
    Dim dtDetalle As DataTable
    Dim dtCodigo As DataTable
    Dim dtSistema As DataTable
    Dim dtModulo As DataTable
    Dim dtDescripcion As DataTable
    Dim dt As DataTable
    Dim newRow As DataRow
    ''' <summary>
    ''' These fields are shared by several handlers. The bulk buttons set them to 1 or 0 before
    ''' their loops, and cmdUsuGrupo overwrites them for each module.
    ''' </summary>
    Dim codmodulo, selects, inserts, updates, deletes, imprimir, vencidas, limiteCredito, descuentos, anular As Long
    Dim Color1, Color2, codUsuarioGrupo As String

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

    End Sub

    Private Sub ColorChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TopLeftColor.ColorChanged, BottomRightColor.ColorChanged
        Me.Refresh()
        ' The color names are kept so _Closing can write them to the XML file.
        Me.Color1 = Me.TopLeftColor.Color().Name.ToString()
        Me.Color2 = Me.BottomRightColor.Color().Name.ToString()
    End Sub
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim aBrush As Brush
        Try


            ' LinearGradientBrush throws when the client area has zero width or height, for
            ' example while minimized. The Catch skips painting then, and aBrush stays Nothing.
            aBrush = New LinearGradientBrush(Me.ClientRectangle, TopLeftColor.Color, BottomRightColor.Color, LinearGradientMode.ForwardDiagonal)
            e.Graphics.FillRectangle(aBrush, Me.ClientRectangle)
        Catch
        Finally
            ' aBrush is Nothing when the constructor failed, so it is disposed only if it was
            ' created.
            If (Not aBrush Is Nothing) Then
                aBrush.Dispose()
            End If
        End Try
    End Sub
    Private Sub _Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize


        Try

            ' ajustamos el estilo de la grilla de busqueda
            Call MakeStyleDetalle()
        Catch ex As Exception
        End Try
        ' Refresh repaints the gradient over the new size.
        Me.Refresh()
    End Sub
    Private Sub Configuraciones()


        ' con esta clase sabremos en donde se encuentra el assembly
        Dim appAssembly As Reflection.Assembly = Reflection.Assembly.GetExecutingAssembly
        Dim rutAppConfig As String = appAssembly.Location

        ' extraemos solo el path
        Dim caminoAppConfig As String = rutAppConfig
        caminoAppConfig = System.IO.Path.GetDirectoryName(rutAppConfig)

        ' una vez que tenemos el path exacto, creamos un fileinfo
        Dim fi As New FileInfo(caminoAppConfig & "\ElriVo.xml")

        ' creamos un contenedor de documentos xml
        Dim doc1 As New Xml.XmlDocument

        ' y cargamos dentro del contenedor el archivo xml
        doc1.Load(fi.FullName)

        ' Only "add" nodes under configuration/Usuario are read. The keys are MadreColor1 and
        ' MadreColor2, and their values are turned into colors with Color.FromName.
        For Each hijo As XmlNode In doc1("configuration")("Usuario")
            If hijo.Name = "add" Then
                If hijo.Attributes.GetNamedItem("key").Value = "MadreColor1" Then
                    TopLeftColor.Color = System.Drawing.Color.FromName(hijo.Attributes.GetNamedItem("value").Value.ToString())
                End If
                If hijo.Attributes.GetNamedItem("key").Value = "MadreColor2" Then
                    BottomRightColor.Color = System.Drawing.Color.FromName(hijo.Attributes.GetNamedItem("value").Value.ToString())
                End If


            End If
        Next

    End Sub
    Private Sub _Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

        ' con esta clase sabremos en donde se encuentra el assembly
        Dim appAssembly As Reflection.Assembly = Reflection.Assembly.GetExecutingAssembly
        Dim rutAppConfig As String = appAssembly.Location

        ' extraemos solo el path
        Dim caminoAppConfig As String = rutAppConfig
        caminoAppConfig = System.IO.Path.GetDirectoryName(rutAppConfig)

        ' una vez que tenemos el path exacto, creamos un fileinfo
        Dim fi As New FileInfo(caminoAppConfig & "\ElriVo.xml")

        ' creamos un contenedor de documentos xml
        Dim doc1 As New Xml.XmlDocument

        ' y cargamos dentro del contenedor el archivo xml
        doc1.Load(fi.FullName)

        For Each hijo As XmlNode In doc1("configuration")("Usuario")
            If hijo.Name = "add" Then
                ' The keys written here are built from the form name, for example
                ' "PermisosGrupoColor1" and "PermisosGrupoColor2". Only keys that already exist in
                ' the file are changed, and no nodes are added.
                If hijo.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color1" Then
                    hijo.Attributes.GetNamedItem("value").Value = Color1
                End If
                If hijo.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color2" Then
                    hijo.Attributes.GetNamedItem("value").Value = Color2
                End If
            End If
        Next

        ' This rewrites the whole file next to the assembly every time the form closes.
        doc1.Save(fi.FullName)

    End Sub
    Private Sub Salir(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        'controla la tecla Esc
        Dim AsciiKey As Short = Asc(e.KeyChar)
        ' 27 is Esc. KeyPreview is True in the designer, so the form sees the key even when a
        ' child control has focus.
        If AsciiKey = 27 Then
            Me.Close()
        End If
    End Sub
    Private Sub VerificarDatos()
        ' This runs only the first time, because CargarDatos is then set to False. Later calls
        ' from Anterior and Siguiente do nothing, so new groups are not picked up while the form
        ' is open.
        If CargarDatos = True Then

            ' Se debe hacer con la primera tabla que utilizamos para recorrer
            dtCodigo.Rows.Clear()
            dtCodigo = SentGrupos.DsRecorrerCodigo(EmpCodigo)

            ' los datos se asignan unicamente la primera vez que se carga el formulario
            ' automaticamente la vez que se carga el formulario debe encontrar un Text a mostrar
            ' es necesario tener aunque sea un registro para evitar el error
            Call AsignarDataBinds()

            ' Se pone fuera de foco la carga de datos
            CargarDatos = False

        End If
    End Sub
    Private Sub Limpiar()
        ' Se limpiar todos los datos que se van a utilizar en el formulario y como estan asociados a la fuente
        ' no as preciso limpiar la fuente
        Label1.Text = ""
        ' With SelectedIndex at -1, SelectedValue is Nothing until a system is picked. Val of it
        ' is 0, so cmdBuscarModulo does nothing.
        FlatComboBox2.SelectedIndex = -1
        Me.dtDetalle.Rows.Clear()
        Me.dgDetalle.DataSource = Nothing
        Me.dgDetalle.TableStyles.Clear()
        Me.Refresh()


    End Sub
    Private Sub Texto()

        ' construimos las tabla para el detalle
        Call MakeTableDetalle()
        ' definimos los tablas que vamos a utilizar para consultar informacion
        dtCodigo = New DataTable("CODIGO")
        dtDescripcion = New DataTable("DESCRIPCION")
        dtSistema = New DataTable("SISTEMA")

        Try

            ' If loading the systems fails, the combo stays empty and the error is shown.
            Call CargarSistemas()
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

        Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)

        Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Label1.ForeColor = System.Drawing.Color.IndianRed

        ' le cambiamos el nombre a las etiquetas
        Label2.Text = "Sistema"
        cmdAnterior.Text = "<<"
        cmdSiguiente.Text = ">>"
        cmdBuscar.Text = "&Buscar"


        ' Establecemos el estilo de los botones 
        cmdAnterior.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        cmdSiguiente.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        cmdAnterior.ForeColor = System.Drawing.Color.SteelBlue
        cmdSiguiente.ForeColor = System.Drawing.Color.SteelBlue
        cmdBuscar.ForeColor = System.Drawing.Color.SteelBlue

        ' esto hay que llevarlo a la configuracion del sistema
        Tool1.SetToolTip(Me.cmdAnterior, "Se ubica en el registro anterior al actual")
        Tool1.SetToolTip(Me.cmdSiguiente, "Se ubica en el siguiente registro al actual")

        ' The handler is added once, from _Load.
        AddHandler KeyPress, New KeyPressEventHandler(AddressOf Salir)

    End Sub
    ''' <summary>
    ''' Order matters here. Texto creates dtDetalle and dtCodigo, Limpiar then clears dtDetalle, and
    ''' VerificarDatos fills dtCodigo. Calling these in another order uses tables that do not exist
    ''' yet.
    ''' </summary>
    Private Sub _Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Call AsignarEventos(Me)

        ' estableciendo los Textos para cada Boton y etiqueta

        'esta funcion asigna todos los Textos dependiendo de las etiquetas de los Controles
        Call Texto()
        ' esta funcion se utiliza para limpiar los datos al momento de cargar el Formulario
        Call Limpiar()
        ' llama al sub que carga los colores para el formulario
        Call Configuraciones()

        ' esto se hace la unica vez que se carga el formulario para crear el datasource y obtener los datos de acuerdo con
        ' lo que se establece en la funcion AsignarDataBinds y que dependera del formulario en particular
        Call VerificarDatos()

    End Sub
    Private Sub cmdAnterior_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAnterior.Click
        Call Anterior()
    End Sub
    Private Sub cmdSiguiente_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSiguiente.Click
        Call Siguiente()
    End Sub
    Private Sub cmdBuscar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBuscar.Click
        Call Buscar()
    End Sub
    Private Sub Anterior()
        ' se verifica si ya existe el datasource
        Call VerificarDatos()
        ' movemos el BindingManagerBase de acuerdo con la tabla con la que llenamos los datos
        Me.BindingContext(dtCodigo).Position -= 1

        'se llama al sub que asocia los datos
        Call AsignarDataBinds()

    End Sub
    Private Sub Siguiente()
        ' se verifica si ya existe el datasource
        Call VerificarDatos()
        ' movemos el BindingManagerBase de acuerdo con la tabla con la que llenamos los datos
        Me.BindingContext(dtCodigo).Position += 1

        'se llama al sub que asocia los datos
        Call AsignarDataBinds()

    End Sub
    Private Sub Buscar()

        ' se crea un datatable y se llama a la funcion buscar tablas del modulo buscador
        Call Buscar_Tabla("GRUPO_ACCESO", "DESCRIPCION", "CODIGO_GRUPO", "NUMGRUPO", "Buscar Grupo de Usuarios", "", "", "", "", "", "", "", "", "", "", "", "")

        ' si trajo algo el datatable entonces busca la información

        If Campo_clave_tablas <> 0 Then
            Label1.Tag = Campo_clave_tablas
            Call AsignarDataBindsBuscar(Campo_clave_tablas)
        End If

    End Sub
    Private Sub LimpiarDatabinds()
        Me.DataBindings.Clear()
        Label1.DataBindings.Clear()

    End Sub
    Private Sub AsignarDataBinds()

        Call LimpiarDatabinds()

        ' Label1.Tag holds the current group code that every action reads with Val(Label1.Tag).
        ' The bindings are cleared again further down, and the label keeps the last pushed Tag and
        ' Text. Because of that, moving the position does not update the label until this method
        ' runs again.
        Label1.DataBindings.Add(New Binding("Tag", dtCodigo, "CODIGO_GRUPO"))

        ' ahora le vamos a pasar al datatable dtSelect el string que hace la consulta con el parametro que
        ' tenemos en el control 
        ' cada vez que asignamos datos tenemos que refrescar primero la tabla utilizada
        dtDescripcion.Rows.Clear()
        ' This reads Tag right after the binding is added, so it gets the code of the row at the
        ' current position of dtCodigo.
        dtDescripcion = SentGrupos.DsRecorrerDescripcion(Val(Label1.Tag))

        ' ahora asociamos los datos del datatable utilizado a las etiquetas que necesitamos
        Label1.DataBindings.Add(New Binding("Text", dtDescripcion, "DESCRIPCION"))

        'se limpian los datasource para que aparezcan los datos con el DataGrid
        Call LimpiarDatabinds()

        ' ahora asociamos los datos de la grilla, ya que no es necesario limpiarla en esta función
        Call AsignarDataBindsGrilla()

    End Sub
    Private Sub AsignarDataBindsBuscar(ByVal parametro As Long)

        ' con esta rutina ahora si es necesario limpiar las fuentes de datos, ya que el parametro
        ' que vamos a pasar si ha cambiado y los datatable tienen un parametro anterior
        ' después de limpiar los DataBinds es necesario refrescar la fuente de datos
        Call LimpiarDatabinds()
        ' The earlier description table is emptied before it is replaced with the one for the new
        ' code.
        dtDescripcion.Clear()
        dtDescripcion = SentGrupos.DsRecorrerDescripcion(parametro)

        ' ahora asociamos los datos del datatable utilizado a las etiquetas que necesitamos
        Label1.DataBindings.Add(New Binding("Text", dtDescripcion, "DESCRIPCION"))

        ' después de refrescar la fuente de datos es necesario limpiar la fuente para evitar errores
        Call LimpiarDatabinds()

        ' ahora asociamos los datos de la grilla, ya que no es necesario limpiarla en esta función
        Call AsignarDataBindsGrilla()


    End Sub
    Private Sub AsignarDataBindsGrilla()

        ' primero limpiamos la tabla que contiene los datos 
        Me.dtDetalle.Rows.Clear()

        ' ahora ya podemos recorrer la tabla con el parametro actual
        Try
            ' Se recorren los modulos con su respectivo sistema que tiene el grupo 
            ' la función recibe el codigo del grupo, el sistema seleccionado y el codigo de la empresa 
            dtDetalle = objAuditoria.DsRecorrerModuloGrupo(Val(Label1.Tag), Me.FlatComboBox2.SelectedValue, EmpCodigo)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally

            ' ajustamos el estilo de la grilla de busqueda
            Call MakeStyleDetalle()

            ' ahora verificamos si hay filas en la tabla
            ' y ajustamos el estilo de la grilla
            If dtDetalle.Rows.Count <> 0 Then

                ' luego le asociamos la fuente de datos
                Me.dgDetalle.DataSource = dtDetalle

                Dim i As Integer = dtDetalle.Rows.Count - 1

                ' ahora situamos la celda activa en la última fila y la columna 1
                Dim myDataGridCell As New DataGridCell(i, 1)
                dgDetalle.CurrentCell = myDataGridCell

                ' Focus is moved off the grid after loading, as it is after each toggle.
                Me.cmdSiguiente.Focus()
            Else
                ' With no rows, the grid is left with no source and no style.
                Me.dgDetalle.TableStyles.Clear()
                Me.dgDetalle.DataSource = Nothing
            End If

        End Try

    End Sub
    Private Sub MakeTableDetalle()
        ' The table name must match the MappingName in MakeStyleDetalle. The column names must
        ' match those read in dgDetalle_MouseUp and the bulk buttons, and the rights columns hold
        ' "Si"/"No" text.
        Me.dtDetalle = New DataTable("MODULOUSUARIO")
        dtDetalle.Clear()
        'CREAMOS LA TABLA
        'asignamos Textos a las columnas del DataTable
        'creamos para ello un DataColumn por cada una de ellas

        Dim Column1 As New DataColumn("CODMODULO", GetType(System.Int64))
        Dim Column2 As New DataColumn("DESMODULO", GetType(System.String))
        Dim Column3 As New DataColumn("INSERTS", GetType(System.String))
        Dim Column4 As New DataColumn("UPDATES", GetType(System.String))
        Dim Column5 As New DataColumn("DELETES", GetType(System.String))
        Dim Column6 As New DataColumn("SELECTS", GetType(System.String))
        Dim Column7 As New DataColumn("PRINTS", GetType(System.String))
        Dim Column8 As New DataColumn("ANULAR", GetType(System.String))
        Dim Column9 As New DataColumn("VENCIDAS", GetType(System.String))
        Dim Column10 As New DataColumn("LIMITECREDITO", GetType(System.String))
        Dim Column11 As New DataColumn("DESCUENTOS", GetType(System.String))

        ' Añadimos la columna al DataTable 
        dtDetalle.Columns.Add(Column1)
        dtDetalle.Columns.Add(Column2)
        dtDetalle.Columns.Add(Column3)
        dtDetalle.Columns.Add(Column4)
        dtDetalle.Columns.Add(Column5)
        dtDetalle.Columns.Add(Column6)
        dtDetalle.Columns.Add(Column7)
        dtDetalle.Columns.Add(Column8)
        dtDetalle.Columns.Add(Column9)
        dtDetalle.Columns.Add(Column10)
        dtDetalle.Columns.Add(Column11)

    End Sub
    Private Sub MakeStyleDetalle()
        ' armamos un estilo para la grilla 
        Dim styleDetalle As New DataGridTableStyle
        Dim StyleColumn As DataGridTextBoxColumn
        ' Creamos y establecemos el nombre de la tabla al cual se asocia el estilo
        styleDetalle.MappingName = "MODULOUSUARIO"
        'color de fondo del estilo de la grilla
        styleDetalle.AlternatingBackColor = Color.LightGray

        ' que no permita ordenar las columnas
        styleDetalle.AllowSorting = False

        ' Creamos el estilo de las columnas del DataTable
        ' Creamos el estilo a la columna
        StyleColumn = New DataGridTextBoxColumn
        StyleColumn.MappingName = "DESMODULO"
        StyleColumn.HeaderText = "Módulo"
        StyleColumn.Width = 250
        StyleColumn.ReadOnly = True
        ' añadimos esta columna al estilo
        styleDetalle.GridColumnStyles.Add(StyleColumn)

        ' ahora hacemos con la columna 2
        StyleColumn = New DataGridTextBoxColumn
        StyleColumn.MappingName = "INSERTS"
        StyleColumn.HeaderText = "Insert"
        StyleColumn.Width = 60
        StyleColumn.ReadOnly = False
        ' añadimos esta columna al estilo
        styleDetalle.GridColumnStyles.Add(StyleColumn)

        ' ahora hacemos con la columna 3
        StyleColumn = New DataGridTextBoxColumn
        StyleColumn.MappingName = "UPDATES"
        StyleColumn.HeaderText = "Update"
        StyleColumn.Width = 60
        StyleColumn.ReadOnly = False
        ' añadimos esta columna al estilo
        styleDetalle.GridColumnStyles.Add(StyleColumn)

        ' ahora hacemos con la columna  deletes
        StyleColumn = New DataGridTextBoxColumn
        StyleColumn.MappingName = "DELETES"
        StyleColumn.HeaderText = "Delete"
        StyleColumn.Width = 60
        StyleColumn.ReadOnly = False
        ' añadimos esta columna al estilo
        styleDetalle.GridColumnStyles.Add(StyleColumn)

        ' ahora hacemos con la columna selects
        StyleColumn = New DataGridTextBoxColumn
        StyleColumn.MappingName = "SELECTS"
        StyleColumn.HeaderText = "Select"
        StyleColumn.Width = 60
        StyleColumn.ReadOnly = False
        ' añadimos esta columna al estilo
        styleDetalle.GridColumnStyles.Add(StyleColumn)

        ' ahora hacemos con la columna print
        StyleColumn = New DataGridTextBoxColumn
        StyleColumn.MappingName = "PRINTS"
        StyleColumn.HeaderText = "Print"
        StyleColumn.Width = 60
        StyleColumn.ReadOnly = False
        ' añadimos esta columna al estilo
        styleDetalle.GridColumnStyles.Add(StyleColumn)

        ' ahora hacemos con la columna ANULAR
        StyleColumn = New DataGridTextBoxColumn
        StyleColumn.MappingName = "ANULAR"
        StyleColumn.HeaderText = "Anular"
        StyleColumn.Width = 60
        StyleColumn.ReadOnly = False
        ' añadimos esta columna al estilo
        styleDetalle.GridColumnStyles.Add(StyleColumn)

        ' ahora hacemos con la columna Vencidas
        StyleColumn = New DataGridTextBoxColumn
        StyleColumn.MappingName = "VENCIDAS"
        StyleColumn.HeaderText = "Vencidas"
        StyleColumn.Width = 60
        StyleColumn.ReadOnly = False
        ' añadimos esta columna al estilo
        styleDetalle.GridColumnStyles.Add(StyleColumn)

        ' ahora hacemos con la columna LimiteCredito
        StyleColumn = New DataGridTextBoxColumn
        StyleColumn.MappingName = "LIMITECREDITO"
        StyleColumn.HeaderText = "Limite de Crédito"
        StyleColumn.Width = 100
        StyleColumn.ReadOnly = False
        ' añadimos esta columna al estilo
        styleDetalle.GridColumnStyles.Add(StyleColumn)

        ' ahora hacemos con la columna Descuentos
        StyleColumn = New DataGridTextBoxColumn
        StyleColumn.MappingName = "DESCUENTOS"
        StyleColumn.HeaderText = "Descuentos"
        StyleColumn.Width = 70
        StyleColumn.ReadOnly = False
        ' añadimos esta columna al estilo
        styleDetalle.GridColumnStyles.Add(StyleColumn)

        ' ahora le ponemos el color de seleccion
        ' no se por que los colores no funcionan con Drawing.Color
        styleDetalle.SelectionBackColor = System.Drawing.Color.SteelBlue

        styleDetalle.HeaderFont = New System.Drawing.Font("Microsoft Sans Serif", 8, System.Drawing.FontStyle.Bold)

        ' asignamos el estilo de la tabla al datagrid
        Me.dgDetalle.TableStyles.Clear()
        Me.dgDetalle.TableStyles.Add(styleDetalle)

        ' With the grid read-only, typing cannot edit the cells. Rights change only through the
        ' click toggles in dgDetalle_MouseUp and the module buttons.
        Me.dgDetalle.ReadOnly = True

    End Sub
    Private Sub dgDetalle_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dgDetalle.MouseUp
        ' A click on a header or outside the rows gives Row = -1; the row lookup then throws and
        ' the empty Catch ignores it, so nothing is saved and no message shows.
        Try
            Dim HitColumn As Integer
            Dim permiso As Long
            Dim grd As DataGrid
            grd = CType(sender, DataGrid)
            ' Test to see where the user clicked.
            Dim myHitTestInfo As DataGrid.HitTestInfo = grd.HitTest(e.X, e.Y)
            grd.Select(myHitTestInfo.Row)
            ' HitTest column numbers follow the order of the column styles added in
            ' MakeStyleDetalle: 0 is DESMODULO, 1 INSERTS, 2 UPDATES, 3 DELETES, 4 SELECTS, 5
            ' PRINTS, 6 ANULAR, 7 VENCIDAS, 8 LIMITECREDITO, 9 DESCUENTOS. Reordering the styles
            ' changes which right a click toggles.
            HitColumn = myHitTestInfo.Column
            codmodulo = dtDetalle.Rows(myHitTestInfo.Row)("CODMODULO")

            ' Only the first matching branch runs. Each branch checks the cell's current "Si"/"No"
            ' text and sends its opposite as 1 or 0, so one click flips one right. The cell text
            ' is changed only when the database call returns True.
            If dtDetalle.Rows(myHitTestInfo.Row)("INSERTS") = "No" And HitColumn = 1 Then
                permiso = 1
                ' Bracketed right names such as [INSERT] quote words that are reserved in SQL so
                ' they can be used as column names; ANULAR and VENCIDAS are passed without
                ' brackets.
                If SentGrupos.ModificarModuloPermiso(codmodulo, Val(Me.Label1.Tag), "[INSERT]", permiso, EmpCodigo) = True Then
                    Mensaje("Modificaciones Establecidas con éxito")
                    dtDetalle.Rows(myHitTestInfo.Row)("INSERTS") = "Si"
                    Me.cmdSiguiente.Focus()
                Else
                    Mensaje("Ocurrió un error al establecer las modificaciones")
                End If

            ElseIf dtDetalle.Rows(myHitTestInfo.Row)("INSERTS") = "Si" And HitColumn = 1 Then
                permiso = 0
                If SentGrupos.ModificarModuloPermiso(codmodulo, Val(Me.Label1.Tag), "[INSERT]", permiso, EmpCodigo) = True Then
                    Mensaje("Modificaciones Establecidas con éxito")
                    dtDetalle.Rows(myHitTestInfo.Row)("INSERTS") = "No"
                    Me.cmdSiguiente.Focus()
                Else
                    Mensaje("Ocurrió un error al establecer las modificaciones")
                    Me.cmdSiguiente.Focus()

                End If


            ElseIf dtDetalle.Rows(myHitTestInfo.Row)("UPDATES") = "No" And HitColumn = 2 Then
                permiso = 1
                If SentGrupos.ModificarModuloPermiso(codmodulo, Val(Me.Label1.Tag), "[UPDATE]", permiso, EmpCodigo) = True Then
                    Mensaje("Modificaciones Establecidas con éxito")
                    dtDetalle.Rows(myHitTestInfo.Row)("UPDATES") = "Si"
                    Me.cmdSiguiente.Focus()
                Else
                    Mensaje("Ocurrió un error al establecer las modificaciones")
                    Me.cmdSiguiente.Focus()
                End If

            ElseIf dtDetalle.Rows(myHitTestInfo.Row)("UPDATES") = "Si" And HitColumn = 2 Then
                permiso = 0
                If SentGrupos.ModificarModuloPermiso(codmodulo, Val(Me.Label1.Tag), "[UPDATE]", permiso, EmpCodigo) = True Then
                    Mensaje("Modificaciones Establecidas con éxito")
                    dtDetalle.Rows(myHitTestInfo.Row)("UPDATES") = "No"
                    Me.cmdSiguiente.Focus()
                Else
                    Mensaje("Ocurrió un error al establecer las modificaciones")
                    Me.cmdSiguiente.Focus()
                End If


            ElseIf dtDetalle.Rows(myHitTestInfo.Row)("DELETES") = "No" And HitColumn = 3 Then
                permiso = 1
                If SentGrupos.ModificarModuloPermiso(codmodulo, Val(Me.Label1.Tag), "[DELETE]", permiso, EmpCodigo) = True Then
                    Mensaje("Modificaciones Establecidas con éxito")
                    dtDetalle.Rows(myHitTestInfo.Row)("DELETES") = "Si"
                    Me.cmdSiguiente.Focus()
                Else
                    Mensaje("Ocurrió un error al establecer las modificaciones")
                    Me.cmdSiguiente.Focus()
                End If

            ElseIf dtDetalle.Rows(myHitTestInfo.Row)("DELETES") = "Si" And HitColumn = 3 Then
                permiso = 0
                If SentGrupos.ModificarModuloPermiso(codmodulo, Val(Me.Label1.Tag), "[DELETE]", permiso, EmpCodigo) = True Then
                    Mensaje("Modificaciones Establecidas con éxito")
                    dtDetalle.Rows(myHitTestInfo.Row)("DELETES") = "No"
                    Me.cmdSiguiente.Focus()
                Else
                    Mensaje("Ocurrió un error al establecer las modificaciones")
                    Me.cmdSiguiente.Focus()
                End If


            ElseIf dtDetalle.Rows(myHitTestInfo.Row)("SELECTS") = "No" And HitColumn = 4 Then
                permiso = 1
                If SentGrupos.ModificarModuloPermiso(codmodulo, Val(Me.Label1.Tag), "[SELECT]", permiso, EmpCodigo) = True Then
                    Mensaje("Modificaciones Establecidas con éxito")
                    dtDetalle.Rows(myHitTestInfo.Row)("SELECTS") = "Si"
                    Me.cmdSiguiente.Focus()
                Else
                    Mensaje("Ocurrió un error al establecer las modificaciones")
                    Me.cmdSiguiente.Focus()
                End If

            ElseIf dtDetalle.Rows(myHitTestInfo.Row)("SELECTS") = "Si" And HitColumn = 4 Then
                permiso = 0
                If SentGrupos.ModificarModuloPermiso(codmodulo, Val(Me.Label1.Tag), "[SELECT]", permiso, EmpCodigo) = True Then
                    Mensaje("Modificaciones Establecidas con éxito")
                    dtDetalle.Rows(myHitTestInfo.Row)("SELECTS") = "No"
                    Me.cmdSiguiente.Focus()
                Else
                    Mensaje("Ocurrió un error al establecer las modificaciones")
                    Me.cmdSiguiente.Focus()
                End If

            ElseIf dtDetalle.Rows(myHitTestInfo.Row)("PRINTS") = "No" And HitColumn = 5 Then
                permiso = 1
                If SentGrupos.ModificarModuloPermiso(codmodulo, Val(Me.Label1.Tag), "[PRINT]", permiso, EmpCodigo) = True Then
                    Mensaje("Modificaciones Establecidas con éxito")
                    dtDetalle.Rows(myHitTestInfo.Row)("PRINTS") = "Si"
                    Me.cmdSiguiente.Focus()
                Else
                    Mensaje("Ocurrió un error al establecer las modificaciones")
                    Me.cmdSiguiente.Focus()
                End If

            ElseIf dtDetalle.Rows(myHitTestInfo.Row)("PRINTS") = "Si" And HitColumn = 5 Then
                permiso = 0
                If SentGrupos.ModificarModuloPermiso(codmodulo, Val(Me.Label1.Tag), "[PRINT]", permiso, EmpCodigo) = True Then
                    Mensaje("Modificaciones Establecidas con éxito")
                    dtDetalle.Rows(myHitTestInfo.Row)("PRINTS") = "No"
                    Me.cmdSiguiente.Focus()
                Else
                    Mensaje("Ocurrió un error al establecer las modificaciones")
                    Me.cmdSiguiente.Focus()
                End If

            ElseIf dtDetalle.Rows(myHitTestInfo.Row)("ANULAR") = "No" And HitColumn = 6 Then
                permiso = 1
                If SentGrupos.ModificarModuloPermiso(codmodulo, Val(Me.Label1.Tag), "ANULAR", permiso, EmpCodigo) = True Then
                    Mensaje("Modificaciones Establecidas con éxito")
                    dtDetalle.Rows(myHitTestInfo.Row)("ANULAR") = "Si"
                    Me.cmdSiguiente.Focus()
                Else
                    Mensaje("Ocurrió un error al establecer las modificaciones")
                    Me.cmdSiguiente.Focus()
                End If

            ElseIf dtDetalle.Rows(myHitTestInfo.Row)("ANULAR") = "Si" And HitColumn = 6 Then
                permiso = 0
                If SentGrupos.ModificarModuloPermiso(codmodulo, Val(Me.Label1.Tag), "ANULAR", permiso, EmpCodigo) = True Then
                    Mensaje("Modificaciones Establecidas con éxito")
                    dtDetalle.Rows(myHitTestInfo.Row)("ANULAR") = "No"
                    Me.cmdSiguiente.Focus()
                Else
                    Mensaje("Ocurrió un error al establecer las modificaciones")
                    Me.cmdSiguiente.Focus()
                End If

            ElseIf dtDetalle.Rows(myHitTestInfo.Row)("VENCIDAS") = "No" And HitColumn = 7 Then
                permiso = 1
                If SentGrupos.ModificarModuloPermiso(codmodulo, Val(Me.Label1.Tag), "VENCIDAS", permiso, EmpCodigo) = True Then
                    Mensaje("Modificaciones Establecidas con éxito")
                    dtDetalle.Rows(myHitTestInfo.Row)("VENCIDAS") = "Si"
                    Me.cmdSiguiente.Focus()
                Else
                    Mensaje("Ocurrió un error al establecer las modificaciones")
                    Me.cmdSiguiente.Focus()
                End If

            ElseIf dtDetalle.Rows(myHitTestInfo.Row)("VENCIDAS") = "Si" And HitColumn = 7 Then
                permiso = 0
                If SentGrupos.ModificarModuloPermiso(codmodulo, Val(Me.Label1.Tag), "VENCIDAS", permiso, EmpCodigo) = True Then
                    Mensaje("Modificaciones Establecidas con éxito")
                    dtDetalle.Rows(myHitTestInfo.Row)("VENCIDAS") = "No"
                    Me.cmdSiguiente.Focus()
                Else
                    Mensaje("Ocurrió un error al establecer las modificaciones")
                    Me.cmdSiguiente.Focus()
                End If

            ElseIf dtDetalle.Rows(myHitTestInfo.Row)("LIMITECREDITO") = "No" And HitColumn = 8 Then
                permiso = 1
                If SentGrupos.ModificarModuloPermiso(codmodulo, Val(Me.Label1.Tag), "[LIMITECREDITO]", permiso, EmpCodigo) = True Then
                    Mensaje("Modificaciones Establecidas con éxito")
                    dtDetalle.Rows(myHitTestInfo.Row)("LIMITECREDITO") = "Si"
                    Me.cmdSiguiente.Focus()
                Else
                    Mensaje("Ocurrió un error al establecer las modificaciones")
                    Me.cmdSiguiente.Focus()
                End If

            ElseIf dtDetalle.Rows(myHitTestInfo.Row)("LIMITECREDITO") = "Si" And HitColumn = 8 Then
                permiso = 0
                If SentGrupos.ModificarModuloPermiso(codmodulo, Val(Me.Label1.Tag), "[LIMITECREDITO]", permiso, EmpCodigo) = True Then
                    Mensaje("Modificaciones Establecidas con éxito")
                    dtDetalle.Rows(myHitTestInfo.Row)("LIMITECREDITO") = "No"
                    Me.cmdSiguiente.Focus()
                Else
                    Mensaje("Ocurrió un error al establecer las modificaciones")
                    Me.cmdSiguiente.Focus()
                End If

            ElseIf dtDetalle.Rows(myHitTestInfo.Row)("DESCUENTOS") = "No" And HitColumn = 9 Then
                permiso = 1
                If SentGrupos.ModificarModuloPermiso(codmodulo, Val(Me.Label1.Tag), "[DESC]", permiso, EmpCodigo) = True Then
                    Mensaje("Modificaciones Establecidas con éxito")
                    dtDetalle.Rows(myHitTestInfo.Row)("DESCUENTOS") = "Si"
                    Me.cmdSiguiente.Focus()
                Else
                    Mensaje("Ocurrió un error al establecer las modificaciones")
                    Me.cmdSiguiente.Focus()
                End If

            ElseIf dtDetalle.Rows(myHitTestInfo.Row)("DESCUENTOS") = "Si" And HitColumn = 9 Then
                permiso = 0
                If SentGrupos.ModificarModuloPermiso(codmodulo, Val(Me.Label1.Tag), "[DESC]", permiso, EmpCodigo) = True Then
                    Mensaje("Modificaciones Establecidas con éxito")
                    dtDetalle.Rows(myHitTestInfo.Row)("DESCUENTOS") = "No"
                    Me.cmdSiguiente.Focus()
                Else
                    Mensaje("Ocurrió un error al establecer las modificaciones")
                    Me.cmdSiguiente.Focus()
                End If

            End If
        Catch ex As IndexOutOfRangeException
        Catch ex As Exception
            MsgBox(ex.ToString)

        Finally

        End Try
    End Sub
    Private Sub dgDetalle_Scroll(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.cmdSiguiente.Focus()
    End Sub
    Private Sub LLenarModulos()
        dtModulo = New DataTable("MODULO")
        dtModulo.Rows.Clear()
        Try
            ' If DsModulos throws, dtModulo stays the empty table created above, so the loops of
            ' the bulk buttons do nothing.
            dtModulo = objAuditoria.DsModulos(Me.FlatComboBox2.SelectedValue, EmpCodigo)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
        End Try

    End Sub
    Private Sub CargarSistemas()
        dtSistema.Rows.Clear()
        dtSistema = objAuditoria.DsSistemas(EmpCodigo)
        ' DataSource is set before ValueMember and DisplayMember, so SelectedValue returns the
        ' CODIGO of the chosen system.
        Me.FlatComboBox2.DataSource = dtSistema
        Me.FlatComboBox2.ValueMember = "CODIGO"
        Me.FlatComboBox2.DisplayMember = "DESCRIPCION"
    End Sub
    ''' <summary>
    ''' Changing the system only reloads the grid for the same group.
    ''' </summary>
    Private Sub FlatComboBox2_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs) Handles FlatComboBox2.SelectionChangeCommitted
        Call AsignarDataBindsGrilla()
    End Sub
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
        '' cargamos los modulos
        Call LLenarModulos()
        ' Every module of the selected system ends with all nine rights at 1. Existing group rows
        ' are updated and missing ones are inserted, with one message shown for each module.
        For i As Integer = 0 To dtModulo.Rows.Count - 1
            codmodulo = dtModulo.Rows(i)("CODIGO")
            ' 
            Dim existe As Long = SentGrupos.ExisteModuloGrupoUsuario(Val(Me.FlatComboBox2.SelectedValue), CLng(Me.Label1.Tag), codmodulo, EmpCodigo)
            If existe <> 0 Then
                If SentGrupos.ModificarModuloGrupoUsuario(codmodulo, Val(Me.Label1.Tag), selects, inserts, updates, deletes, imprimir, vencidas, limiteCredito, descuentos, anular, EmpCodigo) = True Then
                    Mensaje("Modificaciones Establecidas con éxito")
                Else
                    Mensaje("Ocurrió un error al establecer las modificaciones")
                End If
            Else

                If SentGrupos.InsertarModuloGrupoUsuario(codmodulo, CLng(Me.Label1.Tag), selects, inserts, updates, deletes, imprimir, vencidas, limiteCredito, descuentos, anular, EmpCodigo) = True Then
                    Mensaje("Regristro grabado con éxito")
                Else
                    Mensaje("El registro no fue grabado")
                End If

            End If
        Next
        Call AsignarDataBindsGrilla()
    End Sub
    Private Sub cmdDeshabilitar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDeshabilitar.Click
        '' cargamos los modulos
        Call LLenarModulos()

        ' This deletes the group's module rows instead of setting rights to 0. The local codmodulo
        ' hides the field of the same name.
        For i As Integer = 0 To dtModulo.Rows.Count - 1
            Dim codmodulo As Long = dtModulo.Rows(i)("CODIGO")
            ' 
            Dim existe As Long = SentGrupos.ExisteModuloGrupoUsuario(Val(Me.FlatComboBox2.SelectedValue), CLng(Me.Label1.Tag), codmodulo, EmpCodigo)
            If existe <> 0 Then
                If SentGrupos.EliminarModuloGrupo(CLng(Me.Label1.Tag), codmodulo, EmpCodigo) = True Then
                    Mensaje("Modificaciones Establecidas con éxito")
                Else
                    Mensaje("Ocurrió un error al establecer las modificaciones")
                End If
            End If

        Next
        Call AsignarDataBindsGrilla()
    End Sub
    Private Sub cmdGenerarModulos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cdmGenerarModulos.Click
        selects = 0
        inserts = 0
        updates = 0
        deletes = 0
        imprimir = 0
        vencidas = 0
        limiteCredito = 0
        descuentos = 0
        anular = 0
        '' cargamos los modulos
        Call LLenarModulos()
        For i As Integer = 0 To dtModulo.Rows.Count - 1
            codmodulo = dtModulo.Rows(i)("CODIGO")
            ' 
            Dim existe As Long = SentGrupos.ExisteModuloGrupoUsuario(Val(Me.FlatComboBox2.SelectedValue), CLng(Me.Label1.Tag), codmodulo, EmpCodigo)
            ' Only modules the group lacks are inserted, all with rights at 0. Existing rows are
            ' left as they are, so this never takes a right away.
            If existe = 0 Then
                If SentGrupos.InsertarModuloGrupoUsuario(codmodulo, CLng(Me.Label1.Tag), selects, inserts, updates, deletes, imprimir, vencidas, limiteCredito, descuentos, anular, EmpCodigo) = True Then
                    Mensaje("Regristro grabado con éxito")
                Else
                    Mensaje("El registro no fue grabado")
                End If

            End If
        Next
        Call AsignarDataBindsGrilla()
    End Sub
    Private Sub cmdBuscarModulo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBuscarModulo.Click

        ' A system must be selected, because the module search is filtered by its code.
        If Val(Me.FlatComboBox2.SelectedValue) <> 0 Then
            Call Buscar_Tabla("MODULOS", "DESMODULO", "CODMODULO", "CODMODULO", "Buscar Módulo", "CODSISTEMAS = " & Val(Me.FlatComboBox2.SelectedValue) & "  AND CODEMPRESA = ", "", "", "", "", "", "", "", "", "", "", "")

            If Campo_clave_tablas <> 0 Then
                ' The whole grid is scanned. If a module code appears more than once, the last
                ' match stays selected.
                For i = 0 To dtDetalle.Rows.Count - 1
                    If dtDetalle.Rows(i)("CODMODULO") = Campo_clave_tablas Then
                        ' The previous row is unselected first, so only the row found is
                        ' highlighted.
                        Me.dgDetalle.UnSelect(Me.dgDetalle.CurrentRowIndex)
                        Dim act As New DataGridCell(i, 0)
                        Me.dgDetalle.CurrentCell = act
                        Me.dgDetalle.Select(i)
                    End If
                Next
            End If
        End If
    End Sub
    Private Sub cmdHabilitarModulo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdHabilitarModulo.Click
        ' CurrentRowIndex is -1 when the grid has no rows, and then nothing is done.
        If dgDetalle.CurrentRowIndex <> -1 Then

            Dim modificador As Integer = 1
            codmodulo = dtDetalle.Rows(dgDetalle.CurrentRowIndex)("CODMODULO")
            ' One call sets all nine rights to the same value. The grid row is then updated in
            ' place without a reload.
            If SentGrupos.ModificarModuloGrupoUsuario(codmodulo, Val(Me.Label1.Tag), modificador, modificador, modificador, modificador, modificador, modificador, modificador, modificador, modificador, EmpCodigo) = True Then
                Mensaje("Modificaciones Establecidas con éxito")
                dtDetalle.Rows(dgDetalle.CurrentRowIndex)("INSERTS") = "Si"
                dtDetalle.Rows(dgDetalle.CurrentRowIndex)("UPDATES") = "Si"
                dtDetalle.Rows(dgDetalle.CurrentRowIndex)("DELETES") = "Si"
                dtDetalle.Rows(dgDetalle.CurrentRowIndex)("SELECTS") = "Si"
                dtDetalle.Rows(dgDetalle.CurrentRowIndex)("PRINTS") = "Si"
                dtDetalle.Rows(dgDetalle.CurrentRowIndex)("ANULAR") = "Si"
                dtDetalle.Rows(dgDetalle.CurrentRowIndex)("VENCIDAS") = "Si"
                dtDetalle.Rows(dgDetalle.CurrentRowIndex)("LIMITECREDITO") = "Si"
                dtDetalle.Rows(dgDetalle.CurrentRowIndex)("DESCUENTOS") = "Si"
                Me.cmdSiguiente.Focus()
            Else
                Mensaje("Ocurrió un error al establecer las modificaciones")
            End If
        Else
            ' Si no habia ningun módulo seleccionado
        End If
    End Sub
    Private Sub cdmDeshabilitarModulo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cdmDeshabilitarModulo.Click
        If dgDetalle.CurrentRowIndex <> -1 Then

            Dim modificador As Integer = 0
            codmodulo = dtDetalle.Rows(dgDetalle.CurrentRowIndex)("CODMODULO")
            If SentGrupos.ModificarModuloGrupoUsuario(codmodulo, Val(Me.Label1.Tag), modificador, modificador, modificador, modificador, modificador, modificador, modificador, modificador, modificador, EmpCodigo) = True Then
                Mensaje("Modificaciones Establecidas con éxito")
                dtDetalle.Rows(dgDetalle.CurrentRowIndex)("INSERTS") = "No"
                dtDetalle.Rows(dgDetalle.CurrentRowIndex)("UPDATES") = "No"
                dtDetalle.Rows(dgDetalle.CurrentRowIndex)("DELETES") = "No"
                dtDetalle.Rows(dgDetalle.CurrentRowIndex)("SELECTS") = "No"
                dtDetalle.Rows(dgDetalle.CurrentRowIndex)("PRINTS") = "No"
                dtDetalle.Rows(dgDetalle.CurrentRowIndex)("ANULAR") = "No"
                dtDetalle.Rows(dgDetalle.CurrentRowIndex)("VENCIDAS") = "No"
                dtDetalle.Rows(dgDetalle.CurrentRowIndex)("LIMITECREDITO") = "No"
                dtDetalle.Rows(dgDetalle.CurrentRowIndex)("DESCUENTOS") = "No"
                Me.cmdSiguiente.Focus()
            Else
                Mensaje("Ocurrió un error al establecer las modificaciones")
            End If
        Else
            ' Si no habia ningun módulo seleccionado
        End If
    End Sub
    Private Sub dgDetalle_Scroll1(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDetalle.Scroll
        Me.cmdSiguiente.Focus()
    End Sub
    ''' <summary>
    ''' Copies the group's rights to each user of the group, module by module. Modules the group has
    ''' no row for are skipped, so users keep whatever they had for those.
    ''' </summary>
    Private Sub cmdUsuGrupo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUsuGrupo.Click
        Me.Cursor = Cursors.WaitCursor
        ' cargamos los modulos
        Call LLenarModulos()
        'recorremos los modulos
        For i As Integer = 0 To dtModulo.Rows.Count - 1
            codmodulo = dtModulo.Rows(i)("CODIGO")
            'verificamos si existe el modulo
            Dim existe As Long = SentGrupos.ExisteModuloGrupoUsuario(Val(Me.FlatComboBox2.SelectedValue), CLng(Me.Label1.Tag), codmodulo, EmpCodigo)
            If existe <> 0 Then
                'rescatamos los valores o permisos del modulo por el grupo
                selects = Principal.funcion.Descripcion_Tabla("[SELECT]", "MODULOGRUPO", "CODIGO_GRUPO = " & CLng(Me.Label1.Tag) & "AND CODMODULO", CStr(codmodulo), EmpCodigo)
                inserts = Principal.funcion.Descripcion_Tabla("[INSERT]", "MODULOGRUPO", "CODIGO_GRUPO = " & CLng(Me.Label1.Tag) & "AND CODMODULO", CStr(codmodulo), EmpCodigo)
                updates = Principal.funcion.Descripcion_Tabla("[UPDATE]", "MODULOGRUPO", "CODIGO_GRUPO = " & CLng(Me.Label1.Tag) & "AND CODMODULO", CStr(codmodulo), EmpCodigo)
                deletes = Principal.funcion.Descripcion_Tabla("[DELETE]", "MODULOGRUPO", "CODIGO_GRUPO = " & CLng(Me.Label1.Tag) & "AND CODMODULO", CStr(codmodulo), EmpCodigo)
                imprimir = Principal.funcion.Descripcion_Tabla("[PRINT]", "MODULOGRUPO", "CODIGO_GRUPO = " & CLng(Me.Label1.Tag) & "AND CODMODULO", CStr(codmodulo), EmpCodigo)
                vencidas = Principal.funcion.Descripcion_Tabla("[VENCIDAS]", "MODULOGRUPO", "CODIGO_GRUPO = " & CLng(Me.Label1.Tag) & "AND CODMODULO", CStr(codmodulo), EmpCodigo)
                limiteCredito = Principal.funcion.Descripcion_Tabla("[LIMITECREDITO]", "MODULOGRUPO", "CODIGO_GRUPO = " & CLng(Me.Label1.Tag) & "AND CODMODULO", CStr(codmodulo), EmpCodigo)
                descuentos = Principal.funcion.Descripcion_Tabla("[DESC]", "MODULOGRUPO", "CODIGO_GRUPO = " & CLng(Me.Label1.Tag) & "AND CODMODULO", CStr(codmodulo), EmpCodigo)
                anular = Principal.funcion.Descripcion_Tabla("[ANULAR]", "MODULOGRUPO", "CODIGO_GRUPO = " & CLng(Me.Label1.Tag) & "AND CODMODULO", CStr(codmodulo), EmpCodigo)
                'buscamos los usuarios que tienen el grupo asignado
                Dim dt As New DataTable("GrupoUsuario")
                dt.Rows.Clear()
                ' The list of the group's users does not depend on the module, so the same list is
                ' fetched on every pass.
                dt = SentGrupos.VerModulo_PorGrupo(Me.Label1.Tag, EmpCodigo)
                'recorremos los códigos de usuarios del grupo
                If dt.Rows.Count > 0 Then
                    For j As Integer = 0 To dt.Rows.Count - 1
                        'rescatamos el codigo de usuario
                        codUsuarioGrupo = dt.Rows(j)("CODIGO")
                        'verificamos que existe el modulo para el usuario
                        Dim vermodulo As Long = SentGrupos.ExisteModuloUsuario(Val(Me.FlatComboBox2.SelectedValue), codUsuarioGrupo, codmodulo, EmpCodigo)
                        'si existe lo modificamos y sino lo ingresamos nuevo
                        If vermodulo <> 0 Then
                            If Me.sentUsuarios.ModificarModuloUsuario(codmodulo, codUsuarioGrupo, selects, inserts, updates, deletes, imprimir, vencidas, limiteCredito, descuentos, anular, EmpCodigo) = True Then
                                Mensaje("Permisos Establecidos con éxito")
                            End If
                        Else
                            Me.sentUsuarios.InsertarModuloUsuario(codmodulo, codUsuarioGrupo, selects, inserts, updates, deletes, imprimir, vencidas, limiteCredito, descuentos, anular, EmpCodigo)
                        End If
                    Next
                End If

            End If
        Next
        Call AsignarDataBindsGrilla()
        Me.Cursor = Cursors.Default
    End Sub
End Class
