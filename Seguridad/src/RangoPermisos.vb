' Collects an optional user range, matched on the user description, and an optional system range,
' matched on the system number, then shows a permissions report for them. Mostrar checks each pair
' with Validaciones, turns the filled bounds into SQL clauses in condicion with ArmarCondicion,
' and passes them to infRangoPermisos, which opens a new report viewer. The key handlers let only
' characters found in StringCadena through, move focus on Enter and the arrow keys, and on '*'
' open a lookup whose result is read back from the shared Campo_*_tablas fields. The XML settings
' are read at the end of _Load and written back in _Closing, so both rely on the file and its
' configuration/Usuario element being present.
Imports System.Drawing.Drawing2D
Imports System.ComponentModel
Imports System.Xml
Imports System.Reflection
Imports VelneLin
Imports System.IO

''' <summary>
''' This screen filters the permissions report by optional user and system ranges. Its window state
''' and gradient colours are kept in ElriVo.xml beside the assembly.
''' </summary>
Public Class RangoPermisos
    Inherits System.Windows.Forms.Form
    Private auditoria As Auditoria = New Auditoria
    ''' <summary>
    ''' SQL fragment rebuilt by ArmarCondicion on every Mostrar click and read only by
    ''' infRangoPermisos.
    ''' </summary>
    Private condicion As String
    Private orden As String
    ''' <summary>
    ''' Colour names taken from Color.Name whenever a picker raises ColorChanged; _Closing writes
    ''' them into the XML, where Configuraciones reads them back with Color.FromName.
    ''' </summary>
    Private Color1 As String
    Private Color2 As String

#Region " Código generado por el Diseñador de Windows Forms "

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

    End Sub

#End Region

#Region " Color "
    ''' <summary>
    ''' Refresh repaints the form so OnPaintBackground picks up the new picker colours straight
    ''' away.
    ''' </summary>
    Private Sub ColorChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TopLeftColor.ColorChanged, BottomRightColor.ColorChanged
        Refresh()
        Color1 = TopLeftColor.Color.Name.ToString
        Color2 = BottomRightColor.Color.Name.ToString
    End Sub


    ''' <summary>
    ''' Fills the whole client area with a diagonal gradient from TopLeftColor to BottomRightColor
    ''' instead of the default background. LinearGradientBrush throws for a zero-width or
    ''' zero-height rectangle, for example when the form is minimized, so errors are swallowed and
    ''' that paint is simply skipped.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim gradientBrush As Brush
        Try
            gradientBrush = New Drawing2D.LinearGradientBrush(ClientRectangle, TopLeftColor.Color, BottomRightColor.Color, Drawing2D.LinearGradientMode.ForwardDiagonal)
            e.Graphics.FillRectangle(gradientBrush, ClientRectangle)
        Catch
            'Ignore error
        Finally
            ' If the brush constructor threw, gradientBrush was never assigned, so it is checked
            ' before being disposed.
            If Not gradientBrush Is Nothing Then gradientBrush.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' The gradient depends on ClientRectangle, so every size change forces a full repaint.
    ''' </summary>
    Private Sub _Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Refresh()
    End Sub

#End Region

