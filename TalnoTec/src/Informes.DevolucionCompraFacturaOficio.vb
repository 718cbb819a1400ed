' Builds report DataSets for a purchase return and for a sale invoice. Both functions clear the
' class-level ds, reload it from the XML file at direccion, query the database through the shared
' ser, sqlc and cmd objects, and write into the Cabecera and Detalle tables using generic CampoN
' and NumeroN columns. The purchase-return report adds one Detalle row per returned item and one
' Cabecera row of totals. The invoice report loads every sale line into a DataTable and builds the
' same block of rows twice. Each block holds optional per-line rows, discount rows, blank padding
' and a closing "PIE" row with bucket totals and the IVA split. On any error the message is shown
' and ds is cleared, so the caller gets an empty DataSet.
Imports System.Data.SqlClient
Imports BD
Imports Funcion
Imports Ticket
Imports TxtMoneda
Imports System.Drawing.Printing

Partial Public Class Informes


#Region "Compras"

    ''' <summary>
    ''' The DataSet returned is the shared ds field itself, so the next call to either function
    ''' clears and refills the object the caller holds.
    ''' </summary>
    Function ImpDevolucionCompra(ByVal coddevolucion As Long, ByVal candecimales As Int32) As DataSet

        ' Clear followed by ReadXml reloads the tables from direccion, and that file must supply
        ' Cabecera and Detalle with the columns written below. This ReadXml sits outside the Try,
        ' so a failure to read it reaches the caller instead of a message box.
        ds.Clear()
        ds.ReadXml(direccion)
        sql = ""
        ' The join yields one row per returned item, with the header and supplier fields repeated
        ' on each row; ordering by LINEANUMERO keeps items in entry order. TOTALDEVOLUCION is
        ' quantity times COSTOBRUTO, while the unit column shown is COSTONETO; e.g. 3 units at a
        ' gross cost of 1200 give 3600.
        sql = " SELECT " _
              & "RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, " _
              & "RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, " _
              & " RTRIM(TC.NUMTIPOCOMPRO) AS NUMTIPOCOMPRO, " _
              & "RTRIM(TC.DESCOMPROBANTE) AS DESCOMPROBANTE, " _
              & " RTRIM(D.NUMDEVOLUCION) AS NUMDEVOLUCION, " _
              & " CONVERT(VARCHAR(10), D.FECHADEVOLUCION,103) AS FECHADEVOLUCION, " _
              & " RTRIM(P.NUMPROVEEDOR) AS NUMPROVEEDOR," _
              & " RTRIM(P.APELLIDO) + ' ' + RTRIM(P.NOMBRE) AS PROVEEDOR, " _
              & " RTRIM(PR.CODIGOBARRA) AS CODIGOBARRA," _
              & " RTRIM(PR.DESPRODUCTO) AS DESPRODUCTO, " _
              & " DD.CANTIDADDEVUELTA AS CANTIDADDEVUELTA, " _
              & " DD.COSTONETO AS COSTONETO, " _
              & " DD.CANTIDADDEVUELTA * DD.COSTOBRUTO AS TOTALDEVOLUCION, " _
              & " D.TOTALEXENTA + D.TOTALGRAVADA AS SUBTOTAL, " _
              & " D.TOTALDESCUENTO AS TOTALDESCUENTO, " _
              & " D.TOTALIVA AS TOTALIVA, " _
              & " D.TOTALDEVOLUCION AS TOTALGENERAL " _
              & " FROM DEVOLUCIONCOMPRA D INNER JOIN SUCURSAL S ON D.CODSUCURSAL = S.CODSUCURSAL " _
              & " INNER JOIN TIPOCOMPROBANTE TC ON D.CODCOMPROBANTE = TC.CODCOMPROBANTE " _
              & " INNER JOIN PROVEEDOR P ON D.CODPROVEEDOR = P.CODPROVEEDOR " _
              & " INNER JOIN DEVOLUCIONCOMPRADETALLE DD ON D.CODDEVOLUCION = DD.CODDEVOLUCION " _
              & " INNER JOIN PRODUCTOS PR ON DD.CODPRODUCTO = PR.CODPRODUCTO " _
              & " WHERE D.CODDEVOLUCION = " & coddevolucion & " " _
              & " ORDER BY DD.LINEANUMERO"

        ' These locals are overwritten on every row read. Because each row repeats the same header
        ' values, the last row read decides what goes into Cabecera.
        Dim numsucursal As String
        Dim dessucursal As String
        Dim numtipocompro As String
        Dim descomprobante As String
        Dim numdevolucion As String
        Dim fechadevolucion As String
        Dim numproveedor As String
        Dim proveedor As String

        Dim totalsubtotal As Decimal
        Dim totaldescuento As Decimal
        Dim totaliva As Decimal
        Dim totalgeneral As Decimal

        Try
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader

            Do While dr.Read()

                row = ds.Tables("Detalle").NewRow()

                fechadevolucion = dr("FECHADEVOLUCION")
                numdevolucion = dr("NUMDEVOLUCION")
                descomprobante = dr("DESCOMPROBANTE")
                dessucursal = dr("DESSUCURSAL")
                numproveedor = dr("NUMPROVEEDOR")
                proveedor = dr("PROVEEDOR")
                totalsubtotal = dr("SUBTOTAL")
                totaliva = dr("TOTALIVA")
                totaldescuento = dr("TOTALDESCUENTO")
                totalgeneral = dr("TOTALGENERAL")

                ' Detalle mapping: Campo8 barcode, Campo9 description, Numero2 quantity, Numero3
                ' net unit cost, Numero5 line total.
                row("Campo8") = dr("CODIGOBARRA")
                row("Campo9") = dr("DESPRODUCTO")
                row("Numero2") = dr("CANTIDADDEVUELTA")
                row("Numero3") = dr("COSTONETO")
                row("Numero5") = dr("TOTALDEVOLUCION")

                ds.Tables("Detalle").Rows.Add(row)

            Loop

            ' The header row is added once, after the loop, and its totals come from the
            ' DEVOLUCIONCOMPRA columns rather than from summing Detalle. With no rows returned it
            ' is still added, and its decimal totals stay at 0.
            row = ds.Tables("Cabecera").NewRow()
            row("Campo1") = empDescripcion
            row("Campo4") = dessucursal
            row("Campo2") = numdevolucion
            row("Campo3") = fechadevolucion
            row("Campo6") = descomprobante
            row("Campo7") = proveedor
            row("Numero6") = totalgeneral
            row("Numero1") = totalsubtotal
            row("Numero2") = totaldescuento
            row("Numero3") = totaliva
            ds.Tables("Cabecera").Rows.Add(row)

        Catch ex As Exception
            ' Clearing here also discards Detalle rows added before the failure.
            MsgBox(ex.ToString)
            ds.Clear()
        Finally
            ' The Nothing check covers the case where no reader has ever been assigned; the reader
            ' is closed before the connection is released.
            If dr IsNot Nothing Then dr.Close()
            ser.Cerrar(sqlc)
        End Try

        Return ds

    End Function

