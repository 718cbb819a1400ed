Imports System.Data.SqlClient
Imports System.Reflection
Imports Seguridad
Imports Xunit

' The console's jobs from its start: the login of the first rows' administrator, then the menus of
' MDISeguridad and the forms they open, on the database.
Public Class SeguridadTests
    Implements IDisposable

    ''' <summary>
    ''' The console window for this test. xUnit builds a new instance for every test, so each test
    ''' gets its own login and window from the constructor.
    ''' </summary>
    Private mdi As MDISeguridad

    ''' <summary>
    ''' Same scalar helper as in the data tests: one query per connection, closed in Finally.
    ''' </summary>
    Private Shared Function Valor(ByVal sql As String) As Object
        Dim ser As New BD.ABD
        Dim cnn As SqlConnection = ser.Abrir()
        Try
            Return New SqlCommand(sql, cnn).ExecuteScalar()
        Finally
            ser.Cerrar(cnn)
        End Try
    End Function

    ''' <summary>
    ''' Find with True searches every nested container. The first match is taken, and a missing name
    ''' throws, which fails the test.
    ''' </summary>
    Private Shared Function Ctl(Of T As Control)(ByVal contenedor As Control, ByVal nombre As String) As T
        Return CType(contenedor.Controls.Find(nombre, True)(0), T)
    End Function

    Private Shared Sub Escribir(ByVal contenedor As Control, ByVal nombre As String, ByVal texto As String)
        Ctl(Of Control)(contenedor, nombre).Text = texto
    End Sub

    Private Shared Sub Clic(ByVal contenedor As Control, ByVal nombre As String)
        Ctl(Of Button)(contenedor, nombre).PerformClick()
    End Sub

    ''' <summary>The menu item of the window by its captions, e.g. "Archivos", "Sucursal".</summary>
    Private Shared Function Opcion(ByVal ventana As Form, ByVal ParamArray ruta() As String) As MenuItem
        ' Walks the main menu one caption at a time, ignoring "&" accelerator marks, so
        ' "&Archivos" matches "Archivos". First throws when a caption is absent. The item at the
        ' end of the path is returned.
        Dim items As Menu.MenuItemCollection = ventana.Menu.MenuItems
        Dim item As MenuItem = Nothing
        For Each texto As String In ruta
            item = items.Cast(Of MenuItem).First(Function(m) m.Text.Replace("&", "") = texto)
            items = item.MenuItems
        Next
        Return item
    End Function

    ''' <summary>Opens a form from the menu and returns it (the MDI child that came up).</summary>
    Private Function Abrir(ByVal ParamArray ruta() As String) As Form
        ' DoEvents lets the click's queued messages run, so the new child is shown and active
        ' before ActiveMdiChild is read.
        Opcion(mdi, ruta).PerformClick()
        Application.DoEvents()
        Return mdi.ActiveMdiChild
    End Function

    ''' <summary>The last notice of the console (its pop-up).</summary>
    Private Function Aviso() As String
        ' Every test compares this text right after an action, so it must hold the most recent
        ' notice of the console's pop-up.
        Return Ctl(Of WinPopup.WinPopup)(mdi, "WinPopup1").WinPopupMensaje
    End Function

    ''' <summary>
    ''' Answers the modal dialogs that open while accion runs: frmMensaje with its button
    ''' (cmdSi/cmdNo), a message box by closing it, any other window through otro; returns the
    ''' texts of the message boxes.
    ''' </summary>
    Private Shared Function ConDialogos(ByVal accion As Action, Optional ByVal boton As String = "cmdSi", Optional ByVal otro As Action(Of Form) = Nothing) As List(Of String)
        ' A modal dialog blocks accion inside its own message loop. A WinForms Timer still ticks
        ' inside that loop, which is how the handler below reaches dialogs that accion is waiting
        ' on.
        Dim textos As New List(Of String)
        Dim atendidos As New HashSet(Of Form)
        Dim reloj As New Timer With {.Interval = 200}
        ' Each answer runs after the tick, so a dialog it opens in turn is answered too.
        AddHandler reloj.Tick,
            Sub()
                ' Works on a copy, because answering a dialog closes forms and changes OpenForms
                ' while it is being walked.
                For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                    ' A dialog stays in atendidos once handled, so later ticks before it closes
                    ' don't answer it twice. Hidden forms are skipped.
                    If atendidos.Contains(f) OrElse Not f.Visible Then Continue For
                    Dim ventana As Form = f
                    If TypeOf f Is frmMensaje Then
                        atendidos.Add(f)
                        ' BeginInvoke posts the click, so the tick handler returns before the
                        ' dialog's button code runs. ventana is copied because the loop variable
                        ' changes.
                        f.BeginInvoke(Sub() Ctl(Of Button)(ventana, boton).PerformClick())
                    ElseIf f.GetType.Name = "MessageBoxForm" Then
                        atendidos.Add(f)
                        Dim campo As FieldInfo = f.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                        textos.Add(CStr(campo.GetValue(f)))
                        f.BeginInvoke(Sub() ventana.Close())
                    ElseIf otro IsNot Nothing Then
                        atendidos.Add(f)
                        f.BeginInvoke(Sub() otro(ventana))
                    End If
                Next
            End Sub
        reloj.Start()
        Try
            accion()
        Finally
            ' Stopping in Finally keeps a failed action from leaving the timer answering dialogs
            ' of later code.
            reloj.Stop()
        End Try
        Return textos
    End Function

    ''' <summary>Logs in through Acceso as the administrator of the first rows and opens the MDI window.</summary>
    Private Shared Function Entrar(Optional ByVal usuario As String = "ADMIN", Optional ByVal clave As String = "admin") As Acceso
        ' Resets the shared login state so that Entrar = 1 can only come from this login.
        Principal.Inicializar()
        Principal.Entrar = 0
        Dim acceso As New Acceso
        ' The form is shown before it is filled, so its load code has run when the button is
        ' clicked.
        acceso.Show()
        Escribir(acceso, "txtUsuario", usuario)
        Escribir(acceso, "txtPassword", clave)
        Clic(acceso, "btnAceptar")
        ' The Acceso form is returned so callers can close it after a failed or redirected login.
        Return acceso
    End Function

    ''' <summary>
    ''' Logs in as ADMIN and passes the company to the report settings. Then it creates the console
    ''' and registers it in Principal.MDI before showing it.
    ''' </summary>
    Public Sub New()
        Entrar()
        Assert.Equal(1, Principal.Entrar)
        Principal.informe.empCodigo = Principal.EmpCodigo
        Principal.informe.empDescripcion = Principal.EmpDescripcion
        mdi = New MDISeguridad
        Principal.MDI = mdi
        mdi.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Closing forms can raise confirmations; ConDialogos answers them with the default cmdSi
        ' so teardown never blocks.
        ConDialogos(Sub()
                        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                            f.Close()
                            f.Dispose()
                        Next
                    End Sub)
    End Sub

    Private Shared Sub Invocar(ByVal objeto As Object, ByVal metodo As String, ByVal ParamArray argumentos() As Object)
        ' Runs an event handler directly by name, public or not. This is for handlers such as
        ' Validated that need a real change of focus. A wrong name leaves GetMethod with Nothing
        ' and the call fails.
        objeto.GetType.GetMethod(metodo, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).Invoke(objeto, argumentos)
    End Sub

    Private Shared Function Popup(ByVal contenedor As Control) As String
        Return Ctl(Of WinPopup.WinPopup)(contenedor, "WinPopup1").WinPopupMensaje
    End Function

    ''' <summary>The report window last opened shows a report of the type.</summary>
    Private Shared Sub InformeAbierto(ByVal tipo As Type)
        ' Reads the shared Principal.Ver and Principal.reporte, then closes the viewer so the next
        ' report check starts without it.
        Assert.NotNull(Principal.Ver)
        Assert.True(Principal.Ver.Visible)
        Assert.IsType(tipo, Principal.reporte)
        Principal.Ver.Close()
    End Sub

    <Fact>
    Public Sub AccesoConClaveVencidaAbreElCambioDeContrasena()
        Dim nombre As String = "VENCIDO" & Now.ToString("HHmmss")
        Dim usuarios As New sentUsuarios.sentUsuarios
        ' The user is stored with expiry turned on and an expiry date already past, so the next
        ' login finds the password expired.
        Assert.True(usuarios.Insertar(nombre, "vieja", 3, "1", 1, "", "True", "30", "01/01/2020", "1"))
        Dim abiertos As New List(Of String)
        ' The expiry message box is captured, and the password-change window that follows is
        ' recorded and closed through otro.
        Dim textos As List(Of String) = ConDialogos(Sub() Entrar(nombre, "vieja").Close(),
            otro:=Sub(f)
                      If TypeOf f Is UsuariosContraseña Then abiertos.Add(f.Name) : f.Close()
                  End Sub)
        Assert.Contains("SU CONTRASEÑA HA CADUCADO!!...", textos)
        Assert.Contains("UsuariosContraseña", abiertos)
        ' An expired password must not complete the login.
        Assert.NotEqual(1, Principal.Entrar)
        Assert.True(usuarios.Eliminar(CLng(Valor("SELECT CODUSUARIO FROM USUARIO WHERE DESUSUARIO = '" & nombre & "'")), 1))
    End Sub

    <Fact>
    Public Sub UsuariosAltaModificacionBajaYSuInforme()
        Dim f As Form = Abrir("Archivos", "Usuarios")
        Assert.IsType(Of Usuarios)(f)
        Dim nombre As String = "PRUEBA" & Now.ToString("HHmmss")
        ' The caps-lock hint asks user32's GetKeyState (the stand-in); Caps Lock is off here.
        Assert.False(CType(f, Usuarios).EstaEncendidaBloqMayus())
        Clic(f, "cmdNuevo")
        Escribir(f, "txtDesUsuario", nombre)
        Escribir(f, "txtPassUsuario", "clave1")
        ' This box takes the password confirmation. "clave2" differs from "clave1", so the first
        ' save must be refused.
        Escribir(f, "txtNivelCuenta", "clave2")
        Ctl(Of RadioButton)(f, "rbSupervisor").Checked = True
        Ctl(Of CheckBox)(f, "chbAccTotSuc").Checked = True
        Clic(f, "cmdGrabar")
        Assert.Equal("Vuelva a confirmar la contraseña", Aviso())
        Escribir(f, "txtNivelCuenta", "clave1")
        Ctl(Of CheckBox)(f, "ContraseñaCaducidad").Checked = True
        Escribir(f, "diasCaducidad", "30")
        ' An expiry 30 days ahead, in the day/month/year form the date box reads.
        Escribir(f, "Fecha1", Today.AddDays(30).ToString("dd/MM/yyyy"))
        Clic(f, "cmdGrabar")
        Assert.Equal("Registro guardado correctamente", Aviso())
        Dim codigo As Long = CLng(Valor("SELECT CODUSUARIO FROM USUARIO WHERE DESUSUARIO = '" & nombre & "'"))
        ' Supervisor is stored as level 2, the operator set later as 3; ADMIN logs in at level 1.
        Assert.Equal(2, CInt(Valor("SELECT NIVELCUENTA FROM USUARIO WHERE CODUSUARIO = " & codigo)))
        Assert.Equal(1, CInt(Valor("SELECT CADUCA FROM USUARIO WHERE CODUSUARIO = " & codigo)))
        Assert.Equal(1, CInt(Valor("SELECT HABILITADO FROM USUARIO WHERE CODUSUARIO = " & codigo)))
        ' Access to every branch is stored as NULL in CODSUCURSALPERTENECE rather than as a branch
        ' code.
        Assert.True(IsDBNull(Valor("SELECT CODSUCURSALPERTENECE FROM USUARIO WHERE CODUSUARIO = " & codigo)))

        ' The new user is on screen: now an operator, restricted to the branch and disabled.
        Assert.Equal(nombre, Ctl(Of TextBox)(f, "txtDesUsuario").Text)
        Clic(f, "cmdModificar")
        Ctl(Of CheckBox)(f, "chbAccTotSuc").Checked = False
        ' The first branch in the list is expected to be code 1, as the assertion on
        ' CODSUCURSALPERTENECE shows.
        Ctl(Of ComboBox)(f, "cbSucursal").SelectedIndex = 0
        Ctl(Of RadioButton)(f, "rbOperador").Checked = True
        Ctl(Of CheckBox)(f, "CheckBox1").Checked = False
        ' A modification must enter the confirmation again, or the save is refused as before.
        Escribir(f, "txtNivelCuenta", "clave1")
        Escribir(f, "diasCaducidad", "30")
        Clic(f, "cmdGrabar")
        Assert.Equal("Registro Modificado", Aviso())
        Assert.Equal(3, CInt(Valor("SELECT NIVELCUENTA FROM USUARIO WHERE CODUSUARIO = " & codigo)))
        ' Clearing CheckBox1 is what turns HABILITADO to 0.
        Assert.Equal(0, CInt(Valor("SELECT HABILITADO FROM USUARIO WHERE CODUSUARIO = " & codigo)))
        Assert.Equal(1, CInt(Valor("SELECT CODSUCURSALPERTENECE FROM USUARIO WHERE CODUSUARIO = " & codigo)))
        ' Nuevo starts the next user without the expiry of the one on screen.
        Assert.True(Ctl(Of CheckBox)(f, "ContraseñaCaducidad").Checked)
        Clic(f, "cmdNuevo")
        Assert.False(Ctl(Of CheckBox)(f, "ContraseñaCaducidad").Checked)
        Clic(f, "cmdCancelar")
        ' After cancelling, the last record is the new user again.
        Clic(f, "cmdUltimo")
        Assert.Equal(nombre, Ctl(Of TextBox)(f, "txtDesUsuario").Text)

        Clic(f, "cmdReporte")
        InformeAbierto(GetType(Reportes.infUsuario))

        ' Deleting asks for confirmation, answered with the default cmdSi.
        ConDialogos(Sub() Clic(f, "cmdEliminar"))
        Assert.Equal("Registro Eliminado", Aviso())
        Assert.Equal(0, CInt(Valor("SELECT COUNT(*) FROM USUARIO WHERE CODUSUARIO = " & codigo)))
    End Sub

    <Fact>
    Public Sub CambioDeContrasenaDelUsuarioEnSesion()
        Dim nombre As String = "CAMBIO" & Now.ToString("HHmmss")
        Dim usuarios As New sentUsuarios.sentUsuarios
        ' A level-3 user whose password does not expire.
        Assert.True(usuarios.Insertar(nombre, "vieja", 3, "1", 1, "", "False", "", "", "1"))
        ' The console opened by the constructor stays in place. Its menus read the shared login
        ' state, so from here on it acts for this user.
        Entrar(nombre, "vieja")
        Assert.Equal(3, Principal.UsuNivel)
        ' Sistemas, like the other administration screens, is for the administrator alone.
        Assert.Equal({"Sólo puede ingresar el Administrador del Sistema"}, ConDialogos(Sub() Opcion(mdi, "Archivos", "Sistemas").PerformClick()))
        Dim f As Form = Abrir("Archivos", "Cambio de Contraseña")
        ' The form shows the user of the current session.
        Assert.Equal(nombre, Ctl(Of TextBox)(f, "TextBox1").Text)
        ' The boxes check the passwords as the focus leaves them (message boxes, answered here).
        ' A wrong current password gets only the form's own message.
        Escribir(f, "TextBox4", "otra")
        ' Validating the current-password box against a wrong value must raise exactly one message
        ' box.
        Assert.Equal({"Verifique su clave, vuelva a intentarlo"}, ConDialogos(Sub() Invocar(f, "TextBox4_Validated", f, EventArgs.Empty)))
        ' Every step runs inside ConDialogos, because validation and saving may open message boxes
        ' while the form is still in use.
        ConDialogos(Sub()
                        Clic(f, "cmdModificar")
                        Escribir(f, "TextBox4", "vieja")
                        Invocar(f, "TextBox4_Validated", f, EventArgs.Empty)
                        Escribir(f, "TextBox2", "nueva")
                        Escribir(f, "TextBox3", "otra")
                        Clic(f, "cmdGrabar")
                        Assert.Equal("Vuelva a confirmar la contraseña", Aviso())
                        Escribir(f, "TextBox3", "nueva")
                        Clic(f, "cmdGrabar")
                    End Sub)
        Assert.Equal("Registro Modificado", Popup(f))
        Assert.Equal("nueva", CStr(Valor("SELECT RTRIM(PASSUSUARIO) FROM USUARIO WHERE DESUSUARIO = '" & nombre & "'")))
        ' Principal.UsuCodigo now holds this user's code, so the session user is removed.
        Assert.True(usuarios.Eliminar(Principal.UsuCodigo, 1))
    End Sub

    <Fact>
    Public Sub SucursalAltaCodigoRepetidoModificacionBajaYSuInforme()
        Dim f As Form = Abrir("Archivos", "Sucursal")
        ' Minutes and seconds give a four-digit number that repeats only across hours.
        Dim numero As String = Now.ToString("mmss")
        Clic(f, "cmdNuevo")
        Escribir(f, "txtNumSucursal", numero)
        ' No description yet, so the save is refused.
        Clic(f, "cmdGrabar")
        Assert.Equal("Ingrese una Descripción", Aviso())
        Escribir(f, "txtDesSucursal", "SUCURSAL DE PRUEBA")
        Escribir(f, "txtDireccion", "CALLE 1")
        Clic(f, "cmdGrabar")
        Assert.Equal("Registro guardado correctamente", Aviso())
        Dim codigo As Long = CLng(Valor("SELECT CODSUCURSAL FROM SUCURSAL WHERE NUMSUCURSAL = '" & numero & "'"))

        Clic(f, "cmdNuevo")
        Escribir(f, "txtNumSucursal", numero)
        ' The duplicate number is caught while validating the box, before any save.
        Invocar(f, "txtNumSucursal_Validated", f, EventArgs.Empty)
        Assert.Equal("Código ya existe", Aviso())
        ' Cancelling drops the duplicate so it is never stored.
        Clic(f, "cmdCancelar")

        Clic(f, "cmdUltimo")
        Assert.Equal(numero, Ctl(Of TextBox)(f, "txtNumSucursal").Text)
        Clic(f, "cmdModificar")
        Escribir(f, "txtDesSucursal", "SUCURSAL MODIFICADA")
        Clic(f, "cmdGrabar")
        Assert.Equal("Registro Modificado", Aviso())
        Assert.Equal("SUCURSAL MODIFICADA", CStr(Valor("SELECT RTRIM(DESSUCURSAL) FROM SUCURSAL WHERE CODSUCURSAL = " & codigo)))

        Clic(f, "cmdReporte")
        InformeAbierto(GetType(Reportes.infSucursal))

        ConDialogos(Sub() Clic(f, "cmdEliminar"))
        Assert.Equal("Registro Eliminado", Aviso())
        Assert.Equal(0, CInt(Valor("SELECT COUNT(*) FROM SUCURSAL WHERE CODSUCURSAL = " & codigo)))
    End Sub

    <Fact>
    Public Sub EmpresaAltaModificacionYBaja()
        Dim f As Form = Abrir("Archivos", "Empresa")
        Clic(f, "cmdNuevo")
        Clic(f, "cmdGrabar")
        Assert.Equal("Ingrese una Descripción", Aviso())
        Escribir(f, "txtNomFantasia", "EMPRESA DE PRUEBA")
        Escribir(f, "txtRuc", "80011111-1")
        Clic(f, "cmdGrabar")
        Assert.Equal("Registro guardado correctamente", Aviso())
        ' The code is assigned on save and shown on the form, which is where the test reads it.
        Dim codigo As Long = CLng(Ctl(Of TextBox)(f, "txtCodEmpresa").Text)
        Assert.Equal("EMPRESA DE PRUEBA", CStr(Valor("SELECT RTRIM(NOMFANTASIA) FROM EMPRESA WHERE CODEMPRESA = " & codigo)))

        Clic(f, "cmdModificar")
        Escribir(f, "txtDireccion", "LUQUE")
        Clic(f, "cmdGrabar")
        Assert.Equal("Registro Modificado", Aviso())
        Assert.Equal("LUQUE", CStr(Valor("SELECT RTRIM(DIRECCION) FROM EMPRESA WHERE CODEMPRESA = " & codigo)))

        ' The first company is the one the session uses, so its deletion is refused. The last one
        ' is the company added above.
        Clic(f, "cmdPrimero")
        ConDialogos(Sub() Clic(f, "cmdEliminar"))
        Assert.Equal("No puede eliminar la Empresa en uso", Aviso())
        Clic(f, "cmdUltimo")
        ConDialogos(Sub() Clic(f, "cmdEliminar"))
        Assert.Equal("Registro Eliminado", Aviso())
        Assert.Equal(0, CInt(Valor("SELECT COUNT(*) FROM EMPRESA WHERE CODEMPRESA = " & codigo)))
    End Sub

    <Fact>
    Public Sub SistemasAltaBajaYSuInforme()
        Dim f As Form = Abrir("Archivos", "Sistemas")
        Dim numero As String = "Z" & Now.ToString("mmss")
        Clic(f, "cmdNuevo")
        Escribir(f, "TextBox2", numero)
        Clic(f, "cmdGrabar")
        ' Sistemas reports through its own pop-up, not the console's.
        Assert.Equal("Debe cargar una Descripción", Popup(f))
        Escribir(f, "TextBox3", "SISTEMA DE PRUEBA")
        Clic(f, "cmdGrabar")
        Assert.Equal("Registro guardado correctamente", Popup(f))
        Assert.Equal(1, CInt(Valor("SELECT COUNT(*) FROM SISTEMAS WHERE NUMSISTEMAS = '" & numero & "'")))

        Clic(f, "cmdReporte")
        InformeAbierto(GetType(Reportes.infSistemas))

        Clic(f, "cmdUltimo")
        ConDialogos(Sub() Clic(f, "cmdEliminar"))
        Assert.Equal("Registro Eliminado", Popup(f))
        Assert.Equal(0, CInt(Valor("SELECT COUNT(*) FROM SISTEMAS WHERE NUMSISTEMAS = '" & numero & "'")))
    End Sub

    <Fact>
    Public Sub SeguridadSistemasRegistraSusModulosYPermisosLosOtorgaYQuita()
        ' Registers system '10' of company 1 together with its modules.
        Opcion(mdi, "Seguridad", "Sistemas").PerformClick()
        Assert.Equal("Sistema SEGURIDAD y sus módulos registrados", Aviso())
        Dim sistema As Long = CLng(Valor("SELECT CODSISTEMAS FROM SISTEMAS WHERE NUMSISTEMAS = '10' AND CODEMPRESA = 1"))
        Dim modulos As Integer = CInt(Valor("SELECT COUNT(*) FROM MODULOS WHERE CODSISTEMAS = " & sistema))
        ' Every name in Principal.Modulos must exist at least once among that system's modules.
        Assert.Equal(Principal.Modulos.Length, CInt(Valor("SELECT COUNT(DISTINCT DESMODULO) FROM MODULOS WHERE CODSISTEMAS = " & sistema &
                                                           " AND DESMODULO IN ('" & String.Join("', '", Principal.Modulos) & "')")))
        ' A second registration must not add modules: the count stays as it was.
        Opcion(mdi, "Seguridad", "Sistemas").PerformClick()
        Assert.Equal(modulos, CInt(Valor("SELECT COUNT(*) FROM MODULOS WHERE CODSISTEMAS = " & sistema)))

        Dim f As Form = Abrir("Procesos", "Asignar Permisos")
        Dim combo As ComboBox = Ctl(Of ComboBox)(f, "FlatComboBox2")
        For i As Integer = 0 To combo.Items.Count - 1
            ' The combo's items are data rows; the system is chosen by matching their CODIGO.
            If CLng(CType(combo.Items(i), DataRowView)("CODIGO")) = sistema Then combo.SelectedIndex = i
        Next
        ' The label's Tag holds the code of the user whose permissions the form edits.
        Dim usuario As Long = CLng(Ctl(Of Label)(f, "Label1").Tag)
        Dim permisos As String = "SELECT COUNT(*) FROM MODULOUSUARIO MU, MODULOS M WHERE MU.CODMODULO = M.CODMODULO AND M.CODSISTEMAS = " & sistema & " AND MU.CODUSUARIO = " & usuario
        Clic(f, "cmdHabilitar")
        ' Enabling grants every module of the system with both SELECT and ANULAR set.
        Assert.Equal(modulos, CInt(Valor(permisos & " AND MU.[SELECT] = 1 AND MU.ANULAR = 1")))
        Clic(f, "cdmDeshabilitarModulo")
        ' Disabling one module clears SELECT on that one alone, so one fewer module keeps it.
        Assert.Equal(modulos - 1, CInt(Valor(permisos & " AND MU.[SELECT] = 1")))
        Clic(f, "cmdDeshabilitar")
        ' Disabling the system removes every permission row for the user.
        Assert.Equal(0, CInt(Valor(permisos)))
        Clic(f, "cdmGenerarModulos")
        ' Generating recreates a row for every module, with SELECT still 0.
        Assert.Equal(modulos, CInt(Valor(permisos & " AND MU.[SELECT] = 0")))

        Dim rango As Form = Abrir("Informes", "Permisos")
        Clic(rango, "cmdMostrar")
        InformeAbierto(GetType(Reportes.infRangoPermisos))
    End Sub

    <Fact>
    Public Sub HistorialEliminarHistorialEInformesDeSucesos()
        ' Audit rows are written directly so both histories have something to show. The command
        ' starts empty on an open connection.
        Dim auditoria As New VelneLin.Auditoria
        Dim ser As New BD.ABD
        Dim cnn As SqlConnection = ser.Abrir()
        Dim cmd As New SqlCommand("", cnn)
        auditoria.InsertarTabla("Prueba", "1", "REGISTRO DE PRUEBA", 1, 0, 0, 1, 1, cmd)
        auditoria.InsertarMovimiento("Ventas", "CASA MATRIZ", "FACTURA", "001-001-0000001", "GS", "1", "1", Today.ToString("dd/MM/yyyy"),
                                     Today.ToString("dd/MM/yyyy"), "", "1000", "1", 1, 0, 0, 1, 1, cmd)
        ser.Cerrar(cnn)

        For Each historial As String In {"Tablas", "Movimientos"}
            Dim f As Form = Abrir("Archivos", "Historial de Sucesos", historial)
            ' Moving on with cmdSiguiente must leave the detail grid with visible rows.
            Clic(f, "cmdSiguiente")
            Assert.True(Ctl(Of DataGrid)(f, "dgDetalle").VisibleRowCount > 0, historial)
            f.Close()
            Application.DoEvents()
        Next

        For Each informe As String() In {New String() {"Tablas actualizadas", "Por Fecha"}, New String() {"Tablas actualizadas", "Por Tabla"},
                                          New String() {"Tablas actualizadas", "Por Usuario"}, New String() {"Movimientos actualizados", "Por Fecha"},
                                          New String() {"Movimientos actualizados", "Por Movimiento"}, New String() {"Movimientos actualizados", "Por Usuario"}}
            ' Ver is cleared first so the NotNull check proves this range form opened the report.
            Principal.Ver = Nothing
            Dim f As Form = Abrir("Informes", "Rangos", informe(0), informe(1))
            Clic(f, "cmdMostrar")
            Assert.NotNull(Principal.Ver)
            Assert.True(Principal.Ver.Visible, String.Join(" ", informe))
            Principal.Ver.Close()
            f.Close()
        Next

        Dim eliminar As Form = Abrir("Procesos", "Eliminar Historial")
        Dim tablas As ComboBox = Ctl(Of ComboBox)(eliminar, "FlatComboBox1")
        ' FindStringExact gives -1 when "Prueba" is not listed, which leaves nothing selected.
        tablas.SelectedIndex = tablas.FindStringExact("Prueba")
        ConDialogos(Sub() Clic(eliminar, "cmdEliminar"))
        Assert.Equal("Registros Eliminados", Aviso())
        Assert.Equal(0, CInt(Valor("SELECT COUNT(*) FROM AUDITORIATABLAS WHERE TABLA = 'Prueba'")))

        Clic(Abrir("Informes", "Rangos", "Listado de Módulos"), "cmdMostrar")
        InformeAbierto(GetType(Reportes.infRangoModulos))
        ' Listado de Sistemas opens its report straight from the menu, with no range form.
        Opcion(mdi, "Informes", "Rangos", "Listado de Sistemas").PerformClick()
        InformeAbierto(GetType(Reportes.infSistemas))
    End Sub

    <Fact>
    Public Sub MonitoreoDeSucesosMuestraLosDeHoyYSeActualiza()
        ' A day with no events yet: the window keeps polling on the empty grid.
        Valor("DELETE FROM AUDITORIATABLAS WHERE FECHA >= CAST(GETDATE() AS DATE) DELETE FROM AUDITORIAMOVIMIENTOS WHERE FECHA >= CAST(GETDATE() AS DATE)")
        Dim f As Form = Abrir("Procesos", "Monitoreo de Sucesos")
        Dim grilla As DataGrid = Ctl(Of DataGrid)(f, "dgDetalle")
        ' Pumping messages for 2.5 seconds lets the one-second timer reload at least twice on an
        ' empty result. The window must survive that.
        Dim espera As Date = Now.AddSeconds(2.5)
        Do
            Application.DoEvents()
        Loop Until Now > espera
        Assert.False(f.IsDisposed)
        Assert.Equal(0, CType(grilla.DataSource, DataTable).Rows.Count)
        Dim ser As New BD.ABD
        Dim cnn As SqlConnection = ser.Abrir()
        Dim auditoria As New VelneLin.Auditoria
        auditoria.InsertarTabla("Monitoreo", "1", "SUCESO DE PRUEBA", 1, 0, 0, 1, 1, New SqlCommand("", cnn))
        ser.Cerrar(cnn)
        ' The Timer reloads every second; the new event becomes the grid's current row.
        Dim hasta As Date = Now.AddSeconds(5)
        Dim tabla As DataTable = Nothing
        Do
            Application.DoEvents()
            tabla = TryCast(grilla.DataSource, DataTable)
        Loop Until (tabla IsNot Nothing AndAlso tabla.Select("MOVIMIENTO = 'Monitoreo'").Length > 0) OrElse Now > hasta
        ' The test row is removed before the assertions, so a failure does not leave it behind.
        Valor("DELETE FROM AUDITORIATABLAS WHERE TABLA = 'Monitoreo'")
        Assert.Equal("Registro creado", CStr(tabla.Select("MOVIMIENTO = 'Monitoreo'")(0)("ABM")))
        ' The current row of the grid must be the last one.
        Assert.Equal(tabla.Rows.Count - 1, grilla.CurrentCell.RowNumber)
        f.Close()
    End Sub

    <Fact>
    Public Sub LasVentanasMaximizadasMuestranSusBotonesYGrillaDentro()
        ' Four maximized windows: each Button and DataGrid placed directly on the form must lie
        ' inside its client area.
        For Each ruta As String() In {New String() {"Procesos", "Asignar Permisos"}, New String() {"Archivos", "Historial de Sucesos", "Tablas"},
                                       New String() {"Archivos", "Historial de Sucesos", "Movimientos"}, New String() {"Procesos", "Monitoreo de Sucesos"}}
            Dim f As Form = Abrir(ruta)
            Assert.Equal(FormWindowState.Maximized, f.WindowState)
            For Each c As Control In f.Controls
                If TypeOf c Is Button OrElse TypeOf c Is DataGrid Then Assert.True(f.ClientRectangle.Contains(c.Bounds), ruta.Last() & " " & c.Name)
            Next
            f.Close()
            Application.DoEvents()
        Next
    End Sub

    <Fact>
    Public Sub LaPreguntaSiNoMuestraSusDosBotones()
        ' Shown on its own with a long question, to check that the text does not push either
        ' button out of the window.
        Dim pregunta As New frmMensaje
        Ctl(Of Label)(pregunta, "lblMensaje").Text = "¿Está seguro de eliminar los registros?"
        pregunta.Show()
        Application.DoEvents()
        Assert.True(pregunta.ClientRectangle.Contains(Ctl(Of Button)(pregunta, "cmdSi").Bounds))
        Assert.True(pregunta.ClientRectangle.Contains(Ctl(Of Button)(pregunta, "cmdNo").Bounds))
        pregunta.Close()
    End Sub

    <Fact>
    Public Sub BackupYRestauracionDeLaBase()
        Dim carpeta As String = IO.Path.Combine(IO.Path.GetTempPath(), "BackupPrueba" & Now.ToString("HHmmss"))
        IO.Directory.CreateDirectory(carpeta)
        Try
            Dim backup As Form = Abrir("Seguridad", "Configuración", "Backup")
            ' The folder comes from the folder dialog, which the form keeps in Direccion.
            backup.GetType.GetField("Direccion", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(backup, carpeta)
            ' "_Click" is the name of the form's handler that runs the backup.
            Dim textos As List(Of String) = ConDialogos(Sub() Invocar(backup, "_Click", backup, EventArgs.Empty))
            Assert.Contains("Copia de Seguridad realizada exitosamente....", textos)
            ' Single also checks that exactly one backup file was written.
            Dim copia As String = IO.Directory.GetFiles(carpeta, "*.ONDABCK").Single()

            Dim restauracion As Form = Abrir("Seguridad", "Configuración", "Restaurar Backup")
            restauracion.GetType.GetField("Direccion", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(restauracion, copia)
            textos = ConDialogos(Sub() Invocar(restauracion, "_Click", restauracion, EventArgs.Empty))
            Assert.Contains("Restauración  realizada exitosamente....", textos)
            ' After restoring, user 1 must still be ADMIN, so the restored database keeps its
            ' login rows.
            Assert.Equal("ADMIN", CStr(Valor("SELECT RTRIM(DESUSUARIO) FROM USUARIO WHERE CODUSUARIO = 1")))
        Finally
            IO.Directory.Delete(carpeta, True)
        End Try
    End Sub

    <Fact>
    Public Sub ConfiguracionAcercaDeTerminarTransaccionesYVentana()
        Dim claves As Integer = 0
        ' The configuration window is opened modally. otro counts the rows of its grid and saves
        ' them.
        ConDialogos(Sub() Opcion(mdi, "Seguridad", "Configuración", "Sistema").PerformClick(),
            otro:=Sub(f)
                      If TypeOf f Is Configuracion Then
                          claves = CType(Ctl(Of DataGridView)(f, "dgConfiguracion").DataSource, DataTable).Rows.Count
                          Clic(f, "cmdGrabar")
                      End If
                  End Sub)
        Assert.True(claves > 10)
        Assert.Equal("Configuración guardada", Aviso())

        Dim usuario As String = ""
        ConDialogos(Sub() Opcion(mdi, "Ayuda", "Acerca de...").PerformClick(),
            otro:=Sub(f)
                      ' The About window must show the session user.
                      If TypeOf f Is AcercaDe Then usuario = Ctl(Of Label)(f, "lblUsuario").Text : f.Close()
                  End Sub)
        Assert.Equal("Usuario: ADMIN", usuario)

        Dim terminar As Form = Abrir("Procesos", "Terminar Transacciones")
        ' A folder that does not exist is refused before any transaction is looked at.
        Escribir(terminar, "txtDireccion", "/no/existe")
        Clic(terminar, "cmdTerminar")
        Assert.Equal("No existe el directorio para el detalle de las transacciones", Aviso())
        Escribir(terminar, "txtDireccion", IO.Path.GetTempPath())
        Clic(terminar, "cmdTerminar")
        Assert.Equal("No hay transacciones abiertas", Aviso())

        ' The Terminar Transacciones window is still open, so this makes two children for the
        ' arrange commands.
        Abrir("Archivos", "Sucursal")
        Opcion(mdi, "Ventana", "Organizar", "Cascada").PerformClick()
        Opcion(mdi, "Ventana", "Organizar", "Mosaico", "Vertical").PerformClick()
        Assert.Equal(2, mdi.MdiChildren.Length)
        ' Cerrar Todas must leave the console with no children.
        Opcion(mdi, "Ventana", "Cerrar Todas").PerformClick()
        Assert.Empty(mdi.MdiChildren)
    End Sub

    <Fact>
    Public Sub CambiarDeEmpresaVuelveAlAccesoYAbreOtraVentana()
        Dim nuevas As New List(Of Form)
        ' Changing company shows Acceso again, which otro answers as ADMIN. The new console it
        ' opens is recorded and closed, while the old one must be disposed.
        ConDialogos(Sub() Opcion(mdi, "Seguridad", "Cambiar de Empresa").PerformClick(),
            otro:=Sub(f)
                      If TypeOf f Is Acceso Then
                          Escribir(f, "txtUsuario", "ADMIN")
                          Escribir(f, "txtPassword", "admin")
                          Clic(f, "btnAceptar")
                      ElseIf TypeOf f Is MDISeguridad AndAlso f IsNot mdi Then
                          nuevas.Add(f)
                          f.Close()
                      End If
                  End Sub)
        Assert.True(mdi.IsDisposed)
        Assert.Single(nuevas)
    End Sub

    <Fact>
    Public Sub AccesoEntraYLaVentanaMuestraEmpresaSucursalYUsuario()
        ' The constructor's ADMIN login fills Principal, and the console's title and labels are
        ' built from those values.
        Assert.Equal(1, Principal.UsuNivel)
        Assert.Equal("EMPRESA MODELO S.A.", Principal.EmpDescripcion)
        Assert.Equal("CASA MATRIZ", Principal.SucDescripcion)
        Assert.Equal("Seguridad - EMPRESA MODELO S.A.", mdi.Text)
        Assert.Equal("SUCURSAL = CASA MATRIZ", Ctl(Of Label)(mdi, "Label1").Text.TrimEnd)
        Assert.Equal("USUARIO  = ADMIN - ADMINISTRADOR", Ctl(Of Label)(mdi, "Label2").Text)

        ' A wrong password must produce the message box. The Acceso form is closed afterwards
        ' since the login does not complete.
        Dim textos As List(Of String) = ConDialogos(Sub() Entrar("ADMIN", "otra").Close())
        Assert.Contains("Verifique su clave, vuelva a intentarlo", textos)
    End Sub

End Class
