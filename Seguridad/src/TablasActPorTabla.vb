Option Strict Off
Option Explicit On

Imports Reportes
Imports CrystalDecisions.CrystalReports.Engine
Imports VelneLin.Auditoria
Imports LaMarvin.Windows.Forms
Imports Funcion.Funcion
Imports MetroFramework

Public Class TablasActPorTabla
    Dim auditoria As New VelneLin.Auditoria
    Dim ds1, ds2 As DataSet
    Dim newRow1 As DataRow
    Dim i As Integer

    Dim condicion, orden As String
#Region "CambiarColor"
    ''' <summary>
    ''' Repaints at once so the new gradient shows, and keeps the color names in Color1 and Color2
    ''' so that _Closing can write them back to the settings file.
    ''' </summary>
    Private Sub ColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles BottomRightColor.ColorChanged, TopLeftColor.ColorChanged
        Refresh()
        Color1 = TopLeftColor.Color.Name.ToString
        Color2 = BottomRightColor.Color.Name.ToString
    End Sub
    Dim Color1, Color2 As String
    ''' <summary>
    ''' Fills the whole client area with a diagonal gradient from TopLeftColor to BottomRightColor,
    ''' in place of the default background; the brush is disposed in Finally whether or not painting
    ''' succeeds.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
        Dim linearBrush As Brush
        Try
            linearBrush = New System.Drawing.Drawing2D.LinearGradientBrush(Me.ClientRectangle, TopLeftColor.Color, BottomRightColor.Color, System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal)
            e.Graphics.FillRectangle(linearBrush, Me.ClientRectangle)
        Catch
        Finally
            If Not linearBrush Is Nothing Then
                linearBrush.Dispose()
            End If
        End Try
    End Sub
