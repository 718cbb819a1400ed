#Region "Imports"
Imports System.Drawing.Drawing2D
Imports System.IO
Imports System.Xml
#End Region

''' <summary>
''' Browses the movement audit (AUDITORIAMOVIMIENTOS) day by day, as HistorialTablas does for the
''' table audit: &lt;&lt; and &gt;&gt; move between the dates with rows, Buscar picks a date.
''' </summary>
Public Class HistorialMovimientos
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
    ''' Supplies both the list of audited dates (DsRecorrerCodigoMovimientos) and the movements for
    ''' a single date (DsRecorrerDescripcionMovimientos).
    ''' </summary>
    Private objAuditoria As New VelneLin.Auditoria
    ''' <summary>
    ''' Starts True and only VerificarDatos sets it to False, so the date list is fetched once per
    ''' form instance and later changes to the audit are not picked up.
    ''' </summary>
    Private CargarDatos As Boolean = True
    ''' <summary>
    ''' Texto creates both tables. Limpiar, VerificarDatos and Mostrar call Rows.Clear on them, so
    ''' Texto must run before any of these.
    ''' </summary>
    Dim dtDetalle As DataTable
    ''' <summary>
    ''' Holds one row per date in a FECHA column. Its position in the form's BindingContext is the
    ''' browse cursor that Anterior and Siguiente move.
    ''' </summary>
    Dim dtCodigo As DataTable
    Dim Color1 As String
    Dim Color2 As String
#End Region

    ''' <summary>
    ''' Color1 and Color2 are assigned only here, and _Closing writes them back to the configuration
    ''' file.
    ''' </summary>
    Private Sub ColorChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TopLeftColor.ColorChanged, BottomRightColor.ColorChanged
        Me.Refresh()
        Color1 = TopLeftColor.Color.Name.ToString
        Color2 = BottomRightColor.Color.Name.ToString
    End Sub

    'Este evento debe existir para poder ver el degradé en el formulario
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' The brush starts as Nothing so Finally can tell whether construction succeeded. If the
        ' constructor throws, for example on a zero-size client area, nothing is painted and
        ' nothing is disposed.
        Dim gradientBrush As Brush = Nothing
        Try
            gradientBrush = New System.Drawing.Drawing2D.LinearGradientBrush(Me.ClientRectangle, TopLeftColor.Color, BottomRightColor.Color, LinearGradientMode.ForwardDiagonal)
            e.Graphics.FillRectangle(gradientBrush, Me.ClientRectangle)
        Catch
        Finally
            If Not gradientBrush Is Nothing Then
                gradientBrush.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The grid style is rebuilt and the whole form repainted, since the gradient spans the full
    ''' client area. Any error from MakeStyleDetalle is ignored so that the repaint still happens.
    ''' </summary>
    Private Sub _Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Try
            MakeStyleDetalle()
        Catch ex As Exception
        End Try
        Me.Refresh()
    End Sub

#Region "Configuraciones"
    ''' <summary>
    ''' Only the keys Name &amp; "Color1" and Name &amp; "Color2" under configuration/Usuario in
    ''' ElriVo.xml are read. A missing file or section throws, and so does an "add" element without
    ''' a key or value attribute, because GetNamedItem then returns Nothing.
    ''' </summary>
    Private Sub Configuraciones()
        Dim DirConfiguracion As New FileInfo(Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly.Location) & "\ElriVo.xml")
        Dim doc As New XmlDocument()
        doc.Load(DirConfiguracion.FullName)
        For Each node As XmlNode In doc("configuration")("Usuario")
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
    ''' The current colour names are stored into existing entries and the file is saved on every
    ''' close. Keys absent from the file are not created.
    ''' </summary>
    Private Sub _Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Dim DirConfiguracion As New FileInfo(Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly.Location) & "\ElriVo.xml")
        Dim doc As New XmlDocument()
        doc.Load(DirConfiguracion.FullName)
        For Each node As XmlNode In doc("configuration")("Usuario")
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
        ' Asc returns 27 for Esc, which equals Keys.Escape.
        Select Case Asc(e.KeyChar)
            Case Keys.Escape
                Me.Close()
        End Select
    End Sub

    ''' <summary>
    ''' The previous table is emptied and then replaced by a new one. AsignarDataBinds therefore
    ''' shows the first date of the fresh list, because a new table starts at position 0.
    ''' </summary>
    Private Sub VerificarDatos()
        If CargarDatos Then
            dtCodigo.Rows.Clear()
            dtCodigo = objAuditoria.DsRecorrerCodigoMovimientos(Principal.EmpCodigo)
            AsignarDataBinds()
            CargarDatos = False
        End If
    End Sub

    Private Sub Limpiar()
        Label1.Text = ""
        dtDetalle.Rows.Clear()
        dgDetalle.DataSource = Nothing
        dgDetalle.TableStyles.Clear()
    End Sub

    ''' <summary>
    ''' Texto must come first in _Load, since it creates the tables that Limpiar and VerificarDatos
    ''' clear.
    ''' </summary>
    Private Sub Texto()
        dtCodigo = New DataTable("CODIGO")
        dtDetalle = New DataTable("AUDITORIA")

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

        AddHandler KeyPress, AddressOf Salir
    End Sub

    ''' <summary>
    ''' Configuraciones runs before VerificarDatos, so the saved colours are in place when the first
    ''' date's movements are shown.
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
        ' The currency manager clamps positions to the valid range. On the first date this stays
        ' put, and on the last date Siguiente stays there as well.
        Me.BindingContext.Item(dtCodigo).Position -= 1
        AsignarDataBinds()
    End Sub

    Private Sub Siguiente()
        VerificarDatos()
        Me.BindingContext.Item(dtCodigo).Position += 1
        AsignarDataBinds()
    End Sub

    Private Sub Buscar()
        ' The search key is the date rendered by SQL style 103 (dd/mm/yyyy). A key of "0" means
        ' the search was closed without a choice.
        MdBuscador.Buscar_Tabla("AUDITORIAMOVIMIENTOS", "MOVIMIENTO", "CONVERT(VARCHAR(10),FECHA,103)", "CONVERT(VARCHAR(10),FECHA,103)", _
                     "Buscar Movimiento", "EMPRESA = ", "", "", "", "", "", "", "", "", "", "", "")
        If MdBuscador.Campo_clave_tablas <> "0" Then
            ' Only the label and grid change. The position in dtCodigo stays where it was, so <<
            ' and >> resume from the last browsed date.
            Label1.Text = MdBuscador.Campo_clave_tablas
            AsignarDataBindsBuscar(MdBuscador.Campo_clave_tablas)
        End If
    End Sub
