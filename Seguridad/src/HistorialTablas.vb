' Shows audit rows (hour, file, code, description, user and action) for the current company, one
' FECHA value at a time. On load it creates an empty date table and a six-column detail table,
' reads gradient colors from ElriVo.xml, and fetches the company's dates once through
' VelneLin.Auditoria. To navigate, the form moves the binding position on the date table, binds
' Label1 to FECHA to read the current date, and asks for that date's detail rows. It then removes
' the binding again. Search picks a date through MdBuscador and loads its detail directly, and
' closing writes the chosen colors back to the XML file.
#Region "Imports"
Imports System.Drawing.Drawing2D
Imports System.IO
Imports System.Xml
#End Region

Public Class HistorialTablas
    Inherits System.Windows.Forms.Form

#Region " Código generado por el Diseñador de Windows Forms "

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

    End Sub

#End Region

#Region "Declaraciones"
    ''' <summary>
    ''' Supplies both queries: the company's list of dates and the detail rows for one date.
    ''' </summary>
    Private objAuditoria As New VelneLin.Auditoria
    ''' <summary>
    ''' One-time flag: true until VerificarDatos has fetched the date list, so later navigation
    ''' reuses the same table.
    ''' </summary>
    Private CargarDatos As Boolean = True
    Dim i As Integer
    ''' <summary>
    ''' Detail rows shown in dgDetalle; it is replaced by each query result, so its first definition
    ''' from MakeTableDetalle only lasts until the first load.
    ''' </summary>
    Dim dtDetalle As DataTable
    ''' <summary>
    ''' Date list that the BindingContext navigates; Label1 reads its FECHA column at the current
    ''' position.
    ''' </summary>
    Dim dtCodigo As DataTable
    ''' <summary>
    ''' Color names set by ColorChanged and written to ElriVo.xml by _Closing.
    ''' </summary>
    Dim Color1 As String
    Dim Color2 As String

#End Region

    ''' <summary>
    ''' Refreshes the gradient and keeps each color's Name so that Configuraciones can rebuild it
    ''' with Color.FromName on the next load.
    ''' </summary>
    Private Sub ColorChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TopLeftColor.ColorChanged, BottomRightColor.ColorChanged
        Me.Refresh()
        Color1 = TopLeftColor.Color.Name.ToString
        Color2 = BottomRightColor.Color.Name.ToString
    End Sub

    'Este evento debe existir para poder ver el degradé en el formulario
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim gradientBrush As Brush = Nothing
        Try

            ' A zero-sized client area, as when the form is minimized, makes this constructor
            ' throw; the empty Catch then skips painting instead of failing the paint cycle.
            gradientBrush = New System.Drawing.Drawing2D.LinearGradientBrush(Me.ClientRectangle, TopLeftColor.Color, BottomRightColor.Color, LinearGradientMode.ForwardDiagonal)

            e.Graphics.FillRectangle(gradientBrush, Me.ClientRectangle)
        Catch
        Finally
            If Not gradientBrush Is Nothing Then
                gradientBrush.Dispose()
            End If
        End Try
    End Sub

    '  Cuando está Maximizado o Minimizado
    Private Sub _Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Try
            ' Rebuilds the grid style after a resize, and Refresh repaints the gradient across the
            ' new client area.
            MakeStyleDetalle()

        Catch ex As Exception
        End Try
        Me.Refresh()
    End Sub