#Region "Configuraciones del Usuario"
    ''' <summary>
    ''' Finds ElriVo.xml in the folder of the running assembly and walks the children of
    ''' configuration/Usuario. Only "add" elements whose key matches this form are used. With a form
    ''' Name of "RangoPermisos", the key "RangoPermisos" with value "1" maximizes the window and any
    ''' other value gives Normal, while "RangoPermisosColor1" and "RangoPermisosColor2" set the two
    ''' gradient pickers. Keys that are absent leave the designer values in place.
    ''' </summary>
    Private Sub Configuraciones()
        Dim serviceAssembly As Assembly = System.Reflection.Assembly.GetExecutingAssembly
        Dim assemblyFolder As String = serviceAssembly.Location

        Dim strWorkPath As String = assemblyFolder
        ' Location is the full path of the assembly file, so GetDirectoryName cuts it down to its
        ' folder.
        strWorkPath = System.IO.Path.GetDirectoryName(assemblyFolder)

        Dim infoReader As System.IO.FileInfo
        infoReader = New System.IO.FileInfo(strWorkPath & "\ElriVo.xml")

        Dim xmDoc As New XmlDocument()
        xmDoc.Load(infoReader.FullName)

        Dim nodeRecorrido As XmlNode
        ' The XmlNode string indexer returns the first child element with that name, or Nothing,
        ' so a file without configuration/Usuario raises an exception here.
        For Each nodeRecorrido In xmDoc("configuration")("Usuario")
            If nodeRecorrido.Name = "add" Then
                If nodeRecorrido.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
                    If nodeRecorrido.Attributes.GetNamedItem("value").Value = "1" Then Me.WindowState = FormWindowState.Maximized Else Me.WindowState = FormWindowState.Normal
                End If
                If nodeRecorrido.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color1" Then TopLeftColor.Color = Color.FromName(nodeRecorrido.Attributes.GetNamedItem("value").Value.ToString)
                If nodeRecorrido.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color2" Then BottomRightColor.Color = Color.FromName(nodeRecorrido.Attributes.GetNamedItem("value").Value.ToString)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Loads the file again rather than keeping a document from Configuraciones, then overwrites
    ''' only the existing entries for this form. Nothing is added, so a key missing from the file is
    ''' never saved. The window state is stored as "1" for Maximized and "0" for anything else.
    ''' </summary>
    Private Sub _Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Dim serviceAssembly As Assembly = System.Reflection.Assembly.GetExecutingAssembly
        Dim assemblyFolder As String = serviceAssembly.Location

        Dim strWorkPath As String = assemblyFolder
        strWorkPath = System.IO.Path.GetDirectoryName(assemblyFolder)

        Dim infoReader As System.IO.FileInfo
        infoReader = New System.IO.FileInfo(strWorkPath & "\ElriVo.xml")

        Dim xmDoc As New XmlDocument()
        xmDoc.Load(infoReader.FullName)


        Dim nodeRecorrido As XmlNode
        For Each nodeRecorrido In xmDoc("configuration")("Usuario")
            If nodeRecorrido.Name = "add" Then
                If nodeRecorrido.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
                    If Me.WindowState = FormWindowState.Maximized Then nodeRecorrido.Attributes.GetNamedItem("value").Value = "1" Else nodeRecorrido.Attributes.GetNamedItem("value").Value = "0"
                End If
                If nodeRecorrido.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color1" Then nodeRecorrido.Attributes.GetNamedItem("value").Value = Color1
                If nodeRecorrido.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color2" Then nodeRecorrido.Attributes.GetNamedItem("value").Value = Color2
            End If
        Next

        ' Overwrites ElriVo.xml in place, keeping every other entry exactly as it was just loaded.
        xmDoc.Save(infoReader.FullName)
    End Sub

#End Region