#End Region

    Private Sub AsignarDataBinds()
        Me.DataBindings.Clear()
        Me.Label1.DataBindings.Clear()
        ' The binding pushes the current row's FECHA into Label1.Text at once. Mostrar reads that
        ' text, and the bindings are then removed so the label keeps the value.
        Label1.DataBindings.Add(New System.Windows.Forms.Binding("Text", dtCodigo, "FECHA"))
        Mostrar(Label1.Text)
        cmdSiguiente.Focus()
        Me.DataBindings.Clear()
        Me.Label1.DataBindings.Clear()
    End Sub

    Private Sub AsignarDataBindsBuscar(ByVal parametro As String)
        Me.DataBindings.Clear()
        Me.Label1.DataBindings.Clear()
        Mostrar(parametro)
        cmdBuscar.Focus()
    End Sub

    ''' <summary>Fills the grid with the movements audited on the date (dd/mm/yyyy).</summary>
    Private Sub Mostrar(ByVal fecha As String)
        ' If the fetch below throws, dtDetalle is left as the just-cleared table, so Finally takes
        ' the empty branch and clears the grid.
        dtDetalle.Rows.Clear()
        Try
            dtDetalle = objAuditoria.DsRecorrerDescripcionMovimientos(fecha, Principal.EmpCodigo)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            MakeStyleDetalle()
            ' VelneLin refills the same table on each call; the grid lets go of it so that binding
            ' it again shows the new rows (Mono's grid misses the first refill).
            dgDetalle.DataSource = Nothing
            If Not dtDetalle.Rows.Count = 0 Then
                dgDetalle.DataSource = dtDetalle
                ' This selects the last row. For example, with 12 rows the cell is (11, 0).
                dgDetalle.CurrentCell = New DataGridCell(dtDetalle.Rows.Count - 1, 0)
            Else
                dgDetalle.TableStyles.Clear()
                dgDetalle.DataSource = Nothing
            End If
        End Try
    End Sub

#Region "Separación del Detalle"
    ''' <summary>
    ''' The style only applies when the bound table is named "AUDITORIA". Its column widths add up
    ''' to 1025 pixels, so narrower grids scroll horizontally.
    ''' </summary>
    Private Sub MakeStyleDetalle()
        Dim MyGridTableStyle As New DataGridTableStyle
        MyGridTableStyle.MappingName = "AUDITORIA"
        MyGridTableStyle.AlternatingBackColor = Color.LightGray
        MyGridTableStyle.AllowSorting = False

        AgregarColumna(MyGridTableStyle, "HORAABM", "Hora", 55)
        AgregarColumna(MyGridTableStyle, "MOVIMIENTO", "Movimiento", 160)
        AgregarColumna(MyGridTableStyle, "SUCURSAL", "Sucursal", 100)
        AgregarColumna(MyGridTableStyle, "COMPROBANTE", "Comprobante", 120)
        AgregarColumna(MyGridTableStyle, "NUMERO", "Número", 100)
        AgregarColumna(MyGridTableStyle, "FECHAMOVIMIENTO", "Fecha Mov.", 80)
        AgregarColumna(MyGridTableStyle, "MONEDA", "Moneda", 80)
        AgregarColumna(MyGridTableStyle, "IMPORTE", "Importe", 100)
        AgregarColumna(MyGridTableStyle, "USUARIO", "Usuario", 120)
        AgregarColumna(MyGridTableStyle, "ABM", "Acción", 110)

        MyGridTableStyle.SelectionBackColor = Color.PaleGreen
        MyGridTableStyle.HeaderFont = New Font("Microsoft Sans Serif", 8, FontStyle.Bold)
        dgDetalle.TableStyles.Clear()
        dgDetalle.TableStyles.Add(MyGridTableStyle)
        dgDetalle.ReadOnly = True
    End Sub

    ''' <summary>
    ''' Columns appear in the order of the calls, and each one is read-only regardless of the grid's
    ''' own setting.
    ''' </summary>
    Private Sub AgregarColumna(ByVal estilo As DataGridTableStyle, ByVal campo As String, ByVal titulo As String, ByVal ancho As Integer)
        Dim columna As New DataGridTextBoxColumn()
        columna.MappingName = campo
        columna.HeaderText = titulo
        columna.Width = ancho
        columna.ReadOnly = True
        estilo.GridColumnStyles.Add(columna)
    End Sub
#End Region

    Private Sub dgDetalle_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dgDetalle.MouseUp
        ' Moving focus to >> after a click in the grid sends later key presses to that button
        ' rather than to the grid.
        cmdSiguiente.Focus()
    End Sub

End Class
