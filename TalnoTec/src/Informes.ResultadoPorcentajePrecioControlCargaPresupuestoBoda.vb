Imports System.Data.SqlClient
Imports Funcion
Imports Ticket
Imports BD
Imports System.Math
Imports TxtMoneda


Partial Public Class Informes
    'Informes Necesarios para el Sent de Importadora Obvavex

    ''' <summary>
    ''' informe resultados de porcentajes y precios
    ''' </summary>
    ''' <param name="sucCodigo">codigo de sucursal</param>
    ''' <param name="sucDescripcion">descripcion de la sucursal</param>
    ''' <param name="ProvDescripcion">descripcion del proveedor</param>
    ''' <param name="comprobante">numero de comprobante</param>
    ''' <param name="numero">numero de boleto del comprobante</param>
    ''' <param name="codMoneda">codigo de la moneda</param>
    ''' <param name="moneda">sigla de la moneda</param>
    ''' <param name="canDecimales">cantidad de decimales</param>
    ''' <param name="detDetalle">datatable de detalles</param>
    ''' <param name="detPorcentaje">datatable con los porcentajes a informar</param>
    ''' <returns>dataset de datos</returns>
    Public Function infResultadoPorcentajePrecio(ByVal sucCodigo As Long, ByVal sucDescripcion As String, ByVal ProvDescripcion As String, ByVal comprobante As String, ByVal numero As String, ByVal codMoneda As Long, ByVal moneda As String, ByVal canDecimales As Integer, ByVal detDetalle As DataTable, ByVal detPorcentaje As DataTable) As DataSet

        'limpiar import
        ds.Clear()
        'leer schema informe
        ds.ReadXml(direccion)

        ' Works only from the two tables passed in plus per-row lookups. ReadXml above runs before
        ' this Try, so an error while loading the layout is not handled here and reaches the
        ' caller.
        Try
            Dim i, j As Integer
            Dim difPr As Decimal
            Dim porcentaje As Decimal
            Dim preFinal As Decimal


            ' Every product row is paired with every percentage row, so 3 products and 4 customer
            ' types give 12 Detalle rows. An empty table on either side gives no detail rows, and
            ' only the header is added.
            For i = 0 To detDetalle.Rows.Count - 1
                For j = 0 To detPorcentaje.Rows.Count - 1
                    'tabla detalle
                    row = ds.Tables("Detalle").NewRow

                    ' detDetalle must have CODIGO, DESCRIPCION, COSTO and CODPRODUCTO, and
                    ' detPorcentaje must have TIPOCLIENTE, DESTIPOCLIENTE, PORCENTAJE and
                    ' CODTIPOCLIENTE. Otherwise Item throws, and the catch below empties the
                    ' dataset.
                    row("Campo1") = detDetalle.Rows(i).Item("CODIGO")
                    row("Campo2") = detDetalle.Rows(i).Item("DESCRIPCION")
                    row("Numero1") = detDetalle.Rows(i).Item("COSTO")
                    row("Campo4") = detPorcentaje.Rows(j).Item("TIPOCLIENTE")
                    row("Campo5") = detPorcentaje.Rows(j).Item("DESTIPOCLIENTE")
                    row("Numero2") = detPorcentaje.Rows(j).Item("PORCENTAJE")

                    ' The price lookup is narrowed by customer type, branch, product, report
                    ' currency and company, each concatenated into the condition text. So each
                    ' pairing of product and customer type gets its own value, which is then
                    ' scaled by the product's IVA coefficient.
                    preFinal = funcion.Descripcion_Tabla("1), (PRECIOVENTA", "PRECIO WHERE CODTIPOCLIENTE = " & detPorcentaje.Rows(j).Item("CODTIPOCLIENTE") & " " & _
                                                         "AND CODSUCURSAL = " & sucCodigo & " " & _
                                                         "AND CODPRODUCTO = " & detDetalle.Rows(i).Item("CODPRODUCTO") & " " & _
                                                         "AND CODMONEDA = " & codMoneda & " AND CODEMPRESA = " & empCodigo & " " & _
                                                         "--", "", "", empCodigo)


                    ' CodIv and Cohefi are not declared in this method, so they live on the
                    ' instance and keep their last values between rows and calls. CodIv is taken
                    ' from the product's CODIVA and feeds the coefficient lookup on the next line.
                    CodIv = funcion.Validar_Tabla("CODIVA", "PRODUCTOS", "CODPRODUCTO", detDetalle.Rows(i).Item("CODPRODUCTO"), empCodigo)
                    Cohefi = funcion.Descripcion_Tabla("'') AS NADA,ISNULL(I.COHEFICIENTE,0", "IVA I", "I.CODIVA = " & CodIv & " " & " AND CODEMPRESA = " & empCodigo & " --------", "CALTAVEL(", 1)
                    ' The price with IVA is always rounded to 2 decimals, whatever canDecimales
                    ' says: a price of 100 with coefficient 1.1 gives 110.
                    preFinal = Round(preFinal * Cohefi, 2)
                    row("Numero3") = preFinal
                    difPr = detDetalle.Rows(i).Item("COSTO")
                    porcentaje = detPorcentaje.Rows(j).Item("PORCENTAJE")
                    ' Only the increment is rounded to canDecimales, not the cost itself. Cost
                    ' 1000 at 15 percent gives 1000 + 150 = 1150. Cost 10.05 at 10 percent with 0
                    ' decimals gives 10.05 + 1 = 11.05.
                    difPr = difPr + Round(((difPr * porcentaje) / 100), canDecimales)

                    row("Numero4") = difPr

                    ds.Tables("Detalle").Rows.Add(row)
                Next
            Next


            'cabecera
            row = ds.Tables("Cabecera").NewRow

            ' The header values come straight from the caller's arguments; nothing here is read
            ' from the database.
            row("Campo1") = empDescripcion
            row("Campo2") = sucCodigo
            row("Campo3") = sucDescripcion
            row("Campo4") = moneda
            row("Campo5") = ProvDescripcion
            row("Campo6") = comprobante
            row("Campo7") = numero

            'agregar fila de la cabecera al dataset
            ds.Tables("Cabecera").Rows.Add(row)

        Catch ex As Exception
            ' Any failure, including a missing column or a failed lookup, empties the dataset, so
            ' no partial report is returned.
            MsgBox(ex.ToString)
            ds.Clear()
        Finally
        End Try
        Return ds
    End Function