#Region " Comportamiento del formulario "
    ''' <summary>
    ''' Attached to the form's KeyPress in Texto; character code 27 is Escape, which closes the form
    ''' and so triggers _Closing.
    ''' </summary>
    Private Sub Salir(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim tecla As Short = Asc(e.KeyChar)
        If tecla = 27 Then Me.Close()
    End Sub


    ''' <summary>
    ''' Empties the four range boxes and the two system-description labels, turns the
    ''' title-on-every-page option back on and puts the cursor in the "from system" box. The Tag
    ''' values set by earlier lookups are left as they were.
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

#End Region

#Region " Textos del formulario de acuerdo al idioma "
    ''' <summary>
    ''' Sets the visible captions and tooltips. The '&amp;' before a letter makes it the Alt-key
    ''' shortcut for that button. It is called once from _Load, so Salir is attached only once.
    ''' </summary>
    Private Sub Texto()
        Label1.Text = "Desde Usuario"
        Label3.Text = "Hasta Usuario"
        Label4.Text = "Desde Sistema"
        Label2.Text = "Hasta Sistema"
        FlatCheckBox1.Text = "Título en Todas las Páginas"

        cmdMostrar.Text = "&Mostrar"
        cmdLimpiar.Text = "&Limpiar"

        Me.Tool1.SetToolTip(cmdMostrar, "Muestra el Informe")
        Me.Tool1.SetToolTip(cmdLimpiar, "Limpia los criterios de selección")
        AddHandler Me.KeyPress, AddressOf Salir

    End Sub

#End Region

#Region " Asignación de Eventos "
    ''' <summary>
    ''' The report is built only if both ranges are in order; condicion is rebuilt just before each
    ''' report so it always matches the current boxes.
    ''' </summary>
    Private Sub cmdMostrar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdMostrar.Click
        If Validaciones() Then
            ArmarCondicion()
            infRangoPermisos()
        End If
    End Sub

    ''' <summary>
    ''' Configuraciones runs last, so the saved window state and colours are applied after the
    ''' fields and captions are set up.
    ''' </summary>
    Private Sub _Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AsignarEventos(Me)
        Limpiar()
        Texto()
        Configuraciones()
    End Sub

    Private Sub cmdLimpiar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdLimpiar.Click
        Limpiar()
    End Sub

#Region " KeyPress "
    ''' <summary>
    ''' A character not found in StringCadena sets tecla to 0, which marks the key as handled so it
    ''' never reaches the box. Enter (13) moves on to TextBox2, and '*' (42) opens the user lookup.
    ''' </summary>
    Private Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress
        Dim tecla As Short = Asc(e.KeyChar)
        If InStr(StringCadena, Chr(tecla)) = 0 Then
            tecla = 0
        Else
            If tecla = 13 Then TextBox2.Focus()
            If tecla = 42 Then
                Buscar_Tabla("USUARIO", _
                     "DESUSUARIO", _
                     "CODUSUARIO", _
                     "CODUSUARIO", _
                     "Buscar Usuario", _
                     "", "", "", "", "", "", "", "", "", "", "", "")

                ' A key of 0 means the lookup returned nothing, so the box keeps its current text.
                ' Otherwise the key goes in Tag and the description in Text, because the report
                ' filters users by description.
                If Campo_clave_tablas <> 0 Then
                    TextBox1.Tag = Campo_clave_tablas
                    TextBox1.Text = Campo_descripcion_tablas
                End If
                ' Zeroing tecla keeps the '*' itself out of the text box.
                tecla = 0
            End If
        End If
        If tecla = 0 Then e.Handled = True
    End Sub


    ''' <summary>
    ''' Same as TextBox1 but for the upper user bound; Enter moves focus to the Mostrar button.
    ''' </summary>
    Private Sub TextBox2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox2.KeyPress
        Dim tecla As Short = Asc(e.KeyChar)
        If InStr(StringCadena, Chr(tecla)) = 0 Then
            tecla = 0
        Else
            If tecla = 13 Then cmdMostrar.Focus()
            If tecla = 42 Then
                Buscar_Tabla("USUARIO", _
                     "DESUSUARIO", _
                     "CODUSUARIO", _
                     "CODUSUARIO", _
                     "Buscar Usuario", _
                     "", "", "", "", "", "", "", "", "", "", "", "")

                If Campo_clave_tablas <> 0 Then
                    TextBox2.Tag = Campo_clave_tablas
                    TextBox2.Text = Campo_descripcion_tablas
                End If
                tecla = 0
            End If
        End If
        If tecla = 0 Then e.Handled = True
    End Sub

    ''' <summary>
    ''' Here the '*' test sits outside the Else, but since a rejected character already has tecla
    ''' set to 0, '*' still opens the lookup only if StringCadena contains it. The box gets the
    ''' system number and Label7 gets its description.
    ''' </summary>
    Private Sub TextBox3_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox3.KeyPress
        Dim tecla As Short = Asc(e.KeyChar)
        If InStr(StringCadena, Chr(tecla)) = 0 Then
            tecla = 0
        Else
            If tecla = 13 Then TextBox4.Focus()
        End If
        If tecla = 42 Then
            Buscar_Tabla("SISTEMAS", _
                 "DESSISTEMAS", _
                 "CODSISTEMAS", _
                 "NUMSISTEMAS", _
                 "Buscar Sistema", _
                 "", "", "", "", "", "", "", "", "", "", "", "")

            If Campo_clave_tablas <> 0 Then
                TextBox3.Tag = Campo_clave_tablas
                TextBox3.Text = Campo_numero_tablas
                Label7.Text = Campo_descripcion_tablas
            End If
            tecla = 0
        End If
        If tecla = 0 Then e.Handled = True
    End Sub

    ''' <summary>
    ''' Upper system bound: Enter wraps focus back to TextBox1, and the lookup result fills this box
    ''' and Label6.
    ''' </summary>
    Private Sub TextBox4_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox4.KeyPress
        Dim tecla As Short = Asc(e.KeyChar)
        If InStr(StringCadena, Chr(tecla)) = 0 Then
            tecla = 0
        Else
            If tecla = 13 Then TextBox1.Focus()
        End If
        If tecla = 42 Then
            Buscar_Tabla("SISTEMAS", _
                 "DESSISTEMAS", _
                 "CODSISTEMAS", _
                 "NUMSISTEMAS", _
                 "Buscar Sistema", _
                 "", "", "", "", "", "", "", "", "", "", "", "")

            If Campo_clave_tablas <> 0 Then
                TextBox4.Tag = Campo_clave_tablas
                TextBox4.Text = Campo_numero_tablas
                Label6.Text = Campo_descripcion_tablas
            End If
            tecla = 0
        End If
        If tecla = 0 Then e.Handled = True
    End Sub

#End Region

#Region " KeyDown "
    ''' <summary>
    ''' Up and Down move focus around a ring of the four boxes, 1→2→3→4→1, so from TextBox1 the Up
    ''' arrow goes to TextBox4.
    ''' </summary>
    Private Sub TextBox1_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles TextBox1.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                TextBox4.Focus() : e.Handled = True
            Case Keys.Down
                TextBox2.Focus() : e.Handled = True
        End Select
    End Sub

    Private Sub TextBox2_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles TextBox2.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                TextBox1.Focus() : e.Handled = True
            Case Keys.Down
                TextBox3.Focus() : e.Handled = True
        End Select
    End Sub

    Private Sub TextBox3_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles TextBox3.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                TextBox2.Focus() : e.Handled = True
            Case Keys.Down
                TextBox4.Focus() : e.Handled = True
        End Select
    End Sub

    Private Sub TextBox4_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles TextBox4.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                TextBox3.Focus() : e.Handled = True
            Case Keys.Down
                TextBox1.Focus() : e.Handled = True
        End Select
    End Sub


#End Region


#Region " Validate "
    ''' <summary>
    ''' The user boxes pass a new Label that is not placed on the form, while the system boxes pass
    ''' Label7 and Label6. Whatever descripcion_rango returns is handed to Mensaje.
    ''' </summary>
    Private Sub TextBox1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.Validated
        Mensaje(funcion.descripcion_rango(TextBox1, New System.Windows.Forms.Label, _
                                  "DESUSUARIO", _
                                  "USUARIO", _
                                  "DESUSUARIO", _
                                  EmpCodigo))
    End Sub

    Private Sub TextBox2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox2.Validated
        Mensaje(funcion.descripcion_rango(TextBox2, New System.Windows.Forms.Label, _
                                                      "DESUSUARIO", _
                                                      "USUARIO", _
                                                      "DESUSUARIO", _
                                                      EmpCodigo))
    End Sub
    Private Sub TextBox3_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox3.Validated
        Mensaje(funcion.descripcion_rango(TextBox3, Label7, _
                                  "NUMSISTEMAS", _
                                  "SISTEMAS", _
                                  "DESSISTEMAS", _
                                  EmpCodigo))
    End Sub

    Private Sub TextBox4_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox4.Validated
        Mensaje(funcion.descripcion_rango(TextBox4, Label6, _
                                                     "NUMSISTEMAS", _
                                                     "SISTEMAS", _
                                                     "DESSISTEMAS", _
                                                     EmpCodigo))
    End Sub

#End Region

#End Region

#Region " Operaciones del formulario "

    ''' <summary>
    ''' Only a range with both ends filled is checked; a single bound always passes. The comparison
    ''' is between strings, not numbers. For example, with TextBox3 set to "9" and TextBox4 to "10",
    ''' the check fails because "10" sorts before "9" and the range is rejected. On failure, focus
    ''' moves to the offending "to" box.
    ''' </summary>
    Function Validaciones() As Boolean
        If TextBox1.Text.Length <> 0 And TextBox2.Text.Length <> 0 Then
            If (TextBox2.Text.Trim() < TextBox1.Text.Trim()) Then
                Mensaje("El Hasta no puede ser menor al desde. Favor Verifique....")
                TextBox2.Focus()
                Return (False)
            End If
        End If

        If TextBox3.Text.Length <> 0 And TextBox4.Text.Length <> 0 Then
            If TextBox4.Text.Trim() < TextBox3.Text.Trim() Then
                Mensaje("El Hasta no puede ser menor al desde. Favor Verifique....")
                TextBox4.Focus()
                Return (False)
            End If
        End If

        Return (True)
    End Function

    ''' <summary>
    ''' Every fragment starts with "AND", so the result only works when appended after an existing
    ''' condition, and it stays empty when all four boxes are blank. Single quotes in the input are
    ''' doubled so they remain inside the SQL literal. For example, TextBox1 "O'NEIL" with TextBox2
    ''' empty gives "AND U.DESUSUARIO &gt;= 'O''NEIL'". System numbers are also quoted, so they are
    ''' compared as text.
    ''' </summary>
    Private Sub ArmarCondicion()
        condicion = ""

        If TextBox1.Text.Length <> 0 And TextBox2.Text.Length <> 0 Then
            condicion = condicion & "AND U.DESUSUARIO >= '" & TextBox1.Text.Replace("'", "''") & "' AND U.DESUSUARIO <= '" & TextBox2.Text.Replace("'", "''") & "' "
        End If
        If TextBox1.Text.Length <> 0 And TextBox2.Text.Length = 0 Then
            condicion = condicion & "AND U.DESUSUARIO >= '" & TextBox1.Text.Replace("'", "''") & "'"
        End If
        If TextBox1.Text.Length = 0 And TextBox2.Text.Length <> 0 Then
            condicion = condicion & "AND U.DESUSUARIO <= '" & TextBox2.Text.Replace("'", "''") & "' "
        End If

        If TextBox3.Text.Length <> 0 And TextBox4.Text.Length <> 0 Then
            condicion = condicion & "AND S.NUMSISTEMAS >= '" & TextBox3.Text.Replace("'", "''") & "' AND S.NUMSISTEMAS <= '" & TextBox4.Text.Replace("'", "''") & "' "
        End If
        If TextBox3.Text.Length <> 0 And TextBox4.Text.Length = 0 Then
            condicion = condicion & "AND S.NUMSISTEMAS >= '" & TextBox3.Text.Replace("'", "''") & "'"
        End If
        If TextBox3.Text.Length = 0 And TextBox4.Text.Length <> 0 Then
            condicion = condicion & "AND S.NUMSISTEMAS <= '" & TextBox4.Text.Replace("'", "''") & "' "
        End If

    End Sub

    ''' <summary>
    ''' Titulo is 1 when the title should repeat on every page and 0 otherwise. The two
    ''' system-description labels, the raw user bounds, condicion and Titulo are passed to
    ''' informe.infRangoPermisos, and its result becomes the report's data source.
    ''' </summary>
    Private Sub infRangoPermisos()
        Dim Titulo As Byte
        If FlatCheckBox1.Checked = True Then Titulo = 1 Else Titulo = 0
        ' A new viewer and report are created on every click, so each Mostrar opens its own
        ' maximized window and leaves earlier ones open.
        Ver = New VerInformes
        reporte = New Reportes.infRangoPermisos
        reporte.SetDataSource(informe.infRangoPermisos(Label7.Text, Label6.Text, TextBox1.Text, TextBox2.Text, condicion, Titulo))
        ' The group tree panel is hidden so the report takes up the whole viewer.
        Ver.MyCrystalReportViewer1.DisplayGroupTree = False
        Ver.MyCrystalReportViewer1.ReportSource = reporte
        Ver.WindowState = FormWindowState.Maximized
        Ver.Show()
    End Sub

#End Region

End Class
