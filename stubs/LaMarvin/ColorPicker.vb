' Stand-in for the LaMarvin.Windows.Forms.ColorPicker control, for this project: only the members
' that Seguridad's forms use. It offers the named colours only, so that Color.Name, which the
' forms keep in ElriVo.xml, gives the same colour back through Color.FromName.

Namespace LaMarvin.Windows.Forms

    ''' <summary>A colour swatch; a click opens a list of the named colours to choose from.</summary>
    Public Class ColorPicker
        Inherits Control

        Private mColor As Color = SystemColors.Control
        Private mTextDisplayed As Boolean = True

        ''' <summary>Raised whenever Color takes another value, set by code or chosen by the user.</summary>
        Public Event ColorChanged As EventHandler

        Public Sub New()
            SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.OptimizedDoubleBuffer, True)
        End Sub

        Public Property Color() As Color
            Get
                Return mColor
            End Get
            Set(ByVal value As Color)
                If value = mColor Then Return
                mColor = value
                Invalidate()
                RaiseEvent ColorChanged(Me, EventArgs.Empty)
            End Set
        End Property

        ''' <summary>Whether the colour's name is written on the swatch.</summary>
        Public Property TextDisplayed() As Boolean
            Get
                Return mTextDisplayed
            End Get
            Set(ByVal value As Boolean)
                mTextDisplayed = value
                Invalidate()
            End Set
        End Property

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            Dim r As Rectangle = ClientRectangle
            r.Width -= 1
            r.Height -= 1
            Using b As New SolidBrush(mColor)
                e.Graphics.FillRectangle(b, r)
            End Using
            e.Graphics.DrawRectangle(SystemPens.ControlDarkDark, r)
            If mTextDisplayed Then
                TextRenderer.DrawText(e.Graphics, mColor.Name, Font, ClientRectangle, ForeColor, TextFormatFlags.VerticalCenter Or TextFormatFlags.HorizontalCenter)
            End If
        End Sub

        Protected Overrides Sub OnClick(ByVal e As EventArgs)
            MyBase.OnClick(e)
            Using lista As New Form(), colores As New ListBox()
                lista.FormBorderStyle = FormBorderStyle.FixedToolWindow
                lista.StartPosition = FormStartPosition.Manual
                lista.ShowInTaskbar = False
                lista.Size = New Size(180, 260)
                Dim pos As Point = PointToScreen(New Point(0, Height))
                Dim area As Rectangle = Screen.FromControl(Me).WorkingArea
                lista.Location = New Point(Math.Max(area.Left, Math.Min(pos.X, area.Right - lista.Width)), Math.Max(area.Top, Math.Min(pos.Y, area.Bottom - lista.Height)))
                colores.Dock = DockStyle.Fill
                colores.DrawMode = DrawMode.OwnerDrawFixed
                For Each k As KnownColor In [Enum].GetValues(GetType(KnownColor))
                    Dim c As Color = Color.FromKnownColor(k)
                    If Not c.IsSystemColor AndAlso c.A = 255 Then colores.Items.Add(c.Name)
                Next
                colores.SelectedItem = mColor.Name
                AddHandler colores.DrawItem, AddressOf DibujarColor
                AddHandler colores.Click, Sub() lista.DialogResult = DialogResult.OK
                AddHandler colores.KeyDown, Sub(s As Object, k As KeyEventArgs)
                                                If k.KeyCode = Keys.Enter Then lista.DialogResult = DialogResult.OK
                                            End Sub
                lista.Controls.Add(colores)
                If lista.ShowDialog(FindForm()) = DialogResult.OK AndAlso colores.SelectedItem IsNot Nothing Then
                    Color = Color.FromName(CStr(colores.SelectedItem))
                End If
            End Using
        End Sub

        Private Sub DibujarColor(ByVal sender As Object, ByVal e As DrawItemEventArgs)
            If e.Index < 0 Then Return
            Dim nombre As String = CStr(CType(sender, ListBox).Items(e.Index))
            e.DrawBackground()
            Using b As New SolidBrush(Color.FromName(nombre))
                e.Graphics.FillRectangle(b, e.Bounds.Left + 2, e.Bounds.Top + 2, 20, e.Bounds.Height - 4)
            End Using
            TextRenderer.DrawText(e.Graphics, nombre, e.Font, New Point(e.Bounds.Left + 26, e.Bounds.Top + 1), e.ForeColor)
        End Sub

    End Class

End Namespace
