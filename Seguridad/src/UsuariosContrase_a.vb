Imports sentUsuarios.sentUsuarios
Imports LaMarvin.Windows.Forms
Imports System.Data.SqlClient
Imports System.ComponentModel
Imports System.IO
Imports System.Xml
Imports System.Reflection
Imports Reportes
Imports System.Windows.Forms.MessageBox

''' <summary>
''' Lets the signed-in user (UsuCodigo) change their own password. The record's description is
''' loaded on Load. The current password typed in TextBox4 is checked against the database, the new
''' password must differ from it and be confirmed, and ModificarContraseña saves it. The outcome is
''' stored in the form's Tag.
''' </summary>
Public Class UsuariosContraseña
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Win32 key-state query used by the lock-key helper functions.
    ''' </summary>
    Declare Function GetKeyState Lib "user32.dll" (ByVal nVirtKey As Int32) As Int32
    ''' <summary>
    ''' Data-access object for user records, shared by loading, password update and delete.
    ''' </summary>
    Dim sentUsuarios As New sentUsuarios.sentUsuarios
    ''' <summary>
    ''' When True, the next VerificarDatos call reloads the code list. Cancel and delete set it
    ''' again.
    ''' </summary>
    Dim CargarDatos As Boolean = True
    Dim dtCodigo As DataTable
    Dim dtDescripcion As DataTable
    Dim tipo As Integer
    ''' <summary>
    ''' Counts Timer1 ticks while the password is unmasked.
    ''' </summary>
    Dim contador As Integer
    ''' <summary>
    ''' Color names saved to the XML file in _Closing. They are assigned only in ColorChanged.
    ''' </summary>
    Dim Color1, Color2 As String

    Private Sub ColorChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TopLeftColor.ColorChanged, BottomRightColor.ColorChanged
        ' Redibuja el formulario
        Refresh()
        'Guarda Color de Fondo
        Color1 = TopLeftColor.Color.Name.ToString
        Color2 = BottomRightColor.Color.Name.ToString
    End Sub

    ''' <summary>
    ''' If the brush constructor throws, b is still Nothing, and the check in Finally avoids calling
    ''' Dispose on it. Any paint exception is swallowed.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim b As Brush
        Try
            b = New Drawing2D.LinearGradientBrush(ClientRectangle, TopLeftColor.Color, BottomRightColor.Color, Drawing2D.LinearGradientMode.ForwardDiagonal)
            e.Graphics.FillRectangle(b, ClientRectangle)
        Catch
        Finally
            If Not b Is Nothing Then
                b.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The gradient depends on the client size, so a resize repaints the whole form.
    ''' </summary>
    Private Sub _Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Refresh()
    End Sub

    ''' <summary>
    ''' Same loader as in the Usuarios form, keyed by this form's Name. Both forms share the
    ''' configuration/Usuario section of ElriVo.xml and differ only in their keys.
    ''' </summary>
    Private Sub Configuraciones()
        Dim Dire As String = Assembly.GetExecutingAssembly.Location
        'Extraer la ruta del Ejecutable
        Dim DirExe As String = System.IO.Path.GetDirectoryName(Dire)
        'Obtener datos del Archivo
        Dim Archivo As FileInfo = New FileInfo(DirExe + "\ElriVo.xml")
        Dim docXML As XmlDocument
        docXML = New XmlDocument
        docXML.Load(Archivo.FullName)
        Dim Nodes As XmlNode
        For Each Nodes In docXML.Item("configuration").Item("Usuario")
            If Nodes.Name = "add" Then
                'Maximizada
                If Nodes.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
                    If Nodes.Attributes.GetNamedItem("value").Value = "1" Then
                        Me.WindowState = FormWindowState.Maximized
                    Else
                        Me.WindowState = FormWindowState.Normal
                    End If

                End If
                ''Color 1
                If Nodes.Attributes.GetNamedItem("key").Value = Me.Name.ToString + "Color1" Then
                    TopLeftColor.Color = Color.FromName(Nodes.Attributes.GetNamedItem("value").Value.ToString)
                End If
                ''Color 2
                If Nodes.Attributes.GetNamedItem("key").Value = Me.Name.ToString + "Color2" Then
                    BottomRightColor.Color = Color.FromName(Nodes.Attributes.GetNamedItem("value").Value.ToString)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Writes the current window state and colors back into the existing entries for this form's
    ''' keys, then saves the file.
    ''' </summary>
    Private Sub _Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        'Guardar en un Archivo XML, Las propiedades de Maximizado
        Dim Dire As String = Assembly.GetExecutingAssembly.Location
        'Extraer la ruta del Ejecutable
        Dim DirExe As String = System.IO.Path.GetDirectoryName(Dire)
        'Obtener datos del Archivo
        Dim Archivo As FileInfo = New FileInfo(DirExe + "\ElriVo.xml")
        Dim docXML As XmlDocument
        docXML = New XmlDocument
        docXML.Load(Archivo.FullName)
        Dim Nodes As XmlNode
        For Each Nodes In docXML.Item("configuration").Item("Usuario")
            If Nodes.Name = "add" Then
                'Maximizada
                If Nodes.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
                    If Me.WindowState = FormWindowState.Maximized Then
                        Nodes.Attributes.GetNamedItem("value").Value = "1"
                    Else
                        Nodes.Attributes.GetNamedItem("value").Value = "0"
                    End If

                End If
                ''Color 1
                If Nodes.Attributes.GetNamedItem("key").Value = Me.Name.ToString + "Color1" Then
                    Nodes.Attributes.GetNamedItem("value").Value = Color1
                End If
                ''Color 2
                If Nodes.Attributes.GetNamedItem("key").Value = Me.Name.ToString + "Color2" Then
                    Nodes.Attributes.GetNamedItem("value").Value = Color2
                End If
            End If
        Next
        docXML.Save(Archivo.FullName)
    End Sub

    Private Sub Salir(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim tecla As Short = Asc(e.KeyChar)
        ' 27 is the same code as Keys.Escape, so Escape closes the form.
        If tecla = 27 Then
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' This form has only modify, save and cancel. Browse state allows modify only.
    ''' </summary>
    Private Sub HabilitarBotones()
        cmdModificar.Enabled = True
        cmdGrabar.Enabled = False
        cmdCancelar.Enabled = False
    End Sub

    Private Sub DeshabilitarBotones()
        cmdModificar.Enabled = False
        cmdGrabar.Enabled = True
        cmdCancelar.Enabled = True
    End Sub

    ''' <summary>
    ''' Reloads the code list when flagged and shows the current row, then re-masks the new
    ''' password.
    ''' </summary>
    Private Sub VerificarDatos()
        If CargarDatos Then
            dtCodigo.Rows.Clear()
            dtCodigo = sentUsuarios.DsRecorrerCodigo(EmpCodigo)
            AsignarDataBinds()
            CargarDatos = False
        End If
        TextBox2.PasswordChar = "*"
    End Sub

    ''' <summary>
    ''' The current-password field (TextBox4) is not cleared here.
    ''' </summary>
    Private Sub Limpiar()
        TextBox1.Tag = 0
        TextBox1.Text = ""
        TextBox2.Text = ""
        TextBox3.Text = ""
        TextBox3.Tag = 0
    End Sub

    Private Sub Texto()
        dtCodigo = New DataTable("CODIGO")
        dtDescripcion = New DataTable("DESCRIPCION")
        Label1.Text = "Descripción"
        Label2.Text = "Nueva Contraseña"
        Label3.Text = "Confirmar Contraseña"
        cmdModificar.Text = "&Modificar"
        cmdGrabar.Text = "&Grabar"
        cmdCancelar.Text = "&Cancelar"
        Tool1.SetToolTip(cmdModificar, "Modifica un registro")
        Tool1.SetToolTip(cmdGrabar, "Graba los datos introducidos")
        Tool1.SetToolTip(cmdCancelar, "Cancela la acción actual")
        AddHandler Me.KeyPress, AddressOf Salir
    End Sub

    ''' <summary>
    ''' The usual setup shows the first listed record. The last two lines then switch the form to
    ''' the signed-in user by setting TextBox1.Tag to UsuCodigo and reloading that user's
    ''' description.
    ''' </summary>
    Private Sub _Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Call Limpiar()
        Call AsignarEventos(Me)
        Call Texto()
        Call Configuraciones()
        Call HabilitarBotones()
        Call VerificarDatos()
        TextBox1.Tag = UsuCodigo
        AsignarDataBindsBuscar(UsuCodigo)
    End Sub

    Private Sub cmdNuevo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Call Nuevo()
    End Sub

    Private Sub cmdModificar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdModificar.Click
        Call Modificar()
    End Sub

    Private Sub cmdGrabar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGrabar.Click
        Call Grabar()
    End Sub

    Private Sub cmdCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancelar.Click
        Call Cancelar()
    End Sub

    Private Sub cmdEliminar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Call Eliminar()
    End Sub

    Private Sub cmdPrimero_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Call Primero()
    End Sub

    Private Sub cmdAnterior_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Call Anterior()
    End Sub

    Private Sub cmdSiguiente_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Call Siguiente()
    End Sub

    Private Sub cmdUltimo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Call Ultimo()
    End Sub

    Private Sub cmdBuscar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Call Buscar()
    End Sub
    Private Sub cmdReporte_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Call infUsuario()
    End Sub

    Private Sub Nuevo()
        Call DeshabilitarBotones()
        Call Limpiar()
        TextBox1.Focus()
    End Sub

    Private Sub Modificar()
        Call DeshabilitarBotones()
        cmdGrabar.Text = "&Grabar Mod."
        TextBox1.Focus()
    End Sub

    ''' <summary>
    ''' Checks in order: description, current password, new password, confirmation, match. The
    ''' current password is then verified against the database, and only after that is the update
    ''' attempted. Me.Tag becomes True on success and False on a failed update.
    ''' </summary>
    Private Sub Grabar()
        If TextBox1.Text.Trim = "" Then
            Mensaje("Ingrese una Descripción", Nothing)
            TextBox1.Focus()
            Exit Sub
        End If


        If TextBox4.Text.Trim = "" Then
            Mensaje("Ingrese la Cotraseña Actual", Nothing)
            TextBox4.Focus()
            Exit Sub
        End If

        If TextBox2.Text.Trim = "" Then
            Mensaje("Ingrese una Nueva Cotraseña", Nothing)
            TextBox2.Focus()
            Exit Sub
        End If
        If TextBox3.Text.Trim = "" Then
            Mensaje("Confirme la Nueva Cotraseña", Nothing)
            TextBox3.Focus()
            Exit Sub
        End If

        ' Trailing spaces are ignored when comparing, but the untrimmed new password is what gets
        ' saved.
        If RTrim(TextBox2.Text) <> RTrim(TextBox3.Text) Then
            Mensaje("Vuelva a confirmar la contraseña", Nothing)
            TextBox3.Text = ""
            TextBox3.Focus()
            Exit Sub
        End If

        ' The current password is checked again here, independently of TextBox4_Validated, right
        ' before saving.
        If Not ContraseñaActualValida() Then
            Mensaje("Verifique su clave, vuelva a intentarlo", Nothing)
            TextBox4.Focus()
            Exit Sub
        End If

        ' TextBox1.Tag is the user's code, set on Load or by Buscar. TextBox3.Tag is the level
        ' copied by AsignarDataBinds.
        If sentUsuarios.ModificarContraseña(Val(TextBox1.Tag), TextBox1.Text, TextBox2.Text, Val(TextBox3.Tag), UsuCodigo, EmpCodigo) Then
            Mensaje("Registro Modificado", WinPopup1)
            Me.Tag = True
            TextBox3.Text = ""
        Else
            Mensaje("Registro No se Modifico", WinPopup1)
            Me.Tag = False
            Exit Sub
        End If
        Call HabilitarBotones()
    End Sub

    ''' <summary>
    ''' Looks up the user by description, password and company. The result is valid only when a row
    ''' comes back and its password column equals the typed text. Any exception yields False, and
    ''' the reader is closed in Finally on every path, including after Return.
    ''' </summary>
    Private Function ContraseñaActualValida() As Boolean
        Dim Funciones As New Funcion.Funcion
        Dim tDatos As SqlDataReader = Nothing
        Try
            tDatos = Funciones.usuario(TextBox1.Text, TextBox4.Text, EmpCodigo)
            Return tDatos.Read() AndAlso TextBox4.Text = tDatos("password").ToString
        Catch
            Return False
        Finally
            If Not tDatos Is Nothing Then tDatos.Close()
        End Try
    End Function

    ''' <summary>
    ''' In modify mode only the caption is restored, and the typed text stays in the boxes.
    ''' Otherwise the form is cleared and the list reloaded.
    ''' </summary>
    Private Sub Cancelar()
        Call HabilitarBotones()
        CargarDatos = True
        If cmdGrabar.Text = "&Grabar Mod." Then
            cmdGrabar.Text = "&Grabar"
        Else
            Call Limpiar()
            VerificarDatos()
        End If
    End Sub

    ''' <summary>
    ''' Runs only when a record is selected. The confirmation dialog is disposed whatever the
    ''' answer.
    ''' </summary>
    Private Sub Eliminar()

        If Val(TextBox1.Tag) = 0 Then Exit Sub

        Dim FRMS As New frmMensaje
        FRMS.lblMensaje.Text = "¿Está seguro de eliminar este registro?"
        FRMS.ShowDialog()

        If FRMS.DialogResult = DialogResult.Yes Then

            If sentUsuarios.Eliminar(Val(TextBox1.Tag), EmpCodigo) Then
                Call Limpiar()
                CargarDatos = True
                VerificarDatos()
                Mensaje("Registro Eliminado", Nothing)
            Else
                Mensaje("Registro no fue Eliminado", Nothing)
            End If

        End If
        FRMS.Dispose()
    End Sub

    Private Sub Primero()
        VerificarDatos()
        ' Navigation works as in the Usuarios form: the list is loaded, the position moved, and
        ' the row copied.
        BindingContext(dtCodigo).Position = 0
        AsignarDataBinds()
    End Sub

    Private Sub Anterior()
        VerificarDatos()
        BindingContext(dtCodigo).Position -= 1
        AsignarDataBinds()
    End Sub

    Private Sub Siguiente()
        VerificarDatos()
        BindingContext(dtCodigo).Position += 1
        AsignarDataBinds()
    End Sub

    Private Sub Ultimo()
        VerificarDatos()
        BindingContext(dtCodigo).Position = BindingContext(dtCodigo).Count - 1
        AsignarDataBinds()
    End Sub

    ''' <summary>
    ''' The search result arrives in the shared Campo_clave_tablas. A value of 0 means the search
    ''' was cancelled.
    ''' </summary>
    Private Sub Buscar()
        Buscar_Tabla("USUARIO", "DESUSUARIO", "CODUSUARIO", "CODUSUARIO", "Buscar Usuario", "", "", "", "", "", "", "", "", "", "", "", "")
        If Campo_clave_tablas = 0 Then
            Exit Sub
        End If
        TextBox1.Tag = Campo_clave_tablas
        AsignarDataBindsBuscar(Campo_clave_tablas)
    End Sub

    ''' <summary>
    ''' TextBox4 is never bound, so it is not cleared here.
    ''' </summary>
    Private Sub LimpiarDatabinds()
        DataBindings.Clear()
        TextBox1.DataBindings.Clear()
        TextBox2.DataBindings.Clear()
        TextBox3.DataBindings.Clear()

    End Sub

    ''' <summary>
    ''' Reads the code from the current dtCodigo row, loads its detail, and copies description,
    ''' stored password and level. The bindings are then removed so that typing stays local.
    ''' </summary>
    Private Sub AsignarDataBinds()
        Call LimpiarDatabinds()
        TextBox1.DataBindings.Add(New Binding("Tag", dtCodigo, "CODUSUARIO"))
        dtDescripcion.Rows.Clear()
        dtDescripcion = sentUsuarios.DsRecorrerDescripcion(Val(TextBox1.Tag))
        TextBox1.DataBindings.Add(New Binding("Text", dtDescripcion, "DESUSUARIO"))
        TextBox2.DataBindings.Add(New Binding("Text", dtDescripcion, "PASSUSUARIO"))
        TextBox3.DataBindings.Add(New Binding("Tag", dtDescripcion, "NIVELCUENTA"))
        Call LimpiarDatabinds()
    End Sub

    ''' <summary>
    ''' Copies only the description for the given code, leaving the other fields as they were.
    ''' </summary>
    Private Sub AsignarDataBindsBuscar(ByVal parametro As Long)
        Call LimpiarDatabinds()
        dtDescripcion.Clear()
        dtDescripcion = sentUsuarios.DsRecorrerDescripcion(parametro)
        TextBox1.DataBindings.Add(New Binding("Text", dtDescripcion, "DESUSUARIO"))
        Call LimpiarDatabinds()
        TextBox2.PasswordChar = "*"
    End Sub

    ''' <summary>
    ''' Enter moves through the fields in the order description → current password → new → confirm →
    ''' save button. Characters missing from StringCadena are dropped.
    ''' </summary>
    Private Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress
        Dim tecla As Short = Asc(e.KeyChar)
        If InStr(StringCadena, Chr(tecla)) = 0 Then
            tecla = 0
        Else
            If tecla = 13 Then
                TextBox4.Focus()
            End If
        End If
        If tecla = 0 Then
            e.Handled = True
        End If
    End Sub

    Private Sub TextBox2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox2.KeyPress
        Dim tecla As Short = Asc(e.KeyChar)
        If InStr(StringCadena, Chr(tecla)) = 0 Then
            tecla = 0
        Else
            If tecla = 13 Then
                TextBox3.Focus()
            End If
        End If
        If tecla = 0 Then
            e.Handled = True
        End If
    End Sub

    Private Sub TextBox3_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox3.KeyPress
        Dim tecla As Short = Asc(e.KeyChar)
        If InStr(StringCadena, Chr(tecla)) = 0 Then
            tecla = 0
        Else
            If tecla = 13 Then
                cmdGrabar.Focus()
            End If
        End If
        If tecla = 0 Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' The arrow keys follow the same ring as Enter: TextBox1, TextBox4, TextBox2, TextBox3, then
    ''' back to TextBox1.
    ''' </summary>
    Private Sub TextBox1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                TextBox3.Focus()
                e.Handled = True
            Case Keys.Down
                TextBox4.Focus()
                e.Handled = True
        End Select
    End Sub

    Private Sub TextBox2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox2.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                TextBox4.Focus()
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
                TextBox1.Focus()
                e.Handled = True
        End Select
    End Sub

    ''' <summary>
    ''' Opens the user report maximized in a modeless viewer and replaces the shared Ver and
    ''' Reporte.
    ''' </summary>
    Private Sub infUsuario()
        Ver = New VerInformes
        Reporte = New Reportes.infUsuario
        reporte.SetDataSource(informe.infUsuarios)
        Ver.MyCrystalReportViewer1.DisplayGroupTree = False
        Ver.MyCrystalReportViewer1.ReportSource = Reporte
        Ver.WindowState = FormWindowState.Maximized
        Ver.Show()
    End Sub


    Private Sub cmdContrasena_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If TextBox2.PasswordChar = "*" Then
            TextBox2.PasswordChar = vbNullChar
            Timer1.Enabled = True
            Timer1.Interval = 500
            contador = 0
       Else
            TextBox2.PasswordChar = "*"
            Timer1.Enabled = False
        End If

    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' On the fifth 500 ms tick the timer stops, the password is re-masked, and the counter is
        ' reset.
        contador = contador + 1
        If contador = 5 Then
            Timer1.Enabled = False
            TextBox2.PasswordChar = "*"
            contador = 0
        End If
    End Sub
    ''' <summary>
    ''' Each helper passes a virtual-key code to GetKeyState and treats any nonzero result, toggled
    ''' or held down, as on.
    ''' </summary>
    Function EstaEncendidaBloqMayus() As Boolean
        Return If(GetKeyState(20) = 0, False, True)
    End Function
    Function EstaEncendidoBloqueNumerico() As Boolean
        Return If(GetKeyState(144) = 0, False, True)
    End Function
    Function EstaEncendidoBloqueDesplazamiento() As Boolean
        Return If(GetKeyState(145) = 0, False, True)
    End Function

    Private Sub TextBox2_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox2.GotFocus
        If cmdGrabar.Enabled Then 'Si se esta grabando
            If EstaEncendidaBloqMayus() Then
            End If
        End If
    End Sub
    Private Sub TextBox2_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox2.TextChanged

    End Sub

    ''' <summary>
    ''' The search button's Click handler.
    ''' </summary>
    Private Sub cmdBuscar_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBuscar.Click
        Buscar()
    End Sub

    Private Sub TextBox4_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox4.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                TextBox1.Focus()
                e.Handled = True
            Case Keys.Down
                TextBox2.Focus()
                e.Handled = True
        End Select
    End Sub

    ''' <summary>
    ''' Enter in the current-password field moves on to the new password, provided the character is
    ''' allowed by StringCadena.
    ''' </summary>
    Private Sub TextBox4_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox4.KeyPress
        Dim tecla As Short = Asc(e.KeyChar)
        If InStr(StringCadena, Chr(tecla)) = 0 Then
            tecla = 0
        Else
            If tecla = 13 Then
                TextBox2.Focus()
            End If
        End If
        If tecla = 0 Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Allows three attempts at the current password. The Static counter persists across calls for
    ''' this form instance and shadows the shared Ver inside this method. Each failure adds 1: the
    ''' first wrong entry gives 2 and the second gives 3, and both show a message and refocus. The
    ''' third gives 4 and closes the form. A match sets the shared UsuCodigo to the row's code, and
    ''' a failure sets it to 0.
    ''' </summary>
    Private Sub TextBox4_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox4.Validated
        Static Ver As Integer = 1
        Dim Funciones As New Funcion.Funcion
        If Ver <= 3 Then
            Dim tDatos As SqlDataReader
            tDatos = Funciones.usuario(TextBox1.Text, TextBox4.Text, EmpCodigo)
            Try
                tDatos.Read()
                ' If Read found no row, reading the column throws, and the Catch path treats that
                ' as a failed attempt.
                If TextBox4.Text = tDatos("password") Then
                    UsuCodigo = tDatos("codigo")
                Else
                    UsuCodigo = 0
                End If
            Catch ex As Exception
                MsgBox(ex.Message)
                MsgBox("Verifique su clave, vuelva a intentarlo", MsgBoxStyle.OkOnly + MsgBoxStyle.Information, "Error")
                UsuCodigo = 0
            Finally
                tDatos.Close()
                If UsuCodigo = 0 Then
                    Ver += 1
                    Funciones.usuario(TextBox1.Text, TextBox4.Text, EmpCodigo).Close()
                    TextBox4.Focus()
                End If
            End Try
        Else
            ' Once the limit is passed, further validations only increase the counter. The close
            ' happens only when it equals 4.
            Ver += 1
        End If

        If Ver <= 3 And UsuCodigo = 0 Then
            MsgBox("Verifique su clave, vuelva a intentarlo", MsgBoxStyle.OkOnly + MsgBoxStyle.Information, "Error")
            TextBox4.Focus()
        ElseIf Ver = 4 Then
            Me.Close()
        End If

    End Sub

    ''' <summary>
    ''' The new password must differ from the current one after trimming both, so "abc " versus
    ''' "abc" is rejected and the field is cleared for another try.
    ''' </summary>
    Private Sub TextBox2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox2.Validated
        If TextBox2.Text.Trim = TextBox4.Text.Trim Then
            MsgBox("Debe cambiar la clave, vuelva a intentarlo", MsgBoxStyle.OkOnly + MsgBoxStyle.Information, "Error")
            TextBox2.Text = ""
            TextBox2.Focus()
        End If
    End Sub

    Private Sub TextBox1_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TextBox1.TextChanged

    End Sub

    Private Sub TextBox4_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TextBox4.TextChanged

    End Sub
End Class
