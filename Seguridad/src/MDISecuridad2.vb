' Acts as the MDI parent window of the security module, routing menu clicks to child windows,
' reports and window-layout commands. Almost every handler first requires Principal.UsuNivel = 1
' and otherwise shows the same critical message; the password-change item and exit skip that
' check. Child forms go through AbreForm, which reuses an open child with the same Name instead of
' showing a duplicate. Dialogs such as AcercaDe and Configuracion are shown modally and disposed
' by the handler. Shared values on Principal (branch, company, IP, user level, report viewer) must
' be set before this form loads.
Imports MetroFramework
Imports Reportes
Imports Funcion

Public Class MDISecuridad2
    ''' <summary>
    ''' Compares by the form's Name, not its type or instance, so every new instance of a form class
    ''' matches an open one with the same Name. Example: opening Usuarios twice gives one child; the
    ''' second click focuses the first.
    ''' </summary>
    Sub AbreForm(ByVal formulario As Form)
        'Abrimos el formulario si este no existe
        'Declaramos un form temporal
        Dim p As Form
        'Se hace un recorrido por los formularios hijos
        For i As Integer = 0 To MdiChildren.Length - 1
            'Se guarda el formulario hijo en formulario temporal
            p = MdiChildren(i)
            'Se verifica que el nombre sea el mismo que el que se paso por parametro
            If p.Name = formulario.Name Then
                ' The caller's fresh instance is discarded here, so callers must not use the
                ' object they passed in after this call returns.
                formulario.Dispose()
                'Si existe se le da el foco
                p.Focus()
                'Se sale del proceso
                Exit Sub
            End If
        Next
        'Si el formulario no esta abierto entonces lo abrimos
        If TypeOf formulario Is MetroFramework.Forms.MetroForm Then CType(formulario, MetroFramework.Forms.MetroForm).Style = Me.Style
        ' Style is copied only for MetroForm children, but the icon is copied for every form, so
        ' all children share the parent's look.
        formulario.Icon = Me.Icon
        ' MdiParent must be set before Show so the form opens inside this window's client area
        ' rather than as a separate top-level window.
        formulario.MdiParent = Me
        formulario.Show()
        Me.Refresh()
    End Sub

    Private Sub texto()
        ' Trim is called directly on each Principal value, so a Nothing value raises
        ' NullReferenceException during Load.
        Me.MetroLink2.Text = Principal.SucDescripcion.Trim
        Me.MetroLink1.Text = "PC " + Principal.IpMaquina.Trim
        Me.MetroLink4.Text = Principal.EmpDescripcion.Trim
        ' The version text is the executable's last-write timestamp converted to a string with the
        ' current culture's default date format, so it changes whenever the file is replaced.
        Me.MetroLabel1.Text = "Elrivo - Seguridad - Versión: " & IO.File.GetLastWriteTime(Application.ExecutablePath())
    End Sub

    ''' <summary>
    ''' Starts the timer only when it is idle; a running timer keeps its current interval and the
    ''' new value is ignored.
    ''' </summary>
    Private Sub activar_Timer(ByRef timer As System.Windows.Forms.Timer,
                               ByVal intervalo As Long)
        'Verifica que el temporizador no esta en uso y asigna   
        'un intervalo de tiempo para que se ejecute el evenTimerEvento           
        If Not timer.Enabled Then
            ' CInt raises OverflowException above Int32.MaxValue, and a Windows Forms Timer
            ' rejects intervals below 1 ms. Example: 5000 gives a tick every five seconds.
            timer.Interval = CInt(intervalo)
            timer.Enabled = True
        End If
    End Sub

    Private Sub ToolStripMenuItem3_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem3.Click
        ' Only level 1 passes; any other level, including 0 or an unset value, gets the message
        ' and no form is created.
        If Principal.UsuNivel = 1 Then
            Dim Formulario2 As New Empresa
            AbreForm(Formulario2)
        Else
            MsgBox("Sólo puede ingresar el Administrador del Sistema", vbCritical, "Seguridad")
        End If
    End Sub

    Private Sub ToolStripMenuItem4_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem4.Click
        If Principal.UsuNivel = 1 Then
            Dim Formulario2 As New Sucursal
            AbreForm(Formulario2)
        Else
            MsgBox("Sólo puede ingresar el Administrador del Sistema", vbCritical, "Seguridad")
        End If
    End Sub

    Private Sub ToolStripMenuItem5_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem5.Click
        ' The form is built before the level check, unlike the neighbouring handlers.
        Dim Formulario As New Usuarios
        If Principal.UsuNivel = 1 Then
            AbreForm(Formulario)
        Else
            MsgBox("Sólo puede ingresar el Administrador del Sistema", vbCritical, "Seguridad")
        End If
    End Sub

    Private Sub ToolStripMenuItem6_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem6.Click
        If Principal.UsuNivel = 1 Then
            Dim Formulario As New SISTEMAS
            AbreForm(Formulario)
        Else
            MsgBox("Sólo puede ingresar el Administrador del Sistema", vbCritical, "Seguridad")
        End If
    End Sub

    Private Sub ToolStripMenuItem8_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem8.Click
        If Principal.UsuNivel = 1 Then
            Dim Formulario As New HistorialTablas
            AbreForm(Formulario)
        Else
            MsgBox("Sólo puede ingresar el Administrador del Sistema", vbCritical, "Seguridad")
        End If
    End Sub

    Private Sub ToolStripMenuItem9_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem9.Click
        If Principal.UsuNivel = 1 Then
            Dim Formulario As New HistorialMovimientos
            AbreForm(Formulario)
        Else
            MsgBox("Sólo puede ingresar el Administrador del Sistema", vbCritical, "Seguridad")
        End If
    End Sub

    Private Sub ToolStripMenuItem10_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem10.Click
        ' No level check here, so a user at any level can open the password-change form.
        Dim Formulario As New UsuariosContraseña
        AbreForm(Formulario)
    End Sub

    Private Sub AsignarPermisosToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AsignarPermisosToolStripMenuItem.Click
        If Principal.UsuNivel = 1 Then
            Dim Formulario As New Permisos
            AbreForm(Formulario)
        Else
            MsgBox("Sólo puede ingresar el Administrador del Sistema", vbCritical, "Seguridad")
        End If
    End Sub

    Private Sub MonitoreoDeSucesosToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles MonitoreoDeSucesosToolStripMenuItem.Click
        If Principal.UsuNivel = 1 Then
            Dim Formulario As New MonitoreoSucesosOnLine

            AbreForm(Formulario)
        Else
            MsgBox("Sólo puede ingresar el Administrador del Sistema", vbCritical, "Seguridad")
        End If
    End Sub

    Private Sub EliminarHistorialToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles EliminarHistorialToolStripMenuItem.Click
        If Principal.UsuNivel = 1 Then
            Dim FrmEliminarHistorial As New EliminarHistorial

            AbreForm(FrmEliminarHistorial)
        Else
            MsgBox("Sólo puede ingresar el Administrador del Sistema", vbCritical, "Seguridad")
        End If
    End Sub

    Private Sub TerminarTransaccionesToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles TerminarTransaccionesToolStripMenuItem.Click
        If Principal.UsuNivel = 1 Then
            Dim frmTransaccion As New TerminarTransaccion

            AbreForm(frmTransaccion)
        Else
            MsgBox("Sólo puede ingresar el Administrador del Sistema", vbCritical, "Seguridad")
        End If
    End Sub

    Private Sub PermisosToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PermisosToolStripMenuItem.Click
        If Principal.UsuNivel = 1 Then
            ' A new instance is created on every click; AbreForm disposes it if a child with the
            ' same Name is already open.
            AbreForm(New RangoPermisos)
        Else
            MsgBox("Sólo puede ingresar el Administrador del Sistema", vbCritical, "Seguridad")
        End If
    End Sub

    Private Sub PorFechaToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles PorFechaToolStripMenuItem1.Click
        If Principal.UsuNivel = 1 Then
            AbreForm(New TablasActPorFecha)
        Else
            MsgBox("Sólo puede ingresar el Administrador del Sistema", vbCritical, "Seguridad")
        End If
    End Sub

    Private Sub PorTablaToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PorTablaToolStripMenuItem.Click
        If Principal.UsuNivel = 1 Then
            AbreForm(New TablasActPorTabla)
        Else
            MsgBox("Sólo puede ingresar el Administrador del Sistema", vbCritical, "Seguridad")
        End If
    End Sub

    Private Sub PorUsuarioToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles PorUsuarioToolStripMenuItem1.Click
        If Principal.UsuNivel = 1 Then
            AbreForm(New TablasActPorUsuario)
        Else
            MsgBox("Sólo puede ingresar el Administrador del Sistema", vbCritical, "Seguridad")
        End If
    End Sub

    Private Sub PorFechaToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PorFechaToolStripMenuItem.Click
        If Principal.UsuNivel = 1 Then
            AbreForm(New MovimientosActPorFecha)
        Else
            MsgBox("Sólo puede ingresar el Administrador del Sistema", vbCritical, "Seguridad")
        End If
    End Sub

    Private Sub PorMovimientoToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PorMovimientoToolStripMenuItem.Click
        If Principal.UsuNivel = 1 Then
            AbreForm(New MovimientosActPorMov)
        Else
            MsgBox("Sólo puede ingresar el Administrador del Sistema", vbCritical, "Seguridad")
        End If
    End Sub

    Private Sub PorUsuarioToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PorUsuarioToolStripMenuItem.Click
        If Principal.UsuNivel = 1 Then
            AbreForm(New MovimientosActPorUsuario)
        Else
            MsgBox("Sólo puede ingresar el Administrador del Sistema", vbCritical, "Seguridad")
        End If
    End Sub

    Private Sub ListadoDeMódulosToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ListadoDeMódulosToolStripMenuItem.Click
        If Principal.UsuNivel = 1 Then
            AbreForm(New ListaModulos)
        Else
            MsgBox("Sólo puede ingresar el Administrador del Sistema", vbCritical, "Seguridad")
        End If
    End Sub

    Private Sub ListadoDeSistemasToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ListadoDeSistemasToolStripMenuItem.Click
        If Principal.UsuNivel = 1 Then
            ' Each click replaces the shared Principal.Ver and Principal.reporte objects, so only
            ' the latest viewer and report stay referenced there.
            Principal.Ver = New VerInformes
            Principal.reporte = New Reportes.infSistemas
            ' The report's data comes from Principal.informe.infSistemas() and is bound before the
            ' viewer receives the report.
            Principal.reporte.SetDataSource(Principal.informe.infSistemas())
            ' Hiding the group tree leaves the whole viewer width for the report pages.
            Principal.Ver.MyCrystalReportViewer1.DisplayGroupTree = False
            Principal.Ver.MyCrystalReportViewer1.ReportSource = Principal.reporte
            Principal.Ver.WindowState = FormWindowState.Maximized
            ' The viewer is shown without an MdiParent and outside AbreForm, so it opens as its
            ' own maximized window and repeated clicks open more viewers.
            Principal.Ver.Show()
        Else
            MsgBox("Sólo puede ingresar el Administrador del Sistema", vbCritical, "Seguridad")
        End If
    End Sub

    Private Sub ToolStripMenuItem11_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem11.Click
        If Principal.UsuNivel = 1 Then
            ' MdiChildren returns a fresh array on each call, and the loop count is fixed at the
            ' start. Closing index 0 each pass walks down the shrinking list. Example: with three
            ' children the loop runs three times and closes the first child each time.
            For i As Integer = 0 To MdiChildren.Length - 1
                MdiChildren(0).Close()
            Next
            ' Repaints the parent after the children close so their area is redrawn at once.
            Me.Refresh()
        Else
            MsgBox("Sólo puede ingresar el Administrador del Sistema", vbCritical, "Seguridad")
        End If
    End Sub

    Private Sub ToolStripMenuItem13_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem13.Click
        If Principal.UsuNivel = 1 Then
            ' Cascade stacks the open children, each offset from the previous one.
            Me.LayoutMdi(MdiLayout.Cascade)
        Else
            MsgBox("Sólo puede ingresar el Administrador del Sistema", vbCritical, "Seguridad")
        End If
    End Sub

    Private Sub ToolStripMenuItem15_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem15.Click
        If Principal.UsuNivel = 1 Then
            ' TileHorizontal stacks the children top to bottom, each spanning the full client
            ' width.
            Me.LayoutMdi(MdiLayout.TileHorizontal)
        Else
            MsgBox("Sólo puede ingresar el Administrador del Sistema", vbCritical, "Seguridad")
        End If
    End Sub

    Private Sub ToolStripMenuItem16_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem16.Click
        If Principal.UsuNivel = 1 Then
            ' TileVertical places the children side by side, each spanning the full client height.
            Me.LayoutMdi(MdiLayout.TileVertical)
        Else
            MsgBox("Sólo puede ingresar el Administrador del Sistema", vbCritical, "Seguridad")
        End If
    End Sub

    Private Sub AcercaDeToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AcercaDeToolStripMenuItem.Click
        If Principal.UsuNivel = 1 Then
            ' Shown modally and not through AbreForm, so it is never an MDI child and blocks the
            ' parent until closed.
            Dim Formulario As New AcercaDe
            Formulario.Style = Me.Style
            Formulario.Icon = Me.Icon
            Formulario.ShowDialog()
            ' Forms shown with ShowDialog are not disposed when closed, so the handler releases
            ' this one explicitly.
            Formulario.Dispose()
        Else
            MsgBox("Sólo puede ingresar el Administrador del Sistema", vbCritical, "Seguridad")
        End If
    End Sub

    Private Sub SistemaToolStripMenuItem_Click(sender As Object, e As EventArgs)
        Dim Formulario As New Configuracion
        If Principal.UsuNivel = 1 Then
            Formulario.ShowDialog()
            Formulario.Style = Me.Style
            Formulario.Icon = Me.Icon
        Else
            MsgBox("Sólo puede ingresar el Administrador del Sistema", vbCritical, "Seguridad")
        End If
        Formulario.Dispose()

    End Sub

    Private Sub BackUpToolStripMenuItem_Click(sender As Object, e As EventArgs)
        If Principal.UsuNivel = 1 Then
            Dim Formulario As New Backup
            AbreForm(Formulario)
        Else
            MsgBox("Sólo puede ingresar el Administrador del Sistema", vbCritical, "Seguridad")
        End If
    End Sub

    Private Sub RestaurarBackUpToolStripMenuItem_Click(sender As Object, e As EventArgs)
        If Principal.UsuNivel = 1 Then
            Dim Formulario As New Restauracion
            AbreForm(Formulario)
        Else
            MsgBox("Sólo puede ingresar el Administrador del Sistema", vbCritical, "Seguridad")
        End If
    End Sub

    Private Sub MDISecuridad2_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        CheckForIllegalCrossThreadCalls = False

        texto()
    End Sub

    Private Sub MetroLink1_Click(sender As Object, e As EventArgs) Handles MetroLink1.Click

    End Sub

    Private Sub MovimientosMenuItem_Click(sender As Object, e As EventArgs) Handles MovimientosMenuItem.Click

    End Sub

    Private Sub SistemaToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles SistemaToolStripMenuItem1.Click
        ' The dialog is created before the level check so that the single Dispose at the end
        ' covers both branches.
        Dim Formulario As New Configuracion
        If Principal.UsuNivel = 1 Then
            ' Style and icon are set before ShowDialog so the modal window opens already matching
            ' the parent.
            Formulario.Style = Me.Style
            Formulario.Icon = Me.Icon
            Formulario.ShowDialog()

        Else
            MsgBox("Sólo puede ingresar el Administrador del Sistema", vbCritical, "Seguridad")
        End If
        ' Runs on both paths and releases the instance whether the dialog was shown or access was
        ' refused.
        Formulario.Dispose()
    End Sub

    Private Sub BackupToolStripMenuItem_Click_1(sender As Object, e As EventArgs) Handles BackupToolStripMenuItem.Click
        If Principal.UsuNivel = 1 Then
            Dim Formulario As New Backup
            ' Going through AbreForm means a second click brings the open Backup window forward
            ' instead of starting another.
            AbreForm(Formulario)
        Else
            MsgBox("Sólo puede ingresar el Administrador del Sistema", vbCritical, "Seguridad")
        End If
    End Sub

    Private Sub RestaurarBackupToolStripMenuItem_Click_1(sender As Object, e As EventArgs) Handles RestaurarBackupToolStripMenuItem.Click
        If Principal.UsuNivel = 1 Then
            Dim Formulario As New Restauracion
            ' Same reuse as the backup item: an open Restauracion child with the same Name gets
            ' focus.
            AbreForm(Formulario)
        Else
            MsgBox("Sólo puede ingresar el Administrador del Sistema", vbCritical, "Seguridad")
        End If
    End Sub

    Private Sub MadreToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles MadreToolStripMenuItem.Click
        If Principal.UsuNivel = 1 Then
            Dim Formulario As New Madre

            AbreForm(Formulario)
        Else
            MsgBox("Sólo puede ingresar el Administrador del Sistema", vbCritical, "Seguridad")
        End If
    End Sub

    Private Sub SistemasToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SistemasToolStripMenuItem.Click
        If Principal.UsuNivel = 1 Then
            ' All the work is done by Principal.VerificarSistemas; this handler adds only the
            ' level gate.
            Call Principal.VerificarSistemas()
        Else
            MsgBox("Sólo puede ingresar el Administrador del Sistema", vbCritical, "Seguridad")
        End If
    End Sub

    Private Sub CambiarDeEmpresaToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CambiarDeEmpresaToolStripMenuItem.Click
        If Principal.UsuNivel = 1 Then
            ' Closing first lets the form's closing events run, then Restart ends the process and
            ' launches a new instance so startup runs again from the beginning.
            Me.Close()
            System.Windows.Forms.Application.Restart()
        Else
            MsgBox("Sólo puede ingresar el Administrador del Sistema", vbCritical, "Seguridad")
        End If
    End Sub

    Private Sub SalirToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SalirToolStripMenuItem.Click
        ' End stops the process right after Close, so nothing after this point in the handler or
        ' the message loop runs.
        Me.Close()
        End
    End Sub

    Private Sub RangosToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles RangosToolStripMenuItem.Click

    End Sub

    Private Sub TablasToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles TablasToolStripMenuItem.Click

    End Sub

    Private Sub ToolStripMenuItem2_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem2.Click

    End Sub

    Private Sub MetroLink2_Click(sender As Object, e As EventArgs) Handles MetroLink2.Click

    End Sub

    Private Sub ToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem1.Click

    End Sub
End Class
