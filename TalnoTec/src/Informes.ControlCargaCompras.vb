Imports System.Data.SqlClient
Partial Public Class Informes

#Region "Declaracion de Variables"

#End Region

#Region "Informes_Gestión comercial_Compras"

    ''' <summary>
    ''' Builds the dataset for the purchases load-control report. One query covers purchases, their
    ''' detail lines, currency, branch, voucher type, supplier and product, and it adds zero-padded
    ''' sort keys and real date columns; orden selects ordering by purchase date (0) or by recording
    ''' date (any other value). Each detail line becomes a Detalle row that also carries its
    ''' purchase's header totals, payment mode, expense type and chosen cost. One Cabecera row then
    ''' records the filter descriptions, cost type and report currency. As in the adjustments
    ''' report, ds is cleared and reshaped from the XML at direccion, the connection is opened and
    ''' closed through ser, and any error shows a message and leaves ds empty.
    ''' </summary>
    Function infControlCargaCompras(ByVal moneda_informe As Long, ByVal moneda_descripcion As String, ByVal cotizacion As Decimal, ByVal candecimales As Integer, ByVal sucursal_desde As String, ByVal suc_descripcion_desde As String, ByVal sucursal_hasta As String, ByVal suc_descripcion_hasta As String, ByVal codigo_desde As String, ByVal cod_descripcion_desde As String, ByVal codigo_hasta As String, ByVal cod_descripcion_hasta As String, ByVal comprobante_desde As String, ByVal comprobante_descripcion_desde As String, ByVal comprobante_hasta As String, ByVal comprobante_descripcion_hasta As String, ByVal moneda_desde As String, ByVal moneda_descripcion_desde As String, ByVal moneda_hasta As String, ByVal moneda_descripcion_hasta As String, ByVal fecha_desde As String, ByVal fecha_hasta As String, ByVal condiciones As String, ByVal titulo As Byte, ByVal tipoCosto As Byte, ByVal orden As Byte) As DataSet
        ds.Clear()
        sql = ""
        ' REPLICATE left-pads codes so text order matches numeric order, for example NUMSUCURSAL
        ' '12' becomes '00012', which sorts after '00009'. The CAST columns exist because
        ' dd/mm/yyyy strings would sort by day first. Lines with no expense type get 'Sin Gasto'.
        ' The company filter is applied on the product, not the purchase. condiciones must begin
        ' with AND when it is not empty; the ORDER BY text added next starts with a space.
        sql = " SELECT RTRIM(S.DESSUCURSAL) AS SUCURSAL, " & _
            " CONVERT(VARCHAR(10),C.FECHACOMPRA,103) AS FECHACOMPRA, " & _
            " CAST(C.FECHACOMPRA AS DATETIME) AS ORDENFECHACOMPRA, " & _
            " CONVERT(VARCHAR(10),C.FECGRA,103) AS FECHAGRABACION, " & _
            " CAST(C.FECGRA AS DATETIME) AS ORDENFECHAGRABACION, " & _
            " C.CODCOMPRA AS CODCOMPRA,  " & _
            " RTRIM(T.DESCOMPROBANTE) AS TIPOCOMPROBANTE, " & _
            " RTRIM (C.NUMCOMPRA) AS NROCOMPROBANTE, " & _
            " RTRIM(RTRIM(PRO.APELLIDO)+', '+RTRIM(PRO.NOMBRE)) AS PROVEEDOR, " & _
            " C.TOTALEXENTA, C.TOTALGRAVADA, C.TOTALIVA, " & _
            " RTRIM(M.DESMONEDA) AS MONEDA, " & _
            " C.CODCOMPRA AS CODCOMPRA, " & _
            " C.COTIZACION1 AS COTIZACION, " & _
            " C.COTIZACION2 AS COTIZACION2, " & _
            " REPLICATE('0',5-LEN(S.NUMSUCURSAL))+LTRIM(RTRIM(S.NUMSUCURSAL)) AS NUMSUCURSALORDEN, " & _
            " REPLICATE('0',5-LEN(T.NUMTIPOCOMPRO))+LTRIM(RTRIM(T.NUMTIPOCOMPRO)) AS NUMTIPOCOMPROORDEN, " & _
            " REPLICATE('0',10-LEN(C.NUMCOMPRA))+LTRIM(RTRIM(C.NUMCOMPRA)) AS NROCOMPROBANTEORDEN, " & _
            " RTRIM(P.CODIGOBARRA) AS CODIGO, " & _
            " RTRIM(P.DESPRODUCTO) AS DESCRIPCION, " & _
            " CD.CANTIDADCOMPRA AS CANTIDAD, " & _
            " CD.COSTOUNITARIO AS COSTOUNITARIO, " & _
            " CD.CANTIDADCOMPRA*CD.COSTOUNITARIO AS TOTAL, " & _
            " C.TOTALDESCUENTO AS TOTALDESCUENTO, " & _
            " P.CODMONEDA AS CODMONEDAPRODUCTO, " & _
            " P.CODPRODUCTO AS CODPRODUCTO, " & _
            " CD.LINEANUMERO AS CODLINEA, " & _
            " ISNULL(CD.COSTOPROMEDIO,0) AS COSTOPPRECALCULADO, " & _
            " ISNULL((SELECT FACTORVENTA FROM COTIZACION WHERE FECHAMOVIMIENTO = " & _
            " (SELECT  MAX(FECHAMOVIMIENTO) AS MAXIMO FROM COTIZACION WHERE CODEMPRESA = " & empCodigo & " " & _
            " AND CODMONEDA = P.CODMONEDA " & _
            " AND FECHAMOVIMIENTO <= C.FECHACOMPRA)AND CODEMPRESA = " & empCodigo & " " & _
            " AND CODMONEDA = P.CODMONEDA), 0) AS ULTIMACOTIZACION, " & _
            " C.TOTALCOMPRA AS TOTALCOMPRA, " & _
            " CONVERT(VARCHAR(10),C.FECGRA,103) AS FECHAINGRESO, M.CODMONEDA AS CODMONEDA, " & _
            " C.MODALIDADPAGO, ISNULL(RTRIM((SELECT TG.DESTIPOGASTODET FROM TIPOGASTODET TG WHERE TG.CODTIPOGASTODET = CD.CODTIPOGASTODET)), 'Sin Gasto') AS DESTIPOGASTODET " & _
            " FROM COMPRAS C INNER JOIN COMPRASDETALLE CD ON C.CODCOMPRA = CD.CODCOMPRA " & _
            " INNER JOIN MONEDA M ON C.CODMONEDA = M.CODMONEDA " & _
            " INNER JOIN SUCURSAL S ON C.CODSUCURSAL = S.CODSUCURSAL " & _
            " INNER JOIN TIPOCOMPROBANTE T ON C.CODCOMPROBANTE = T.CODCOMPROBANTE " & _
            " INNER JOIN PROVEEDOR PRO ON C.CODPROVEEDOR = PRO.CODPROVEEDOR " & _
            " INNER JOIN PRODUCTOS P ON CD.CODPRODUCTO = P.CODPRODUCTO " & _
            " WHERE P.CODEMPRESA = " & empCodigo & " " & condiciones & ""
        ' CODLINEA is the detail line number, so the lines of one purchase keep their entry order
        ' within each date and branch.
        If orden = 0 Then
            sql = sql & " ORDER BY ORDENFECHACOMPRA, NUMSUCURSALORDEN, C.CODCOMPRA, CODLINEA "
        Else
            sql = sql & " ORDER BY ORDENFECHAGRABACION, NUMSUCURSALORDEN, C.CODCOMPRA, CODLINEA "
        End If
        Try
            Try
                ' Detalle and Cabecera, with every column assigned below, must be defined by this
                ' XML.
                ds.ReadXml(direccion)
                ser.Abrir(sqlc)
                Try
                    cmd.Connection = sqlc
                    cmd.CommandText = sql
                    dr = cmd.ExecuteReader
                    While dr.Read
                        row = ds.Tables("Detalle").NewRow
                        row.Item("Campo1") = dr("SUCURSAL")
                        row.Item("Campo3") = dr("TIPOCOMPROBANTE")
                        row.Item("Campo4") = dr("NROCOMPROBANTE")
                        row.Item("Campo7") = dr("CODIGO")
                        ' Campo9 is always the literal "0" in this report.
                        row.Item("Campo9") = "0"
                        row.Item("Campo2") = dr("FECHACOMPRA")
                        row.Item("Campo5") = dr("PROVEEDOR")
                        row.Item("Numero1") = dr("TOTALEXENTA")
                        row.Item("Numero2") = dr("TOTALGRAVADA")
                        row.Item("Numero3") = dr("TOTALIVA")
                        row.Item("Campo6") = dr("MONEDA")
                        row.Item("Numero4") = dr("COTIZACION")
                        row.Item("Campo8") = dr("DESCRIPCION")
                        row.Item("Numero5") = dr("CANTIDAD")

                        ' TOTALDESCUENTO and TOTALCOMPRA are purchase-level amounts, so every line
                        ' of the same purchase repeats the same values.
                        row.Item("Numero8") = dr("TOTALDESCUENTO")
                        row.Item("Numero9") = dr("TOTALCOMPRA")
                        row.Item("Campo13") = dr("CODCOMPRA")
                        row.Item("Campo15") = dr("DESTIPOGASTODET")
                        ' Only the value "0" counts as cash; any other MODALIDADPAGO value is
                        ' labelled as credit.
                        If dr("MODALIDADPAGO") = "0" Then
                            row.Item("Campo12") = "Contado"
                        Else
                            row.Item("Campo12") = "Crédito"
                        End If
                        ' The SQL TOTAL column is not used; the line total is recomputed from the
                        ' chosen unit cost and rounded here. Example: 4.125 × 8 = 33.00 with
                        ' candecimales 2.
                        If tipoCosto = 0 Then
                            row.Item("Numero6") = dr("COSTOPPRECALCULADO")
                            row.Item("Numero7") = Math.Round((dr("COSTOPPRECALCULADO") * dr("CANTIDAD")), candecimales)
                        Else
                            row.Item("Numero6") = dr("COSTOUNITARIO")
                            row.Item("Numero7") = Math.Round((dr("COSTOUNITARIO") * dr("CANTIDAD")), candecimales)
                        End If
                        ' For purchases already in the report currency, Numero10 is the purchase
                        ' total and Numero11 the line total, both without conversion.
                        If dr("CODMONEDA") = moneda_informe Then
                            row.Item("Numero10") = dr("TOTALCOMPRA")
                            If tipoCosto = 0 Then
                                row.Item("Numero11") = Math.Round((dr("COSTOPPRECALCULADO") * dr("CANTIDAD")), candecimales)
                            Else
                                row.Item("Numero11") = Math.Round((dr("COSTOUNITARIO") * dr("CANTIDAD")), candecimales)
                            End If
                        Else
                            ' The purchase total is converted with the purchase's own COTIZACION1
                            ' divided by the report rate. Example: 200 × 7000 / 7000 = 200, while
                            ' with cotizacion 1 it becomes 1400000.
                            row.Item("Numero10") = Math.Round((dr("TOTALCOMPRA") * dr("COTIZACION")) / cotizacion, candecimales)
                            If tipoCosto = 0 Then
                                ' Average cost uses the product-currency rate at the purchase
                                ' date, so it yields 0 when no COTIZACION row precedes that date.
                                ' Unit cost uses the purchase's own rate.
                                row.Item("Numero11") = Math.Round((((dr("COSTOPPRECALCULADO") * dr("ULTIMACOTIZACION")) / cotizacion) * dr("CANTIDAD")), candecimales)
                            Else
                                row.Item("Numero11") = Math.Round((((dr("COSTOUNITARIO") * dr("COTIZACION")) / cotizacion) * dr("CANTIDAD")), candecimales)
                            End If
                        End If
                        ds.Tables("Detalle").Rows.Add(row)
                    End While
                    ' One header row is written after the loop, even when no purchase lines
                    ' matched.
                    row = ds.Tables("Cabecera").NewRow
                    row.Item("Numero1") = titulo
                    row.Item("Campo1") = empDescripcion
                    ' The cost-type label goes in Campo2 here, while the adjustments report puts
                    ' the same label in Campo30.
                    If tipoCosto = 0 Then
                        row.Item("Campo2") = "Promedio"
                    Else
                        row.Item("Campo2") = "Unitario"
                    End If
                    row.Item("Campo16") = suc_descripcion_desde
                    row.Item("Campo17") = suc_descripcion_hasta
                    row.Item("Campo18") = cod_descripcion_desde
                    row.Item("Campo19") = cod_descripcion_hasta
                    row.Item("Campo24") = comprobante_descripcion_desde
                    row.Item("Campo25") = comprobante_descripcion_hasta
                    row.Item("Campo26") = moneda_descripcion_desde
                    row.Item("Campo27") = moneda_descripcion_hasta
                    row.Item("Campo14") = fecha_desde
                    row.Item("Campo15") = fecha_hasta
                    row.Item("Campo28") = moneda_descripcion
                    row.Item("Campo29") = cotizacion
                    ds.Tables("Cabecera").Rows.Add(row)
                Catch ex As SqlClient.SqlException
                    ' A database error discards any partially filled tables, so the caller gets an
                    ' empty dataset. The connection is still closed by the Finally block that
                    ' follows.
                    MsgBox(ex.ToString)
                    ds.Clear()
                Finally
                    ser.Cerrar(sqlc)
                End Try
            Catch ex As Exception
                ' Failures outside the query, such as a bad XML layout, are reported here and also
                ' leave ds empty.
                MsgBox(ex.ToString)
                ds.Clear()
            End Try
        Finally
        End Try
        ' The class-level ds object is returned, so its contents stay valid only until the next
        ' report call clears it.
        Return ds
    End Function
#End Region

End Class
