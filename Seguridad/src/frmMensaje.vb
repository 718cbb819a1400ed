''' <summary>
''' Yes/No question: the caller writes the question in lblMensaje, shows it with ShowDialog and
''' reads DialogResult (Yes or No).
''' </summary>
Public Class frmMensaje

    Private Sub frmMensaje_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        cmdNo.Focus()
    End Sub

End Class
