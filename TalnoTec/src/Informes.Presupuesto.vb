' Builds the data for a printed sales quote from one query that joins the quote header, customer,
' currency, seller and detail lines, one result row per line. Rows go into the shared `ds`, whose
' tables are loaded from the XML at `direccion`. The routine writes one "Cabecera" row holding the
' decimal count. It then writes one "Detalle" row per line, blank filler rows and a closing "PIE"
' row with totals, the IVA split and the amount in words. The shared connection is opened before
' the query and closed in `Finally`.
Imports System.Data.SqlClient
Imports BD

Partial Public Class Informes

    Public Function ImpPresupuesto(ByVal codPresupuesto As Long, ByVal candecimales As Integer) As DataSet

        ' Empties `ds` so rows from an earlier report are not mixed into this one before the XML
        ' is read back in.
        ds.Clear()
        sql = ""

        ' Header columns repeat on every detail row. The inner joins mean that a quote with no
        ' detail lines, or with a missing customer, seller, currency, product or IVA record,
        ' returns no rows at all.
        sql = "/*CABECERA*/ " +
                "SELECT RTRIM(TC.DESCOMPROBANTE) AS COMPROBANTE, PR.NUMPRESUPUESTO AS NUMERO, CONVERT(VARCHAR(10), PR.FECHAPRESUPUESTO, 103) AS FECHAPRESUPUESTO, PR.MODALIDADPAGO AS MODALIDADPAGO, PR.CODMONEDA, RTRIM(M.DESMONEDA) AS DESMONEDA, PR.COTIZACION1 AS COTIZACION, PR.TIPOVENTA, PR.PORCENTAJEDESCUENTO, PR.TOTALEXENTA, PR.TOTALGRAVADA, PR.TOTALDESCUENTO, PR.TOTALIVA, I.COHEFICIENTE, RTRIM(CL.NUMCLIENTE) AS NUMCLIENTE, RTRIM(CL.APELLIDO) + ' ' + RTRIM(CL.NOMBRE) AS CLIENTE, ISNULL(RTRIM(CL.RUC),'') AS RUC, RTRIM(CL.NUMCEDULA) AS NUMCEDULA, RTRIM(CL.DIRECCION) AS DIRECCION, RTRIM(PR.DIRENVIO) AS DIRENVIO, RTRIM(VEN.DESVENDEDOR) AS DESVENDEDOR, RTRIM(VEN.NUMVENDEDOR) AS NUMVENDEDOR, " +
                "/*DETALLE*/ " +
                "PRD.CANTIDAD, 0 AS COSTOPROMEDIO, PRD.COSTOULTIMO, PRD.PRECIOVENTABRUTO, PRD.PRECIOVENTANETO, PRD.PRECIOVENTALISTA, PRD.IVA, PRD.DESCUENTO, PRD.PORCENCOMI, RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, ISNULL(RTRIM(P.DESPRODUCTO),'') AS DESPRODUCTO " +
                "FROM PRESUPUESTOVENTAS PR INNER JOIN TIPOCOMPROBANTE TC ON PR.CODCOMPROBANTE = TC.CODCOMPROBANTE INNER JOIN CLIENTES CL ON PR.CODCLIENTE = CL.CODCLIENTE INNER JOIN MONEDA M ON PR.CODMONEDA = M.CODMONEDA INNER JOIN SUCURSAL S ON PR.CODSUCURSAL = S.CODSUCURSAL INNER JOIN VENDEDOR VEN ON PR.CODVENDEDOR = VEN.CODVENDEDOR INNER JOIN PRESUPUESTOVENTASDETALLE PRD ON PR.CODPRESUPUESTO = PRD.CODPRESUPUESTO INNER JOIN PRODUCTOS P ON PRD.CODPRODUCTO = P.CODPRODUCTO INNER JOIN IVA I ON P.CODIVA = I.CODIVA INNER JOIN UNIDADMEDIDA U ON P.CODMEDIDA = U.CODMEDIDA " +
                "WHERE PR.CODPRESUPUESTO = " & codPresupuesto & " " +
                "ORDER BY PRD.LINEANUMERO"

        Try
            ' The tables "Cabecera" and "Detalle" must exist after this read, because every
            ' `NewRow` below looks them up by name.
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            Dim dt As DataTable = New DataTable("PRESUPUESTO")
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            Dim i As Integer
            Dim montoGravada5 As Decimal
            Dim montoGravada5sumado As Decimal
            Dim descuento10 As Decimal
            Dim totalExenta As Decimal
            Dim totalGravada10 As Decimal
            Dim totalGravada5 As Decimal
            Dim importeIVA As Decimal
            Dim importeIVA5 As Object
            Dim cotizacion As Decimal
            Dim precio As Decimal
            Dim iva5 As Decimal
            Dim iva10 As Decimal
            Dim porcentajeDescuento As Decimal = 0
            Dim totalExentaxDescuento As Decimal
            Dim totalGraovadaxDescuento As Decimal
            Dim totalIVAxDesc As Decimal
            Dim descuentoTotal As Decimal
            Dim tipoVenta As Long

            ' Runs a single pass with j = 1, and every Detalle row is tagged with j in Campo1.
            For j As Integer = 1 To 1

                totalExenta = 0
                importeIVA5 = 0
                descuento10 = 0
                montoGravada5 = 0
                iva5 = 0
                iva10 = 0
                montoGravada5sumado = 0
                totalGravada5 = 0
                totalGravada10 = 0

                If j = 1 Then
                    row = ds.Tables("Cabecera").NewRow
                    row("Numero1") = candecimales
                    ds.Tables("Cabecera").Rows.Add(row)
                End If

                For i = 0 To dt.Rows.Count - 1

                    row = ds.Tables("Detalle").NewRow
                    row("Campo1") = j
                    row("Campo2") = dt.Rows(i).Item("COMPROBANTE") & " Nº " & dt.Rows(i).Item("NUMERO")

                    ' Payment mode "0" marks Campo3 with "XXX"; any other value marks Campo4
                    ' instead.
                    If dt.Rows(i).Item("MODALIDADPAGO") = "0" Then
                        row("Campo3") = "XXX"
                        row("Campo4") = ""
                    Else
                        row("Campo3") = ""
                        row("Campo4") = "XXX"
                    End If

                    row("Campo12") = dt.Rows(i).Item("DESMONEDA")
                    Dim fecha As DateTime
                    fecha = dt.Rows(i).Item("FECHAPRESUPUESTO")
                    ' Spells the date as day, upper-cased month text from `textomes` and year, for
                    ' example 5 DE MARZO DE 2020 when `textomes(3)` returns "marzo".
                    row("Campo5") = fecha.Day & " DE " & textomes(fecha.Month).ToUpper & " DE " & fecha.Year
                    row("Campo6") = dt.Rows(i).Item("CLIENTE")

                    ' A customer with an empty RUC falls back to the cedula number, and an empty
                    ' shipping address falls back to the customer address below.
                    If dt.Rows(i).Item("RUC") = "" Then
                        row("Campo7") = dt.Rows(i).Item("NUMCEDULA")
                    Else
                        row("Campo7") = dt.Rows(i).Item("RUC")
                    End If

                    If dt.Rows(i).Item("DIRENVIO") = "" Then
                        row("Campo10") = dt.Rows(i).Item("DIRECCION")
                    Else
                        row("Campo10") = dt.Rows(i).Item("DIRENVIO")
                    End If

                    row("Campo11") = dt.Rows(i).Item("CODIGOBARRA")
                    row("Numero1") = dt.Rows(i).Item("CANTIDAD")
                    row("Campo8") = dt.Rows(i).Item("DESPRODUCTO")
                    row("Numero2") = dt.Rows(i).Item("PRECIOVENTABRUTO")
                    precio = dt.Rows(i).Item("PRECIOVENTABRUTO")
                    ' Despite its name, `cotizacion` holds the line quantity here, so `precio *
                    ' cotizacion` is the line amount.
                    cotizacion = dt.Rows(i).Item("CANTIDAD")
                    montoGravada5sumado += precio * cotizacion

                    porcentajeDescuento = dt.Rows(i).Item("DESCUENTO")
                    row("Numero14") = CDec(dt.Rows(i).Item("DESCUENTO"))

                    ' The line amount goes into Numero3, Numero4 or Numero5 for 0 %, 5 % or 10 %
                    ' IVA. A line whose rate is neither 0, 5 nor 10 gets only Numero3 = 0.
                    If CDec(dt.Rows(i).Item("IVA")) = 0 Then
                        row("Numero3") = Math.Round(precio * cotizacion, candecimales)
                        row("Numero4") = 0
                        row("Numero5") = 0
                        totalExenta += (precio * porcentajeDescuento * cotizacion / 100)
                    Else
                        row("Numero3") = 0
                        Select Case dt.Rows(i).Item("IVA")
                            Case 5
                                row("Numero4") = Math.Round(precio * cotizacion, candecimales)
                                row("Numero5") = 0
                                totalGravada5 += (precio * cotizacion)
                                importeIVA5 += (precio * porcentajeDescuento * cotizacion / 100)
                            Case 10
                                row("Numero4") = 0
                                row("Numero5") = Math.Round(precio * cotizacion, candecimales)
                                totalGravada10 += Math.Round(precio * cotizacion, candecimales)
                                descuento10 += (precio * porcentajeDescuento * cotizacion / 100)

                        End Select

                    End If

                    ds.Tables("Detalle").Rows.Add(row)

                    ' These header values are the same on every row, so after the loop they hold
                    ' the quote totals. `porcentajeDescuento` now switches from the line discount
                    ' to the header percentage.
                    porcentajeDescuento = dt.Rows(i).Item("PORCENTAJEDESCUENTO")
                    totalExentaxDescuento = dt.Rows(i).Item("TOTALEXENTA")
                    totalGraovadaxDescuento = dt.Rows(i).Item("TOTALGRAVADA")
                    totalIVAxDesc = dt.Rows(i).Item("TOTALIVA")
                    descuentoTotal = dt.Rows(i).Item("TOTALDESCUENTO")
                    tipoVenta = Val(dt.Rows(i).Item("TIPOVENTA"))
                Next

                ' Example: lines summing 3000, TOTALIVA 273 and TOTALDESCUENTO 100 give 3173 when
                ' TIPOVENTA is 0 and 2900 for any other sale type.
                If tipoVenta = 0 Then
                    montoGravada5sumado = montoGravada5sumado + totalIVAxDesc - descuentoTotal
                Else
                    montoGravada5sumado -= descuentoTotal
                End If

                ' Pads the body to 15 rows. With 15 or more lines the range is empty and no filler
                ' is added.
                For i = 1 To 15 - dt.Rows.Count
                    row = ds.Tables("Detalle").NewRow
                    row("Campo1") = j
                    row("Campo8") = ""
                    ds.Tables("Detalle").Rows.Add(row)
                Next

                row = ds.Tables("Detalle").NewRow
                row("Campo1") = j
                row("Campo8") = "PIE"
                row("Numero6") = Math.Round(totalExentaxDescuento - montoGravada5, candecimales)
                row("Numero7") = Math.Round(totalGravada5 - iva5, candecimales)
                row("Numero8") = Math.Round(totalGravada10 - iva10, candecimales)
                row("Numero9") = Math.Round(montoGravada5sumado, candecimales)

                ' Prices include tax, so the tax share is taken out of the gross. Example: 1050 /
                ' 1.05 × 5 / 100 = 50, and 3000 / 1.1 × 10 / 100 = 272.73, which rounds to 273
                ' with 0 decimals.
                Dim iva5auxi As Decimal = Math.Round(CDbl(totalGravada5 - iva5) / 1.05 * 5 / 100, candecimales)
                Dim iva10auxi As Decimal = Math.Round(CDbl(totalGravada10 - iva10) / 1.1 * 10 / 100, candecimales)

                ' When both rates are present, any gap against the stored TOTALIVA is absorbed by
                ' the 5 % share. Example: 48 + 273 = 321 against 320 lowers the 5 % share to 47.
                ' With a single rate, that rate takes TOTALIVA whole.
                If iva5auxi > 0 And iva10auxi > 0 Then
                    If iva5auxi + iva10auxi > totalIVAxDesc Then
                        importeIVA = (iva5auxi + iva10auxi) - totalIVAxDesc
                        iva5auxi = iva5auxi - importeIVA
                    ElseIf iva5auxi + iva10auxi < totalIVAxDesc Then
                        importeIVA = totalIVAxDesc - (iva5auxi + iva10auxi)
                        iva5auxi = iva5auxi + importeIVA
                    End If
                ElseIf iva5auxi > 0 And iva10auxi = 0 Then
                    iva5auxi = totalIVAxDesc
                ElseIf iva5auxi = 0 And iva10auxi > 0 Then
                    iva10auxi = totalIVAxDesc
                End If

                row("Numero10") = iva5auxi
                row("Numero11") = iva10auxi
                row("Numero12") = totalIVAxDesc

                ' With no detail rows, reading row 0 throws, so the `Catch` runs and the returned
                ' set is empty.
                Dim moneda As String = dt.Rows(0).Item("DESMONEDA")

                If porcentajeDescuento <> 0 Then
                    ' Computes the discount from the header percentage over the summed 5 % and 10
                    ' % lines plus the stored exempt total. Example: (3000 + 1050 + 0) × 10 / 100
                    ' = 405.
                    row("Numero15") = Math.Round((totalGravada10 + totalGravada5 + totalExentaxDescuento) * porcentajeDescuento / 100, candecimales)
                End If

                ' `NumeroaLetras` receives the rounded total, and the result is prefixed with the
                ' currency name.
                row("Campo9") = moneda & " " & Global.Funcion.Funcion.NumeroaLetras(Math.Round(montoGravada5sumado, candecimales))
                ds.Tables("Detalle").Rows.Add(row)

            Next
        Catch ex As Exception
            ' After the message is shown, `ds` is cleared and still returned. `Finally` closes the
            ' connection in both outcomes.
            MsgBox(ex.ToString)
            ds.Clear()
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return ds
    End Function

End Class
