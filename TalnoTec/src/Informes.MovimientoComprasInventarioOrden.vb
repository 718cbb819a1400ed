Option Strict Off
Imports System.Data.SqlClient
Imports Funcion.Funciones
Imports System.Net.Mail
Imports Ticket.Imprimir
Imports System.Drawing.Printing
Imports System.Math
Imports TxtMoneda.TextoMoneda

Partial Public Class Informes

    ''' <summary>
    ''' Lists purchase lines with their totals, both in the purchase's own currency and converted to
    ''' the report currency. tipoTotal 0 values lines at COSTOUNITARIO; any other value uses
    ''' COSTOBRUTO. Only empCodigo, candecimales and condiciones shape the query. The various
    ''' description arguments and the two dates are copied into the Cabecera row for printing.
    ''' </summary>
    Public Function InfMovimientoCompras(ByVal moneda_informe As Int64, ByVal moneda_descripcion As String, ByVal cotizacion As Decimal, ByVal candecimales As Integer, ByVal sucursal_desde As String, ByVal suc_descripcion_desde As String, ByVal sucursal_hasta As String, ByVal suc_descripcion_hasta As String, ByVal codigo_desde As String, ByVal cod_descripcion_desde As String, ByVal codigo_hasta As String, ByVal cod_descripcion_hasta As String, ByVal comprobante_desde As String, ByVal comprobante_descripcion_desde As String, ByVal comprobante_hasta As String, ByVal comprobante_descripcion_hasta As String, ByVal producto_desde As String, ByVal producto_descripcion_desde As String, ByVal producto_hasta As String, ByVal producto_descripcion_hasta As String, ByVal moneda_desde As String, ByVal moneda_descripcion_desde As String, ByVal moneda_hasta As String, ByVal moneda_descripcion_hasta As String, ByVal fecha_desde As String, ByVal fecha_hasta As String, ByVal condiciones As String, ByVal TARJETA As Long, ByVal ESN As Long, ByVal SIMCARD As Long, ByVal titulo As Byte, ByVal tipoTotal As Byte) As DataSet
        ds.Clear()

        Dim empresa_direccion As String = ""
        Dim empresa_ciudad As String = ""
        Dim fechahora As String
        Dim condicion As String

        Dim scon As New SqlConnection
        Dim comando As New SqlCommand
        Dim lector As SqlDataReader
        condicion = ""
        ' The query text below embeds empCodigo and candecimales as literals and appends
        ' condiciones after the WHERE test, so condiciones must be empty or start with AND.
        sql = ""
        ' REPLICATE pads codes with leading zeros so that text order matches numeric order: branch
        ' '12' becomes '00012' and sorts after '3', which becomes '00003'. A code longer than the
        ' width makes REPLICATE return NULL, which turns that sort key NULL and sorts it first.
        ' ULTIMACOTIZACION takes FACTORVENTA on the latest COTIZACION date on or before the
        ' purchase date, for the product's currency, and falls back to 0 when there is none.
        sql = " SELECT RTRIM(S.DESSUCURSAL) AS SUCURSAL, " & _
            " REPLICATE('0',5-LEN(S.NUMSUCURSAL))+LTRIM(RTRIM(S.NUMSUCURSAL)) AS NUMSUCURSALORDEN, " & _
            " REPLICATE('0',5-LEN(T.NUMTIPOCOMPRO))+LTRIM(RTRIM(T.NUMTIPOCOMPRO)) AS NUMTIPOCOMPROORDEN, " & _
            " REPLICATE('0',10-LEN(C.NUMCOMPRA))+LTRIM(RTRIM(C.NUMCOMPRA)) AS NROCOMPROBANTEORDEN, " & _
            " CONVERT(VARCHAR(10),C.FECHACOMPRA,103) AS FECHACOMPRA, " & _
            " RTRIM(T.NUMTIPOCOMPRO) AS TIPOCOMPROBANTE, " & _
            "RTRIM (C.NUMCOMPRA) AS NROCOMPROBANTE, " & _
            " RTRIM(PRO.APELLIDO)+' '+RTRIM(PRO.NOMBRE) AS PROVEEDOR, " & _
            " C.TOTALEXENTA, C.TOTALGRAVADA, C.TOTALIVA, " & _
            " M.CODMONEDA, RTRIM(M.NUMMONEDA) AS NUMMONEDA, RTRIM(M.DESMONEDA) AS MONEDA, " & _
            " C.COTIZACION1 AS COTIZACION, RTRIM(P.CODIGOBARRA) AS CODIGO, RTRIM(P.DESPRODUCTO) AS DESCRIPCION, " & _
            " CD.CANTIDADCOMPRA AS CANTIDAD, CD.COSTOUNITARIO AS COSTOUNITARIO, CD.COSTOBRUTO, " & _
            " ISNULL(CD.COSTOPROMEDIO,0) AS COSTOPPRECALCULADO, " & _
            " ISNULL((SELECT FACTORVENTA FROM COTIZACION WHERE FECHAMOVIMIENTO = " & _
            " (SELECT  MAX(FECHAMOVIMIENTO) AS MAXIMO FROM COTIZACION WHERE CODEMPRESA = " & empCodigo & " " & _
            " AND CODMONEDA = P.CODMONEDA " & _
            " AND FECHAMOVIMIENTO <= C.FECHACOMPRA)AND CODEMPRESA = " & empCodigo & " " & _
            " AND CODMONEDA = P.CODMONEDA), 0) AS ULTIMACOTIZACION, " & _
            " ROUND(CD.CANTIDADCOMPRA * CD.COSTOUNITARIO, " & candecimales & ") AS TOTALCOMPRANETO, " & _
            " ROUND(CD.CANTIDADCOMPRA * CD.COSTOBRUTO, " & candecimales & ") AS TOTALCOMPRABRUTO, " & _
            " CD.CANTIDADCOMPRA * CD.COSTOUNITARIO * C.COTIZACION1 AS TOTALCOMPRAINFORMENETO, " & _
            " CD.CANTIDADCOMPRA * CD.COSTOBRUTO * C.COTIZACION1 AS TOTALCOMPRAINFORMEBRUTO " & _
            " FROM COMPRAS C INNER JOIN COMPRASDETALLE CD ON C.CODCOMPRA = CD.CODCOMPRA " & _
            " INNER JOIN MONEDA M ON C.CODMONEDA = M.CODMONEDA " & _
            " INNER JOIN SUCURSAL S ON C.CODSUCURSAL = S.CODSUCURSAL " & _
            " INNER JOIN TIPOCOMPROBANTE T ON C.CODCOMPROBANTE = T.CODCOMPROBANTE " & _
            " INNER JOIN PROVEEDOR PRO ON C.CODPROVEEDOR = PRO.CODPROVEEDOR " & _
            " INNER JOIN PRODUCTOS P ON CD.CODPRODUCTO = P.CODPRODUCTO " & _
            " WHERE P.CODEMPRESA = " & empCodigo & " " & condiciones & _
            " ORDER BY NUMSUCURSALORDEN, NUMTIPOCOMPROORDEN, NROCOMPROBANTEORDEN, P.CODIGOBARRA "
        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            ' scon is opened here together with sqlc and closed with it in Finally; the reader
            ' itself runs on sqlc.
            ser.Abrir(scon)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            comando.Connection = scon

            dr = cmd.ExecuteReader
            While dr.Read
                row = ds.Tables("Detalle").NewRow
                row("Campo1") = dr("SUCURSAL")
                row("Campo2") = dr("FECHACOMPRA")
                row("Campo3") = dr("TIPOCOMPROBANTE")
                row("Campo4") = dr("NROCOMPROBANTE")
                row("Campo5") = dr("PROVEEDOR")
                row("Numero1") = dr("TOTALEXENTA")
                row("Numero2") = dr("TOTALGRAVADA")
                row("Numero3") = dr("TOTALIVA")
                row("Campo6") = dr("MONEDA")
                row("Campo9") = dr("NUMMONEDA")
                row("Numero4") = dr("COTIZACION")
                row("Campo7") = dr("CODIGO")
                row("Campo8") = dr("DESCRIPCION")
                row("Numero5") = dr("CANTIDAD")
                row("Numero6") = dr("COSTOBRUTO")
                row("Numero9") = dr("COSTOUNITARIO")
                ' Numero7 stays in the purchase's own currency, already rounded to candecimales by
                ' SQL ROUND.
                If tipoTotal = 0 Then
                    row("Numero7") = dr("TOTALCOMPRANETO")
                Else
                    row("Numero7") = dr("TOTALCOMPRABRUTO")
                End If
                ' Currency codes are compared, not names. When the purchase is in the report
                ' currency, the SQL-rounded total is reused. Otherwise the unrounded total,
                ' already multiplied by the purchase's COTIZACION1, is divided by cotizacion and
                ' then rounded. For example, 2 units at 70000 with COTIZACION1 1, reported in a
                ' currency whose cotizacion is 7000, gives 140000 / 7000 = 20.00. Math.Round
                ' rounds midpoints to even, whereas SQL ROUND rounds them away from zero.
                If moneda_informe = dr("CODMONEDA") Then
                    If tipoTotal = 0 Then
                        row("Numero8") = dr("TOTALCOMPRANETO")
                    Else
                        row("Numero8") = dr("TOTALCOMPRABRUTO")
                    End If
                Else
                    If tipoTotal = 0 Then
                        row("Numero8") = Math.Round((dr("TOTALCOMPRAINFORMENETO") / cotizacion), candecimales)
                    Else
                        row("Numero8") = Math.Round((dr("TOTALCOMPRAINFORMEBRUTO") / cotizacion), candecimales)
                    End If
                End If
                ds.Tables("Detalle").Rows.Add(row)
            End While
            row = ds.Tables("Cabecera").NewRow
            row("Numero1") = titulo
            row("Campo1") = empDescripcion
            ' Campo2 tells the printed report which cost the totals used, matching the tipoTotal
            ' branch taken in the loop.
            If tipoTotal = 0 Then
                row("Campo2") = "Unitario"
            Else
                row("Campo2") = "Bruto"
            End If
            ' The Campo slots for the ranges, dates, currency and rate match those filled by
            ' InfMovimientoOrden; only Campo2 is particular to this report.
            row("Campo16") = suc_descripcion_desde
            row("Campo17") = suc_descripcion_hasta
            row("Campo18") = cod_descripcion_desde
            row("Campo19") = cod_descripcion_hasta
            row("Campo24") = comprobante_descripcion_desde
            row("Campo25") = comprobante_descripcion_hasta
            row("Campo20") = producto_descripcion_desde
            row("Campo21") = producto_descripcion_hasta
            row("Campo26") = moneda_descripcion_desde
            row("Campo27") = moneda_descripcion_hasta

            row("Campo14") = fecha_desde
            row("Campo15") = fecha_hasta
            row("Campo28") = moneda_descripcion
            row("Campo29") = cotizacion

            ds.Tables("Cabecera").Rows.Add(row)
        Catch ex As Exception
            ' As in the other reports, a failure shows the exception and empties ds, so the caller
            ' never receives a half-built report.
            MsgBox(ex.ToString)
            ds.Clear()
        Finally
            ser.Cerrar(sqlc)
            ser.Cerrar(scon)
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' Lists inventory detail lines valued at their last cost, with a total converted to the report
    ''' currency. cotizacion arrives as text; under Option Strict Off the division and the Numero2
    ''' assignment convert it to a number at run time, so it must parse in the current culture.
    ''' </summary>
    Public Function InfMovimientoInventario(ByVal codMoneda As Int64, ByVal moneda_informe As String, ByVal cotizacion As String, ByVal canDecimales As Integer, ByVal sucursal_desde As String, ByVal suc_descripcion_desde As String, ByVal sucursal_hasta As String, ByVal suc_descripcion_hasta As String, ByVal producto_desde As String, ByVal producto_descripcion_desde As String, ByVal producto_hasta As String, ByVal producto_descripcion_hasta As String, ByVal fecha_desde As String, ByVal fecha_hasta As String, ByVal condiciones As String, ByVal titulo As Byte) As DataSet
        ds.Clear()

        sql = ""
        ' Unlike the purchase report, NUMSUCURSAL is not padded, so branches sort as text: '10'
        ' comes before '9'. TOTALCOSTO uses COSTOULTIMO and is not rounded in SQL. The
        ' COSTOPP-based columns and TOTALINVENTARIO are computed for each row, but Detalle takes
        ' its values from the last-cost columns.
        sql = " SELECT RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, " & _
            " CONVERT(VARCHAR(10),I.FECHAINVENTARIO,103) AS FECHAINVENTARIO, RTRIM(T.DESCOMPROBANTE) AS DESCOMPRO, " & _
            " RTRIM(T.NUMTIPOCOMPRO) AS TIPOCOMPROBANTE, RTRIM (I.NUMINVENTARIO) AS NROINVENTARIO, " & _
            " M.CODMONEDA, RTRIM(M.NUMMONEDA) AS NUMMONEDA, RTRIM(M.DESMONEDA) AS MONEDA, " & _
            "I.COTIZACION1 AS COTIZACION, " & _
            " RTRIM(P.CODIGOBARRA) AS CODIGO, RTRIM(P.DESPRODUCTO) AS DESCRIPCION, " & _
            " INVD.CANTIDAD AS CANTIDAD, INVD.COSTOULTIMO AS COSTO, " & _
            " INVD.CANTIDAD * INVD.COSTOULTIMO AS TOTALCOSTO, " & _
            "INVD.CANTIDAD * INVD.COSTOULTIMO * I.COTIZACION1 AS TOTALCOSTOINFORME, " & _
            " ISNULL(INVD.COSTOPP, 0) AS COSTOPP, (ISNULL(INVD.COSTOPP, 0) * I.COTIZACION1) AS COSTOPPINFORME, " + _
            " CASE M.DECIMALES WHEN 0 THEN ROUND(INVD.CANTIDAD * INVD.COSTOPP, 0) " & _
            " ELSE ROUND(INVD.CANTIDAD * INVD.COSTOPP, " & canDecimales & ") END AS TOTALINVENTARIO, " & _
            "INVD.CANTIDAD * INVD.COSTOPP * I.COTIZACION1 AS TOTALINFORME " & _
            " FROM INVENTARIO I INNER JOIN SUCURSAL S ON I.CODSUCURSAL = S.CODSUCURSAL " & _
            " INNER JOIN TIPOCOMPROBANTE T ON I.CODCOMPROBANTE = T.CODCOMPROBANTE " & _
            " INNER JOIN MONEDA M ON I.CODMONEDA = M.CODMONEDA " & _
            " INNER JOIN INVENTARIODETALLE INVD ON I.CODINVENTARIO = INVD.CODINVENTARIO " & _
            " INNER JOIN PRODUCTOS P ON INVD.CODPRODUCTO = P.CODPRODUCTO " & _
            " WHERE I.CODEMPRESA = " & empCodigo & " " & condiciones & _
            "  ORDER BY NUMSUCURSAL, CODIGO, NUMMONEDA "
        Try
            ' The XML at direccion must supply the Detalle and Cabecera tables before any row is
            ' created.
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)

            cmd.Connection = sqlc
            cmd.CommandText = sql

            dr = cmd.ExecuteReader
            While dr.Read
                row = ds.Tables("Detalle").NewRow
                ' The Campo and Numero slots hold the same kinds of values as in the purchase
                ' report (currency in Campo6 and Campo9, quantity in Numero5, line total in
                ' Numero7), with the branch description added in Campo11.
                row("Campo1") = dr("NUMSUCURSAL")
                row("Campo11") = dr("DESSUCURSAL")
                row("Campo7") = dr("CODIGO")
                row("Campo8") = dr("DESCRIPCION")
                row("Campo9") = dr("NUMMONEDA")
                row("Campo6") = dr("MONEDA")
                row("Campo4") = dr("NROINVENTARIO")
                row("Campo3") = dr("DESCOMPRO")
                row("Campo2") = dr("FECHAINVENTARIO")
                row("Numero4") = dr("COTIZACION")
                row("Numero5") = dr("CANTIDAD")
                row("Numero6") = dr("COSTO")
                row("Numero7") = dr("TOTALCOSTO")
                ' When the inventory is in the report currency, the last-cost total is rounded
                ' here; for example, 3 × 12.347 = 37.041 becomes 37.04 with canDecimales 2.
                ' Otherwise TOTALCOSTOINFORME, already multiplied by the inventory's COTIZACION1,
                ' is divided by cotizacion and then rounded.
                If codMoneda = dr("CODMONEDA") Then
                    row("Numero8") = Math.Round(dr("TOTALCOSTO"), canDecimales)
                Else
                    row("Numero8") = Math.Round((dr("TOTALCOSTOINFORME") / cotizacion), canDecimales)
                End If
                ds.Tables("Detalle").Rows.Add(row)
            End While
            row = ds.Tables("Cabecera").NewRow
            row("Numero1") = titulo
            Dim titulo2 As Byte = row("Numero1")
            row("Campo1") = empDescripcion
            row("Campo16") = suc_descripcion_desde
            row("Campo17") = suc_descripcion_hasta
            row("Campo18") = producto_descripcion_desde
            row("Campo19") = producto_descripcion_hasta
            row("Campo14") = fecha_desde
            row("Campo15") = fecha_hasta
            ' Campo28 receives the report currency description and Numero2 the rate used in the
            ' conversions above, so the printed heading can show both.
            row("Campo28") = moneda_informe
            row("Numero2") = cotizacion
            ds.Tables("Cabecera").Rows.Add(row)
        Catch ex As Exception
            ' The error path matches the other reports: the message is shown and ds is emptied
            ' before it is returned.
            MsgBox(ex.ToString)
            ds.Clear()
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' Lists purchase-order lines with their ordered and authorised quantities, the line total in
    ''' the order's own currency, and the same total converted to the report currency. The query is
    ''' filtered only by empCodigo and condiciones; the range descriptions, dates, currency and rate
    ''' go into the Cabecera row.
    ''' </summary>
    Public Function InfMovimientoOrden(ByVal moneda_informe As Int64, ByVal moneda_descripcion As String, ByVal cotizacion As Decimal, ByVal candecimales As Integer, ByVal sucursal_desde As String, ByVal suc_descripcion_desde As String, ByVal sucursal_hasta As String, ByVal suc_descripcion_hasta As String, ByVal codigo_desde As String, ByVal cod_descripcion_desde As String, ByVal codigo_hasta As String, ByVal cod_descripcion_hasta As String, ByVal comprobante_desde As String, ByVal comprobante_descripcion_desde As String, ByVal comprobante_hasta As String, ByVal comprobante_descripcion_hasta As String, ByVal producto_desde As String, ByVal producto_descripcion_desde As String, ByVal producto_hasta As String, ByVal producto_descripcion_hasta As String, ByVal moneda_desde As String, ByVal moneda_descripcion_desde As String, ByVal moneda_hasta As String, ByVal moneda_descripcion_hasta As String, ByVal fecha_desde As String, ByVal fecha_hasta As String, ByVal condiciones As String, ByVal titulo As Byte) As DataSet
        ds.Clear()

        sql = ""
        ' A NULL CANTIDADAUTORI is reported as 0. TOTAL is quantity times cost with no rounding,
        ' and TOTALINFORME multiplies it by the order's COTIZACION1. Sorting uses the unpadded
        ' texts, so '10' sorts before '9' in both branch and order number.
        sql = " SELECT RTRIM(P.CODIGOBARRA) AS CODIGO, RTRIM(P.DESPRODUCTO) AS DESCRIPCION, " & _
            " RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS SUCURSAL, " & _
            " RTRIM(PRO.NUMPROVEEDOR) AS NUMPROVEEDOR, " & _
            " RTRIM(PRO.APELLIDO)+' '+RTRIM(PRO.NOMBRE) AS PROVEEDOR, " & _
            " RTRIM(TC.NUMTIPOCOMPRO) AS TIPOCOMPROBANTE, " & _
            " RTRIM(TC.DESCOMPROBANTE) AS DESCOMPROBANTE, " & _
            " RTRIM(M.NUMMONEDA) AS NUMMONEDA, RTRIM(M.DESMONEDA) AS MONEDA, " & _
            " RTRIM(OC.NUMORDENCOMPRA) AS NROORDEN, " & _
            " OC.CODMONEDA AS CODMONEDA, OC.COTIZACION1 AS COTIZACION, " & _
            " OC.COTIZACION2 AS COTIZACION2, " & _
            " CONVERT(VARCHAR(10),OC.FECHAORDEN,103) AS FECHAORDEN, " & _
            " OCD.CANTIDAD AS CANTIDAD, OCD.COSTO AS COSTO, " & _
            " ISNULL(OCD.CANTIDADAUTORI,0) AS CANTAUTORIZADA, " & _
            " (OCD.CANTIDAD*OCD.COSTO) AS TOTAL, " & _
            " ((OCD.CANTIDAD*OCD.COSTO)*OC.COTIZACION1) AS TOTALINFORME " & _
            " FROM ORDENCOMPRA OC " & _
            " INNER JOIN ORDENCOMPRADETALLE OCD ON OC.CODORDENCOMPRA = OCD.CODORDENCOMPRA " & _
            " INNER JOIN PRODUCTOS P ON P.CODPRODUCTO = OCD.CODPRODUCTO " & _
            " INNER JOIN SUCURSAL S ON S.CODSUCURSAL = OC.CODSUCURSAL " & _
            " INNER JOIN PROVEEDOR PRO ON PRO.CODPROVEEDOR = OC.CODPROVEEDOR " & _
            " INNER JOIN TIPOCOMPROBANTE TC ON TC.CODCOMPROBANTE = OC.CODCOMPROBANTE " & _
            " INNER JOIN MONEDA M ON M.CODMONEDA = OC.CODMONEDA " & _
            " WHERE OC.CODEMPRESA = " & empCodigo & " " & condiciones & _
            "  ORDER BY NUMSUCURSAL, CODIGO, TIPOCOMPROBANTE, NROORDEN "
        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)

            cmd.Connection = sqlc
            cmd.CommandText = sql

            dr = cmd.ExecuteReader
            While dr.Read
                row = ds.Tables("Detalle").NewRow
                row("Campo1") = dr("SUCURSAL")
                row("Campo2") = dr("FECHAORDEN")
                row("Campo3") = dr("TIPOCOMPROBANTE")
                row("Campo4") = dr("NROORDEN")
                row("Campo5") = dr("PROVEEDOR")
                row("Campo6") = dr("MONEDA")
                row("Campo9") = dr("NUMMONEDA")
                row("Numero4") = dr("COTIZACION")
                row("Campo7") = dr("CODIGO")
                row("Campo8") = dr("DESCRIPCION")
                row("Numero5") = dr("CANTIDAD")
                row("Numero6") = dr("CANTAUTORIZADA")
                row("Numero7") = dr("TOTAL")
                ' When the order is in the report currency, TOTAL passes through unrounded. Only
                ' the converted branch is rounded: 4 × 2.5 = 10 in a currency with COTIZACION1
                ' 6900, reported with cotizacion 1, gives 69000 rounded to candecimales.
                If moneda_informe = dr("CODMONEDA") Then
                    row("Numero8") = dr("TOTAL")
                Else
                    row("Numero8") = Math.Round((dr("TOTALINFORME") / cotizacion), candecimales)
                End If
                ds.Tables("Detalle").Rows.Add(row)
            End While
            row = ds.Tables("Cabecera").NewRow
            ' The header uses the same Campo slots as the purchase report, so the ranges, dates,
            ' currency and rate land in the same positions.
            row("Numero1") = titulo
            row("Campo1") = empDescripcion
            row("Campo16") = suc_descripcion_desde
            row("Campo17") = suc_descripcion_hasta
            row("Campo18") = cod_descripcion_desde
            row("Campo19") = cod_descripcion_hasta
            row("Campo24") = comprobante_descripcion_desde
            row("Campo25") = comprobante_descripcion_hasta
            row("Campo20") = producto_descripcion_desde
            row("Campo21") = producto_descripcion_hasta
            row("Campo26") = moneda_descripcion_desde
            row("Campo27") = moneda_descripcion_hasta
            row("Campo14") = fecha_desde
            row("Campo15") = fecha_hasta
            row("Campo28") = moneda_descripcion
            row("Campo29") = cotizacion

            ds.Tables("Cabecera").Rows.Add(row)
        Catch ex As Exception
            ' Any failure while reading or filling shows the exception text and clears ds, leaving
            ' empty tables for the caller.
            MsgBox(ex.ToString)
            ds.Clear()
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return ds

    End Function
End Class