#Region "Configuraciones"
    ''' <summary>
    ''' Settings are read from ElriVo.xml in the executing assembly's folder. Load throws if the
    ''' file is absent. The keys are the form name plus "Color1" or "Color2", e.g.
    ''' "HistorialTablasColor1". Every add element under Usuario needs key and value attributes.
    ''' </summary>
    Private Sub Configuraciones()

        Dim MiEnsamblado As Reflection.Assembly
        Dim MiUbicación As String
        Dim DConf As String
        Dim DirConfiguracion As FileInfo
        'Obtengo la ubicación del ejecutable
        MiEnsamblado = Reflection.Assembly.GetExecutingAssembly
        MiUbicación = MiEnsamblado.Location
        ' Puede darse el caso que una clase llame un formulario
        'que está en otro ejecutable
        DConf = MiUbicación
        ' Only the folder is kept, so the XML is looked for next to the assembly that holds this
        ' form.
        DConf = Path.GetDirectoryName(MiUbicación)
        ' Me paro en el directorio del ejecutable
        DirConfiguracion = New FileInfo(DConf & "\ElriVo.xml")

        Dim doc As New XmlDocument()
        doc.Load(DirConfiguracion.FullName)

        Dim node As XmlNode
        ' The indexers take the first configuration element and its first Usuario child; nodes
        ' other than add elements, such as comments, are skipped.
        For Each node In doc("configuration")("Usuario")
            If node.Name = "add" Then
                If node.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color1" Then
                    TopLeftColor.Color = Color.FromName(node.Attributes.GetNamedItem("value").Value.ToString)
                End If
                If node.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color2" Then
                    BottomRightColor.Color = Color.FromName(node.Attributes.GetNamedItem("value").Value.ToString)
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Runs on every close, including Escape, and rewrites ElriVo.xml with the values in Color1 and
    ''' Color2. Only add elements whose keys already exist are changed; no new keys are created.
    ''' </summary>
    Private Sub _Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

        Dim MiEnsamblado As Reflection.Assembly
        Dim MiUbicación As String
        Dim DConf As String
        Dim DirConfiguracion As FileInfo
        'Obtengo la ubicación del ejecutable
        MiEnsamblado = Reflection.Assembly.GetExecutingAssembly
        MiUbicación = MiEnsamblado.Location
        ' Puede darse el caso que una clase llame un formulario
        'que está en otro ejecutable
        DConf = MiUbicación
        DConf = Path.GetDirectoryName(MiUbicación)
        ' Me paro en el directorio del ejecutable
        DirConfiguracion = New FileInfo(DConf & "\ElriVo.xml")

        Dim doc As New XmlDocument()
        doc.Load(DirConfiguracion.FullName)

        Dim node As XmlNode
        For Each node In doc("configuration")("Usuario")
            If node.Name = "add" Then
                If node.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color1" Then
                    node.Attributes.GetNamedItem("value").Value = Color1
                End If
                If node.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color2" Then
                    node.Attributes.GetNamedItem("value").Value = Color2
                End If
            End If
        Next
        doc.Save(DirConfiguracion.FullName)

    End Sub
#End Region

    Private Sub Salir(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        ' Asc gives the character code, which for Escape is 27, the same value as Keys.Escape.
        Select Case Asc(e.KeyChar)
            Case Keys.Escape
                Me.Close()
        End Select
    End Sub

    ''' <summary>
    ''' Fetches the date list once per form instance. AsignarDataBinds then loads the first date and
    ''' its detail.
    ''' </summary>
    Private Sub VerificarDatos()
        If CargarDatos Then

            ' Clears the empty table made in Texto before the query result replaces it; the result
            ' must contain a FECHA column for the label binding to work.
            dtCodigo.Rows.Clear()
            dtCodigo = objAuditoria.DsRecorrerCodigoTablas(Principal.EmpCodigo)
            AsignarDataBinds()
            CargarDatos = False
        End If
    End Sub

    ''' <summary>
    ''' Requires dtDetalle to exist already, which is why _Load calls Texto first.
    ''' </summary>
    Private Sub Limpiar()
        Label1.Text = ""
        dtDetalle.Rows.Clear()
        dgDetalle.DataSource = Nothing
        dgDetalle.TableStyles.Clear()

    End Sub

    Private Sub Texto()
        ' Starts as an empty table so VerificarDatos can clear its rows before the real list
        ' arrives.
        dtCodigo = New DataTable("CODIGO")
        MakeTableDetalle()

        Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12, FontStyle.Bold)
        Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12, FontStyle.Bold)
        Label1.ForeColor = Color.IndianRed
        cmdAnterior.Text = "<<"
        cmdSiguiente.Text = ">>"
        cmdBuscar.Text = "&Buscar"
        cmdAnterior.Font = New System.Drawing.Font("Microsoft Sans Serif", 12, FontStyle.Bold)
        cmdSiguiente.Font = New System.Drawing.Font("Microsoft Sans Serif", 12, FontStyle.Bold)
        cmdAnterior.ForeColor = Color.SteelBlue
        cmdSiguiente.ForeColor = Color.SteelBlue
        cmdBuscar.ForeColor = Color.SteelBlue

        Tool1.SetToolTip(Me.cmdAnterior, "Se ubica en el registro anterior al actual")
        Tool1.SetToolTip(Me.cmdSiguiente, "Se ubica en el siguiente registro al actual")

        ' Escape closes the form through Salir.
        AddHandler KeyPress, AddressOf Salir

    End Sub

    ''' <summary>
    ''' Order matters: Texto creates both tables, Limpiar empties them and the grid, Configuraciones
    ''' applies saved colors, and VerificarDatos loads the dates last.
    ''' </summary>
    Private Sub _Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Principal.AsignarEventos(Me)
        Texto()
        Limpiar()
        Configuraciones()
        VerificarDatos()
    End Sub

