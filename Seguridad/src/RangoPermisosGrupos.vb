' Lets the user bound a report on group permissions by a range of user groups, matched by
' description, and a range of systems, matched by number, then opens the report in a viewer. A
' click on Mostrar runs Validaciones, then ArmarCondicion, then infRangoPermisos; the last two
' share the condicion field. Window state and the two gradient colours are read from ElriVo.xml
' beside the assembly on Load and written back on Closing, with Color1 and Color2 carrying colour
' names from the pickers to the save. Pressing * in a box opens Buscar_Tabla, whose pick is read
' back from the shared Campo_*_tablas values.
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports System.Drawing.Text
Imports System.IO
Imports System.Xml

Public Class RangoPermisosGrupos
    Inherits System.Windows.Forms.Form

    Dim auditoria As New VelneLin.Auditoria
    ''' <summary>
    ''' condicion holds the SQL fragment built by ArmarCondicion and handed to the report query; it
    ''' is rebuilt from scratch on each Mostrar click.
    ''' </summary>
    Dim condicion, orden As String
    ''' <summary>
    ''' Colour names to persist on close; they are set only when a picker raises ColorChanged.
    ''' </summary>
    Dim Color1, Color2 As String


    Private Sub ColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TopLeftColor.ColorChanged, BottomRightColor.ColorChanged

        ' Repaints so OnPaintBackground draws the gradient with the new colours.
        Me.Refresh()
        ' Color.Name is the text Configuraciones later passes back through Color.FromName.
        Color1 = TopLeftColor.Color.Name.ToString
        Color2 = BottomRightColor.Color.Name.ToString
    End Sub

    ''' <summary>
    ''' Replaces the default background with a diagonal gradient over the whole client area, from
    ''' the top-left picker colour to the bottom-right one.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)

        Dim b As Brush
        ' Need to make sure the brush gets disposed.
        Try
            ' The brush constructor throws for an empty rectangle, as when the form is minimized;
            ' the Catch swallows that and the background is simply left unpainted.
            b = New System.Drawing.Drawing2D.LinearGradientBrush( _
                Me.ClientRectangle, _
                TopLeftColor.Color, _
                BottomRightColor.Color, _
               System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal)
            e.Graphics.FillRectangle(b, Me.ClientRectangle)
        Catch
            ' Ignore.
        Finally
            ' b is still Nothing when the constructor threw, so Dispose is guarded.
            If Not b Is Nothing Then
                b.Dispose()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' The gradient is sized to ClientRectangle, so a resize must force a full repaint or the newly
    ''' exposed area keeps the old gradient.
    ''' </summary>
    Private Sub _Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize

        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Requires ElriVo.xml next to the assembly, with a configuration/Usuario element whose "add"
    ''' children all carry key and value. Otherwise Load or the attribute lookups throw.
    ''' </summary>
    Private Sub Configuraciones()

        Dim myAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
        Dim fich As System.String = myAssembly.Location
        Dim dir As New System.IO.FileInfo(System.IO.Path.GetDirectoryName(fich) & "\ElriVo.xml")
        Dim objxmldoc As New XmlDocument
        objxmldoc.Load(dir.FullName)

        ' Entries are matched on the form's Name: the bare name controls window state, and the
        ' name plus Color1 or Color2 holds the colours, for example key "RangoPermisosGrupos" with
        ' value "1" maximizes this form.
        For Each calibre_lista As XmlNode In objxmldoc.Item("configuration").Item("Usuario")
            If calibre_lista.Name = "add" Then
                If calibre_lista.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
                    ' Any value other than "1" gives a normal window.
                    If calibre_lista.Attributes.GetNamedItem("value").Value = "1" Then
                        Me.WindowState = FormWindowState.Maximized
                    Else
                        Me.WindowState = FormWindowState.Normal
                    End If
                End If

                ' Colours are read from the form's name followed by Color1 or Color2.
                If calibre_lista.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color1" Then
                    Me.TopLeftColor.Color = System.Drawing.Color.FromName(CStr(calibre_lista.Attributes.GetNamedItem("value").Value.ToString))
                End If

                If calibre_lista.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color2" Then
                    Me.BottomRightColor.Color = System.Drawing.Color.FromName(CStr(calibre_lista.Attributes.GetNamedItem("value").Value.ToString))
                End If

            End If
        Next

    End Sub

    ''' <summary>
    ''' Mirrors Configuraciones on the same file, but only overwrites entries that already exist; a
    ''' key missing from the file is never added, so its setting is not saved.
    ''' </summary>
    Private Sub _Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

        Dim myAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
        Dim fich As System.String = myAssembly.Location
        Dim dir As New System.IO.FileInfo(System.IO.Path.GetDirectoryName(fich) & "\ElriVo.xml")
        Dim objxmldoc As New XmlDocument
        objxmldoc.Load(dir.FullName)

        For Each calibre_lista As XmlNode In objxmldoc.Item("configuration").Item("Usuario")
            If calibre_lista.Name = "add" Then
                If calibre_lista.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
                    ' Stores "1" for maximized and "0" otherwise, the values Configuraciones reads
                    ' back.
                    If Me.WindowState = FormWindowState.Maximized Then
                        calibre_lista.Attributes.GetNamedItem("value").Value = "1"
                    Else
                        calibre_lista.Attributes.GetNamedItem("value").Value = "0"
                    End If
                End If
                If calibre_lista.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color1" Then
                    calibre_lista.Attributes.GetNamedItem("value").Value = Me.Color1
                End If
                If calibre_lista.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color2" Then
                    calibre_lista.Attributes.GetNamedItem("value").Value = Me.Color2
                End If
            End If

        Next

        ' The whole file is rewritten on every close; an IO error here raises inside the Closing
        ' handler.
        objxmldoc.Save(dir.FullName)

    End Sub

    ''' <summary>
    ''' Attached to the form's KeyPress by Texto; character 27 is Escape and closes the form.
    ''' </summary>
    Private Sub Salir(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)

        Dim KeyAscii As Short = 0
        KeyAscii = CShort(Asc(e.KeyChar))
        If KeyAscii = 27 Then Me.Close()

    End Sub

    ''' <summary>
    ''' Resets every filter and both system description labels, turns the title option back on and
    ''' puts the cursor in the first system box.
    ''' </summary>
    Private Sub Limpiar()

        TextBox1.Text = ""
        TextBox2.Text = ""
        TextBox3.Text = ""
        TextBox4.Text = ""
        Label6.Text = ""
        Label7.Text = ""
        FlatCheckBox1.Checked = True
        TextBox3.Focus()

    End Sub

    Private Sub Texto()
        Label1.Text = "Desde Grupo"
        Label3.Text = "Hasta Grupo"
        Label4.Text = "Desde Sistema"
        Label2.Text = "Hasta Sistema"
        FlatCheckBox1.Text = "Título en Todas las Páginas"

        cmdMostrar.Text = "&Mostrar"
        cmdLimpiar.Text = "&Limpiar"
        Tool1.SetToolTip(cmdMostrar, "Muestra el Informe")
        Tool1.SetToolTip(cmdLimpiar, "Limpia los criterios de selección")
        ' Texto is called only from _Load, so the Escape handler is attached once.
        AddHandler Me.KeyPress, AddressOf Salir

    End Sub

    Private Sub cmdMostrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMostrar.Click
        ' ArmarCondicion must run before infRangoPermisos, since the report reads condicion;
        ' nothing runs when validation fails.
        If Validaciones() Then
            ArmarCondicion()
            infRangoPermisos()
        End If
    End Sub

    ''' <summary>
    ''' Captions and handlers are set before Configuraciones, so a fault in the XML file stops
    ''' loading after the form is already cleared and labelled.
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

    ''' <summary>
    ''' Characters not in StringCadena are swallowed by zeroing KeyAscii and marking the event
    ''' handled; Enter moves on to the next box, and * opens the group search only when * is itself
    ''' in StringCadena.
    ''' </summary>
    Private Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress

        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))

        If InStr(StringCadena, Chr(KeyAscii)) = 0 Then
            KeyAscii = 0
        Else
            If KeyAscii = 13 Then TextBox2.Focus()
            If KeyAscii = 42 Then
                Buscar_Tabla("GRUPO_ACCESO", "DESCRIPCION", "CODIGO_GRUPO", "NUMGRUPO", "Buscar Grupo de Usuarios", "", "", "", "", "", "", "", "", "", "", "", "")

                ' A non-zero Campo_clave_tablas means a row was picked; the key goes to Tag and
                ' the description to Text, because groups are filtered by description.
                If Campo_clave_tablas <> 0 Then
                    TextBox1.Tag = Campo_clave_tablas
                    TextBox1.Text = Campo_descripcion_tablas
                End If
                ' The * is consumed so it never reaches the text.
                KeyAscii = 0
            End If
        End If

        If KeyAscii = 0 Then e.Handled = True

    End Sub

    Private Sub TextBox2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox2.KeyPress

        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))

        If InStr(StringCadena, Chr(KeyAscii)) = 0 Then
            KeyAscii = 0
        Else
            ' Enter in the last group box moves to the Mostrar button instead of another box.
            If KeyAscii = 13 Then cmdMostrar.Focus()
            If KeyAscii = 42 Then
                Buscar_Tabla("GRUPO_ACCESO", "DESCRIPCION", "CODIGO_GRUPO", "NUMGRUPO", "Buscar Grupo de Usuarios", "", "", "", "", "", "", "", "", "", "", "", "")
                If Campo_clave_tablas <> 0 Then
                    TextBox2.Tag = Campo_clave_tablas
                    TextBox2.Text = Campo_descripcion_tablas
                End If
                KeyAscii = 0
            End If
        End If

        If KeyAscii = 0 Then e.Handled = True

    End Sub

    Private Sub TextBox3_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox3.KeyPress

        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))

        If InStr(StringCadena, Chr(KeyAscii)) = 0 Then
            KeyAscii = 0
        Else
            If KeyAscii = 13 Then TextBox4.Focus()

        End If
        ' This check sits outside the Else, but a * missing from StringCadena has already been
        ' zeroed, so the search still opens only when * is allowed.
        If KeyAscii = 42 Then
            Buscar_Tabla("SISTEMAS", "DESSISTEMAS", "CODSISTEMAS", "NUMSISTEMAS", "Buscar Sistema", "", "", "", "", "", "", "", "", "", "", "", "")

            If Campo_clave_tablas <> 0 Then
                TextBox3.Tag = Campo_clave_tablas
                ' Unlike the group boxes, the system box shows the system number and its
                ' description goes to Label7, matching the NUMSISTEMAS filter.
                TextBox3.Text = Campo_numero_tablas
                Label7.Text = Campo_descripcion_tablas
            End If
            KeyAscii = 0
        End If

        If KeyAscii = 0 Then e.Handled = True


    End Sub

    Private Sub TextBox4_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox4.KeyPress

        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))

        If InStr(StringCadena, Chr(KeyAscii)) = 0 Then
            KeyAscii = 0
        Else
            ' Enter in the last system box wraps round to the first group box.
            If KeyAscii = 13 Then TextBox1.Focus()

        End If
        If KeyAscii = 42 Then
            Buscar_Tabla("SISTEMAS", "DESSISTEMAS", "CODSISTEMAS", "NUMSISTEMAS", "Buscar Sistema", "", "", "", "", "", "", "", "", "", "", "", "")

            If Campo_clave_tablas <> 0 Then
                TextBox4.Tag = Campo_clave_tablas
                TextBox4.Text = Campo_numero_tablas
                Label6.Text = Campo_descripcion_tablas
            End If
            KeyAscii = 0
        End If

        If KeyAscii = 0 Then e.Handled = True

    End Sub

    ''' <summary>
    ''' Up and Down arrows move through the four boxes in the cycle TextBox1, TextBox2, TextBox3,
    ''' TextBox4, wrapping at each end.
    ''' </summary>
    Private Sub TextBox1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyDown

        Select Case e.KeyCode
            Case Keys.Up
                TextBox4.Focus()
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
                TextBox3.Focus()
                e.Handled = True
        End Select
    End Sub

    Private Sub TextBox3_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox3.KeyDown

        Select Case e.KeyCode
            Case Keys.Up
                TextBox2.Focus()
                e.Handled = True
            Case Keys.Down
                TextBox4.Focus()
                e.Handled = True
        End Select

    End Sub

    Private Sub TextBox4_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox4.KeyDown

        Select Case e.KeyCode
            Case Keys.Up
                TextBox3.Focus()
                e.Handled = True
            Case Keys.Down
                TextBox1.Focus()
                e.Handled = True
        End Select

    End Sub

    Private Sub TextBox1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.Validated
        ' Groups pass a throwaway Label because their box already holds the description; whatever
        ' descripcion_rango returns is shown through Mensaje.
        Mensaje(funcion.descripcion_rango(TextBox1, New System.Windows.Forms.Label, "DESCRIPCION", "GRUPO_ACCESO", "DESCRIPCION", EmpCodigo))

    End Sub

    Private Sub TextBox2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox2.Validated
        Mensaje(funcion.descripcion_rango(TextBox2, New System.Windows.Forms.Label, "DESCRIPCION", "GRUPO_ACCESO", "DESCRIPCION", EmpCodigo))

    End Sub

    Private Sub TextBox3_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox3.Validated
        ' Systems look up by NUMSISTEMAS and write the description to the label beside the box.
        Mensaje(funcion.descripcion_rango(TextBox3, Label7, "NUMSISTEMAS", "SISTEMAS", "DESSISTEMAS", EmpCodigo))

    End Sub

    Private Sub TextBox4_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox4.Validated
        Mensaje(funcion.descripcion_rango(TextBox4, Label6, "NUMSISTEMAS", "SISTEMAS", "DESSISTEMAS", EmpCodigo))

    End Sub

    ''' <summary>
    ''' A range is checked only when both ends are filled; a one-sided bound always passes.
    ''' </summary>
    Function Validaciones() As Boolean

        If TextBox1.Text.Length <> 0 And TextBox2.Text.Length <> 0 Then
            If TextBox2.Text.Trim < TextBox1.Text.Trim Then
                Mensaje("El Hasta no puede ser menor al desde. Favor Verifique....")
                TextBox2.Focus()
                Return False
            End If
        End If

        If TextBox3.Text.Length <> 0 And TextBox4.Text.Length <> 0 Then
            ' Comparison is of trimmed text, not numbers, so from "9" to "10" is rejected because
            ' "10" sorts before "9".
            If TextBox4.Text.Trim < TextBox3.Text.Trim Then
                Mensaje("El Hasta no puede ser menor al desde. Favor Verifique....")
                TextBox4.Focus()
                Return False
            End If
        End If

        Return True

    End Function

    ''' <summary>
    ''' Each fragment starts with AND, so it is appended to a WHERE clause that already exists, and
    ''' the aliases U and S must match that query; single quotes are doubled, so "A'B" alone in
    ''' TextBox1 yields AND U.DESCRIPCION &gt;= 'A''B'.
    ''' </summary>
    Private Sub ArmarCondicion()

        condicion = ""
        If TextBox1.Text.Length <> 0 And TextBox2.Text.Length <> 0 Then condicion = condicion & "AND U.DESCRIPCION >= '" & TextBox1.Text.Replace("'", "''") & "' AND U.DESCRIPCION <= '" & TextBox2.Text.Replace("'", "''") & "' "
        If TextBox1.Text.Length <> 0 And TextBox2.Text.Length = 0 Then condicion = condicion & "AND U.DESCRIPCION >= '" & TextBox1.Text.Replace("'", "''") & "'"
        If TextBox1.Text.Length = 0 And TextBox2.Text.Length <> 0 Then condicion = condicion & "AND U.DESCRIPCION <= '" & TextBox2.Text.Replace("'", "''") & "' "

        ' System numbers are compared as quoted strings, the same textual ordering Validaciones
        ' uses.
        If TextBox3.Text.Length <> 0 And TextBox4.Text.Length <> 0 Then condicion = condicion & "AND S.NUMSISTEMAS >= '" & TextBox3.Text.Replace("'", "''") & "' AND S.NUMSISTEMAS <= '" & TextBox4.Text.Replace("'", "''") & "' "
        If TextBox3.Text.Length <> 0 And TextBox4.Text.Length = 0 Then condicion = condicion & "AND S.NUMSISTEMAS >= '" & TextBox3.Text.Replace("'", "''") & "'"
        If TextBox3.Text.Length = 0 And TextBox4.Text.Length <> 0 Then condicion = condicion & "AND S.NUMSISTEMAS <= '" & TextBox4.Text.Replace("'", "''") & "' "

    End Sub

    Private Sub infRangoPermisos()

        Dim titulo As Byte

        ' titulo is passed as 1 or 0 to the data call to say whether the title repeats on every
        ' page.
        If FlatCheckBox1.Checked Then
            titulo = 1
        Else
            titulo = 0
        End If
        ' A new viewer and report are built on each click, so every Mostrar opens a separate
        ' window.
        ver = New VerInformes
        reporte = New Reportes.infRangoPermisosGrupo
        ' Besides the condition, the call receives the system descriptions from Label7 and Label6
        ' and the raw group texts.
        reporte.SetDataSource(informe.infRangoPermisosGrupo(Label7.Text, Label6.Text, TextBox1.Text, TextBox2.Text, condicion, titulo))
        ver.MyCrystalReportViewer1.DisplayGroupTree = False
        ver.MyCrystalReportViewer1.ReportSource = reporte
        ver.WindowState = FormWindowState.Maximized
        ver.Show()

    End Sub

    Private Sub TextBox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged

    End Sub
End Class
