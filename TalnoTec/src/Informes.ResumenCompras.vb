Imports BD.ABD
Imports System.Data
Imports System.Data.SqlClient
Imports TxtMoneda
Imports System.Math

Partial Public Class Informes

    Public Function InfResumenComprasCliente(ByVal moneda_descripcion As String, ByVal cotizacion As Decimal, ByVal canDecimales As Integer, ByVal sucursal_desde As String, ByVal suc_descripcion_desde As String, ByVal sucursal_hasta As String, ByVal suc_descripcion_hasta As String, ByVal cliente_desde As String, ByVal cli_descripcion_desde As String, ByVal cliente_hasta As String, ByVal cli_descripcion_hasta As String, ByVal moneda_desde As String, ByVal mon_descripcion_desde As String, ByVal moneda_hasta As String, ByVal mon_descripcion_hasta As String, ByVal fecha_desde As String, ByVal fecha_hasta As String, ByVal resumen As Boolean, ByVal titulo As Byte, ByVal tipo As Byte, ByVal condicion As String) As DataSet

        ' Empties every table of the shared dataset so rows from an earlier report run do not mix
        ' into this one; the query text is then rebuilt from scratch.
        ds.Clear()
        sql = ""

        ' Produces one row per branch, customer, calendar month and product. The MAX wrappers only
        ' pick descriptive columns that are constant within a group. CANTIDAD sums quantities, and
        ' IMPORTE sums quantity times net price times the sale's COTIZACION1. Grouping uses MONTH
        ' alone, so the same month of different years falls into one group. condicion is pasted
        ' between the ESTADO filter and GROUP BY with no separator, so it has to begin with AND
        ' and end with a space.
        sql = "SELECT MAX(RTRIM(S.NUMSUCURSAL)) AS  NUMSUCURSAL, MAX(RTRIM(S.DESSUCURSAL)) AS DESSUCURSAL, CONVERT(VARCHAR(10), MAX(V.FECHAVENTA), 103) AS FECHAVENTA, MAX(MONTH(V.FECHAVENTA)) AS MESFECHAVENTA, MAX(RTRIM(M.NUMMONEDA)) AS NUMMONEDA, MAX(RTRIM(M.DESMONEDA)) AS DESMONEDA, MAX(RTRIM(CL.NUMCLIENTE)) AS NUMCLIENTE, MAX(RTRIM(CL.APELLIDO)+' '+RTRIM(CL.NOMBRE)) AS CLIENTE, MAX(RTRIM(P.CODIGOBARRA)) AS CODIGOBARRA, MAX(RTRIM(P.DESPRODUCTO)) AS DESPRODUCTO, SUM(VD.CANTIDADVENTA) AS CANTIDAD, SUM(VD.CANTIDADVENTA * VD.PRECIOVENTANETO * V.COTIZACION1) AS IMPORTE FROM VENTAS V INNER JOIN SUCURSAL S ON V.CODSUCURSAL = S.CODSUCURSAL INNER JOIN MONEDA M ON V.CODMONEDA = M.CODMONEDA INNER JOIN CLIENTES CL ON V.CODCLIENTE = CL.CODCLIENTE INNER JOIN VENTASDETALLE VD ON V.CODVENTA = VD.CODVENTA INNER JOIN PRODUCTOS P ON VD.CODPRODUCTO = P.CODPRODUCTO WHERE V.ESTADO = 0 " & condicion & "GROUP BY V.CODSUCURSAL, V.CODCLIENTE, MONTH(V.FECHAVENTA), P.CODPRODUCTO ORDER BY NUMSUCURSAL, NUMCLIENTE, MESFECHAVENTA, CODIGOBARRA"

        Try
            ' Loads the layout from the path in direccion. The loop below writes into its Detalle
            ' table and the header into Cabecera, so both tables must exist in that file.
            ds.ReadXml(direccion)
            ' ser.Abrir receives sqlc before the command is bound to it, and the Finally block
            ' hands the same connection to ser.Cerrar.
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            While dr.Read
                Dim x As Integer
                row = ds.Tables("Detalle").NewRow
                row("Campo1") = dr("NUMSUCURSAL")
                row("Campo2") = dr("DESSUCURSAL")
                row("Campo3") = dr("NUMCLIENTE")
                row("Campo4") = dr("CLIENTE")
                row("Campo5") = dr("CODIGOBARRA")
                row("Campo6") = dr("DESPRODUCTO")
                ' aux is the second figure stored for the month. It holds the summed quantity when
                ' resumen is False, or the same converted amount as the first figure when resumen
                ' is True. For example, IMPORTE 1 250 000 with cotizacion 5 000 and canDecimales 2
                ' gives 250.00.
                Dim aux As Decimal
                If resumen = False Then
                    aux = dr("CANTIDAD")
                Else
                    aux = Math.Round((dr("IMPORTE") / cotizacion), canDecimales)
                End If
                ' The month number chooses a pair of columns: month m puts the converted amount in
                ' Numero m and aux in Numero m+12, so March goes to Numero3 and Numero15. Each
                ' detail row therefore carries a single month, and a product sold in three months
                ' yields three rows.
                Select Case CInt(dr("MESFECHAVENTA"))
                    Case 1
                        row("Numero1") = Math.Round((dr("IMPORTE") / cotizacion), canDecimales)
                        row("Numero13") = aux
                    Case 2
                        row("Numero2") = Math.Round((dr("IMPORTE") / cotizacion), canDecimales)
                        row("Numero14") = aux
                    Case 3
                        row("Numero3") = Math.Round((dr("IMPORTE") / cotizacion), canDecimales)
                        row("Numero15") = aux
                    Case 4
                        row("Numero4") = Math.Round((dr("IMPORTE") / cotizacion), canDecimales)
                        row("Numero16") = aux
                    Case 5
                        row("Numero5") = Math.Round((dr("IMPORTE") / cotizacion), canDecimales)
                        row("Numero17") = aux
                    Case 6
                        row("Numero6") = Math.Round((dr("IMPORTE") / cotizacion), canDecimales)
                        row("Numero18") = aux
                    Case 7
                        row("Numero7") = Math.Round((dr("IMPORTE") / cotizacion), canDecimales)
                        row("Numero19") = aux
                    Case 8
                        row("Numero8") = Math.Round((dr("IMPORTE") / cotizacion), canDecimales)
                        row("Numero20") = aux
                    Case 9
                        row("Numero9") = Math.Round((dr("IMPORTE") / cotizacion), canDecimales)
                        row("Numero21") = aux
                    Case 10
                        row("Numero10") = Math.Round((dr("IMPORTE") / cotizacion), canDecimales)
                        row("Numero22") = aux
                    Case 11
                        row("Numero11") = Math.Round((dr("IMPORTE") / cotizacion), canDecimales)
                        row("Numero23") = aux
                    Case 12
                        row("Numero12") = Math.Round((dr("IMPORTE") / cotizacion), canDecimales)
                        row("Numero24") = aux
                End Select
                ' Columns not filled for this row are still null, and IsNumeric returns False for
                ' null, so the other 22 month columns become 0.
                For x = 1 To 24
                    If Not IsNumeric(row("Numero" & CStr(x))) Then
                        row("Numero" & CStr(x)) = 0
                    End If
                Next
                ds.Tables("Detalle").Rows.Add(row)
            End While

            ' After the loop, a single Cabecera row records the filter ranges with their
            ' descriptions, the company name, the title code and the currency name used for the
            ' amounts.
            row = ds.Tables("Cabecera").NewRow
            row("Numero1") = titulo
            row("Campo1") = empDescripcion
            row("Campo2") = sucursal_desde
            row("Campo16") = suc_descripcion_desde
            row("Campo3") = sucursal_hasta
            row("Campo17") = suc_descripcion_hasta
            row("Campo4") = cliente_desde
            row("Campo18") = cli_descripcion_desde
            row("Campo5") = cliente_hasta
            row("Campo19") = cli_descripcion_hasta
            row("Campo8") = moneda_desde
            row("Campo22") = mon_descripcion_desde
            row("Campo9") = moneda_hasta
            row("Campo23") = mon_descripcion_hasta
            row("Campo14") = fecha_desde
            row("Campo15") = fecha_hasta
            row("Campo35") = moneda_descripcion
            ds.Tables("Cabecera").Rows.Add(row)
        Catch ex As Exception
            ' Any failure, from reading the layout to a missing column, is shown in a message box
            ' and the dataset is emptied, so the caller receives the tables without rows instead
            ' of an exception.
            MsgBox(ex.ToString)
            ds.Clear()
        Finally
            ' Runs on success and on failure, so sqlc reaches ser.Cerrar even when the query
            ' throws.
            ser.Cerrar(sqlc)
        End Try
        ' Returns the shared ds field itself, so the next report call clears the same object the
        ' caller holds.
        Return ds
    End Function
    ''' <summary>
    ''' Builds a purchase listing with one Detalle row per purchase line. Line figures stay in the
    ''' purchase's own currency, and the invoice total is also given converted to moneda_informe.
    ''' Rows are filtered only by empCodigo and condiciones; the range parameters shown here feed
    ''' the header.
    ''' </summary>
    Public Function InfResumenGeneralCompras(ByVal moneda_informe As Long, ByVal moneda_descripcion As String, ByVal cotizacion As Decimal, ByVal candecimales As Integer, ByVal sucursal_desde As String, ByVal suc_descripcion_desde As String, ByVal sucursal_hasta As String, ByVal suc_descripcion_hasta As String, ByVal codigo_desde As String, ByVal cod_descripcion_desde As String, ByVal codigo_hasta As String, ByVal cod_descripcion_hasta As String, ByVal comprobante_desde As String, ByVal comprobante_descripcion_desde As String, ByVal comprobante_hasta As String, ByVal comprobante_descripcion_hasta As String, ByVal moneda_desde As String, ByVal moneda_descripcion_desde As String, ByVal moneda_hasta As String, ByVal moneda_descripcion_hasta As String, ByVal fecha_desde As String, ByVal fecha_hasta As String, ByVal condiciones As String, ByVal titulo As Byte) As DataSet
        ds.Clear()
        sql = ""

        ' Each result row is one COMPRASDETALLE line joined to its purchase, supplier, branch,
        ' voucher type, currency and product. condiciones is followed directly by ORDER BY, so it
        ' must start with AND. The *ORDEN columns left-pad with zeros so that text order follows
        ' numeric order: '12' becomes '00012' and sorts after '00009'. ULTIMACOTIZACION takes
        ' FACTORVENTA from the latest COTIZACION row for the product's currency dated on or before
        ' the purchase.
        sql = " SELECT RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS SUCURSAL, " & _
                " CONVERT(VARCHAR(10),C.FECHACOMPRA,103) AS FECHACOMPRA, " & _
                " RTRIM(T.NUMTIPOCOMPRO) AS NUMCOMPROBANTE, RTRIM(T.DESCOMPROBANTE) AS TIPOCOMPROBANTE, " & _
                " RTRIM (C.NUMCOMPRA) AS NROCOMPROBANTE, " & _
                " RTRIM(RTRIM(PRO.APELLIDO)+', '+RTRIM(PRO.NOMBRE)) AS PROVEEDOR, " & _
                " C.TOTALEXENTA, C.TOTALGRAVADA, C.TOTALIVA, " & _
                " RTRIM(M.NUMMONEDA) AS NUMMONEDA, RTRIM(M.DESMONEDA) AS MONEDA, " & _
                " C.CODCOMPRA AS CODCOMPRA, " & _
                " C.COTIZACION1 AS COTIZACION, " & _
                " C.COTIZACION2 AS COTIZACION2, " & _
                " REPLICATE('0',5-LEN(S.NUMSUCURSAL))+LTRIM(RTRIM(S.NUMSUCURSAL)) AS NUMSUCURSALORDEN, " & _
                " REPLICATE('0',5-LEN(T.NUMTIPOCOMPRO))+LTRIM(RTRIM(T.NUMTIPOCOMPRO)) AS NUMTIPOCOMPROORDEN, " & _
                " REPLICATE('0',20-LEN(C.NUMCOMPRA))+LTRIM(RTRIM(C.NUMCOMPRA)) AS NROCOMPROBANTEORDEN, " & _
                " RTRIM(P.CODIGOBARRA) AS CODIGO, " & _
                " RTRIM(P.DESPRODUCTO) AS DESCRIPCION, " & _
                " CD.CANTIDADCOMPRA AS CANTIDAD, " & _
                " CD.COSTOUNITARIO AS COSTOUNITARIO, " & _
                " CD.CANTIDADCOMPRA*CD.COSTOUNITARIO AS TOTAL, " & _
                " C.TOTALDESCUENTO AS TOTALDESCUENTO, " & _
                " P.CODMONEDA AS CODMONEDAPRODUCTO, " & _
                " P.CODPRODUCTO AS CODPRODUCTO, " & _
                " P.CODLINEA AS CODLINEA, " & _
                " ISNULL(CD.COSTOPROMEDIO,0) AS COSTOPPRECALCULADO, " & _
                " P.ULTIMOCOSTO AS COSTO, " & _
                " ISNULL((SELECT FACTORVENTA FROM COTIZACION WHERE FECHAMOVIMIENTO = " & _
                " (SELECT  MAX(FECHAMOVIMIENTO) AS MAXIMO FROM COTIZACION WHERE CODEMPRESA = " & empCodigo & " " & _
                " AND CODMONEDA = P.CODMONEDA " & _
                " AND FECHAMOVIMIENTO <= C.FECHACOMPRA)AND CODEMPRESA = " & empCodigo & " " & _
                " AND CODMONEDA = P.CODMONEDA), 0) AS ULTIMACOTIZACION, " & _
                " C.TOTALCOMPRA AS TOTALCOMPRA, " & _
                " CONVERT(VARCHAR(10),C.FECGRA,103) AS FECHAINGRESO, M.CODMONEDA AS CODMONEDA " & _
                " FROM COMPRAS C INNER JOIN COMPRASDETALLE CD ON C.CODCOMPRA = CD.CODCOMPRA " & _
                " INNER JOIN MONEDA M ON C.CODMONEDA = M.CODMONEDA " & _
                " INNER JOIN SUCURSAL S ON C.CODSUCURSAL = S.CODSUCURSAL " & _
                " INNER JOIN TIPOCOMPROBANTE T ON C.CODCOMPROBANTE = T.CODCOMPROBANTE " & _
                " INNER JOIN PROVEEDOR PRO ON C.CODPROVEEDOR = PRO.CODPROVEEDOR " & _
                " INNER JOIN PRODUCTOS P ON CD.CODPRODUCTO = P.CODPRODUCTO " & _
                " WHERE P.CODEMPRESA = " & empCodigo & " " & condiciones & _
                " ORDER BY CAST(C.FECHACOMPRA AS DATETIME), NUMTIPOCOMPROORDEN, NROCOMPROBANTEORDEN, P.CODIGOBARRA "
        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            While dr.Read
                Dim x As Integer
                row = ds.Tables("Detalle").NewRow
                row("Campo1") = dr("NUMSUCURSAL")
                row("Campo3") = dr("NUMCOMPROBANTE")
                row("Campo4") = dr("NROCOMPROBANTE")
                row("Campo2") = dr("FECHACOMPRA")
                row("Campo5") = dr("PROVEEDOR")
                row("Campo6") = dr("NUMMONEDA")
                row("Campo7") = dr("CODIGO")
                row("Campo8") = dr("DESCRIPCION")
                ' Invoice-level figures (exempt, taxed, tax, rate, discount, total) repeat on
                ' every line of the same purchase; only Numero5 to Numero7 vary per line.
                row("Numero1") = dr("TOTALEXENTA")
                row("Numero2") = dr("TOTALGRAVADA")
                row("Numero3") = dr("TOTALIVA")
                row("Numero4") = dr("COTIZACION")
                row("Numero5") = dr("CANTIDAD")
                row("Numero6") = dr("COSTOUNITARIO")
                ' The line total is rounded to candecimales with Math.Round's default to-even
                ' rule: 3 × 1.25 = 3.75 becomes 3.8 with one decimal, while 3.65 would become 3.6.
                row("Numero7") = Math.Round((dr("COSTOUNITARIO") * dr("CANTIDAD")), candecimales)
                row("Numero8") = dr("TOTALDESCUENTO")
                row("Numero9") = dr("TOTALCOMPRA")
                ' Numero9 keeps the total in the purchase currency, and Numero10 holds it in the
                ' report currency. The total is copied as is when the purchase already uses
                ' moneda_informe; otherwise it is multiplied by the purchase's COTIZACION1 and
                ' divided by cotizacion. For example, 100 at 7 000 with cotizacion 5 000 gives
                ' 140.
                If dr("CODMONEDA") = moneda_informe Then
                    row("Numero10") = dr("TOTALCOMPRA")
                Else
                    row("Numero10") = Math.Round(((dr("TOTALCOMPRA") * dr("COTIZACION")) / cotizacion), candecimales)
                End If
                ds.Tables("Detalle").Rows.Add(row)
            End While

            ' A single header row holds the range descriptions, the dates, the report currency
            ' name and the cotizacion used for Numero10.
            row = ds.Tables("Cabecera").NewRow
            row("Numero1") = titulo
            row("Campo1") = empDescripcion
            row("Campo16") = suc_descripcion_desde
            row("Campo17") = suc_descripcion_hasta
            row("Campo18") = cod_descripcion_desde
            row("Campo19") = cod_descripcion_hasta
            row("Campo24") = comprobante_descripcion_desde
            row("Campo25") = comprobante_descripcion_hasta
            row("Campo26") = moneda_descripcion_desde
            row("Campo27") = moneda_descripcion_hasta
            row("Campo14") = fecha_desde
            row("Campo15") = fecha_hasta
            row("Campo28") = moneda_descripcion
            row("Campo29") = cotizacion

            ds.Tables("Cabecera").Rows.Add(row)
        Catch ex As SqlException
            ' Only SqlException is caught here; an error from ReadXml, a missing column or a value
            ' conversion leaves the method as an exception once Finally has run.
            MsgBox(ex.ToString)
            ds.Clear()
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return ds
    End Function
End Class
