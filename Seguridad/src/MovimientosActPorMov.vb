Imports System.Reflection
Imports System.IO
Imports System.Xml
Imports System.ComponentModel

Partial Public Class MovimientosActPorMov
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Supplies the rows for the movement combo through Movimientos(); CargarCombo calls it again
    ''' on every reset, so each Limpiar re-queries.
    ''' </summary>
    Dim auditoria As New VelneLin.Auditoria
    ''' <summary>
    ''' ds1 stays bound as FlatComboBox1's DataSource after CargarCombo, so it must keep its "Table"
    ''' table for the "Table.ARCHIVO" and "Table.VALOR" members to resolve.
    ''' </summary>
    Dim ds1, ds2 As DataSet
    Dim newRow1 As DataRow
    ''' <summary>
    ''' Holds the row count plus one while CargarCombo appends its blank row, so that i - 1 is the
    ''' index of the new row.
    ''' </summary>
    Dim i As Integer
    ''' <summary>
    ''' condicion is rebuilt from scratch by ArmarCondicion on each Mostrar click and then handed to
    ''' the report query; every clause it adds starts with "AND".
    ''' </summary>
    Dim condicion, orden As String
    ''' <summary>
    ''' Color names captured in ColorChanged and written back to the configuration file by _Closing.
    ''' </summary>
    Dim Color1, Color2 As String

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Refresh repaints the gradient with the new colors at once; the color names are kept as
    ''' strings because that is the form Color.FromName reads back in Configuraciones.
    ''' </summary>
    Private Sub ColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TopLeftColor.ColorChanged, BottomRightColor.ColorChanged
        Me.Refresh()
        Color1 = Me.TopLeftColor.Color.Name.ToString
        Color2 = Me.BottomRightColor.Color.Name.ToString
    End Sub
    ''' <summary>
    ''' Fills the whole client area with a diagonal gradient from TopLeftColor to BottomRightColor.
    ''' An empty client rectangle, as when the form is minimized, makes the LinearGradientBrush
    ''' constructor throw; the Catch then leaves the background unpainted, and Finally disposes the
    ''' brush only if it was created.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim b As System.Drawing.Brush
        Try
            b = New System.Drawing.Drawing2D.LinearGradientBrush(Me.ClientRectangle, Me.TopLeftColor.Color, Me.BottomRightColor.Color, System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal)
            e.Graphics.FillRectangle(b, Me.ClientRectangle)
        Catch
        Finally
            If Not (b Is Nothing) Then
                b.Dispose()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' The gradient is stretched over ClientRectangle, so the whole form is repainted on resize;
    ''' otherwise only the newly exposed strip would be redrawn and the bands would not line up.
    ''' </summary>
    Private Sub _Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Me.Refresh()
    End Sub
    ''' <summary>
    ''' Loads ElriVo.xml from the executing assembly's folder and scans the "add" entries under
    ''' configuration/Usuario. For a form named X, key X with value "1" maximizes it and any other
    ''' value restores it; keys XColor1 and XColor2 set the two gradient colors by name. A missing
    ''' file or section, or an "add" entry without key or value attributes, raises an exception.
    ''' </summary>
    Private Sub Configuraciones()
        Dim MyFile As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly
        Dim ruta As String = MyFile.Location
        Dim pathouth As String = ruta
        pathouth = Path.GetDirectoryName(ruta)
        Dim MyFileXML As New FileInfo(pathouth & "\ElriVo.xml")
        Dim xmlDox As New XmlDocument
        xmlDox.Load(MyFileXML.FullName)
        ' Child nodes other than "add" elements, such as XML comments, are skipped by the Name
        ' check below.
        For Each xmlNod As XmlNode In xmlDox("configuration")("Usuario")
            If xmlNod.Name = "add" Then
                If xmlNod.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
                    If xmlNod.Attributes.GetNamedItem("value").Value = "1" Then
                        Me.WindowState = FormWindowState.Maximized
                    Else
                        Me.WindowState = FormWindowState.Normal
                    End If
                End If
                If xmlNod.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color1" Then
                    Me.TopLeftColor.Color = System.Drawing.Color.FromName(xmlNod.Attributes.GetNamedItem("value").Value.ToString)
                End If
                If xmlNod.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color2" Then
                    Me.BottomRightColor.Color = System.Drawing.Color.FromName(xmlNod.Attributes.GetNamedItem("value").Value.ToString)
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Mirrors Configuraciones on close: it writes "1" or "0" for the window state and the stored
    ''' color names into the matching entries. It only updates entries that already exist and never
    ''' adds new ones, so a form whose keys are absent keeps no settings.
    ''' </summary>
    Private Sub _Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Dim MyFile As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly
        Dim ruta As String = MyFile.Location
        Dim pathouth As String = ruta
        pathouth = Path.GetDirectoryName(ruta)
        Dim MyFileXML As New FileInfo(pathouth & "\ElriVo.xml")
        Dim xmlDox As New XmlDocument
        xmlDox.Load(MyFileXML.FullName)
        For Each xmlNod As XmlNode In xmlDox("configuration")("Usuario")
            If xmlNod.Name = "add" Then
                If xmlNod.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
                    If WindowState = FormWindowState.Maximized Then
                        xmlNod.Attributes.GetNamedItem("value").Value = "1"
                    Else
                        xmlNod.Attributes.GetNamedItem("value").Value = "0"
                    End If
                End If
                If xmlNod.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color1" Then
                    xmlNod.Attributes.GetNamedItem("value").Value = Color1
                End If
                If xmlNod.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color2" Then
                    xmlNod.Attributes.GetNamedItem("value").Value = Color2
                End If
            End If
        Next
        ' Saves the document even when no key matched, rewriting the file with its existing
        ' content.
        xmlDox.Save(MyFileXML.FullName)
    End Sub
    ''' <summary>
    ''' Attached to the form's KeyPress in Texto; character 27 (Escape) closes the form, which also
    ''' runs _Closing and saves settings.
    ''' </summary>
    Private Sub Salir(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim Keyascii As Short = CShort(Asc(e.KeyChar))
        If Keyascii = 27 Then
            Me.Close()
        End If
    End Sub
    ''' <summary>
    ''' Appends an empty row (ARCHIVO and VALOR both "") and selects it as the default, and
    ''' ArmarCondicion adds no movement filter for an empty value. For example, 5 returned rows give
    ''' i = 6, the blank row lands at index 5, and SelectedIndex becomes 5. Without a "Table" the
    ''' combo is left unbound and the user is told to reload.
    ''' </summary>
    Public Sub CargarCombo()
        ds1 = auditoria.Movimientos()
        If ds1.Tables.Contains("Table") Then
            ' i is computed before Rows.Add, so i - 1 matches the index of the row added next.
            i = ds1.Tables("Table").Rows.Count + 1
            newRow1 = ds1.Tables("Table").NewRow
            ds1.Tables("Table").Rows.Add(newRow1)
            ds1.Tables("Table").Rows(i - 1)("ARCHIVO") = ""
            ds1.Tables("Table").Rows(i - 1)("VALOR") = ""
            Me.FlatComboBox1.DataSource = ds1
            Me.FlatComboBox1.DisplayMember = "Table.ARCHIVO"
            Me.FlatComboBox1.ValueMember = "Table.VALOR"
            Me.FlatComboBox1.SelectedIndex = Me.FlatComboBox1.Items.Count - 1
        Else
            MessageBox.Show("Vuelva a cargar la ventana", "ATENCIÓN")
        End If
    End Sub
    Private Sub Limpiar()
        Me.TextBox1.Text = ""
        Me.TextBox2.Text = ""
        Me.Fecha1.ResetText()
        Me.Fecha2.ResetText()
        Me.Fecha1.Text = Now.ToShortDateString
        Me.Fecha2.Text = Now.ToShortDateString
        Me.FlatCheckBox1.Checked = True
        CargarCombo()
        CargarAccion()
        Me.FlatComboBox2.SelectedIndex = 0
    End Sub
    Sub CargarAccion()
        Me.FlatComboBox2.Items.Clear()
        Me.FlatComboBox2.Items.Add("TODOS")
        Me.FlatComboBox2.Items.Add("INSERTAR")
        Me.FlatComboBox2.Items.Add("MODIFICAR")
        Me.FlatComboBox2.Items.Add("ELIMINAR")
    End Sub
    ''' <summary>
    ''' Called once from _Load; calling it again would attach Salir a second time.
    ''' </summary>
    Private Sub Texto()
        Me.Label1.Text = "Desde Usuario"
        Me.Label3.Text = "Hasta Usuario"
        Me.Label5.Text = "Archivo"
        Me.Label6.Text = "Desde Fecha"
        Me.Label7.Text = "Hasta Fecha"
        Me.Label2.Text = "Acción"
        Me.FlatCheckBox1.Text = "Título en Todas las Páginas"
        Me.cmdMostrar.Text = "&Mostrar"
        Me.cmdLimpiar.Text = "&Limpiar"
        Me.Tool1.SetToolTip(cmdMostrar, "Muestra el Informe")
        Me.Tool1.SetToolTip(cmdLimpiar, "Limpia los criterios de selección")
        AddHandler Me.KeyPress, AddressOf Salir
    End Sub
    ''' <summary>
    ''' The filter is built and the report opened only when Validaciones accepts the ranges.
    ''' </summary>
    Private Sub cmdMostrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMostrar.Click
        If Validaciones() Then
            ArmarCondicion()
            infMovimientosActualizados()
        End If
    End Sub
    ''' <summary>
    ''' Limpiar loads the data and defaults, Texto sets the captions, and Configuraciones runs last
    ''' so the saved window state and colors override the designer values.
    ''' </summary>
    Private Sub _Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AsignarEventos(Me)
        Limpiar()
        Texto()
        Configuraciones()
    End Sub
    Private Sub cmdLimpiar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLimpiar.Click
        Limpiar()
    End Sub

    ''' <summary>
    ''' Characters not found in StringCadena are swallowed by setting Keyascii to 0 and then
    ''' Handled, so Enter (13) and '*' (42) reach their branches only if StringCadena contains them.
    ''' '*' opens the user lookup; a nonzero Campo_clave_tablas fills Tag and Text, and the '*'
    ''' itself is never typed.
    ''' </summary>
    Private Sub TextBox1_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress
        Dim Keyascii As Short = CShort(Asc(e.KeyChar))
        If InStr(StringCadena, Chr(Keyascii)) = 0 Then
            Keyascii = 0
        Else
            If Keyascii = 13 Then
                Me.TextBox2.Focus()
            End If
            If Keyascii = 42 Then
                Buscar_Tabla("USUARIO", "DESUSUARIO", "CODUSUARIO", "CODUSUARIO", "Buscar Usuario", "", "", "", "", "", "", "", "", "", "", "", "")
                If Campo_clave_tablas <> 0 Then
                    Me.TextBox1.Tag = Campo_clave_tablas
                    Me.TextBox1.Text = Campo_descripcion_tablas
                End If
                Keyascii = 0
            End If
        End If
        If Keyascii = 0 Then
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Same filtering and lookup as TextBox1, but Enter moves on to the movement combo.
    ''' </summary>
    Private Sub TextBox2_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox2.KeyPress
        Dim Keyascii As Short = CShort(Asc(e.KeyChar))
        If InStr(StringCadena, Chr(Keyascii)) = 0 Then
            Keyascii = 0
        Else
            If Keyascii = 13 Then
                Me.FlatComboBox1.Focus()
            End If
            If Keyascii = 42 Then
                Buscar_Tabla("USUARIO", "DESUSUARIO", "CODUSUARIO", "CODUSUARIO", "Buscar Usuario", "", "", "", "", "", "", "", "", "", "", "", "")
                If Campo_clave_tablas <> 0 Then
                    Me.TextBox2.Tag = Campo_clave_tablas
                    Me.TextBox2.Text = Campo_descripcion_tablas
                End If
                Keyascii = 0
            End If
        End If
        If Keyascii = 0 Then
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Filters characters through StringCadena like the text boxes; Enter moves to the first date.
    ''' </summary>
    Private Sub FlatComboBox1_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles FlatComboBox1.KeyPress
        Dim Keyascii As Short = CShort(Asc(e.KeyChar))
        If InStr(StringCadena, Chr(Keyascii)) = 0 Then
            Keyascii = 0
        Else
            If Keyascii = 13 Then
                Me.Fecha1.Focus()
            End If
        End If
        If Keyascii = 0 Then
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' The date boxes get no character filter; '*' shows the control's own Mensaje text.
    ''' </summary>
    Private Sub Fecha1_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Fecha1.KeyPress
        Dim Keyascii As Short = CShort(Asc(e.KeyChar))
        If Keyascii = 13 Then
            Me.Fecha2.Focus()
        End If
        If Keyascii = 42 Then
            Mensaje(Me.Fecha1.Mensaje, Nothing)
        End If
    End Sub
    Private Sub Fecha2_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Fecha2.KeyPress
        Dim Keyascii As Short = CShort(Asc(e.KeyChar))
        If Keyascii = 13 Then
            Me.cmdMostrar.Focus()
        End If
        If Keyascii = 42 Then
            Mensaje(Me.Fecha2.Mensaje, Nothing)
        End If
    End Sub
    ''' <summary>
    ''' Up and Down cycle focus through TextBox1, TextBox2, Fecha1 and Fecha2 and wrap at both ends;
    ''' the movement combo is not part of this arrow loop.
    ''' </summary>
    Private Sub TextBox1_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyDown
        Select Case e.KeyCode
            Case System.Windows.Forms.Keys.Up
                Me.Fecha2.Focus()
                e.Handled = True
            Case System.Windows.Forms.Keys.Down
                Me.TextBox2.Focus()
                e.Handled = True
        End Select
    End Sub
    Private Sub TextBox2_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox2.KeyDown
        Select Case e.KeyCode
            Case System.Windows.Forms.Keys.Up
                Me.TextBox1.Focus()
                e.Handled = True
            Case System.Windows.Forms.Keys.Down
                Me.Fecha1.Focus()
                e.Handled = True
        End Select
    End Sub
    Private Sub Fecha1_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Fecha1.KeyDown
        Select Case e.KeyCode
            Case System.Windows.Forms.Keys.Up
                Me.TextBox2.Focus()
                e.Handled = True
            Case System.Windows.Forms.Keys.Down
                Me.Fecha2.Focus()
                e.Handled = True
        End Select
    End Sub
    Private Sub Fecha2_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Fecha2.KeyDown
        Select Case e.KeyCode
            Case System.Windows.Forms.Keys.Up
                Me.Fecha1.Focus()
                e.Handled = True
            Case System.Windows.Forms.Keys.Down
                Me.TextBox1.Focus()
                e.Handled = True
        End Select
    End Sub
    ''' <summary>
    ''' descripcion_rango is given a new throwaway Label as its second argument, and its result is
    ''' passed to Mensaje.
    ''' </summary>
    Private Sub TextBox1_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox1.Validated
        Mensaje(funcion.descripcion_rango(Me.TextBox1, New System.Windows.Forms.Label(), "DESUSUARIO", "USUARIO", "DESUSUARIO", EmpCodigo))
    End Sub
    Private Sub TextBox2_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox2.Validated
        Mensaje(funcion.descripcion_rango(Me.TextBox2, New System.Windows.Forms.Label(), "DESUSUARIO", "USUARIO", "DESUSUARIO", EmpCodigo))
    End Sub
    Private Sub Fecha1_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Fecha1.Validated
        Mensaje(Me.Fecha1.Mensaje, Nothing)
    End Sub
    Private Sub Fecha2_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Fecha2.Validated
        Mensaje(Me.Fecha2.Mensaje, Nothing)
    End Sub
    ''' <summary>
    ''' The user range is checked only when both boxes are filled, comparing trimmed strings, so "B"
    ''' to "A" is rejected and focus returns to the Hasta box. Dates are compared as FechaDate
    ''' values only when both FechaCadena strings are non-empty.
    ''' </summary>
    Public Function Validaciones() As Boolean
        If Me.TextBox1.Text.Length <> 0 And Me.TextBox2.Text.Length <> 0 Then
            If Me.TextBox2.Text.Trim < Me.TextBox1.Text.Trim Then
                Mensaje("El Hasta no puede ser menor al desde. Favor Verifique....", Nothing)
                Me.TextBox2.Focus()
                Return False
            End If
        End If
        If Me.Fecha1.FechaCadena <> "" And Me.Fecha2.FechaCadena <> "" Then
            If Me.Fecha2.FechaDate < Me.Fecha1.FechaDate Then
                Mensaje("La fecha debe ser mayor", Nothing)
                Me.Fecha2.Focus()
                Return False
            End If
        End If
        Return True
    End Function
    ''' <summary>
    ''' Builds condicion from whichever criteria are filled, and single quotes in user text are
    ''' doubled: a Desde of O'NEIL alone yields AND A.USUARIO &gt;= 'O''NEIL'. Dates are widened to
    ''' 00:00:00 at the start and 23:59:59 at the end, so the whole final day is included.
    ''' </summary>
    Private Sub ArmarCondicion()
        condicion = ""
        If Me.TextBox1.Text.Length <> 0 And Me.TextBox2.Text.Length <> 0 Then
            condicion &= "AND A.USUARIO >= '" & Replace(Me.TextBox1.Text, "'", "''") & "' AND A.USUARIO <= '" & Replace(Me.TextBox2.Text, "'", "''") & "' "
        End If
        If Me.TextBox1.Text.Length <> 0 And Me.TextBox2.Text.Length = 0 Then
            condicion &= "AND A.USUARIO >= '" & Replace(Me.TextBox1.Text, "'", "''") & "'"
        End If
        If Me.TextBox1.Text.Length = 0 And Me.TextBox2.Text.Length <> 0 Then
            condicion &= "AND A.USUARIO <= '" & Replace(Me.TextBox2.Text, "'", "''") & "' "
        End If
        If Me.FlatComboBox1.SelectedValue <> "" Then
            condicion &= "AND A.MOVIMIENTO = '" & Me.FlatComboBox1.SelectedValue & "' "
        End If
        If Me.Fecha1.FechaCadena <> "" And Me.Fecha2.FechaCadena <> "" Then
            condicion &= "AND A.FECHA >= CAST('" & Me.Fecha1.FechaCadena & " 00:00:00 ' AS DATETIME) AND CAST(A.FECHA AS DATETIME) <= CAST('" & Me.Fecha2.FechaCadena & " 23:59:59 ' AS DATETIME) "
        End If
        If Me.Fecha1.FechaCadena <> "" And Me.Fecha2.FechaCadena = "" Then
            condicion &= "AND A.FECHA >= CAST('" & Me.Fecha1.FechaCadena & " 00:00:00 ' AS DATETIME) "
        End If
        If Me.Fecha1.FechaCadena = "" And Me.Fecha2.FechaCadena <> "" Then
            condicion &= "AND A.FECHA <= CAST('" & Me.Fecha2.FechaCadena & " 23:59:59 ' AS DATETIME) "
        End If
        Select Case Me.FlatComboBox2.SelectedItem
            Case "INSERTAR"
                condicion &= "AND A.INSERTAR = 1 "
            Case "MODIFICAR"
                condicion &= "AND A.MODIFICAR = 1 "
            Case "ELIMINAR"
                condicion &= "AND A.ELIMINAR = 1 "
        End Select
    End Sub
    ''' <summary>
    ''' The checkbox becomes total = 1 or 0. The raw text box values, date strings, the condicion
    ''' built just before, and total are passed to informe.infMovimientosActPorMov, and the result
    ''' becomes the report's data source. The viewer opens maximized and non-modal with the group
    ''' tree hidden, so several reports can be open at once.
    ''' </summary>
    Private Sub infMovimientosActualizados()
        Dim total As Byte

        If Me.FlatCheckBox1.Checked Then
            total = 1
        Else
            total = 0
        End If

        ver = New VerInformes
        reporte = New Reportes.infMovimientosActPorMov
        reporte.SetDataSource(informe.infMovimientosActPorMov(Me.TextBox1.Text, Me.TextBox2.Text, Me.Fecha1.FechaCadena, Me.Fecha2.FechaCadena, condicion, total))
        ver.MyCrystalReportViewer1.DisplayGroupTree = False
        ver.MyCrystalReportViewer1.ReportSource = reporte
        ver.WindowState = System.Windows.Forms.FormWindowState.Maximized
        ver.Show()
    End Sub

End Class
