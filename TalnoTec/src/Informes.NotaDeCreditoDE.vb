' Builds the data for printing an electronic credit note for one product return. It loads a report
' schema from XML, adds one Cabecera row per header record, then one Detalle row per item line,
' and keeps running totals by tax rate. After the items it pads the detail to ten rows and adds a
' totals row. The class-level ser, cmd, cnn, dar and sql fields carry the connection, command and
' reader between the header and detail stages. The header reader is closed before the detail query
' runs on the same command.
Imports BD
Imports Funcion
Imports System.Data.SqlClient
Imports System.Globalization

Partial Public Class Informes

    ''' <summary>
    ''' Direccion is the XML file that defines the Cabecera and Detalle tables; codDevolucion must
    ''' be an integer string; candecimales sets the rounding for amounts not in PYG; qr and cdc12
    ''' feed the header's image and code fields.
    ''' </summary>
    Public Function ImpNotaDeCreditoDE(Direccion As String,
                                                codDevolucion As String,
                                                candecimales As Integer,
                                                qr As String,
                                                cdc12 As String) As DataSet

        Dim ds As New DataSet

        Dim fila As DataRow

        Dim NumSuc As Short
        Dim codVenta As Integer
        Dim totalventa As Decimal
        Dim fechahora As Date
        Dim montoTotalMoneda As Decimal

        Dim totalgravadas As Decimal = 0
        Dim totalexentas As Decimal = 0
        Dim totaliva5 As Decimal = 0
        Dim totaliva10 As Decimal = 0
        Dim totaldebitoF As Decimal = 0

        Dim cont As Integer = 0
        Dim TOTALDEBITO As Decimal = 0
        Dim totaliva105 As Decimal = 0
        Dim ocultarIvaTotal As Short = 0
        Dim totaldesc5 As Decimal = 0
        Dim totaldesc10 As Decimal = 0
        Dim totalIvasDesc As Decimal = 0

        Dim ValorMoneda As String

        Dim porcendescuento As Decimal

        Dim uxp As Integer

        Dim i As Integer = 0
        ' Must run before any NewRow call, because the Cabecera and Detalle tables and their
        ' CampoN and NumeroN columns exist only once this schema is read.
        ds.ReadXml(Direccion)

        ser = New BD.ABD
        cmd = New SqlClient.SqlCommand
        cnn = ser.Abrir()

        Try
            sql = ""

            ' Parsing and re-formatting limits the text joined into the SQL below to digits and an
            ' optional sign: "+0042" becomes "42", and non-numeric text throws, so the outer Catch
            ' skips the queries and ds is returned with no rows.
            Dim idDevolucion As String = Long.Parse(codDevolucion, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture)

            Dim motivoEmision As String

            ' T-SQL prelude that finds the return's voucher type name and emission reason; a null
            ' reason code falls back to code 2, and a reason that still isn't found shows as 'X'
            ' in the select below.
            motivoEmision = "DECLARE @DESMOTIVO VARCHAR(50),@CODEMISION INT,@CODDEVOLUCION INT,@TIPOCOMPROBANTE VARCHAR(35),@CODTIPOCOMPROBANTE INT
SET @CODDEVOLUCION = " & idDevolucion & "
SET @CODTIPOCOMPROBANTE = (SELECT CODCOMPROBANTE FROM DEVOLUCION WHERE CODDEVOLUCION = @CODDEVOLUCION)
SET @TIPOCOMPROBANTE = (SELECT DESCOMPROBANTE FROM TIPOCOMPROBANTE WHERE CODCOMPROBANTE = @CODTIPOCOMPROBANTE)
SET @CODEMISION = (SELECT CODMOTIVOEMISION FROM DEVOLUCION WHERE CODDEVOLUCION = @CODDEVOLUCION) 
SET @DESMOTIVO = (SELECT TOP 1 DESMOTIVOEMISION FROM MOTIVOEMISION WHERE CODMOTIVOEMISION = ISNULL(@CODEMISION,2))
"
            ' RUC and NUMCEDULA both come from rucReceptor, and the view is filtered on ID_DE
            ' using the same return number as CODDEVOLUCION.
            sql = motivoEmision & "Select ID_DE, timbrado As TIMBRADO, " &
"ISNULL(CONVERT(VARCHAR(10), CAST(fechaIniTimb As Date), 103), '') AS FECHAINICIOTIMBRADO, 
numeroComprobante AS NUMERO,
fechaHora As FECHAEMISION, nombreRazonSocial As CLIENTE, RTrim(ISNULL(rucReceptor, '')) AS RUC, 
RTrim(isnull(rucReceptor, '')) AS NUMCEDULA, 
RTrim(ISNULL(Direccion, '')) AS DIRECCION, moneda AS DESMONEDA, ISNULL(tipoCambio, 0) AS TIPOCAMBIO, 
ISNULL(@DESMOTIVO,'X') AS MOTIVOEMISION, 
ISNULL(total, 0) AS montoTotalGs, @TIPOCOMPROBANTE AS TIPOCOMPROBANTE
From V_NOTACREDITO_CABECERA VCNC 
Where ID_DE = " & idDevolucion


            cmd.Connection = cnn
            cmd.CommandText = sql
            dar = cmd.ExecuteReader()

            ' This row is replaced at the start of each loop pass and never added, so no header
            ' record means no Cabecera rows.
            fila = ds.Tables!Cabecera.NewRow


            While (dar.Read)
                fila = ds.Tables!Cabecera.NewRow
                'Para el RUC del contribuyente emisor

                Dim RUCEMISOR As String = funcion.ExecuteScalar("SELECT ISNULL(RTRIM(RUCCONTRIBUYENTE), '') FROM EMPRESA WHERE CODEMPRESA = " & 1 & " ")
                ' The issuer RUC comes from company code 1, whatever the return's own branch or
                ' company.
                fila("Campo4") = dar("TIMBRADO") ' Timbrado 
                fila("Campo10") = RUCEMISOR ' Ruc emisor 
                fila("Campo13") = dar("FECHAINICIOTIMBRADO") ' Fecha de inicio de vigencia del timbrado

                fila("Campo5") = dar("NUMERO")

                ValorMoneda = dar("DESMONEDA")
                fila("Campo25") = dar("DESMONEDA") ' Moneda

                ' For PYG no decimals are shown, and Campo26 and montoTotalMoneda keep their
                ' defaults, so the totals row later gets 0 in Numero11; any other currency fills
                ' them from this record.
                If dar("DESMONEDA") = "PYG" Then

                    fila("Numero3") = 0 ' Cantidad de decimales mostrados 
                Else
                    fila("Numero3") = candecimales ' Cantidad de decimales mostrados 
                    montoTotalMoneda = dar("montoTotalGs")
                    fila("Campo26") = funcion.AjusteDecimalesString(dar("tipoCambio"), candecimales)

                End If

                fechahora = dar("FECHAEMISION")
                ' Day and year print as numbers, the month as textomes(1–12) in upper case, then
                ' the long time in the current culture.
                fila("Campo1") = fechahora.Day & " DE " & textomes(fechahora.Month).ToUpper & " DE " & fechahora.Year & "   " & fechahora.ToLongTimeString
                fila("Campo6") = dar("CLIENTE") ' Nombre o Razón Social
                ' Both columns read rucReceptor, so either branch gives the same text, and an
                ' empty value passes through as "".
                If dar("RUC") = "" Then
                    fila("Campo7") = dar("NUMCEDULA") ' Número de RUC del receptor
                Else : fila("Campo7") = dar("RUC") ' Número de RUC del receptor
                End If

                codVenta = funcion.ExecuteScalar("SELECT CODVENTA FROM DEVOLUCION WHERE CODDEVOLUCION = " & idDevolucion)

                ' A failure to build the QR image is ignored, leaving Imagen1 and Campo23 empty
                ' while the rest of the header still prints.
                Try
                    Dim image As Byte() = CType(funcion.generar(qr), Byte())
                    fila("Imagen1") = image
                    fila("Campo23") = cdc12
                Catch ex As Exception
                End Try
                fila("Campo8") = dar("DIRECCION")
                fila("Campo17") = dar("MOTIVOEMISION")
                fila("Campo21") = dar("TIPOCOMPROBANTE")
                NumSuc = funcion.Validar_Tabla("CODSUCURSAL", "DEVOLUCION", "CODDEVOLUCION", idDevolucion, 1)

                Dim tablaSuc As DataTable
                Dim sqlSuc As String
                sqlSuc = ""

                ' NumSuc is a Short, so only a number is joined into this query.
                sqlSuc = "SELECT S.CODSUCURSAL, ISNULL(S.NUMSUCURSAL, '') AS NUMSUCURSAL, ISNULL(S.DESSUCURSAL, '') AS DESSUCURSAL,
ISNULL(RTRIM(S.DIRECCION), '') AS DIRECCION, ISNULL(RTRIM(S.TELEFONO), '') AS TELEFONO
FROM SUCURSAL S
WHERE S.CODSUCURSAL = " & NumSuc

                tablaSuc = funcion.CargarDataTable(sqlSuc)


                ' With no matching branch, Campo28–30, 35 and 36 stay blank; Campo30 always shows
                ' the branch whose NUMSUCURSAL is 'SUC2', not the return's branch.
                If tablaSuc.Rows.Count > 0 Then

                    fila("Campo35") = "Comercio al por menor de muebles y accesorios para el hogar"
                    fila("Campo36") = "Comercio al por mayor de otros productos n.c.p."

                    fila("Campo28") = "" & tablaSuc.Rows(0)("DESSUCURSAL") & ""
                    fila("Campo29") = "Casa Matriz: " & tablaSuc.Rows(0)("DIRECCION") & " Tel.: " & tablaSuc.Rows(0)("TELEFONO")

                    fila("Campo30") = "Sucursal: " + (funcion.ExecuteScalar("SELECT RTRIM(DIRECCION) + ' Tel: ' + RTRIM(TELEFONO) FROM SUCURSAL WHERE NUMSUCURSAL = 'SUC2'"))
                End If

                Dim cdc As String
                Dim tipoComprobanteAsociado As String

                ' 'X' marks a linked document with no CDC.
                cdc = funcion.ExecuteScalar("SELECT ISNULL(CDC,'X') AS CDC FROM  [V_NOTACREDITO_DOCUMENTOASOCIADO] WHERE ID_DE = " & idDevolucion)
                tipoComprobanteAsociado = funcion.ExecuteScalar("SELECT DescripcionComprobanteAsociado FROM  [V_NOTACREDITO_DOCUMENTOASOCIADO] WHERE ID_DE = " & idDevolucion)

                fila("Campo11") = cdc
                ds.Tables!Cabecera.Rows.Add(fila)

            End While

            ' Checked only after the loop; the message is shown but the detail stage still runs.
            If dar.HasRows = False Then

                MsgBox("No se obtuvieron los datos a imprimir.", MsgBoxStyle.Exclamation, Title:="ATENCIÓN")

            End If
            ' Closed here because the command and connection are reused for the detail query.
            dar.Close()

            sql = ""
            ' Lines come out in LINEANUMERO order, and MAX gives one NUMMEDIDA per line even if
            ' several units share a code.
            sql = "   SELECT CODDEVOLUCION, Cantidad AS CANTIDADVENTA, LINEANUMERO, PrecioUnitario AS PRECIOVENTABRUTO, 
   ImporteItems AS TOTALNETO, 
   ImporteDescItems AS PRECIONETO, DDescGloItem AS TOTALDESCUENTO, 
   TasaImpuesto AS IVA, porcentajedescuento AS PORCENDESCUENTO,Codigo, 
   Descripcion AS DESPRODUCTO,
   ISNULL(iva10,0) AS IVA10,
   ISNULL(iva5,0) AS IVA5,
   (SELECT MAX(NUMMEDIDA) FROM UNIDADMEDIDA U WHERE U.CODUNIDADMEDIDADE = unidadMedida) AS NUMMEDIDA 
   FROM [dbo].[V_NOTACREDITO_DETALLE] WHERE CODDEVOLUCION = " & idDevolucion & "
   ORDER BY LINEANUMERO "
            cmd.Connection = cnn
            cmd.CommandText = sql
            dar = cmd.ExecuteReader()
            Try
                While (dar.Read)

                    fila = ds.Tables!Detalle.NewRow

                    'Código del ítem
                    fila("Campo4") = dar("Codigo")
                    'Descripción del producto
                    fila("Campo2") = dar("DESPRODUCTO")
                    'Unidad de medida
                    fila("Campo5") = dar("NUMMEDIDA")
                    'Cantidad del ítem
                    fila("Numero1") = dar("CANTIDADVENTA")
                    'Precio unitario del ítem
                    fila("Numero2") = funcion.Ajuste(dar("PRECIOVENTABRUTO"), candecimales)
                    'Porcentaje de descuento del ítem
                    porcendescuento = dar("PORCENDESCUENTO")
                    fila("Numero20") = porcendescuento
                    'Precio unitario del ítem con descuento
                    fila("Numero8") = dar("PRECIONETO")

                    ' Each line goes to one bucket by rate: 0 to Numero3, 5 to Numero4, 10 to
                    ' Numero6. For example, a 10% line with TOTALNETO 110000 and IVA10 10000 plus
                    ' an exempt line of 50000 give totaliva10 110000, TOTALDEBITO 10000 and
                    ' totalgravadas 50000. Any other rate sets neither Numero4 nor Numero6 and
                    ' adds to no total.
                    If dar("IVA") = 0 Then
                        totalexentas = totalexentas + dar("TOTALDESCUENTO")
                        totalgravadas = totalgravadas + dar("TOTALNETO")
                        fila("Numero3") = funcion.Ajuste(dar("TOTALNETO"), candecimales)

                        fila("Numero4") = 0
                        fila("Numero6") = 0
                    Else
                        fila("Numero3") = 0
                        Select Case dar("IVA")
                            Case 5
                                totaliva5 = totaliva5 + dar("TOTALNETO")
                                totaldebitoF = totaldebitoF + dar("IVA5")
                                totaldesc5 = totaldesc5 + dar("TOTALDESCUENTO")

                                fila("Numero4") = funcion.Ajuste(dar("TOTALNETO"), candecimales)
                                fila("Numero6") = 0
                            Case 10
                                totaliva10 = totaliva10 + dar("TOTALNETO")
                                TOTALDEBITO = TOTALDEBITO + dar("IVA10")
                                totaldesc10 = totaldesc10 + dar("TOTALDESCUENTO")

                                fila("Numero6") = funcion.Ajuste(dar("TOTALNETO"), candecimales)
                                fila("Numero4") = 0
                        End Select
                    End If

                    ' uxp and cont both count item lines; only cont is used, to size the padding.
                    uxp = uxp + 1

                    cont = cont + 1


                    ds.Tables!Detalle.Rows.Add(fila)

                End While
                ' ocultarIvaTotal is set to 0 above, so the Else runs and totalIvasDesc becomes
                ' the sum of the 10%, 5% and exempt discounts.
                If ocultarIvaTotal = 1 Then
                    totalIvasDesc = 0
                    totaldesc10 = 0
                    totaldesc5 = 0
                    totalexentas = 0
                Else
                    totalIvasDesc = totalIvasDesc + totaldesc10 + totaldesc5 + totalexentas

                End If

                ' Pads to ten item rows: 3 real lines add 7 blank rows, and ten or more lines add
                ' none.
                If cont < 10 Then
                    For i = 1 To 10 - cont
                        fila = ds.Tables!Detalle.NewRow

                        fila("Campo2") = ""

                        ds.Tables!Detalle.Rows.Add(fila)
                    Next

                End If

                ' The totals row goes after the padding, as the last Detalle row. totalventa for
                ' the example above is 110000 + 50000 = 160000, and Numero21 stays 0.
                fila = ds.Tables!Detalle.NewRow
                totalventa = totaliva5 + totaliva10 + totalgravadas
                fila("Numero5") = totalgravadas
                fila("Numero14") = totaliva5
                fila("Numero9") = totaliva10
                fila("Numero15") = totalventa
                fila("Numero11") = montoTotalMoneda
                fila("Numero22") = totalIvasDesc
                fila("Numero21") = totaliva105
                ' Only the two tax totals are rounded to candecimales; the base sums are written
                ' as summed.
                fila("Numero16") = funcion.Ajuste(totaldebitoF, candecimales)
                fila("Numero17") = funcion.Ajuste(TOTALDEBITO, candecimales)
                ds.Tables!Detalle.Rows.Add(fila)


            Catch ex As Exception
                ' After an error, the rows added so far are cleared and the dataset is returned empty.
                MsgBox(ex.ToString)
                ds.Clear()
            Finally
                dar.Close()
                ' The connection opened before the outer Try is closed here, or in the outer Finally if an error comes first.
                ser.Cerrar(cnn)
            End Try
        Catch ex As Exception

        Finally
            ' Reached after the inner block too, so the reader and connection may already be
            ' closed here.
            If dar IsNot Nothing Then dar.Close()
            ser.Cerrar(cnn)
        End Try

        ' After a detail-stage error ds holds no rows; after a header-stage error any Cabecera
        ' rows added so far remain.
        Return ds
    End Function
End Class
