''' <summary>Botón de imagen para abrir archivos: el formulario atiende su Click.</summary>
Public Class cmdAbrir
    Inherits PictureBox

    Public Sub New()
        MyBase.New()
        Cursor = Cursors.Hand
        SizeMode = PictureBoxSizeMode.CenterImage
    End Sub

    Public Sub New(ByVal container As ComponentModel.IContainer)
        Me.New()
        container.Add(Me)
    End Sub
End Class
