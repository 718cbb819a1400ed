''' <summary>
''' Windows form that collects a user-code range, a movement type and a date range, turns them into
''' an SQL filter fragment and opens a report of matching movements in a maximised viewer. On load
''' it wires events, clears the inputs, sets captions and fills the movement list, then applies the
''' window state and gradient colours stored in ElriVo.xml. On closing it writes the current state
''' and colours back into that same file. The Mostrar button runs Validaciones, then ArmarCondicion,
''' which fills the shared condicion field, then infMovimientosActPorUsuario, and finally rebuilds
''' the list because ArmarCondicion may rename the selected entry. Enter and arrow keys move focus
''' between fields, and '*' opens a user lookup or shows a date message.
''' </summary>
Public Class MovimientosActPorUsuarioCtaCble
    Private auditoria As New VelneLin.Auditoria
    Private ds1 As DataSet
    Private ds2 As DataSet
    Dim newRow1 As DataRow
    Dim i As Integer

    Dim condicion As String
    Dim orden As String

    ''' <summary>
    ''' Colour names last picked in the two colour controls; _Closing writes them to the Color1 and
    ''' Color2 keys of the settings file.
    ''' </summary>
    Dim Color1 As String
    Dim Color2 As String

    ''' <summary>
    ''' Repaints the gradient with the new colours and records each colour's Name, which is the text
    ''' later saved on closing.
    ''' </summary>
    Private Sub ColorChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TopLeftColor.ColorChanged, BottomRightColor.ColorChanged
        Refresh()
        Color1 = TopLeftColor.Color.Name.ToString
        Color2 = BottomRightColor.Color.Name.ToString
    End Sub

    ''' <summary>
    ''' Fills the whole client area with a diagonal gradient running from TopLeftColor at the
    ''' top-left to BottomRightColor at the bottom-right, instead of a flat background. A zero-width
    ''' or zero-height client area, as when the form is minimised, makes the brush constructor
    ''' throw. The empty Catch then skips painting, and Finally disposes the brush only if it was
    ''' created.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
        Dim br As Brush
        Try
            br = New System.Drawing.Drawing2D.LinearGradientBrush(Me.ClientRectangle, TopLeftColor.Color, BottomRightColor.Color, System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal)
            e.Graphics.FillRectangle(br, Me.ClientRectangle)
        Catch
        Finally
            If Not br Is Nothing Then br.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' The gradient depends on the client size, so a resize must repaint everything rather than
    ''' only the newly exposed strip.
    ''' </summary>
    Private Sub _Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Refresh()
    End Sub

    ''' <summary>
    ''' Reads ElriVo.xml from the assembly folder. The key equal to the form name holds "1" for
    ''' maximised, and the keys with Color1 and Color2 appended hold the colour names. The file and
    ''' its configuration/Usuario section must exist, or loading throws.
    ''' </summary>
    Private Sub Configuraciones()
        Dim config As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
        Dim ruta As String = config.Location
        Dim rutaDirectorio As String = ruta
        rutaDirectorio = System.IO.Path.GetDirectoryName(ruta)
        Dim arch As New System.IO.FileInfo(rutaDirectorio & "\ElriVo.xml")
        Dim xml As New Xml.XmlDocument
        xml.Load(arch.FullName)
        ' When several add nodes match, the last one wins. If the form-name key is absent, the
        ' window state set by the designer is kept.
        For Each nodo As Xml.XmlNode In xml("configuration")("Usuario")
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
    ''' Mirrors Configuraciones: it reloads the file, overwrites the value of each add node whose
    ''' key matches, and saves. Only existing keys are updated and no node is created, so a form
    ''' with no entries in the Usuario section persists nothing. A missing file or section throws
    ''' here too, during closing.
    ''' </summary>
    Private Sub _Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Dim config As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
        Dim ruta As String = config.Location
        Dim rutaDirectorio As String = ruta
        rutaDirectorio = System.IO.Path.GetDirectoryName(ruta)
        Dim arch As New System.IO.FileInfo(rutaDirectorio & "\ElriVo.xml")
        Dim xml As New Xml.XmlDocument
        xml.Load(arch.FullName)
        For Each nodo As Xml.XmlNode In xml("configuration")("Usuario")
            If nodo.Name = "add" Then
                If nodo.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
                    ' Maximised is stored as 1. Normal and minimised are both stored as 0, so a
                    ' form closed while minimised reopens normal.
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
        xml.Save(arch.FullName)
    End Sub

    ''' <summary>
    ''' Attached in Texto to the form's KeyPress. Character 27 is Escape, which closes the form.
    ''' </summary>
    Private Sub Salir(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim codigoAsciiNumero As Short = Asc(e.KeyChar)
        If codigoAsciiNumero = 27 Then
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' The blank first entry means no movement filter. The texts double as search terms:
    ''' ArmarCondicion matches A.MOVIMIENTO against the selected text, so renaming an entry changes
    ''' the query.
    ''' </summary>
    Public Sub CargarLista()
        Me.ListBox1.Items.Add("")
        Me.ListBox1.Items.Add("Compras")
        Me.ListBox1.Items.Add("Ventas")
        Me.ListBox1.Items.Add("Ajustes")
        Me.ListBox1.Items.Add("Transferencia")
        Me.ListBox1.Items.Add("Devolución-Compra")
        Me.ListBox1.Items.Add("Devolución-Venta")
        Me.ListBox1.Items.Add("Depósitos")
        Me.ListBox1.Items.Add("Carga de Cheques")
        Me.ListBox1.Items.Add("Modifica Ubicacion de Cheque")
        Me.ListBox1.Items.Add("Aplicación de recibo anticipo")
        Me.ListBox1.Items.Add("Pagos a Proveedores")
        Me.ListBox1.Items.Add("Aplicación de Pago Avance")
        Me.ListBox1.Items.Add("Orden de Producción")
        Me.ListBox1.Items.Add("Orden de Producción de Fabrica")
        Me.ListBox1.Items.Add("Orden de Producción de Derivados")
        Me.ListBox1.Items.Add("Orden de Producción de Cocinados")
        Me.ListBox1.Items.Add("Orden de Producción Pre-Mezcla para Derivados")
        Me.ListBox1.Items.Add("Producción de Huevos")
        Me.ListBox1.Items.Add("Producción de Mataderos")
        Me.ListBox1.Items.Add("Retención")
    End Sub

    ''' <summary>
    ''' Resets the criteria: both user bounds empty, both dates set to today, title-on-every-page
    ''' checked, and focus on the first field.
    ''' </summary>
    Private Sub Limpiar()
        Me.TextBox1.Text = ""
        Me.TextBox2.Text = ""
        Me.Fecha1.ResetText()
        Me.Fecha2.ResetText()
        Me.Fecha1.Text = Now.ToShortDateString
        Me.Fecha2.Text = Now.ToShortDateString
        Me.FlatCheckBox1.Checked = True
        Me.TextBox1.Focus()
    End Sub

    ''' <summary>
    ''' Sets captions and tooltips and hooks Escape handling. It is called once from _Load; calling
    ''' it again would attach Salir a second time.
    ''' </summary>
    Private Sub Texto()
        Me.Label1.Text = "Desde Usuario"
        Me.Label3.Text = "Hasta Usuario"
        Me.Label5.Text = "Archivo"
        Me.Label6.Text = "Desde Fecha"
        Me.Label7.Text = "Hasta Fecha"
        Me.FlatCheckBox1.Text = "Título en Todas las Páginas"
        Me.cmdMostrar.Text = "&Mostrar"
        Me.cmdLimpiar.Text = "&Limpiar"
        Me.Tool1.SetToolTip(Me.cmdMostrar, "Muestra el Informe")
        Me.Tool1.SetToolTip(Me.cmdLimpiar, "Limpia los criterios de selección")
        AddHandler Me.KeyPress, AddressOf Salir
    End Sub

    ''' <summary>
    ''' Order matters here. ArmarCondicion may rename the selected list entry to a shorter search
    ''' term, so the list is cleared and refilled afterwards to restore the original names, which
    ''' also drops the selection.
    ''' </summary>
    Private Sub cmdMostrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMostrar.Click
        If Validaciones() = True Then
            ArmarCondicion()
            infMovimientosActPorUsuario()
            Me.ListBox1.Items.Clear()
            Me.CargarLista()
        End If
    End Sub

    ''' <summary>
    ''' Configuraciones runs last so the stored window state and colours override whatever Limpiar
    ''' and the designer set.
    ''' </summary>
    Private Sub _Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Call AsignarEventos(Me)
        Call Limpiar()
        Call Texto()
        Call CargarLista()
        Call Configuraciones()
    End Sub

    Private Sub cmdLimpiar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLimpiar.Click
        Call Limpiar()
    End Sub

    ''' <summary>
    ''' Characters absent from StringCadena are swallowed by marking the event handled. Among
    ''' allowed characters, Enter (13) moves to the upper bound and '*' (42) opens the user lookup.
    ''' The lookup reports its choice through Campo_clave_tablas and Campo_descripcion_tablas, and a
    ''' zero key leaves the field untouched. The '*' itself is never typed into the box.
    ''' </summary>
    Private Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress
        Dim CodigoAsciiNumeros As Short = Asc(e.KeyChar)
        If InStr(StringCadena, Chr(CodigoAsciiNumeros)) = 0 Then
            CodigoAsciiNumeros = 0
        Else
            If CodigoAsciiNumeros = 13 Then
                Me.TextBox2.Focus()
            End If
            If CodigoAsciiNumeros = 42 Then
                MdBuscador.Buscar_Tabla("USUARIO", "DESUSUARIO", "CODUSUARIO", "CODUSUARIO", "Buscar Usuario", "", "", "", "", "", "", "", "", "", "", "", "")
                If Campo_clave_tablas <> 0 Then
                    Me.TextBox1.Tag = Campo_clave_tablas
                    Me.TextBox1.Text = Campo_descripcion_tablas
                End If
                CodigoAsciiNumeros = 0
            End If
        End If
        If CodigoAsciiNumeros = 0 Then e.Handled = True
    End Sub

    ''' <summary>
    ''' Same filtering and lookup as TextBox1_KeyPress, but Enter moves on to the movement list and
    ''' the lookup result fills the upper bound.
    ''' </summary>
    Private Sub TextBox2_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox2.KeyPress
        Dim CodigoAsciiNumeros As Short = Asc(e.KeyChar)
        If InStr(StringCadena, Chr(CodigoAsciiNumeros)) = 0 Then
            CodigoAsciiNumeros = 0
        Else
            If CodigoAsciiNumeros = 13 Then
                Me.ListBox1.Focus()
            End If
            If CodigoAsciiNumeros = 42 Then
                MdBuscador.Buscar_Tabla("USUARIO", "DESUSUARIO", "CODUSUARIO", "CODUSUARIO", "Buscar Usuario", "", "", "", "", "", "", "", "", "", "", "", "")
                If Campo_clave_tablas <> 0 Then
                    Me.TextBox2.Tag = Campo_clave_tablas
                    Me.TextBox2.Text = Campo_descripcion_tablas
                End If
                CodigoAsciiNumeros = 0
            End If
        End If
        If CodigoAsciiNumeros = 0 Then e.Handled = True
    End Sub

    Private Sub ListBox1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ListBox1.KeyDown

    End Sub

    ''' <summary>
    ''' Filters keys through StringCadena like the text boxes, and Enter moves to the start date.
    ''' There is no '*' lookup here.
    ''' </summary>
    Private Sub ListBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles ListBox1.KeyPress
        Dim CodigoAsciiNumeros As Short = Asc(e.KeyChar)
        If InStr(StringCadena, Chr(CodigoAsciiNumeros)) = 0 Then
            CodigoAsciiNumeros = 0
        Else
            If CodigoAsciiNumeros = 13 Then
                Me.Fecha1.Focus()
            End If
        End If
        If CodigoAsciiNumeros = 0 Then e.Handled = True
    End Sub

    Private Sub FlatComboBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles FlatComboBox1.KeyPress

    End Sub

    ''' <summary>
    ''' Date keys are not filtered. Enter moves to the end date, and '*' shows the control's own
    ''' Mensaje text.
    ''' </summary>
    Private Sub Fecha1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Fecha1.KeyPress
        Dim CodigoAsciiNumeros As Short = Asc(e.KeyChar)
        If CodigoAsciiNumeros = 13 Then
            Me.Fecha2.Focus()
        End If
        If CodigoAsciiNumeros = 42 Then
            Call Mensaje(Me.Fecha1.Mensaje)
        End If
    End Sub

    ''' <summary>
    ''' Enter here jumps to the Mostrar button, ending the Enter path TextBox1, TextBox2, ListBox1,
    ''' Fecha1, Fecha2.
    ''' </summary>
    Private Sub Fecha2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Fecha2.KeyPress
        Dim CodigoAsciiNumeros As Short = Asc(e.KeyChar)
        If CodigoAsciiNumeros = 13 Then
            Me.cmdMostrar.Focus()
        End If
        If CodigoAsciiNumeros = 42 Then
            Call Mensaje(Me.Fecha2.Mensaje)
        End If
    End Sub

    ''' <summary>
    ''' Up and Down cycle focus around the ring TextBox1, TextBox2, Fecha1, Fecha2 and back to the
    ''' start. The list box is left out of the ring, so its arrows still choose entries. Up from
    ''' here wraps to Fecha2.
    ''' </summary>
    Private Sub TextBox1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                Me.Fecha2.Focus()
                e.Handled = True
            Case Keys.Down
                Me.TextBox2.Focus()
                e.Handled = True
        End Select
    End Sub

    Private Sub TextBox2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox2.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                Me.TextBox1.Focus()
                e.Handled = True
            Case Keys.Down
                Me.Fecha1.Focus()
                e.Handled = True
        End Select
    End Sub

    Private Sub Fecha1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Fecha1.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                Me.TextBox2.Focus()
                e.Handled = True
            Case Keys.Down
                Me.Fecha2.Focus()
                e.Handled = True
        End Select
    End Sub


    ''' <summary>
    ''' Down wraps back to TextBox1, closing the arrow-key ring.
    ''' </summary>
    Private Sub Fecha2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Fecha2.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                Me.Fecha1.Focus()
                e.Handled = True
            Case Keys.Down
                Me.TextBox1.Focus()
                e.Handled = True
        End Select
    End Sub

    ''' <summary>
    ''' The new Label only fills descripcion_rango's parameter and is never shown; the text the call
    ''' returns goes to Mensaje.
    ''' </summary>
    Private Sub TextBox1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.Validated
        Dim label As New Label
        Call Mensaje(funcion.descripcion_rango(Me.TextBox1, label, "DESUSUARIO", "USUARIO", "DESUSUARIO", EmpCodigo))
    End Sub

    Private Sub TextBox2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox2.Validated
        Dim label As New Label
        Call Mensaje(funcion.descripcion_rango(Me.TextBox2, label, "DESUSUARIO", "USUARIO", "DESUSUARIO", EmpCodigo))
    End Sub

    ''' <summary>
    ''' Shows the date control's own message once focus leaves it.
    ''' </summary>
    Private Sub Fecha1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Fecha1.Validated
        Call Mensaje(Me.Fecha1.Mensaje)
    End Sub

    Private Sub Fecha2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Fecha2.Validated
        Call Mensaje(Me.Fecha2.Mensaje)
    End Sub

    ''' <summary>
    ''' Rejects a range only when both bounds are filled, since an empty bound means open-ended.
    ''' User codes are compared as trimmed strings, so with bounds 9 and 10 the check sees "10" &lt;
    ''' "9" and refuses the range. The date check uses the parsed FechaDate values, not the strings.
    ''' On failure, focus goes to the offending upper field.
    ''' </summary>
    Function Validaciones() As Boolean
        If ((Me.TextBox1.Text.Length <> 0) And (Me.TextBox2.Text.Length <> 0)) Then
            If (Me.TextBox2.Text.Trim < Me.TextBox1.Text.Trim) Then
                Call Mensaje("El Hasta no puede ser menor al desde. Favor Verifique....")
                Me.TextBox2.Focus()
                Return False
            End If
        End If
        If (Me.Fecha1.FechaCadena <> "") And (Me.Fecha2.FechaCadena <> "") Then
            If (Me.Fecha2.FechaDate < Me.Fecha1.FechaDate) Then
                Call Mensaje("La fecha debe ser mayor")
                Me.Fecha2.Focus()
                Return False
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Rebuilds condicion from scratch as a chain of fragments, each starting with AND and never
    ''' with WHERE; with all criteria blank it stays empty. Example: TextBox1 blank, TextBox2 'ANA',
    ''' Ventas selected and both dates blank give "AND A.USUARIO &lt;= 'ANA' AND A.MOVIMIENTO LIKE
    ''' '%Ventas%' ".
    ''' </summary>
    Private Sub ArmarCondicion()
        Dim orden As String = ""
        Me.condicion = ""
        If ((Me.TextBox1.Text.Length <> 0) And (Me.TextBox2.Text.Length <> 0)) Then
            ' Single quotes in the user bounds are doubled so they stay inside the SQL literals.
            Me.condicion = Me.condicion & "AND A.USUARIO >= '" & Replace(Me.TextBox1.Text, "'", "''") & "' AND A.USUARIO <= '" & Replace(Me.TextBox2.Text, "'", "''") & "' "
        End If
        If ((Me.TextBox1.Text.Length <> 0) And (Me.TextBox2.Text.Length = 0)) Then
            Me.condicion = Me.condicion & "AND A.USUARIO >= '" & Replace(Me.TextBox1.Text, "'", "''") & "'"
        End If
        If ((Me.TextBox1.Text.Length = 0) And (Me.TextBox2.Text.Length <> 0)) Then
            Me.condicion = condicion & "AND A.USUARIO <= '" & Replace(Me.TextBox2.Text, "'", "''") & "' "
        End If
        ' Both return types are narrowed by COMPROBANTE: purchase returns exclude the client
        ' credit-note type and sales returns require it. The entry is then renamed to Devolución,
        ' so the MOVIMIENTO test below searches for that shorter text; cmdMostrar_Click restores
        ' the list afterwards.
        If (Me.ListBox1.SelectedItem = "Devolución-Compra") Then
            condicion += "AND A.COMPROBANTE <> 'NOTA DE CREDITO (CLIENTES)' "
            ListBox1.Items(ListBox1.SelectedIndex) = "Devolución"
        Else
            If (Me.ListBox1.SelectedItem = "Devolución-Venta") Then
                condicion += "AND A.COMPROBANTE ='NOTA DE CREDITO (CLIENTES)' "
                ListBox1.Items(ListBox1.SelectedIndex) = "Devolución"
            End If
            ' Factory orders are picked by a COMPROBANTE substring, and the entry becomes Orden de
            ' Producción, which sends it into the exact-match branch below.
            If (Me.ListBox1.SelectedItem = "Orden de Producción de Fabrica") Then
                condicion += "AND A.COMPROBANTE like '%ORDEN PROD.FCA. DE ACEITE%' "
                ListBox1.Items(ListBox1.SelectedIndex) = "Orden de Producción"
            End If
        End If
        ' Orden de Producción is matched exactly because its text is contained in the other
        ' production-order entries, which a LIKE would also return. Every other non-blank entry is
        ' matched as a substring.
        If (Me.ListBox1.SelectedItem = "Orden de Producción") Then
            condicion = condicion & "AND A.MOVIMIENTO = '" & ListBox1.SelectedItem & "' "
        Else
            If (Me.ListBox1.SelectedItem <> "") Then
                condicion = condicion & "AND A.MOVIMIENTO LIKE '%" & ListBox1.SelectedItem & "%' "
            End If
        End If
        ' Dates are widened to whole days: the start bound begins at 00:00:00 and the end bound
        ' stops at 23:59:59, so a one-day range covers that entire day. With one date blank, only
        ' the other bound is applied.
        If (Me.Fecha1.FechaCadena <> "") And (Me.Fecha2.FechaCadena <> "") Then
            Me.condicion = Me.condicion & "AND A.FECHA >= CAST('" & Me.Fecha1.FechaCadena & " 00:00:00 ' AS DATETIME) AND CAST(A.FECHA AS DATETIME) <= CAST('" & Me.Fecha2.FechaCadena & " 23:59:59 ' AS DATETIME) "
        End If
        If (Me.Fecha1.FechaCadena <> "") And (Me.Fecha2.FechaCadena = "") Then
            Me.condicion = Me.condicion & "AND A.FECHA >= CAST('" & Me.Fecha1.FechaCadena & " 00:00:00 ' AS DATETIME) "
        End If
        If (Me.Fecha1.FechaCadena = "") And (Me.Fecha2.FechaCadena <> "") Then
            Me.condicion = Me.condicion & "AND A.FECHA <= CAST('" & Me.Fecha2.FechaCadena & " 23:59:59 ' AS DATETIME) "
        End If
    End Sub

    ''' <summary>
    ''' Each call opens a new maximised viewer, so several reports can be open at once. The raw
    ''' bounds and dates go to informe alongside condicion, and Titulo carries the
    ''' title-on-every-page choice as 1 or 0.
    ''' </summary>
    Private Sub infMovimientosActPorUsuario()
        Dim Titulo As Byte
        If Me.FlatCheckBox1.Checked = True Then
            Titulo = 1
        Else
            Titulo = 0
        End If
        Ver = New VerInformes
        reporte = New Reportes.infMovimientosActPorUsuarioCtaCble
        reporte.SetDataSource(informe.infMovimientosActPorUsuarioCtaCble(Me.TextBox1.Text, Me.TextBox2.Text, Me.Fecha1.FechaCadena, Me.Fecha2.FechaCadena, condicion, Titulo))
        Ver.MyCrystalReportViewer1.DisplayGroupTree = False
        Ver.MyCrystalReportViewer1.ReportSource = reporte
        Ver.WindowState = FormWindowState.Maximized
        Ver.Show()
    End Sub
End Class
