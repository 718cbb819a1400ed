''' <summary>
''' Procesos > Terminar Transacciones: ends the transactions left open on the server
''' (Auditoria.TerminarTransacciones) and leaves one text file per ended transaction in the
''' chosen folder.
''' </summary>
Public Class TerminarTransaccion
    Dim objAuditoria As New VelneLin.Auditoria
    Dim Direccion As String = ""

    Private Sub _Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Principal.AsignarEventos(Me)
        txtDireccion.Text = ""
        Tool.SetToolTip(cmdTerminar, "Termina las transacciones abiertas en el servidor")
        Tool.SetToolTip(cmdDireccion, "Busca la carpeta donde se guarda el detalle")
        Tool.SetToolTip(cmdSalir, "Abandona la pantalla")
    End Sub

    Private Sub cmdDireccion_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDireccion.Click
        dlDireccion.Description = "Guardar el detalle de las transacciones en: "
        dlDireccion.ShowNewFolderButton = True
        ' Only OK copies the chosen path. Cancelling leaves whatever was already typed in the box.
        If dlDireccion.ShowDialog() = Windows.Forms.DialogResult.OK Then
            txtDireccion.Text = dlDireccion.SelectedPath
        End If
    End Sub

    Private Sub cmdTerminar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTerminar.Click
        ' The text is read and trimmed on every click, so a path typed by hand works as well as
        ' one picked in the dialog, and surrounding spaces are ignored.
        Direccion = txtDireccion.Text.Trim
        ' An empty or nonexistent folder stops the click before anything reaches the server, so
        ' TerminarTransacciones is called only with a directory that exists at that moment.
        If Direccion = "" OrElse Not System.IO.Directory.Exists(Direccion) Then
            Principal.Mensaje("No existe el directorio para el detalle de las transacciones")
            txtDireccion.Focus()
            Exit Sub
        End If
        ' Any False result is reported as "no open transactions". The message does not separate
        ' that case from any other False return.
        If objAuditoria.TerminarTransacciones(Direccion) Then
            Principal.Mensaje("Transacciones terminadas. El detalle quedó en " & Direccion)
        Else
            Principal.Mensaje("No hay transacciones abiertas")
        End If
    End Sub

    Private Sub cmdSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSalir.Click
        Me.Close()
    End Sub

    Private Sub _KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Escape closes the form the same way cmdSalir does.
        If e.KeyCode = Keys.Escape Then
            Me.Close()
        End If
    End Sub

End Class
