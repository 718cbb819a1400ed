Imports System.Globalization

''' <summary>
''' Caja de texto para fechas dd/mm/aaaa. Acepta dígitos y "/", completa "ddmmaa" o "ddmmaaaa"
''' al salir, y Mensaje dice "0" si la fecha es válida o está vacía.
''' </summary>
Public Class Fecha
    Inherits TextBox

    Private Shared ReadOnly Formatos() As String = {"d/M/yyyy", "d/M/yy", "ddMMyyyy", "ddMMyy", "d/M/yyyy H:mm:ss", "d/M/yyyy HH:mm:ss"}
    Private Shared ReadOnly Vacia As New Date(1900, 1, 1)

    Private Function Leer(ByRef valor As Date) As Boolean
        Dim t As String = Text.Trim
        Return t <> "" AndAlso (Date.TryParseExact(t, Formatos, CultureInfo.InvariantCulture, DateTimeStyles.None, valor) _
            OrElse Date.TryParse(t, CultureInfo.CurrentCulture, DateTimeStyles.None, valor))
    End Function

    ''' <summary>La fecha escrita como dd/MM/yyyy; vacía si no es una fecha.</summary>
    Public Property FechaCadena() As String
        Get
            Dim d As Date
            If Leer(d) Then Return d.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)
            Return ""
        End Get
        Set(ByVal value As String)
            Text = value
        End Set
    End Property

    ''' <summary>La fecha escrita; 01/01/1900 si no es una fecha.</summary>
    Public Property FechaDate() As Date
        Get
            Dim d As Date
            If Leer(d) Then Return d.Date
            Return Vacia
        End Get
        Set(ByVal value As Date)
            If value > Vacia Then Text = value.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)
        End Set
    End Property

    Public ReadOnly Property Mensaje() As String
        Get
            Dim d As Date
            If Text.Trim = "" OrElse Leer(d) Then Return "0"
            Return "Fecha no válida: " & Text.Trim & ". Ingrese dd/mm/aaaa"
        End Get
    End Property

    Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
        MyBase.OnKeyPress(e)
        If Not (Char.IsDigit(e.KeyChar) OrElse e.KeyChar = "/"c OrElse Char.IsControl(e.KeyChar)) Then e.Handled = True
    End Sub

    Protected Overrides Sub OnValidating(ByVal e As ComponentModel.CancelEventArgs)
        If FechaCadena <> "" Then Text = FechaCadena
        MyBase.OnValidating(e)
    End Sub
End Class