#End Region
    ''' <summary>
    ''' The gradient is sized to ClientRectangle, so the form is repainted on every resize to
    ''' stretch it to the new size.
    ''' </summary>
    Private Sub _Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Restores per-form settings from ElriVo.xml in the assembly's folder: among the "add" nodes
    ''' under configuration/Usuario, the one whose key equals the form's Name gives the window
    ''' state, and the keys Name+"Color1" and Name+"Color2" give the gradient color names.
    ''' </summary>
    Private Sub Configuraciones()

        ' Obtener el Directorio donde se encuentra almancenado la Dll
        Dim Dir As Reflection.Assembly = reflection.Assembly.GetExecutingAssembly()
        Dim path As String = Dir.Location
        Dim DirectorioActual As String = path
        DirectorioActual = IO.Path.GetDirectoryName(path)

        Dim Archivo As New IO.FileInfo(DirectorioActual + "\ElriVo.xml")

        Dim documento As Xml.XmlDocument
        Dim nodo As Xml.XmlNode

        documento = New Xml.XmlDocument
        documento.Load(Archivo.FullName)

        For Each nodo In documento("configuration")("Usuario")
            If nodo.Name = "add" Then
                If nodo.Attributes.GetNamedItem("key").Value = Name.ToString Then
                    ' Only the value "1" maximizes; any other value leaves the window Normal.
                    If nodo.Attributes.GetNamedItem("value").Value = "1" Then
                        Me.WindowState = FormWindowState.Maximized
                    Else
                        Me.WindowState = FormWindowState.Normal
                    End If
                End If
                If nodo.Attributes.GetNamedItem("key").Value = Name.ToString + "Color1" Then
                    TopLeftColor.Color = Color.FromName(nodo.Attributes.GetNamedItem("value").Value.ToString)
                End If
                If nodo.Attributes.GetNamedItem("key").Value = Name.ToString + "Color2" Then
                    BottomRightColor.Color = Color.FromName(nodo.Attributes.GetNamedItem("value").Value.ToString)
                End If
            End If
        Next

    End Sub
    ''' <summary>
    ''' Mirror of Configuraciones: rewrites the same three keys with the current window state ("1"
    ''' when maximized, "0" otherwise) and the color names held in Color1 and Color2, then saves the
    ''' file. It only updates nodes that already exist and never adds new ones.
    ''' </summary>
    Private Sub _Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' Obtener el Directorio donde se encuentra almancenado la Dll
        Dim Dir As Reflection.Assembly = reflection.Assembly.GetExecutingAssembly()
        Dim path As String = Dir.Location
        Dim DirectorioActual As String = path
        DirectorioActual = IO.Path.GetDirectoryName(path)

        Dim Archivo As New IO.FileInfo(DirectorioActual + "\ElriVo.xml")

        Dim documento As Xml.XmlDocument
        Dim nodo As Xml.XmlNode

        documento = New Xml.XmlDocument
        documento.Load(Archivo.FullName)

        For Each nodo In documento("configuration")("Usuario")
            If nodo.Name = "add" Then
                If nodo.Attributes.GetNamedItem("key").Value = Name.ToString Then
                    If Me.WindowState = FormWindowState.Maximized Then
                        nodo.Attributes.GetNamedItem("value").Value = "1"
                    Else
                        nodo.Attributes.GetNamedItem("value").Value = "0"
                    End If
                End If
                If nodo.Attributes.GetNamedItem("key").Value = Name.ToString + "Color1" Then
                    nodo.Attributes.GetNamedItem("value").Value = Color1
                End If
                If nodo.Attributes.GetNamedItem("key").Value = Name.ToString + "Color2" Then
                    nodo.Attributes.GetNamedItem("value").Value = Color2
                End If
            End If
        Next
        documento.Save(Archivo.FullName)
    End Sub
    ''' <summary>
    ''' Hooked to the form's KeyPress in Texto rather than through Handles; character 27 is Escape,
    ''' which closes the form.
    ''' </summary>
    Private Sub Salir(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim KeyAscii As Short = Asc(e.KeyChar)
        If KeyAscii = 27 Then Me.Close()
    End Sub
    ''' <summary>
    ''' Fills the table combo from auditoria.Tablas and appends one blank row as a "no table"
    ''' choice. i is set to the row count plus one before the Add, so i - 1 indexes the new row:
    ''' with 5 rows, i = 6 and the blank row is Rows(5).
    ''' </summary>
    Sub CargarCombo()
        ds1 = auditoria.Tablas
        i = ds1.Tables("Table").Rows.Count + 1
        newRow1 = ds1.Tables("Table").NewRow()
        ds1.Tables("Table").Rows.Add(newRow1)
        ds1.Tables("Table").Rows(i - 1)("ARCHIVO") = ""
        ds1.Tables("Table").Rows(i - 1)("VALOR") = ""

        FlatComboBox1.DataSource = ds1
        FlatComboBox1.DisplayMember = "Table.ARCHIVO"
        FlatComboBox1.ValueMember = "Table.VALOR"

        ' Selecting the last item picks the blank row, so by default SelectedValue is "" and
        ' ArmarCondicion adds no table filter.
        FlatComboBox1.SelectedIndex = FlatComboBox1.Items.Count - 1
    End Sub
    ''' <summary>
    ''' Resets every criterion to its default: user range empty, both dates set to today, title on
    ''' every page checked, and the combo reloaded with the blank entry selected.
    ''' </summary>
    Private Sub Limpiar()
        TextBox1.Text = ""
        TextBox2.Text = ""

        Fecha1.ResetText()
        Fecha2.ResetText()

        Fecha1.Text = Now.ToShortDateString
        Fecha2.Text = Now.ToShortDateString

        FlatCheckBox1.Checked = True

        CargarCombo()

    End Sub
    ''' <summary>
    ''' Sets the visible captions and tooltips and attaches the Escape handler; it runs once from
    ''' _Load.
    ''' </summary>
    Private Sub Texto()

        Label1.Text = "Desde Usuario"
        Label3.Text = "Hasta Usuario"
        Label5.Text = "Archivo"

        Label6.Text = "Desde Fecha"
        Label7.Text = "Hasta Fecha"

        FlatCheckBox1.Text = "Título en Todas las Páginas"

        cmdMostrar.Text = "&Mostrar"
        cmdLimpiar.Text = "&Limpiar"

        Tool1.SetToolTip(cmdMostrar, "Muestra el Informe")
        Tool1.SetToolTip(cmdLimpiar, "Limpia los criterios de selección")

        AddHandler Me.KeyPress, AddressOf Salir

    End Sub
    ''' <summary>
    ''' Validaciones must pass before ArmarCondicion, and ArmarCondicion must run before the report
    ''' is built, because infTablasActPorTabla reads the condicion field that it fills.
    ''' </summary>
    Private Sub cmdMostrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMostrar.Click
        If Validaciones() Then
            ArmarCondicion()
            infTablasActPorTabla()
        End If
    End Sub
    Private Sub _Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AsignarEventos(Me)

        Limpiar()
        Texto()

        Configuraciones()
    End Sub
    Private Sub cmdLimpiar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLimpiar.Click
        Limpiar()
    End Sub
    ''' <summary>
    ''' Only characters found in StringCadena get through; any other key is swallowed by setting
    ''' KeyAscii to 0 and marking the event handled. Enter moves to TextBox2, and '*' (42) opens the
    ''' user lookup instead of being typed.
    ''' </summary>
    Private Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress
        Dim KeyAscii As Short = Asc(e.KeyChar)
        If InStr(StringCadena, Chr(KeyAscii)) = 0 Then
            KeyAscii = 0
        Else
            If KeyAscii = 13 Then TextBox2.Focus()

            If KeyAscii = 42 Then
                Buscar_Tabla("USUARIO", "DESUSUARIO", "CODUSUARIO", "CODUSUARIO", "Buscar Usuario", "", "", "", "", "", "", "", "", "", "", "", "")
                ' A key of 0 means the lookup returned nothing, so the box keeps its contents;
                ' otherwise the key goes in Tag and the description in Text.
                If Campo_clave_tablas <> 0 Then
                    TextBox1.Tag = Campo_clave_tablas
                    TextBox1.Text = Campo_descripcion_tablas
                End If
                KeyAscii = 0
            End If
        End If
        If KeyAscii = 0 Then
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Same filtering and '*' user lookup as TextBox1, except that Enter moves on to the table
    ''' combo.
    ''' </summary>
    Private Sub TextBox2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox2.KeyPress
        Dim KeyAscii As Short = Asc(e.KeyChar)
        If InStr(StringCadena, Chr(KeyAscii)) = 0 Then
            KeyAscii = 0
        Else
            If KeyAscii = 13 Then FlatComboBox1.Focus()

            If KeyAscii = 42 Then
                Buscar_Tabla("USUARIO", "DESUSUARIO", "CODUSUARIO", "CODUSUARIO", "Buscar Usuario", "", "", "", "", "", "", "", "", "", "", "", "")
                If Campo_clave_tablas <> 0 Then
                    TextBox2.Tag = Campo_clave_tablas
                    TextBox2.Text = Campo_descripcion_tablas
                End If
                KeyAscii = 0
            End If
        End If
        If KeyAscii = 0 Then
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Filters keys against StringCadena like the text boxes; Enter moves to Fecha1, and there is
    ''' no lookup key here.
    ''' </summary>
    Private Sub FlatComboBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles FlatComboBox1.KeyPress
        Dim KeyAscii As Short = Asc(e.KeyChar)
        If InStr(StringCadena, Chr(KeyAscii)) = 0 Then
            KeyAscii = 0
        Else
            If KeyAscii = 13 Then Fecha1.Focus()

        End If
        If KeyAscii = 0 Then
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' No character filtering here: Enter moves to Fecha2, and '*' shows the date control's own
    ''' message.
    ''' </summary>
    Private Sub Fecha1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Fecha1.KeyPress
        Dim KeyAscii As Short = Asc(e.KeyChar)
        If KeyAscii = 13 Then Fecha2.Focus()

        If KeyAscii = 42 Then
            Mensaje(Fecha1.Mensaje, Nothing)
        End If
    End Sub
    Private Sub Fecha2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Fecha2.KeyPress
        Dim KeyAscii As Short = Asc(e.KeyChar)
        If KeyAscii = 13 Then cmdMostrar.Focus()

        If KeyAscii = 42 Then
            Mensaje(Fecha2.Mensaje, Nothing)
        End If
    End Sub
    ''' <summary>
    ''' Up and Down arrows cycle focus around the criteria in the order TextBox1, TextBox2,
    ''' FlatComboBox1, Fecha1, Fecha2, and wrap from the last back to the first. Marking the key
    ''' handled keeps the control from acting on it as well.
    ''' </summary>
    Private Sub TextBox1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                Fecha2.Focus()
                e.Handled = True
            Case Keys.Down
                TextBox2.Focus()
                e.Handled = True
        End Select
    End Sub
    Private Sub TextBox2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox2.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                TextBox1.Focus()
                e.Handled = True
            Case Keys.Down
                FlatComboBox1.Focus()
                e.Handled = True
        End Select
    End Sub
    Private Sub Fecha1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Fecha1.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                FlatComboBox1.Focus()
                e.Handled = True
            Case Keys.Down
                Fecha2.Focus()
                e.Handled = True
        End Select
    End Sub
    Private Sub Fecha2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Fecha2.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                Fecha1.Focus()
                e.Handled = True
            Case Keys.Down
                TextBox1.Focus()
                e.Handled = True
        End Select
    End Sub
    ''' <summary>
    ''' Calls descripcion_rango with a new throwaway Label and shows whatever it returns through
    ''' Mensaje when focus leaves the box.
    ''' </summary>
    Private Sub TextBox1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.Validated
        Mensaje(funcion.descripcion_rango(TextBox1, New Label, "DESUSUARIO", "USUARIO", "DESUSUARIO", EmpCodigo), Nothing)
    End Sub
    Private Sub TextBox2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox2.Validated
        Mensaje(funcion.descripcion_rango(TextBox2, New Label, "DESUSUARIO", "USUARIO", "DESUSUARIO", EmpCodigo), Nothing)
    End Sub
    Private Sub Fecha1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Fecha1.Validated
        Mensaje(Fecha1.Mensaje, Nothing)
    End Sub
    Private Sub Fecha2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Fecha2.Validated
        Mensaje(Fecha2.Mensaje, Nothing)
    End Sub
    ''' <summary>
    ''' Checks the ranges only when both ends are filled in; a single bound is always accepted. On
    ''' failure it shows a message, moves focus to the "hasta" control and returns False.
    ''' </summary>
    Public Function Validaciones() As Boolean
        If TextBox1.Text.Length <> 0 And TextBox2.Text.Length <> 0 Then
            ' The users are compared as text, not as numbers, so the order is string order.
            If TextBox2.Text < TextBox1.Text Then
                Mensaje("El Hasta no puede ser menor al desde. Favor Verifique....", Nothing)
                TextBox2.Focus()
                Return False
            End If
        End If

        If Fecha1.FechaCadena <> "" And Fecha2.FechaCadena <> "" Then
            If Fecha2.FechaDate < Fecha1.FechaDate Then
                Mensaje("La fecha debe ser mayor", Nothing)
                Fecha2.Focus()
                Return False
            End If
        End If
        Return True
    End Function
    ''' <summary>
    ''' Builds the extra SQL criteria in condicion. Every piece begins with AND, so the result is
    ''' empty when no filter is set. Single quotes are doubled in each value before it is placed
    ''' inside a quoted literal.
    ''' </summary>
    Private Sub ArmarCondicion()
        Dim desde As String = TextBox1.Text.Replace("'", "''")
        Dim hasta As String = TextBox2.Text.Replace("'", "''")
        Dim tabla As String = Convert.ToString(FlatComboBox1.SelectedValue).Replace("'", "''")
        Dim fechaDesde As String = Fecha1.FechaCadena.Replace("'", "''")
        Dim fechaHasta As String = Fecha2.FechaCadena.Replace("'", "''")
        condicion = ""
        ' Exactly one of these three branches runs when at least one user bound is given: both
        ' bounds give a closed range, and one bound gives a one-sided range.
        If TextBox1.Text.Length <> 0 And TextBox2.Text.Length <> 0 Then
            condicion &= "AND A.USUARIO >= '" & desde & "' AND A.USUARIO <= '" & hasta & "' "
        End If
        If TextBox1.Text.Length <> 0 And TextBox2.Text.Length = 0 Then
            condicion &= "AND A.USUARIO >= '" & desde & "'"
        End If
        If TextBox1.Text.Length = 0 And TextBox2.Text.Length <> 0 Then
            condicion &= "AND A.USUARIO <= '" & hasta & "' "
        End If
        ' The blank combo entry has the value "", so it adds no TABLA filter.
        If FlatComboBox1.SelectedValue <> "" Then
            condicion &= "AND A.TABLA = '" & tabla & "' "
        End If

        ' The bounds are padded to the start and end of their days, so a range from one date to
        ' the same date covers 00:00:00 through 23:59:59 of that day.
        If Fecha1.FechaCadena <> "" And Fecha2.FechaCadena <> "" Then
            condicion &= "AND A.FECHA >= CAST('" & fechaDesde & " 00:00:00 ' AS DATETIME) AND CAST(A.FECHA AS DATETIME) <= CAST('" & fechaHasta & " 23:59:59 ' AS DATETIME) "
        End If
        If Fecha1.FechaCadena <> "" And Fecha2.FechaCadena = "" Then
            condicion &= "AND A.FECHA >= CAST('" & fechaDesde & " 00:00:00 ' AS DATETIME) "
        End If
        If Fecha1.FechaCadena = "" And Fecha2.FechaCadena <> "" Then
            condicion &= "AND A.FECHA <= CAST('" & fechaHasta & " 23:59:59 ' AS DATETIME) "
        End If
    End Sub
    ''' <summary>
    ''' Turns the checkbox into the 1/0 flag Todas and passes it, with the raw user and date texts
    ''' and the condicion built by ArmarCondicion, to informe.infTablasActPorTabla. It then shows
    ''' the result in a new maximized viewer, with the group tree hidden.
    ''' </summary>
    Private Sub infTablasActPorTabla()
        Dim Todas As Byte

        If FlatCheckBox1.Checked Then
            Todas = 1
        Else
            Todas = 0
        End If

        ver = New VerInformes
        reporte = New Reportes.infTablasActPorTabla
        reporte.SetDataSource(informe.infTablasActPorTabla(TextBox1.Text, TextBox2.Text, Fecha1.FechaCadena, Fecha2.FechaCadena, condicion, Todas))
        ver.MyCrystalReportViewer1.DisplayGroupTree = False
        ver.MyCrystalReportViewer1.ReportSource = reporte
        ver.WindowState = FormWindowState.Maximized
        ver.Show()
    End Sub
End Class
