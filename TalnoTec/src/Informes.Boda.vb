' Builds the printable data for one wedding record as a DataSet with a Cabecera table and a
' Detalle table. A single SQL query returns one row per detail line, and each row repeats the
' header, bride, groom, currency and company values beside the line's product, tax rate and
' optional guest client. The loop turns each query row into a Detalle line, sorting its amount
' into the exempt, 5% or 10% column and adding up per-rate subtotals and discount amounts.
' Optional discount rows, blank filler rows and a closing "PIE" row with totals, tax breakdown and
' the amount in words follow.
Imports BD
Imports System.Data.SqlClient
Imports Funcion


Partial Public Class Informes

#Region "INFORMES GENERICOS"
    ''' <summary>
    ''' Returns the shared DataSet filled for the wedding codBoda, with amounts rounded to
    ''' candecimales places and titulo stored in the header row; if anything fails, the same DataSet
    ''' comes back cleared.
    ''' </summary>
    Public Function ImpBoda(ByVal codBoda As Long, ByVal candecimales As Integer, ByVal titulo As Byte) As DataSet

        ' The DataSet is a shared member, so earlier contents are cleared before this report
        ' refills it.
        ds.Clear()
        sql = ""
        ' The inner joins drop the whole wedding if any joined record is missing, including one
        ' without detail lines. The LEFT JOIN keeps lines with no guest client, and ISNULL turns
        ' those into 0 and empty strings. Lines come back in LINEANUMERO order.
        sql = " /*CABECERA*/ " & vbCrLf &
            " SELECT " & vbCrLf &
            " E.NOMFANTASIA AS NOMFANTASIA, " & vbCrLf &
            " B.CODBODA AS CODBODA, B.NUMBODA AS NUMERO, " & vbCrLf &
            " RTRIM(TC.DESCOMPROBANTE) AS COMPROBANTE, " & vbCrLf &
            " CONVERT(VARCHAR(10), B.FECHABODA, 103) AS FECHABODA, " & vbCrLf &
            " B.MODALIDADPAGO AS MODALIDADPAGO, " & vbCrLf &
            " B.CODMONEDA, RTRIM(M.NUMMONEDA) AS NUMMONEDA, RTRIM(M.DESMONEDA) AS DESMONEDA, " & vbCrLf &
            " B.COTIZACION1 AS COTIZACION, B.TIPOBODA, " & vbCrLf &
            " B.PORCENTAJEDESCUENTO, B.TOTALEXENTA, B.TOTALGRAVADA, B.TOTALDESCUENTO, B.TOTALIVA, " & vbCrLf &
            " I.COHEFICIENTE, " & vbCrLf &
            " RTRIM(CL1.NUMCLIENTE) AS NUMCLIENTENOVIA, RTRIM(CL1.APELLIDO) + ', ' + RTRIM(CL1.NOMBRE) AS CLIENTENOVIA, " & vbCrLf &
            " RTRIM(CL1.NOMBRE) AS NOMBRENOVIA, RTRIM(CL1.APELLIDO) AS APELLIDONOVIA, " & vbCrLf &
            " RTRIM(CL1.RUC) AS RUCNOVIA, RTRIM(CL1.NUMCEDULA) AS NUMCEDULANOVIA, " & vbCrLf &
            " RTRIM(B.DIRECCIONNOVIA) AS DIRECCIONNOVIA, " & vbCrLf &
            " RTRIM(CL1.TELEFONO) AS TELEFONONOVIA, RTRIM(CL1.CELULAR) AS CELULARNOVIA, " & vbCrLf &
            " RTRIM(CL2.NUMCLIENTE) AS NUMCLIENTENOVIO, RTRIM(CL2.APELLIDO) + ', ' + RTRIM(CL2.NOMBRE) AS CLIENTENOVIO, " & vbCrLf &
            " RTRIM(CL2.NOMBRE) AS NOMBRENOVIO, RTRIM(CL2.APELLIDO) AS APELLIDONOVIO, " & vbCrLf &
            " RTRIM(CL2.RUC) AS RUCNOVIO, RTRIM(CL2.NUMCEDULA) AS NUMCEDULANOVIO, " & vbCrLf &
            " RTRIM(B.DIRECCIONNOVIO) AS DIRECCIONNOVIO, " & vbCrLf &
            " RTRIM(CL2.TELEFONO) AS TELEFONONOVIO, RTRIM(CL2.CELULAR) AS CELULARNOVIO, " & vbCrLf &
            " " & vbCrLf &
            " /*DETALLE*/ " & vbCrLf &
            " BD.CANTIDAD, 0 AS COSTOPROMEDIO, BD.COSTOULTIMO, " & vbCrLf &
            " BD.PRECIOVENTABRUTO, BD.PRECIOVENTANETO, BD.PRECIOVENTALISTA, " & vbCrLf &
            " BD.IVA, BD.DESCUENTO, BD.PORCENCOMI, " & vbCrLf &
            " BD.CODPRODUCTO AS CODPRODUCTO, RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, ISNULL(RTRIM(P.DESPRODUCTO),'') AS DESPRODUCTO, " & vbCrLf &
            " BD.ENVIADO, " & vbCrLf &
            " --BD.CODCLIENTE, RTRIM(C.NUMCLIENTE) AS NUMCLIENTEINVITADO, RTRIM(C.APELLIDO)+', '+RTRIM(C.NOMBRE) AS CLIENTEINVITADO " & vbCrLf &
            " ISNULL(BD.CODCLIENTE,0) AS CODCLIENTE, ISNULL(RTRIM(C.NUMCLIENTE),'') AS NUMCLIENTEINVITADO, " & vbCrLf &
            " ISNULL(RTRIM(C.APELLIDO)+', '+ RTRIM(C.NOMBRE),'') AS CLIENTEINVITADO " & vbCrLf &
            " FROM BODAS B " & vbCrLf &
            " INNER JOIN TIPOCOMPROBANTE TC ON TC.CODCOMPROBANTE = B.CODCOMPROBANTE " & vbCrLf &
            " INNER JOIN CLIENTES CL1 ON CL1.CODCLIENTE = B.CODCLIENTENOVIA " & vbCrLf &
            " INNER JOIN CLIENTES CL2 ON CL2.CODCLIENTE = B.CODCLIENTENOVIO " & vbCrLf &
            " INNER JOIN MONEDA M ON M.CODMONEDA = B.CODMONEDA " & vbCrLf &
            " INNER JOIN SUCURSAL S ON S.CODSUCURSAL = B.CODSUCURSAL " & vbCrLf &
            " INNER JOIN BODASDETALLE BD ON BD.CODBODA = B.CODBODA " & vbCrLf &
            " LEFT OUTER JOIN CLIENTES C ON C.CODCLIENTE = BD.CODCLIENTE " & vbCrLf &
            " INNER JOIN PRODUCTOS P ON P.CODPRODUCTO = BD.CODPRODUCTO " & vbCrLf &
            " INNER JOIN IVA I ON P.CODIVA = I.CODIVA " & vbCrLf &
            " INNER JOIN UNIDADMEDIDA U ON P.CODMEDIDA = U.CODMEDIDA " & vbCrLf &
            " INNER JOIN EMPRESA E ON E.CODEMPRESA = B.CODEMPRESA " & vbCrLf &
            " WHERE B.CODBODA = " & codBoda & " " & vbCrLf &
            " ORDER BY BD.LINEANUMERO "

        Try

            ' The XML read from direccion must supply the Cabecera and Detalle tables and the
            ' Campo and Numero columns written below.
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            Dim TEMP As New DataTable("BODA")
            da = New SqlDataAdapter(cmd)
            ' TEMP holds one row per detail line, and every row carries the same header values, so
            ' any row can be read for header data.
            da.Fill(TEMP)
            Dim i As Integer
            Dim j As Integer

            ' The outer loop runs once, and i tags every Detalle row through Campo1 with the value
            ' 1.
            For i = 1 To 1
                Dim subtotal As Decimal = 0
                Dim MontoIva As Object = 0
                Dim MontoIva10 As Decimal = 0
                Dim descexento As Decimal = 0
                Dim desciva5 As Decimal = 0
                Dim desciva10 As Decimal = 0
                Dim total As Decimal = 0
                Dim subiva5 As Decimal = 0
                Dim subiva10 As Decimal = 0
                Dim subtotalgravado As Decimal
                Dim subtotalexento As Decimal
                Dim descuento As Decimal
                ' These header totals are filled again on every detail row inside the loop, so
                ' after it they hold the wedding's own stored totals.
                Dim totaliva, totaldesc As Decimal
                Dim tipoboda As Long


                If i = 1 Then
                    row = ds.Tables("Cabecera").NewRow
                    row("Numero1") = candecimales
                    row("Campo1") = TEMP.Rows(j)("NOMFANTASIA")
                    ' Numero1 is written twice, so the header keeps titulo and candecimales is not
                    ' kept there.
                    row("Numero1") = titulo
                    ds.Tables("Cabecera").Rows.Add(row)
                End If

                For j = 0 To TEMP.Rows.Count - 1
                    Dim telf1, telf2, cel1, cel2 As String
                    Dim preciounitario, cant As Decimal

                    row = ds.Tables("Detalle").NewRow
                    row("Campo1") = i
                    row("Campo2") = TEMP.Rows(j)("COMPROBANTE") & " Nº " & TEMP.Rows(j)("NUMERO")
                    row("Campo16") = "Nº " & TEMP.Rows(j)("NUMERO")

                    ' Puts an "XXX" mark in Campo3 when MODALIDADPAGO is "0" and in Campo4
                    ' otherwise, so the layout shows one of two checkboxes.
                    If TEMP.Rows(j)("MODALIDADPAGO") = "0" Then
                        row("Campo3") = "XXX"
                        row("Campo4") = ""
                    Else
                        row("Campo3") = ""
                        row("Campo4") = "XXX"
                    End If
                    row("Campo13") = TEMP.Rows(j)("NUMMONEDA")

                    Dim fechapase As Date
                    fechapase = TEMP.Rows(j)("FECHABODA")
                    ' Writes the date as the day, the month name from textomes in upper case, and
                    ' the year, joined with " DE ".
                    row("Campo5") = fechapase.Day & " DE " & textomes(fechapase.Month).ToUpper & " DE " & fechapase.Year
                    row("Campo6") = TEMP.Rows(j)("NOMBRENOVIA") & " - " & TEMP.Rows(j)("NOMBRENOVIO")

                    row("Campo12") = TEMP.Rows(j)("APELLIDONOVIA") & " - " & TEMP.Rows(j)("APELLIDONOVIO")

                    telf1 = TEMP.Rows(j)("TELEFONONOVIA")
                    telf2 = TEMP.Rows(j)("TELEFONONOVIO")
                    cel1 = TEMP.Rows(j)("CELULARNOVIA")
                    cel2 = TEMP.Rows(j)("CELULARNOVIO")


                    ' Landline numbers are shown unless both are empty, in which case the two
                    ' mobile numbers are used instead.
                    If telf1 = "" And telf2 = "" Then
                        row("Campo7") = cel1 & "  -  " & cel2
                    Else
                        row("Campo7") = telf1 & "  -  " & telf2
                    End If

                    ' When the bride's address is empty, only the groom's is shown; otherwise both
                    ' are joined with " - ".
                    If TEMP.Rows(j)("DIRECCIONNOVIA") = "" Then
                        row("Campo10") = TEMP.Rows(j)("DIRECCIONNOVIO")

                    Else
                        row("Campo10") = TEMP.Rows(j)("DIRECCIONNOVIA") & " - " & TEMP.Rows(j)("DIRECCIONNOVIO")
                    End If


                    row("Numero1") = TEMP.Rows(j)("CANTIDAD")
                    row("Campo11") = TEMP.Rows(j)("CODIGOBARRA")
                    row("Campo8") = TEMP.Rows(j)("DESPRODUCTO")
                    row("Numero2") = TEMP.Rows(j)("PRECIOVENTABRUTO")
                    preciounitario = TEMP.Rows(j)("PRECIOVENTABRUTO")
                    cant = TEMP.Rows(j)("CANTIDAD")

                    ' The running total starts from gross price times quantity for each line; tax
                    ' and discount are adjusted after the loop.
                    total = total + (preciounitario * cant)
                    ' Inside the loop descuento holds the line's discount percentage, used for the
                    ' per-line discount amounts below.
                    descuento = TEMP.Rows(j)("DESCUENTO")

                    If TEMP.Rows(j)("ENVIADO") = 0 Then
                        row("Campo14") = "NO"
                    Else
                        row("Campo14") = "SI"
                    End If

                    If TEMP.Rows(j)("NUMCLIENTEINVITADO") = "" Then
                        row("Campo15") = ""
                    Else
                        row("Campo15") = TEMP.Rows(j)("NUMCLIENTEINVITADO") & " - " & TEMP.Rows(j)("CLIENTEINVITADO")
                    End If


                    ' Each line's amount goes into one column: Numero3 if exempt, Numero4 at 5%
                    ' and Numero5 at 10%. The line's discount amount, price × percentage ×
                    ' quantity / 100, is added to the matching accumulator; for example, 1000 × 10
                    ' × 3 / 100 = 300.
                    If CDec(TEMP.Rows(j)("IVA")) = 0 Then
                        row("Numero3") = Math.Round(preciounitario * cant, candecimales)
                        row("Numero4") = 0
                        row("Numero5") = 0
                        subtotal = subtotal + ((preciounitario * descuento * cant) / 100)

                    Else
                        row("Numero3") = 0
                        ' A line rate other than 0, 5 or 10 matches no case, so its amount appears
                        ' in no column and in no subtotal.
                        Select Case TEMP.Rows(j)("IVA")
                            Case 5
                                row("Numero4") = Math.Round(preciounitario * cant, candecimales)
                                row("Numero5") = 0
                                subiva5 = subiva5 + (preciounitario * cant)
                                MontoIva = MontoIva + (preciounitario * descuento * cant) / 100

                            Case 10
                                row("Numero4") = 0
                                row("Numero5") = Math.Round(preciounitario * cant, candecimales)
                                subiva10 = subiva10 + (Math.Round(preciounitario * cant, candecimales))
                                MontoIva10 = MontoIva10 + ((preciounitario * descuento * cant) / 100)

                        End Select
                    End If

                    ds.Tables("Detalle").Rows.Add(row)
                    ' After the line is added, descuento is overwritten with the header's overall
                    ' discount percentage, which decides which discount path is taken after the
                    ' loop.
                    descuento = TEMP.Rows(j)("PORCENTAJEDESCUENTO")
                    subtotalexento = TEMP.Rows(j)("TOTALEXENTA")
                    subtotalgravado = TEMP.Rows(j)("TOTALGRAVADA")
                    totaliva = TEMP.Rows(j)("TOTALIVA")
                    totaldesc = TEMP.Rows(j)("TOTALDESCUENTO")
                    tipoboda = Val(TEMP.Rows(j)("TIPOBODA"))

                Next

                ' For TIPOBODA 0 the stored VAT is added and the discount subtracted; for any
                ' other type only the discount is subtracted. Example: lines of 30000, VAT 2000
                ' and discount 1000 give 31000 for type 0 and 29000 otherwise.
                If tipoboda = 0 Then
                    total = total + totaliva - totaldesc

                Else
                    total = total - totaldesc

                End If

                ' Discount rows are added only when the wedding has a stored total discount: first
                ' the subtotals before discount, then the discount per column.
                If totaldesc <> 0 Then

                    row = ds.Tables("Detalle").NewRow
                    row("Campo1") = i
                    row("Campo8") = "SUB TOTALES SIN DESCUENTO"
                    row("Numero3") = subtotalexento
                    row("Numero4") = Math.Round(subiva5, candecimales)
                    row("Numero5") = Math.Round(subiva10, candecimales)
                    ds.Tables("Detalle").Rows.Add(row)

                    row = ds.Tables("Detalle").NewRow
                    row("Campo1") = i

                    ' A positive overall percentage is applied to each subtotal; for example, 10%
                    ' of a 10% subtotal of 20000 gives 2000. With no percentage, the per-line
                    ' discount amounts summed in the loop are used instead.
                    If descuento > 0 Then
                        row.Item("Campo8") = "DESCUENTO " & vbCrLf & Math.Round(descuento, candecimales).ToString & " %"
                        descexento = Math.Round(((subtotalexento * descuento) / 100), candecimales)



                        If subiva5 > 0 Then
                            desciva5 = Math.Round(((subiva5 * descuento) / 100), candecimales)

                        End If

                        If subiva10 > 0 Then
                            desciva10 = Math.Round(((subiva10 * descuento) / 100), candecimales)
                        End If

                    Else
                        row("Campo8") = "DESCUENTO "
                        descexento = Math.Round(subtotal, candecimales)
                        desciva5 = Math.Round(MontoIva, candecimales)
                        desciva10 = Math.Round(MontoIva10, candecimales)
                    End If

                    row("Numero3") = descexento
                    row("Numero4") = desciva5
                    row("Numero5") = desciva10
                    ds.Tables("Detalle").Rows.Add(row)
                End If
                Dim cantespaciblanco As Integer
                If totaldesc = 0 Then
                    ' Blank rows pad the Detalle table to a fixed length: 45 rows without
                    ' discount, or 13 with the two discount rows. Example: 10 lines give 35 or 3
                    ' blank rows. If there are more lines than that, the count is zero or negative
                    ' and the For loop adds no rows.
                    cantespaciblanco = 45 - TEMP.Rows.Count
                Else
                    cantespaciblanco = 13 - TEMP.Rows.Count
                End If

                For j = 1 To cantespaciblanco
                    row = ds.Tables("Detalle").NewRow
                    row("Campo1") = i
                    row("Campo8") = ""
                    ds.Tables("Detalle").Rows.Add(row)
                Next

                ' The "PIE" row carries the net amount per column after discount and the grand
                ' total.
                row = ds.Tables("Detalle").NewRow
                row("Campo1") = i
                row("Campo8") = "PIE"
                row("Numero6") = Math.Round(subtotalexento - descexento, candecimales)
                row("Numero7") = Math.Round(subiva5 - desciva5, candecimales)
                row("Numero8") = Math.Round(subiva10 - desciva10, candecimales)
                row("Numero9") = Math.Round(total, candecimales)
                Dim ivabis5 As Decimal
                Dim ivabis10 As Decimal
                Dim dif10 As Decimal
                ' Works out the VAT inside a VAT-inclusive amount. Example: 10500 / 1.05 × 5 / 100
                ' = 500 at 5%, and 11000 / 1.1 × 10 / 100 = 1000 at 10%.
                ivabis5 = Math.Round((subiva5 - desciva5) / 1.05 * 5 / 100, candecimales)
                ivabis10 = Math.Round((subiva10 - desciva10) / 1.1 * 10 / 100, candecimales)

                ' When both rates are present, any rounding gap against the stored TOTALIVA is
                ' absorbed by the 5% figure. For example, 500 + 1000 against a stored 1499 makes
                ' the 5% figure 499. When only one rate is present, that rate takes TOTALIVA as it
                ' is.
                If ivabis5 > 0 And ivabis10 > 0 Then
                    If ivabis5 + ivabis10 > totaliva Then
                        dif10 = (ivabis5 + ivabis10) - totaliva
                        ivabis5 = ivabis5 - dif10
                    ElseIf ivabis5 + ivabis10 < totaliva Then
                        dif10 = totaliva - (ivabis5 + ivabis10)
                        ivabis5 = ivabis5 + dif10
                    End If

                ElseIf ivabis5 > 0 And ivabis10 = 0 Then
                    ivabis5 = totaliva

                ElseIf ivabis5 = 0 And ivabis10 > 0 Then
                    ivabis10 = totaliva
                End If
                row("Numero10") = ivabis5
                row("Numero11") = ivabis10
                row("Numero12") = totaliva

                Dim desmoneda As String
                ' The currency description is read from the first row, which works because every
                ' row carries the same header value.
                desmoneda = TEMP.Rows(0)("DESMONEDA")

                ' The rounded total is passed to Funcion.NumeroaLetras, and the currency
                ' description is put in front of the result.
                row("Campo9") = desmoneda & " " & Global.Funcion.Funcion.NumeroaLetras(Math.Round(total, candecimales))

                ds.Tables("Detalle").Rows.Add(row)

            Next

        Catch ex As Exception
            ' Errors are shown in a message box, and the DataSet is returned empty.
            MsgBox(ex.ToString)
            ds.Clear()

        Finally
            ' The connection opened before the query is closed here on both the success path and
            ' the failure path.
            ser.Cerrar(sqlc)
        End Try

        Return ds

    End Function



#End Region

End Class
