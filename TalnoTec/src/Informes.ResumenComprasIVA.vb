Imports System.Data.SqlClient

Partial Public Class Informes

#Region "SENT_003"

#Region "COMPRAS"

#Region "RESUMEN DE COMPRAS CON DETALLE DE IVA"

    ''' <summary>
    ''' Genera los datos del resumen de compras con detalle de IVA. Los datos que se devuelven incluyen: información de la sucursal, proveedor, 
    ''' fecha de la compra, tipo de comprobante, monto total, entre otros detalles relevantes.
    ''' </summary>
    ''' <param name="EmpCodigo"></param>
    ''' <param name="EmpDescripcion"></param>
    ''' <param name="desdeSucursal"></param>
    ''' <param name="hastaSucursal"></param>
    ''' <param name="desdeProveedor"></param>
    ''' <param name="hastaProveedor"></param>
    ''' <param name="desdeFecha"></param>
    ''' <param name="hastaFecha"></param>
    ''' <param name="desdeMoneda"></param>
    ''' <param name="hastaMoneda"></param>
    ''' <param name="codMoneda"></param>
    ''' <param name="MonedaInforme"></param>
    ''' <param name="desMonedaInforme"></param>
    ''' <param name="CotizacionMonedaInf"></param>
    ''' <param name="decimalMonedaInf"></param>
    ''' <param name="condiciones"></param>
    ''' <param name="desdeComprobante"></param>
    ''' <param name="hastaComprobante"></param>
    ''' <param name="compra">Especifica si la compra es al contado, crédito o ambas.</param> byte
    ''' <param name="resumen">Indica si se incluye un resumen adicional.</param> byte
    ''' <returns>Un conjunto de datos que contiene la información necesaria para el informe de resumen de compras con detalle de IVA.</returns>
    Public Function infResumenComprasIVA(ByVal EmpCodigo As Long, ByVal EmpDescripcion As String, _
                                                ByVal desdeSucursal As String, ByVal hastaSucursal As String, _
                                                ByVal desdeProveedor As String, ByVal hastaProveedor As String, _
                                                ByVal desdeFecha As String, ByVal hastaFecha As String, _
                                                ByVal desdeMoneda As String, ByVal hastaMoneda As String, _
                                                ByVal codMoneda As Long, _
                                                ByVal MonedaInforme As String, ByVal desMonedaInforme As String, _
                                                ByVal CotizacionMonedaInf As Decimal, ByVal decimalMonedaInf As Integer, _
                                                ByVal condiciones As String, ByVal desdeComprobante As String, ByVal hastaComprobante As String, _
                                                ByVal compra As Byte, ByVal resumen As Byte) As DataSet
        ' Clearing, reloading the layout and ser.Abrir all run before the Try. A failure in any of
        ' them reaches the caller without the message box and without ser.Cerrar.
        ds.Clear()
        ' The Detalle and Cabecera tables filled below come from the layout file at direccion.
        ds.ReadXml(direccion)

        ser.Abrir(sqlc)
        ' The detail query joins two sources with UNION ALL. Both are tagged ORDEN 0 and carry
        ' empty expense-type columns so their column lists line up. Purchases with ESTADO 5 take
        ' tax from MAGICIVA, one row per tax entry, so a purchase with both 5% and 10% entries
        ' appears twice with its invoice totals repeated. Purchases with null ESTADO compute tax
        ' per COMPRASDETALLE line, matching IVA by percentage. condiciones is appended to every
        ' branch, so it may use only aliases present in all of them: C, S, PR, TC and M.
        sql = ""

        'DETALLE

        sql = " /*COMPRAS DEL SISTEMA DE PROVEEDORES*/ " & _
              " SELECT 0 AS ORDEN, RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, " & _
              " RTRIM(PR.NUMPROVEEDOR) AS NUMPROVEEDOR, LTRIM(RTRIM(PR.APELLIDO) + ' ' + RTRIM(PR.NOMBRE)) AS PROVEEDOR, " & _
              " CONVERT(VARCHAR(10), C.FECHACOMPRA, 103) AS FECHACOMPRA, " & _
              " CAST(C.FECHACOMPRA AS DATETIME) AS FECHAORDEN, " & _
              " M.CODMONEDA, RTRIM(M.NUMMONEDA) AS NUMMONEDA, RTRIM(M.DESMONEDA) AS DESMONEDA, C.COTIZACION1 AS COTIZACION, " & _
              " C.CODCOMPRA, RTRIM(TC.NUMTIPOCOMPRO) AS NUMCOMPROBANTE, RTRIM(C.NUMCOMPRA) AS NUMERO, " & _
              " C.TOTALEXENTA, C.TOTALGRAVADA, " & _
              " ISNULL((CASE WHEN I.PORCENTAJEIVA = 5 THEN MI.IMPUESTO END), 0) AS IVA5, " & _
              " ISNULL((CASE WHEN I.PORCENTAJEIVA = 10 THEN MI.IMPUESTO END), 0) AS IVA10, " & _
              " C.TOTALIVA, TOTALCOMPRA AS TOTALFACTURA, '' AS NUMTIPOGASTODET, '' AS DESTIPOGASTODET " & _
              " FROM COMPRAS C INNER JOIN SUCURSAL S ON C.CODSUCURSAL = S.CODSUCURSAL " & _
              " INNER JOIN PROVEEDOR PR ON C.CODPROVEEDOR = PR.CODPROVEEDOR " & _
              " INNER JOIN TIPOCOMPROBANTE TC ON C.CODCOMPROBANTE = TC.CODCOMPROBANTE " & _
              " INNER JOIN MONEDA M ON C.CODMONEDA = M.CODMONEDA " & _
              " INNER JOIN MAGICIVA MI ON C.CODCOMPRA = MI.CODCOMPRA " & _
              " INNER JOIN IVA I ON MI.CODIVA = I.CODIVA " & _
              " WHERE C.ESTADO = 5 " & _
              " AND C.CODEMPRESA = " & EmpCodigo & " " & condiciones & _
              " UNION ALL " & _
              " /*COMPRAS DEL SISTEMA DE STOCK*/ " & _
              " SELECT 0 AS ORDEN, RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, " & _
              " RTRIM(PR.NUMPROVEEDOR) AS NUMPROVEEDOR, LTRIM(RTRIM(PR.APELLIDO) + ' ' + RTRIM(PR.NOMBRE)) AS PROVEEDOR, " & _
              " CONVERT(VARCHAR(10), C.FECHACOMPRA, 103) AS FECHACOMPRA, " & _
              " CAST(C.FECHACOMPRA AS DATETIME) AS FECHAORDEN, " & _
              " M.CODMONEDA, RTRIM(M.NUMMONEDA) AS NUMMONEDA, RTRIM(M.DESMONEDA) AS DESMONEDA, C.COTIZACION1 AS COTIZACION, " & _
              " C.CODCOMPRA, RTRIM(TC.NUMTIPOCOMPRO) AS NUMCOMPROBANTE, RTRIM(C.NUMCOMPRA) AS NUMERO, " & _
              " C.TOTALEXENTA, C.TOTALGRAVADA, " & _
              " ISNULL((CASE WHEN I.PORCENTAJEIVA = 5 THEN (CD.COSTOBRUTO * CD.CANTIDADCOMPRA / I.COHEFICIENTE * I.PORCENTAJEIVA / 100) END), 0) AS IVA5, " & _
              " ISNULL((CASE WHEN I.PORCENTAJEIVA = 10 THEN (CD.COSTOBRUTO * CD.CANTIDADCOMPRA / I.COHEFICIENTE * I.PORCENTAJEIVA / 100) END), 0) AS IVA10, " & _
              " C.TOTALIVA, TOTALCOMPRA AS TOTALFACTURA, '' AS NUMTIPOGASTODET, '' AS DESTIPOGASTODET " & _
              " FROM COMPRAS C INNER JOIN SUCURSAL S ON C.CODSUCURSAL = S.CODSUCURSAL " & _
              " INNER JOIN PROVEEDOR PR ON C.CODPROVEEDOR = PR.CODPROVEEDOR " & _
              " INNER JOIN TIPOCOMPROBANTE TC ON C.CODCOMPROBANTE = TC.CODCOMPROBANTE " & _
              " INNER JOIN MONEDA M ON C.CODMONEDA = M.CODMONEDA " & _
              " INNER JOIN COMPRASDETALLE CD ON C.CODCOMPRA = CD.CODCOMPRA " & _
              " INNER JOIN PRODUCTOS P ON CD.CODPRODUCTO = P.CODPRODUCTO " & _
              " INNER JOIN IVA I ON CD.IVA = I.PORCENTAJEIVA " & _
              " WHERE C.ESTADO IS NULL " & _
              " AND C.CODEMPRESA = " & EmpCodigo & " " & condiciones

        ' With resumen = 1, a third branch tagged ORDEN 1 lists each stock purchase line again
        ' with its own exempt, taxed and tax amounts and its expense type. It shows 'SIN' when no
        ' TIPOGASTODET row matches. Line tax is COSTOBRUTO × CANTIDADCOMPRA / COHEFICIENTE ×
        ' percent / 100, e.g. 11 000 × 2 / 1.1 × 10 / 100 = 2 000. Sorting by ORDEN first keeps
        ' every detail row ahead of the summary rows.
        If resumen = 1 Then

            sql = sql & _
              " UNION ALL " & _
              " /*RESUMEN TIPO GASTO - STOCK*/ " & _
              " SELECT 1 AS ORDEN, '' AS NUMSUCURSAL, '' AS DESSUCURSAL, " & _
              " RTRIM(PR.NUMPROVEEDOR) AS NUMPROVEEDOR, LTRIM(RTRIM(PR.APELLIDO) + ' ' + RTRIM(PR.NOMBRE)) AS PROVEEDOR, " & _
              " CONVERT(VARCHAR(10), C.FECHACOMPRA, 103) AS FECHACOMPRA, " & _
              " '' AS FECHAORDEN, " & _
              " M.CODMONEDA, RTRIM(M.NUMMONEDA) AS NUMMONEDA, RTRIM(M.DESMONEDA) AS DESMONEDA, C.COTIZACION1 AS COTIZACION, " & _
              " C.CODCOMPRA, RTRIM(TC.NUMTIPOCOMPRO) AS NUMCOMPROBANTE, RTRIM(C.NUMCOMPRA) AS NUMERO, " & _
              " ISNULL((CASE WHEN I.PORCENTAJEIVA = 0 THEN (CD.CANTIDADCOMPRA * CD.COSTOUNITARIO) END), 0) AS TOTALEXENTA, " & _
              " ISNULL((CASE WHEN I.PORCENTAJEIVA <> 0 THEN ((CD.CANTIDADCOMPRA * CD.COSTOBRUTO) / I.COHEFICIENTE) END), 0) AS TOTALGRAVADA, " & _
              "  ISNULL((CASE WHEN I.PORCENTAJEIVA = 5 THEN (CD.COSTOBRUTO * CD.CANTIDADCOMPRA / I.COHEFICIENTE * I.PORCENTAJEIVA / 100) END), 0) AS IVA5, " & _
              "  ISNULL((CASE WHEN I.PORCENTAJEIVA = 10 THEN (CD.COSTOBRUTO * CD.CANTIDADCOMPRA / I.COHEFICIENTE * I.PORCENTAJEIVA / 100) END), 0) AS IVA10, " & _
              "  ISNULL((CASE WHEN I.PORCENTAJEIVA = 5 THEN (CD.COSTOBRUTO * CD.CANTIDADCOMPRA / I.COHEFICIENTE * I.PORCENTAJEIVA / 100) END), 0) + " & _
              "  ISNULL((CASE WHEN I.PORCENTAJEIVA = 10 THEN (CD.COSTOBRUTO * CD.CANTIDADCOMPRA / I.COHEFICIENTE * I.PORCENTAJEIVA / 100) END), 0) AS TOTALIVA, " & _
              " (CD.CANTIDADCOMPRA * CD.COSTOBRUTO) AS TOTALFACTURA, " & _
              " ISNULL(RTRIM(TG.NUMTIPOGASTODET), 'SIN') AS NUMTIPOGASTODET, ISNULL(RTRIM(TG.DESTIPOGASTODET),'SIN TIPO DE GASTO') AS DESTIPOGASTODET " & _
              " FROM COMPRAS C INNER JOIN SUCURSAL S ON C.CODSUCURSAL = S.CODSUCURSAL " & _
              " INNER JOIN PROVEEDOR PR ON C.CODPROVEEDOR = PR.CODPROVEEDOR " & _
              " INNER JOIN TIPOCOMPROBANTE TC ON C.CODCOMPROBANTE = TC.CODCOMPROBANTE " & _
              " INNER JOIN MONEDA M ON C.CODMONEDA = M.CODMONEDA " & _
              " INNER JOIN COMPRASDETALLE CD ON C.CODCOMPRA = CD.CODCOMPRA " & _
              " INNER JOIN PRODUCTOS P ON CD.CODPRODUCTO = P.CODPRODUCTO " & _
              " INNER JOIN IVA I ON CD.IVA = I.PORCENTAJEIVA " & _
              " LEFT OUTER JOIN TIPOGASTODET TG ON TG.CODTIPOGASTODET = CD.CODTIPOGASTODET " & _
              " WHERE C.ESTADO IS NULL " & _
              " AND C.CODEMPRESA =   " & EmpCodigo & " " & condiciones & _
              "  ORDER BY ORDEN, DESTIPOGASTODET, NUMSUCURSAL, FECHAORDEN, NUMPROVEEDOR, NUMCOMPROBANTE, NUMERO "
        Else
            ' Without the summary branch, the ORDER BY sorts by branch, date, supplier and
            ' voucher. It is appended after the last branch, so it orders the whole UNION.
            sql = sql & " ORDER BY NUMSUCURSAL, FECHAORDEN, NUMPROVEEDOR, NUMCOMPROBANTE, NUMERO "
        End If

        cmd.Connection = sqlc
        ' A timeout of 0 makes ADO.NET wait with no time limit for the query to finish.
        cmd.CommandTimeout = 0
        cmd.CommandText = sql

        Try
            dr = cmd.ExecuteReader()

            While dr.Read
                row = ds.Tables("Detalle").NewRow

                row("Campo1") = dr("NUMSUCURSAL")
                row("Campo2") = dr("DESSUCURSAL")
                row("Campo3") = dr("NUMPROVEEDOR")
                row("Campo4") = dr("PROVEEDOR")
                row("Campo7") = dr("CODCOMPRA")
                row("Campo8") = dr("FECHACOMPRA")
                ' Voucher type and number are joined with a space into one text column, e.g. type
                ' FC and number 123 give 'FC 123'.
                row("Campo9") = dr("NUMCOMPROBANTE") + " " + dr("NUMERO")
                row("Campo10") = dr("NUMTIPOGASTODET")
                row("Campo11") = dr("DESTIPOGASTODET")

                ' Numero7 carries ORDEN, 0 for detail and 1 for summary rows, so the layout can
                ' tell the two groups apart.
                row("Numero7") = dr("ORDEN")

                ' Amounts are copied when the purchase currency equals codMoneda. Otherwise each
                ' is multiplied by the purchase's COTIZACION1, divided by CotizacionMonedaInf and
                ' rounded to decimalMonedaInf. For example, 1 000 at 7 300 with
                ' CotizacionMonedaInf 1 and 0 decimals gives 7 300 000.
                If codMoneda = dr("CODMONEDA") Then
                    row("Numero1") = dr("TOTALEXENTA")
                    row("Numero2") = dr("TOTALGRAVADA")
                    row("Numero3") = dr("IVA5")
                    row("Numero4") = dr("IVA10")
                    row("Numero5") = dr("TOTALIVA")
                    row("Numero6") = dr("TOTALFACTURA")
                Else
                    row("Numero1") = Math.Round((dr("TOTALEXENTA") * dr("COTIZACION")) / CotizacionMonedaInf, decimalMonedaInf)
                    row("Numero2") = Math.Round((dr("TOTALGRAVADA") * dr("COTIZACION")) / CotizacionMonedaInf, decimalMonedaInf)
                    row("Numero3") = Math.Round((dr("IVA5") * dr("COTIZACION")) / CotizacionMonedaInf, decimalMonedaInf)
                    row("Numero4") = Math.Round((dr("IVA10") * dr("COTIZACION")) / CotizacionMonedaInf, decimalMonedaInf)
                    row("Numero5") = Math.Round((dr("TOTALIVA") * dr("COTIZACION")) / CotizacionMonedaInf, decimalMonedaInf)
                    row("Numero6") = Math.Round((dr("TOTALFACTURA") * dr("COTIZACION")) / CotizacionMonedaInf, decimalMonedaInf)
                End If
                ds.Tables("Detalle").Rows.Add(row)
            End While

            ' The header row echoes the filter ranges and the report currency name. In this method
            ' compra only chooses the label below and plays no part in the query.
            row = ds.Tables("Cabecera").NewRow

            row("Campo1") = EmpDescripcion
            row("Campo2") = desdeSucursal
            row("Campo3") = hastaSucursal
            row("Campo4") = desdeFecha
            row("Campo5") = hastaFecha
            row("Campo6") = desdeComprobante
            row("Campo7") = hastaComprobante
            row("Campo8") = desdeProveedor
            row("Campo9") = hastaProveedor
            row("Campo10") = desdeMoneda
            row("Campo11") = hastaMoneda
            row("Campo12") = desMonedaInforme 'MONEDA A MOSTRAR EN EL INFORME

            ' A compra value other than 0, 1 or 2 leaves Campo14 unset.
            Select Case compra
                Case 0
                    row("Campo14") = "TODOS"
                Case 1
                    row("Campo14") = "CONTADO"
                Case 2
                    row("Campo14") = "CRÉDITO"
            End Select
            ds.Tables("Cabecera").Rows.Add(row)

        Catch ex As Exception
            ' Failures in the query or while filling rows are shown in a message box and the
            ' dataset is emptied, so the caller gets tables without rows.
            MsgBox(ex.ToString)
            ds.Clear()
        Finally
            ' The reader is closed before the connection goes to ser.Cerrar; the Nothing check
            ' skips Close when no reader was ever assigned.
            If dr IsNot Nothing Then dr.Close()
            ser.Cerrar(sqlc)
        End Try

        ' Returns the shared ds itself, so a later call to these report methods clears the object
        ' the caller holds.
        Return ds

    End Function

#End Region

#End Region

#End Region

End Class
