''' <summary>
''' Ayuda > Acerca de: the program, its version (the date of the executable, as MDISecuridad2
''' shows it) and the session's company, branch and user.
''' </summary>
Public Class AcercaDe

    Private Sub AcercaDe_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblVersion.Text = "Versión: " & IO.File.GetLastWriteTime(Application.ExecutablePath())
        lblEmpresa.Text = "Empresa: " & EmpDescripcion
        lblSucursal.Text = "Sucursal: " & SucDescripcion
        lblUsuario.Text = "Usuario: " & UsuDescripcion
    End Sub

    Private Sub cmdAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAceptar.Click
        Me.Close()
    End Sub

End Class
