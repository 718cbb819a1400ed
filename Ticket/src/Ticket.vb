Option Strict Off
Option Explicit On

''' <summary>
''' Ticket de venta para la impresora de tickets: se arma por partes (cabecera, detalle y totales)
''' con líneas de LongitudMaxima caracteres y se imprime por System.Drawing.Printing.
''' </summary>
Public Class Ticket

    ''' <summary>
    ''' Header, detail and totals lines are kept in separate lists, so the Agregar methods can be
    ''' called in any order. ImprimirTicket always prints the header first, then the detail, then
    ''' the totals.
    ''' </summary>
    Private cabecera As New List(Of String)
    Private detalle As New List(Of String)
    Private totales As New List(Of String)
    ''' <summary>
    ''' lineas and lineaActual hold the print state shared by ImprimirTicket and ImprimirPagina.
    ''' lineaActual keeps its value between PrintPage events, so each new page starts at the first
    ''' line not yet drawn.
    ''' </summary>
    Private lineas As List(Of String)
    Private lineaActual As Integer

    Public Property LongitudMaxima As Integer = 40
    Public Property LongitudMaximaDescripcion As Integer = 20
    Public Property CaracterParaLineas As String = "-"
    Public Property Margen As Integer = 0
    Public Property NombreFuente As String = "Courier New"
    Public Property TamañoFuente As Single = 8

    Public Sub AgregarCabecera(ByVal linea As String)
        cabecera.Add(Cortar(linea, LongitudMaxima))
    End Sub

    'La última línea de la cabecera va seguida de una línea que la separa del detalle
    Public Sub AgregarCabeceraLinea(ByVal linea As String)
        AgregarCabecera(linea)
        cabecera.Add(Separador())
    End Sub

    'Cantidad, descripción en columnas de LongitudMaximaDescripcion (lo que sobra sigue en otra
    'línea) e importe alineado a la derecha
    Public Sub AgregarDetalle(ByVal cantidad As Object, ByVal descripcion As String, ByVal importe As String)
        Dim texto As String = ("" & descripcion).Trim
        ' The width is at least 1, so Cortar always takes at least one character and the loop
        ' ends. For example, a 45-character description with width 20 is printed as lines of 20,
        ' 20 and 5 characters.
        Dim ancho As Integer = Math.Max(LongitudMaximaDescripcion, 1)
        Dim primera As Boolean = True
        Do
            Dim parte As String = Cortar(texto, ancho)
            texto = texto.Substring(parte.Length).Trim
            If primera Then
                ' The quantity is padded to 7 columns. Continuation lines start with 7 spaces so
                ' the description stays in the same column.
                detalle.Add(Alinear(("" & cantidad).PadRight(7) & parte, importe))
                primera = False
            Else
                detalle.Add(Space(7) & parte)
            End If
        Loop While texto.Length > 0
    End Sub

    'Los totales empiezan debajo de una línea que los separa del detalle
    Public Sub AgregarTotal(ByVal texto As String, ByVal importe As String)
        ' The separator is added only before the first total.
        If totales.Count = 0 Then totales.Add(Separador())
        totales.Add(Alinear(texto, importe))
    End Sub

    Public Function VerificarImpresora(ByVal impresora As String) As Boolean
        ' The third argument of String.Compare makes the name match ignore case.
        For Each nombre As String In PrinterSettings.InstalledPrinters
            If String.Compare(nombre, impresora, True) = 0 Then Return True
        Next
        Return False
    End Function

    Public Sub ImprimirTicket(ByVal impresora As String)
        ' The combined list is rebuilt from the three lists on each call. Because those lists are
        ' never cleared, calling this again prints the same ticket again.
        lineas = New List(Of String)
        lineas.AddRange(cabecera)
        lineas.AddRange(detalle)
        lineas.AddRange(totales)
        lineaActual = 0
        Using documento As New PrintDocument
            documento.PrinterSettings.PrinterName = impresora
            ' StandardPrintController prints without the progress dialog that PrintDocument shows
            ' by default.
            documento.PrintController = New StandardPrintController
            AddHandler documento.PrintPage, AddressOf ImprimirPagina
            documento.Print()
        End Using
    End Sub

    Private Sub ImprimirPagina(ByVal sender As Object, ByVal e As PrintPageEventArgs)
        Using fuente As New Font(NombreFuente, TamañoFuente)
            Dim alto As Single = fuente.GetHeight(e.Graphics)
            Dim y As Single = Margen
            Do While lineaActual < lineas.Count
                ' The y > Margen test puts at least one line on every page, even if a single line
                ' is taller than the page. When a page is full, lineaActual already points to the
                ' next line to print.
                If y > Margen AndAlso y + alto > e.PageBounds.Height Then
                    e.HasMorePages = True
                    Exit Sub
                End If
                e.Graphics.DrawString(lineas(lineaActual), fuente, Brushes.Black, Margen, y)
                y += alto
                lineaActual += 1
            Loop
        End Using
        e.HasMorePages = False
    End Sub

    Private Function Separador() As String
        ' Appending "-" means an empty CaracterParaLineas falls back to "-". Only the first
        ' character is used.
        Return New String(CChar(Left(CaracterParaLineas & "-", 1)), LongitudMaxima)
    End Function

    Private Function Alinear(ByVal texto As String, ByVal importe As String) As String
        importe = ("" & importe).Trim
        texto = Cortar("" & texto, Math.Max(LongitudMaxima - importe.Length - 1, 0))
        ' With LongitudMaxima 40, text "TOTAL" and amount "1234.50", the text is cut to at most 32
        ' characters and 28 spaces are added, giving 40 characters in all.
        Return texto & Space(Math.Max(LongitudMaxima - texto.Length - importe.Length, 1)) & importe
    End Function

    Private Function Cortar(ByVal texto As String, ByVal largo As Integer) As String
        texto = "" & texto
        If texto.Length > largo Then Return texto.Substring(0, largo)
        Return texto
    End Function

End Class