#End Region

#Region "VENTAS"


    ''' <summary>
    ''' candecimales gives the rounding digits and is also stored in Cabecera Numero1. presupuestos
    ''' is copied into each PIE row. detalle chooses between one Detalle row per sale line and a
    ''' single summary row.
    ''' </summary>
    Function ImpFacturaOficio(ByVal codventa As Long, ByVal candecimales As Integer, ByVal presupuestos As String, ByVal detalle As Boolean) As DataSet
        ds.Clear()
        sql = ""
        ' Returns one row per sale line, with the sale, client, seller and currency fields
        ' repeated on each row. RUC is turned into an empty string when null, so the empty test
        ' below can pick NUMCEDULA.
        sql = "/*CABECERA*/ SELECT " _
             & "V.NUMVENTA AS NUMERO, " _
             & "V.NUMVENTATIMBRADO AS NUMVENTATIMBRADO, " _
             & "CONVERT(VARCHAR(10), V.FECHAVENTA, 103) AS FECHAVENTA, " _
             & "V.MODALIDADPAGO AS MODALIDADPAGO, " _
             & "V.CODMONEDA, " _
             & "RTRIM(M.DESMONEDA) AS DESMONEDA, " _
             & "V.COTIZACION1 AS COTIZACION, " _
             & "V.TIPOVENTA, " _
             & "V.PORCENTAJEDESCUENTO, " _
             & "V.TOTALEXENTA, " _
             & "V.TOTALGRAVADA, " _
             & "V.TOTALDESCUENTO, " _
             & "V.TOTALIVA, " _
             & "I.COHEFICIENTE, " _
             & "RTRIM(CL.NUMCLIENTE) AS NUMCLIENTE," _
             & " RTRIM(CL.APELLIDO) + ' ' + RTRIM(CL.NOMBRE) AS CLIENTE, " _
             & "ISNULL(RTRIM(CL.RUC),'') AS RUC," _
             & " RTRIM(CL.NUMCEDULA) AS NUMCEDULA," _
             & " RTRIM(CL.DIRECCION) AS DIRECCION, " _
             & "RTRIM(VEN.DESVENDEDOR) AS DESVENDEDOR, " _
             & "RTRIM(VEN.NUMVENDEDOR) AS NUMVENDEDOR, " _
             & "/*DETALLE*/ " _
             & "VD.CANTIDADVENTA, " _
             & "ISNULL(VD.COSTOPROMEDIO,0) AS COSTOPROMEDIO, " _
             & "VD.COSTOULTIMO, " _
             & "VD.PRECIOVENTABRUTO, " _
             & "VD.PRECIOVENTANETO, " _
             & "VD.PRECIOVENTALISTA, " _
             & "VD.IVA, " _
             & "VD.[DESC], " _
             & "VD.PORCENCOMI, " _
             & "RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, " _
             & "ISNULL(RTRIM(P.DESPRODUCTO),'') AS DESPRODUCTO " _
             & "FROM VENTAS V " _
             & "INNER JOIN CLIENTES CL ON V.CODCLIENTE = CL.CODCLIENTE " _
             & "INNER JOIN MONEDA M ON V.CODMONEDA = M.CODMONEDA " _
             & "INNER JOIN SUCURSAL S ON V.CODSUCURSAL = S.CODSUCURSAL " _
             & "INNER JOIN VENDEDOR VEN ON V.CODVENDEDOR = VEN.CODVENDEDOR " _
             & "INNER JOIN VENTASDETALLE VD ON V.CODVENTA = VD.CODVENTA " _
             & "INNER JOIN PRODUCTOS P ON VD.CODPRODUCTO = P.CODPRODUCTO " _
             & "INNER JOIN IVA I ON P.CODIVA = I.CODIVA " _
             & "INNER JOIN UNIDADMEDIDA U ON P.CODMEDIDA = U.CODMEDIDA " _
             & "WHERE V.CODVENTA = " & codventa & " " _
             & "ORDER BY VD.LINEANUMERO"

        ' These hold sale-level values taken from each row in the line loop, and after the loop
        ' they reflect the last row. descuento first holds each line's DESC and is then
        ' overwritten with the sale's PORCENTAJEDESCUENTO.
        Dim descuento As Decimal
        Dim totalexentasc As Decimal
        Dim totalgravadasc As Decimal
        Dim totaliva As Decimal
        Dim descuentooficio As Decimal
        Dim tipoventa As Long

        Try
            ' Here ReadXml runs inside the Try, unlike in the return report.
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql

            Dim table As DataTable = New DataTable("VENTA")
            da = New SqlDataAdapter(cmd)
            ' The whole result is held in a DataTable so it can be walked on both passes and read
            ' through Rows(0) after the loop.
            da.Fill(table)

            ' Each pass writes the same block, tagging every Detalle row with the pass number in
            ' Campo1. Only pass 1 adds the Cabecera row.
            For I As Integer = 1 To 2

                ' These reset on each pass. totalexenta, minoriva and totalgravada collect
                ' per-line discount amounts for exempt, 5% and 10% lines. totalgravada5 and
                ' totalgravada10 collect the line amounts, and the variables ending in 1 hold the
                ' discount applied to each bucket.
                Dim totalcosto As Decimal = 0
                Dim minoriva As Object = 0
                Dim totalgravada As Decimal = 0
                Dim totalexenta As Decimal = 0
                Dim totalgravada5 As Decimal = 0
                Dim totalgravada10 As Decimal = 0
                Dim totalexenta1 As Decimal = 0
                Dim totalgravada51 As Decimal = 0
                Dim totalgravada101 As Decimal = 0

                If I = 1 Then
                    row = ds.Tables("Cabecera").NewRow()
                    row("Numero1") = candecimales
                    ds.Tables("Cabecera").Rows.Add(row)
                End If

                For J As Integer = 0 To table.Rows.Count - 1

                    If detalle Then


                        row = ds.Tables("Detalle").NewRow()
                        row("Campo1") = I
                        row("Campo2") = table.Rows(J)("NUMERO")
                        ' MODALIDADPAGO "0" puts the "XXX" mark in Campo3, and any other value
                        ' puts it in Campo4.
                        If table.Rows(J)("MODALIDADPAGO") = "0" Then
                            row("Campo3") = "XXX"
                            row("Campo4") = ""
                        Else
                            row("Campo3") = ""
                            row("Campo4") = "XXX"
                        End If

                        ' FECHAVENTA arrives as a dd/mm/yyyy string (style 103). It is parsed with that exact
                        ' pattern.
                        Dim fecha As Date = Date.ParseExact(table.Rows(J)("FECHAVENTA"), "dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture)
                        ' For day 7 of month 3 this gives "7 DE ", then textomes(3) upper-cased,
                        ' then " DE " and the year.
                        row("Campo5") = fecha.Day & " DE " & textomes(fecha.Month).ToUpper & " DE " & fecha.Year
                        row("Campo6") = table.Rows(J)("CLIENTE")
                        If table.Rows(J)("RUC") = "" Then
                            row("Campo7") = table.Rows(J)("NUMCEDULA")
                        Else
                            row("Campo7") = table.Rows(J)("RUC")
                        End If

                        row("Numero1") = table.Rows(J)("CANTIDADVENTA")
                        row("Campo8") = table.Rows(J)("DESPRODUCTO")
                        row("Numero2") = table.Rows(J)("PRECIOVENTABRUTO")

                        Dim precioventabruto As Decimal = table.Rows(J)("PRECIOVENTABRUTO")
                        Dim cantidad As Decimal = table.Rows(J)("CANTIDADVENTA")
                        ' totalcosto adds undiscounted line amounts; price 10000 times quantity 2
                        ' adds 20000.
                        totalcosto += precioventabruto * cantidad
                        descuento = table.Rows(J)("DESC")
                        ' A line amount goes to one column by IVA rate: Numero3 for exempt,
                        ' Numero4 for 5%, Numero5 for 10%. Its discount is price × DESC × quantity
                        ' / 100, so 10000 × 10 × 2 / 100 gives 2000. A rate other than 0, 5 or 10
                        ' matches no Case and counts only in totalcosto.
                        If CDec(table.Rows(J)("IVA")) = 0 Then
                            'Exenta
                            row("Numero3") = Math.Round(precioventabruto * cantidad, candecimales)
                            row("Numero4") = 0
                            row("Numero5") = 0
                            totalexenta += precioventabruto * descuento * cantidad / 100
                        Else
                            'Gravada
                            row("Numero3") = 0
                            Select Case table.Rows(J)("IVA")
                                Case 5
                                    row("Numero4") = Math.Round(precioventabruto * cantidad, candecimales)
                                    row("Numero5") = 0
                                    ' The 5% bucket adds the unrounded amount, while the 10%
                                    ' bucket below adds the amount rounded to candecimales.
                                    totalgravada5 += precioventabruto * cantidad
                                    minoriva += precioventabruto * descuento * cantidad / 100
                                Case 10
                                    row("Numero4") = 0
                                    row("Numero5") = Math.Round(precioventabruto * cantidad, candecimales)
                                    totalgravada10 += Math.Round(precioventabruto * cantidad, candecimales)
                                    totalgravada += precioventabruto * descuento * cantidad / 100
                            End Select
                        End If
                        ds.Tables("Detalle").Rows.Add(row)

                    Else

                        ' Accumulates the same totals as the detail branch without writing a row
                        ' per line.
                        Dim precioventabruto As Decimal = table.Rows(J)("PRECIOVENTABRUTO")
                        Dim cantidad As Decimal = table.Rows(J)("CANTIDADVENTA")
                        totalcosto += precioventabruto * cantidad
                        descuento = table.Rows(J)("DESC")
                        If CDec(table.Rows(J)("IVA")) = 0 Then
                            'EXENTA
                            totalexenta += precioventabruto * descuento * cantidad / 100
                        Else
                            'GRAVADA
                            Select Case table.Rows(J)("IVA")
                                Case 5
                                    totalgravada5 += precioventabruto * cantidad
                                    minoriva += precioventabruto * descuento * cantidad / 100
                                Case 10
                                    totalgravada10 += Math.Round(precioventabruto * cantidad, candecimales)
                                    totalgravada += precioventabruto * descuento * cantidad / 100
                            End Select
                        End If


                    End If

                    ' Because this read comes after the line work, descuento now holds the
                    ' sale-wide percentage used in the discount block.
                    descuento = table.Rows(J)("PORCENTAJEDESCUENTO")

                    totalexentasc = table.Rows(J)("TOTALEXENTA")

                    totalgravadasc = table.Rows(J)("TOTALGRAVADA")

                    totaliva = table.Rows(J)("TOTALIVA")

                    descuentooficio = table.Rows(J)("TOTALDESCUENTO")

                    ' Val turns TIPOVENTA into a number, and the total below branches on whether
                    ' it is 0.
                    tipoventa = Val(table.Rows(J)("TIPOVENTA"))

                Next

                ' In summary mode one row stands for all lines. It is built from the first row's
                ' header fields, with quantity 1, fixed text and no amount columns.
                If detalle = False Then
                    row = ds.Tables("Detalle").NewRow()
                    row("Campo1") = I
                    row("Campo2") = table.Rows(0)("NUMERO")
                    If table.Rows(0)("MODALIDADPAGO") = "0" Then
                        row("Campo3") = "XXX"
                        row("Campo4") = ""
                    Else
                        row("Campo3") = ""
                        row("Campo4") = "XXX"
                    End If

                    Dim fecha As Date = Date.ParseExact(table.Rows(0)("FECHAVENTA"), "dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture)
                    row("Campo5") = fecha.Day & " DE " & textomes(fecha.Month).ToUpper & " DE " & fecha.Year
                    row("Campo6") = table.Rows(0)("CLIENTE")
                    If table.Rows(0)("RUC") = "" Then
                        row("Campo7") = table.Rows(0)("NUMCEDULA")
                    Else
                        row("Campo7") = table.Rows(0)("RUC")
                    End If

                    row("Numero1") = 1
                    row("Campo8") = "CONSUMISIÓN DE ALIMENTOS"
                    ds.Tables("Detalle").Rows.Add(row)
                End If

                ' Example: lines of 100000, TOTALIVA 10000 and TOTALDESCUENTO 5000 give 105000
                ' when tipoventa is 0, and 95000 otherwise.
                If tipoventa = 0 Then
                    totalcosto = totalcosto + totaliva - descuentooficio
                Else
                    totalcosto = totalcosto - descuentooficio
                End If

                ' The two discount rows appear only when the sale has a TOTALDESCUENTO. Otherwise
                ' the bucket discounts stay 0 and PIE shows the undiscounted buckets.
                If descuentooficio <> 0 Then

                    row = ds.Tables("Detalle").NewRow()
                    row("Campo1") = I
                    row("Campo8") = "SUB TOTALES SIN DESCUENTO"
                    ' The exempt column takes the header TOTALEXENTA, while the 5% and 10% columns
                    ' take the sums of the lines.
                    row("Numero3") = totalexentasc
                    row("Numero4") = Math.Round(totalgravada5, candecimales)
                    row("Numero5") = Math.Round(totalgravada10, candecimales)
                    ds.Tables("Detalle").Rows.Add(row)

                    row = ds.Tables("Detalle").NewRow()
                    row("Campo1") = I

                    ' With a positive sale percentage, each bucket is cut by that percentage; 10%
                    ' of a 10% bucket of 110000 gives 11000. Otherwise the discounts are the
                    ' per-line DESC amounts accumulated above.
                    If descuento > 0 Then
                        row("Campo8") = "DESCUENTO " & Math.Round(descuento, candecimales).ToString & " %"
                        totalexenta1 = Math.Round((totalexentasc * descuento) / 100, candecimales)
                        If totalgravada5 > 0 Then
                            totalgravada51 = Math.Round((totalgravada5 * descuento) / 100, candecimales)
                        End If

                        If totalgravada10 > 0 Then
                            totalgravada101 = Math.Round((totalgravada10 * descuento) / 100, candecimales)
                        End If
                    Else
                        row("Campo8") = "DESCUENTO "
                        totalexenta1 = Math.Round(totalexenta, candecimales)
                        totalgravada51 = Math.Round(minoriva, candecimales)
                        totalgravada101 = Math.Round(totalgravada, candecimales)
                    End If

                    row("Numero3") = totalexenta1
                    row("Numero4") = totalgravada51
                    row("Numero5") = totalgravada101
                    ds.Tables("Detalle").Rows.Add(row)

                End If

                ' Padding keeps each pass at 15 rows before PIE. With detail, the lines plus
                ' blanks make 15, or 13 when the two discount rows are present; in summary mode
                ' the single row plus 14 or 12 does the same. For example, 4 lines with no
                ' discount get 11 blanks. With more lines than fit, the count goes negative and no
                ' blank rows are added.
                Dim rowtotales As Integer
                If detalle Then
                    If descuentooficio = 0 Then
                        rowtotales = 15 - table.Rows.Count
                    Else
                        rowtotales = 13 - table.Rows.Count
                    End If
                Else
                    If descuentooficio = 0 Then
                        rowtotales = 14
                    Else
                        rowtotales = 12
                    End If
                End If

                For J As Integer = 1 To rowtotales
                    row = ds.Tables("Detalle").NewRow()
                    row("Campo1") = I
                    row("Campo8") = ""
                    ds.Tables("Detalle").Rows.Add(row)
                Next

                row = ds.Tables("Detalle").NewRow()
                row("Campo1") = I
                row("Campo8") = "PIE"

                ' Numero6 to Numero8 are the exempt, 5% and 10% buckets after discount, and
                ' Numero9 is the final total.
                row("Numero6") = Math.Round(totalexentasc - totalexenta1, candecimales)
                row("Numero7") = Math.Round(totalgravada5 - totalgravada51, candecimales)
                row("Numero8") = Math.Round(totalgravada10 - totalgravada101, candecimales)
                row("Numero9") = Math.Round(totalcosto, candecimales)

                Dim iva1, iva2 As Decimal

                ' This extracts the IVA contained in each discounted bucket: 105000 / 1.05 × 5 /
                ' 100 gives 5000, and 110000 / 1.1 × 10 / 100 gives 10000.
                iva1 = Math.Round(((totalgravada5 - totalgravada51) / 1.05) * 5 / 100, candecimales)
                iva2 = Math.Round(((totalgravada10 - totalgravada101) / 1.1) * 10 / 100, candecimales)

                ' When both rates are present, any difference between their sum and the header
                ' TOTALIVA is absorbed by iva1. For example, iva1 5000, iva2 10001 and TOTALIVA
                ' 15000 give an excedente of 1 and iva1 4999. When only one rate is present it
                ' takes TOTALIVA whole, and when neither is present both stay 0.
                If iva1 > 0 And iva2 > 0 Then

                    Select Case (iva1 + iva2)
                        Case Is > totaliva
                            'Excedente
                            Dim excedente As Decimal
                            excedente = (iva1 + iva2) - totaliva
                            iva1 = iva1 - excedente

                        Case Is < totaliva
                            Dim faltante As Decimal
                            'Faltante
                            faltante = totaliva - (iva1 + iva2)
                            iva1 = iva1 + faltante

                    End Select

                ElseIf iva1 > 0 And iva2 = 0 Then
                    iva1 = totaliva
                ElseIf iva1 = 0 And iva2 > 0 Then
                    iva2 = totaliva
                End If

                row("Numero10") = iva1
                row("Numero11") = iva2
                row("Numero12") = totaliva

                ' With no detail rows, Rows(0) raises an error. The Catch shows it and the DataSet
                ' is returned empty.
                Dim monedadescripcion As String = table.Rows(0)("DESMONEDA")
                ' Campo9 joins the currency description with the NumeroaLetras text for the same
                ' rounded total placed in Numero9.
                row("Campo9") = monedadescripcion & " " & Global.Funcion.Funcion.NumeroaLetras(Math.Round(totalcosto, candecimales))
                row("Campo10") = presupuestos
                ds.Tables("Detalle").Rows.Add(row)

            Next

        Catch ex As Exception
            ' A failure on either pass clears ds, so no partial invoice is returned.
            MsgBox(ex.ToString)
            ds.Clear()
        Finally
            ' Only the connection is released here, since this function fills through the adapter
            ' and opens no reader.
            ser.Cerrar(sqlc)
        End Try
        Return ds

    End Function


#End Region


End Class
