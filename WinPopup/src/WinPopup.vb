''' <summary>
''' Aviso emergente: título y mensaje. WinPopupAutoShow = True lo muestra; con WinPopupAutoHide se
''' oculta solo a los tres segundos, desvaneciéndose hacia el color de fondo del formulario si
''' WinPopupGosth es True (un paso cada WinPopupGosthSpeed ms). Un clic lo cierra.
''' </summary>
Public Class WinPopup
    Inherits UserControl

    ''' <summary>
    ''' Espera is the delay in ms before hiding or fading begins; Pasos is the number of fade steps,
    ''' so with WinPopupGosthSpeed 25 the fade takes 20 × 25 = 500 ms after the three seconds.
    ''' </summary>
    Private Const Espera As Integer = 3000, Pasos As Integer = 20
    Private ReadOnly lblTitulo As New Label With {.Dock = DockStyle.Top, .Height = 20, .Font = New Font("Tahoma", 8.25!, FontStyle.Bold), .TextAlign = ContentAlignment.MiddleLeft}
    Private ReadOnly lblMensaje As New Label With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter}
    Private WithEvents Reloj As New Timer
    ''' <summary>
    ''' fondo and letra hold the colours from show time, so Restaurar can undo a fade.
    ''' </summary>
    Private _autoShow As Boolean, transcurrido As Integer, fondo, letra As Color

    Public Sub New()
        Controls.Add(lblMensaje)
        Controls.Add(lblTitulo)
        BorderStyle = BorderStyle.FixedSingle
        AddHandler lblTitulo.Click, AddressOf Cerrar
        AddHandler lblMensaje.Click, AddressOf Cerrar
    End Sub

    Public Property WinPopupTitulo() As String
        Get
            Return lblTitulo.Text
        End Get
        Set(ByVal value As String)
            lblTitulo.Text = value
        End Set
    End Property

    Public Property WinPopupMensaje() As String
        Get
            Return lblMensaje.Text
        End Get
        Set(ByVal value As String)
            lblMensaje.Text = value
        End Set
    End Property

    Public Property WinPopupAutoHide() As Boolean
    Public Property WinPopupGosth() As Boolean
    Public Property WinPopupGosthSpeed() As Integer = 25

    Public Property WinPopupAutoShow() As Boolean
        Get
            Return _autoShow
        End Get
        Set(ByVal value As Boolean)
            _autoShow = value
            ' Only True shows the popup, and only at run time; setting False does not hide it.
            If value AndAlso Not DesignMode Then Mostrar()
        End Set
    End Property

    Private Sub Mostrar()
        If Reloj.Enabled Then Restaurar() ' a new notice while the last one fades starts afresh
        fondo = BackColor : letra = ForeColor
        transcurrido = 0
        Visible = True
        BringToFront()
        ' Timer.Interval rejects values below 1, so a zero or negative speed is raised to 1 ms.
        Reloj.Interval = Math.Max(1, WinPopupGosthSpeed)
        Reloj.Start()
    End Sub

    Private Sub Restaurar()
        Reloj.Stop()
        BackColor = fondo : ForeColor = letra
    End Sub

    Private Sub Cerrar(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Click
        If Reloj.Enabled Then Restaurar()
        Visible = False
    End Sub

    Private Sub Reloj_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Reloj.Tick
        ' Without AutoHide the timer stops on its first tick, and the popup stays until it is
        ' clicked.
        If Not WinPopupAutoHide Then Reloj.Stop() : Return
        transcurrido += Reloj.Interval
        If transcurrido < Espera Then Return
        ' With interval 25, paso is 0 at 3000 ms and 19 at 3475 ms; at 3500 ms it reaches Pasos,
        ' so the Else branch closes the popup.
        Dim paso As Integer = (transcurrido - Espera) \ Reloj.Interval
        If WinPopupGosth AndAlso paso < Pasos AndAlso Parent IsNot Nothing Then
            BackColor = Mezcla(fondo, Parent.BackColor, paso / Pasos)
            ForeColor = Mezcla(letra, Parent.BackColor, paso / Pasos)
        Else
            Cerrar(Me, EventArgs.Empty)
        End If
    End Sub

    Private Shared Function Mezcla(ByVal desde As Color, ByVal hasta As Color, ByVal f As Double) As Color
        ' Each channel is blended linearly: R going from 200 to 100 at f 0.5 gives 150. The result
        ' is always opaque.
        Return Color.FromArgb(CInt(desde.R + (CInt(hasta.R) - desde.R) * f), CInt(desde.G + (CInt(hasta.G) - desde.G) * f), CInt(desde.B + (CInt(hasta.B) - desde.B) * f))
    End Function
End Class
