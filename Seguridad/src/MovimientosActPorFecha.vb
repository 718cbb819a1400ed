Option Explicit On 
Imports Microsoft.VisualBasic

Public Class MovimientosActPorFecha
    ''' <summary>
    ''' Supplies the dataset of movements that CargarCombo binds to FlatComboBox1.
    ''' </summary>
    Dim auditoria As New VelneLin.Auditoria
    Dim ds1, ds2 As DataSet
    Dim newRow1 As DataRow
    Dim i As Integer

    ''' <summary>
    ''' SQL fragment rebuilt by ArmarCondicion on each Mostrar and read by
    ''' infMovimientosActPorFecha. Every clause starts with "AND ", so the fragment is either empty
    ''' or a run of AND clauses.
    ''' </summary>
    Dim condicion As String
    Dim orden As String

    ''' <summary>
    ''' Colour names written back to the XML on closing. Only ColorChanged fills them, so they stay
    ''' Nothing until that event fires.
    ''' </summary>
    Dim Color1 As String
    Dim Color2 As String

    ''' <summary>
    ''' Repaints so the gradient follows the new colours, then records the colour names for _Closing
    ''' to persist.
    ''' </summary>
    Private Sub ColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
        BottomRightColor.ColorChanged, TopLeftColor.ColorChanged

        Me.Refresh()

        Color1 = TopLeftColor.Color.Name.ToString
        Color2 = BottomRightColor.Color.Name.ToString

    End Sub

    ''' <summary>
    ''' Fills the whole client area with a diagonal gradient from TopLeftColor to BottomRightColor.
    ''' Any exception is swallowed, for example when LinearGradientBrush rejects a zero-size client
    ''' rectangle on a minimized form, and the Finally block still disposes the brush.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)

        Dim b As System.Drawing.Brush = Nothing
        Try
            b = New System.Drawing.Drawing2D.LinearGradientBrush( _
                Me.ClientRectangle, _
                TopLeftColor.Color, _
                BottomRightColor.Color, _
                System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal)
            e.Graphics.FillRectangle(b, Me.ClientRectangle)
        Catch ex As Exception
        Finally
            If Not b Is Nothing Then
                b.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Forces a full repaint so the gradient is redrawn across the new size instead of only in the
    ''' newly exposed area.
    ''' </summary>
    Private Sub _Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize

        Me.Refresh()

    End Sub

    ''' <summary>
    ''' Reads ElriVo.xml from the executing assembly's folder and scans the add children of
    ''' configuration/Usuario. The key equal to the form's Name sets the window state ("1" means
    ''' maximized, any other value normal), and keys Name &amp; "Color1" and Name &amp; "Color2" set
    ''' the colours through Color.FromName. A missing file or element, or an add node without key or
    ''' value, makes this throw.
    ''' </summary>
    Private Sub Configuraciones()
        Dim moduloAssembly As System.Reflection.Assembly = _
          System.Reflection.Assembly.GetExecutingAssembly()
        ' Get module path.
        Dim modulePath As String = moduloAssembly.Location
        ' Get directory.
        Dim directorio As String = modulePath
        directorio = System.IO.Path.GetDirectoryName(modulePath)

        'Create resource file info object.
        Dim resources As New System.IO.FileInfo(directorio & "\ElriVo.xml")
        ' CARGA DEL DOCUMENTO.
        Dim oDocument As New System.Xml.XmlDocument()
        ' CARGAMOS EL DOCUMENTO.
        oDocument.Load(resources.FullName)

        Dim oNode As System.Xml.XmlNode

        For Each oNode In oDocument.Item("configuration").Item("Usuario")
            If oNode.Name = "add" Then
                If oNode.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then

                    If oNode.Attributes.GetNamedItem("value").Value = "1" Then
                        Me.WindowState = FormWindowState.Maximized
                    Else
                        Me.WindowState = FormWindowState.Normal
                    End If

                End If
                If oNode.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color1" Then
                    Me.TopLeftColor.Color = System.Drawing.Color.FromName(oNode.Attributes.GetNamedItem("value").Value.ToString)
                End If

                If oNode.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color2" Then
                    Me.BottomRightColor.Color = System.Drawing.Color.FromName(oNode.Attributes.GetNamedItem("value").Value.ToString)
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Mirror of Configuraciones: updates the state and colour values for this form's keys and then
    ''' saves the file. When the state key is absent, three new add nodes (state "0", Color1,
    ''' Color2) are inserted as a chain after the last node the loop visited.
    ''' </summary>
    Private Sub _Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Dim moduloAssembly As System.Reflection.Assembly = _
          System.Reflection.Assembly.GetExecutingAssembly()
        ' Get module path.
        Dim modulePath As String = moduloAssembly.Location
        ' Get directory.
        Dim directorio As String = modulePath
        directorio = System.IO.Path.GetDirectoryName(modulePath)

        'Create resource file info object.
        Dim resources As New System.IO.FileInfo(directorio & "\ElriVo.xml")
        ' CARGA DEL DOCUMENTO.
        Dim oDocument As New System.Xml.XmlDocument()
        ' CARGAMOS EL DOCUMENTO.
        oDocument.Load(resources.FullName)

        Dim oNode As System.Xml.XmlNode
        ' Only the window-state key sets ok, so a file holding the colour keys without the state
        ' key gets the colour keys added a second time.
        Dim ok As Boolean = False

        For Each oNode In oDocument.Item("configuration").Item("Usuario")
            If oNode.Name = "add" Then
                If oNode.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
                    ok = True
                    If Me.WindowState = FormWindowState.Maximized Then
                        oNode.Attributes.GetNamedItem("value").Value = "1"
                    Else
                        oNode.Attributes.GetNamedItem("value").Value = "0"
                    End If
                End If
                If oNode.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color1" Then
                    oNode.Attributes.GetNamedItem("value").Value = Color1
                End If

                If oNode.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color2" Then
                    oNode.Attributes.GetNamedItem("value").Value = Color2
                End If
            End If
        Next
        ' After the loop, oNode holds the last child iterated. If Usuario had no children it is
        ' Nothing, and InsertAfter then puts oNode1 first.
        If ok = False Then
            Dim oNode1, oNode2, oNode3 As System.Xml.XmlNode
            oNode1 = NuevoNodo(oDocument)
            oNode1.Attributes.GetNamedItem("key").Value = Me.Name.ToString
            oNode1.Attributes.GetNamedItem("value").Value = "0"

            oDocument.Item("configuration").Item("Usuario").InsertAfter(oNode1, oNode)

            oNode2 = NuevoNodo(oDocument)
            oNode2.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color1"
            oNode2.Attributes.GetNamedItem("value").Value = Color1

            oDocument.Item("configuration").Item("Usuario").InsertAfter(oNode2, oNode1)

            oNode3 = NuevoNodo(oDocument)
            oNode3.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color2"
            oNode3.Attributes.GetNamedItem("value").Value = Color2

            oDocument.Item("configuration").Item("Usuario").InsertAfter(oNode3, oNode2)

        End If
        oDocument.Save(resources.FullName)

    End Sub

    ''' <summary>
    ''' Returns a detached add element that already has empty key and value attributes, so callers
    ''' can set them through GetNamedItem. It still has to be inserted into the tree.
    ''' </summary>
    Private Function NuevoNodo(ByVal oDocument As System.Xml.XmlDocument) As System.Xml.XmlNode
        Dim oElem As System.Xml.XmlElement = oDocument.CreateElement("add")
        oElem.SetAttribute("key", "")
        oElem.SetAttribute("value", "")
        Return oElem
    End Function

    ''' <summary>
    ''' Closes the form on Escape (ASCII 27); Texto attaches it to the form's KeyPress.
    ''' </summary>
    Private Sub Salir(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        If KeyAscii = 27 Then
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Binds the movement list and appends a blank row, so the list ends with an empty entry.
    ''' Selecting that entry (the last index) means ArmarCondicion adds no movement clause. With 5
    ''' rows, i becomes 6 and Rows(5) is the new row. If the dataset has no "Table", the combo stays
    ''' unbound.
    ''' </summary>
    Public Sub CargarCombo()

        ds1 = auditoria.Movimientos()
        If ds1.Tables.Contains("Table") Then
            i = ds1.Tables.Item("Table").Rows.Count + 1
            newRow1 = ds1.Tables.Item("Table").NewRow()
            ds1.Tables.Item("Table").Rows.Add(newRow1)

            ds1.Tables.Item("Table").Rows(i - 1).Item("ARCHIVO") = ""
            ds1.Tables.Item("Table").Rows(i - 1).Item("VALOR") = ""

            FlatComboBox1.DataSource = ds1
            FlatComboBox1.DisplayMember = "Table.ARCHIVO"
            FlatComboBox1.ValueMember = "Table.VALOR"
            FlatComboBox1.SelectedIndex = FlatComboBox1.Items.Count - 1
        Else
            MessageBox.Show("Vuelva a cargar la ventana", "ATENCIÓN")

        End If
    End Sub

    Public Sub CargarAccion()

        FlatComboBox2.Items.Clear()
        FlatComboBox2.Items.Add("TODOS")
        FlatComboBox2.Items.Add("INSERTAR")
        FlatComboBox2.Items.Add("MODIFICAR")
        FlatComboBox2.Items.Add("ELIMINAR")


    End Sub

    ''' <summary>
    ''' Resets every criterion to its default: no user range, both dates set to today, the title on
    ''' every page, the blank movement and all actions.
    ''' </summary>
    Private Sub Limpiar()
        TextBox1.Text = ""
        TextBox2.Text = ""

        Fecha1.ResetText()
        Fecha2.ResetText()

        Fecha1.Text = Now.ToShortDateString
        Fecha2.Text = Now.ToShortDateString

        FlatCheckBox1.Checked = True

        ' Rebinds a freshly fetched dataset on each clear, which also puts the combo back on the
        ' blank entry.
        CargarCombo()
        CargarAccion()

        FlatComboBox2.SelectedIndex = 0

    End Sub

    Private Sub Texto()

        '===============================
        'Carga En code cada label
        '===============================
        Label1.Text = "Desde Usuario"
        Label3.Text = "Hasta Usuario"
        Label5.Text = "Archivo"
        Label6.Text = "Desde Fecha"
        Label7.Text = "Hasta Fecha"
        Label2.Text = "Acción"

        FlatCheckBox1.Text = "Título en Todas las Páginas"
        cmdMostrar.Text = "&Mostrar"
        cmdLimpiar.Text = "&Limpiar"

        '==============================================
        ' MENSAJES DE AYUDA CUANDO NOS PARAMOS EN CADA CONTROL
        '===============================================
        Tool1.SetToolTip(cmdMostrar, "Muestra el Informe")
        Tool1.SetToolTip(cmdLimpiar, "Limpia los criterios de selección")

        ' Texto runs once per Load; calling it again would attach Salir twice.
        AddHandler KeyPress, AddressOf Salir

    End Sub


    ''' <summary>
    ''' Validation must pass before condicion is rebuilt, so a rejected range never reaches the
    ''' report.
    ''' </summary>
    Private Sub cmdMostrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMostrar.Click

        If Validaciones() Then
            ArmarCondicion()
            infMovimientosActPorFecha()

        End If

    End Sub


    ''' <summary>
    ''' Limpiar has to run before Configuraciones, otherwise the saved state and colours would be
    ''' reset to the defaults.
    ''' </summary>
    Private Sub _Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Call AsignarEventos(Me)
        Limpiar()

        Call Texto()

        Call Configuraciones()

    End Sub


    Private Sub cmdLimpiar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLimpiar.Click
        Limpiar()
    End Sub

    ''' <summary>
    ''' Drops any character not in StringCadena; Enter (13) and '*' (42) only work if StringCadena
    ''' contains them. '*' opens the USUARIO lookup and, when a non-zero key comes back, stores the
    ''' key in Tag and the description in Text. Setting KeyAscii to 0 marks the key as handled so it
    ''' never reaches the box.
    ''' </summary>
    Private Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress

        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        If InStr(StringCadena, Chr(KeyAscii)) = 0 Then
            KeyAscii = 0
        Else
            If KeyAscii = 13 Then
                TextBox2.Focus()
            End If

            If KeyAscii = 42 Then
                Buscar_Tabla("USUARIO", "DESUSUARIO", "CODUSUARIO", "CODUSUARIO", "Buscar Usuario", "", "", "", "", "", "", "", "", "", "", "", "")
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
    ''' Same rules as TextBox1_KeyPress, with Enter moving on to the movement combo.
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
    ''' Filters typed characters like the user boxes but has no lookup; Enter moves to the start
    ''' date.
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

        If KeyAscii = 0 Then
            e.Handled = True
        End If


    End Sub

    ''' <summary>
    ''' Dates are not filtered. Enter advances the focus, and '*' shows the control's own message.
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
            Me.cmdMostrar.Focus()
        End If

        If KeyAscii = 42 Then
            Mensaje(Fecha2.Mensaje)
        End If


    End Sub

    ''' <summary>
    ''' Up and Down cycle focus through TextBox1, TextBox2, Fecha1 and Fecha2, wrapping at both
    ''' ends. The movement combo is left out of this cycle.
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

    ''' <summary>
    ''' descripcion_rango needs a label argument; a throwaway one is passed and only the returned
    ''' text is shown through Mensaje.
    ''' </summary>
    Private Sub TextBox1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.Validated
        Dim lbl As New Label

        Mensaje(funcion.descripcion_rango(TextBox1, lbl, "DESUSUARIO", "USUARIO", "DESUSUARIO", CStr(EmpCodigo)))
    End Sub

    Private Sub TextBox2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox2.Validated
        Dim lbl As New Label
        Mensaje(funcion.descripcion_rango(TextBox2, lbl, "DESUSUARIO", "USUARIO", "DESUSUARIO", CStr(EmpCodigo)))
    End Sub

    Private Sub Fecha1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Fecha1.Validated
        Mensaje(Fecha1.Mensaje)

    End Sub

    Private Sub Fecha2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Fecha2.Validated
        Mensaje(Fecha2.Mensaje)

    End Sub


    ''' <summary>
    ''' User bounds are compared as trimmed strings, not numbers. From "9" to "10" is rejected
    ''' because "10" sorts before "9". Dates are compared as dates and only when both are filled;
    ''' any single empty bound passes.
    ''' </summary>
    Function Validaciones() As Boolean
        If TextBox1.Text.Length <> 0 And _
           TextBox2.Text.Length <> 0 Then
            If TextBox2.Text.Trim < TextBox1.Text.Trim Then
                Mensaje("El Hasta no puede ser menor al desde. Favor Verifique....")
                TextBox2.Focus()
                Return False
            End If
        End If

        If Fecha1.FechaCadena <> "" And _
           Fecha2.FechaCadena <> "" Then
            If (Fecha2.FechaDate < Fecha1.FechaDate) Then
                Mensaje("La fecha debe ser mayor")
                Fecha2.Focus()
                Return False
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Builds condicion from scratch on each call. Single quotes in user text are doubled, so
    ''' O'Neil becomes O''Neil inside the literal. When a bound is empty, only the other side of
    ''' that range is added, and with both empty nothing is added.
    ''' </summary>
    Private Sub ArmarCondicion()

        condicion = ""
        If TextBox1.Text.Length <> 0 And _
                         TextBox2.Text.Length <> 0 Then
            condicion = condicion & "AND A.USUARIO >= '" & Replace(TextBox1.Text, "'", "''") & "' " & _
                    "AND A.USUARIO <= '" & Replace(TextBox2.Text, "'", "''") & "' "

        End If

        If TextBox1.Text.Length <> 0 And _
                        TextBox2.Text.Length = 0 Then
            condicion = condicion & "AND A.USUARIO >= '" & Replace(TextBox1.Text, "'", "''") & "'"
        End If

        If TextBox1.Text.Length = 0 And _
                       TextBox2.Text.Length <> 0 Then
            condicion = condicion & "AND A.USUARIO <= '" & Replace(TextBox2.Text, "'", "''") & "' "
        End If

        ' The blank row appended by CargarCombo has an empty VALOR, so choosing it skips this
        ' clause.
        If FlatComboBox1.SelectedValue <> "" Then
            condicion = condicion & "AND A.MOVIMIENTO = '" & FlatComboBox1.SelectedValue & "' "
        End If

        ' The start bound is widened to 00:00:00 and the end to 23:59:59, so both days are
        ' included in full. The same day in both boxes gives that whole day.
        If Fecha1.FechaCadena <> "" And _
                      Fecha2.FechaCadena <> "" Then
            condicion = condicion & _
                      "AND A.FECHA >= CAST('" & Fecha1.FechaCadena & " 00:00:00 ' AS DATETIME) " & _
                      "AND CAST(A.FECHA AS DATETIME) <= CAST('" & Fecha2.FechaCadena & " 23:59:59 ' AS DATETIME) "

        End If

        If Fecha1.FechaCadena <> "" And _
                      Fecha2.FechaCadena = "" Then
            condicion = condicion & _
                      "AND A.FECHA >= CAST('" & Fecha1.FechaCadena & " 00:00:00 ' AS DATETIME) "

        End If
        If Fecha1.FechaCadena = "" And _
                      Fecha2.FechaCadena <> "" Then
            condicion = condicion & _
                      "AND A.FECHA <= CAST('" & Fecha2.FechaCadena & " 23:59:59 ' AS DATETIME) "

        End If

        Select Case FlatComboBox2.SelectedItem
            Case "INSERTAR"

                condicion = condicion & "AND A.INSERTAR = 1 "

            Case "MODIFICAR"
                condicion = condicion & "AND A.MODIFICAR = 1 "


            Case "ELIMINAR"
                condicion = condicion & "AND A.ELIMINAR = 1 "

        End Select

    End Sub


    ''' <summary>
    ''' Opens a new maximized viewer on every call, so several reports can be open at once. The raw
    ''' user and date text goes in next to condicion, and the checkbox is passed as titulo 1 or 0.
    ''' </summary>
    Private Sub infMovimientosActPorFecha()
        Dim titulo As Byte
        If FlatCheckBox1.Checked Then
            titulo = 1
        Else
            titulo = 0
        End If

        Ver = New VerInformes
        reporte = New Reportes.infMovimientosActPorFecha

        reporte.SetDataSource(informe.infMovimientosActPorFecha(TextBox1.Text, _
                                                           TextBox2.Text, _
                                                           Fecha1.FechaCadena, _
                                                           Fecha2.FechaCadena, _
                                                           condicion, titulo))

        Ver.MyCrystalReportViewer1.DisplayGroupTree = False
        Ver.MyCrystalReportViewer1.ReportSource = reporte

        Ver.WindowState = FormWindowState.Maximized
        Ver.Show()

    End Sub


End Class
