' Builds the data for printing one sale's invoice and lists the payment forms of a cash-register
' entry. ImpfacturaautoimpresorDE2 loads a DataSet layout from XML. It fills "Cabecera" from the
' sale header view plus several scalar lookups, then fills "Detalle" with one row per item. Blank
' rows pad the item list, and a final row carries totals accumulated per tax rate. Both functions
' use the connection, command, reader, adapter and SQL text fields (ser, cmd, cnn, sqlc, dar, da,
' sql), which are not declared in these methods. FormaCobro refills the dtFormaCobro table and
' returns it.
Imports System.Data.SqlClient
Imports Funcion
Imports Ticket
Imports TxtMoneda

Partial Public Class Informes

#Region "Declaraciones"

    'Objeto para leer el resutlado de la consulta de MSSQL
    'Objeto comando para adaptar datos de MSSQL

#End Region

    ''' <summary>
    ''' Returns the invoice DataSet for codventa, using candecimales to round item amounts and to
    ''' set the decimal places of non-PYG sales; errors while building the items leave it empty.
    ''' </summary>
    Public Function ImpfacturaautoimpresorDE2(ByVal codventa As Long,
                                                    ByVal candecimales As Integer,
                                                    ByVal presupuestos As String,
                                                    ByVal detalle As Boolean,
                                                    ByVal veces As Integer) As DataSet

        Dim ds As New DataSet
        ' The XML at direccion must define the "Cabecera" and "Detalle" tables with the Campo and
        ' Numero columns used below, or NewRow fails on a missing table.
        ds.ReadXml(direccion)

        Dim row As DataRow
        Dim codigoregistro As Long
        Dim fcobrar As Integer
        Dim preciobruto As Decimal
        Dim porcendescuento As Decimal
        ' Stays 0 when the header query returns no row, so the totals row then shows no advance
        ' payment.
        Dim montoanticipo As Decimal = 0
        Dim contador As Short = 0


        ser = New BD.ABD
        cmd = New SqlCommand
        cnn = ser.Abrir

        'Carga la cabecera de la VENTA
        Try
            Dim cont As Integer
            Dim pase As Integer
            Dim fechaemision As DateTime
            Dim desmoneda As String
            Dim suc As Short
            ' These Decimal accumulators start at 0 and are summed per item by tax rate; the
            ' totals row is built from them.
            Dim ggexenta, ggdescexenta, gg5, gg10, giva5, giva10, ggdesc5, ggdesc10, ggdescuentos As Decimal


            sql = ""
            ' NUMERO left-pads establishment, expedition point and document number to 3, 3 and 7
            ' digits: 1, 2 and 345 give "0010020000345". The INNER JOINs drop the sale entirely if
            ' its transaction type or currency has no match, so the ISNULLs only cover NULL
            ' columns. CDC is a constant in the query, the same for every sale.
            sql = " SELECT V.CODVENTA, REPLICATE('0', (3 - LEN(establecimientoCodigo))) + CAST(establecimientoCodigo AS varchar) + 
 REPLICATE('0', (3 - LEN(puntoExpedicionCodigo))) + CAST(puntoExpedicionCodigo AS VARCHAR) +  
 REPLICATE('0', (7 - LEN(numeroDocumento))) + CAST(numeroDocumento AS VARCHAR) AS NUMERO, 
 isnull(numeroserie,'') AS SERIE, ISNULL(Convert(varchar(10),fechaInicioTimbrado,103) ,'') AS FECHAINICIOTIMBRADO, 
 numeroTimbrado AS TIMBRADO, CONVERT(VARCHAR(20), fechaHoraEmision, 108) AS FECHAVENTA, 
 V.monedaCodigo AS DESMONEDA, codCliente AS NUMCLIENTE, totalanticipo, V.tipoCambio, razonSocialReceptor AS CLIENTE, 
 rtrim(ISNULL(rucReceptor, '')) AS RUC, RTRIM(isnull(numeroDocumentoReceptor, '')) AS NUMCEDULA, 
 RTRIM(ISNULL(direccionReceptor, '')) AS DIRECCION, /*RTRIM(numeroDocumentoResponsable) AS NUMVENDEDOR,*/  
 RTRIM(ISNULL(telefonoReceptor, '')) AS TELEFONO, (SELECT MODALIDADPAGO FROM VENTAS WHERE CODVENTA = " & codventa & " ) as MODALIDADPAGO, 
 subtotalVentaExento AS TOTALEXENTO, montoTotalGs, totalDescuentos as TOTALDESCUENTO, V.tipoCambio, liquidacionIVA10 as IVA10, 
 liquidacionIVA5 as IVA5, liquidacionTotalIva as TOTALIVA, totalBaseGravada + liquidacionTotalIva As TOTALGRAVADA, 
 totalPagar AS TOTALPAGAR,
