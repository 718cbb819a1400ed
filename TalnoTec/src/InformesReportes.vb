' Builds the print dataset for one sale's invoice: a header row in the Cabecera table, and in the
' Detalle table one row per item, blank padding rows and a closing totals row. The table layout
' comes from the XML file at direccion. A single connection from ser then serves the header query,
' the item query and several scalar lookups through funcion. The two readers share the dar member
' and run in order, and the header reader is closed before the item reader opens. Item amounts are
' split by VAT rate into exempt, 5% and 10% columns and summed into the totals row.
Imports System.Data.SqlClient

Partial Public Class Informes

    ''' <summary>
    ''' Fills the "Cabecera" and "Detalle" tables of the dataset loaded from direccion for one sale.
    ''' A reported error returns the dataset empty; a swallowed one returns whatever was filled.
    ''' </summary>
    Function ImpfacturaautoimpresorDEAsync(ByVal codventa As Long, ByVal candecimales As Integer, ByVal presupuestos As String, ByVal detalle As Boolean, ByVal veces As Integer, ByVal qr As String, ByVal cdc As String) As DataSet

        ' ds starts empty, and ReadXml below supplies both the schema and any rows stored in the
        ' file, so the Cabecera and Detalle tables used later must be defined there.
        Dim ds As New DataSet

        Try
            ds.ReadXml(direccion)
        Catch ex As Exception
            ' On a read failure the user is told and the dataset is cleared, but execution still
            ' goes on to the queries below.
            MsgBox("Error al leer el DsBalance")
            ds.Clear()
        End Try

        ' ser, cmd, cnn, sql and dar are not declared in this method, so each call replaces the
        ' connection, command and reader that a previous call left in these shared members.
        ser = New BD.ABD
        cmd = New SqlCommand
        cnn = ser.Abrir
        Dim dr As DataRow
        Dim ventacodigo As Long
        Dim descuentoGlobal As Decimal
        Dim tipoVenta As Short = 0

        Try

            sql = ""
            ' The header view is filtered by ID_DE while the payment-mode subquery uses
            ' VENTAS.CODVENTA, so the same codventa value must identify the sale in both. The
            ' inner joins mean that a sale whose transaction type or currency has no matching row
            ' returns no header.
            sql = " SELECT ID_DE," & vbCrLf &
                  "numeroComprobante AS NUMERO," & vbCrLf &
                  "ISNULL(Convert(varchar(10),fechaIniTimb,103) ,'') AS FECHAINICIOTIMBRADO," & vbCrLf &
                  "timbrado AS TIMBRADO, CONVERT(VARCHAR(20), fechaHora, 108) AS FECHAVENTA, " & vbCrLf &
                  "V.moneda AS DESMONEDA, " & vbCrLf &
                  "totalanticipo, " & vbCrLf &
                  "V.tipoCambio, " & vbCrLf &
                  "nombreRazonSocial AS CLIENTE, " & vbCrLf &
                  "rtrim(ISNULL(rucReceptor, '')) AS RUC, RTRIM(isnull(rucReceptor, '')) AS NUMCEDULA, " & vbCrLf &
                  "RTRIM(ISNULL(direccion, '')) AS DIRECCION, /*RTRIM(numeroDocumentoResponsable) AS NUMVENDEDOR,*/  " & vbCrLf &
                  "RTRIM(ISNULL(telefono, '')) AS TELEFONO, " & vbCrLf &
                  "(SELECT MODALIDADPAGO FROM VENTAS WHERE CODVENTA = " & codventa & " ) as MODALIDADPAGO, " & vbCrLf &
                  "exento AS TOTALEXENTO, " & vbCrLf &
                  "total, " & vbCrLf &
                  "totalDescuento as TOTALDESCUENTO, " & vbCrLf &
                  "V.tipoCambio, " & vbCrLf &
                  "iva10 as IVA10, " & vbCrLf &
                  "iva5 as IVA5, " & vbCrLf &
                  "total AS TOTALPAGAR," & vbCrLf &
                  "UPPER(ISNULL(TS.DESTIPOTRANSACCION,'Venta de mercadería'))TIPOTRANSACCION,ISNULL(M.CODESTANDAR,'PYG')DESMONEDASTAN" & vbCrLf &
                  "FROM [dbo].[V_FACTURA_CABECERA]  V " & vbCrLf &
                  "INNER JOIN TIPOTRANSACCION TS ON TS.CODTIPOTRANSACCION = V.tipoTransaccion" & vbCrLf &
                  "INNER JOIN MONEDA M ON V.moneda = M.CODESTANDAR" & vbCrLf &
                  "WHERE ID_DE = " & codventa

            Dim n As Integer = 0

            cmd.Connection = cnn
            cmd.CommandText = sql
            dar = cmd.ExecuteReader
            While dar.Read = True

                Dim fechaventa As Date = dar("FECHAVENTA")
                Dim desmoneda As String = dar("DESMONEDA")
                dr = ds.Tables("Cabecera").NewRow
                dr("Campo25") = desmoneda
                'METODO DE PAGO
                Dim codIngreso As Long = funcion.Validar_Tabla("CODINGRESO", "CAJAFACTURASCOBRADAS", String.Concat("CODVENTA = ", codventa, " --"), codventa, empCodigo)

                ' MAX picks a single card type description when the payment used several cards,
                ' and ISNULL turns "no card rows" into an empty string, so Campo18 is blank for
                ' payments made without a card.
                Dim sqlMetodoPago As String = String.Concat("SELECT ISNULL(MAX(RTRIM(TP.DESTARJETA)), '') AS FORMA
FROM CAJATARJETAS FC
INNER JOIN TIPOTARJETA TP ON FC.CODTARJETA = TP.CODTARJETA
WHERE FC.CODINGRESO = ", codIngreso) & ""
                Dim dcamnpagp As String = funcion.ExecuteScalar(sqlMetodoPago)
                dr("Campo18") = dcamnpagp

                Dim modalidad As Integer
                ' A MODALIDADPAGO of 0 is printed as cash, with the X in Campo2. Any other value
                ' is treated as credit, and the mark moves to Campo3.
                If dar.Item("MODALIDADPAGO") = 0 Then
                    dr("Campo1") = "CONTADO"
                    dr("Campo2") = "X"
                    dr("Campo3") = ""
                    modalidad = 0
                Else
                    dr("Campo1") = "CREDITO"
                    dr("Campo2") = ""
                    dr("Campo3") = "X"
                    modalidad = 1
                End If

                ' Numero3 tells the report how many decimals to print: 0 for PYG amounts,
                ' candecimales for any other currency. The exchange rate in Campo26 is only
                ' written in the second case.
                If dar.Item("DESMONEDA") = "PYG" Then
                    dr("Numero3") = 0
                Else
                    dr("Numero3") = candecimales

                    dr("Campo26") = funcion.AjusteDecimalesString(dar("tipoCambio"), candecimales)

                End If

                dr("Campo5") = dar("NUMERO")

                Dim rucEmpresa As String = funcion.ExecuteScalar("select isnull(RTRIM(RUCCONTRIBUYENTE), '') from empresa where CODEMPRESA = " & empCodigo & " ")
                dr("Campo10") = rucEmpresa
                dr("Campo4") = dar("TIMBRADO")
                dr("Campo13") = dar("FECHAINICIOTIMBRADO")
                ' The printed date is built from the day, the upper-cased month text that textomes
                ' returns for the month number, the year, and the long time string.
                dr("Campo1") = fechaventa.Day & " DE " & textomes(fechaventa.Month).ToUpper & " DE " & fechaventa.Year & "   " & fechaventa.ToLongTimeString
                dr("Campo6") = dar("CLIENTE")

                ' An empty RUC falls back to NUMCEDULA, which the header query reads from the same
                ' rucReceptor column.
                If dar.Item("RUC") = "" Then
                    dr("Campo7") = dar("NUMCEDULA")
                Else
                    dr("Campo7") = dar.Item("RUC")
                End If

                ' A failure to build the QR image is ignored, so Imagen1 stays unset while the
                ' header row is still added.
                Try
                    Dim codigoQR As Byte() = funcion.generar(qr)
                    dr("Imagen1") = codigoQR
                Catch ex As Exception

                End Try

                dr("Campo23") = cdc
                dr("Campo24") = dar("TIPOTRANSACCION")
                dr("Campo25") = dar("DESMONEDASTAN")
                dr("Campo8") = dar("DIRECCION")

                dr("Campo17") = funcion.ExecuteScalar("SELECT ISNULL(VE.NUMVENDEDOR,'') + ' ' + ISNULL(RTRIM(VE.DESVENDEDOR),'') AS NUMVENDEDOR FROM VENTAS V LEFT JOIN VENDEDOR  VE ON V.CODVENDEDOR = VE.CODVENDEDOR WHERE V.CODVENTA = " & codventa)

                Dim direcemp As Short = funcion.Validar_Tabla("CODSUCURSAL", "VENTAS", "CODVENTA", codventa, empCodigo)
                Dim dirmatriz As String = funcion.ExecuteScalar("SELECT TOP 1 RTRIM(DIRECCION) + ' Tel: ' + RTRIM(TELEFONO) FROM EMPRESA")
                Dim dirsuc As String = funcion.ExecuteScalar("SELECT RTRIM(DIRECCION) + ' Tel: ' + RTRIM(TELEFONO) FROM SUCURSAL WHERE NUMSUCURSAL = 'SUC2' ")
                ' The two activity lines are fixed text. The head-office and branch lines each
                ' come from a lookup as the address followed by " Tel: " and the phone.
                dr("Campo35") = "Comercio al por menor de muebles y accesorios para el hogar"
                dr("Campo36") = "Comercio al por mayor de otros productos n.c.p."
                dr("Campo29") = "Casa Matriz: " & dirmatriz
                dr("Campo30") = "Sucursal: " & dirsuc
                ds.Tables("Cabecera").Rows.Add(dr)
            End While
            ' HasRows is checked after the loop, so this only warns. The item query still runs,
            ' and Detalle is still filled.
            If dar.HasRows() = False Then
                MsgBox("No se obtuvieron los datos a imprimir.", MsgBoxStyle.Exclamation, "ATENCIÓN")
            End If
            dar.Close()
            sql = ""

            ' Rows are ordered by LINEANUMERO so the printed lines follow the invoice order.
            ' TOTALDESCUENTO is the per-unit discount times the quantity.
            sql = " SELECT CODVENTA, cantidadItem AS CANTIDADVENTA, LINEANUMERO, precioUnitarioItem AS PRECIOVENTABRUTO, " & vbCrLf &
                  " precioUnitarioItem - descuentoItem AS PRECIOSANYCER, valorTotalVentaItem AS TOTALNETO, " & vbCrLf &
                  " precioUnitarioItem - descuentoItem AS PRECIONETO, descuentoItem * cantidadItem AS TOTALDESCUENTO," & vbCrLf &
                  " tasaIvaCodigo AS IVA, porcentajedescuento AS PORCENDESCUENTO, codigoInternoItem AS CODIGOBARRA, " & vbCrLf &
                  " descripcionItem AS DESPRODUCTO, valorTotalBrutoPorItem AS TOTALBRUTO, liquidacionIva AS TOTALIVA," & vbCrLf &
                  " (SELECT MAX(NUMMEDIDA) FROM UNIDADMEDIDA U WHERE U.CODUNIDADMEDIDADE = unidadMedida) AS NUMMEDIDA " & vbCrLf &
                  " FROM [dbo].[VISTA_DETALLE_VENTA_DE_PR] WHERE CODVENTA = " & codventa & " " & vbCrLf &
                  " ORDER BY LINEANUMERO "

            cmd.Connection = cnn
            cmd.CommandText = sql
            dar = cmd.ExecuteReader
            Try
                Dim IvaItemDescuento As Decimal
                Dim total10final As Decimal
                Dim total5final As Decimal
                Dim totalfinal As Decimal
                Dim total5 As New Decimal
                Dim total10 As New Decimal
                Dim totalNeto5 As New Decimal
                Dim totalNeto10 As New Decimal
                Dim totalNeto As New Decimal
                Dim totalRedondeo As New Decimal
                Dim TotalDescuento As New Decimal
                Dim totalDescuento5 As New Decimal
                Dim totalDescuento10 As New Decimal
                Dim iva As String
                Dim contadorItem As Integer = 0
                While dar.Read = True

                    dr = ds.Tables("Detalle").NewRow
                    dr("Campo4") = dar.Item("CODIGOBARRA")
                    dr("Campo2") = dar.Item("DESPRODUCTO")
                    dr("Campo5") = dar.Item("NUMMEDIDA")
                    dr("Numero1") = dar.Item("CANTIDADVENTA")
                    dr("Numero2") = funcion.Ajuste(dar.Item("PRECIOVENTABRUTO"), candecimales)
                    Dim ItemDescuento As Decimal = dar.Item("PORCENDESCUENTO")
                    dr("Numero20") = ItemDescuento
                    dr("Numero8") = dar.Item("PRECIONETO")

                    ' Each item's net total goes to one column by VAT rate: rate 0 to Numero3,
                    ' rate 5 to Numero4 and rate 10 to Numero6, with the other two set to 0. For
                    ' example, a 10% item with TOTALNETO 100 adds 100 to totalNeto10, its TOTALIVA
                    ' to total10 and its discount to totalDescuento10. A rate other than 0, 5 or
                    ' 10 gets Numero3 = 0 and is left out of every total.
                    If dar.Item("IVA") = 0 Then
                        totalRedondeo = totalRedondeo + dar("TOTALDESCUENTO")
                        totalNeto = totalNeto + dar.Item("TOTALNETO")
                        dr("Numero3") = funcion.Ajuste(dar.Item("TOTALNETO"), candecimales)
                        dr("Numero4") = 0
                        dr("Numero6") = 0
                    Else
                        dr("Numero3") = 0
                        Select Case dar.Item("IVA")
                            Case 5
                                totalNeto5 = totalNeto5 + dar("TOTALNETO")
                                total5 = total5 + dar("TOTALIVA")
                                totalDescuento5 = totalDescuento5 + dar("TOTALDESCUENTO")
                                dr("Numero4") = funcion.Ajuste(dar.Item("TOTALNETO"), candecimales)
                                dr("Numero6") = 0
                            Case 10
                                totalNeto10 = totalNeto10 + dar("TOTALNETO")
                                total10 = total10 + dar("TOTALIVA")
                                totalDescuento10 = totalDescuento10 + dar("TOTALDESCUENTO")
                                dr("Numero6") = funcion.Ajuste(dar.Item("TOTALNETO"), candecimales)
                                dr("Numero4") = 0
                        End Select
                    End If

                    contadorItem = contadorItem + 1
                    ' n counts only the real item rows and drives the padding step below.
                    n = n + 1

                    ds.Tables("Detalle").Rows.Add(dr)

                End While

                ' With tipoVenta at 0, as set above, the Else branch runs, and TotalDescuento
                ' (starting at 0) becomes the sum of the 10%, 5% and exempt discount accumulators.
                If tipoVenta = 1 Then
                    TotalDescuento = 0
                    totalDescuento10 = 0
                    totalDescuento5 = 0
                    totalRedondeo = 0
                Else
                    TotalDescuento = TotalDescuento + totalDescuento10 + totalDescuento5 + totalRedondeo
                End If

                ' Blank rows pad the detail up to 10 lines. For example, 3 items give N10 = 7, and
                ' Detalle ends with 3 + 7 + 1 = 11 rows once the totals row is counted. With 10 or
                ' more items no padding is added.
                If n < 10 Then
                    Dim N10 As Integer = 10 - n
                    Dim i As Integer = 0
                    While i < N10
                        dr = ds.Tables("Detalle").NewRow
                        dr("Campo2") = ""
                        ds.Tables("Detalle").Rows.Add(dr)
                        i = i + 1
                    End While
                End If

                ' The last row holds only totals. For example, 50 exempt plus 100 at 10% gives
                ' Numero5 = 50, Numero9 = 100 and Numero15 = 150. Numero11 takes descuentoGlobal,
                ' which is declared above with no assignment and so is 0. The 5% and 10% VAT sums
                ' go through funcion.Ajuste with candecimales.
                dr = ds.Tables("Detalle").NewRow
                totalfinal = totalNeto5 + totalNeto10 + totalNeto
                dr("Numero5") = totalNeto
                dr("Numero14") = totalNeto5
                dr("Numero9") = totalNeto10
                dr("Numero15") = totalfinal
                dr("Numero11") = descuentoGlobal
                dr("Numero22") = TotalDescuento
                dr("Numero16") = funcion.Ajuste(total5, candecimales)
                dr("Numero17") = funcion.Ajuste(total10, candecimales)
                ds.Tables("Detalle").Rows.Add(dr)
            Catch ex As Exception

                ' An error while reading items shows the full exception text and clears the rows
                ' of every table, including the header row already added. The tables themselves
                ' remain.
                MsgBox(ex.ToString)
                ds.Clear()

            Finally
                ' The inner Finally releases the item reader and the connection, and the outer
                ' Finally below does the same, so both paths end with the connection closed.
                dar.Close()
                dar.Close()
                ser.Cerrar(cnn)
            End Try

        Catch ex As Exception

        Finally
            ' Errors from the header stage reach the outer Catch, which shows nothing, so the
            ' caller receives the dataset as filled up to that point.
            If dar IsNot Nothing Then dar.Close()
            ser.Cerrar(cnn)
        End Try
        Return ds
    End Function

End Class
