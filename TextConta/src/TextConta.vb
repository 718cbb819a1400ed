''' <summary>
''' Caja del número de cuenta contable: niveles de 1, 2, 2, 2 y 3 dígitos separados por ".",
''' según la máscara "#&amp;##&amp;##&amp;##&amp;###".
''' </summary>
Public Class TxtConta
    Inherits MaskedTextBox

    Private Shared ReadOnly Anchos() As Integer = {1, 2, 2, 2, 3}

    ''' <summary>La cuenta con sus niveles separados por ".", p. ej. "1.01.01".</summary>
    Public Property Cuenta() As String = ""
    ''' <summary>Cantidad de niveles que tiene Cuenta.</summary>
    Public Property NivelCuenta() As Long
    ''' <summary>Si es True, SetText vacía la caja antes de escribir la cuenta nueva.</summary>
    Public Property Reset() As Boolean

    ''' <summary>Toma los dígitos de texto ("10101") y escribe la cuenta por niveles ("1.01.01").</summary>
    Public Sub SetText(ByVal texto As String)
        Dim digitos As String = ""
        For Each c As Char In If(texto, "")
            If Char.IsDigit(c) Then digitos &= c
        Next
        If Reset Then MyBase.ResetText() : Reset = False
        Dim niveles As New List(Of String)
        Dim i As Integer = 0
        For Each ancho As Integer In Anchos
            If i >= digitos.Length Then Exit For
            niveles.Add(digitos.Substring(i, Math.Min(ancho, digitos.Length - i)))
            i += ancho
        Next
        Cuenta = String.Join(".", niveles)
        NivelCuenta = niveles.Count
        MyBase.Text = Cuenta
    End Sub
End Class
