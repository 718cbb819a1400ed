' Builds two printed outputs from the sales database: a cash receipt for one sale, laid out on a
' Ticket object and sent to a named printer, and a DataSet for a stock transfer report. Both
' methods use fields shared across the partial class (the command cmd, the reader dr, the sql
' string, the connection sqlc and the company code empCodigo), and each sets the command text and
' parameters itself before every query. ImprimirTicket reads the company and branch header first,
' then walks the sale's detail rows, adding serial or number text per product line, and finally
' computes totals and change from the accumulated amounts. ImpTransferencia reads XML into the
' DataSet from direccion, then fills its Detalle and Cabecera tables from a single query.
Imports System.Data.SqlClient

Partial Public Class Informes

    ''' <summary>
    ''' ESN, SIMCARD and TARJETAS are product line codes compared with each detail's CODLINEA, while
    ''' CELULAR is a product code compared with CODPRODUCTO. Efectivo is the cash handed over and is
    ''' used only for the cash and change lines, for example lines of 50000 and 30000 with a
    ''' discount of 5000 give a net of 75000, and Efectivo 100000 gives change 25000.
    ''' </summary>
    Public Sub ImprimirTicket(NombreImpresora As String, Codventa As Long, Codsucursal As Long, Efectivo As Decimal, Descobrador As String, TARJETAS As Long, ESN As Long, SIMCARD As Long, CELULAR As Long, candecimales As Integer)
        Dim t As New Ticket.Ticket
        Dim sqlclocal As New SqlConnection
        Dim Total As New TxtMoneda.TxtMoneda
        Dim Lote As New TxtMoneda.TxtMoneda
        Dim Descuentos As New TxtMoneda.TxtMoneda

        ' Any nonzero value becomes 2, so 3 prints with two decimals and 0 stays 0.
        If candecimales <> 0 Then
            candecimales = 2
        End If
        Total.TxtMonedaDecimales = candecimales
        Lote.TxtMonedaDecimales = candecimales
        Descuentos.TxtMonedaDecimales = candecimales

        ' The ticket is 70 characters wide with a 23 character description column.
        t.LongitudMaxima = 70
        t.LongitudMaximaDescripcion = 23
        t.CaracterParaLineas = "-"
        t.Margen = 0
        t.NombreFuente = "Font Arial"
        t.TamañoFuente = 8

        ' Two connections are opened because dr keeps sqlc busy with the sale rows while ESNCMD
        ' runs the nested serial queries on sqlclocal.
        ser.Abrir(sqlclocal)
        ser.Abrir(sqlc)

        sql = ""
        Try
            sql = "SELECT RTRIM(E.NOMFANTASIA) AS NOMFANTASIA, ISNULL(RTRIM(E.RUCCONTRIBUYENTE),'') AS RUC, " &
                  "ISNULL(RTRIM(S.DIRECCION),'') AS DIRECCION, RTRIM(E.TELEFONO) AS TELEFONO   " &
                  "FROM EMPRESA E, SUCURSAL S WHERE E.CODEMPRESA =  @empCodigo AND S.CODSUCURSAL = @codsucursal" &
                  " AND S.CODEMPRESA = E.CODEMPRESA "
            cmd.Connection = sqlc
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@empCodigo", empCodigo)
            cmd.Parameters.AddWithValue("@codsucursal", Codsucursal)
            dr = cmd.ExecuteReader
            ' Each matching row adds three header lines; if no row matches, no company header is
            ' printed.
            Do While dr.Read
                t.AgregarCabecera(dr.Item("NOMFANTASIA"))
                t.AgregarCabecera("RUC : " & dr.Item("RUC"))
                t.AgregarCabecera(dr.Item("DIRECCION") & " Tel. " & dr.Item("TELEFONO"))
            Loop
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ' The reader must be closed here because dr is reused for the sale query on the same
            ' command.
            If dr IsNot Nothing Then dr.Close()

        End Try

        Dim totalitems As Long = 0
        Dim Totaltoa As Decimal = 0
        Dim numventa As String
        Dim ESNCMD As New SqlCommand
        Dim Items As String = ""
        Dim cliente As String = ""
        Dim razonsocial As String
        Dim cedula As String
        Dim sucursal As String
        Dim fecha As String
        Dim cadena As String = ""
        ESNCMD.Connection = sqlclocal
        Try
            sql = ""
            ' One row comes back per sale detail line, and the sale-level fields (discount,
            ' number, client, branch, date) repeat on every row. TOTAL is quantity times gross
            ' price, and DESCRIPCION ends with the product's IVA rate as a percentage.
            sql = "SELECT V.CODVENTA AS CODVENTA, V.TOTALDESCUENTO AS DESCUENTO, VD.CANTIDADVENTA AS CANTIDAD, " &
                  "RTRIM(P.DESPRODUCTO) + ' ' + LTRIM(STR(IVA,18,0)) + '%' AS DESCRIPCION," &
                  "VD.PRECIOVENTABRUTO AS PRECIO, VD.CANTIDADVENTA * VD.PRECIOVENTABRUTO AS TOTAL, " &
                  "CONVERT(VARCHAR(10),V.FECHAVENTA,103) AS FECHA, V.NUMVENTATIMBRADO AS NUMVENTA, " &
                  "ISNULL(RTRIM(VD.NUMCELULAR),'') AS NUMCELULAR, RTRIM(CL.NUMCLIENTE) AS NUMCLIENTE, " &
                  "RTRIM(CL.APELLIDO) + ' ' + RTRIM(CL.NOMBRE) AS CLIENTE, ISNULL(RTRIM(CL.NUMCEDULA),'') AS CEDULA, " &
                  "ISNULL(RTRIM(CL.RUC),'') AS RUC, P.CODLINEA AS CODLINEA, P.CODPRODUCTO AS CODPRODUCTO, " &
                  " RTRIM(S.DESSUCURSAL) AS SUCURSAL FROM VENTAS V INNER JOIN " &
                  " VENTASDETALLE VD ON V.CODVENTA = VD.CODVENTA INNER JOIN " &
                  "PRODUCTOS P ON VD.CODPRODUCTO = P.CODPRODUCTO INNER JOIN " &
                  "CLIENTES CL ON V.CODCLIENTE = CL.CODCLIENTE INNER JOIN " &
                  "SUCURSAL S ON V.CODSUCURSAL = S.CODSUCURSAL WHERE V.CODVENTA = @codventa"

            ' cmd still holds the sqlc connection set for the header query.
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@codventa", Codventa)
            dr = cmd.ExecuteReader
            totalitems = 0
            Do While dr.Read
                totalitems = totalitems + 1
                Total.Text = dr.Item("TOTAL")
                Total.TextoSQL(Total.Text)
                ' Totaltoa is the subtotal of all line totals before the sale discount.
                Totaltoa = Totaltoa + CDbl(Total.Text)
                Descuentos.Text = dr.Item("DESCUENTO")
                ' These sale-level values are overwritten on every row, so the header later uses
                ' the last row's copy.
                numventa = dr.Item("NUMVENTA")
                cliente = dr.Item("CLIENTE") & "  " & dr.Item("NUMCLIENTE")
                razonsocial = dr.Item("RUC")
                cedula = dr.Item("CEDULA")
                sucursal = dr.Item("SUCURSAL")
                Items = dr.Item("DESCRIPCION")
                fecha = dr.Item("FECHA")
                ' cadenaIMEI collects the serial or number text that is appended to this line's
                ' description; the value "0" means nothing is appended.
                Dim cadenaIMEI As String = ""


                ' For the ESN line, each equipment serial linked to this sale and product is
                ' listed as "ESN : a - b - ". If the query fails before the label is set, the
                ' value stays "0" and nothing is appended.
                If ESN = dr.Item("CODLINEA") Then
                    cadenaIMEI = "0"
                    sql = ""
                    sql = " SELECT E.ESN AS ESN " +
                          "FROM VENTASSUBDETALLE VSD " +
                          " INNER JOIN EQUIPOSSTOCK E ON VSD.CODEQUIPO = E.CODEQUIPO " +
                          " WHERE VSD.CODVENTA = @codventa AND VSD.CODPRODUCTO = @codproducto "
                    Dim rESN As SqlDataReader
                    Try
                        ESNCMD.CommandText = sql
                        ESNCMD.Parameters.Clear()
                        ESNCMD.Parameters.AddWithValue("@codventa", dr.Item("CODVENTA"))
                        ESNCMD.Parameters.AddWithValue("@codproducto", dr.Item("CODPRODUCTO"))
                        rESN = ESNCMD.ExecuteReader
                        cadenaIMEI = "ESN : "
                        Do While rESN.Read
                            cadenaIMEI = cadenaIMEI & rESN.Item("ESN") & " - "
                        Loop
                    Catch ex As Exception
                        MsgBox(ex.ToString)
                    Finally
                        rESN.Close()
                    End Try
                End If

                ' For the SIMCARD line, each SIM number is appended, followed by "=" and its phone
                ' number when that is not empty; entries are joined with no separator.
                If SIMCARD = dr.Item("CODLINEA") Then
                    cadenaIMEI = "SIMCARD : "
                    sql = ""
                    sql = " SELECT E.NUMSINCARD AS NUMSIMCARD,ISNULL(E.NUMCELULAR,'') AS NUMCELULAR " +
                          "FROM VENTASSUBDETALLE VSD " +
                          " INNER JOIN SIMCCARDSTOCK E ON VSD.CODSIMCARD = E.CODSIMCARD " +
                          " WHERE VSD.CODVENTA = @codventa AND VSD.CODPRODUCTO = @codproducto "
                    Dim rESN As SqlDataReader
                    Try
                        ESNCMD.CommandText = sql
                        ESNCMD.Parameters.Clear()
                        ESNCMD.Parameters.AddWithValue("@codventa", dr.Item("CODVENTA"))
                        ESNCMD.Parameters.AddWithValue("@codproducto", dr.Item("CODPRODUCTO"))
                        rESN = ESNCMD.ExecuteReader
                        Do While rESN.Read
                            If Not rESN.Item("NUMCELULAR") = "" Then
                                cadenaIMEI = cadenaIMEI & rESN.Item("NUMSIMCARD") & "=" & rESN.Item("NUMCELULAR")
                            Else
                                cadenaIMEI = cadenaIMEI & rESN.Item("NUMSIMCARD")
                            End If

                        Loop
                    Catch ex As Exception
                        MsgBox(ex.ToString)
                    Finally
                        rESN.Close()
                    End Try
                End If

                ' For the TARJETAS line, except the CELULAR product, the TPY numbers are listed in
                ' ascending order, each followed by " - ".
                If TARJETAS = dr.Item("CODLINEA") And dr.Item("CODPRODUCTO") <> CELULAR Then
                    sql = ""
                    sql = "SELECT T.NUMPTY AS NUMTPY FROM VENTASSUBDETALLE VS, TPYSTOCK T WHERE VS.CODVENTA = @codventa And VS.CODPRODUCTO = @codproducto " +
                          "AND VS.CODTPY = T.CODTPY ORDER BY NUMTPY "
                    Dim rTPY As SqlDataReader
                    Try
                        ESNCMD.CommandText = sql
                        ESNCMD.Parameters.Clear()
                        ESNCMD.Parameters.AddWithValue("@codventa", dr.Item("CODVENTA"))
                        ESNCMD.Parameters.AddWithValue("@codproducto", dr.Item("CODPRODUCTO"))
                        rTPY = ESNCMD.ExecuteReader
                        cadenaIMEI = "TPY Nº "
                        Do While rTPY.Read
                            cadenaIMEI = cadenaIMEI & rTPY.Item("NUMTPY") & " - "

                        Loop
                    Catch ex As Exception
                        MsgBox(ex.ToString)
                    Finally
                        rTPY.Close()
                    End Try
                End If
                ' The CELULAR product appends the detail's phone number after any text built
                ' above.
                If dr.Item("CODPRODUCTO") = CELULAR Then
                    cadenaIMEI = cadenaIMEI & " " & dr.Item("NUMCELULAR")
                End If

                If Not cadenaIMEI = "0" Then
                    Items = Items & " " & cadenaIMEI
                End If
                ' Lote is scratch space here for the quantity and is reused later for the change.
                Lote.Text = dr.Item("CANTIDAD")
                Lote.TextoSQL(Lote.Text)
                ' The quantity is rounded to two decimals, and the amount printed is the formatted
                ' line total.
                t.AgregarDetalle(Math.Round(dr.Item("CANTIDAD"), 2), Items, Total.Text)
            Loop

        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ' Parameters are cleared and dr is closed even after a failure, so later use of cmd
            ' starts clean.
            cmd.Parameters.Clear()
            If dr IsNot Nothing Then dr.Close()
        End Try
        ' These lines use the last detail row's values and are added after the company header
        ' lines.
        t.AgregarCabecera("Sucursal " & sucursal)
        t.AgregarCabecera("*** I.V.A. INCLUIDO ***")
        t.AgregarCabecera("Cliente : " & cliente)
        'debe tener Razon social o C.I.
        If razonsocial.Trim = "" Then
            t.AgregarCabeceraLinea("C.I. : " & cedula)
        Else
            t.AgregarCabeceraLinea("RUC : " & razonsocial)

        End If

        ' The item count is the number of detail rows, not the sum of quantities.
        t.AgregarTotal("Cantidad de Items  ", totalitems)
        ' Sub Total and Descuento lines appear only when the sale has a positive discount.
        ' Totaltoa is reassigned from the formatted text, so the net below starts from the
        ' subtotal as printed.
        If CDec(Descuentos.Text) > 0 Then
            Total.Text = CStr(Totaltoa)
            Total.TextoSQL(Total.Text)
            Totaltoa = Total.Text
            t.AgregarTotal("Sub Total ", Total.Text)
            Descuentos.TextoSQL(Descuentos.Text)
            t.AgregarTotal("Descuento ", "-" & Descuentos.Text)
        End If
        ' Net to pay is the subtotal minus the sale discount.
        Total.Text = CStr(Totaltoa)
        Total.Text = CStr(CDec(Total.Text) - CDec(Descuentos.Text))
        Total.TextoSQL(Total.Text)
        t.AgregarTotal("NETO A PAGAR ", Total.Text)
        Total.Text = CStr(Efectivo)
        Total.TextoSQL(Total.Text)
        t.AgregarTotal("Total Efectivo ", Total.Text)
        ' The net is recomputed because Total was overwritten with the cash amount just above.
        Total.Text = CStr(Totaltoa)
        Total.Text = CStr(CDec(Total.Text) - CDec(Descuentos.Text))
        Total.TextoSQL(Total.Text)

        ' Change is cash minus net, so cash below the net gives a negative change line.
        Lote.Text = CStr(Efectivo)
        Lote.TextoSQL(Lote.Text)
        Lote.Text = CStr(CDec(Lote.Text) - CDec(Total.Text))
        Lote.TextoSQL(Lote.Text)
        t.AgregarTotal("Cambio ", Lote.Text)
        t.AgregarTotal("", "")
        t.AgregarTotal("FECHA       HORA   TICKET", "CAJERO")
        ' The date comes from the sale, but the time is the current clock time when the ticket is
        ' built.
        t.AgregarTotal(CDate(fecha).ToShortDateString & " " & Now.ToShortTimeString & " " & numventa, Descobrador)
        t.AgregarTotal("", "")
        t.AgregarTotal("<<<MUCHAS GRACIAS POR SU COMPRA>>>", "")
        ' Nine blank lines, for i from 0 to 8, pad the end of the ticket.
        For i As Long = 0 To 8
            t.AgregarTotal("", "")
        Next
        Dim impresoraOKeNo As Boolean
        ' Printing happens only when VerificarImpresora returns True; otherwise the built ticket
        ' is discarded without a message.
        impresoraOKeNo = t.VerificarImpresora(NombreImpresora)
        If impresoraOKeNo = True Then
            t.ImprimirTicket(NombreImpresora)
        End If


    End Sub


    ''' <summary>
    ''' Fills the Detalle and Cabecera tables with one transfer of the current company. Errors from
    ''' ReadXml or from opening the connection propagate, while an error during reading is shown and
    ''' the DataSet is returned empty.
    ''' </summary>
    Public Function ImpTransferencia(ByVal codtransferencia As Long, canDecimales As Integer) As DataSet
        ' Clearing first removes rows from any earlier report before the XML is read again.
        ds.Clear()
        sql = ""
        ' One row is returned per transfer detail line, ordered by line number, and only for the
        ' current company. The branch table is joined twice, once for the origin and once for the
        ' destination, and TOTALCOSTO is last cost times quantity with nulls counted as 0.
        sql = " SELECT " +
              " T.CODTRANSFERENCIA AS CODTRANSFERENCIA, " +
              " CONVERT(VARCHAR(10),T.FECHATRANSFERENCIA,103) AS FECHATRANSFERENCIA, " +
              " RTRIM(T.NUMTRANSFERENCIA) AS NUMTRANSFERENCIA, " +
              " RTRIM(S.NUMSUCURSAL) AS NUMSUCURSALORIGEN, " +
              " RTRIM(S.DESSUCURSAL) AS DESSUCURSALORIGEN, " +
              " RTRIM(SU.NUMSUCURSAL) AS NUMSUCURSALDESTINO, " +
              " RTRIM(SU.DESSUCURSAL) AS DESSUCURSALDESTINO, " +
              " RTRIM(TC.NUMTIPOCOMPRO) AS NUMTIPOCOMPRO, " +
              " RTRIM(TC.DESCOMPROBANTE) AS DESCOMPROBANTE, " +
              " ISNULL(TD.CANTIDADTRANFERENCIA ,0) AS CANTIDADTRANFERENCIA, " +
              " ISNULL(TD.COSTOPROMEDIO,0) AS COSTOPROMEDIO, " +
              " ISNULL(TD.COSTOULTIMO,0), " +
              " P.CODPRODUCTO AS CODPRODUCTO , " +
              " RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, " +
              " RTRIM(P.DESPRODUCTO) AS DESPRODUCTO, " +
              " P.CODLINEA AS CODLINEA, " +
              " ISNULL(TD.COSTOULTIMO,0) AS COSTOULTIMO, " +
              " (ISNULL(TD.COSTOULTIMO,0) * ISNULL(TD.CANTIDADTRANFERENCIA,0)) AS TOTALCOSTO, " +
              " ISNULL(RTRIM(T.OBSERVACION),'') AS OBSERVACION " +
              " FROM TRANFERENCIA T " +
              " INNER JOIN SUCURSAL S ON T.CODSUCURSAL = S.CODSUCURSAL " +
              " INNER JOIN SUCURSAL SU ON T.SUCURSALDESTINO = SU.CODSUCURSAL " +
              " INNER JOIN TIPOCOMPROBANTE TC ON TC.CODCOMPROBANTE = T.CODCOMPROBANTE " +
              " INNER JOIN TRANSFERENCIASDETALLE TD ON TD.CODTRANSFERENCIA=T.CODTRANSFERENCIA " +
              " INNER JOIN PRODUCTOS P ON P.CODPRODUCTO=TD.CODPRODUCTO " +
              " WHERE T.CODTRANSFERENCIA = @codtransferencia AND T.CODEMPRESA = @empCodigo " +
              " ORDER BY TD.LINEANUMERO "


        Dim fecha, numTransferencia, tipoMovimiento, sucursalorigen, sucursaldestino As String
        Dim observacion As String
        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@codtransferencia", codtransferencia)
            cmd.Parameters.AddWithValue("@empCodigo", empCodigo)
            dr = cmd.ExecuteReader
            Try
                Do While dr.Read
                    ' Each detail becomes a Detalle row, while the header values are taken again
                    ' from every row, so the last one wins.
                    row = ds.Tables("Detalle").NewRow
                    fecha = dr.Item("FECHATRANSFERENCIA")
                    numTransferencia = dr.Item("NUMTRANSFERENCIA")
                    tipoMovimiento = dr.Item("DESCOMPROBANTE")
                    sucursalorigen = dr.Item("DESSUCURSALORIGEN")
                    sucursaldestino = dr.Item("DESSUCURSALDESTINO")
                    observacion = dr.Item("OBSERVACION")
                    row.Item("Campo8") = dr.Item("CODIGOBARRA")
                    row.Item("Campo9") = dr.Item("DESPRODUCTO")
                    row.Item("Numero2") = dr.Item("CANTIDADTRANFERENCIA")
                    row.Item("Numero3") = dr.Item("COSTOULTIMO")
                    ' The total cost is rounded to canDecimales, for example 3 units at 1234.567
                    ' give 3703.701, which becomes 3703.70 with 2 decimals.
                    row.Item("Numero5") = Math.Round(dr.Item("TOTALCOSTO"), canDecimales)

                    ds.Tables("Detalle").Rows.Add(row)
                Loop

                ' A single Cabecera row is added after all detail rows, holding the values from
                ' the last row read.
                row = ds.Tables("Cabecera").NewRow
                row.Item("Campo1") = empDescripcion
                row.Item("Campo4") = sucursalorigen
                row.Item("Campo5") = sucursaldestino
                row.Item("Numero7") = numTransferencia
                row.Item("Campo3") = fecha
                row.Item("Campo6") = tipoMovimiento
                row.Item("Campo2") = observacion
                ds.Tables("Cabecera").Rows.Add(row)
            Catch ex As Exception
                MsgBox(ex.ToString)
                ds.Clear()
            Finally
                dr.Close()
                ser.Cerrar(sqlc)
            End Try
        Finally
            ' The outer block clears the parameters and closes sqlc even when ReadXml or opening
            ' the connection throws.
            cmd.Parameters.Clear()
            ser.Cerrar(sqlc)
        End Try
        Return ds


    End Function


End Class
