' A form deletes audit history records, either table-level or movement-level, filtered by a user
' range, an optional entry from a combo and a date range. On load it attaches shared handlers,
' resets the criteria, sets captions and applies window state and gradient colors read from
' ElriVo.xml beside the assembly; closing writes them back. The Eliminar button runs Validaciones,
' then ArmarCondicion, which fills the shared condicion field, then Eliminar, which asks for
' confirmation and passes condicion to the auditoria delete method matching the selected radio
' button. The two radio buttons also decide which list CargarCombo loads.
Imports vbWindowsUI

Public Class EliminarHistorial
    ''' <summary>
    ''' Data access object that supplies the combo lists and performs both kinds of deletion.
    ''' </summary>
    Private auditoria As New VelneLin.Auditoria
    Dim ds1, ds2 As DataSet
    Dim newRow1 As DataRow
    Dim i As Integer
    ''' <summary>
    ''' condicion is rebuilt by ArmarCondicion on every delete attempt and read by Eliminar, so it
    ''' must be built before Eliminar runs.
    ''' </summary>
    Dim condicion, orden As String
    ''' <summary>
    ''' Color names last reported by ColorChanged; _Closing writes them to the configuration file.
    ''' </summary>
    Dim Color1, Color2 As String

#Region "Color Dégrade Del Formulario"

    ''' <summary>
    ''' Refresh repaints through OnPaintBackground with the new colors; the names are then kept so
    ''' they can be saved on close.
    ''' </summary>
    Private Sub ColorChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TopLeftColor.ColorChanged, BottomRightColor.ColorChanged
        Refresh()
        Color1 = TopLeftColor.Color.Name.ToString
        Color2 = BottomRightColor.Color.Name.ToString
    End Sub
    ''' <summary>
    ''' Paints the whole client area with a diagonal gradient between the two color pickers. A
    ''' zero-sized client area makes the brush constructor throw, and the empty Catch then leaves
    ''' the background unpainted. Finally disposes the brush either way.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim gb As System.Drawing.Brush = Nothing
        Try
            gb = New System.Drawing.Drawing2D.LinearGradientBrush(ClientRectangle, TopLeftColor.Color, BottomRightColor.Color, System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal)
            e.Graphics.FillRectangle(gb, ClientRectangle)
        Catch
        Finally
            If gb IsNot Nothing Then gb.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Repaints on every resize so the gradient stretches over the new client area.
    ''' </summary>
    Private Sub _Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        Refresh()
    End Sub

#End Region

    'Coloca el formulario maxi o mini
    Private Sub Configuraciones()
        ' The settings file is looked up in the folder of the running assembly, not in the working
        ' directory.
        Dim appLocation As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
        Dim filePath As String = appLocation.Location
        Dim sPath As String = filePath
        sPath = System.IO.Path.GetDirectoryName(filePath)
        Dim f As IO.FileInfo = New IO.FileInfo(sPath & "\ElriVo.xml")
        Dim doc As New System.Xml.XmlDocument
        doc.Load(f.FullName)

        Dim list As Xml.XmlNode

        ' Only "add" children of configuration/Usuario are read. A key equal to the form name sets
        ' the window state ("1" maximized, anything else normal); keys with the Color1 and Color2
        ' suffixes set the gradient colors by color name.
        For Each list In doc("configuration")("Usuario")
            If list.Name = "add" Then
                If list.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
                    If list.Attributes.GetNamedItem("value").Value = "1" Then
                        Me.WindowState = FormWindowState.Maximized
                    Else
                        Me.WindowState = FormWindowState.Normal
                    End If
                End If

                If list.Attributes.GetNamedItem("key").Value = Me.Name.ToString + "Color1" Then
                    Me.TopLeftColor.Color = Color.FromName(list.Attributes.GetNamedItem("value").Value.ToString)
                End If
                If list.Attributes.GetNamedItem("key").Value = Me.Name.ToString + "Color2" Then
                    Me.BottomRightColor.Color = Color.FromName(list.Attributes.GetNamedItem("value").Value.ToString)
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Mirror of Configuraciones: it updates only keys that already exist in the file, never adds
    ''' new ones, then saves the whole document.
    ''' </summary>
    Private Sub _Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Dim appLocation As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
        Dim filePath As String = appLocation.Location
        Dim sPath As String = filePath
        sPath = System.IO.Path.GetDirectoryName(filePath)
        Dim f As IO.FileInfo = New IO.FileInfo(sPath & "\ElriVo.xml")
        Dim doc As New System.Xml.XmlDocument
        doc.Load(f.FullName)

        Dim list As Xml.XmlNode

        For Each list In doc("configuration")("Usuario")
            If list.Name = "add" Then
                If list.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
                    If Me.WindowState = FormWindowState.Maximized Then
                        list.Attributes.GetNamedItem("value").Value = "1"
                    Else
                        list.Attributes.GetNamedItem("value").Value = "0"
                    End If
                End If
                If list.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color1" Then
                    list.Attributes.GetNamedItem("value").Value = Color1
                End If
                If list.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color2" Then
                    list.Attributes.GetNamedItem("value").Value = Color2
                End If
            End If
        Next
        doc.Save(f.FullName)
    End Sub

    ''' <summary>
    ''' Closes the form on Escape (character 27); attached to the form's KeyPress in Texto.
    ''' </summary>
    Private Sub Salir(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim Tecla As Short
        Tecla = Asc((e.KeyChar))
        If Tecla = 27 Then Me.Close()
    End Sub

#Region "Procedimientos"

    ''' <summary>
    ''' Loads either the table list or the movement list, appends a blank row with empty ARCHIVO and
    ''' VALOR and selects it, so the default choice means no filter. Example: 5 rows loaded gives i
    ''' = 6, the blank row lands at index 5 and SelectedIndex is set to 5. ArmarCondicion skips the
    ''' filter when SelectedValue is empty.
    ''' </summary>
    Sub CargarCombo()
        If RadioButton1.Checked = True Then
            ds1 = auditoria.Tablas()
            i = ds1.Tables("Table").Rows.Count + 1
            newRow1 = ds1.Tables("Table").NewRow()
            ds1.Tables("Table").Rows.Add(newRow1)
            ds1.Tables("Table").Rows(i - 1).Item("ARCHIVO") = ""
            ds1.Tables("Table").Rows(i - 1).Item("VALOR") = ""
            FlatComboBox1.DataSource = ds1
            FlatComboBox1.DisplayMember = "Table.ARCHIVO"
            FlatComboBox1.ValueMember = "Table.VALOR"
            FlatComboBox1.SelectedIndex = FlatComboBox1.Items.Count - 1
        Else
            ds1 = auditoria.Movimientos()
            i = ds1.Tables("Table").Rows.Count + 1
            newRow1 = ds1.Tables("Table").NewRow()
            ds1.Tables("Table").Rows.Add(newRow1)
            ds1.Tables("Table").Rows(i - 1).Item("ARCHIVO") = ""
            ds1.Tables("Table").Rows(i - 1).Item("VALOR") = ""
            FlatComboBox1.DataSource = ds1
            FlatComboBox1.DisplayMember = "Table.ARCHIVO"
            FlatComboBox1.ValueMember = "Table.VALOR"
            FlatComboBox1.SelectedIndex = FlatComboBox1.Items.Count - 1
        End If

    End Sub
    ''' <summary>
    ''' Resets every criterion and sets Fecha2 to today. Setting RadioButton1.Checked does not run
    ''' the Click handlers that reload the combo, so CargarCombo is called directly.
    ''' </summary>
    Private Sub Limpiar()
        TextBox1.Text = ""
        TextBox2.Text = ""
        Fecha1.ResetText()
        Fecha2.ResetText()
        Fecha2.Text = Now.ToShortDateString
        RadioButton1.Checked = True
        CargarCombo()
    End Sub
    ''' <summary>
    ''' Besides setting captions and tooltips, this attaches Salir; each extra call would attach it
    ''' again.
    ''' </summary>
    Private Sub Texto()
        Label1.Text = "Desde Usuario"
        Label3.Text = "Hasta Usuario"
        Label5.Text = "Archivo"
        Label6.Text = "Desde Fecha"
        Label7.Text = "Hasta Fecha"
        RadioButton1.Text = "Tabla"
        RadioButton2.Text = "Movimiento"

        cmdEliminar.Text = "&Eliminar"
        cmdLimpiar.Text = "&Limpiar"

        Tool1.SetToolTip(cmdEliminar, "Elimina los registros")
        Tool1.SetToolTip(cmdLimpiar, "Limpia los criterios de selección")

        AddHandler Me.KeyPress, AddressOf Salir
    End Sub

#End Region

#Region "Botones"

    'Botón Eliminar
    Private Sub cmdEliminar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEliminar.Click
        ' Order matters: ArmarCondicion must refresh condicion from the current criteria before
        ' Eliminar sends it.
        If Validaciones() = True Then
            ArmarCondicion()
            Eliminar()
        End If
    End Sub

    ''' <summary>
    ''' Configuraciones runs last so the saved window state and colors override whatever the earlier
    ''' steps set.
    ''' </summary>
    Private Sub _Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Call AsignarEventos(Me)
        Call Limpiar()
        Call Texto()
        Call Configuraciones()
    End Sub

    'Botón Limpiar
    Private Sub cmdLimpiar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLimpiar.Click
        Limpiar()
    End Sub

#End Region

#Region "KeyPress"

    ''' <summary>
    ''' Characters absent from StringCadena are swallowed. Enter moves to TextBox2. '*' opens the
    ''' user lookup; a non-zero returned key is stored in Tag and its description in Text, and the
    ''' '*' itself is swallowed.
    ''' </summary>
    Private Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress
        Dim svtecla As Short
        svtecla = Asc((e.KeyChar))
        If InStr(StringCadena, Chr(svtecla)) = 0 Then
            svtecla = 0
        Else
            If svtecla = 13 Then TextBox2.Focus()
            If svtecla = 42 Then
                Call Buscar_Tabla("USUARIO", "DESUSUARIO", "CODUSUARIO", "CODUSUARIO", "Buscar Usuario", "", "", "", "", "", "", "", "", "", "", "", "")
                If (Campo_clave_tablas <> 0) Then
                    TextBox1.Tag = Campo_clave_tablas
                    TextBox1.Text = Campo_descripcion_tablas
                End If
                svtecla = 0
            End If
        End If
        If (svtecla = 0) Then e.Handled = True
        Exit Sub
    End Sub

    ''' <summary>
    ''' Same filtering and lookup as TextBox1, for the upper user bound; Enter moves on to the
    ''' combo.
    ''' </summary>
    Private Sub TextBox2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox2.KeyPress
        Dim svtecla As Short
        svtecla = Asc((e.KeyChar))
        If InStr(StringCadena, Chr(svtecla)) = 0 Then
            svtecla = 0
        Else
            If svtecla = 13 Then FlatComboBox1.Focus()
            If svtecla = 42 Then
                Call Buscar_Tabla("USUARIO", "DESUSUARIO", "CODUSUARIO", "CODUSUARIO", "Buscar Usuario", "", "", "", "", "", "", "", "", "", "", "", "")
                If (Campo_clave_tablas <> 0) Then
                    TextBox2.Tag = Campo_clave_tablas
                    TextBox2.Text = Campo_descripcion_tablas
                End If
                svtecla = 0
            End If
        End If
        If (svtecla = 0) Then e.Handled = True
        Exit Sub
    End Sub
    ''' <summary>
    ''' Only filters characters and moves to Fecha1 on Enter; there is no lookup here.
    ''' </summary>
    Private Sub FlatComboBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles FlatComboBox1.KeyPress
        Dim svtecla As Short
        svtecla = Asc((e.KeyChar))
        If InStr(StringCadena, Chr(svtecla)) = 0 Then
            svtecla = 0
        Else
            If svtecla = 13 Then Fecha1.Focus()
        End If
        If (svtecla = 0) Then e.Handled = True
        Exit Sub
    End Sub

    ''' <summary>
    ''' No character filtering on the date fields: Enter advances and '*' shows the control's own
    ''' message.
    ''' </summary>
    Private Sub Fecha1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Fecha1.KeyPress
        Dim svtecla As Short
        svtecla = Asc((e.KeyChar))
        If svtecla = 13 Then Fecha2.Focus()
        If svtecla = 42 Then Call Mensaje(Fecha1.Mensaje, Nothing)
    End Sub

    Private Sub Fecha2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Fecha2.KeyPress
        Dim svtecla As Short
        svtecla = Asc((e.KeyChar))
        If svtecla = 13 Then cmdEliminar.Focus()
        If svtecla = 42 Then Call Mensaje(Fecha2.Mensaje, Nothing)
    End Sub

    ''' <summary>
    ''' The arrow keys walk a loop TextBox1, TextBox2, combo, Fecha1, Fecha2 and back to TextBox1.
    ''' The combo has no KeyDown handler, so arrows there stay with its own list behavior.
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


#End Region

#Region "Validated"

    ''' <summary>
    ''' The description is written into a label that is never added to the form, so only the call's
    ''' effect on TextBox1 matters here.
    ''' </summary>
    Private Sub TextBox1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.Validated
        Dim lbl As Label = New Label
        funcion.descripcion_rango(TextBox1, lbl, "DESUSUARIO", "USUARIO", "DESUSUARIO", EmpCodigo)
    End Sub

    Private Sub TextBox2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox2.Validated
        Dim lbl As Label = New Label
        funcion.descripcion_rango(TextBox2, lbl, "DESUSUARIO", "USUARIO", "DESUSUARIO", EmpCodigo)
    End Sub

    ''' <summary>
    ''' Shows whatever message the date control holds after validation.
    ''' </summary>
    Private Sub Fecha1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Fecha1.Validated
        Call Mensaje(Fecha1.Mensaje, Nothing)
    End Sub

    Private Sub Fecha2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Fecha2.Validated
        Call Mensaje(Fecha2.Mensaje, Nothing)
    End Sub

#End Region

#Region "Otras Rutinas"
    ''' <summary>
    ''' The user bounds are compared as strings, not numbers. For example, from "9" to "10" is
    ''' rejected because "10" sorts before "9". Dates are compared as dates, and only when both are
    ''' filled. Returns False after focusing the offending field.
    ''' </summary>
    Function Validaciones() As Boolean
        If TextBox1.Text.Length <> 0 And TextBox2.Text.Length <> 0 Then
            If TextBox2.Text < TextBox1.Text Then
                Call Mensaje("El Hasta no puede ser menor al desde. Favor Verifique....", Nothing)
                TextBox2.Focus()
                Validaciones = False
                Exit Function
            End If
        End If
        If Fecha1.FechaCadena <> "" And Fecha2.FechaCadena <> "" Then
            If Fecha2.FechaDate < Fecha1.FechaDate Then
                Call Mensaje("La fecha debe ser mayor", Nothing)
                Fecha2.Focus()
                Validaciones = False
                Exit Function
            End If
        End If
        Validaciones = True
    End Function


    ''' <summary>
    ''' Every fragment starts with "AND" and single quotes in values are doubled. Example: from
    ''' "ana" with no upper bound gives AND USUARIO &gt;= 'ana'. Date bounds use 00:00:00 for the
    ''' start and 23:59:59 for the end, so both days are included whole.
    ''' </summary>
    Private Sub ArmarCondicion()
        condicion = ""

        If TextBox1.Text.Length <> 0 And TextBox2.Text.Length <> 0 Then
            condicion = condicion & "AND USUARIO >= '" & TextBox1.Text.Replace("'", "''") & "' AND USUARIO <= '" & TextBox2.Text.Replace("'", "''") & "' "
        End If
        If TextBox1.Text.Length <> 0 And TextBox2.Text.Length = 0 Then
            condicion = condicion & "AND USUARIO >= '" & TextBox1.Text.Replace("'", "''") & "'"
        End If
        If TextBox1.Text.Length = 0 And TextBox2.Text.Length <> 0 Then
            condicion = condicion & "AND USUARIO <= '" & TextBox2.Text.Replace("'", "''") & "' "
        End If

        If RadioButton1.Checked = True Then
            ' The blank row added by CargarCombo yields an empty SelectedValue, which adds no
            ' TABLA filter.
            If FlatComboBox1.SelectedValue <> "" Then
                condicion = condicion & "AND TABLA = '" & Convert.ToString(FlatComboBox1.SelectedValue).Replace("'", "''") & "' "
            End If
        Else
            ' Same rule for the movement list, filtering on MOVIMIENTO instead of TABLA.
            If FlatComboBox1.SelectedValue <> "" Then
                condicion = condicion & "AND MOVIMIENTO = '" & Convert.ToString(FlatComboBox1.SelectedValue).Replace("'", "''") & "' "
            End If
        End If

        ' The three date branches are mutually exclusive, so at most one date clause is appended.
        If Fecha1.FechaCadena <> "" And Fecha2.FechaCadena <> "" Then
            condicion = condicion & "AND FECHA >= CAST('" & Fecha1.FechaCadena.Replace("'", "''") & " 00:00:00 ' AS DATETIME) AND CAST(FECHA AS DATETIME) <= CAST('" & Fecha2.FechaCadena.Replace("'", "''") & " 23:59:59 ' AS DATETIME) "
        End If
        If Fecha1.FechaCadena <> "" And Fecha2.FechaCadena = "" Then
            condicion = condicion & "AND FECHA >= CAST('" & Fecha1.FechaCadena.Replace("'", "''") & " 00:00:00 ' AS DATETIME) "
        End If
        If Fecha1.FechaCadena = "" And Fecha2.FechaCadena <> "" Then
            condicion = condicion & "AND FECHA <= CAST('" & Fecha2.FechaCadena.Replace("'", "''") & " 23:59:59 ' AS DATETIME) "
        End If
    End Sub

    ''' <summary>
    ''' ArmarCondicion accepts an empty end date, but deletion is refused here without one. After
    ''' confirmation, the radio button picks the table or movement delete. On success Limpiar resets
    ''' the criteria and reloads the combo; on failure the criteria stay for another try.
    ''' </summary>
    Private Sub Eliminar()
        If Fecha2.FechaCadena.Trim = "" Then
            Call Mensaje("Ingrese Fecha Hasta", Nothing)
            Fecha2.Focus()
            Exit Sub
        End If
        Dim msg As New frmMensaje()
        msg.lblMensaje.Text = "¿Está seguro de eliminar los registros?"
        msg.ShowDialog()
        If msg.DialogResult = Windows.Forms.DialogResult.Yes Then
            If RadioButton1.Checked = True Then
                If auditoria.EliminarHistorialTablas(condicion, EmpCodigo) = True Then
                    Limpiar()
                    Call Mensaje("Registros Eliminados", Nothing)
                Else
                    Call Mensaje("Registros no fueron Eliminados", Nothing)
                End If
            Else
                If auditoria.EliminarHistorialMovimientos(condicion, EmpCodigo) = True Then
                    Limpiar()
                    Call Mensaje("Registros Eliminados", Nothing)
                Else
                    Call Mensaje("Registros no fueron Eliminados", Nothing)
                End If
            End If
        End If
        ' The dialog is disposed whether or not the user confirmed.
        msg.Dispose()
    End Sub

#End Region

    ''' <summary>
    ''' Switching to table mode reloads the combo with the table list and its blank entry.
    ''' </summary>
    Private Sub RadioButton1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButton1.Click
        Call CargarCombo()
    End Sub

    ''' <summary>
    ''' Switching to movement mode reloads the combo with the movement list.
    ''' </summary>
    Private Sub RadioButton2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButton2.Click
        Call CargarCombo()
    End Sub
End Class
