''' <summary>Etiqueta que dibuja un borde de BorderColor (ninguno si es Color.Empty).</summary>
Public Class CustomControl1
    Inherits Label

    Public Property BorderColor() As Color = Color.Empty

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        If Not BorderColor.IsEmpty Then ControlPaint.DrawBorder(e.Graphics, ClientRectangle, BorderColor, ButtonBorderStyle.Solid)
    End Sub
End Class

''' <summary>Botón que cambia fondo, letra, color de letra e imagen mientras el ratón está encima.</summary>
Public Class CustomButton
    Inherits Button

    Public Property OnHoverBackground() As Color = Color.Empty
    Public Property OnHoverFont() As Font
    Public Property OnHoverForeColor() As Color = Color.Empty
    Public Property OnHoverImage() As Image
    Private fondo, letra As Color, fuente As Font, imagen As Image, encima As Boolean

    Protected Overrides Sub OnMouseEnter(ByVal e As EventArgs)
        If Not encima Then
            encima = True
            fondo = BackColor : letra = ForeColor : fuente = Font : imagen = Image
            If Not OnHoverBackground.IsEmpty Then BackColor = OnHoverBackground
            If Not OnHoverForeColor.IsEmpty Then ForeColor = OnHoverForeColor
            If OnHoverFont IsNot Nothing Then Font = OnHoverFont
            If OnHoverImage IsNot Nothing Then Image = OnHoverImage
        End If
        MyBase.OnMouseEnter(e)
    End Sub

    Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)
        If encima Then
            encima = False
            BackColor = fondo : ForeColor = letra : Font = fuente : Image = imagen
        End If
        MyBase.OnMouseLeave(e)
    End Sub

    ' Mono's Button leaves out a line of text taller than the room inside its borders (Acceso's
    ' 24-pixel buttons with a substituted font); the text is drawn over the whole button.
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        TextRenderer.DrawText(e.Graphics, Text, Font, ClientRectangle, ForeColor, TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
    End Sub
End Class
