Imports System.Data.SqlClient
Imports BD.Funciones
Partial Public Class Informes

#Region "TRANSFERENCIAS"
    ''' <summary>
    ''' Builds the stock-transfer report. Each transfer detail line yields one Detalle row with
    ''' origin and destination branch, document, currency, product, quantity, last cost and line
    ''' total. One Cabecera row holds the filter ranges, report currency and rate.
    ''' </summary>
    Public Function InfMovimientoTransferencias(ByVal codMoneda As Long, ByVal moneda_informe As String, ByVal cotizacion As String, ByVal canDecimales As Integer,
                                            ByVal sucursal_desde_origen As String, ByVal suc_descripcion_desde_origen As String,
                                            ByVal sucursal_hasta_origen As String, ByVal suc_descripcion_hasta_origen As String,
                                            ByVal sucursal_desde_destino As String, ByVal suc_descripcion_desde_destino As String,
                                            ByVal sucursal_hasta_destino As String, ByVal suc_descripcion_hasta_destino As String,
                                            ByVal producto_desde As String, ByVal producto_descripcion_desde As String,
                                            ByVal producto_hasta As String, ByVal producto_descripcion_hasta As String,
                                            ByVal fecha_desde As String, ByVal fecha_hasta As String,
                                            ByVal condiciones As String, ByVal titulo As Byte) As DataSet
        ' ds is the same class-level DataSet the other reports return. Clearing it also empties
        ' any earlier result a caller still holds.
        ds.Clear()
        sql = ""

        ' SUCURSAL is joined twice: as origin through T.CODSUCURSAL and as destination through
        ' T.SUCURSALDESTINO. The line total is rounded in SQL to canDecimales, which is written
        ' into the statement as a literal; quantity 4 at COSTOULTIMO 2.5555 with canDecimales 2
        ' gives ROUND(10.222, 2) = 10.22. Nothing separates condiciones from ORDER BY, so a
        ' non-empty condiciones must begin with AND and end in whitespace.
        sql = "SELECT RTRIM(SO.NUMSUCURSAL) AS NUMSUCURSALORIGEN, RTRIM(SO.DESSUCURSAL) AS SUCURSALORIGEN,
            RTRIM(SD.NUMSUCURSAL) AS NUMSUCURSALDESTINO, RTRIM(SD.DESSUCURSAL) AS SUCURSALDESTINO,
			CONVERT(VARCHAR(10),T.FECHATRANSFERENCIA,103) AS FECHATRANSFERENCIA,
			RTRIM(TC.NUMTIPOCOMPRO) AS NUMCOMPROBANTE, RTRIM(TC.DESCOMPROBANTE) AS TIPOCOMPROBANTE,
			RTRIM (T.NUMTRANSFERENCIA) AS NUMERO,
            M.CODMONEDA,
            RTRIM(M.NUMMONEDA) AS NUMMONEDA, RTRIM(M.DESMONEDA) AS MONEDA, 
			T.COTIZACION1 AS COTIZACION,
			RTRIM(P.CODIGOBARRA) AS CODIGO,
			RTRIM(P.DESPRODUCTO) AS DESCRIPCION,
            TD.CANTIDADTRANFERENCIA AS CANTIDAD,
			TD.COSTOULTIMO AS COSTOULTIMO,
			ROUND(TD.CANTIDADTRANFERENCIA * TD.COSTOULTIMO, " & canDecimales & ") AS TOTALTRANSFERENCIA
			FROM TRANFERENCIA T 
			INNER JOIN SUCURSAL SO ON T.CODSUCURSAL = SO.CODSUCURSAL
            INNER JOIN SUCURSAL SD ON T.SUCURSALDESTINO = SD.CODSUCURSAL
			INNER JOIN TIPOCOMPROBANTE TC ON T.CODCOMPROBANTE = TC.CODCOMPROBANTE
            INNER JOIN MONEDA M ON T.CODMONEDA = M.CODMONEDA
            INNER JOIN TRANSFERENCIASDETALLE TD ON T.CODTRANSFERENCIA = TD.CODTRANSFERENCIA
			INNER JOIN PRODUCTOS P ON TD.CODPRODUCTO = P.CODPRODUCTO
			WHERE T.CODEMPRESA = " & empCodigo & " " & condiciones & "ORDER BY NUMSUCURSALORIGEN, NUMSUCURSALDESTINO, 
			P.CODIGOBARRA, M.NUMMONEDA, 
			NUMCOMPROBANTE, NUMERO "

        Try
            ' The Detalle and Cabecera tables come from the file at direccion. Without them the
            ' first NewRow call throws into the Catch.
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            ' While dr.Read advances the reader and stops after the last row. An empty result
            ' leaves Detalle empty, but the header row is still added.
            While dr.Read
                row = ds.Tables("Detalle").NewRow
                row("Campo1") = dr("NUMSUCURSALORIGEN")
                row("Campo15") = dr("SUCURSALORIGEN")
                row("Campo14") = dr("NUMSUCURSALDESTINO")
                row("Campo16") = dr("SUCURSALDESTINO")
                row("Campo2") = dr("FECHATRANSFERENCIA")
                row("Campo3") = dr("NUMCOMPROBANTE")
                row("Campo4") = dr("NUMERO")
                row("Campo6") = dr("MONEDA")
                row("Campo9") = dr("NUMMONEDA")
                ' Numero4 keeps the transfer's own rate, and Numero7 keeps the total in the
                ' transfer's currency, alongside the converted value in Numero8.
                row("Numero4") = dr("COTIZACION")
                row("Campo7") = dr("CODIGO")
                row("Campo8") = dr("DESCRIPCION")
                row("Numero5") = dr("CANTIDAD")
                row("Numero6") = dr("COSTOULTIMO")
                row("Numero7") = dr("TOTALTRANSFERENCIA")
                ' When the transfer is in the report currency, the SQL-rounded total is copied as
                ' is. Otherwise it is multiplied by the transfer's rate, divided by the report
                ' rate cotizacion (a String converted at run time) and rounded to canDecimales.
                ' For example, a total of 150 with COTIZACION 7000 stays 150 when cotizacion is
                ' "7000" and becomes 1050000 when it is "1".
                If codMoneda = dr("CODMONEDA") Then
                    row("Numero8") = dr("TOTALTRANSFERENCIA")
                Else
                    row("Numero8") = Math.Round((dr("TOTALTRANSFERENCIA") * dr("COTIZACION")) / cotizacion, canDecimales)
                End If
                ds.Tables("Detalle").Rows.Add(row)
            End While
            ' This header uses slots different from the sales reports. It stores both the range
            ' codes and their descriptions, the report currency in Campo28, and the rate, still as
            ' text, in Campo29.
            row = ds.Tables("Cabecera").NewRow
            row("Numero1") = titulo
            row("Campo1") = empDescripcion
            row("Campo2") = sucursal_desde_origen
            row("Campo16") = suc_descripcion_desde_origen
            row("Campo3") = sucursal_hasta_origen
            row("Campo10") = sucursal_desde_destino
            row("Campo11") = suc_descripcion_desde_destino
            row("Campo12") = sucursal_hasta_destino
            row("Campo17") = suc_descripcion_hasta_origen
            ' Column lookup by name falls back to a case-insensitive match, so "campo13" reaches
            ' Campo13 as long as no other column differs from it only by case.
            row("campo13") = suc_descripcion_hasta_destino
            row("Campo4") = producto_desde
            row("Campo18") = producto_descripcion_desde
            row("Campo5") = producto_hasta
            row("Campo19") = producto_descripcion_hasta
            row("Campo14") = fecha_desde
            row("Campo15") = fecha_hasta
            row("Campo28") = moneda_informe
            row("Campo29") = cotizacion
            ds.Tables("Cabecera").Rows.Add(row)
        Catch ex As Exception
            ' A failure is shown in a message box and is not rethrown. ds is cleared so the caller
            ' gets empty tables, and the Finally still closes the connection.
            MsgBox(ex.ToString)
            ds.Clear()
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return ds
    End Function
#End Region

#Region "VENTAS"
    ''' <summary>
    ''' Builds the sales movement report from VENTAS and VENTASDETALLE. Each sale line yields one
    ''' Detalle row with branch, customer, seller, product, quantity, prices, net total and
    ''' discount. A Cabecera row holds the filter descriptions, report currency and rate.
    ''' </summary>
    Public Function InfMovimientoVenta(ByVal codMoneda As Long, ByVal moneda_informe As String, ByVal cotizacion As String, ByVal canDecimales As Integer,
                                            ByVal sucursal_desde As String, ByVal suc_descripcion_desde As String,
                                            ByVal sucursal_hasta As String, ByVal suc_descripcion_hasta As String,
                                            ByVal cliente_desde As String, ByVal cli_descripcion_desde As String,
                                            ByVal cliente_hasta As String, ByVal cli_descripcion_hasta As String,
                                            ByVal vendedor_desde As String, ByVal vend_descripcion_desde As String,
                                            ByVal vendedor_hastas As String, ByVal vend_descripcion_hasta As String,
                                            ByVal producto_desde As String, ByVal producto_descripcion_desde As String,
                                            ByVal producto_hasta As String, ByVal producto_descripcion_hasta As String,
                                            ByVal fecha_desde As String, ByVal fecha_hasta As String,
                                            ByVal condiciones As String, ByVal titulo As Byte) As DataSet
        ds.Clear()
        sql = ""

        ' Only sales with ESTADO = 0 are included. condiciones follows the company filter, so it
        ' must be empty or begin with AND. TOTALNETO is quantity × net price, and MONTODESCUENTO
        ' is bruto × quantity × [DESC] / 100; for example, 5 units at bruto 8 with DESC 20 give 8.
        ' The *INFORME variants multiply by the sale's own rate COTIZACION1.
        sql = " SELECT RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS SUCURSAL, 
			CONVERT(VARCHAR(10),V.FECHAVENTA,103) AS FECHAVENTA, 
			RTRIM(T.DESCOMPROBANTE) AS TIPOCOMPROBANTE, RTRIM (V.NUMVENTA) AS NROCOMPROBANTE, 
			RTRIM(RTRIM(CL.APELLIDO)+' '+RTRIM(CL.NOMBRE))AS CLIENTE,  RTRIM(VE.DESVENDEDOR) AS VENDEDOR, 
			V.COTIZACION1 AS COTIZACION, RTRIM(P.CODIGOBARRA) AS CODIGO, RTRIM(P.DESPRODUCTO) AS DESCRIPCION, 
			VD.CANTIDADVENTA AS CANTIDAD, VD.PRECIOVENTABRUTO AS PRECIOVENTABRUTO, 
			VD.PRECIOVENTANETO AS PRECIOVENTANETO, (VD.CANTIDADVENTA * VD.PRECIOVENTANETO) AS TOTALNETO, 
			(VD.CANTIDADVENTA * VD.PRECIOVENTANETO * V.COTIZACION1) AS TOTALNETOINFORME, 
			((VD.PRECIOVENTABRUTO * VD.CANTIDADVENTA * VD.[DESC]) / 100) AS MONTODESCUENTO, 
			((VD.PRECIOVENTABRUTO * VD.CANTIDADVENTA * VD.[DESC] * V.COTIZACION1) / 100) AS MONTODESCUENTOINFORME, 
			RTRIM(M.NUMMONEDA) AS NUMMONEDA, RTRIM(M.DESMONEDA) AS MONEDA, 
            M.CODMONEDA AS CODMONEDA 
			FROM VENTAS V 
			INNER JOIN CLIENTES CL ON V.CODCLIENTE = CL.CODCLIENTE 
            INNER JOIN MONEDA M ON V.CODMONEDA = M.CODMONEDA 
			INNER JOIN TIPOCOMPROBANTE T ON V.CODCOMPROBANTE = T.CODCOMPROBANTE
			INNER JOIN SUCURSAL S ON V.CODSUCURSAL = S.CODSUCURSAL
			INNER JOIN VENDEDOR VE ON V.CODVENDEDOR = VE.CODVENDEDOR
			INNER JOIN VENTASDETALLE VD ON V.CODVENTA = VD.CODVENTA 
			INNER JOIN PRODUCTOs P ON VD.CODPRODUCTO = P.CODPRODUCTO
			WHERE V.ESTADO = 0 AND V.CODEMPRESA = " & empCodigo & " " & condiciones & "
			 ORDER BY NUMSUCURSAL, CODIGO, NUMMONEDA "

        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            ' The reader is consumed row by row. An empty result still produces the header row
            ' below.
            While dr.Read
                row = ds.Tables("Detalle").NewRow
                row("Campo1") = dr("NUMSUCURSAL")
                row("Campo11") = dr("SUCURSAL")
                row("Campo10") = dr("CODIGO")
                row("Campo6") = dr("DESCRIPCION")
                row("Campo8") = dr("NUMMONEDA")
                row("Campo9") = dr("MONEDA")
                row("Campo4") = dr("NROCOMPROBANTE")
                row("Campo3") = dr("TIPOCOMPROBANTE")
                row("Campo5") = dr("CLIENTE")
                row("Campo7") = dr("VENDEDOR")
                row("Campo2") = dr("FECHAVENTA")
                row("Numero1") = dr("CANTIDAD")
                row("Numero2") = dr("PRECIOVENTABRUTO")
                row("Numero3") = dr("PRECIOVENTANETO")
                row("Numero4") = dr("TOTALNETO")
                row("Numero5") = dr("MONTODESCUENTO")
                ' Numero6 carries the net total here, while the return reports put the gross total
                ' in that slot. Conversion follows the same rule: the total is unrounded in the
                ' report currency and otherwise is TOTALNETOINFORME divided by cotizacion, rounded
                ' to canDecimales.
                If codMoneda = dr("CODMONEDA") Then
                    row("Numero6") = dr("TOTALNETO")
                    row("Numero7") = dr("MONTODESCUENTO")
                Else
                    ' cotizacion converts from String at run time. A value that is not numeric
                    ' throws, and the Catch then empties ds.
                    row("Numero6") = Math.Round(dr("TOTALNETOINFORME") / cotizacion, canDecimales)
                    row("Numero7") = Math.Round(dr("MONTODESCUENTOINFORME") / cotizacion, canDecimales)
                End If
                ds.Tables("Detalle").Rows.Add(row)
            End While
            ' The header uses the same slots as the return reports. Numero1 holds the title,
            ' Campo16 to Campo25 the range descriptions and dates, Campo14 the currency name and
            ' Numero2 the rate.
            row = ds.Tables("Cabecera").NewRow
            row("Numero1") = titulo
            Dim tit As Byte = row("Numero1")
            row("Campo1") = empDescripcion
            row("Campo16") = suc_descripcion_desde
            row("Campo17") = suc_descripcion_hasta
            row("Campo18") = cli_descripcion_desde
            row("Campo19") = cli_descripcion_hasta
            row("Campo20") = vend_descripcion_desde
            row("Campo21") = vend_descripcion_hasta
            row("Campo22") = producto_descripcion_desde
            row("Campo23") = producto_descripcion_hasta
            row("Campo24") = fecha_desde
            row("Campo25") = fecha_hasta
            row("Campo14") = moneda_informe
            row("Numero2") = cotizacion
            ds.Tables("Cabecera").Rows.Add(row)
        Catch ex As Exception
            ' Errors are shown in a message box and ds is cleared, so the caller gets empty tables
            ' instead of an exception.
            MsgBox(ex.ToString)
            ds.Clear()
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return ds
    End Function