'01800369025001001090077322023092718663914854' AS CDC,UPPER(ISNULL(TS.DESTIPOTRANSACCION,'Venta de mercadería'))TIPOTRANSACCION,ISNULL(M.CODESTANDAR,'PYG')DESMONEDASTAN
FROM [dbo].[VISTA_CABECERA_VENTA_DE_PR]  V 
INNER JOIN TIPOTRANSACCION TS ON TS.CODTIPOTRANSACCION = V.tipoTransaccionCodigo
INNER JOIN MONEDA M ON V.monedaCodigo = M.CODESTANDAR
WHERE V.CODVENTA = " & codventa

            cmd.Connection = cnn
            cmd.CommandText = sql

            dar = cmd.ExecuteReader

            While dar.Read
                fechaemision = CDate(dar("FECHAVENTA"))
                desmoneda = dar("DESMONEDA")

                row = ds.Tables("Cabecera").NewRow
                ' Gets the cash-register entry code recorded for this sale; the card lookup below
                ' filters on it.
                codigoregistro = funcion.Validar_Tabla("CODINGRESO", "CAJAFACTURASCOBRADAS", "CODVENTA = " & codventa & " --", codventa, empCodigo)

                ' ISNULL over MAX yields '' when the entry has no card rows; with several cards,
                ' MAX picks the alphabetically last description.
                Dim sqlc As String = "SELECT ISNULL(MAX(RTRIM(TP.DESTARJETA)), '') AS FORMA
