' Stand-in for the MetroFramework WinForms UI library, for this project: only the members that
' Seguridad's forms use, on the plain Windows Forms controls.

Namespace MetroFramework

    ''' <summary>
    ''' MetroFramework's MetroColorStyle has many more styles. Only these two exist here, and
    ''' StyleColor paints every style except Purple in Lime's green.
    ''' </summary>
    Public Enum MetroColorStyle
        Lime
        Purple
    End Enum

    Public Enum MetroLinkSize
        Small
        Medium
        Tall
    End Enum

    Public Enum MetroLinkWeight
        Light
        Regular
        Bold
    End Enum

End Namespace

Namespace MetroFramework.Forms

    ''' <summary>A form with an accent stripe along its top edge in the colour of Style.</summary>
    Public Class MetroForm
        Inherits Form

        Private mStyle As MetroColorStyle = MetroColorStyle.Lime

        Public Property Style() As MetroColorStyle
            Get
                Return mStyle
            End Get
            Set(ByVal value As MetroColorStyle)
                mStyle = value
                Invalidate()
            End Set
        End Property

        ''' <summary>Kept for the designers; the plain form draws its background image as the base Form does.</summary>
        Public Property BackMaxSize() As Integer = 0

        ''' <summary>
        ''' Unlike MetroFramework's MetroForm, which is borderless and draws its own title bar, this
        ''' form keeps the standard Windows frame and only paints a 5-pixel stripe.
        ''' </summary>
        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Using b As New SolidBrush(StyleColor(mStyle))
                e.Graphics.FillRectangle(b, 0, 0, ClientSize.Width, 5)
            End Using
        End Sub

        Private Shared Function StyleColor(ByVal s As MetroColorStyle) As Color
            If s = MetroColorStyle.Purple Then Return Color.FromArgb(124, 65, 153)
            Return Color.FromArgb(142, 188, 0)
        End Function

    End Class

End Namespace

Namespace MetroFramework.Controls

    Public Class MetroPanel
        Inherits Panel

        ''' <summary>
        ''' These are only stored: the panel keeps the standard scrollbars, unlike MetroFramework's
        ''' panel, which draws its own themed ones.
        ''' </summary>
        Public Property HorizontalScrollbarBarColor() As Boolean = True
        Public Property HorizontalScrollbarHighlightOnWheel() As Boolean
        Public Property HorizontalScrollbarSize() As Integer = 10
        Public Property VerticalScrollbarBarColor() As Boolean = True
        Public Property VerticalScrollbarHighlightOnWheel() As Boolean
        Public Property VerticalScrollbarSize() As Integer = 10
    End Class

    Public Class MetroLabel
        Inherits Label
    End Class

    ''' <summary>A flat, borderless button drawn like a link.</summary>
    Public Class MetroLink
        Inherits Button

        Private mSize As MetroLinkSize = MetroLinkSize.Small
        Private mWeight As MetroLinkWeight = MetroLinkWeight.Bold

        Public Sub New()
            FlatStyle = FlatStyle.Flat
            FlatAppearance.BorderSize = 0
            Cursor = Cursors.Hand
            ApplyFont()
        End Sub

        Public Property UseCustomBackColor() As Boolean
        Public Property UseCustomForeColor() As Boolean

        Public Property UseSelectable() As Boolean
            Get
                Return GetStyle(ControlStyles.Selectable)
            End Get
            Set(ByVal value As Boolean)
                SetStyle(ControlStyles.Selectable, value)
            End Set
        End Property

        Public Property FontSize() As MetroLinkSize
            Get
                Return mSize
            End Get
            Set(ByVal value As MetroLinkSize)
                mSize = value
                ApplyFont()
            End Set
        End Property

        Public Property FontWeight() As MetroLinkWeight
            Get
                Return mWeight
            End Get
            Set(ByVal value As MetroLinkWeight)
                mWeight = value
                ApplyFont()
            End Set
        End Property

        ' Without UseCustom*Color the link keeps its own colours: text as a link, background
        ' showing its parent.
        Public Overrides Property ForeColor() As Color
            Get
                If UseCustomForeColor Then Return MyBase.ForeColor
                Return SystemColors.HotTrack
            End Get
            Set(ByVal value As Color)
                MyBase.ForeColor = value
            End Set
        End Property

        Public Overrides Property BackColor() As Color
            Get
                If UseCustomBackColor Then Return MyBase.BackColor
                Return Color.Transparent
            End Get
            Set(ByVal value As Color)
                MyBase.BackColor = value
            End Set
        End Property

        Private Sub ApplyFont()
            Dim sizes() As Single = {9.0!, 11.0!, 14.0!}
            Dim style As FontStyle = If(mWeight = MetroLinkWeight.Bold, FontStyle.Bold, FontStyle.Regular)
            Font = New Font(DefaultFont.FontFamily, sizes(mSize), style, GraphicsUnit.Point)
        End Sub

    End Class

End Namespace