#End Region

#Region "PRESUPUESTO DE VENTAS"
    ''' <summary>
    ''' Quotation counterpart of InfMovimientoVenta that reads PRESUPUESTOVENTAS and its detail. The
    ''' slot mapping, currency rule and header layout match the sales report, with FECHAPRESUPUESTO
    ''' in Campo2.
    ''' </summary>
    Public Function InfMovimientoPresupuesto(ByVal codMoneda As Long, ByVal moneda_informe As String, ByVal cotizacion As String, ByVal canDecimales As Integer,
                                            ByVal sucursal_desde As String, ByVal suc_descripcion_desde As String,
                                            ByVal sucursal_hasta As String, ByVal suc_descripcion_hasta As String,
                                            ByVal cliente_desde As String, ByVal cli_descripcion_desde As String,
                                            ByVal cliente_hasta As String, ByVal cli_descripcion_hasta As String,
                                            ByVal vendedor_desde As String, ByVal vend_descripcion_desde As String,
                                            ByVal vendedor_hastas As String, ByVal vend_descripcion_hasta As String,
                                            ByVal producto_desde As String, ByVal producto_descripcion_desde As String,
                                            ByVal producto_hasta As String, ByVal producto_descripcion_hasta As String,
                                            ByVal fecha_desde As String, ByVal fecha_hasta As String,
                                            ByVal condiciones As String, ByVal titulo As Byte) As DataSet
        ds.Clear()
        sql = ""

        ' Only quotes with ESTADO = 0 are listed. The detail stores quantity as CANTIDAD and the
        ' discount percentage as DESCUENTO; for example, 2 units at bruto 30 with DESCUENTO 10
        ' give a MONTODESCUENTO of 6. condiciones must again be empty or begin with AND.
        sql = " SELECT RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS SUCURSAL, 
			CONVERT(VARCHAR(10),PV.FECHAPRESUPUESTO,103) AS FECHAPRESUPUESTO, 
			RTRIM(T.DESCOMPROBANTE) AS TIPOCOMPROBANTE, RTRIM (PV.NUMPRESUPUESTO) AS NROCOMPROBANTE, 
			RTRIM(RTRIM(CL.APELLIDO)+' '+RTRIM(CL.NOMBRE))AS CLIENTE,  RTRIM(VE.DESVENDEDOR) AS VENDEDOR, 
			PV.COTIZACION1 AS COTIZACION, RTRIM(P.CODIGOBARRA) AS CODIGO, RTRIM(P.DESPRODUCTO) AS DESCRIPCION, 
			PVD.CANTIDAD AS CANTIDAD, PVD.PRECIOVENTABRUTO AS PRECIOVENTABRUTO, 
			PVD.PRECIOVENTANETO AS PRECIOVENTANETO, (PVD.CANTIDAD * PVD.PRECIOVENTANETO) AS TOTALNETO, 
			(PVD.CANTIDAD * PVD.PRECIOVENTANETO * PV.COTIZACION1) AS TOTALNETOINFORME, 
			((PVD.PRECIOVENTABRUTO * PVD.CANTIDAD * PVD.DESCUENTO) / 100) AS MONTODESCUENTO, 
			((PVD.PRECIOVENTABRUTO * PVD.CANTIDAD * PVD.DESCUENTO * PV.COTIZACION1) / 100) AS MONTODESCUENTOINFORME, 
			RTRIM(M.NUMMONEDA) AS NUMMONEDA, RTRIM(M.DESMONEDA) AS MONEDA, 
            M.CODMONEDA AS CODMONEDA 
			FROM PRESUPUESTOVENTAS PV 
			INNER JOIN CLIENTES CL ON PV.CODCLIENTE = CL.CODCLIENTE 
            INNER JOIN MONEDA M ON PV.CODMONEDA = M.CODMONEDA 
			INNER JOIN TIPOCOMPROBANTE T ON PV.CODCOMPROBANTE = T.CODCOMPROBANTE
			INNER JOIN SUCURSAL S ON PV.CODSUCURSAL = S.CODSUCURSAL
			INNER JOIN VENDEDOR VE ON PV.CODVENDEDOR = VE.CODVENDEDOR
			INNER JOIN PRESUPUESTOVENTASDETALLE PVD ON PV.CODPRESUPUESTO = PVD.CODPRESUPUESTO 
			INNER JOIN PRODUCTOS P ON PVD.CODPRODUCTO = P.CODPRODUCTO
			WHERE PV.ESTADO = 0 AND PV.CODEMPRESA = " & empCodigo & " " & condiciones & "
			 ORDER BY NUMSUCURSAL, CODIGO, NUMMONEDA "

        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            While dr.Read
                row = ds.Tables("Detalle").NewRow
                row("Campo1") = dr("NUMSUCURSAL")
                row("Campo11") = dr("SUCURSAL")
                row("Campo10") = dr("CODIGO")
                row("Campo6") = dr("DESCRIPCION")
                row("Campo8") = dr("NUMMONEDA")
                row("Campo9") = dr("MONEDA")
                row("Campo4") = dr("NROCOMPROBANTE")
                row("Campo3") = dr("TIPOCOMPROBANTE")
                row("Campo5") = dr("CLIENTE")
                row("Campo7") = dr("VENDEDOR")
                row("Campo2") = dr("FECHAPRESUPUESTO")
                row("Numero1") = dr("CANTIDAD")
                row("Numero2") = dr("PRECIOVENTABRUTO")
                row("Numero3") = dr("PRECIOVENTANETO")
                row("Numero4") = dr("TOTALNETO")
                row("Numero5") = dr("MONTODESCUENTO")
                ' Same conversion as the sales report. Totals are copied unrounded when the
                ' quote's currency equals codMoneda, and otherwise the rate-multiplied amount is
                ' divided by cotizacion and rounded to canDecimales.
                If codMoneda = dr("CODMONEDA") Then
                    row("Numero6") = dr("TOTALNETO")
                    row("Numero7") = dr("MONTODESCUENTO")
                Else
                    row("Numero6") = Math.Round(dr("TOTALNETOINFORME") / cotizacion, canDecimales)
                    row("Numero7") = Math.Round(dr("MONTODESCUENTOINFORME") / cotizacion, canDecimales)
                End If
                ds.Tables("Detalle").Rows.Add(row)
            End While
            ' The header row is filled with the same slots as the sales report, so both can share
            ' one layout of the Cabecera table.
            row = ds.Tables("Cabecera").NewRow
            row("Numero1") = titulo
            Dim tit As Byte = row("Numero1")
            row("Campo1") = empDescripcion
            row("Campo16") = suc_descripcion_desde
            row("Campo17") = suc_descripcion_hasta
            row("Campo18") = cli_descripcion_desde
            row("Campo19") = cli_descripcion_hasta
            row("Campo20") = vend_descripcion_desde
            row("Campo21") = vend_descripcion_hasta
            row("Campo22") = producto_descripcion_desde
            row("Campo23") = producto_descripcion_hasta
            row("Campo24") = fecha_desde
            row("Campo25") = fecha_hasta
            row("Campo14") = moneda_informe
            row("Numero2") = cotizacion
            ds.Tables("Cabecera").Rows.Add(row)
        Catch ex As Exception
            ' A failure is reported in a message box and ds is cleared. The Finally still closes
            ' the connection through ser.Cerrar.
            MsgBox(ex.ToString)
            ds.Clear()
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return ds
    End Function
#End Region


End Class
