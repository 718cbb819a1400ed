' Collects a user range, an optional table and a date range, turns them into a SQL condition
' fragment, and opens a report viewer filled with the data returned for those criteria. On load
' the form wires its handlers, resets the fields, sets its captions and then applies the window
' state and gradient colours stored in ElriVo.xml beside the assembly. On closing it writes those
' same entries back. Enter and the arrow keys move focus between the filter fields, and '*' in
' either user box opens a user lookup.
Imports System.IO
Imports System.Xml
Imports System.ComponentModel
Public Class TablasActPorUsuario
    Dim auditoria As New VelneLin.Auditoria
    ''' <summary>
    ''' Holds the table list from auditoria.Tablas plus one appended blank row, and is the combo's
    ''' data source.
    ''' </summary>
    Dim ds1 As DataSet
    Dim ds2 As DataSet
    Dim newRow1 As DataRow
    Dim i As Integer
    ''' <summary>
    ''' Filled by ArmarCondicion and read by infTablasActPorUsuario, so it must be rebuilt before
    ''' each report. Every clause starts with "AND ", and the string stays empty when no criterion
    ''' is set.
    ''' </summary>
    Dim condicion As String
    Dim orden As String
    ''' <summary>
    ''' Color1 and Color2 are set only in ColorChanged, and _Closing writes them to the
    ''' Color1/Color2 entries of the XML file.
    ''' </summary>
    Dim Color1 As String
    Dim Color2 As String
    ''' <summary>
    ''' Either picker changing repaints the gradient and records both colour names for the save on
    ''' close.
    ''' </summary>
    Private Sub ColorChanged(ByVal sender As Object, ByVal e As _
      System.EventArgs) Handles BottomRightColor.ColorChanged, TopLeftColor.ColorChanged
        Refresh()
        Color1 = TopLeftColor.Color.Name.ToString
        Color2 = BottomRightColor.Color.Name.ToString
    End Sub
    ''' <summary>
    ''' Paints the client area with a diagonal gradient from the top-left colour to the bottom-right
    ''' colour instead of the plain background.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As _
      System.Windows.Forms.PaintEventArgs)
        Dim lgBrush As Brush
        Try
            lgBrush = _
              New System.Drawing.Drawing2D.LinearGradientBrush(Me.ClientRectangle, _
                    TopLeftColor.Color, BottomRightColor.Color, _
              System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal)
            e.Graphics.FillRectangle(lgBrush, Me.ClientRectangle)
        Catch
        Finally
            ' The brush is disposed in Finally so it is released even if painting throws; the
            ' empty Catch swallows any drawing error.
            If Not lgBrush Is Nothing Then
                lgBrush.Dispose()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' The gradient is sized to ClientRectangle, so it must be repainted whenever the client size
    ''' changes.
    ''' </summary>
    Private Sub _Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Me.Refresh()
    End Sub
    ''' <summary>
    ''' This reads ElriVo.xml from the assembly's folder. Entries are configuration/Usuario/add
    ''' items whose key is this form's Name, Name &amp; Color1, or Name &amp; Color2. A value of "1"
    ''' means maximized, and the colours are stored as colour names.
    ''' </summary>
    Private Sub Configuraciones()
        Dim CurrentAssembly As System.Reflection.Assembly
        CurrentAssembly = System.Reflection.Assembly.GetExecutingAssembly()
        Dim Path As String = CurrentAssembly.Location
        Path = System.IO.Path.GetDirectoryName(Path)
        Dim Archivo As New FileInfo(Path & "\ElriVo.xml")
        'creo un objeto documento xml
        Dim mixmldocumento As XmlDocument = New XmlDocument
        mixmldocumento.Load(Archivo.FullName)

        Dim nodo As XmlNode
        ' Each add entry is checked against all three keys independently, and a matching entry
        ' overrides the designer value.
        For Each nodo In mixmldocumento.Item("configuration").Item("Usuario")
            If nodo.Name = "add" Then
                If nodo.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
                    If nodo.Attributes.GetNamedItem("value").Value = "1" Then
                        Me.WindowState = FormWindowState.Maximized
                    Else
                        Me.WindowState = FormWindowState.Normal
                    End If
                End If
                If nodo.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color1" Then
                    Me.TopLeftColor.Color = Color.FromName(nodo.Attributes.GetNamedItem("value").Value.ToString)
                End If
                If nodo.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color2" Then
                    Me.BottomRightColor.Color = Color.FromName(nodo.Attributes.GetNamedItem("value").Value.ToString)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Mirrors Configuraciones with the same file and keys. It writes "1" or "0" for the window
    ''' state and the recorded colour names, then saves the file. Only add entries that already
    ''' exist are updated, and no new entries are created.
    ''' </summary>
    Private Sub _Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Dim CurrentAssembly As System.Reflection.Assembly
        CurrentAssembly = System.Reflection.Assembly.GetExecutingAssembly()
        Dim Path As String = CurrentAssembly.Location
        Path = System.IO.Path.GetDirectoryName(Path)
        Dim Archivo As New FileInfo(Path & "\ElriVo.xml")
        'creo un objeto documento xml
        Dim mixmldocumento As XmlDocument = New XmlDocument
        'lo cargo
        mixmldocumento.Load(Archivo.FullName)
        Dim nodo As XmlNode
        For Each nodo In mixmldocumento.Item("configuration").Item("Usuario")
            If nodo.Name = "add" Then
                If nodo.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
                    If Me.WindowState = FormWindowState.Maximized Then
                        nodo.Attributes.GetNamedItem("value").Value = "1"
                    Else
                        nodo.Attributes.GetNamedItem("value").Value = "0"
                    End If
                End If
                If nodo.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color1" Then
                    nodo.Attributes.GetNamedItem("value").Value = Color1
                End If
                If nodo.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color2" Then
                    nodo.Attributes.GetNamedItem("value").Value = Color2
                End If

            End If
        Next
        'Guardamos los cambios en el fichero XML
        mixmldocumento.Save(Archivo.FullName)
    End Sub
    ''' <summary>
    ''' Attached to the form's KeyPress in Texto; Escape (character 27) closes the form.
    ''' </summary>
    Private Sub Salir(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        If KeyAscii = 27 Then Me.Close()
    End Sub

    ''' <summary>
    ''' Appends an empty ARCHIVO/VALOR row so the combo offers a "no table" choice, and selects that
    ''' row.
    ''' </summary>
    Public Sub CargarCombo()
        ds1 = auditoria.Tablas
        ' After the add, the new row sits at index i - 1; for example, with 5 rows loaded i is 6
        ' and the blank row is Rows(5).
        i = ds1.Tables("Table").Rows.Count() + 1
        newRow1 = ds1.Tables("Table").NewRow()
        ds1.Tables("Table").Rows.Add(newRow1)
        ds1.Tables("Table").Rows(i - 1)("ARCHIVO") = ""
        ds1.Tables("Table").Rows(i - 1)("VALOR") = ""
        Me.FlatComboBox1.DataSource = ds1
        Me.FlatComboBox1.DisplayMember = "Table.ARCHIVO"
        Me.FlatComboBox1.ValueMember = "Table.VALOR"
        ' The blank row is the last item, so the table filter starts unset. ArmarCondicion skips
        ' the TABLA clause when SelectedValue is "".
        Me.FlatComboBox1.SelectedIndex = FlatComboBox1.Items.Count - 1
    End Sub
    ''' <summary>
    ''' Restores the default criteria: no user range, both dates set to today, a title on every
    ''' page, and the combo reloaded with its blank choice selected.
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
    Private Sub Texto()

        Label1.Text = "Desde Usuario"
        Label3.Text = "Hasta Usuario"
        Label5.Text = "Archivo"
        Label6.Text = "Desde Fecha"
        Label7.Text = "Hasta Fecha"

        cmdMostrar.Text = "&Mostrar"
        cmdLimpiar.Text = "&Limpiar"
        FlatCheckBox1.Text = "Título en Todas las Páginas"
        Tool1.SetToolTip(Me.cmdMostrar, "Muestra el Informe")
        Tool1.SetToolTip(Me.cmdLimpiar, "Limpia los criterios de selección")
        ' Texto runs once from _Load; calling it again would attach Salir a second time.
        AddHandler Me.KeyPress, AddressOf Salir
    End Sub
    ''' <summary>
    ''' The order matters: validation must pass before condicion is rebuilt, and the report reads
    ''' condicion.
    ''' </summary>
    Private Sub cmdMostrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMostrar.Click
        If Validaciones() Then
            ArmarCondicion()
            infTablasActPorUsuario()
        End If
    End Sub
    ''' <summary>
    ''' Configuraciones runs last so the stored window state and colours win over the designer
    ''' values and over anything set by the earlier steps.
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
    ''' Any character not found in StringCadena is discarded through KeyAscii = 0 and e.Handled.
    ''' Enter and '*' therefore only work if StringCadena contains them. Enter moves to TextBox2.
    ''' '*' (42) opens the user lookup, and a non-zero Campo_clave_tablas puts the key in Tag and
    ''' the description in Text. The '*' itself is always swallowed.
    ''' </summary>
    Private Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        If InStr(StringCadena, Chr(KeyAscii)) = 0 Then
            KeyAscii = 0
        Else
            If KeyAscii = 13 Then TextBox2.Focus()

            If KeyAscii = 42 Then
                Buscar_Tabla("USUARIO", "DESUSUARIO", "CODUSUARIO", "CODUSUARIO", "Buscar Usuario", _
                             "", "", "", "", "", "", "", "", "", "", "", "")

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
    ''' Same filtering and lookup as TextBox1_KeyPress, but Enter moves on to the table combo.
    ''' </summary>
    Private Sub TextBox2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox2.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        If InStr(StringCadena, Chr(KeyAscii)) = 0 Then
            KeyAscii = 0
        Else
            If KeyAscii = 13 Then FlatComboBox1.Focus()

            If KeyAscii = 42 Then
                Buscar_Tabla("USUARIO", "DESUSUARIO", "CODUSUARIO", "CODUSUARIO", "Buscar Usuario", _
                             "", "", "", "", "", "", "", "", "", "", "", "")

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
    ''' Only filters characters through StringCadena; Enter moves to the first date.
    ''' </summary>
    Private Sub FlatComboBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles FlatComboBox1.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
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
    ''' Date keys are not filtered here. Enter moves to Fecha2, and '*' shows the control's own
    ''' Mensaje text without swallowing the key.
    ''' </summary>
    Private Sub Fecha1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Fecha1.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))

        If KeyAscii = 13 Then Fecha2.Focus()

        If KeyAscii = 42 Then
            Mensaje(Fecha1.Mensaje, Nothing)
        End If
    End Sub
    ''' <summary>
    ''' Enter on the last field moves focus to the Mostrar button.
    ''' </summary>
    Private Sub Fecha2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Fecha2.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))

        If KeyAscii = 13 Then cmdMostrar.Focus()

        If KeyAscii = 42 Then
            Mensaje(Fecha2.Mensaje, Nothing)
        End If
    End Sub
    ''' <summary>
    ''' Up and Down move focus to neighbouring fields, with Up wrapping to Fecha2 and Down going to
    ''' TextBox2. Handled stops the control from also acting on the arrow key.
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
    ''' <summary>
    ''' Down on the last date wraps focus back to the first user box.
    ''' </summary>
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
    ''' descripcion_rango receives a throwaway Label; only its returned text is shown through
    ''' Mensaje.
    ''' </summary>
    Private Sub TextBox1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.Validated
        Dim rango As New Label

        Mensaje(funcion.descripcion_rango(TextBox1, rango, "DESUSUARIO", "USUARIO", "DESUSUARIO", CStr(EmpCodigo)))
    End Sub
    Private Sub TextBox2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox2.Validated
        Dim rango As New Label

        Mensaje(funcion.descripcion_rango(TextBox2, rango, "DESUSUARIO", "USUARIO", "DESUSUARIO", CStr(EmpCodigo)))
    End Sub
    Private Sub Fecha1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Fecha1.Validated
        Mensaje(Fecha1.Mensaje, Nothing)
    End Sub
    Private Sub Fecha2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Fecha2.Validated
        Mensaje(Fecha2.Mensaje, Nothing)
    End Sub
    ''' <summary>
    ''' Each check only runs when both ends of its range are filled, so an open-ended range always
    ''' passes. On failure it shows a message, focuses the "to" field and returns False.
    ''' </summary>
    Function Validaciones() As Boolean
        If TextBox1.Text.Length <> 0 And TextBox2.Text.Length <> 0 Then
            ' This compares the text, not numbers: with "9" to "10", "10" < "9" is True and the
            ' range is rejected.
            If TextBox2.Text < TextBox1.Text Then
                Mensaje("El Hasta no puede ser menor al desde. " & "Favor Verifique....", Nothing)
                TextBox2.Focus()
                Return False
            End If
        End If

        If Fecha1.FechaCadena <> "" And Fecha2.FechaCadena <> "" Then
            ' Dates are compared through FechaDate, and only when both FechaCadena strings are
            ' non-empty.
            If Fecha2.FechaDate < Fecha1.FechaDate Then
                Mensaje("La fecha debe ser mayor", Nothing)
                Fecha2.Focus()
                Return False
            End If
        End If
        Return True
    End Function
    ''' <summary>
    ''' For each range, at most one of the three branches applies: both ends, only from, or only to.
    ''' With both fields empty nothing is added. Single quotes are doubled before being embedded, so
    ''' O'Neil becomes 'O''Neil'.
    ''' </summary>
    Private Sub ArmarCondicion()
        condicion = ""
        If TextBox1.Text.Length <> 0 And TextBox2.Text.Length <> 0 Then
            condicion = condicion & "AND A.USUARIO >= '" & Replace(TextBox1.Text, "'", "''") & "' AND A.USUARIO <= '" & Replace(TextBox2.Text, "'", "''") & "' "
        End If
        If TextBox1.Text.Length <> 0 And TextBox2.Text.Length = 0 Then
            condicion = condicion & "AND A.USUARIO >= '" & Replace(TextBox1.Text, "'", "''") & "'"
        End If
        If TextBox1.Text.Length = 0 And TextBox2.Text.Length <> 0 Then
            condicion = condicion & "AND A.USUARIO <= '" & Replace(TextBox2.Text, "'", "''") & "' "
        End If
        ' The blank row added in CargarCombo has VALOR "", which leaves the table unrestricted.
        If FlatComboBox1.SelectedValue <> "" Then
            condicion = condicion & "AND A.TABLA = '" & Replace(CStr(FlatComboBox1.SelectedValue), "'", "''") & "' "
        End If

        ' The start date is cast at 00:00:00 and the end date at 23:59:59, so every record on the
        ' end day is included.
        If Fecha1.FechaCadena <> "" And Fecha2.FechaCadena <> "" Then
            condicion = condicion & "AND A.FECHA >= CAST('" & Replace(Fecha1.FechaCadena, "'", "''") & " 00:00:00 ' AS DATETIME) AND CAST(A.FECHA AS DATETIME) <= CAST('" & Replace(Fecha2.FechaCadena, "'", "''") & " 23:59:59 ' AS DATETIME) "
        End If
        If Fecha1.FechaCadena <> "" And Fecha2.FechaCadena = "" Then
            condicion = condicion & "AND A.FECHA >= CAST('" & Replace(Fecha1.FechaCadena, "'", "''") & " 00:00:00 ' AS DATETIME) "
        End If
        If Fecha1.FechaCadena = "" And Fecha2.FechaCadena <> "" Then
            condicion = condicion & "AND A.FECHA <= CAST('" & Replace(Fecha2.FechaCadena, "'", "''") & " 23:59:59 ' AS DATETIME) "
        End If
    End Sub
    ''' <summary>
    ''' Maps the checkbox to titulo 1 or 0. It passes the raw user and date texts together with the
    ''' prebuilt condicion to informe.infTablasActPorUsuario, binds the result to the report, and
    ''' shows it maximized in a viewer with the group tree hidden.
    ''' </summary>
    Private Sub infTablasActPorUsuario()

        Dim titulo As Byte

        If FlatCheckBox1.Checked Then
            titulo = 1
        Else
            titulo = 0
        End If

        Ver = New VerInformes

        reporte = New Reportes.infTablasActPorUsuario

        reporte.SetDataSource(informe.infTablasActPorUsuario(TextBox1.Text, TextBox2.Text, _
                                                          Fecha1.FechaCadena, Fecha2.FechaCadena, _
                                                          condicion, titulo))
        Ver.MyCrystalReportViewer1.DisplayGroupTree = False
        Ver.MyCrystalReportViewer1.ReportSource = reporte
        Ver.WindowState = FormWindowState.Maximized
        Ver.Show()

    End Sub
End Class