#Region "INFORMES DE CONTROL DE CARGA"

    ''' <summary>
    ''' Informe de control de carga de presupuestos
    ''' </summary>
    ''' <param name="total">1 = total bruto; otro valor = total neto</param>
    Public Function infControlCargaPresupuesto(ByVal codMoneda As Long, ByVal moneda_informe As String, ByVal cotizacion As String, _
                                               ByVal candecimales As Integer, _
                                               ByVal sucursal_Desde As String, ByVal sucursal_Descripcion_Desde As String, _
                                               ByVal sucursal_Hasta As String, ByVal sucursal_Descripcion_Hasta As String, _
                                               ByVal cliente_desde As String, ByVal cli_descripcion_desde As String, _
                                               ByVal cliente_hasta As String, ByVal cli_descripcion_hasta As String, _
                                               ByVal vendedor_desde As String, ByVal vend_descripcion_desde As String, _
                                               ByVal vendedor_hasta As String, ByVal vend_descripcion_hasta As String, _
                                               ByVal comprobanteDesde As String, ByVal comprobanteDescripcionDesde As String, _
                                               ByVal comprobanteHasta As String, ByVal comprobanteDescripcionHasta As String, _
                                               ByVal numeroDesde As String, ByVal numeroHasta As String, _
                                               ByVal zona_desde As String, ByVal zona_descripcion_desde As String, _
                                               ByVal zona_hasta As String, ByVal zona_descripcion_hasta As String, _
                                               ByVal monedaDesde As String, ByVal monedaDescripciondesde As String, _
                                               ByVal monedaHasta As String, ByVal monedaDescripcionHasta As String, _
                                               ByVal fechaDesde As String, ByVal fechaHasta As String, ByVal condiciones As String, _
                                               ByVal titulo As Byte, ByVal total As Byte) As DataSet


        'limpiar import
        ds.Clear()


        'consultas sql
        sql = ""

        ' The joins give one row per budget detail line, so budget-level fields such as
        ' TOTALFACTURA repeat on every line of the same budget. Only budgets with ESTADO 0 are
        ' listed, and condiciones is appended after that filter. TOTALFACTURA is exempt plus taxed
        ' plus IVA minus discount: 100 + 200 + 20 - 10 = 310. The LEFT OUTER JOINs keep budgets
        ' that have no linked sale, and ISNULL turns their sale type and number into empty text.
        sql = " SELECT PV.CODPRESUPUESTO AS CODPRESUPUESTO, RTRIM (PV.NUMPRESUPUESTO) AS NUMERO, RTRIM(T.NUMTIPOCOMPRO) AS NUMTIPOCOMPRO, " & _
              " PV.PORCENTAJEDESCUENTO AS DESCUENTO, PV.COTIZACION1 AS COTIZACION, " & _
              " CONVERT(VARCHAR(10), PV.FECGRA, 103) AS FECHAINGRESO, " & _
              " CONVERT(VARCHAR(10),PV.FECHAPRESUPUESTO,103) AS FECHAPRESUPUESTO, " & _
              " PV.TOTALEXENTA AS TOTALEXENTA, PV.TOTALGRAVADA AS TOTALGRAVADA, " & _
              " PV.TOTALIVA AS TOTALIVA, PV.ESTADO AS ESTADO, PV.TOTALDESCUENTO AS MONTODESCUENTO, " & _
              " (PV.TOTALEXENTA + PV.TOTALGRAVADA + PV.TOTALIVA - PV.TOTALDESCUENTO) AS TOTALFACTURA, " & _
              " PVD.CANTIDAD AS CANTIDAD, " & _
              " PVD.PRECIOVENTABRUTO AS PRECIOVENTABRUTO, PVD.PRECIOVENTANETO AS PRECIOVENTANETO, " & _
              " PVD.CANTIDAD * PVD.PRECIOVENTABRUTO AS TOTALBRUTO, " & _
              " PVD.CANTIDAD * PVD.PRECIOVENTANETO AS TOTALNETO, " & _
              " M.CODMONEDA, RTRIM(M.DESMONEDA) AS MONEDA, P.CODPRODUCTO AS CODPRODUCTO, " & _
              " RTRIM(T.DESCOMPROBANTE) AS TIPOCOMPROBANTE, RTRIM(VE.NUMVENDEDOR) + ' - ' + RTRIM(VE.DESVENDEDOR) AS VENDEDOR, " & _
              " RTRIM(P.CODIGOBARRA) AS CODIGO, RTRIM(P.DESPRODUCTO) AS DESCRIPCION, " & _
              " RTRIM(Z.DESZONA) AS ZONA, RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS SUCURSAL, " & _
              " LTRIM(RTRIM(CL.APELLIDO) + ' ' + RTRIM(CL.NOMBRE)) AS CLIENTE, RTRIM(CL.NUMCLIENTE) AS NUMCLIENTE, " & _
              " CL.LIMCREDITO AS LIMITECREDITO, " & _
              " ISNULL(RTRIM(TC.NUMTIPOCOMPRO), '') AS NUMTIPOCOMPROVENTA, ISNULL(RTRIM(V.NUMVENTA), '') AS NUMVENTA " & _
              " FROM PRESUPUESTOVENTAS PV INNER JOIN TIPOCOMPROBANTE T ON PV.CODCOMPROBANTE = T.CODCOMPROBANTE " & _
              " INNER JOIN SUCURSAL S ON PV.CODSUCURSAL = S.CODSUCURSAL " & _
              " INNER JOIN MONEDA M ON PV.CODMONEDA = M.CODMONEDA " & _
              " INNER JOIN VENDEDOR VE ON PV.CODVENDEDOR = VE.CODVENDEDOR " & _
              " INNER JOIN CLIENTES CL ON PV.CODCLIENTE = CL.CODCLIENTE " & _
              " INNER JOIN ZONA Z ON CL.CODZONA = Z.CODZONA " & _
              " INNER JOIN PRESUPUESTOVENTASDETALLE PVD ON PV.CODPRESUPUESTO = PVD.CODPRESUPUESTO " & _
              " INNER JOIN PRODUCTOS P ON PVD.CODPRODUCTO = P.CODPRODUCTO " & _
              " LEFT OUTER JOIN VENTASPRESUPUESTO VP ON VP.CODPRESUPUESTO = PV.CODPRESUPUESTO " & _
              " LEFT OUTER JOIN VENTAS V ON VP.CODVENTA = V.CODVENTA " & _
              " LEFT OUTER JOIN TIPOCOMPROBANTE TC ON V.CODCOMPROBANTE = TC.CODCOMPROBANTE " & _
              " WHERE PV.CODEMPRESA = " & empCodigo & " AND PV.ESTADO = 0 " & condiciones & _
              "  ORDER BY NUMSUCURSAL, CAST(PV.FECHAPRESUPUESTO AS DATETIME), NUMTIPOCOMPRO, NUMERO, LINEANUMERO "

        ' The outer Try covers loading the layout, opening the connection and setting up the
        ' command. The inner Try covers reading the rows and closes the connection in its Finally.
        Try
            'leer schema informe
            ds.ReadXml(direccion)

            'abrir conexion
            ser.Abrir(sqlc)

            'asignar conexion al comando
            cmd.Connection = sqlc

            'pasar la consulta al comando
            cmd.CommandText = sql

            ' Only SqlException is handled at this level. Any other exception from the loop, such
            ' as a failed conversion, still passes through this Finally, which closes the
            ' connection, and is then caught by the outer handler.
            Try
                'crear el lector
                dr = cmd.ExecuteReader()

                ' Each reader row becomes one Detalle row, so a budget with three lines gives
                ' three rows that share the same totals.
                While dr.Read()
                    'tabla detalle
                    row = ds.Tables("Detalle").NewRow

                    row("Campo1") = dr("NUMSUCURSAL")
                    row("Campo2") = dr("FECHAPRESUPUESTO")
                    row("Campo3") = dr("NUMTIPOCOMPRO")
                    row("Campo15") = dr("SUCURSAL")
                    row("Campo17") = dr("TIPOCOMPROBANTE")
                    row("Campo4") = dr("NUMERO")
                    row("Campo5") = dr("CLIENTE")
                    row("Campo6") = dr("VENDEDOR")
                    row("Campo7") = dr("MONEDA")
                    row("Campo8") = dr("CODIGO")
                    row("Campo9") = dr("DESCRIPCION")
                    row("Campo10") = dr("NUMTIPOCOMPRO")
                    row("Campo12") = dr("ZONA")
                    row("Campo14") = dr("NUMCLIENTE")
                    row("Numero1") = dr("COTIZACION")
                    row("Numero2") = dr("CANTIDAD")
                    row("Numero3") = dr("PRECIOVENTABRUTO")
                    row("Numero4") = dr("PRECIOVENTANETO")
                    ' total 1 picks the gross line amount (quantity times gross price); any other
                    ' value picks the net one. For example, 3 times 12.5 gives 37.5. This is the
                    ' only amount rounded to candecimales.
                    If total = 1 Then
                        row("Numero13") = Math.Round(dr("TOTALBRUTO"), candecimales)
                    Else
                        row("Numero13") = Math.Round(dr("TOTALNETO"), candecimales)
                    End If
                    row("Numero6") = dr("TOTALEXENTA")
                    row("Numero7") = dr("TOTALGRAVADA")
                    row("Numero8") = dr("TOTALIVA")
                    row("Numero9") = dr("MONTODESCUENTO")
                    row("Numero10") = dr("TOTALFACTURA")
                    row("Numero11") = dr("DESCUENTO")
                    row("Campo13") = "NORMAL"

                    'aca es para la conversion a la moneda del informe
                    If codMoneda = dr("CODMONEDA") Then
                        ' In the report currency, the budget total and the net line amount are
                        ' copied without conversion.
                        row("Numero12") = dr("TOTALFACTURA")
                        row("Numero5") = dr("TOTALNETO")
                    Else 'conversion
                        ' Otherwise each amount is multiplied by the budget's own stored rate and
                        ' divided by the report rate. TOTALFACTURA 310 with COTIZACION 7000 and
                        ' cotizacion "1" gives 2170000. These two values are not rounded, unlike
                        ' Numero13.
                        row("Numero12") = (dr("TOTALFACTURA") * dr("COTIZACION")) / cotizacion
                        row("Numero5") = (dr("TOTALNETO") * dr("COTIZACION")) / cotizacion
                    End If
                    ' Joins the sale's voucher type and number with a space. For a budget with no
                    ' sale, both parts are empty and the field holds a single space.
                    row("Campo20") = dr("NUMTIPOCOMPROVENTA") & " " & dr("NUMVENTA")

                    'agregar fila de detalle al dataset
                    ds.Tables("Detalle").Rows.Add(row)
                End While


                'nueva cabecera
                row = ds.Tables("Cabecera").NewRow

                'cabecera
                row("Numero1") = titulo
                ' The header keeps the description of each From/To filter rather than its code,
                ' except for the number and currency ranges, which are stored as received.
                row("Campo1") = empDescripcion
                row("Campo16") = sucursal_Descripcion_Desde
                row("Campo17") = sucursal_Descripcion_Hasta
                row("Campo18") = cli_descripcion_desde
                row("Campo19") = cli_descripcion_hasta
                row("Campo20") = vend_descripcion_desde
                row("Campo21") = vend_descripcion_hasta
                row("Campo22") = comprobanteDescripcionDesde
                row("Campo23") = comprobanteDescripcionHasta
                row("Campo24") = numeroDesde
                row("Campo25") = numeroHasta
                row("Campo26") = zona_descripcion_desde
                row("Campo27") = zona_descripcion_hasta
                row("Campo31") = monedaDesde
                row("Campo32") = monedaHasta
                row("Campo14") = fechaDesde
                ' DataRow column lookup falls back to a case-insensitive match, so "campo15"
                ' reaches Campo15 as long as no other column differs only by case.
                row("campo15") = fechaHasta
                row("Campo2") = moneda_informe
                ' The same rate text used as the divisor in the conversion above is printed in the
                ' header.
                row("Numero2") = cotizacion


                'agregar fila de la cabecera al dataset
                ds.Tables("Cabecera").Rows.Add(row)

            Catch ex As SqlException
                ' A database error shows its text and clears the dataset. The Finally below still
                ' closes the connection.
                MsgBox(ex.ToString)
                ds.Clear()
            Finally
                'cerrar conexion
                ser.Cerrar(sqlc)
            End Try
        Catch ex As Exception
            ' Failures outside the reading block, such as loading the layout or opening the
            ' connection, also end with an empty dataset.
            MsgBox(ex.ToString)
            ds.Clear()
        Finally
        End Try
        ' Returns the filled dataset, or an empty one when any step failed.
        Return ds
    End Function

    ''' <summary>
    ''' Informe de control de carga de bodas
    ''' </summary>
    Public Function infControlCargaBoda(ByVal codMoneda As Long, ByVal moneda_informe As String, ByVal cotizacion As String, _
                                            ByVal candecimales As Integer, _
                                            ByVal sucursal_Desde As String, ByVal sucursal_Descripcion_Desde As String, _
                                            ByVal sucursal_Hasta As String, ByVal sucursal_Descripcion_Hasta As String, _
                                            ByVal comprobanteDesde As String, ByVal comprobanteDescripcionDesde As String, _
                                            ByVal comprobanteHasta As String, ByVal comprobanteDescripcionHasta As String, _
                                            ByVal numeroDesde As String, ByVal numeroHasta As String, _
                                            ByVal monedaDesde As String, ByVal monedaDescripciondesde As String, _
                                            ByVal monedaHasta As String, ByVal monedaDescripcionHasta As String, _
                                            ByVal fechaDesde As String, ByVal fechaHasta As String, ByVal condiciones As String, _
                                            ByVal titulo As Byte, ByVal total As Byte) As DataSet


        'limpiar import
        ds.Clear()


        'consultas sql
        sql = ""

        ' The vbCrLf breaks matter because one line of the query starts with "--". SQL Server
        ' treats that line as a comment only up to its break; without the break, everything after
        ' it would be commented out too. Each wedding yields one row, because no detail table is
        ' joined. The INNER JOINs drop any wedding whose voucher type, either client, currency,
        ' branch or company is missing. The ORDER BY casts the stored B.FECHABODA, so rows sort by
        ' date and not by the formatted text.
        sql = " SELECT " & vbCrLf & _
              " B.CODBODA AS CODBODA, B.NUMBODA AS NUMERO, " & vbCrLf & _
              " RTRIM(TC.NUMTIPOCOMPRO) AS NUMCOMPROBANTE, RTRIM(TC.DESCOMPROBANTE) AS COMPROBANTE, " & vbCrLf & _
              " CONVERT(VARCHAR(10), B.FECGRA, 103) AS FECHAGRABACION, " & vbCrLf & _
              " --CONVERT(VARCHAR(10), B.FECHABODA, 103) AS FECHABODA, " & vbCrLf & _
              " DATENAME(DD, B.FECHABODA) + ' - ' + UPPER(DATENAME(MM, B.FECHABODA)) + ' - ' + DATENAME(yyyy, B.FECHABODA) AS FECHABODA, " & vbCrLf & _
              " B.MODALIDADPAGO AS MODALIDADPAGO, " & vbCrLf & _
              " B.CODMONEDA, RTRIM(M.NUMMONEDA) AS NUMMONEDA, RTRIM(M.DESMONEDA) AS DESMONEDA, " & vbCrLf & _
              " B.COTIZACION1 AS COTIZACION, B.TIPOBODA, " & vbCrLf & _
              " RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS SUCURSAL, " & vbCrLf & _
              " RTRIM(CL1.NUMCLIENTE) AS NUMCLIENTENOVIA, RTRIM(CL1.APELLIDO) + ', ' + RTRIM(CL1.NOMBRE) AS CLIENTENOVIA, " & vbCrLf & _
              " RTRIM(CL1.NOMBRE) AS NOMBRENOVIA, RTRIM(CL1.APELLIDO) AS APELLIDONOVIA, " & vbCrLf & _
              " RTRIM(CL1.RUC) AS RUCNOVIA, RTRIM(CL1.NUMCEDULA) AS NUMCEDULANOVIA, " & vbCrLf & _
              " RTRIM(B.DIRECCIONNOVIA) AS DIRECCIONNOVIA, " & vbCrLf & _
              " RTRIM(CL1.TELEFONO) AS TELEFONONOVIA, RTRIM(CL1.CELULAR) AS CELULARNOVIA, " & vbCrLf & _
              " RTRIM(CL2.NUMCLIENTE) AS NUMCLIENTENOVIO, RTRIM(CL2.APELLIDO) + ', ' + RTRIM(CL2.NOMBRE) AS CLIENTENOVIO, " & vbCrLf & _
              " RTRIM(CL2.NOMBRE) AS NOMBRENOVIO, RTRIM(CL2.APELLIDO) AS APELLIDONOVIO, " & vbCrLf & _
              " RTRIM(CL2.RUC) AS RUCNOVIO, RTRIM(CL2.NUMCEDULA) AS NUMCEDULANOVIO, " & vbCrLf & _
              " RTRIM(B.DIRECCIONNOVIO) AS DIRECCIONNOVIO, " & vbCrLf & _
              " RTRIM(CL2.TELEFONO) AS TELEFONONOVIO, RTRIM(CL2.CELULAR) AS CELULARNOVIO " & vbCrLf & _
              " FROM BODAS B " & vbCrLf & _
              " INNER JOIN TIPOCOMPROBANTE TC ON TC.CODCOMPROBANTE = B.CODCOMPROBANTE " & vbCrLf & _
              " INNER JOIN CLIENTES CL1 ON CL1.CODCLIENTE = B.CODCLIENTENOVIA " & vbCrLf & _
              " INNER JOIN CLIENTES CL2 ON CL2.CODCLIENTE = B.CODCLIENTENOVIO " & vbCrLf & _
              " INNER JOIN MONEDA M ON M.CODMONEDA = B.CODMONEDA " & vbCrLf & _
              " INNER JOIN SUCURSAL S ON S.CODSUCURSAL = B.CODSUCURSAL " & vbCrLf & _
              " INNER JOIN EMPRESA E ON E.CODEMPRESA = B.CODEMPRESA " & vbCrLf & _
              " WHERE B.CODEMPRESA = " & empCodigo & " " & condiciones & " " & vbCrLf & _
              " ORDER BY NUMSUCURSAL, CAST(B.FECHABODA AS DATETIME), NUMTIPOCOMPRO, NUMERO"

        ' Same two-level structure as the budget report: the outer handler covers the layout and
        ' the connection, while the inner one handles SqlException and always closes the
        ' connection.
        Try
            'leer schema informe
            ds.ReadXml(direccion)

            'abrir conexion
            ser.Abrir(sqlc)

            'asignar conexion al comando
            cmd.Connection = sqlc

            'pasar la consulta al comando
            cmd.CommandText = sql

            'crear el lector
            Try
                dr = cmd.ExecuteReader()

                Dim fechaanterior As String
                ' Each wedding becomes one Detalle row with its branch, date text and surnames.
                ' FECHABODA arrives as day number, upper-case month name and year joined by " - ",
                ' so the month name follows the server session language.
                While dr.Read()
                    'tabla detalle
                    row = ds.Tables("Detalle").NewRow

                    row("Campo1") = dr("NUMSUCURSAL")
                    fechaanterior = dr("FECHABODA")
                    row("Campo2") = dr("FECHABODA")
                    ' Shows the surname of the client joined as CODCLIENTENOVIA first, then the
                    ' surname of the client joined as CODCLIENTENOVIO, separated by " - ".
                    row("Campo3") = dr("APELLIDONOVIA") & " - " & dr("APELLIDONOVIO")

                    'agregar fila de detalle al dataset
                    ds.Tables("Detalle").Rows.Add(row)
                End While


                'nueva cabecera
                row = ds.Tables("Cabecera").NewRow

                'cabecera
                row("Numero1") = titulo
                ' The header mirrors the budget report without the client, seller and zone
                ' filters, and keeps descriptions for branch and voucher but raw values for
                ' number, currency and dates.
                row("Campo1") = empDescripcion
                row("Campo16") = sucursal_Descripcion_Desde
                row("Campo17") = sucursal_Descripcion_Hasta
                row("Campo22") = comprobanteDescripcionDesde
                row("Campo23") = comprobanteDescripcionHasta
                row("Campo24") = numeroDesde
                row("Campo25") = numeroHasta
                row("Campo31") = monedaDesde
                row("Campo32") = monedaHasta
                row("Campo14") = fechaDesde
                row("campo15") = fechaHasta
                row("Campo2") = moneda_informe
                row("Numero2") = cotizacion


                'agregar fila de la cabecera al dataset
                ds.Tables("Cabecera").Rows.Add(row)

            Catch ex As SqlException
                ' A database error shows its text and clears the dataset, and the Finally still
                ' closes the connection.
                MsgBox(ex.ToString)
                ds.Clear()
            Finally
                'cerrar conexion
                ser.Cerrar(sqlc)
            End Try
        Catch ex As Exception
            ' Errors outside the reading block also leave an empty dataset rather than a partial
            ' report.
            MsgBox(ex.ToString)
            ds.Clear()
        Finally
        End Try
        ' Returns the filled dataset, or an empty one when any step failed.
        Return ds
    End Function

#End Region

End Class
