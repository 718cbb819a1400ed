''' <summary>
''' Informes > Rangos > Listado de Módulos: the modules of the systems from one number to another
''' (both optional), in the report viewer. '*' in a box looks the system up.
''' </summary>
Public Class ListaModulos
    ''' <summary>
    ''' Extra SQL filter text for the report, rebuilt by ArmarCondicion on each Mostrar click. It
    ''' stays empty when both boxes are blank, and each piece it holds starts with " AND ".
    ''' </summary>
    Dim condicion As String

    Private Sub _Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AsignarEventos(Me)
        Limpiar()
        Tool1.SetToolTip(cmdMostrar, "Muestra el listado de módulos")
        Tool1.SetToolTip(cmdLimpiar, "Limpia el rango")
    End Sub

    Private Sub Limpiar()
        TextBox1.Text = ""
        TextBox2.Text = ""
        Label3.Text = ""
        Label4.Text = ""
        TextBox1.Focus()
    End Sub

    ''' <summary>
    ''' Opens the lookup over SISTEMAS. When the chosen key is not 0, the box gets the system number
    ''' and the label its description; otherwise both are left as they were.
    ''' </summary>
    Private Sub BuscarSistema(ByVal caja As TextBox, ByVal etiqueta As Label)
        Buscar_Tabla("SISTEMAS", "DESSISTEMAS", "CODSISTEMAS", "NUMSISTEMAS", "Buscar Sistema", _
                     "", "", "", "", "", "", "", "", "", "", "", "")
        If Campo_clave_tablas <> 0 Then
            caja.Text = Campo_numero_tablas
            etiqueta.Text = Campo_descripcion_tablas
        End If
    End Sub

    ''' <summary>
    ''' Esc (27) closes the form. '*' (42) opens the lookup for the box that raised the key and is
    ''' swallowed, so it never appears in the text. Enter (13) moves from the first box to the
    ''' second, and from the second to Mostrar. Any other character is dropped unless it occurs in
    ''' StringCadena.
    ''' </summary>
    Private Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress, TextBox2.KeyPress
        Dim tecla As Short = Asc(e.KeyChar)
        Select Case tecla
            Case 27
                Me.Close()
            Case 42
                If sender Is TextBox1 Then BuscarSistema(TextBox1, Label3) Else BuscarSistema(TextBox2, Label4)
                e.Handled = True
            Case 13
                If sender Is TextBox1 Then TextBox2.Focus() Else cmdMostrar.Focus()
            Case Else
                If InStr(StringCadena, Chr(tecla)) = 0 Then e.Handled = True
        End Select
    End Sub

    Private Sub TextBox1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.Validated
        Mensaje(funcion.descripcion_rango(TextBox1, Label3, "NUMSISTEMAS", "SISTEMAS", "DESSISTEMAS", EmpCodigo))
    End Sub

    Private Sub TextBox2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox2.Validated
        Mensaje(funcion.descripcion_rango(TextBox2, Label4, "NUMSISTEMAS", "SISTEMAS", "DESSISTEMAS", EmpCodigo))
    End Sub

    Private Function Validaciones() As Boolean
        If TextBox1.Text.Trim.Length <> 0 And TextBox2.Text.Trim.Length <> 0 Then
            ' The bounds are compared as text, not as numbers: desde "003" and hasta "010" pass
            ' because "010" sorts after "003". If either box is blank, no check is made.
            If TextBox2.Text.Trim < TextBox1.Text.Trim Then
                Mensaje("El Hasta no puede ser menor al desde. Favor Verifique....")
                TextBox2.Focus()
                Return False
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Each bound is trimmed and its single quotes are doubled so it stays inside the SQL quotes.
    ''' With desde "5" and hasta blank, the result is " AND S.NUMSISTEMAS &gt;= '5' ".
    ''' </summary>
    Private Sub ArmarCondicion()
        condicion = ""
        If TextBox1.Text.Trim.Length <> 0 Then
            condicion = condicion & " AND S.NUMSISTEMAS >= '" & TextBox1.Text.Trim.Replace("'", "''") & "' "
        End If
        If TextBox2.Text.Trim.Length <> 0 Then
            condicion = condicion & " AND S.NUMSISTEMAS <= '" & TextBox2.Text.Trim.Replace("'", "''") & "' "
        End If
    End Sub

    ''' <summary>
    ''' Validation runs before the condition is built, so a reversed range never reaches the report.
    ''' Each click opens a new maximized viewer window.
    ''' </summary>
    Private Sub cmdMostrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMostrar.Click
        If Not Validaciones() Then Exit Sub
        ArmarCondicion()
        Ver = New VerInformes
        reporte = New Reportes.infRangoModulos
        reporte.SetDataSource(informe.infRangoModulos(Label3.Text, Label4.Text, condicion))
        Ver.MyCrystalReportViewer1.DisplayGroupTree = False
        Ver.MyCrystalReportViewer1.ReportSource = reporte
        Ver.WindowState = FormWindowState.Maximized
        Ver.Show()
    End Sub

    Private Sub cmdLimpiar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLimpiar.Click
        Limpiar()
    End Sub

End Class
