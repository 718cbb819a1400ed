Imports System.Data.SqlClient

Partial Public Class Informes

    ''' <summary>
    ''' Builds a sales-entry report like infControlCargaVentas, but it can attach to a detail line a
    ''' text block of what was delivered with it. Ranges from VENTASDETALLERANGOS are used when the
    ''' product's CODLINEA equals TARJETA, equipment ESNs when it equals ESN, and SIM card numbers
    ''' when it equals SIMCARD; the checks run in that order and the first match wins. The block
    ''' goes into Campo18, and mostrarDetalle is stored in Campo19 of every Detalle row. The lookups
    ''' run on a second connection, sqlc2, while the main reader stays open on sqlc.
    ''' </summary>
    Public Function infControlCargaVentasDeposito(ByVal codMoneda As Long, _
                                      ByVal moneda_informe As String, ByVal cotizacion As String, _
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
                                     ByVal fechaDesde As String, ByVal fechaHasta As String, _
                                     ByVal condiciones As String, _
                                     ByVal TARJETA As Long, ByVal ESN As Long, ByVal SIMCARD As Long, _
                                     ByVal mostrarDetalle As Boolean, ByVal titulo As Byte) As DataSet
        ds.Clear()
        ' Hold the CODIGO and NUMERO of the last line that got a lookup. Because the query sorts
        ' by NUMERO and then CODIGO, repeated lines of the same product in the same sale are
        ' adjacent; only the first gets the block and the rest leave Campo18 unset.
        Dim codigoAnterior As String = ""
        Dim numeroAnterior As String = ""

        Dim sqlRango As String
        ' A separate connection is needed because a SqlConnection without multiple active result
        ' sets allows only one open reader, and dr stays open on sqlc for the whole loop.
        Dim sqlc2 As New SqlConnection
        Dim cmd2 As New SqlCommand
        Dim dr2 As SqlDataReader

        Dim cadenaRangos As String = ""
        sql = ""

        ' Compared with the control report query, the branch comes from VD.CODSUCURSAL, the detail
        ' line's own branch, and CODLINEA is added to pick the lookup. There is no gross total
        ' column. CLIENTE depends on CODTIPOCLIENTE: type 1 prefixes OBSERVACION and " / " to the
        ' name, type 2 gives only the name, and any other type yields NULL because the CASE has no
        ' ELSE.
        sql = " SELECT V.CODVENTA AS CODVENTA, RTRIM (V.NUMVENTA) AS NUMERO, RTRIM(T.NUMTIPOCOMPRO) AS NUMTIPOCOMPRO, " & _
            " V.PORCENTAJEDESCUENTO AS DESCUENTO, V.COTIZACION1 AS COTIZACION, " & _
            " CONVERT(VARCHAR(10), V.FECGRA, 103) AS FECHAINGRESO, " & _
            " CONVERT(VARCHAR(10),V.FECHAVENTA,103) AS FECHAVENTA, " & _
            " V.TOTALEXENTA AS TOTALEXENTA, V.TOTALGRAVADA AS TOTALGRAVADA, " & _
            " V.TOTALIVA AS TOTALIVA, V.ESTADO AS ESTADO, V.TOTALDESCUENTO AS MONTODESCUENTO, " & _
            " (V.TOTALEXENTA + V.TOTALGRAVADA + V.TOTALIVA - V.TOTALDESCUENTO) AS TOTALFACTURA, " & _
            " VD.CANTIDADVENTA AS CANTIDAD, " & _
            " VD.PRECIOVENTABRUTO AS PRECIOVENTABRUTO, VD.PRECIOVENTANETO AS PRECIOVENTANETO, " & _
            " VD.CANTIDADVENTA * VD.PRECIOVENTANETO AS TOTALNETO, " & _
            " M.CODMONEDA, RTRIM(M.DESMONEDA) AS MONEDA, P.CODPRODUCTO AS CODPRODUCTO, " & _
            " RTRIM(T.DESCOMPROBANTE) AS TIPOCOMPROBANTE, RTRIM(VE.NUMVENDEDOR) + ' - ' + RTRIM(VE.DESVENDEDOR) AS VENDEDOR, " & _
            " RTRIM(P.CODIGOBARRA) AS CODIGO, RTRIM(P.DESPRODUCTO) AS DESCRIPCION, P.CODLINEA AS CODLINEA, " & _
            " RTRIM(Z.DESZONA) AS ZONA, RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS SUCURSAL, " & _
            " CASE CL.CODTIPOCLIENTE " & _
            "  WHEN 1 THEN (RTRIM(CL.OBSERVACION)+ ' / ' + RTRIM(CL.APELLIDO) + ' ' + RTRIM(CL.NOMBRE)) " & _
            " WHEN 2 THEN (RTRIM(CL.APELLIDO) + ' ' + RTRIM(CL.NOMBRE)) END AS CLIENTE, RTRIM(CL.NUMCLIENTE) AS NUMCLIENTE, " & _
            " CL.LIMCREDITO AS LIMITECREDITO " & _
            "  FROM VENTAS V INNER JOIN TIPOCOMPROBANTE T ON V.CODCOMPROBANTE = T.CODCOMPROBANTE " & _
            " INNER JOIN VENTASDETALLE VD ON V.CODVENTA = VD.CODVENTA " & _
            " INNER JOIN SUCURSAL S ON VD.CODSUCURSAL = S.CODSUCURSAL " & _
            " INNER JOIN MONEDA M ON V.CODMONEDA = M.CODMONEDA " & _
            " INNER JOIN VENDEDOR VE ON V.CODVENDEDOR = VE.CODVENDEDOR " & _
            " INNER JOIN CLIENTES CL ON V.CODCLIENTE = CL.CODCLIENTE " & _
            " INNER JOIN ZONA Z ON CL.CODZONA = Z.CODZONA " & _
            " INNER JOIN PRODUCTOS P ON VD.CODPRODUCTO = P.CODPRODUCTO " & _
            " WHERE V.CODEMPRESA = " & Me.empCodigo & " AND V.ESTADO = 0 " & condiciones & _
            "  ORDER BY NUMSUCURSAL, V.FECHAVENTA, NUMTIPOCOMPRO,NUMERO, CODIGO "
        Try
            ' Loads the table layout; "Detalle" and "Cabecera" must come from this file.
            ds.ReadXml(Me.direccion)
            ser.Abrir(sqlc)
            ser.Abrir(sqlc2)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            cmd2.Connection = sqlc2
            ' This reader stays open until the loop ends; every lookup below goes through cmd2 on
            ' sqlc2.
            Me.dr = cmd.ExecuteReader()
            Try
                Do While dr.Read()
                    row = ds.Tables("Detalle").NewRow
                    row.Item("Campo1") = dr.Item("NUMSUCURSAL") 'CODIGO SUCURSAL
                    row.Item("Campo2") = dr.Item("FECHAVENTA") 'FECHA
                    row.Item("Campo3") = dr.Item("NUMTIPOCOMPRO")
                    row.Item("Campo15") = dr.Item("SUCURSAL") 'DESCRIPCION SUCURSAL
                    row.Item("Campo17") = dr.Item("TIPOCOMPROBANTE") 'TIPO DE COMPROBANTE
                    row.Item("Campo4") = dr.Item("NUMERO") 'NUMERO
                    row.Item("Campo5") = dr.Item("CLIENTE") 'CLIENTE
                    row.Item("Campo6") = dr.Item("VENDEDOR") 'VENDEDOR
                    row.Item("Campo7") = dr.Item("MONEDA") ' MONEDA
                    row.Item("Campo8") = dr.Item("CODIGO") 'CODIGO PRODUCTO
                    row.Item("Campo9") = dr.Item("DESCRIPCION") 'DESCRIPCION DEL PRODUCTO
                    row.Item("Campo10") = dr.Item("NUMTIPOCOMPRO") 'NUMERO TIPO COMPROBANTE
                    row.Item("Campo12") = dr.Item("ZONA")
                    row.Item("Campo14") = dr.Item("NUMCLIENTE")
                    row.Item("Numero1") = dr.Item("COTIZACION") 'COTIZACION
                    row.Item("Numero2") = dr.Item("CANTIDAD") 'CANTIDAD VENDIDA DE PRODUCTOS
                    row.Item("Numero3") = dr.Item("PRECIOVENTABRUTO")  'PRECIO DE VENTA BRUTO
                    row.Item("Numero4") = dr.Item("PRECIOVENTANETO") 'PRECIO DE VENTA NETO
                    row.Item("Numero5") = dr.Item("TOTALNETO") 'TOTAL NETO DEL PRODUCTO VENDIDO
                    row.Item("Numero6") = dr.Item("TOTALEXENTA") ' TOTAL DE  VENTA EXENTA
                    row.Item("Numero7") = dr.Item("TOTALGRAVADA") 'TOTAL DE  VENTA GRAVADA
                    row.Item("Numero8") = dr.Item("TOTALIVA") 'TOTAL DE IVA INCLUIDO
                    row.Item("Numero9") = dr.Item("MONTODESCUENTO") 'MONTO DE  DESCUENTO
                    row.Item("Numero10") = dr.Item("TOTALFACTURA") 'TOTAL DE LA FACTURA
                    row.Item("Numero11") = dr.Item("DESCUENTO") 'PORCENTAJE DE DESCUENTO
                    Dim totalVentas As Long = dr.Item("TOTALFACTURA")
                    ' The ESTADO code is mapped to a label. Values other than 0, 1 and 9 leave
                    ' Campo13 unset.
                    Select Case dr.Item("ESTADO")
                        Case 0
                            row.Item("Campo13") = "NORMAL"
                        Case 1
                            row.Item("Campo13") = "ANULADO"
                        Case 9
                            row.Item("Campo13") = "EXCEDIDO"
                    End Select
                    ' Only Numero12 is converted, e.g. TOTALFACTURA 50 × COTIZACION 7000 /
                    ' cotizacion "3500" = 100. Unlike the control report, Numero5 stays in the
                    ' sale's currency.
                    If codMoneda = dr.Item("CODMONEDA") Then
                        row.Item("Numero12") = dr.Item("TOTALFACTURA")
                    Else
                        row.Item("Numero12") = dr.Item("TOTALFACTURA") * dr.Item("COTIZACION") / cotizacion
                    End If

                    If mostrarDetalle And codigoAnterior <> dr.Item("CODIGO") Or numeroAnterior <> dr.Item("NUMERO") Then
                        If dr.Item("CODLINEA") = TARJETA Then
                            sqlRango = ""
                            ' Fetches the ranges recorded for this sale and product.
                            sqlRango = "SELECT RANGO1 AS RANGO1, RANGO2 AS RANGO2, CANTIDAD FROM VENTASDETALLERANGOS WHERE CODVENTA = " & dr.Item("CODVENTA") & _
                                " AND CODPRODUCTO = " & dr.Item("CODPRODUCTO") & " "
                            cadenaRangos = ""
                            Try
                                cmd2.CommandText = sqlRango
                                dr2 = cmd2.ExecuteReader()
                                ' The block has a dashed header and then one line per range in the
                                ' form "RANGO1 - RANGO2 - (CANTIDAD.00)". The quantity is rounded
                                ' to candecimales and ".00" is appended as literal text, so a
                                ' CANTIDAD of 5 with candecimales 0 prints "(5.00)".
                                If dr2.HasRows = True Then
                                    cadenaRangos = "-----------------------------------------------------------------------------------------" & vbCrLf
                                    cadenaRangos = cadenaRangos + "                          RANGOS DE TPY`S GENERADOS.." & vbCrLf
                                    cadenaRangos = cadenaRangos + "-----------------------------------------------------------------------------------------" & vbCrLf & vbCrLf
                                    cadenaRangos = cadenaRangos + "DESDE          -          HASTA          -          CANTIDAD " & vbCrLf
                                    cadenaRangos = cadenaRangos + "-----------------------------------------------------------------------------------------" & vbCrLf & vbCrLf
                                    Do While dr2.Read()
                                        cadenaRangos = cadenaRangos + " " & CStr(dr2.Item("RANGO1")) & "    -    " & CStr(dr2.Item("RANGO2")) & "        -          (" & CStr(Math.Round(dr2.Item("CANTIDAD"), candecimales)) & ".00) " & vbCrLf
                                    Loop
                                    cadenaRangos = cadenaRangos + vbCrLf
                                    cadenaRangos = cadenaRangos + "         " & vbCrLf
                                    row.Item("Campo18") = cadenaRangos
                                Else
                                    ' "0" marks a card-line product that has no recorded ranges.
                                    row.Item("Campo18") = "0"
                                End If
                            Catch ex As Exception
                                MsgBox(ex.ToString)
                                Me.ds.Clear()
                            Finally
                                ' dr2 must be closed before cmd2 runs the next reader on sqlc2;
                                ' otherwise the next ExecuteReader on that connection fails.
                                If dr2 IsNot Nothing Then dr2.Close()
                            End Try
                        ElseIf dr.Item("CODLINEA") = ESN Then
                            sqlRango = ""
                            ' Equipment ESNs are linked to the sale line through VENTASSUBDETALLE
                            ' and EQUIPOSSTOCK.
                            sqlRango = "SELECT ESN FROM VENTASSUBDETALLE TSD INNER JOIN EQUIPOSSTOCK E ON TSD.CODEQUIPO = E.CODEQUIPO " & _
                                " WHERE TSD.CODVENTA = " & dr.Item("CODVENTA") & " AND TSD.CODPRODUCTO = " & dr.Item("CODPRODUCTO") & " "
                            cadenaRangos = ""
                            Try
                                cmd2.CommandText = sqlRango
                                dr2 = cmd2.ExecuteReader()
                                If dr2.HasRows = True Then
                                    cadenaRangos = "---------------------------------------------------------------------" & vbCrLf
                                    cadenaRangos = cadenaRangos + "                 ESN DE LOS EQUIPOS CARGADOS " & vbCrLf
                                    cadenaRangos = cadenaRangos + "--------------------------------------------------------------------" & vbCrLf & vbCrLf
                                    Dim ESNX As String = ""
                                    ' All ESNs go on one line, each as "*value /// ", e.g. two
                                    ' equipments give "*A /// *B /// ".
                                    Do While dr2.Read()
                                        ESNX = "*" & CStr(dr2.Item("ESN"))
                                        cadenaRangos = cadenaRangos + ESNX & " /// "
                                        TAB()
                                    Loop
                                    cadenaRangos = cadenaRangos + vbCrLf
                                    cadenaRangos = cadenaRangos + "         " & vbCrLf
                                    row.Item("Campo18") = cadenaRangos
                                Else
                                    row.Item("Campo18") = "0"
                                End If
                            Catch ex As Exception
                                MsgBox(ex.ToString)
                                Me.ds.Clear()
                            Finally
                                If dr2 IsNot Nothing Then dr2.Close()
                            End Try
                        ElseIf dr.Item("CODLINEA") = SIMCARD Then
                            sqlRango = ""
                            ' SIM numbers come from SIMCCARDSTOCK; the column NUMSINCARD is
                            ' aliased to NUMSIMCARD, which the loop below reads.
                            sqlRango = "SELECT NUMSINCARD AS NUMSIMCARD FROM VENTASSUBDETALLE TSD INNER JOIN SIMCCARDSTOCK E ON TSD.CODSIMCARD = E.CODSIMCARD " & _
                                " WHERE TSD.CODVENTA = " & dr.Item("CODVENTA") & " AND TSD.CODPRODUCTO = " & dr.Item("CODPRODUCTO") & " "
                            cadenaRangos = ""
                            Try
                                cmd2.CommandText = sqlRango
                                dr2 = cmd2.ExecuteReader()
                                If dr2.HasRows = True Then
                                    cadenaRangos = "---------------------------------------------------------------------" & vbCrLf
                                    cadenaRangos = cadenaRangos + "                 NÚMEROS DE SIMCARD´S " & vbCrLf
                                    cadenaRangos = cadenaRangos + "--------------------------------------------------------------------" & vbCrLf & vbCrLf
                                    Do While dr2.Read()
                                        ' Each SIM number is wrapped in asterisks on both sides,
                                        ' e.g. "*123* /// ".
                                        cadenaRangos = cadenaRangos + "*" & CStr(dr2.Item("NUMSIMCARD")) & "* /// "
                                        TAB()
                                    Loop
                                    cadenaRangos = cadenaRangos + vbCrLf
                                    cadenaRangos = cadenaRangos + "         " & vbCrLf
                                    row.Item("Campo18") = cadenaRangos
                                Else
                                    row.Item("Campo18") = cadenaRangos
                                End If
                            Catch ex As Exception
                                MsgBox(ex.ToString)
                                Me.ds.Clear()
                            Finally
                                If dr2 IsNot Nothing Then dr2.Close()
                            End Try

                        Else
                            ' Products whose CODLINEA matches none of the three line codes get
                            ' "0".
                            row.Item("Campo18") = "0"
                        End If
                        ' Updated only after a lookup branch ran, so the comparison always uses
                        ' the last line that received a block.
                        codigoAnterior = dr.Item("CODIGO")
                        numeroAnterior = dr.Item("NUMERO")
                    End If
                    ' The Boolean is stored in every Detalle row so the report layout can decide
                    ' whether to print Campo18.
                    row.Item("Campo19") = mostrarDetalle
                    ds.Tables("Detalle").Rows.Add(row)
                Loop
                ' The header row has the same layout and content as in infControlCargaVentas.
                row = ds.Tables("Cabecera").NewRow
                row.Item("Numero1") = titulo
                row.Item("Campo1") = empDescripcion
                row.Item("Campo16") = sucursal_Descripcion_Desde
                row.Item("Campo17") = sucursal_Descripcion_Hasta
                row.Item("Campo18") = cli_descripcion_desde
                row.Item("Campo19") = cli_descripcion_hasta
                row.Item("Campo20") = vend_descripcion_desde
                row.Item("Campo21") = vend_descripcion_hasta
                row.Item("Campo22") = comprobanteDescripcionDesde
                row.Item("Campo23") = comprobanteDescripcionHasta
                row.Item("Campo24") = numeroDesde
                row.Item("Campo25") = numeroHasta
                row.Item("Campo26") = zona_descripcion_desde
                row.Item("Campo27") = zona_descripcion_hasta
                row.Item("Campo31") = monedaDesde
                row.Item("Campo32") = monedaHasta
                row.Item("Campo14") = fechaDesde
                row.Item("campo15") = fechaHasta
                row.Item("Campo2") = moneda_informe
                row.Item("Numero2") = cotizacion
                ds.Tables("Cabecera").Rows.Add(row)
            Catch ex As SqlException
                MsgBox(ex.ToString)
                Me.ds.Clear()
            Finally
                ser.Cerrar(Me.sqlc)
            End Try
        Catch ex As Exception
            MsgBox(ex.ToString)
            Me.ds.Clear()
        Finally
            ' Both connections are closed here whatever happened; this is the only place sqlc2 is
            ' closed.
            ser.Cerrar(Me.sqlc)
            ser.Cerrar(sqlc2)
        End Try
        ' The caller gets an empty DataSet after any handled error.
        Return Me.ds
    End Function
    ''' <summary>
    ''' Lists the current company's departments with their country into "Detalle", plus one
    ''' "Cabecera" row with the company name. tipo = 1 sorts by zero-padded numbers; any other value
    ''' sorts by the raw codes as text.
    ''' </summary>
    Public Function infDepartamento(ByVal tipo As Byte) As DataSet
        Me.ds.Clear()
        Me.sql = ""
        ' REPLICATE pads the codes to five characters, e.g. '12' becomes '00012', so a text sort
        ' puts 9 before 10, while the raw CODIGO sort puts '10' before '9'. For a code longer than
        ' five characters, SQL Server's REPLICATE gets a negative count and returns NULL, making
        ' the padded value NULL.
        Me.sql = "SELECT REPLICATE('0',5-LEN(RTRIM(D.NUMDEPARTAMENTO)))+LTRIM(RTRIM(D.NUMDEPARTAMENTO)) AS NUMERO, RTRIM(D.NUMDEPARTAMENTO) AS CODIGO, " & _
        "RTRIM(D.DESDEPARTAMENTO) AS DESCRIPCION, REPLICATE('0',5-LEN(RTRIM(P.NUMPAIS)))+LTRIM(RTRIM(P.NUMPAIS)) AS PAIS, RTRIM(P.NUMPAIS) AS CODIGOPAIS, " & _
        "RTRIM(P.DESPAIS) AS DESPAIS FROM " & _
        "DEPARTAMENTO D INNER JOIN PAIS P ON D.CODPAIS = P.CODPAIS WHERE D.CODEMPRESA = " & Me.empCodigo & " ORDER BY "
        If tipo = 1 Then
            Me.sql = Me.sql & " PAIS, NUMERO"
        Else
            Me.sql = Me.sql & " CODIGOPAIS, CODIGO"
        End If
        Try
            Me.ds.ReadXml(Me.direccion)
            Me.ser.Abrir(Me.sqlc)
            Me.cmd.Connection = Me.sqlc
            Me.cmd.CommandText = Me.sql
            Me.dr = cmd.ExecuteReader()
            ' Only the code, country name and description are copied; the padded columns serve
            ' only for ordering.
            Do While dr.Read
                Me.row = Me.ds.Tables("Detalle").NewRow
                Me.row.Item("Campo1") = Me.dr.Item("CODIGO")
                Me.row.Item("Campo3") = Me.dr.Item("DESPAIS")
                Me.row.Item("Campo2") = Me.dr.Item("DESCRIPCION")
                Me.ds.Tables("Detalle").Rows.Add(row)
            Loop
            Me.row = Me.ds.Tables("Cabecera").NewRow
            Me.row.Item("Campo1") = Me.empDescripcion
            Me.ds.Tables("Cabecera").Rows.Add(row)
        Catch ex As Exception
            MsgBox(ex.ToString)
            Me.ds.Clear()
        Finally
            Me.ser.Cerrar(Me.sqlc)
        End Try
        Return ds
    End Function
    ''' <summary>
    ''' Lists the discounts assigned per client and product, restricted to products of the current
    ''' company, into "Detalle", with the company name in "Cabecera".
    ''' </summary>
    Public Function infDescuentoClienteProducto(ByVal orden As String) As DataSet
        Me.ds.Clear()
        Me.sql = ""
        ' The client number is padded to 10, the barcode to 25 and the discount code to 5
        ' characters, so text ordering follows numeric order. An empty orden sorts by client and
        ' then product; any other value is appended verbatim, so it must be a valid ORDER BY list,
        ' e.g. "ORDENPRODUCTO, ORDENCLIENTE".
        Me.sql = " SELECT REPLICATE('0',10-LEN(RTRIM(C.NUMCLIENTE)))+LTRIM(RTRIM(C.NUMCLIENTE)) AS ORDENCLIENTE, " & _
            " REPLICATE('0',25-LEN(RTRIM(P.CODIGOBARRA)))+LTRIM(RTRIM(P.CODIGOBARRA)) AS ORDENPRODUCTO, " & _
            " REPLICATE('0',5-LEN(RTRIM(D.CODDESCUENTO)))+LTRIM(RTRIM(D.CODDESCUENTO)) AS ORDENDESCUENTO, " & _
            " RTRIM(C.NUMCLIENTE) AS NUMCLIENTE, RTRIM(C.APELLIDO)+ ' ' + " & _
            " RTRIM(C.NOMBRE) AS DESCLIENTE, " & _
            " RTRIM(P.CODIGOBARRA) AS NUMPRODUCTO, RTRIM(P.DESPRODUCTO) AS DESPRODUCTO, RTRIM(D.NUMDESCUENTO) AS NUMDESCUENTO, " & _
            " D.PORCENTAJEDESCUENTO AS PORCENTAJEDESCUENTO FROM DESCUENTOCLIENTEPRODUCTO DCP " & _
            " INNER JOIN CLIENTES C ON C.CODCLIENTE = DCP.CODCLIENTE " & _
            " INNER JOIN PRODUCTOS  P ON P.CODPRODUCTO = DCP.CODPRODUCTO " & _
            " INNER JOIN DESCUENTOPRODUCTO D ON D.CODDESCUENTO  = DCP.CODDESCUENTO " & _
            " WHERE P.CODEMPRESA = " & Me.empCodigo & " " & _
            " ORDER BY " & If(orden = "", "ORDENCLIENTE, ORDENPRODUCTO", orden)

        Try
            Me.ds.ReadXml(Me.direccion)
            Me.ser.Abrir(Me.sqlc)
            Me.cmd.Connection = Me.sqlc
            Me.cmd.CommandText = Me.sql
            Me.dr = cmd.ExecuteReader()
            ' Numero1 carries the discount percentage as stored.
            Do While dr.Read
                Me.row = Me.ds.Tables("Detalle").NewRow
                Me.row.Item("Campo1") = Me.dr.Item("NUMCLIENTE")
                Me.row.Item("Campo2") = Me.dr.Item("DESCLIENTE")
                Me.row.Item("Campo3") = Me.dr.Item("NUMPRODUCTO")
                Me.row.Item("Campo4") = Me.dr.Item("DESPRODUCTO")
                Me.row.Item("Campo5") = Me.dr.Item("NUMDESCUENTO")
                Me.row.Item("Numero1") = Me.dr.Item("PORCENTAJEDESCUENTO")
                Me.ds.Tables("Detalle").Rows.Add(row)
            Loop
            Me.row = Me.ds.Tables("Cabecera").NewRow
            Me.row.Item("Campo1") = Me.empDescripcion
            Me.ds.Tables("Cabecera").Rows.Add(row)
        Catch ex As Exception
            MsgBox(ex.ToString)
            Me.ds.Clear()
        Finally
            Me.ser.Cerrar(Me.sqlc)
        End Try
        Return ds
    End Function
    ''' <summary>
    ''' Lists the current company's price priorities into "Detalle", with the company name in
    ''' "Cabecera". tipo = 1 sorts by the five-character zero-padded number; any other value sorts
    ''' by NUMPRIORIDAD as text.
    ''' </summary>
    Public Function infPrecioPrioridad(ByVal tipo As Byte) As DataSet
        Me.ds.Clear()
        Me.sql = ""
        Me.sql = " SELECT REPLICATE('0',5-LEN(RTRIM(NUMPRIORIDAD)))+LTRIM(RTRIM(NUMPRIORIDAD)) AS ORDENPRIORIDAD, " & _
            " RTRIM(NUMPRIORIDAD) NUMPRIORIDAD, RTRIM(DESPRIORIDAD) AS DESPRIORIDAD, " & _
            " ORDEN FROM PRECIOPRIORIDAD " & _
            " WHERE CODEMPRESA = " & Me.empCodigo & " " & _
            " ORDER BY "
        If tipo = 1 Then
            Me.sql += " ORDENPRIORIDAD"
        Else
            Me.sql += " NUMPRIORIDAD"
        End If
        Try
            Me.ds.ReadXml(Me.direccion)
            Me.ser.Abrir(Me.sqlc)
            Me.cmd.Connection = Me.sqlc
            Me.cmd.CommandText = Me.sql
            Me.dr = cmd.ExecuteReader()
            Do While dr.Read
                Me.row = Me.ds.Tables("Detalle").NewRow
                Me.row.Item("Campo1") = Me.dr.Item("NUMPRIORIDAD")
                Me.row.Item("Campo2") = Me.dr.Item("DESPRIORIDAD")
                ' ORDEN is copied as is into Numero1; it does not affect the row order.
                Me.row.Item("Numero1") = Me.dr.Item("ORDEN")
                Me.ds.Tables("Detalle").Rows.Add(row)
            Loop
            Me.row = Me.ds.Tables("Cabecera").NewRow
            Me.row.Item("Campo1") = Me.empDescripcion
            Me.ds.Tables("Cabecera").Rows.Add(row)
        Catch ex As Exception
            MsgBox(ex.ToString)
            Me.ds.Clear()
        Finally
            Me.ser.Cerrar(Me.sqlc)
        End Try
        Return ds
    End Function

End Class
