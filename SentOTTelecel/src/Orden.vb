Imports System.IO
Imports ExcelDataReader

''' <summary>Órdenes de trabajo: lectura de la planilla Excel que las trae.</summary>
Public Class Orden

    ''' <summary>
    ''' Lee la hoja "hoja" del libro (.xls o .xlsx) en una tabla: la primera fila del rango da los
    ''' nombres de las columnas y cada fila siguiente es una fila de la tabla; una celda vacía
    ''' queda DBNull. rango es "" (toda la hoja) o como "A1:K200".
    ''' </summary>
    Public Function Importar(ByVal libro As Object, ByVal hoja As Object, ByVal rango As Object) As DataTable
        Dim dt As New DataTable(CStr(hoja))
        Dim col1 As Integer = 0, fila1 As Integer = 0, col2 As Integer = Integer.MaxValue, fila2 As Integer = Integer.MaxValue
        Dim partes() As String = CStr(If(rango, "")).Replace("$", "").Split(":"c)
        If partes(0) <> "" Then
            Celda(partes(0), col1, fila1)
            If partes.Length > 1 Then Celda(partes(1), col2, fila2)
        End If
        Using archivo As FileStream = File.Open(CStr(libro), FileMode.Open, FileAccess.Read, FileShare.ReadWrite),
              lector As IExcelDataReader = ExcelReaderFactory.CreateReader(archivo)
            Do Until String.Equals(lector.Name, CStr(hoja), StringComparison.OrdinalIgnoreCase)
                If Not lector.NextResult() Then Throw New ArgumentException("No existe la hoja " & CStr(hoja) & " en " & CStr(libro))
            Loop
            Dim fila As Integer = -1
            While lector.Read()
                fila += 1
                If fila < fila1 Then Continue While
                If fila > fila2 Then Exit While
                Dim ultima As Integer = Math.Min(lector.FieldCount - 1, col2)
                If fila = fila1 Then
                    For c As Integer = col1 To ultima
                        Dim nombre As String = If(lector.GetValue(c), "").ToString
                        If nombre = "" OrElse dt.Columns.Contains(nombre) Then nombre = "F" & (c - col1 + 1)
                        dt.Columns.Add(nombre, GetType(Object))
                    Next
                Else
                    Dim r As DataRow = dt.NewRow()
                    For c As Integer = col1 To Math.Min(ultima, col1 + dt.Columns.Count - 1)
                        r(c - col1) = If(lector.GetValue(c), DBNull.Value)
                    Next
                    dt.Rows.Add(r)
                End If
            End While
        End Using
        Return dt
    End Function

    ''' <summary>"C7" da columna 2 y fila 6, contadas desde 0.</summary>
    Private Shared Sub Celda(ByVal celda As String, ByRef columna As Integer, ByRef fila As Integer)
        columna = 0
        Dim i As Integer = 0
        celda = celda.Trim.ToUpperInvariant
        While i < celda.Length AndAlso Char.IsLetter(celda(i))
            columna = columna * 26 + AscW(celda(i)) - 64
            i += 1
        End While
        columna -= 1
        fila = CInt(celda.Substring(i)) - 1
    End Sub
End Class
