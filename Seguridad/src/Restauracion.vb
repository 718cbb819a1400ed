' Windows form for restoring a database backup from a file the user picks. The file is chosen in
' the open-file dialog, opened by the address button or by F9 in the text box, and is both shown
' in TextBox3 and kept in Direccion. The restore button checks that Direccion names an existing
' file and passes it to SentBackup.Backup.Restaurar, showing a success or critical message box. On
' load the path box is cleared and the button tooltips are set.
Option Explicit On
Imports Funcion.Fecha
Imports BD.Datos
Imports VB = Microsoft.VisualBasic
Imports Funcion.Varios
Imports sentUsuarios.Roles
Imports sentUsuarios.Identidad
Imports sentUsuarios
Imports TalnoTec.Informes
Imports System.IO
Imports garvoVex.Sistemas
Imports VelneLin.Auditoria
Imports SentConfiguracion.Configuracion
Imports WinPopup
Imports Funcion.Mensajes
Imports SentBackup.Backup


Partial Public Class Restauracion

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    Private Sub Salir(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim KeyAscii As Short = Asc(e.KeyChar)

        If KeyAscii = 27 Then
            Me.Close()
        End If
    End Sub
    Private Sub _Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        limpiar()
        Texto()
    End Sub
    ''' <summary>
    ''' Empties the path box so that BuscarDireccion's empty check catches a first dialog that is
    ''' cancelled.
    ''' </summary>
    Private Sub limpiar()
        Me.TextBox3.Text = ""
        Me.TextBox3.Focus()
    End Sub
    Private Sub Texto()
        Tool.SetToolTip(cmdRestaurar, "Restaura la Copia de Seguridad de la Base de Datos")
        Tool.SetToolTip(cmdSalir, "Abandona la pantalla")
        Tool.SetToolTip(cmdDirección, "Busca la Dirección para Exportar")
    End Sub
    ''' <summary>
    ''' Path of the chosen backup file. Only a confirmed dialog sets it, so text typed into TextBox3
    ''' is never used for the restore, and it stays Nothing until the first selection.
    ''' </summary>
    Dim Direccion As String

    Private Sub cmdDirección_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDirección.Click
        BuscarDireccion()
    End Sub
    ''' <summary>
    ''' The filter limits picks to .ONDABCK files, and CheckFileExists makes the dialog refuse names
    ''' that don't exist. On cancel, both the box and Direccion keep their earlier values. The
    ''' warning appears only if the box is still empty, because VB treats an empty string as equal
    ''' to Nothing.
    ''' </summary>
    Private Sub BuscarDireccion()
        dlDireccion.Title = "Abrir Copia de Seguridad"
        dlDireccion.CheckFileExists = True
        dlDireccion.CheckPathExists = True
        dlDireccion.Filter = "Archivos de Backup (*.ONDABCK)|*.ONDABCK"
        dlDireccion.FilterIndex = 1

        If dlDireccion.ShowDialog = Windows.Forms.DialogResult.OK Then
            Me.TextBox3.Text = dlDireccion.FileName
            Direccion = dlDireccion.FileName
        End If
        If Me.TextBox3.Text = Nothing Then
            Dim msg As String = "No ha Seleccionado un directorio válido"
            Dim popup As WinPopup.WinPopup = Nothing
            Principal.Mensaje(msg, popup)
            Return
        End If
    End Sub
    ''' <summary>
    ''' Enter (code 13) moves focus to the restore button so the chosen path can be confirmed from
    ''' the keyboard.
    ''' </summary>
    Private Sub TextBox3_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox3.KeyPress
        Dim KeyAscii As Short = Asc(e.KeyChar)

        If KeyAscii = 13 Then
            cmdRestaurar.Focus()
        End If

        If KeyAscii = 0 Then
            e.Handled = True
        End If

    End Sub
    Private Sub TextBox3_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox3.KeyDown

        If e.KeyCode = Keys.F9 Then
            BuscarDireccion()

        End If
    End Sub
    Private Sub _Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRestaurar.Click

        ' File.Exists returns False for Nothing, so pressing restore before any file is chosen
        ' shows this message and puts focus back on the path box.
        If System.IO.File.Exists(Direccion) = False Then
            Dim msg As String = "No existe el directorio del backup"
            Dim popup As WinPopup.WinPopup = Nothing
            Principal.Mensaje(msg, popup)
            Me.TextBox3.Focus()
            Return
        End If

        Restaurar()


    End Sub
    Public Sub Restaurar()
        Dim prueba As New SentBackup.Backup

        ' The success message appears only when Restaurar returns True.
        Try
            If prueba.Restaurar(Direccion) Then
                MsgBox("Restauración  realizada exitosamente....", MsgBoxStyle.Information, "Restaurar")

            End If

        Catch ex As Exception
            MsgBox("Ha ocurrido un error grave durante la Restauración de Copia de Seguridad...", MsgBoxStyle.Critical, "Restaurar")

        End Try

    End Sub
    Private Sub cmdSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSalir.Click
        Me.Close()
    End Sub

    Private Sub cmdSalir_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSalir.MouseLeave
        cmdSalir.ForeColor = Color.Black
    End Sub

    Private Sub cmdSalir_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmdSalir.MouseMove
        cmdSalir.ForeColor = Color.LightSeaGreen
    End Sub

    Private Sub cmdRestaurar_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmdRestaurar.MouseMove
        cmdRestaurar.ForeColor = Color.LightSeaGreen
    End Sub

    Private Sub cmdRestaurar_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRestaurar.MouseLeave
        cmdRestaurar.ForeColor = Color.Black
    End Sub
    Dim Color1 As String
    Dim Color2 As String
    Private Sub frmImportacionVenta_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        If e.KeyCode = Keys.Escape Then Close()


    End Sub


End Class
