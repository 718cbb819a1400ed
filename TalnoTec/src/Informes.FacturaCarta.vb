' Builds the data for a full-page sales invoice from one sale. ImpFacturaCarta runs one joined
' query that returns the sale header, customer, seller, currency and each detail line with its
' product and IVA rate. It then fills the Cabecera and Detalle tables of ds, which it clears,
' reloads from the XML at direccion, and returns. For each of veces copies it writes item rows or
' one summary line, then optional discount rows, filler rows and a closing "PIE" row with totals,
' the IVA split and the total in words. Amounts are split by IVA rate: 0 is exempt, and 5 and 10
' are the two taxed columns.
Imports System.Data.SqlClient
Imports Funcion
Imports TxtMoneda
Imports Ticket
Imports BD

Partial Public Class Informes

    ''' <summary>
    ''' candecimales is the rounding precision for every Math.Round here. Some calls use the Double
    ''' overload, which only accepts 0 to 15 digits. presupuestos is copied unchanged into each
    ''' footer row.
    ''' </summary>
    Function ImpFacturaCarta(ByVal codventa As Long, ByVal candecimales As Integer, _
                             ByVal presupuestos As String, ByVal detalle As Boolean, ByVal veces As Integer) As DataSet

        ' Removes rows left by a previous call so one invoice never carries over into the next.
        ds.Clear()
        sql = ""

        ' Returns one row per detail line, with the header, customer and seller columns repeated
        ' on each row and ordered by LINEANUMERO. Because these are inner joins, a line whose
        ' product has no IVA or unit row is left out. Style 103 yields dd/mm/yyyy, the format that
        ' ParseExact below expects.
        sql = "/*CABECERA*/ " & _
              "SELECT V.NUMVENTA AS NUMERO, V.NUMVENTATIMBRADO AS NUMVENTATIMBRADO, " & _
              "CONVERT(VARCHAR(10), V.FECHAVENTA, 103) AS FECHAVENTA, V.MODALIDADPAGO AS MODALIDADPAGO, " & _
              "V.CODMONEDA, RTRIM(M.DESMONEDA) AS DESMONEDA, V.COTIZACION1 AS COTIZACION, V.TIPOVENTA, " & _
              "V.PORCENTAJEDESCUENTO, V.TOTALEXENTA, V.TOTALGRAVADA, V.TOTALDESCUENTO, V.TOTALIVA, " & _
              "I.COHEFICIENTE, RTRIM(CL.NUMCLIENTE) AS NUMCLIENTE, RTRIM(CL.APELLIDO) + ' ' + " & _
              "RTRIM(CL.NOMBRE) AS CLIENTE, ISNULL(RTRIM(CL.RUC),'') AS RUC, RTRIM(CL.NUMCEDULA) AS NUMCEDULA, " & _
              "RTRIM(CL.DIRECCION) AS DIRECCION, RTRIM(CL.DIRENVIO) AS LEY, RTRIM(V.DIRENVIO) AS OC, RTRIM(VEN.DESVENDEDOR) AS DESVENDEDOR, " & _
              "RTRIM(VEN.NUMVENDEDOR) AS NUMVENDEDOR, CL.CLIENTEEXENTO, " & _
              "/*DETALLE*/ " & _
              "VD.CANTIDADVENTA, ISNULL(VD.COSTOPROMEDIO,0) AS COSTOPROMEDIO, VD.COSTOULTIMO, " & _
              "VD.PRECIOVENTABRUTO, VD.PRECIOVENTANETO, VD.PRECIOVENTALISTA, VD.IVA, VD.[DESC], " & _
              "VD.PORCENCOMI, RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, ISNULL(RTRIM(P.DESPRODUCTO),'') AS DESPRODUCTO " & _
              "FROM VENTAS V " & _
              "INNER JOIN CLIENTES CL ON V.CODCLIENTE = CL.CODCLIENTE " & _
              "INNER JOIN MONEDA M ON V.CODMONEDA = M.CODMONEDA " & _
              "INNER JOIN SUCURSAL S ON V.CODSUCURSAL = S.CODSUCURSAL " & _
              "INNER JOIN VENDEDOR VEN ON V.CODVENDEDOR = VEN.CODVENDEDOR " & _
              "INNER JOIN VENTASDETALLE VD ON V.CODVENTA = VD.CODVENTA " & _
              "INNER JOIN PRODUCTOS P ON VD.CODPRODUCTO = P.CODPRODUCTO " & _
              "INNER JOIN IVA I ON P.CODIVA = I.CODIVA " & _
              "INNER JOIN UNIDADMEDIDA U ON P.CODMEDIDA = U.CODMEDIDA " & _
              "WHERE V.CODVENTA = " & codventa & " " & _
              "ORDER BY VD.LINEANUMERO"

        Try
            ' The code below relies on this load to provide the Cabecera and Detalle tables with
            ' the Campo/Numero columns it writes.
            ds.ReadXml(direccion)

            ' The connection is opened here and closed in Finally whether the fill succeeds or
            ' not.
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            Dim dtCabecera As DataTable = New DataTable("VENTA")
            da = New SqlDataAdapter(cmd)
            da.Fill(dtCabecera)


            ' Each pass produces one complete invoice copy, and its rows are tagged with the copy
            ' number a in Campo1.
            For a = 1 To veces

                Dim subtotalesIva As Object
                Dim porcentajeDesc, totalDesc, subtotalExentas, redondeo, subtotalDesc, subtotalDescExentas As Decimal
                Dim subtotalGrav, subtotalGrav10, subtotalIva, totalExentas, descuentoGrav, descuentoGrav10 As Decimal
                Dim totalGravada, precioventabruto, cantidadventa As Decimal
                Dim tipoVenta As Long
                ' Totals are reset at the start of each copy because every pass recomputes them
                ' from dtCabecera.
                subtotalExentas = 0
                subtotalesIva = 0
                subtotalDescExentas = 0
                redondeo = 0
                descuentoGrav10 = 0
                descuentoGrav = 0
                subtotalGrav = 0
                subtotalGrav10 = 0
                subtotalIva = 0

                ' Only one header row is added, whatever veces is. It carries only the decimal
                ' count.
                If a = 1 Then
                    row = ds.Tables("Cabecera").NewRow
                    row("Numero1") = candecimales
                    ds.Tables("Cabecera").Rows.Add(row)
                End If

                For i = 0 To dtCabecera.Rows.Count - 1

                    If detalle = True Then

                        row = ds.Tables("Detalle").NewRow

                        row("Campo1") = a
                        row("Campo2") = dtCabecera.Rows(i)("NUMERO")
                        ' MODALIDADPAGO "0" marks the first of the two payment boxes (Campo3) and
                        ' any other value marks the second (Campo4).
                        If dtCabecera.Rows(i)("MODALIDADPAGO") = "0" Then
                            row("Campo3") = "XXX"
                            row("Campo4") = ""
                        Else
                            row("Campo3") = ""
                            row("Campo4") = "XXX"
                        End If
                        Dim fecha As Date = Date.ParseExact(dtCabecera.Rows(i)("FECHAVENTA"), "dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture)
                        row("Campo5") = fecha.Day & " DE " & textomes(fecha.Month).ToUpper & " DE " & fecha.Year
                        row("Campo6") = dtCabecera.Rows(i)("CLIENTE")
                        ' The query turns a null RUC into an empty string, so this test works. The
                        ' document number falls back to NUMCEDULA when RUC is empty.
                        If dtCabecera.Rows(i)("RUC") = "" Then
                            row("Campo7") = dtCabecera.Rows(i)("NUMCEDULA")
                        Else
                            row("Campo7") = dtCabecera.Rows(i)("RUC")
                        End If
                        row("Numero1") = dtCabecera.Rows(i)("CANTIDADVENTA")
                        row("Campo8") = dtCabecera.Rows(i)("DESPRODUCTO")
                        row("Numero2") = dtCabecera.Rows(i)("PRECIOVENTABRUTO")

                        precioventabruto = dtCabecera.Rows(i)("PRECIOVENTABRUTO")
                        cantidadventa = dtCabecera.Rows(i)("CANTIDADVENTA")

                        ' Gross price times quantity from every line, whatever its rate, builds
                        ' the invoice total that is adjusted later.
                        subtotalGrav = subtotalGrav + (precioventabruto * cantidadventa)
                        porcentajeDesc = dtCabecera.Rows(i)("DESC")

                        ' Numero3, Numero4 and Numero5 are the exempt, 5% and 10% columns. Only
                        ' the column matching the line's rate gets the amount.
                        If CDec(dtCabecera.Rows(i)("IVA")) = 0 Then
                            row("Numero3") = Math.Round((precioventabruto * cantidadventa), candecimales)
                            row("Numero4") = 0
                            row("Numero5") = 0
                            ' The line discount is price × DESC% × quantity / 100. For example,
                            ' 10000 × 10 × 2 / 100 = 2000.
                            subtotalExentas = subtotalExentas + (((precioventabruto * porcentajeDesc) * cantidadventa) / 100)
                        Else

                            row("Numero3") = 0

                            ' Only rates 5 and 10 are handled. A line with any other nonzero rate
                            ' leaves Numero4 and Numero5 unset and adds to no rate total.
                            Select Case dtCabecera.Rows(i)("IVA")

                                Case 5

                                    row("Numero4") = Math.Round((precioventabruto * cantidadventa), candecimales)
                                    row("Numero5") = 0

                                    ' subtotalGrav10 holds the 5% gross amounts and subtotalesIva
                                    ' holds the 5% line discounts, despite their names.
                                    subtotalGrav10 = subtotalGrav10 + (precioventabruto * cantidadventa)
                                    subtotalesIva = subtotalesIva + (((precioventabruto * porcentajeDesc) * cantidadventa) / 100)

                                Case 10

                                    row("Numero4") = 0
                                    row("Numero5") = Math.Round((precioventabruto * cantidadventa), candecimales)

                                    ' subtotalIva holds the 10% gross amounts and
                                    ' subtotalDescExentas holds the 10% line discounts.
                                    subtotalIva = subtotalIva + Math.Round((precioventabruto * cantidadventa), candecimales)
                                    subtotalDescExentas = subtotalDescExentas + (((precioventabruto * porcentajeDesc) * cantidadventa) / 100)

                            End Select

                        End If

                        ds.Tables("Detalle").Rows.Add(row)

                    Else

                        ' Summary mode does the same sums as detail mode but writes no item rows.
                        precioventabruto = dtCabecera.Rows(i)("PRECIOVENTABRUTO")
                        cantidadventa = dtCabecera.Rows(i)("CANTIDADVENTA")
                        subtotalGrav = subtotalGrav + (precioventabruto * cantidadventa)
                        porcentajeDesc = dtCabecera.Rows(i)("DESC")

                        If CDec(dtCabecera.Rows(i)("IVA")) = 0 Then

                            subtotalExentas = subtotalExentas + (((precioventabruto * porcentajeDesc) * cantidadventa) / 100)
                        Else
                            Select Case dtCabecera.Rows(i)("IVA")

                                Case 5

                                    subtotalGrav10 = subtotalGrav10 + (precioventabruto * cantidadventa)
                                    subtotalesIva = subtotalesIva + (((precioventabruto * porcentajeDesc) * cantidadventa) / 100)

                                Case 10

                                    subtotalIva = subtotalIva + Math.Round((precioventabruto * cantidadventa), candecimales)
                                    subtotalDescExentas = subtotalDescExentas + (((precioventabruto * porcentajeDesc) * cantidadventa) / 100)

                            End Select

                        End If

                    End If

                    ' These header values repeat on every row, so the last row's values are the
                    ' ones kept. porcentajeDesc switches here from the line DESC to the sale's
                    ' overall percentage. It is reloaded from DESC before the next line uses it.
                    porcentajeDesc = dtCabecera.Rows(i)("PORCENTAJEDESCUENTO")
                    totalExentas = dtCabecera.Rows(i)("TOTALEXENTA")
                    totalGravada = dtCabecera.Rows(i)("TOTALGRAVADA")
                    totalDesc = dtCabecera.Rows(i)("TOTALIVA")
                    subtotalDesc = dtCabecera.Rows(i)("TOTALDESCUENTO")
                    tipoVenta = Val(dtCabecera.Rows(i)("TIPOVENTA"))

                Next

                ' In summary mode all items become one line of quantity 1, built from the first
                ' row. If the query returned no rows, Rows(0) throws and the Catch clears the
                ' dataset.
                If detalle = False Then

                    row = ds.Tables("Detalle").NewRow

                    row("Campo1") = a
                    row("Campo2") = dtCabecera.Rows(0)("NUMERO")
                    If dtCabecera.Rows(0)("MODALIDADPAGO") = "0" Then
                        row("Campo3") = "XXX"
                        row("Campo4") = ""
                    Else
                        row("Campo3") = ""
                        row("Campo4") = "XXX"
                    End If
                    Dim fecha As Date = Date.ParseExact(dtCabecera.Rows(0)("FECHAVENTA"), "dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture)
                    row("Campo5") = fecha.Day & " DE " & textomes(fecha.Month).ToUpper & " DE " & fecha.Year
                    row("Campo6") = dtCabecera.Rows(0)("CLIENTE")
                    If dtCabecera.Rows(0)("RUC") = "" Then
                        row("Campo7") = dtCabecera.Rows(0)("NUMCEDULA")
                    Else
                        row("Campo7") = dtCabecera.Rows(0)("RUC")
                    End If
                    row("Numero1") = 1
                    row("Campo8") = "CONSUMISIÓN DE ALIMENTOS"
                    ds.Tables("Detalle").Rows.Add(row)

                End If

                ' totalDesc holds TOTALIVA at this point. For example, with lines summing to
                ' 110000, TOTALIVA 10000 and TOTALDESCUENTO 5000, type 0 gives 115000 and any
                ' other type gives 105000.
                If tipoVenta = 0 Then
                    subtotalGrav = subtotalGrav + totalDesc - subtotalDesc
                Else
                    subtotalGrav = subtotalGrav - subtotalDesc
                End If

                ' The pre-discount subtotal row and the discount row appear only when the sale has
                ' a TOTALDESCUENTO.
                If subtotalDesc <> 0 Then

                    row = ds.Tables("Detalle").NewRow

                    row("Campo1") = a
                    row("Campo8") = "SUB TOTALES SIN DESCUENTO"
                    row("Numero3") = totalExentas
                    row("Numero4") = Math.Round(subtotalGrav10, candecimales)
                    row("Numero5") = Math.Round(subtotalIva, candecimales)

                    ds.Tables("Detalle").Rows.Add(row)

                    row = ds.Tables("Detalle").NewRow

                    row("Campo1") = a

                    ' A positive overall percentage recomputes each column's discount from that
                    ' column's total. For example, exempt 20000 at 10% gives 2000. Otherwise the
                    ' per-line discount sums gathered above are used.
                    If porcentajeDesc > 0 Then

                        row("Campo8") = "DESCUENTO " & Math.Round(porcentajeDesc, candecimales).ToString & " %"
                        redondeo = Math.Round(((totalExentas * porcentajeDesc) / 100), candecimales)
                        If subtotalGrav10 > 0 Then
                            descuentoGrav10 = Math.Round(((subtotalGrav10 * porcentajeDesc) / 100), candecimales)
                        End If

                        If subtotalIva > 0 Then
                            descuentoGrav = Math.Round(((subtotalIva * porcentajeDesc) / 100), candecimales)
                        End If
                    Else

                        row("Campo8") = "DESCUENTO "
                        redondeo = Math.Round(subtotalExentas, candecimales)
                        descuentoGrav10 = Math.Round(subtotalesIva, candecimales)
                        descuentoGrav = Math.Round(subtotalDescExentas, candecimales)

                    End If

                    row("Numero3") = redondeo
                    row("Numero4") = descuentoGrav10
                    row("Numero5") = descuentoGrav

                    ds.Tables("Detalle").Rows.Add(row)

                End If

                Dim cantidadSum As Integer

                ' Filler keeps the body length fixed. Detail mode gives N items plus 13-N fillers,
                ' or N items plus 2 discount rows plus 11-N fillers. Summary mode gives 13 either
                ' way. If N exceeds the count, the loop runs zero times and no note line is
                ' printed.
                If detalle = True Then

                    If subtotalDesc = 0 Then
                        cantidadSum = 13 - dtCabecera.Rows.Count
                    Else
                        cantidadSum = 11 - dtCabecera.Rows.Count
                    End If

                Else

                    If subtotalDesc = 0 Then
                        cantidadSum = 12
                    Else
                        cantidadSum = 10
                    End If

                End If

                ' dtCabecera.Rows(0) also throws here when the query returned nothing, even in
                ' detail mode.
                Dim ley As String = dtCabecera.Rows(0)("LEY")

                For i = 1 To cantidadSum

                    ' Only the first filler line can carry text. It shows the customer's LEY text
                    ' when the customer is exempt and has one, otherwise the sale's OC text when
                    ' present, and otherwise it is blank.
                    If dtCabecera.Rows(0)("CLIENTEEXENTO") = 1 And dtCabecera.Rows(0)("LEY") <> "" And i = 1 Then

                        row = ds.Tables("Detalle").NewRow

                        row("Campo1") = a
                        row("Campo8") = dtCabecera.Rows(0)("LEY")

                        ds.Tables("Detalle").Rows.Add(row)

                    Else
                        If dtCabecera.Rows(0)("OC") <> "" And i = 1 Then

                            row = ds.Tables("Detalle").NewRow

                            row("Campo1") = a
                            row("Campo8") = dtCabecera.Rows(0)("OC")

                            ds.Tables("Detalle").Rows.Add(row)
                        Else

                            row = ds.Tables("Detalle").NewRow

                            row("Campo1") = a
                            row("Campo8") = ""

                            ds.Tables("Detalle").Rows.Add(row)

                        End If

                    End If

                Next

                ' The footer row holds the net totals by column: exempt, 5% and 10% each minus its
                ' discount. It also holds the adjusted grand total.
                row = ds.Tables("Detalle").NewRow

                row("Campo1") = a
                row("Campo8") = "PIE"
                row("Numero6") = Math.Round((totalExentas - redondeo), candecimales)
                row("Numero7") = Math.Round((subtotalGrav10 - descuentoGrav10), candecimales)
                row("Numero8") = Math.Round((subtotalIva - descuentoGrav), candecimales)
                row("Numero9") = Math.Round(subtotalGrav, candecimales)

                Dim a1, b1, c1 As Decimal
                ' IVA is taken out of tax-inclusive amounts. For example, 105000 / 1.05 × 5 / 100
                ' = 5000 at 5%, and 110000 / 1.1 × 10 / 100 = 10000 at 10%.
                a1 = Math.Round(Convert.ToDouble(subtotalGrav10 - descuentoGrav10) / 1.05 * 5 / 100, candecimales)
                b1 = Math.Round(Convert.ToDouble(subtotalIva - descuentoGrav) / 1.1 * 10 / 100, candecimales)

                ' When both rates are present, any rounding gap against the stored TOTALIVA goes
                ' into a1. For example, a1 5000 and b1 10001 against 15000 gives c1 1 and a1 4999.
                ' When only one rate is present, it takes TOTALIVA as is. When neither is present,
                ' both stay zero.
                If a1 > 0 And b1 > 0 Then

                    Select Case (a1 + b1)
                        Case Is > totalDesc
                            c1 = (a1 + b1) - totalDesc
                            a1 = a1 - c1
                        Case Is < totalDesc
                            c1 = totalDesc - (a1 + b1)
                            a1 = a1 + c1

                    End Select

                ElseIf a1 > 0 And b1 = 0 Then

                    a1 = totalDesc

                ElseIf a1 = 0 And b1 > 0 Then

                    b1 = totalDesc

                End If

                row("Numero10") = a1
                row("Numero11") = b1
                row("Numero12") = totalDesc

                Dim DesMoneda As String
                DesMoneda = dtCabecera.Rows(0)("DESMONEDA")

                ' The total in words is prefixed by the currency description, using the same
                ' rounded grand total shown in Numero9.
                row("Campo9") = DesMoneda & " " & Global.Funcion.Funcion.NumeroaLetras(Math.Round(subtotalGrav, candecimales))
                row("Campo10") = presupuestos
                ds.Tables("Detalle").Rows.Add(row)

            Next

        Catch ex As Exception
            ' Any error is shown in a message box and then swallowed; the dataset is cleared
            ' so no partly filled invoice is returned.
            MsgBox(ex.ToString)
            ds.Clear()

        Finally
            ' Runs after both success and failure, so the connection opened above is always
            ' released.
            ser.Cerrar(sqlc)
        End Try

        ' After an error this is the same dataset, left empty.
        Return ds


    End Function
End Class
