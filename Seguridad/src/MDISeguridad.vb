' Acts as the MDI container of the security module: menu handlers create a child form and pass it
' to AbreForm, which focuses an open child with the same Name or else parents, shows and refreshes
' the new one. Almost every handler first checks the shared UsuNivel value, and only level 1 gets
' through; any other level sees the same critical message box. The Load handler shows or hides
' admin menus, fills the title and labels from shared session values, then starts Timer1, whose
' ticks show Panel2 only while no child is open. The modal dialogs and the report viewer are
' opened directly, without AbreForm.
Imports vbWindowsUI

Public Class MDISeguridad
    Private sentFuncion As New Funcion.Funcion

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregar cualquier código de inicialización después de la llamada a InitializeComponent

    End Sub

    ''' <summary>
    ''' Opens a child at most once per form Name. It scans the open children, and on a match it
    ''' throws away the new instance and focuses the existing one; otherwise it attaches the form to
    ''' this container and shows it. Example: with a Usuarios child already open, a second click on
    ''' the Usuarios menu disposes the freshly built Usuarios and brings the first one forward.
    ''' Callers must pass a new, not yet shown form, because it may be disposed here.
    ''' </summary>
    Public Sub AbreForm(ByVal formulario As System.Windows.Forms.Form)

        Dim Contador As Integer
        ' With no children, Length - 1 is -1, so the loop body never runs and the form goes
        ' straight to the show path.
        For Contador = 0 To Me.MdiChildren.Length - 1
            Dim ChildForm As Form = CType(Me.MdiChildren(Contador), Form)
            If ChildForm.Name Is formulario.Name Then
                ' The duplicate was created by the caller only for this call and will never be
                ' shown, so it is released here before returning.
                formulario.Dispose()
                ChildForm.Focus()
                Exit Sub
            End If
        Next Contador

        ' MdiParent has to be set before Show so the form opens inside this container rather than
        ' as a separate top-level window.
        formulario.MdiParent = Me
        formulario.Icon = Me.Icon
        ' Mono scales a form to its font as it loads; one already maximized would have its
        ' laid-out controls scaled past the window's edge.
        If formulario.WindowState = FormWindowState.Maximized Then formulario.AutoScale = False
        formulario.Show()

        Me.Refresh()

    End Sub

    Private Sub MDIStock_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Me.Refresh()
    End Sub

    'Principal
    Private Sub MenuMadre_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuMadre.Click

        If UsuNivel = 1 Then
            Dim Mad As New Madre
            Call AbreForm(Mad)
        Else
            MsgBox("Sólo puede ingresar el Administrador del Sistema", MsgBoxStyle.Critical, "Seguridad")
        End If

    End Sub

    'Salir del Sistema
    Private Sub MenuSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuSalir.Click
        ' Close alone would only close this window; End then stops the whole process at once, so
        ' no other open form keeps the application alive.
        Me.Close()
        End
    End Sub

    'Archivos
    Private Sub MenuUsuarios_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuUsuarios.Click
        Dim Usu As New Usuarios
        If UsuNivel = 1 Then
            Call AbreForm(Usu)
        Else
            MsgBox("Sólo puede ingresar el Administrador del Sistema", MsgBoxStyle.Critical, "Seguridad")
        End If
    End Sub

    ''' <summary>
    ''' Configuracion is opened modally with ShowDialog instead of through AbreForm. A form shown
    ''' that way is not disposed when it closes, so Dispose runs after the If on both branches,
    ''' including the denied one where the dialog was never shown.
    ''' </summary>
    Private Sub MenuConfiguracion_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuConfiguracion.Click

        Dim SisStock As New Configuracion
        SisStock.Icon = Me.Icon

        If UsuNivel = 1 Then
            SisStock.ShowDialog()
        Else
            MsgBox("Sólo puede ingresar el Administrador del Sistema", MsgBoxStyle.Critical, "Seguridad")
        End If
        SisStock.Dispose()

    End Sub

    Private Sub MenuEmp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuEmp.Click
        If UsuNivel = 1 Then
            Dim Emp As New Empresa
            Call AbreForm(Emp)
        Else
            MsgBox("Sólo puede ingresar el Administrador del Sistema", MsgBoxStyle.Critical, "Seguridad")
        End If
    End Sub

    ''' <summary>
    ''' For level 1, this container closes and disposes itself and then calls Main from inside the
    ''' same handler. The handler keeps running after Close because its own call is still on the
    ''' stack.
    ''' </summary>
    Private Sub MenuEmpresa_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuEmpresa.Click
        If UsuNivel = 1 Then
            Me.Close()
            Me.Dispose()

            Call Main()
        Else
            MsgBox("Sólo puede ingresar el Administrador del Sistema", MsgBoxStyle.Critical, "Seguridad")
        End If

    End Sub

    'Ventana
    Private Sub MenuCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuCerrar.Click
        If UsuNivel = 1 Then
            Dim i As Integer
            ' The upper bound is fixed when the loop starts, and each close removes a child from
            ' MdiChildren, shifting the rest down. Closing index 0 every pass therefore reaches
            ' each child. Example: with three children, passes 0, 1 and 2 each close whichever
            ' child is first at that moment.
            For i = 0 To Me.MdiChildren.Length - 1
                Me.MdiChildren(0).Close()
            Next i
            Me.Refresh()
        Else
            MsgBox("Sólo puede ingresar el Administrador del Sistema", MsgBoxStyle.Critical, "Seguridad")
        End If
    End Sub

    Private Sub MenuCascada_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuCascada.Click
        If UsuNivel = 1 Then
            ' LayoutMdi arranges only the open children; with none open it has nothing to move.
            Me.LayoutMdi(MdiLayout.Cascade)
        Else
            MsgBox("Sólo puede ingresar el Administrador del Sistema", MsgBoxStyle.Critical, "Seguridad")
        End If
    End Sub

    Private Sub MenuHorizontal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuHorizontal.Click
        If UsuNivel = 1 Then
            Me.LayoutMdi(MdiLayout.TileHorizontal)
        Else
            MsgBox("Sólo puede ingresar el Administrador del Sistema", MsgBoxStyle.Critical, "Seguridad")
        End If
    End Sub

    Private Sub MenuVertical_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuVertical.Click
        If UsuNivel = 1 Then
            Me.LayoutMdi(MdiLayout.TileVertical)
        Else
            MsgBox("Sólo puede ingresar el Administrador del Sistema", MsgBoxStyle.Critical, "Seguridad")

        End If
    End Sub

    Private Sub MenuAcercaDe_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuAcercaDe.Click
        If UsuNivel = 1 Then
            ' Same modal pattern as Configuracion: the icon is copied from the container, and
            ' Dispose follows ShowDialog because closing a modal form leaves it undisposed.
            Dim VerAcerca As New AcercaDe
            VerAcerca.Icon = Me.Icon
            VerAcerca.ShowDialog()
            VerAcerca.Dispose()
        Else
            MsgBox("Sólo puede ingresar el Administrador del Sistema", MsgBoxStyle.Critical, "Seguridad")
        End If
    End Sub

    Private Sub MDIStock_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' BringToFront puts WinPopup1 at the top of the container's z-order so other controls do
        ' not cover it.
        WinPopup1.BringToFront()
        ' Level 1 sees MenuItem39 and MenuUsuarios; every other level has both hidden, on top of
        ' the per-handler checks.
        If UsuNivel = 1 Then
            MenuItem39.Visible = True
            MenuUsuarios.Visible = True
        Else
            MenuItem39.Visible = False
            MenuUsuarios.Visible = False
        End If

        Me.Text = "Seguridad - " & EmpDescripcion
        ' Descripcion_Tabla is called with three literal names plus the current SucCodigo and
        ' EmpCodigo, and its result is appended after the prefix.
        Label1.Text = "SUCURSAL = " & funcion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", SucCodigo, EmpCodigo)
        Label2.Text = "USUARIO  = " & UsuDescripcion & " - "
        ' There is no Case Else, so a level other than 1, 2 or 3 leaves Label2 ending in " - "
        ' with no role name.
        Select Case UsuNivel
            Case 1
                Label2.Text = Label2.Text & "ADMINISTRADOR"
            Case 2
                Label2.Text = Label2.Text & "SUPERVISOR"
            Case 3
                Label2.Text = Label2.Text & "OPERADOR"
        End Select
        ' Timer1 is enabled only here, so Panel2 starts being toggled only once the form has
        ' loaded.
        Timer1.Enabled = True
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Panel2 is shown only while no child is open; AbreForm and closing children do not touch
        ' Panel2 themselves, so this polling keeps it in step.
        If Me.MdiChildren.Length = 0 Then
            Panel2.Visible = True
        Else
            Panel2.Visible = False
        End If
    End Sub

    Private Sub MenuItem22_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem22.Click
        If UsuNivel = 1 Then
            Dim sucursal As New Sucursal
            Call AbreForm(sucursal)
        Else
            MsgBox("Sólo puede ingresar el Administrador del Sistema", MsgBoxStyle.Critical, "Seguridad")
        End If
    End Sub

    Private Sub MenuItem15_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem15.Click
        If UsuNivel = 1 Then
            Dim Tabla As New TablasActPorFecha
            Call AbreForm(Tabla)
        Else
            MsgBox("Sólo puede ingresar el Administrador del Sistema", MsgBoxStyle.Critical, "Seguridad")
        End If
    End Sub

    Private Sub MenuItem17_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem17.Click
        If UsuNivel = 1 Then
            Dim Tabla As New TablasActPorTabla
            Call AbreForm(Tabla)
        Else
            MsgBox("Sólo puede ingresar el Administrador del Sistema", MsgBoxStyle.Critical, "Seguridad")
        End If
    End Sub

    Private Sub MenuItem16_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem16.Click
        If UsuNivel = 1 Then
            Dim Tabla As New TablasActPorUsuario
            Call AbreForm(Tabla)
        Else
            MsgBox("Sólo puede ingresar el Administrador del Sistema", MsgBoxStyle.Critical, "Seguridad")
        End If
    End Sub

    Private Sub MenuItem9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem9.Click
        If UsuNivel = 1 Then
            Dim Modulos As New ListaModulos
            Call AbreForm(Modulos)
        Else
            MsgBox("Sólo puede ingresar el Administrador del Sistema", MsgBoxStyle.Critical, "Seguridad")
        End If
    End Sub

    Private Sub MenuItem8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem8.Click
        If UsuNivel = 1 Then
            ' The report viewer goes through Show instead of AbreForm. It is neither made a child
            ' of this container nor checked for duplicates, so each click opens another maximized
            ' viewer. Ver and reporte are not local, so each click replaces the previous
            ' references.
            Ver = New VerInformes
            reporte = New Reportes.infSistemas
            ' The report is bound to informe.infSistemas before being handed to the viewer, so the
            ' viewer gets a report that already has its data.
            reporte.SetDataSource(informe.infSistemas)
            ' DisplayGroupTree = False hides the Crystal Reports group tree pane, leaving the
            ' whole viewer for the report itself.
            Ver.MyCrystalReportViewer1.DisplayGroupTree = False
            Ver.MyCrystalReportViewer1.ReportSource = reporte
            Ver.WindowState = FormWindowState.Maximized
            Ver.Show()
        Else
            MsgBox("Sólo puede ingresar el Administrador del Sistema", MsgBoxStyle.Critical, "Seguridad")
        End If
    End Sub

    Private Sub MenuItem27_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem27.Click
        If UsuNivel = 1 Then
            Dim Eliminar As New EliminarHistorial
            Call AbreForm(Eliminar)
        Else
            MsgBox("Sólo puede ingresar el Administrador del Sistema", MsgBoxStyle.Critical, "Seguridad")
        End If
    End Sub

    Private Sub MenuItem24_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem24.Click
        If UsuNivel = 1 Then
            Dim Historial As New HistorialTablas
            Call AbreForm(Historial)
        Else
            MsgBox("Sólo puede ingresar el Administrador del Sistema", MsgBoxStyle.Critical, "Seguridad")
        End If
    End Sub

    Private Sub MenuItem25_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem25.Click
        If UsuNivel = 1 Then
            Dim Historial As New HistorialMovimientos
            Call AbreForm(Historial)
        Else
            MsgBox("Sólo puede ingresar el Administrador del Sistema", MsgBoxStyle.Critical, "Seguridad")
        End If
    End Sub

    Private Sub MenuItem12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem12.Click
        If UsuNivel = 1 Then
            ' VerificarSistemas runs in place with no form of its own, so nothing here passes
            ' through AbreForm.
            Call VerificarSistemas()
        Else
            MsgBox("Sólo puede ingresar el Administrador del Sistema", MsgBoxStyle.Critical, "Seguridad")
        End If
    End Sub

    Private Sub MenuItem23_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem23.Click
        If UsuNivel = 1 Then
            Dim Permisos As New Permisos
            Call AbreForm(Permisos)
        Else
            MsgBox("Sólo puede ingresar el Administrador del Sistema", MsgBoxStyle.Critical, "Seguridad")
        End If
    End Sub

    Private Sub MenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem1.Click
        If UsuNivel = 1 Then
            Dim Monitoreo As New MonitoreoSucesosOnLine
            Call AbreForm(Monitoreo)
        Else
            MsgBox("Sólo puede ingresar el Administrador del Sistema", MsgBoxStyle.Critical, "Seguridad")
        End If
    End Sub

    Private Sub MenuItem6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem6.Click
        If UsuNivel = 1 Then
            Dim Rango As New RangoPermisos
            Call AbreForm(Rango)
        Else
            MsgBox("Sólo puede ingresar el Administrador del Sistema", MsgBoxStyle.Critical, "Seguridad")
        End If
    End Sub

    Private Sub MenuItem18_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem18.Click
        If UsuNivel = 1 Then
            Dim ActMov As New MovimientosActPorFecha
            Call AbreForm(ActMov)
        Else
            MsgBox("Sólo puede ingresar el Administrador del Sistema", MsgBoxStyle.Critical, "Seguridad")
        End If

    End Sub

    Private Sub MenuItem19_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem19.Click
        If UsuNivel = 1 Then
            Dim ActMov As New MovimientosActPorMov
            Call AbreForm(ActMov)
        Else
            MsgBox("Sólo puede ingresar el Administrador del Sistema", MsgBoxStyle.Critical, "Seguridad")
        End If
    End Sub

    Private Sub MenuItem20_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem20.Click
        If UsuNivel = 1 Then
            Dim ActMov As New MovimientosActPorUsuario
            Call AbreForm(ActMov)
        Else
            MsgBox("Sólo puede ingresar el Administrador del Sistema", MsgBoxStyle.Critical, "Seguridad")
        End If
    End Sub

    Private Sub MenuItem7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem7.Click
        If UsuNivel = 1 Then
            Dim Backup As New Backup
            Call AbreForm(Backup)
        Else
            MsgBox("Sólo puede ingresar el Administrador del Sistema", MsgBoxStyle.Critical, "Seguridad")
        End If

    End Sub

    Private Sub MenuItem14_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem14.Click
        If UsuNivel = 1 Then
            Dim Restaura As New Restauracion
            Call AbreForm(Restaura)
        Else
            MsgBox("Sólo puede ingresar el Administrador del Sistema", MsgBoxStyle.Critical, "Seguridad")
        End If
    End Sub

    ''' <summary>
    ''' Only a Yes answer to the confirmation reaches Refresh; No returns with nothing changed.
    ''' </summary>
    Private Sub MenuItem33_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If MsgBox("Importante..." & vbNewLine & "El proceso de migración crea o actualiza registros en su Base de Datos" & vbNewLine & "¿Está seguro de continuar con el proceso?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Seguridad") = MsgBoxResult.Yes Then
            Me.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Same confirmation as MenuItem33_Click: only Yes leads on to Refresh.
    ''' </summary>
    Private Sub MenuItem35_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If MsgBox("Importante..." & vbNewLine & "El proceso de migración crea o actualiza registros en su Base de Datos" & vbNewLine & "¿Está seguro de continuar con el proceso?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Seguridad") = MsgBoxResult.Yes Then
            Me.Refresh()
        End If
    End Sub

    Private Sub MenuItem38_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem38.Click
        If UsuNivel = 1 Then
            Dim Term As New TerminarTransaccion
            Call AbreForm(Term)
        Else
            MsgBox("Sólo puede ingresar el Administrador del Sistema", MsgBoxStyle.Critical, "Seguridad")
        End If
    End Sub

    ''' <summary>
    ''' This handler is the only one with no UsuNivel check, so every user level can open the
    ''' password change.
    ''' </summary>
    Private Sub MenuItem40_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem40.Click
        Dim Cont As New UsuariosContraseña
        Call AbreForm(Cont)
    End Sub

    Private Sub MenuItem41_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem41.Click
        If UsuNivel = 1 Then
            ' Like most entries, the form is created only after the level check passes, so denied
            ' users never cause an instance to be built.
            Dim Sist As New SISTEMAS
            Call AbreForm(Sist)
        Else
            MsgBox("Sólo puede ingresar el Administrador del Sistema", MsgBoxStyle.Critical, "Seguridad")
        End If
    End Sub

End Class
