' Builds the print dataset for one customer return. It reloads a dataset from the XML at
' direccion, reads every line of the return with one joined query, and fills a Detalle table plus
' a single Cabecera row. Each detail line is priced after its percentage discount and placed in
' the exempt, 5% or 10% column by its IVA rate, while running totals per rate feed the header. The
' header also gets the date in words, customer data, a VAT split matched to the stored VAT total,
' and the total spelled out. The dataset, connection, command, reader and row are class-level
' fields, so each call replaces the previous dataset contents.
Imports BD
Imports System.Data.SqlClient
Imports Ticket.Ticket
Imports Funcion.Funcion
Imports TxtMoneda.NumerosaLetras
Imports System
Partial Public Class Informes

#Region "DEVOLUCION CLIENTES"

    ''' <summary>
    ''' Returns the ds field itself. candecimales sets the rounding for discounts, unit prices and
    ''' VAT, and is also stored in the header row.
    ''' </summary>
    Public Function ImpDevolucionBonita(ByVal coddevolucion As Long, ByVal candecimales As Integer) As DataSet

        ' Clearing first removes rows left by an earlier call before ReadXml loads the Detalle and
        ' Cabecera tables again. ReadXml runs outside the Try, so a missing or bad file raises to
        ' the caller instead of showing a message box.
        ds.Clear()
        ds.ReadXml(direccion)

        Dim fecha, numdevolucion, cliente, codcliente, direccionCliente, telefono As String
        Dim ruc, numventa, descomprobante, suc As String
        Dim subtotal, descuento, ivatotal, total As Decimal
        Dim fechadoc As Date
        Dim toTOTALexenta, toTOTALdescexe, toTOTALdesc5, toTOTALdesc10 As Decimal
        Dim toTOTALgravada5, toTOTALgravada10 As Decimal
        Dim toIVA5, toIVA10 As Decimal
        Dim moneda As String
        Dim cbarra, producto As String
        Dim totaldesc, Numero4 As Decimal
        Dim ii, leyo, i As Integer
        Dim porcentaje, pdesc, iva5_, iva10_, Pprecio_, iva5dec, iva10dec As Decimal
        ' toIVA5 and toIVA10 are not set here and start at zero as Decimal locals.
        leyo = 0
        toTOTALdescexe = 0
        toTOTALdesc5 = 0
        toTOTALdesc10 = 0
        toTOTALexenta = 0
        toTOTALgravada5 = 0
        toTOTALgravada10 = 0
        Pprecio_ = 0
        Numero4 = 0
        iva10_ = 0
        iva5_ = 0
        descuento = 0
        totaldesc = 0


        sql = ""
        ' Returns one row per detail line, ordered by line number, with the header, customer and
        ' currency values repeated on each row. The inner joins mean a return with no matching
        ' branch, voucher type, client, product or currency yields no rows. The left join to
        ' VENTAS keeps returns without a sale, giving NUMVENTA as an empty string.
        sql = "SELECT RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, " _
           & " RTRIM(TC.NUMTIPOCOMPRO) AS NUMTIPOCOMPRO, RTRIM(TC.DESCOMPROBANTE) AS DESCOMPROBANTE, " _
           & " RTRIM(D.NUMDEVOLUCION) AS NUMDEVOLUCION, ISNULL(RTRIM(V.NUMVENTA),'') AS NUMVENTA, " _
           & " CONVERT(VARCHAR(10), D.FECHADEVOLUCION,103) AS FECHADEVOLUCION, " _
           & " RTRIM(C.NUMCLIENTE) AS NUMCLIENTE, RTRIM(C.APELLIDO) + ' ' + RTRIM(C.NOMBRE) AS CLIENTES, " _
           & " RTRIM(C.TELEFONO) AS TELEFONO, RTRIM(C.RUC) AS RUC, " _
           & " RTRIM(PR.CODIGOBARRA) AS CODIGOBARRA, RTRIM(PR.DESPRODUCTO) AS DESPRODUCTO, " _
           & " DD.CANTIDADDEVUELTA AS CANTIDADDEVUELTA, " _
           & " DD.PRECIONETO AS PRECIONETO, DD.PRECIOBRUTO AS PRECIOVENTABRUTO, " _
           & " DD.CANTIDADDEVUELTA * DD.PRECIOBRUTO AS TOTALDEVOLUCION, DD.IVA, DD.[DESC], " _
           & " D.TOTALEXENTA + D.TOTALGRAVADA + D.TOTALIVA - D.TOTALDESCUENTO AS SUBTOTAL, " _
           & " D.TOTALDESCUENTO AS TOTALDESCUENTO, ISNULL(RTRIM(M.SIMBOLO),'') AS MONEDA, " _
           & " D.TOTALIVA AS TOTALIVA, " _
           & " D.TOTALDEVOLUCION AS TOTALGENERAL, ISNULL(RTRIM(C.DIRECCION),'') AS DIRECCION, ISNULL(D.PORCENTAJEDESCUENTO,0) AS PORCENTAJE " _
           & " FROM DEVOLUCION D INNER JOIN SUCURSAL S ON D.CODSUCURSAL = S.CODSUCURSAL " _
           & " INNER JOIN TIPOCOMPROBANTE TC ON D.CODCOMPROBANTE = TC.CODCOMPROBANTE " _
           & " INNER JOIN CLIENTES C ON D.CODCLIENTE = C.CODCLIENTE " _
           & " INNER JOIN DEVOLUCIONDETALLE DD ON D.CODDEVOLUCION = DD.CODDEVOLUCION " _
           & " INNER JOIN PRODUCTOS PR ON DD.CODPRODUCTO = PR.CODPRODUCTO " _
           & " INNER JOIN MONEDA M ON D.CODMONEDA = M.CODMONEDA " _
           & " LEFT OUTER JOIN VENTAS V ON D.CODVENTA = V.CODVENTA " _
           & " WHERE D.CODDEVOLUCION = @CODDEVOLUCION " _
           & " ORDER BY DD.LINEANUMERO"


        Try
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@CODDEVOLUCION", coddevolucion)
            dr = cmd.ExecuteReader()
            leyo = 0

            ' The header variables are reassigned on every row, and all rows come from the same
            ' return, so the last row's values are the ones used for Cabecera.
            While dr.Read()
                row = ds.Tables("Detalle").NewRow
                leyo += 1
                fecha = dr("FECHADEVOLUCION")
                numdevolucion = dr("NUMDEVOLUCION")
                descomprobante = dr("DESCOMPROBANTE")
                suc = dr("DESSUCURSAL")
                codcliente = dr("NUMCLIENTE")
                cliente = dr("CLIENTES")
                subtotal = dr("SUBTOTAL")
                ivatotal = dr("TOTALIVA")
                descuento = dr("TOTALDESCUENTO")
                total = dr("TOTALGENERAL")
                moneda = dr("MONEDA")
                telefono = dr("TELEFONO")
                direccionCliente = dr("DIRECCION")
                ruc = dr("RUC")
                numventa = dr("NUMVENTA")
                porcentaje = dr("PORCENTAJE")

                row.Item("Campo8") = dr("CODIGOBARRA")
                row.Item("Campo9") = dr("DESPRODUCTO")
                row.Item("Numero2") = dr("CANTIDADDEVUELTA")
                row.Item("Numero3") = dr("PRECIONETO")
                row.Item("Numero5") = dr("TOTALDEVOLUCION")


                ' The rate picks the column: 0 is exempt, 10 is the 10% column, and any other
                ' value goes to the 5% branch. Each branch sets Numero2, Numero3 and Numero5
                ' again. Example with candecimales 0, gross price 100, DESC 10 and quantity 3: the
                ' discount is round(100*10/100*3) = 30, Numero1 is 90, and the line amount 300 -
                ' 30 = 270 goes in that rate's column.
                If dr("IVA") = 0 Then
                    toTOTALdescexe = toTOTALdescexe + Math.Round((((dr("PRECIOVENTABRUTO") * dr("DESC")) / 100) * dr("CANTIDADDEVUELTA")), candecimales)
                    totaldesc = Math.Round((((dr("PRECIOVENTABRUTO") * dr("DESC")) / 100) * dr("CANTIDADDEVUELTA")), candecimales)
                    row.Item("Numero1") = Math.Round((dr("PRECIOVENTABRUTO") - ((dr("PRECIOVENTABRUTO") * dr("DESC")) / 100)), candecimales)
                    row.Item("Numero2") = ((dr("PRECIOVENTABRUTO") * dr("CANTIDADDEVUELTA")) - totaldesc)
                    Numero4 = Numero4 + ((dr("PRECIOVENTABRUTO") * dr("CANTIDADDEVUELTA")) - totaldesc)
                    row.Item("Numero3") = 0
                    row.Item("Numero5") = 0

                ElseIf dr("IVA") = 10 Then
                    ' The discounted, tax-inclusive line amount is added to toTOTALgravada10 for
                    ' the VAT split, and the same amount to toIVA10, which becomes header Numero1.
                    toTOTALdesc10 = toTOTALdesc10 + Math.Round((((dr("PRECIOVENTABRUTO") * dr("DESC")) / 100) * dr("CANTIDADDEVUELTA")), candecimales)
                    totaldesc = Math.Round((((dr("PRECIOVENTABRUTO") * dr("DESC")) / 100) * dr("CANTIDADDEVUELTA")), candecimales)
                    toTOTALgravada10 = toTOTALgravada10 + (dr("PRECIOVENTABRUTO") * dr("CANTIDADDEVUELTA")) - totaldesc
                    row.Item("Numero1") = Math.Round((dr("PRECIOVENTABRUTO") - ((dr("PRECIOVENTABRUTO") * dr("DESC")) / 100)), candecimales)
                    row.Item("Numero2") = 0
                    row.Item("Numero3") = 0
                    row.Item("Numero5") = ((dr("PRECIOVENTABRUTO") * dr("CANTIDADDEVUELTA")) - totaldesc)
                    toIVA10 = toIVA10 + ((dr("PRECIOVENTABRUTO") * dr("CANTIDADDEVUELTA")) - totaldesc)
                    totaldesc = 0

                Else
                    ' Same steps as the 10% branch, but the totals go to toTOTALgravada5 and
                    ' toIVA5 and the line amount to Numero3.
                    toTOTALdesc5 = toTOTALdesc5 + Math.Round((((dr("PRECIOVENTABRUTO") * dr("DESC")) / 100) * dr("CANTIDADDEVUELTA")), candecimales)
                    totaldesc = Math.Round((((dr("PRECIOVENTABRUTO") * dr("DESC")) / 100) * dr("CANTIDADDEVUELTA")), candecimales)
                    toTOTALgravada5 = toTOTALgravada5 + (dr("PRECIOVENTABRUTO") * dr("CANTIDADDEVUELTA")) - totaldesc
                    row.Item("Numero1") = Math.Round((dr("PRECIOVENTABRUTO") - ((dr("PRECIOVENTABRUTO") * dr("DESC")) / 100)), candecimales)
                    row.Item("Numero3") = ((dr("PRECIOVENTABRUTO") * dr("CANTIDADDEVUELTA")) - totaldesc)
                    row.Item("Numero2") = 0
                    row.Item("Numero5") = 0
                    toIVA5 = toIVA5 + ((dr("PRECIOVENTABRUTO") * dr("CANTIDADDEVUELTA")) - totaldesc)

                    totaldesc = 0
                End If


                ds.Tables("Detalle").Rows.Add(row)
            End While

            ' Blank rows are only added when the return has at least one line. The loop runs from
            ' leyo to 13, so it adds 14 - leyo rows. For example, 5 lines get 9 blanks, making 14
            ' rows. Exactly 13 lines get one.
            If dr.HasRows = True Then

                If leyo < 14 Then

                    i = leyo

                    For ii = i To 13

                        row = ds.Tables("Detalle").NewRow

                        row.Item("Numero1") = 0
                        row.Item("Numero3") = 0
                        row.Item("Numero2") = 0
                        row.Item("Numero5") = 0

                        ds.Tables("Detalle").Rows.Add(row)

                    Next

                End If

            End If

            ' When the return has no lines, fecha is still Nothing, so ParseExact below throws,
            ' the Catch clears the dataset, and no Cabecera row is produced.
            row = ds.Tables("Cabecera").NewRow
            row.Item("Campo1") = empDescripcion
            row.Item("Numero5") = candecimales

            ' The date text is dd/mm/yyyy (CONVERT style 103). It is parsed with that exact
            ' pattern.
            fechadoc = Date.ParseExact(fecha, "dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture)
            ' Writes the day, DE, the month text from textomes in upper case, DE, and the year.
            row.Item("Campo3") = CStr(fechadoc.Day) & " DE " & textomes(fechadoc.Month).ToUpper & " DE " & CStr(fechadoc.Year)

            row.Item("Campo7") = cliente
            row.Item("Campo4") = ruc
            row.Item("Campo2") = telefono
            row.Item("Campo6") = direccionCliente
            row.Item("Campo8") = numdevolucion
            row.Item("Numero4") = Numero4
            row.Item("Numero2") = toIVA5
            row.Item("Numero1") = toIVA10
            row.Item("Numero6") = total
            ' Both rate totals include VAT, so dividing by 1.05 or 1.1 gives the base, and taking
            ' 5% or 10% of that gives the tax: 1050 gives 50 and 1100 gives 100.
            iva5dec = CDec(Math.Round((((toTOTALgravada5 / 1.05) * 5) / 100), candecimales))
            iva10dec = CDec(Math.Round((((toTOTALgravada10 / 1.1) * 10) / 100), candecimales))

            ' After rounding, the two computed amounts can differ from the stored TOTALIVA. When
            ' both rates are present, the difference is moved into the 5% amount. For example, 50
            ' and 100 against a stored 149 give pdesc 1 and iva5dec 49. With only one rate
            ' present, that rate takes the stored total. With neither, both stay zero.
            If iva5dec > 0 And iva10dec > 0 Then

                If (iva5dec + iva10dec) > ivatotal Then
                    pdesc = CDec(((iva5dec + iva10dec) - ivatotal))
                    iva5dec = iva5dec - pdesc
                ElseIf (iva5dec + iva10dec) < ivatotal Then
                    pdesc = CDec((ivatotal - ((iva5dec + iva10dec))))
                    iva5dec = iva5dec + pdesc
                End If


            ElseIf iva5dec > 0 And iva10dec = 0 Then
                iva5dec = ivatotal
            ElseIf iva5dec = 0 And iva10dec > 0 Then
                iva10dec = ivatotal
            End If
            ' The total, rounded to candecimales, is spelled out by NumeroaLetras and placed after
            ' SON and the currency symbol.
            row.Item("Campo9") = "SON " & moneda & " " & NumeroaLetras(Math.Round(total, candecimales)).Trim & " #--"
            row.Item("Numero8") = iva5dec
            row.Item("Numero7") = iva10dec
            row.Item("Numero3") = ivatotal

            ds.Tables("Cabecera").Rows.Add(row)

        Catch ex As Exception
            ' Errors show a message box, and the dataset is returned empty.
            MsgBox(ex.ToString)
            ds.Clear()
        Finally
            ' The reader is closed only if it was assigned. The connection is closed through
            ' ser.Cerrar on every path, including after an error.
            If dr IsNot Nothing Then dr.Close()
            ser.Cerrar(sqlc)
        End Try

        Return ds
    End Function


#End Region

End Class