FROM CAJATARJETAS FC
INNER JOIN TIPOTARJETA TP ON FC.CODTARJETA = TP.CODTARJETA
WHERE FC.CODINGRESO = " & codigoregistro & ""
                Dim formapago1 As String = funcion.ExecuteScalar(sqlc)
                row("Campo18") = formapago1

                ' MODALIDADPAGO 0 marks a cash sale in Campo2, and any other value marks credit in
                ' Campo3. The Campo1 text set here is replaced by the emission date further down.
                If dar("MODALIDADPAGO") = 0 Then
                    row("Campo1") = "CONTADO"
                    row("Campo2") = "X"
                    row("Campo3") = ""
                    fcobrar = 0
                Else
                    row("Campo1") = "CREDITO"
                    row("Campo2") = ""
                    row("Campo3") = "X"
                    fcobrar = 1
                End If

                ' PYG sales print with 0 decimals and leave preciobruto at 0. Other currencies use
                ' candecimales, keep montoTotalGs for the totals row and show the exchange rate in
                ' Campo26.
                If dar("DESMONEDA") = "PYG" Then
                    row("Numero3") = 0
                Else
                    row("Numero3") = candecimales
                    preciobruto = dar("montoTotalGs")
                    row("Campo26") = funcion.AjusteDecimalesString(dar("tipoCambio"), candecimales)
                End If

                row("Campo5") = dar("NUMERO")
                ' The issuer RUC comes from the company row for empCodigo, not from the sale.
                Dim ruc As String = funcion.ExecuteScalar("select isnull(RTRIM(RUCCONTRIBUYENTE), '') from empresa where CODEMPRESA = " & empCodigo & " ")
                row("Campo10") = ruc
                row("Campo4") = dar("TIMBRADO")
                row("Campo13") = dar("FECHAINICIOTIMBRADO")
                row("Campo1") = CStr(fechaemision.Day) & " DE " & textomes(fechaemision.Month).ToUpper & " DE " & CStr(fechaemision.Year) & "   " & CStr(fechaemision.ToLongTimeString)
                row("Campo6") = dar("CLIENTE")
                row("Campo11") = dar("NUMCLIENTE")
                ' Falls back to the receiver's identity document number when the receiver has no
                ' RUC.
                If dar("RUC") = "" Then row("Campo7") = dar("NUMCEDULA") Else row("Campo7") = dar("RUC")
                Dim Cdcpartido As String = funcion.cdcpartir(dar("CDC"))
                row("Campo23") = Cdcpartido
                row("Campo24") = dar("TIPOTRANSACCION")
                row("Campo25") = dar("DESMONEDASTAN")
                ' With several header rows, the last one read sets the advance amount used in the
                ' totals row.
                montoanticipo = dar("totalanticipo")
                row("Campo8") = dar("DIRECCION")
                row("Campo17") = funcion.ExecuteScalar("SELECT ISNULL(VE.NUMVENDEDOR,'') + ' ' + ISNULL(RTRIM(VE.DESVENDEDOR),'') AS NUMVENDEDOR FROM VENTAS V LEFT JOIN VENDEDOR  VE ON V.CODVENDEDOR = VE.CODVENDEDOR WHERE V.CODVENTA = " & codventa & "")

                suc = funcion.Validar_Tabla("CODSUCURSAL", "VENTAS", "CODVENTA", codventa, empCodigo)

                sqlc = ""
                sqlc = "SELECT S.CODSUCURSAL, ISNULL(S.NUMSUCURSAL, '') AS NUMSUCURSAL, ISNULL(S.DESSUCURSAL, '') AS DESSUCURSAL,
ISNULL(RTRIM(S.DIRECCION), '') AS DIRECCION, ISNULL(RTRIM(S.TELEFONO), '') AS TELEFONO
FROM SUCURSAL S
WHERE S.CODSUCURSAL = " & suc
                Dim dt As DataTable = funcion.CargarDataTable(sqlc)
                ' The branch fields are filled only when the sale's branch exists. The head-office
                ' address is always read from branch code 1.
                If dt.Rows.Count > 0 Then
                    row("Campo27") = "COMERCIAL MODELO S.A."
                    row("Campo28") = "" & dt.Rows(0)("DESSUCURSAL") & ""
                    row("Campo29") = "Direccion de la Sucursal: " & dt.Rows(0)("DIRECCION") & " Tel.: " & dt.Rows(0)("TELEFONO")
                    row("Campo30") = "Direccion de casa Matriz: " & funcion.ExecuteScalar("SELECT DIRECCION FROM SUCURSAL WHERE CODSUCURSAL = 1")
                End If


                ds.Tables("Cabecera").Rows.Add(row)
            End While
            ' An empty result only shows a warning; the item query still runs, and Cabecera stays
            ' without rows.
            If dar.HasRows = False Then MsgBox("No se obtuvieron los datos a imprimir.", vbExclamation + vbOKOnly, "ATENCIÓN")
            dar.Close()

            sql = ""
            ' Per-unit discount ImporteDescItems is subtracted for the net price and multiplied by
            ' quantity for the line discount: price 10000, discount 1000, quantity 3 give
            ' PRECIONETO 9000 and TOTALDESCUENTO 3000. Ordering by lineanumero keeps the printed
            ' order.
            sql = " SELECT CODVENTA, Cantidad AS CANTIDADVENTA, lineanumero, PrecioUnitario AS PRECIOVENTABRUTO, 
