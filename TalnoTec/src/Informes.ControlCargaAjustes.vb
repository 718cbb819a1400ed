Imports System.Data
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports Funcion
Imports TxtMoneda.CTextoMoneda
Imports Ticket.Ticket
Imports BD.BD


Partial Public Class Informes




#Region "Control Carga Ajustes Autorizados"
    ''' <summary>
    ''' Builds the dataset for the authorized stock-adjustment load-control report. It runs one
    ''' query that joins each adjustment with its detail lines, branch, voucher type, currency,
    ''' concept and product, and copies every result row into the Detalle table. It then adds a
    ''' single Cabecera row holding the filter descriptions. The table layout comes from the XML at
    ''' direccion, which is read into the class-level ds after it is cleared, and the connection is
    ''' opened through ser and closed in a Finally block. tipoCosto selects average cost (0) or last
    ''' cost (any other value), and codMoneda decides whether the report-currency total needs
    ''' conversion. On any error the message is shown and ds is returned empty.
    ''' </summary>
    Function infControlCargaAjustes(ByVal codMoneda As Long, ByVal moneda As String, ByVal cotizacion As String, ByVal candecimales As Integer, ByVal sucursalDesde As String, ByVal sucursalDescripcionDesde As String, ByVal sucursalHasta As String, ByVal sucursalDescripcionHasta As String, ByVal comprobanteDesde As String, ByVal comprobanteDescripcionDesde As String, ByVal comprobanteHasta As String, ByVal comprobanteDescripcionHasta As String, ByVal numeroDesde As String, ByVal numeroHasta As String, ByVal monedaDesde As String, ByVal monedaDescripciondesde As String, ByVal monedaHasta As String, ByVal monedaDescripcionHasta As String, ByVal fechaDesde As String, ByVal fechaHasta As String, ByVal condiciones As String, ByVal titulo As Byte, ByVal tipoCosto As Byte) As DataSet


        ds.Clear()
        sql = ""
        ' ULTIMACOTIZACION is the FACTORVENTA of the product currency's latest COTIZACION row
        ' dated on or before the adjustment, or 0 when there is none. condiciones is pasted
        ' straight before "ORDER BY", so when it is not empty it must start with AND and end with
        ' a space. Dates come back as dd/mm/yyyy text (style 103). TOTAL is already rounded to
        ' candecimales in SQL.
        sql = "SELECT RTRIM(S.NUMSUCURSAL)AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS SUCURSAL, RTRIM(T.NUMTIPOCOMPRO) AS NUMCOMPROBANTE, " +
            "RTRIM(T.DESCOMPROBANTE) AS TIPOCOMPROBANTE, RTRIM(C.NUMCONCEPTO) AS NUMCONCEPTO, RTRIM(C.DESCONCEPTO) AS CONCEPTO, " +
            "CONVERT(VARCHAR(10),A.FECHAAJUSTE,103) AS FECHAAJUSTE, RTRIM(A.NUMAJUSTE) AS NUMERO, " +
            "M.CODMONEDA, RTRIM(M.DESMONEDA) AS MONEDA, A.COTIZACION1 AS COTIZACION, P.CODPRODUCTO AS CODPRODUCTO, " +
            "RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, RTRIM(P.DESPRODUCTO) AS DESCRIPCION,  P.CODLINEA AS CODLINEA, " +
            "A.CODAJUSTE AS CODAJUSTE, AD.CANTIDADAJUSTE AS CANTIDAD, AD.COSTOULTIMO AS COSTOULTIMO, " +
            "ROUND(AD.CANTIDADAJUSTE * AD.COSTOULTIMO, " & candecimales & ") AS TOTAL, A.TOTALCOSTOAJUSTE, " +
            "CONVERT(VARCHAR(10),A.FECGRA,103) AS FECHAINGRESO, " +
            "CASE TIPOAJUSTE WHEN 0 THEN 'Ajuste en menos (-)' WHEN 1 THEN 'Ajuste en mas (+)' END AS TIPO, " +
            "ISNULL(AD.COSTOPROMEDIO,0) AS COSTOPPRECALCULADO, ISNULL((SELECT FACTORVENTA FROM COTIZACION WHERE " +
            "FECHAMOVIMIENTO = (SELECT  MAX(FECHAMOVIMIENTO) AS MAXIMO FROM COTIZACION WHERE CODEMPRESA = " & empCodigo & " AND CODMONEDA = P.CODMONEDA " +
            "AND FECHAMOVIMIENTO <= A.FECHAAJUSTE)AND CODEMPRESA = " & empCodigo & " AND CODMONEDA = P.CODMONEDA), 0) AS ULTIMACOTIZACION " +
            "FROM AJUSTE A INNER JOIN SUCURSAL S ON A.CODSUCURSAL = S.CODSUCURSAL " +
            "INNER JOIN TIPOCOMPROBANTE T ON A.CODCOMPROBANTE = T.CODCOMPROBANTE " +
            "INNER JOIN MONEDA M ON A.CODMONEDA = M.CODMONEDA " +
            "INNER JOIN CONCEPTO C ON A.CODCONCEPTO = C.CODCONCEPTO " +
            "INNER JOIN AJUSTEDETALLE AD ON A.CODAJUSTE = AD.CODAJUSTE " +
            "INNER JOIN PRODUCTOS P ON AD.CODPRODUCTO = P.CODPRODUCTO " +
            "WHERE A.CODEMPRESA = " & empCodigo & " " & condiciones & "ORDER BY NUMSUCURSAL, NUMCOMPROBANTE, A.FECHAAJUSTE, NUMERO, LINEANUMERO"
        Try

            With ds
                ' The Detalle and Cabecera tables and their Campo/Numero columns written below
                ' must exist in this XML, or the first NewRow or Item assignment throws and the
                ' outer Catch empties ds.
                ds.ReadXml(direccion)
                ser.Abrir(sqlc)

                Try
                    cmd.Connection = sqlc
                    cmd.CommandText = sql
                    dr = cmd.ExecuteReader

                    With dr
                        Do While .Read

                            row = ds.Tables("Detalle").NewRow
                            row.Item("Campo1") = dr("NUMSUCURSAL")
                            row.Item("Campo2") = dr("FECHAAJUSTE")
                            row.Item("Campo3") = dr("NUMCOMPROBANTE")
                            row.Item("Campo4") = dr("NUMERO")
                            row.Item("Campo5") = dr("NUMCONCEPTO")
                            row.Item("Campo6") = dr("MONEDA")
                            row.Item("Campo7") = dr("CODIGOBARRA")
                            row.Item("Campo8") = dr("DESCRIPCION")


                            row.Item("Campo9") = dr("SUCURSAL")
                            row.Item("Campo10") = dr("TIPOCOMPROBANTE")
                            row.Item("Campo11") = dr("CONCEPTO")
                            row.Item("Campo12") = dr("TIPO")

                            row.Item("Numero4") = dr("COTIZACION")
                            row.Item("Numero5") = dr("CANTIDAD")

                            ' Average cost is rounded here, while last cost reuses the SQL-rounded
                            ' TOTAL. Example: COSTOPPRECALCULADO 10.333 × CANTIDAD 3 = 30.999,
                            ' which gives 31.00 with candecimales 2.
                            If tipoCosto = 0 Then
                                row.Item("Numero6") = dr("COSTOPPRECALCULADO")
                                row.Item("Numero7") = Math.Round((dr("COSTOPPRECALCULADO") * dr("CANTIDAD")), candecimales)
                            Else
                                row.Item("Numero6") = dr("COSTOULTIMO")
                                row.Item("Numero7") = dr("TOTAL")
                            End If

                            ' When the adjustment is already in the report currency, Numero10
                            ' simply repeats the line total, so no rate is involved.
                            If codMoneda = dr("CODMONEDA") Then
                                If tipoCosto = 0 Then
                                    row.Item("Numero10") = Math.Round((dr("COSTOPPRECALCULADO") * dr("CANTIDAD")), candecimales)
                                Else
                                    row.Item("Numero10") = dr("TOTAL")
                                End If
                            Else
                                If tipoCosto = 0 Then
                                    ' The average cost is revalued with the product-currency rate
                                    ' at the adjustment date and divided by the report rate.
                                    ' Example: 2 × 7000 / 1 × 5 units = 70000. When no rate row
                                    ' exists, ULTIMACOTIZACION is 0, so the result is 0.
                                    row.Item("Numero10") = Math.Round(((dr("COSTOPPRECALCULADO") * dr("ULTIMACOTIZACION")) / cotizacion) * dr("CANTIDAD"), candecimales)
                                Else
                                    ' Last cost uses the adjustment's own COTIZACION1 instead.
                                    ' Example: TOTAL 100 × 7.5 / 1 = 750.
                                    row.Item("Numero10") = Math.Round(((dr("TOTAL") * dr("COTIZACION")) / cotizacion), candecimales)
                                End If
                            End If

                            ds.Tables("Detalle").Rows.Add(row)
                        Loop

                        ' Exactly one header row is added after the loop, even when the query
                        ' returned no detail lines.
                        row = ds.Tables("Cabecera").NewRow
                        row.Item("Numero1") = titulo
                        row.Item("Campo1") = empDescripcion

                        row.Item("Campo16") = sucursalDescripcionDesde
                        row.Item("Campo17") = sucursalDescripcionHasta
                        row.Item("Campo18") = comprobanteDescripcionDesde
                        row.Item("Campo19") = comprobanteDescripcionHasta
                        row.Item("Campo20") = numeroDesde
                        row.Item("Campo21") = numeroHasta
                        row.Item("Campo14") = fechaDesde
                        row.Item("Campo15") = fechaHasta

                        row.Item("Campo28") = moneda
                        row.Item("Campo29") = cotizacion
                        If tipoCosto = 0 Then
                            row.Item("Campo30") = "Promedio"
                        Else
                            row.Item("Campo30") = "Unitario"
                        End If

                        ds.Tables("Cabecera").Rows.Add(row)

                    End With
                Catch ex As SqlException
                    ' A database error leaves Detalle partly filled, so ds is cleared and the
                    ' caller receives an empty dataset. The inner Finally still closes the
                    ' connection.
                    MsgBox(ex.ToString)
                    ds.Clear()
                Finally
                    ser.Cerrar(sqlc)
                End Try

            End With
        Catch ex As Exception
            ' Errors raised before or outside the query, such as an unreadable XML layout, land
            ' here. If ReadXml fails, Abrir has not run, so there is nothing to close.
            MsgBox(ex.ToString)
            ds.Clear()
        Finally

        End Try

        ' The class-level ds object is returned, so the next report call's ds.Clear also empties
        ' what this call returned.
        Return ds
    End Function
#End Region

End Class