#Region "Botones Navegadores"


    Private Sub cmdAnterior_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAnterior.Click
        Anterior()
    End Sub

    Private Sub cmdSiguiente_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSiguiente.Click
        Siguiente()
    End Sub

    Private Sub cmdBuscar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBuscar.Click
        Buscar()
    End Sub
    Private Sub Anterior()
        VerificarDatos()
        ' The binding manager for dtCodigo lives in the form's BindingContext even while the label
        ' is unbound, so the position persists between clicks. Its position is clamped to the row
        ' range, so at row 0 pressing "<<" stays on row 0 and reloads the same date.
        Dim x As BindingManagerBase = Me.BindingContext.Item(dtCodigo)
        x.Position -= 1
        AsignarDataBinds()
    End Sub
    Private Sub Siguiente()
        VerificarDatos()
        Dim x As BindingManagerBase = Me.BindingContext.Item(dtCodigo)
        x.Position += 1
        AsignarDataBinds()
    End Sub

    Private Sub Buscar()

        ' Opens the lookup on AUDITORIATABLAS, filtered by the company and showing FECHA in SQL
        ' Server style 103 (dd/mm/yyyy). A result of "0" leaves the current view unchanged.
        MdBuscador.Buscar_Tabla("AUDITORIATABLAS", "TABLA", "CONVERT(VARCHAR(10),FECHA,103)", "CONVERT(VARCHAR(10),FECHA,103)", _
                     "Buscar Archivo", "EMPRESA = ", "", "", "", "", "", "", "", "", "", "", "")
        If MdBuscador.Campo_clave_tablas <> "0" Then
            Label1.Text = MdBuscador.Campo_clave_tablas
            AsignarDataBindsBuscar(MdBuscador.Campo_clave_tablas)
        End If

    End Sub


