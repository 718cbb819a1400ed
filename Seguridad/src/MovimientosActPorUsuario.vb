' A filter form that collects a user range, a file, a date range and an action, and opens the
' audit movements report in a Crystal Reports viewer. On load it wires events, resets the fields,
' sets the label texts, then reads the window state and gradient colours saved for this form. On
' closing it writes the state and colours back to the same XML file. Mostrar first checks that
' neither range is reversed, then builds a SQL fragment in condicion and passes it, with the raw
' field values, to informe to fill the report. Key handlers give a fixed keyboard path through the
' fields, and '*' opens a user lookup.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports System.Reflection
Imports System.IO
Imports System.XML
Imports System.Threading.Thread
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports vbWindowsUI
Imports Funcion
Imports VelneLin
Imports BD
''' <summary>
''' Filter screen for the audit report. It keeps window state and gradient colours in ElriVo.xml,
''' stored in the assembly's folder.
''' </summary>
Public Class MovimientosActPorUsuario
    ''' <summary>
    ''' Supplies the dataset for the file combo through Movimientos, fetched again each time
    ''' CargarCombo runs.
    ''' </summary>
    Dim auditoria As New Auditoria
    Dim ds1, ds2 As DataSet
    Dim newRow1 As DataRow
    ''' <summary>
    ''' Row count plus one, so i - 1 is the index of the blank row CargarCombo appends.
    ''' </summary>
    Dim i As Integer
    ''' <summary>
    ''' SQL fragment rebuilt by ArmarCondicion on each Mostrar. Every clause starts with "AND ", and
    ''' the fragment is empty when no filter is set.
    ''' </summary>
    Dim condicion As String
    Dim orden As String
    ''' <summary>
    ''' Colour names written to ElriVo.xml on closing. Only ColorChanged assigns them, so they stay
    ''' Nothing until a colour picker raises that event.
    ''' </summary>
    Dim Color1 As String
    Dim Color2 As String

    ''' <summary>
    ''' Repaints so the new gradient shows at once, and keeps the colour names that _Closing saves
    ''' and Configuraciones reads back with Color.FromName.
    ''' </summary>
    Private Sub ColorChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TopLeftColor.ColorChanged, BottomRightColor.ColorChanged
        Me.Refresh()
        Color1 = TopLeftColor.Color.Name.ToString
        Color2 = BottomRightColor.Color.Name.ToString
    End Sub

    ''' <summary>
    ''' Fills the whole client area with a diagonal gradient from the top-left colour to the
    ''' bottom-right colour, instead of the default background. LinearGradientBrush throws on an
    ''' empty rectangle, for example when the window is minimized, and the empty Catch absorbs that.
    ''' Finally frees the brush on either path.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim LGbrush As Brush
        Try
            LGbrush = New LinearGradientBrush(Me.ClientRectangle, Me.TopLeftColor.Color, Me.BottomRightColor.Color, LinearGradientMode.ForwardDiagonal)
            e.Graphics.FillRectangle(LGbrush, Me.ClientRectangle)
        Catch
        Finally
            If Not LGbrush Is Nothing Then LGbrush.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' The gradient is sized to ClientRectangle, so each resize forces a full repaint. Without it,
    ''' the old gradient would stay stretched or partly drawn.
    ''' </summary>
    Private Sub _Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Reads ElriVo.xml from the folder of the running assembly and applies the entries keyed by
    ''' this form's Name. For a form named F, the keys are F (value "1" means maximized, any other
    ''' value means normal), FColor1 and FColor2. A missing file or a missing configuration/Usuario
    ''' element throws here.
    ''' </summary>
    Private Sub Configuraciones()
        Dim objDoc As System.Xml.XmlDocument
        Dim objNodo As XmlNode
        Dim path As String = System.Reflection.Assembly.GetExecutingAssembly().Location
        Dim dirpath As String = path
        dirpath = System.IO.Path.GetDirectoryName(path)
        Dim inF As FileInfo = New FileInfo(dirpath & "\ElriVo.xml")
        objDoc = New System.Xml.XmlDocument
        objDoc.Load(inF.FullName)
        ' Nodes not named "add" are skipped. An add node without a key attribute would fail on
        ' GetNamedItem(...).Value.
        For Each objNodo In objDoc("configuration")("Usuario")
            If objNodo.Name = "add" Then
                If objNodo.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
                    If objNodo.Attributes.GetNamedItem("value").Value = "1" Then
                        Me.WindowState = FormWindowState.Maximized
                    Else
                        Me.WindowState = FormWindowState.Normal
                    End If
                End If
                If objNodo.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color1" Then
                    Me.TopLeftColor.Color = Color.FromName(objNodo.Attributes.GetNamedItem("value").Value.ToString)
                End If
                If objNodo.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color2" Then
                    Me.BottomRightColor.Color = Color.FromName(objNodo.Attributes.GetNamedItem("value").Value.ToString)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Mirrors Configuraciones: it only overwrites the value of entries that already exist, so keys
    ''' absent from the file are never added and this form's settings are then not kept. The file is
    ''' then saved in place.
    ''' </summary>
    Private Sub _Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Dim objDoc As System.Xml.XmlDocument
        Dim objNodo As XmlNode
        Dim path As String = System.Reflection.Assembly.GetExecutingAssembly().Location
        Dim dirpath As String = path
        dirpath = System.IO.Path.GetDirectoryName(path)
        Dim inF As FileInfo = New FileInfo(dirpath & "\ElriVo.xml")
        objDoc = New System.Xml.XmlDocument
        objDoc.Load(inF.FullName)
        For Each objNodo In objDoc("configuration")("Usuario")
            If objNodo.Name = "add" Then
                If objNodo.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
                    If Me.WindowState = FormWindowState.Maximized Then
                        objNodo.Attributes.GetNamedItem("value").Value = "1"
                    Else
                        objNodo.Attributes.GetNamedItem("value").Value = "0"
                    End If
                End If
                If objNodo.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color1" Then
                    objNodo.Attributes.GetNamedItem("value").Value = Color1
                End If
                If objNodo.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color2" Then
                    objNodo.Attributes.GetNamedItem("value").Value = Color2
                End If
            End If
        Next
        objDoc.Save(inF.FullName)
    End Sub

    ''' <summary>
    ''' Esc (ASCII 27) closes the form. Texto attaches this handler to the form's KeyPress, and
    ''' _Load calls Texto once, so the handler is added once.
    ''' </summary>
    Private Sub Salir(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim KeyAscii As Short = Asc(e.KeyChar)
        If KeyAscii = 27 Then Me.Close()
    End Sub

    ''' <summary>
    ''' Appends a row with empty ARCHIVO and VALOR and selects it as the last item, so the default
    ''' choice means no file filter. With 5 rows returned, i becomes 6 and the blank row is row 5.
    ''' Without a "Table" table, the combo is left as it was and a message asks the user to reload.
    ''' </summary>
    Sub CargarCombo()
        ds1 = auditoria.Movimientos
        If ds1.Tables.Contains("Table") Then
            i = ds1.Tables("Table").Rows.Count + 1
            newRow1 = ds1.Tables("Table").NewRow()
            ds1.Tables("Table").Rows.Add(newRow1)
            ds1.Tables("Table").Rows(i - 1)("ARCHIVO") = ""
            ds1.Tables("Table").Rows(i - 1)("VALOR") = ""
            FlatComboBox1.DataSource = ds1
            FlatComboBox1.DisplayMember = "Table.ARCHIVO"
            FlatComboBox1.ValueMember = "Table.VALOR"
            FlatComboBox1.SelectedIndex = FlatComboBox1.Items.Count - 1
        Else
            MessageBox.Show("Vuelva a cargar la ventana", "ATENCIÓN")
        End If
    End Sub

    Private Sub Limpiar()
        TextBox1.Text = ""
        TextBox2.Text = ""
        Fecha1.ResetText()
        Fecha2.ResetText()
        Fecha1.Text = Now.ToShortDateString
        Fecha2.Text = Now.ToShortDateString
        FlatCheckBox1.Checked = True
        CargarCombo()
        CargarAccion()
        FlatComboBox2.SelectedIndex = 0
        TextBox1.Focus()
    End Sub

    Sub CargarAccion()
        FlatComboBox2.Items.Clear()
        FlatComboBox2.Items.Add("TODOS")
        FlatComboBox2.Items.Add("INSERTAR")
        FlatComboBox2.Items.Add("MODIFICAR")
        FlatComboBox2.Items.Add("ELIMINAR")
    End Sub

    Private Sub Texto()
        Label1.Text = "Desde Usuario"
        Label3.Text = "Hasta Usuario"
        Label5.Text = "Archivo"
        Label6.Text = "Desde Fecha"
        Label7.Text = "Hasta Fecha"
        Label2.Text = "Acción"
        FlatCheckBox1.Text = "Título en Todas las Páginas"
        cmdMostrar.Text = "&Mostrar"
        cmdLimpiar.Text = "&Limpiar"
        Tool1.SetToolTip(cmdMostrar, "Muestra el Informe")
        Tool1.SetToolTip(cmdLimpiar, "Limpia los criterios de selección")
        AddHandler Me.KeyPress, AddressOf Salir
    End Sub

    ''' <summary>
    ''' Validation must pass before condicion is built, and condicion must be built before the
    ''' report reads it.
    ''' </summary>
    Private Sub cmdMostrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMostrar.Click
        If Validaciones() Then
            ArmarCondicion()
            infMovimientosActPorUsuario()
        End If
    End Sub

    ''' <summary>
    ''' Configuraciones runs last, so the saved window state and colours win over anything set
    ''' before it.
    ''' </summary>
    Private Sub _Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AsignarEventos(Me)
        Limpiar()
        Texto()
        Configuraciones()
    End Sub

    Private Sub cmdLimpiar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLimpiar.Click
        Limpiar()
    End Sub

    Private Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        ' StringCadena lists the allowed characters, and any other key is suppressed. Enter moves
        ' on to TextBox2. '*' (42) opens the user lookup on USUARIO, and a nonzero key returned
        ' fills Tag with the key and Text with the description. The asterisk itself is then
        ' swallowed.
        If InStr(StringCadena, Chr(KeyAscii)) = 0 Then
            KeyAscii = 0
        Else
            If KeyAscii = 13 Then
                TextBox2.Focus()
            End If
            If KeyAscii = 42 Then
                'Busqueda
                Buscar_Tabla("USUARIO", "DESUSUARIO", "CODUSUARIO", "CODUSUARIO", "Buscar Usuario", "", "", "", "", "", "", "", "", "", "", "", "")
                If Not Campo_clave_tablas = 0 Then
                    TextBox1.Tag = Campo_clave_tablas
                    TextBox1.Text = Campo_descripcion_tablas
                End If
                KeyAscii = 0
            End If
        End If
        ' Handled keeps rejected or consumed characters out of the text box.
        If KeyAscii = 0 Then e.Handled = True
    End Sub

    ''' <summary>
    ''' Same filtering and lookup as TextBox1, except that Enter moves to the file combo.
    ''' </summary>
    Private Sub TextBox2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox2.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        If InStr(StringCadena, Chr(KeyAscii)) = 0 Then
            KeyAscii = 0
        Else
            If KeyAscii = 13 Then
                FlatComboBox1.Focus()
            End If
            If KeyAscii = 42 Then
                'Busqueda
                Buscar_Tabla("USUARIO", "DESUSUARIO", "CODUSUARIO", "CODUSUARIO", "Buscar Usuario", "", "", "", "", "", "", "", "", "", "", "", "")
                If Not Campo_clave_tablas = 0 Then
                    TextBox2.Tag = Campo_clave_tablas
                    TextBox2.Text = Campo_descripcion_tablas
                End If
                KeyAscii = 0
            End If
        End If
        If KeyAscii = 0 Then e.Handled = True
    End Sub

    ''' <summary>
    ''' Only filters characters; Enter moves to the first date.
    ''' </summary>
    Private Sub FlatComboBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles FlatComboBox1.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        If InStr(StringCadena, Chr(KeyAscii)) = 0 Then
            KeyAscii = 0
        Else
            If KeyAscii = 13 Then
                Fecha1.Focus()
            End If
        End If
        If KeyAscii = 0 Then e.Handled = True
    End Sub

    ''' <summary>
    ''' No character filter here. Enter advances to Fecha2, and '*' shows the control's own message.
    ''' </summary>
    Private Sub Fecha1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Fecha1.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        If KeyAscii = 13 Then
            Fecha2.Focus()
        End If
        If KeyAscii = 42 Then
            Mensaje(Fecha1.Mensaje)
        End If
    End Sub

    Private Sub Fecha2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Fecha2.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        If KeyAscii = 13 Then
            cmdMostrar.Focus()
        End If
        If KeyAscii = 42 Then
            Mensaje(Fecha2.Mensaje)
        End If
    End Sub

    ''' <summary>
    ''' Up and Down cycle TextBox1, TextBox2, Fecha1, Fecha2 and back to TextBox1. The file combo is
    ''' not in this cycle.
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
                Fecha1.Focus()
                e.Handled = True
        End Select
    End Sub

    Private Sub Fecha1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Fecha1.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                TextBox2.Focus()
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

    Private Sub TextBox1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.Validated
        Dim desde As New Label

        ' The Label is a throwaway target for descripcion_rango, and only the returned message is
        ' shown.
        Mensaje(funcion.descripcion_rango(TextBox1, desde, "DESUSUARIO", "USUARIO", "DESUSUARIO", EmpCodigo))
    End Sub

    Private Sub TextBox2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox2.Validated
        Dim hasta As New Label

        Mensaje(funcion.descripcion_rango(TextBox2, hasta, "DESUSUARIO", "USUARIO", "DESUSUARIO", EmpCodigo))
    End Sub

    Private Sub Fecha1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Fecha1.Validated
        Mensaje(Fecha1.Mensaje)
    End Sub

    Private Sub Fecha2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Fecha2.Validated
        Mensaje(Fecha2.Mensaje)
    End Sub

    ''' <summary>
    ''' Rejects a reversed user range or date range, and checks each range only when both ends are
    ''' filled. Users compare as strings, so "9" to "10" is rejected because "10" sorts before "9".
    ''' </summary>
    Function Validaciones() As Boolean
        If TextBox1.Text.Length <> 0 And TextBox2.Text.Length <> 0 Then
            If TextBox2.Text.Trim < TextBox1.Text.Trim Then
                Mensaje("El Hasta no puede ser menor al desde. Favor Verifique....")
                TextBox2.Focus()
                Return False
            End If
        End If
        If Fecha1.FechaCadena <> "" And Fecha2.FechaCadena <> "" Then
            If Fecha2.FechaDate < Fecha1.FechaDate Then
                Mensaje("La fecha debe ser mayor")
                Fecha2.Focus()
                Return False
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Builds the WHERE fragment. The three user branches are mutually exclusive, and single quotes
    ''' are doubled, so O'NEIL becomes O''NEIL. For users ANA to LUIS and action MODIFICAR, the
    ''' result is "AND A.USUARIO &gt;= 'ANA' AND A.USUARIO &lt;= 'LUIS' AND A.MODIFICAR = 1 ".
    ''' </summary>
    Private Sub ArmarCondicion()
        condicion = ""

        If TextBox1.Text.Length <> 0 And TextBox2.Text.Length <> 0 Then
            condicion = condicion + "AND A.USUARIO >= '" + TextBox1.Text.Replace("'", "''") + "' AND A.USUARIO <= '" + TextBox2.Text.Replace("'", "''") + "' "
        End If
        If TextBox1.Text.Length <> 0 And TextBox2.Text.Length = 0 Then
            condicion = condicion + "AND A.USUARIO >= '" + TextBox1.Text.Replace("'", "''") + "'"
        End If
        If TextBox1.Text.Length = 0 And TextBox2.Text.Length <> 0 Then
            condicion = condicion + "AND A.USUARIO <= '" + TextBox2.Text.Replace("'", "''") + "' "
        End If

        ' The blank row from CargarCombo has VALOR "", so it adds no MOVIMIENTO clause.
        If FlatComboBox1.SelectedValue <> "" Then condicion = condicion + "AND A.MOVIMIENTO = '" + FlatComboBox1.SelectedValue + "' "

        If (Fecha1.FechaCadena <> "") And (Fecha2.FechaCadena <> "") Then
            ' Both days are included in full: the start date from 00:00:00 and the end date up to
            ' 23:59:59.
            condicion = condicion + "AND A.FECHA >= CAST('" + Fecha1.FechaCadena + " 00:00:00 ' AS DATETIME) AND CAST(A.FECHA AS DATETIME) <= CAST('" + Fecha2.FechaCadena + " 23:59:59 ' AS DATETIME) "
        End If

        If (Fecha1.FechaCadena <> "") And (Fecha2.FechaCadena = "") Then
            condicion = condicion + "AND A.FECHA >= CAST('" + Fecha1.FechaCadena + " 00:00:00 ' AS DATETIME) "
        End If

        If (Fecha1.FechaCadena = "") And (Fecha2.FechaCadena <> "") Then
            condicion = condicion + "AND A.FECHA <= CAST('" + Fecha2.FechaCadena + " 23:59:59 ' AS DATETIME) "
        End If

        'ACCIÓN

        Dim par As Object = FlatComboBox2.SelectedItem
        Select Case par

            Case "INSERTAR"
                condicion += "AND A.INSERTAR = 1 "

            Case "MODIFICAR"
                condicion += "AND A.MODIFICAR = 1 "

            Case "ELIMINAR"
                condicion += "AND A.ELIMINAR = 1 "

        End Select

    End Sub

    ''' <summary>
    ''' Turns the checkbox into 1 or 0 for the data call, and passes both the raw field values and
    ''' condicion. The viewer opens maximized with the group tree hidden. Show is not modal, so the
    ''' filter form stays usable for another run.
    ''' </summary>
    Private Sub infMovimientosActPorUsuario()
        Dim tmarco As Byte

        If FlatCheckBox1.Checked Then
            tmarco = 1
        Else
            tmarco = 0
        End If

        ver = New VerInformes
        reporte = New Reportes.infMovimientosActPorUsuario
        reporte.SetDataSource(informe.infMovimientosActPorUsuario(TextBox1.Text, TextBox2.Text, Fecha1.FechaCadena, Fecha2.FechaCadena, condicion, tmarco))
        ver.MyCrystalReportViewer1.DisplayGroupTree = False
        ver.MyCrystalReportViewer1.ReportSource = reporte
        ver.WindowState = FormWindowState.Maximized
        ver.Show()
    End Sub

End Class
