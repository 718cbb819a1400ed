Option Strict Off
Option Explicit On

''' <summary>
''' Caja de texto para importes: TextoSQL muestra el importe con separador de miles y
''' TxtMonedaDecimales decimales, y lo devuelve escrito para una sentencia SQL.
''' </summary>
Public Class TxtMoneda
    Inherits System.Windows.Forms.TextBox

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal container As IContainer)
        Me.New()
        container.Add(Me)
    End Sub

    Public Property TxtMonedaDecimales As Integer

    'Importe que vale la caja cuando su texto no es un número
    Public Property TxtMonedaBase As String = "0"

    Public Function TextoSQL(ByVal texto As String) As String
        Dim importe As Decimal
        If Not Decimal.TryParse(texto, Globalization.NumberStyles.Number, Globalization.CultureInfo.CurrentCulture, importe) Then
            Decimal.TryParse(TxtMonedaBase, Globalization.NumberStyles.Number, Globalization.CultureInfo.CurrentCulture, importe)
        End If
        importe = Math.Round(importe, TxtMonedaDecimales, MidpointRounding.AwayFromZero)
        Me.Text = importe.ToString("N" & TxtMonedaDecimales)
        Return importe.ToString(Globalization.CultureInfo.InvariantCulture)
    End Function

End Class
