' A Windows Forms screen that collects a user range, an optional table and a date range, turns
' them into a SQL filter string and shows a report of table activity for them. On load it wires
' events, clears the fields, sets the Spanish captions and then applies the window state and
' gradient colours read from ElriVo.xml; closing writes them back. The background is a diagonal
' gradient between the two colour pickers, repainted on resize or colour change. cmdMostrar runs
' Validaciones, then ArmarCondicion fills the shared condicion field, which infTablasActPorFecha
' hands to the report data source.
Imports System.Windows.Forms
Imports System.Drawing
Imports vb = Microsoft.VisualBasic
Imports System.Math
Imports System.Drawing.Printing
Imports System.String
Imports System.IO
Imports System.xml
Imports System.Reflection
Imports VelneLin
Public Class TablasActPorFecha
    ''' <summary>
    ''' Source of the table list that CargarCombo loads into the combo.
    ''' </summary>
    Dim auditoria As New Auditoria
    Dim ds1, ds2 As DataSet
    Dim newRow1 As DataRow
    Dim i As Integer
    ''' <summary>
    ''' Filled by ArmarCondicion; every clause begins with "AND ", and it stays empty when no
    ''' criterion is set.
    ''' </summary>
    Dim condicion As String
    Dim orden As String

    ''' <summary>
    ''' Filled by ColorChanged and written back to ElriVo.xml by _Closing.
    ''' </summary>
    Dim Color1 As String
    Dim Color2 As String
    ''' <summary>
    ''' Refresh comes first so the gradient is repainted at once; the colour names are kept for
    ''' _Closing, which writes them to ElriVo.xml so Color.FromName can read them back on the next
    ''' load.
    ''' </summary>
    Private Sub ColorChanged(ByVal sender As Object, _
            ByVal e As System.EventArgs) Handles _
            TopLeftColor.ColorChanged, _
            BottomRightColor.ColorChanged
        Me.Refresh()
        Color1 = TopLeftColor.Color.Name.ToString
        Color2 = BottomRightColor.Color.Name.ToString
    End Sub
    ''' <summary>
    ''' The base class is not called, so the gradient is the whole background; a zero-size client
    ''' area, as when minimized, makes the brush constructor throw, and the empty Catch then skips
    ''' painting.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim b As Brush
        Try
            b = New System.Drawing.Drawing2D.LinearGradientBrush(Me.ClientRectangle, _
                TopLeftColor.Color, _
                BottomRightColor.Color, _
                System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal)
            e.Graphics.FillRectangle(b, ClientRectangle)
        Catch ex As Exception
        Finally
            If Not b Is Nothing Then b.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' The gradient is sized from ClientRectangle, so any resize must repaint it fully.
    ''' </summary>
    Private Sub _Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Me.Refresh()
    End Sub
    ''' <summary>
    ''' Reads ElriVo.xml from the assembly's folder. Under configuration/Usuario, an "add" entry
    ''' whose key is the form name holds "1" for maximized. Keys with "Color1" and "Color2" appended
    ''' hold the two gradient colour names. A missing file or node throws here.
    ''' </summary>
    Private Sub Configuraciones()
        ' The file is looked up beside the executing assembly, not in the current working
        ' directory.
        Dim assem As Assembly = Assembly.GetExecutingAssembly
        Dim ruta As String = assem.Location
        Dim strRutaApp As String = ruta
        strRutaApp = Path.GetDirectoryName(ruta)

        Dim f As New FileInfo(strRutaApp + "\ElriVo.xml")

        Dim doc As New XmlDocument
        doc.Load(f.FullName)
        Dim objeto As XmlNode
        ' Child nodes of Usuario not named "add", such as comments, are skipped; an "add" element
        ' lacking a key or value attribute throws NullReferenceException.
        For Each objeto In doc("configuration")("Usuario")
            If objeto.Name = "add" Then
                ' Each entry matches at most one check: for a form named X, key "X" is the window
                ' state, "XColor1" the top-left colour and "XColor2" the bottom-right one.
                If objeto.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
                    If objeto.Attributes.GetNamedItem("value").Value = "1" Then
                        Me.WindowState = FormWindowState.Maximized
                    Else
                        Me.WindowState = FormWindowState.Normal
                    End If

                End If
                If objeto.Attributes.GetNamedItem("key").Value = Me.Name.ToString + "Color1" Then
                    TopLeftColor.Color = Color.FromName(objeto.Attributes.GetNamedItem("value").Value.ToString)
                End If
                If objeto.Attributes.GetNamedItem("key").Value = Me.Name.ToString + "Color2" Then
                    BottomRightColor.Color = Color.FromName(objeto.Attributes.GetNamedItem("value").Value.ToString)
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Only entries that already exist in ElriVo.xml are updated; missing keys are not added. The
    ''' file is saved on every close.
    ''' </summary>
    Private Sub _Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Dim assem As Assembly = Assembly.GetExecutingAssembly
        Dim ruta As String = assem.Location
        Dim strRutaApp As String = ruta
        strRutaApp = Path.GetDirectoryName(ruta)

        Dim f As New FileInfo(strRutaApp + "\ElriVo.xml")

        Dim doc As New XmlDocument
        doc.Load(f.FullName)
        Dim objeto As XmlNode
        ' Walks the same nodes and keys as Configuraciones, but writes values instead of reading
        ' them.
        For Each objeto In doc("configuration")("Usuario")
            If objeto.Name = "add" Then
                If objeto.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
                    If Me.WindowState = FormWindowState.Maximized Then
                        objeto.Attributes.GetNamedItem("value").Value = "1"
                    Else
                        objeto.Attributes.GetNamedItem("value").Value = "0"
                    End If

                End If
                If objeto.Attributes.GetNamedItem("key").Value = Me.Name.ToString + "Color1" Then
                    ' Color1 and Color2 hold whatever names ColorChanged last stored.
                    objeto.Attributes.GetNamedItem("value").Value = Color1
                End If
                If objeto.Attributes.GetNamedItem("key").Value = Me.Name.ToString + "Color2" Then
                    objeto.Attributes.GetNamedItem("value").Value = Color2
                End If
            End If
        Next
        'Grabamos las modificaciones
        doc.Save(f.FullName)
    End Sub
    ''' <summary>
    ''' Attached in Texto with AddHandler instead of Handles; Asc of the Escape character is 27, the
    ''' same value as Keys.Escape.
    ''' </summary>
    Private Sub Salir(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim Key As Short
        Key = Asc(e.KeyChar)
        If Key = Keys.Escape Then
            Close()
        End If
    End Sub
    ''' <summary>
    ''' Appends an empty row so the combo's last item stands for "any table"; selected, its
    ''' SelectedValue is "" and ArmarCondicion adds no TABLA clause. Example: with 5 rows from
    ''' Tablas, i becomes 6, the new row is index 5 and SelectedIndex is set to 5.
    ''' </summary>
    Public Sub CargarCombo()
        ds1 = auditoria.Tablas
        i = ds1.Tables("Table").Rows.Count + 1
        newRow1 = ds1.Tables("Table").NewRow
        ds1.Tables("Table").Rows.Add(newRow1)
        ' Rows.Add appends at the end, so index i - 1 is the row just added.
        ds1.Tables("Table").Rows(i - 1).Item("ARCHIVO") = ""
        ds1.Tables("Table").Rows(i - 1).Item("VALOR") = ""

        Me.FlatComboBox1.DataSource = ds1
        ' The "Table." prefix binds through the DataSet to its table named "Table".
        Me.FlatComboBox1.DisplayMember = "Table.ARCHIVO"
        Me.FlatComboBox1.ValueMember = "Table.VALOR"
        Me.FlatComboBox1.SelectedIndex = Me.FlatComboBox1.Items.Count - 1

    End Sub
    ''' <summary>
    ''' Also reruns CargarCombo, so each clear reloads the table list and selects its blank entry;
    ''' both dates go back to today.
    ''' </summary>
    Private Sub Limpiar()
        TextBox1.Text = ""
        TextBox2.Text = ""
        Fecha1.ResetText()
        Fecha2.ResetText()
        Fecha1.Text = Now.ToShortDateString
        Fecha2.Text = Now.ToShortDateString
        Me.FlatCheckBox1.Checked = True
        CargarCombo()
    End Sub
    Private Sub Texto()
        Label1.Text = "Desde Usuario"
        Label3.Text = "Hasta Usuario"
        Label5.Text = "Archivo"
        Label6.Text = "Desde Fecha"
        Label7.Text = "Hasta Fecha"
        Me.FlatCheckBox1.Text = "Título en Todas las Páginas"
        cmdMostrar.Text = "&Mostrar"
        cmdLimpiar.Text = "&Limpiar"
        'ToolTips
        Tool1.SetToolTip(cmdMostrar, "Muestra el Informe")
        Tool1.SetToolTip(cmdLimpiar, "Limpia los criterios de selección")
        ' Texto runs once, from _Load; calling it again would attach Salir a second time.
        AddHandler Me.KeyPress, AddressOf Salir
    End Sub
    Private Sub cmdMostrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMostrar.Click
        If Validaciones() Then
            ArmarCondicion()
            infTablasActPorFecha()
        End If
    End Sub
    ''' <summary>
    ''' Configuraciones runs last, so the saved window state and colours override what Limpiar and
    ''' Texto set.
    ''' </summary>
    Private Sub _Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        AsignarEventos(Me)
        Limpiar()
        Texto()
        Configuraciones()
    End Sub
    Private Sub cmdLimpiar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLimpiar.Click
        Limpiar()
    End Sub
    ''' <summary>
    ''' Any character not in StringCadena is set to 0 and swallowed, so Enter moves focus only if
    ''' StringCadena contains it. Character 42, '*', opens the USUARIO lookup; a nonzero
    ''' Campo_clave_tablas puts the key in Tag and the description in Text, and the '*' itself is
    ''' suppressed.
    ''' </summary>
    Private Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress
        Dim Key As Short
        Key = Asc(e.KeyChar)
        If InStr(StringCadena, Chr(Key)) = 0 Then Key = 0
        If Key = Keys.Enter Then TextBox2.Focus()
        If Key = 42 Then
            Buscar_Tabla("USUARIO", "DESUSUARIO", "CODUSUARIO", "CODUSUARIO", "Buscar Usuario", "", "", "", "", "", "", "", "", "", "", "", "")
            If Campo_clave_tablas <> 0 Then
                TextBox1.Tag = Campo_clave_tablas
                TextBox1.Text = Campo_descripcion_tablas
            End If
            Key = 0
        End If
        If Key = 0 Then e.Handled = True
    End Sub
    ''' <summary>
    ''' Same filter and '*' lookup as TextBox1, for the upper end of the user range.
    ''' </summary>
    Private Sub TextBox2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox2.KeyPress
        Dim Key As Short
        Key = Asc(e.KeyChar)
        If InStr(StringCadena, Chr(Key)) = 0 Then Key = 0
        If Key = Keys.Enter Then FlatComboBox1.Focus()
        If Key = 42 Then
            Buscar_Tabla("USUARIO", "DESUSUARIO", "CODUSUARIO", "CODUSUARIO", "Buscar Usuario", "", "", "", "", "", "", "", "", "", "", "", "")
            If Campo_clave_tablas <> 0 Then
                TextBox2.Tag = Campo_clave_tablas
                TextBox2.Text = Campo_descripcion_tablas
            End If
            Key = 0
        End If
        If Key = 0 Then e.Handled = True
    End Sub
    ''' <summary>
    ''' Same character filter, with no lookup; Enter moves on to the first date.
    ''' </summary>
    Private Sub FlatComboBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles FlatComboBox1.KeyPress
        Dim Key As Short
        Key = Asc(e.KeyChar)
        If InStr(StringCadena, Chr(Key)) = 0 Then Key = 0
        If Key = Keys.Enter Then Fecha1.Focus()
        If Key = 0 Then e.Handled = True
    End Sub
    ''' <summary>
    ''' No character filter here; '*' shows the control's own Mensaje and is not suppressed.
    ''' </summary>
    Private Sub Fecha1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Fecha1.KeyPress
        Dim Key As Short
        Key = Asc(e.KeyChar)
        If Key = Keys.Enter Then Fecha2.Focus()
        If Key = 42 Then
            Mensaje(Fecha1.Mensaje, Nothing)
        End If
    End Sub
    Private Sub Fecha2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Fecha2.KeyPress
        Dim Key As Short
        Key = Asc(e.KeyChar)
        If Key = Keys.Enter Then cmdMostrar.Focus()
        If Key = 42 Then
            Mensaje(Fecha2.Mensaje, Nothing)
        End If
    End Sub
    ''' <summary>
    ''' Down cycles TextBox1, TextBox2, combo, Fecha1, Fecha2 and back to TextBox1, and Up runs the
    ''' reverse; the combo has no KeyDown handler, so arrows there stay with the combo.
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
    ''' A throwaway Label is passed to descripcion_rango, and its result goes to Mensaje.
    ''' </summary>
    Private Sub TextBox1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.Validated
        Dim lab As New Label
        Mensaje(funcion.descripcion_rango(TextBox1, lab, "DESUSUARIO", "USUARIO", "DESUSUARIO", EmpCodigo))
    End Sub
    Private Sub TextBox2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox2.Validated
        Dim lab As New Label
        Mensaje(funcion.descripcion_rango(TextBox2, lab, "DESUSUARIO", "USUARIO", "DESUSUARIO", EmpCodigo))
    End Sub
    Private Sub Fecha1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Fecha1.Validated
        Mensaje(Fecha1.Mensaje, Nothing)
    End Sub
    Private Sub Fecha2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Fecha2.Validated
        Mensaje(Fecha2.Mensaje, Nothing)
    End Sub
    ''' <summary>
    ''' Users are compared as text, so "10" counts as below "9" because '1' sorts before '9'. Dates
    ''' are compared only when both are filled in, and each failure focuses the upper field and
    ''' stops the report.
    ''' </summary>
    Function Validaciones() As Boolean
        If (TextBox1.Text.Length <> 0 And TextBox2.Text.Length <> 0) Then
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
    ''' Single quotes are doubled before each value goes into the SQL literal. Example: TextBox1
    ''' "ANA" with TextBox2 empty gives "AND A.USUARIO &gt;= 'ANA'".
    ''' </summary>
    Private Sub ArmarCondicion()
        condicion = ""
        If (TextBox1.Text.Length <> 0 And TextBox2.Text.Length <> 0) Then
            condicion = condicion + "AND A.USUARIO >= '" + TextBox1.Text.Replace("'", "''") + "' " + "AND A.USUARIO <= '" + TextBox2.Text.Replace("'", "''") + "' "
        End If
        If (TextBox1.Text.Length <> 0 And TextBox2.Text.Length = 0) Then
            condicion = condicion + "AND A.USUARIO >= '" + TextBox1.Text.Replace("'", "''") + "'"
        End If
        If (TextBox1.Text.Length = 0 And TextBox2.Text.Length <> 0) Then
            condicion = condicion + "AND A.USUARIO <= '" + TextBox2.Text.Replace("'", "''") + "' "
        End If
        ' The blank row added by CargarCombo has VALOR "", so picking it adds no table filter.
        If (FlatComboBox1.SelectedValue <> "") Then
            condicion = condicion + "AND A.TABLA = '" & CStr(FlatComboBox1.SelectedValue).Replace("'", "''") & "' "
        End If
        ' The lower date is taken from 00:00:00 and the upper up to 23:59:59, so both whole days
        ' are included; a one-sided range gets only its own bound.
        If Fecha1.FechaCadena <> "" And Fecha2.FechaCadena <> "" Then
            condicion = condicion + "AND A.FECHA >= CAST('" + Fecha1.FechaCadena.Replace("'", "''") + " 00:00:00 ' AS DATETIME) " + "AND CAST(A.FECHA AS DATETIME) <= CAST('" + Fecha2.FechaCadena.Replace("'", "''") + " 23:59:59 ' AS DATETIME) "
        End If
        If Fecha1.FechaCadena <> "" And Fecha2.FechaCadena = "" Then
            condicion = condicion + "AND A.FECHA >= CAST('" + Fecha1.FechaCadena.Replace("'", "''") + " 00:00:00 ' AS DATETIME) "
        End If
        If Fecha1.FechaCadena = "" And Fecha2.FechaCadena <> "" Then
            condicion = condicion + "AND A.FECHA <= CAST('" + Fecha2.FechaCadena.Replace("'", "''") + " 23:59:59 ' AS DATETIME) "
        End If
    End Sub
    ''' <summary>
    ''' The raw text box values and date strings are passed along with condicion. Each call creates
    ''' a new viewer and report and shows the viewer maximized and non-modal, so every click opens
    ''' another window.
    ''' </summary>
    Private Sub infTablasActPorFecha()
        Dim iTitulo As Byte
        If Me.FlatCheckBox1.Checked Then
            iTitulo = 1
        Else
            iTitulo = 0
        End If
        Ver = New VerInformes
        reporte = New Reportes.infTablasActPorFecha
        reporte.SetDataSource(informe.infTablasActPorFecha(TextBox1.Text, TextBox2.Text, Fecha1.FechaCadena, Fecha2.FechaCadena, condicion, iTitulo))
        Ver.MyCrystalReportViewer1.DisplayGroupTree = False
        Ver.MyCrystalReportViewer1.ReportSource = reporte
        Ver.WindowState = FormWindowState.Maximized
        Ver.Show()
    End Sub
End Class
