' Stand-in for the vbWindowsUI library (flat controls and the VS.NET-style menu image provider),
' for this project: only the members that Seguridad's forms use, on the plain Windows Forms controls.
Imports System.ComponentModel

Namespace vbWindowsUI

    ''' <summary>
    ''' A flat ComboBox. As in .NET, a DataSet can be its DataSource with members that name the
    ''' table ("Table.NOMBRE"); Mono's ComboBox doesn't follow that path, so the table becomes the
    ''' source and the members name its columns.
    ''' </summary>
    Public Class FlatComboBox
        Inherits ComboBox

        Private ajustando As Boolean

        Public Sub New()
            FlatStyle = FlatStyle.Flat
        End Sub

        Protected Overrides Sub OnDataSourceChanged(ByVal e As EventArgs)
            Ajustar()
            MyBase.OnDataSourceChanged(e)
        End Sub

        Protected Overrides Sub OnDisplayMemberChanged(ByVal e As EventArgs)
            Ajustar()
            MyBase.OnDisplayMemberChanged(e)
        End Sub

        Protected Overrides Sub OnValueMemberChanged(ByVal e As EventArgs)
            Ajustar()
            MyBase.OnValueMemberChanged(e)
        End Sub

        Private Sub Ajustar()
            If ajustando Then Return
            ajustando = True
            Try
                Dim ds As DataSet = TryCast(DataSource, DataSet)
                If ds IsNot Nothing Then
                    For Each miembro As String In New String() {DisplayMember, ValueMember}
                        Dim punto As Integer = miembro.IndexOf("."c)
                        If punto > 0 AndAlso ds.Tables.Contains(miembro.Substring(0, punto)) Then
                            ' After this, DataSource reads back as the DataTable and the members
                            ' lose their table prefix. A plain ComboBox keeps the DataSet that was
                            ' set and keeps DisplayMember as "Table.NOMBRE".
                            DataSource = ds.Tables(miembro.Substring(0, punto))
                            Exit For
                        End If
                    Next
                End If
                Dim tabla As DataTable = TryCast(DataSource, DataTable)
                If tabla IsNot Nothing Then
                    If DisplayMember.StartsWith(tabla.TableName & ".") Then DisplayMember = DisplayMember.Substring(tabla.TableName.Length + 1)
                    If ValueMember.StartsWith(tabla.TableName & ".") Then ValueMember = ValueMember.Substring(tabla.TableName.Length + 1)
                End If
            Finally
                ajustando = False
            End Try
        End Sub
    End Class

    Public Class FlatCheckBox
        Inherits CheckBox

        Public Sub New()
            FlatStyle = FlatStyle.Flat
        End Sub
    End Class

    ''' <summary>A single-line text box framed by a line of BorderColor, drawn on its parent.</summary>
    Public Class FlatTextBox
        Inherits TextBox

        Private mBorderColor As Color = SystemColors.ControlDark
        Private mParent As Control

        Public Sub New()
            BorderStyle = BorderStyle.FixedSingle
        End Sub

        Public Property BorderColor() As Color
            Get
                Return mBorderColor
            End Get
            Set(ByVal value As Color)
                mBorderColor = value
                If Parent IsNot Nothing Then Parent.Invalidate(Rectangle.Inflate(Bounds, 2, 2))
            End Set
        End Property

        Protected Overrides Sub OnParentChanged(ByVal e As EventArgs)
            If mParent IsNot Nothing Then RemoveHandler mParent.Paint, AddressOf ParentPaint
            mParent = Parent
            If mParent IsNot Nothing Then AddHandler mParent.Paint, AddressOf ParentPaint
            MyBase.OnParentChanged(e)
        End Sub

        Private Sub ParentPaint(ByVal sender As Object, ByVal e As PaintEventArgs)
            If Not Visible Then Return
            Using p As New Pen(mBorderColor)
                e.Graphics.DrawRectangle(p, Left - 1, Top - 1, Width + 1, Height + 1)
            End Using
        End Sub
    End Class

    ''' <summary>
    ''' Draws the menu items given to SetImageIndex (OwnerDraw items): the image of ImageList at the
    ''' item's index beside its text, separators as a line, and the shortcut at the right.
    ''' </summary>
    Public Class VSNetMenuProvider
        Inherits Component

        Private ReadOnly mIndex As New Dictionary(Of MenuItem, Integer)
        Private Const ImageWidth As Integer = 24

        Public Sub New()
        End Sub

        Public Sub New(ByVal container As IContainer)
            container.Add(Me)
        End Sub

        Public Property ImageList() As ImageList

        Public Sub SetImageIndex(ByVal menuItem As MenuItem, ByVal index As Integer)
            If Not mIndex.ContainsKey(menuItem) Then
                AddHandler menuItem.MeasureItem, AddressOf OnMeasureItem
                AddHandler menuItem.DrawItem, AddressOf OnDrawItem
            End If
            mIndex(menuItem) = index
        End Sub

        ''' <summary>The image of the item; -1 for the copies Mono makes when it merges an MDI child's menu.</summary>
        Private Function Indice(ByVal item As MenuItem) As Integer
            Dim index As Integer
            If mIndex.TryGetValue(item, index) Then Return index
            Return -1
        End Function

        Private Shared Function IsTopLevel(ByVal item As MenuItem) As Boolean
            Return TypeOf item.Parent Is MainMenu
        End Function

        Private Shared Function ShortcutText(ByVal item As MenuItem) As String
            If Not item.ShowShortcut OrElse item.Shortcut = Shortcut.None Then Return ""
            Return TypeDescriptor.GetConverter(GetType(Keys)).ConvertToString(CType(item.Shortcut, Keys))
        End Function

        Private Sub OnMeasureItem(ByVal sender As Object, ByVal e As MeasureItemEventArgs)
            Dim item As MenuItem = CType(sender, MenuItem)
            Dim font As Font = SystemInformation.MenuFont
            Dim textSize As SizeF = e.Graphics.MeasureString(item.Text.Replace("&", ""), font)
            If IsTopLevel(item) Then
                e.ItemWidth = CInt(textSize.Width) + 16 + If(Indice(item) >= 0, ImageWidth, 0)
                e.ItemHeight = SystemInformation.MenuHeight
            ElseIf item.Text = "-" Then
                e.ItemWidth = ImageWidth
                e.ItemHeight = 7
            Else
                Dim shortcutWidth As Single = e.Graphics.MeasureString(ShortcutText(item), font).Width
                e.ItemWidth = ImageWidth + 8 + CInt(textSize.Width + shortcutWidth) + 24
                e.ItemHeight = Math.Max(CInt(textSize.Height) + 6, 22)
            End If
        End Sub

        Private Sub OnDrawItem(ByVal sender As Object, ByVal e As DrawItemEventArgs)
            Dim item As MenuItem = CType(sender, MenuItem)
            Dim g As Graphics = e.Graphics
            Dim r As Rectangle = e.Bounds
            Dim selected As Boolean = (e.State And (DrawItemState.Selected Or DrawItemState.HotLight)) <> 0
            Dim back As Color = If(selected, SystemColors.Highlight, SystemColors.Menu)
            Dim fore As Color = If(Not item.Enabled, SystemColors.GrayText, If(selected, SystemColors.HighlightText, SystemColors.MenuText))

            Using b As New SolidBrush(back)
                g.FillRectangle(b, r)
            End Using
            If item.Text = "-" Then
                g.DrawLine(SystemPens.ControlDark, r.Left + ImageWidth + 4, r.Top + r.Height \ 2, r.Right - 2, r.Top + r.Height \ 2)
                Return
            End If

            Dim textLeft As Integer = r.Left + If(IsTopLevel(item), 6, ImageWidth + 8)
            Dim index As Integer = Indice(item)
            If ImageList IsNot Nothing AndAlso index >= 0 AndAlso index < ImageList.Images.Count Then
                Dim img As Image = ImageList.Images(index)
                g.DrawImage(img, r.Left + 4, r.Top + (r.Height - img.Height) \ 2, img.Width, img.Height)
                If IsTopLevel(item) Then textLeft = r.Left + ImageWidth
            End If

            Using sf As New StringFormat(), b As New SolidBrush(fore)
                sf.HotkeyPrefix = Drawing.Text.HotkeyPrefix.Show
                sf.FormatFlags = StringFormatFlags.NoWrap
                sf.LineAlignment = StringAlignment.Center
                Dim textRect As New RectangleF(textLeft, r.Top, r.Right - textLeft - If(IsTopLevel(item), 0, 8), r.Height)
                g.DrawString(item.Text, SystemInformation.MenuFont, b, textRect, sf)
                sf.Alignment = StringAlignment.Far
                g.DrawString(ShortcutText(item), SystemInformation.MenuFont, b, textRect, sf)
            End Using
        End Sub

    End Class

End Namespace