PrecioUnitario - ImporteDescItems As PRECIOSANYCER, total As TOTALNETO, 
PrecioUnitario - ImporteDescItems AS PRECIONETO, ImporteDescItems * Cantidad AS TOTALDESCUENTO, 
TasaImpuesto AS IVA, porcentajedescuento AS PORCENDESCUENTO, Codigo AS CODIGOBARRA, 
Descripcion AS DESPRODUCTO, liquidacionIva AS TOTALIVA, 
(SELECT MAX(NUMMEDIDA) FROM UNIDADMEDIDA U WHERE U.CODUNIDADMEDIDADE = unidadMedida) AS NUMMEDIDA 
FROM [dbo].[V_FACTURA_DETALLE] WHERE CODVENTA = " & codventa & " 
ORDER BY lineanumero "

            cmd.Connection = cnn
            cmd.CommandText = sql

            dar = cmd.ExecuteReader

            ' Errors while reading items are caught here, shown, and clear the whole DataSet,
            ' including the header already built.
            Try
                Dim veces1 As Integer = 0

                While dar.Read

                    veces1 = veces1 + 1

                    row = ds.Tables("Detalle").NewRow

                    row("Campo4") = dar("CODIGOBARRA")                  ' CODIGO ARTICULO para xls
                    row("Campo2") = dar("DESPRODUCTO")                    ' DESCRIPCION DEL ARTICULO para xls
                    row("Campo5") = dar("NUMMEDIDA")             ' UNIDAD DE MEDIDA para xls+
                    row("Numero1") = dar("CANTIDADVENTA")                   ' CANTIDAD para xls
                    row("Numero2") = funcion.Ajuste(dar("PRECIOVENTABRUTO"), candecimales)     'PRECIO UNITARIO BRUTO para xls
                    porcendescuento = dar("PORCENDESCUENTO")                'DEFINE EL PORCENTAJE DE DESCUENTO APLICADOS
                    row("Numero20") = porcendescuento                            '% DESCUENTO para xls
                    row("Numero8") = dar("PRECIONETO")                        'PRECIO NETO O TOTAL UNITARIO DE VENTA
                    ' Rate 0 goes to the exempt column Numero3. Rates 5 and 10 go to Numero4 and
                    ' Numero6 and add to their own net, VAT and discount totals. Any other rate
                    ' sets only Numero3 to 0 and adds to no total.
                    If dar("IVA") = 0 Then
                        ggdescexenta = ggdescexenta + dar("TOTALDESCUENTO")             'DEFINE EL IMPORTE TOTAL DE DESCUENTOS otorgados
                        ggexenta = ggexenta + dar("TOTALNETO")
                        row("Numero3") = funcion.Ajuste(dar("TOTALNETO"), candecimales)                            ' TOTAL ITEM NORMAL
                        row("Numero4") = 0
                        row("Numero6") = 0
                    Else
                        row("Numero3") = 0
                        Select Case dar("IVA")
                            Case 5
                                gg5 = gg5 + dar("TOTALNETO")
                                giva5 = giva5 + dar("TOTALIVA")
                                ggdesc5 = ggdesc5 + dar("TOTALDESCUENTO")       'TOTALDESCUENTO;% DESCUENTO
                                row("Numero4") = funcion.Ajuste(dar("TOTALNETO"), candecimales)                            ' TOTAL IVA 5%
                                row("Numero6") = 0
                            Case 10
                                gg10 = gg10 + dar("TOTALNETO")
                                giva10 = giva10 + dar("TOTALIVA")
                                ggdesc10 = ggdesc10 + dar("TOTALDESCUENTO")     'TOTALDESCUENTO;% DESCUENTO
                                row("Numero6") = funcion.Ajuste(dar("TOTALNETO"), candecimales)                            ' TOTAL IVA 10%
                                row("Numero4") = 0
                        End Select
                    End If

                    ' pase counts real item rows; the padding step relies on it.
                    cont = cont + 1
                    pase = pase + 1

                    ds.Tables("Detalle").Rows.Add(row)

                End While
                Dim cont1 As Integer = veces1
                ' With contador at 0 as declared, the second branch runs. Discounts of 500 at 10%,
                ' 200 at 5% and 0 exempt give ggdescuentos 700.
                If contador = 1 Then
                    ggdescuentos = 0
                    ggdesc10 = 0
                    ggdesc5 = 0
                    ggdescexenta = 0
                Else
                    ggdescuentos = ggdescuentos + ggdesc10 + ggdesc5 + ggdescexenta
                End If

                ' Pads to 9 item lines: 4 items add 5 blank rows. With 9 or more items, nothing is
                ' added and the totals row follows directly.
                If pase < 9 Then
                    Dim cant = 9 - pase      ' 9 es el numero de lineas del detalle
                    Dim i As Integer = 0
                    Dim lineasocupadas As Integer = pase
                    For i = 0 To cant - 1
                        row = ds.Tables("Detalle").NewRow
                        row("Campo2") = ""
                        ds.Tables("Detalle").Rows.Add(row)
                    Next
                End If

                ' The totals row is always added last, after the items and any padding rows.
                row = ds.Tables("Detalle").NewRow

                ' Sums net line totals across exempt, 5% and 10%: 1000 + 2000 + 3000 give 6000.
                Dim totalitems As Decimal = gg5 + gg10 + ggexenta

                row("Numero5") = ggexenta                                   ' exentas
                row("Numero14") = gg5                                             'TOTAL PARCIAL GRAVADAS IVA 5%
                row("Numero9") = gg10                                             'TOTAL PARCIAL GRAVADAS IVA 10%
                row("Numero15") = totalitems                              'TOTAL PARCIAL GENERAL
                row("Numero11") = preciobruto
                row("Numero22") = ggdescuentos                          'IMPORTE TOTAL DE DESCUENTOS
                row("Numero21") = montoanticipo                         'MONTO DEL ANTICIPO
                ' Only the two VAT totals are rounded with candecimales; the other totals are
                ' stored as summed.
                row("Numero16") = funcion.Ajuste(giva5, candecimales)                                                          ' TOTAL IVA 5%
                row("Numero17") = funcion.Ajuste(giva10, candecimales)

                ds.Tables("Detalle").Rows.Add(row)


            Catch ex As Exception
                MsgBox(ex.ToString)
                ds.Clear()

            Finally
                ' This runs even after an error, so the reader and connection are always released.
                ' The error is shown in a message box, and the DataSet is returned empty.
                dar.Close()
                dar.Close()
                ser.Cerrar(cnn)
            End Try
        Finally
            ' The outer block has no Catch, so errors from the header part reach the caller after
            ' the reader and connection are closed here. The Nothing check covers a failure before
            ' any reader was opened.
            If dar IsNot Nothing Then dar.Close()
            ser.Cerrar(cnn)
        End Try

        Return ds

    End Function

    ''' <summary>
    ''' Returns one text per payment form of the cash-register entry, formed as payment-form code,
    ''' space and currency code, ordered by CODFORMACOBRO.
    ''' </summary>
    Public Function FormaCobro(ByVal CodigoIngreso As Long) As DataTable

        ser.Abrir(sqlc)

        ' Fill appends to existing rows, so the shared table is emptied first. Any earlier caller
        ' holding the returned table sees it replaced.
        dtFormaCobro.Rows.Clear()

        sql = ""
        sql = "SELECT RTRIM(TF.NUMFORCOBRO) + ' ' + RTRIM(M.NUMMONEDA) AS FORMA FROM CAJAFORMACOBRO FC " &
              "INNER JOIN TIPOFORMACOBRO TF ON FC.CODFORCOBRO = TF.CODFORCOBRO " &
              "INNER JOIN MONEDA M ON FC.CODMONEDA = M.CODMONEDA " &
              "WHERE FC.CODINGRESO = " & CodigoIngreso &
              " ORDER BY CODFORMACOBRO"

        ' Query errors are swallowed, so the caller then gets the table emptied, possibly with no
        ' rows, rather than an exception.
        Try

            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtFormaCobro)

        Catch ex As Exception

        Finally
            ser.Cerrar(sqlc)
        End Try

        Return dtFormaCobro

    End Function

End Class