#End Region


    ''' <summary>
    ''' Binding Label1 to FECHA copies the date at the current position into its Text. That text is
    ''' the key for the detail query. The binding is removed at the end, and the label keeps the
    ''' text.
    ''' </summary>
    Private Sub AsignarDataBinds()
        Me.DataBindings.Clear()
        Me.Label1.DataBindings.Clear()
        Label1.DataBindings.Add(New System.Windows.Forms.Binding("Text", dtCodigo, "FECHA"))
        dtDetalle.Rows.Clear()
        Try
            ' On failure the message is shown and dtDetalle keeps its cleared rows, so the Else
            ' branch empties the grid.
            dtDetalle = objAuditoria.DsRecorrerDescripcionTablas(Label1.Text, Principal.EmpCodigo)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            MakeStyleDetalle()
            ' VelneLin refills the same table on each call; the grid lets go of it so that binding
            ' it again shows the new rows (Mono's grid misses the first refill).
            dgDetalle.DataSource = Nothing
            If Not dtDetalle.Rows.Count = 0 Then
                dgDetalle.DataSource = dtDetalle
                ' Puts the cursor on the last detail row; with four rows, pos is 3 and cell (3, 0)
                ' is selected.
                Dim pos As Integer = dtDetalle.Rows.Count - 1
                Dim dgCeldaActual As New DataGridCell(pos, 0)
                dgDetalle.CurrentCell = dgCeldaActual
                cmdSiguiente.Focus()
            Else
                dgDetalle.TableStyles.Clear()
                dgDetalle.DataSource = Nothing
            End If
        End Try
        Me.DataBindings.Clear()
        Me.Label1.DataBindings.Clear()
    End Sub
    ''' <summary>
    ''' Same flow as AsignarDataBinds, except that the date comes from the lookup rather than from
    ''' the binding position, and focus goes back to the search button.
    ''' </summary>
    Private Sub AsignarDataBindsBuscar(ByVal parametro As String)
        Me.DataBindings.Clear()
        Me.Label1.DataBindings.Clear()

        dtDetalle.Clear()
        dtDetalle.Rows.Clear()

        Try
            dtDetalle = objAuditoria.DsRecorrerDescripcionTablas(parametro, Principal.EmpCodigo)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            MakeStyleDetalle()
            If Not dtDetalle.Rows.Count = 0 Then
                dgDetalle.DataSource = dtDetalle
                Dim pos As Integer = dtDetalle.Rows.Count - 1
                Dim dgCeldaActual As New DataGridCell(pos, 0)
                dgDetalle.CurrentCell = dgCeldaActual
                cmdBuscar.Focus()
            Else
                dgDetalle.TableStyles.Clear()
                dgDetalle.DataSource = Nothing
            End If
        End Try
        Me.DataBindings.Clear()
        Me.Label1.DataBindings.Clear()

    End Sub

#Region "Separación del Detalle"
    ''' <summary>
    ''' The table name AUDITORIA matches the MappingName in MakeStyleDetalle, and the six column
    ''' names match the style's mapping names.
    ''' </summary>
    Private Sub MakeTableDetalle()


        Dim dctHoraAbm As DataColumn
        Dim dcArchivo As DataColumn
        Dim dcCodigo As DataColumn
        Dim dcDescripcion As DataColumn
        Dim dcUsuario As DataColumn
        Dim dcABM As DataColumn

        dtDetalle = New DataTable("AUDITORIA")
        dtDetalle.Clear()

        dctHoraAbm = New DataColumn("HORAABM", GetType(System.String))
        dcArchivo = New DataColumn("ARCHIVO", GetType(System.String))
        dcCodigo = New DataColumn("CODIGO", GetType(System.String))
        dcDescripcion = New DataColumn("DESCRIPCION", GetType(System.String))
        dcUsuario = New DataColumn("USUARIO", GetType(System.String))
        dcABM = New DataColumn("ABM", GetType(System.String))
        dtDetalle.Columns.Add(dctHoraAbm)
        dtDetalle.Columns.Add(dcArchivo)
        dtDetalle.Columns.Add(dcCodigo)
        dtDetalle.Columns.Add(dcDescripcion)
        dtDetalle.Columns.Add(dcUsuario)
        dtDetalle.Columns.Add(dcABM)


    End Sub
    ''' <summary>
    ''' Builds a new read-only, unsortable style on each call and replaces any earlier one. It only
    ''' applies to a bound table named AUDITORIA, and the six widths add up to 1115 pixels.
    ''' </summary>
    Private Sub MakeStyleDetalle()
        Dim MyGridTableStyle As New DataGridTableStyle


        ' Le pone el nombre a la Tabla
        MyGridTableStyle.MappingName = "AUDITORIA"

        ' El color de fondo del DataGrid
        MyGridTableStyle.AlternatingBackColor = Color.LightGray

        ' Prohibe ordenar la grilla
        MyGridTableStyle.AllowSorting = False

        'Hora de Alta o Modificación
        Dim Textbox8 As New DataGridTextBoxColumn()
        Textbox8.MappingName = "HORAABM"
        Textbox8.HeaderText = "Hora"
        Textbox8.Width = 55
        Textbox8.ReadOnly = True
        MyGridTableStyle.GridColumnStyles.Add(Textbox8)

        'Archivo
        Textbox8 = New DataGridTextBoxColumn()
        Textbox8.MappingName = "ARCHIVO"
        Textbox8.HeaderText = "Archivo"
        Textbox8.Width = 200
        Textbox8.ReadOnly = True
        MyGridTableStyle.GridColumnStyles.Add(Textbox8)

        'Código
        Textbox8 = New DataGridTextBoxColumn()
        Textbox8.MappingName = "CODIGO"
        Textbox8.HeaderText = "Código"
        Textbox8.Width = 200
        Textbox8.ReadOnly = True
        MyGridTableStyle.GridColumnStyles.Add(Textbox8)

        'Descripción
        Textbox8 = New DataGridTextBoxColumn()
        Textbox8.MappingName = "DESCRIPCION"
        Textbox8.HeaderText = "Descripción"
        Textbox8.Width = 400
        Textbox8.ReadOnly = True
        MyGridTableStyle.GridColumnStyles.Add(Textbox8)

        'Usuario 
        Textbox8 = New DataGridTextBoxColumn()
        Textbox8.MappingName = "USUARIO"
        Textbox8.HeaderText = "Usuario"
        Textbox8.Width = 150
        Textbox8.ReadOnly = True
        MyGridTableStyle.GridColumnStyles.Add(Textbox8)

        'ABM
        Textbox8 = New DataGridTextBoxColumn()
        Textbox8.MappingName = "ABM"
        Textbox8.HeaderText = "Acción"
        Textbox8.Width = 110
        Textbox8.ReadOnly = True
        MyGridTableStyle.GridColumnStyles.Add(Textbox8)

        ' El color de Fondo de la fila actual
        MyGridTableStyle.SelectionBackColor = Color.PaleGreen

        MyGridTableStyle.HeaderFont = New Font("Microsoft Sans Serif", 8, FontStyle.Bold)

        'Se lo asigno al DataGrid
        dgDetalle.TableStyles.Clear()
        ' A style is only applied when the grid holds it before or while a table with the matching
        ' name is bound.
        dgDetalle.TableStyles.Add(MyGridTableStyle)
        dgDetalle.ReadOnly = True
    End Sub
#End Region

    ''' <summary>
    ''' Moves focus back to the "&gt;&gt;" button, as AsignarDataBinds does, so keyboard input goes
    ''' to navigation rather than the grid.
    ''' </summary>
    Private Sub dgDetalle_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dgDetalle.MouseUp
        cmdSiguiente.Focus()
    End Sub

    ''' <summary>
    ''' Same focus return after scrolling the grid.
    ''' </summary>
    Private Sub dgDetalle_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDetalle.Scroll
        cmdSiguiente.Focus()
    End Sub

End Class
