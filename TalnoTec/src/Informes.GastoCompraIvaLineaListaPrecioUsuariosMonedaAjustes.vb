Option Strict Off
Imports System.Data.SqlClient

Partial Public Class Informes

    Public Function infGastoCompra(ByVal tipo As Byte) As DataSet

        '******* LIMPIAMOS LAS VARIABLES
        ds.Clear()
        sql = ""

        '******* ESTABLECEMOS LA NUEVA SENTENCIA SQL
        sql = "SELECT REPLICATE('0',5-LEN(RTRIM(NUMGASTO)))+LTRIM(RTRIM(NUMGASTO)) AS NUMERO, "
        sql = sql & "NUMGASTO AS CODIGO, DESGASTO AS DESCRIPCION "
        sql = sql & "FROM GASTOCOMPRA "
        sql = sql & "WHERE CODEMPRESA = " & empCodigo & " ORDER BY "

        ' tipo 1 orders by NUMERO, the code left-padded with zeros to five characters, so text
        ' sorting follows numeric order: '9' becomes '00009' and sorts before '00012'. Any other
        ' tipo orders by the raw code, where '12' sorts before '9'. A code longer than five
        ' characters gives REPLICATE a negative count, which returns NULL, so NUMERO is NULL for
        ' that row.
        If tipo = 1 Then
            sql = sql & " NUMERO"
        Else
            sql = sql & " CODIGO"
        End If

        Try

            ' Loads the report layout from the XML file at direccion. The Detalle and Cabecera
            ' tables filled below must exist in ds after this call, because they are looked up by
            ' name and a missing table makes the first NewRow fail.
            ds.ReadXml(direccion)

            ' ser.Abrir opens sqlc. The matching ser.Cerrar is in Finally, so the connection is
            ' handed back to it after success and after an error alike.
            ser.Abrir(sqlc)

            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader

            ' Each reader row becomes one Detalle row. The unpadded CODIGO is what gets printed;
            ' NUMERO only drives the sort.
            While dr.Read
                row = ds.Tables("Detalle").NewRow
                row.Item("Campo1") = dr("CODIGO")
                row.Item("Campo2") = dr("DESCRIPCION")
                ds.Tables("Detalle").Rows.Add(row)
            End While

            ' Each report gets exactly one Cabecera row, which holds the company name for the page
            ' header.
            row = ds.Tables("Cabecera").NewRow
            row.Item("Campo1") = empDescripcion
            ds.Tables("Cabecera").Rows.Add(row)

        Catch ex As Exception
            ' Any failure, whether in the XML load, the query or a missing column, is shown to the
            ' user and ds is emptied. The caller then gets the same DataSet with no rows instead
            ' of Nothing, and never a half-filled report.
            MsgBox(ex.ToString)
            ds.Clear()
        Finally
            ser.Cerrar(sqlc)
        End Try

        ' ds is returned by reference. The next report call clears and refills the very object the
        ' caller is holding, so the caller must finish with it first.
        Return ds

    End Function

    ''' <summary>
    ''' Builds the tax-rate listing: each IVA record of the company with its percentage,
    ''' coefficient, a SI/NO priority text, and the number and name of its debit and credit accounts
    ''' from PLANCUENTAS. The sort is fixed to NUMIVA cast to a number whatever tipo is.
    ''' </summary>
    Public Function infIVA(ByVal tipo As Byte) As DataSet

        '******* LIMPIAMOS LAS VARIABLES
        ds.Clear()
        sql = ""

        '******* ESTABLECEMOS LA NUEVA SENTENCIA SQL
        sql = " SELECT " & vbCrLf & _
              " REPLICATE('0',5-LEN(RTRIM(I.NUMIVA)))+LTRIM(RTRIM(I.NUMIVA)) AS NUMERO, " & vbCrLf & _
              " RTRIM(I.NUMIVA) AS CODIGO, RTRIM(I.DESIVA) AS DESCRIPCION, " & vbCrLf & _
              " 'PRIORIDAD' = CASE " & vbCrLf & _
              " WHEN I.PRIORIDAD = 1 THEN 'SI' " & vbCrLf & _
              " WHEN I.PRIORIDAD = 0 THEN 'NO' " & vbCrLf & _
              " END, " & vbCrLf & _
              " I.PORCENTAJEIVA AS PORCENTAJEIVA, I.COHEFICIENTE AS COHEFICIENTE, " & vbCrLf & _
              " ISNULL(RTRIM(PD.NUMPLANCUENTA), ' ') AS NUMCUENTADEBE, " & vbCrLf & _
              " ISNULL(RTRIM(PD.DESPLANCUENTA), ' ') AS DESCUENTADEBE, " & vbCrLf & _
              " ISNULL(RTRIM(PH.NUMPLANCUENTA), ' ') AS NUMCUENTAHABER, " & vbCrLf & _
              " ISNULL(RTRIM(PH.DESPLANCUENTA), ' ') AS DESCUENTAHABER " & vbCrLf & _
              " FROM IVA I " & vbCrLf & _
              " LEFT OUTER JOIN PLANCUENTAS PD ON I.CUENTADEBE = PD.CODPLANCUENTA " & vbCrLf & _
              " LEFT OUTER JOIN PLANCUENTAS PH ON I.CUENTAHABER = PH.CODPLANCUENTA " & vbCrLf & _
              " WHERE I.CODEMPRESA = " & empCodigo & " " & vbCrLf & _
              " ORDER BY CAST(NUMIVA AS NUMERIC) "

        ' The LEFT OUTER JOINs keep rates that have no account assigned, and ISNULL turns the
        ' missing number and name into a single space. A PRIORIDAD other than 0 or 1 yields NULL.
        ' If any NUMIVA of the company is not numeric, the CAST raises a SQL error, which ends in
        ' Catch with an empty ds.
        Try

            ds.ReadXml(direccion)

            ser.Abrir(sqlc)

            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader

            While dr.Read
                row = ds.Tables("Detalle").NewRow
                row.Item("Campo1") = dr("CODIGO")
                row.Item("Campo2") = dr("DESCRIPCION")
                ' The percentage and coefficient go into the numeric columns Numero1 and Numero2
                ' so they keep their type. The texts fill Campo3–Campo7 in the layout's order, not
                ' the SELECT's.
                row.Item("Numero1") = dr("PORCENTAJEIVA")
                row.Item("Numero2") = dr("COHEFICIENTE")
                row.Item("Campo3") = dr("PRIORIDAD")
                row.Item("Campo4") = dr("NUMCUENTADEBE")
                row.Item("Campo5") = dr("DESCUENTADEBE")
                row.Item("Campo6") = dr("NUMCUENTAHABER")
                row.Item("Campo7") = dr("DESCUENTAHABER")
                ds.Tables("Detalle").Rows.Add(row)
            End While

            row = ds.Tables("Cabecera").NewRow
            row.Item("Campo1") = empDescripcion
            ds.Tables("Cabecera").Rows.Add(row)

        Catch ex As Exception
            MsgBox(ex.ToString)
            ds.Clear()
        Finally
            ser.Cerrar(sqlc)
        End Try

        Return ds

    End Function

    ''' <summary>
    ''' Builds the product-line listing, ordered by NUMLINEA cast to a number whatever tipo is. It
    ''' follows the same load, read and header steps as infGastoCompra, and adds nombre_listado to
    ''' the header.
    ''' </summary>
    Public Function infLinea(ByVal tipo As Byte, ByVal nombre_listado As String) As DataSet

        '******* LIMPIAMOS LAS VARIABLES
        ds.Clear()
        sql = ""

        '******* ESTABLECEMOS LA NUEVA SENTENCIA SQL
        sql = " SELECT " & vbCrLf & _
              " REPLICATE('0',5-LEN(RTRIM(NUMLINEA)))+LTRIM(RTRIM(NUMLINEA)) AS NUMERO, " & vbCrLf & _
              " RTRIM(NUMLINEA) AS CODIGO, RTRIM(DESLINEA) AS DESCRIPCION " & vbCrLf & _
              " FROM LINEA " & vbCrLf & _
              " WHERE CODEMPRESA = " & empCodigo & " " & vbCrLf & _
              " ORDER BY CAST(NUMLINEA AS NUMERIC) "

        Try

            ds.ReadXml(direccion)

            ser.Abrir(sqlc)

            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader

            While dr.Read
                row = ds.Tables("Detalle").NewRow
                row.Item("Campo1") = dr("CODIGO")
                row.Item("Campo2") = dr("DESCRIPCION")
                ds.Tables("Detalle").Rows.Add(row)
            End While

            row = ds.Tables("Cabecera").NewRow
            row.Item("Campo1") = empDescripcion
            ' nombre_listado goes into the second header column, so the same routine can print the
            ' listing under different titles.
            row.Item("Campo2") = nombre_listado
            ds.Tables("Cabecera").Rows.Add(row)

        Catch ex As Exception
            MsgBox(ex.ToString)
            ds.Clear()
        Finally
            ser.Cerrar(sqlc)
        End Try

        Return ds

    End Function

    ''' <summary>
    ''' Builds the price list: one Detalle row per active product price, labelled with branch,
    ''' family, line, rubro, customer type and currency. The *_desde/_hasta parameters and familia,
    ''' linea and rubro are only written to the header for display. Filtering happens solely through
    ''' condiciones, which is appended verbatim after the fixed WHERE and so must start with AND.
    ''' orden is appended after the fixed sort columns, so a non-empty value must start with a
    ''' comma.
    ''' </summary>
    Public Function InfListaPrecio(ByVal sucursal_desde As String, _
                                   ByVal sucursal_hasta As String, _
                                   ByVal codigo_desde As String, _
                                   ByVal codigo_hasta As String, _
                                   ByVal familia_desde As String, _
                                   ByVal familia_hasta As String, _
                                   ByVal linea_desde As String, _
                                   ByVal linea_hasta As String, _
                                   ByVal rubro_desde As String, _
                                   ByVal rubro_hasta As String, _
                                   ByVal tipocliente_desde As String, _
                                   ByVal tipocliente_hasta As String, _
                                   ByVal moneda_desde As String, _
                                   ByVal moneda_hasta As String, _
                                   ByVal familia As String, _
                                   ByVal linea As String, _
                                   ByVal rubro As String, _
                                   ByVal titulo As Byte, _
                                   ByVal tipo As Byte, _
                                   Optional ByVal condiciones As String = "", _
                                   Optional ByVal orden As String = "", _
                                   Optional ByVal canDecimales As Integer = 0) As DataSet

        '******* LIMPIAMOS LAS VARIABLES
        ds.Clear()
        ' Every join is INNER, so a product lacking a price, family, line, rubro, state, IVA,
        ' priority, customer type, branch or currency does not appear. PRECIOVENTA is the stored
        ' price times the IVA coefficient, rounded to canDecimales; for example, 100 × 1.21 with 2
        ' decimals gives 121.00. PRECIOVENTAINFORME also multiplies by the FACTORVENTA quoted on
        ' the latest date for the row's currency. That scalar subquery must return a single row,
        ' so two quotes on the same latest date raise an error and the report comes back empty.
        sql = ""

        '******* ESTABLECEMOS LA NUEVA SENTENCIA SQL
        sql = " SELECT REPLICATE('0',25-LEN(RTRIM(P.CODIGOBARRA)))+LTRIM(RTRIM(P.CODIGOBARRA)) AS ORDENCODIGO, " & _
              " REPLICATE('0',5-LEN(RTRIM(S.NUMSUCURSAL)))+LTRIM(RTRIM(S.NUMSUCURSAL)) AS ORDENSUCURSAL, " & _
              " REPLICATE('0',5-LEN(RTRIM(F.NUMFAMILIA)))+LTRIM(RTRIM(F.NUMFAMILIA)) AS ORDENFAMILIA, " & _
              " REPLICATE('0',5-LEN(RTRIM(L.NUMLINEA)))+LTRIM(RTRIM(L.NUMLINEA)) AS ORDENLINEA, " & _
              " REPLICATE('0',5-LEN(RTRIM(R.NUMRUBRO)))+LTRIM(RTRIM(R.NUMRUBRO)) AS ORDENRUBRO, " & _
              " REPLICATE('0',5-LEN(RTRIM(T.NUMTIPOCLIENTE)))+LTRIM(RTRIM(T.NUMTIPOCLIENTE)) AS ORDENTIPOCLIENTE, " & _
              " REPLICATE('0',5-LEN(RTRIM(M.NUMMONEDA)))+LTRIM(RTRIM(M.NUMMONEDA)) AS ORDENMONEDA, " & _
              " RTRIM(P.CODIGOBARRA) AS CODIGO, RTRIM(P.DESPRODUCTO) AS DESCRIPCION, " & _
              " RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS SUCURSAL, " & _
              " RTRIM(F.NUMFAMILIA) AS NUMFAMILIA, RTRIM(F.DESFAMILIA) AS FAMILIA, " & _
              " RTRIM(L.NUMLINEA) AS NUMLINEA, RTRIM(L.DESLINEA) AS LINEA, " & _
              " RTRIM(R.NUMRUBRO) AS NUMRUBRO, RTRIM(R.DESRUBRO) AS RUBRO, " & _
              " ROUND((PR.PRECIOVENTA*I.COHEFICIENTE), " & canDecimales & ") AS PRECIOVENTA, " & _
              " RTRIM(I.CODIVA) AS CODIGOIVA, " & _
              " I.COHEFICIENTE AS COHEFICIENTE, " & _
              " RTRIM(T.CODTIPOCLIENTE) AS CODIGOTIPOCLIENTE,RTRIM(T.NUMTIPOCLIENTE) AS NUMTIPOCLIENTE, " & _
              " RTRIM(T.DESTIPOCLIENTE) AS TIPOCLIENTE, " & _
              " (PR.PRECIOVENTA*I.COHEFICIENTE*(SELECT FACTORVENTA " & _
              "FROM COTIZACION " & _
              "WHERE CODMONEDA = M.CODMONEDA " & _
              " AND FECHAMOVIMIENTO = (SELECT MAX(FECHAMOVIMIENTO) FROM COTIZACION WHERE CODMONEDA = M.CODMONEDA))) AS PRECIOVENTAINFORME, " & _
              " RTRIM(M.NUMMONEDA) AS NUMMONEDA, RTRIM(M.DESMONEDA) AS MONEDA, M.CODMONEDA, " & _
              " RTRIM(PP.DESPRIORIDAD) AS PRIORIDAD " & _
              " FROM PRODUCTOS P " & _
              " INNER JOIN FAMILIA F ON P.CODFAMILIA = F.CODFAMILIA " & _
              " INNER JOIN  LINEA L ON P.CODLINEA = L.CODLINEA " & _
              " INNER JOIN RUBRO R ON  P.CODRUBRO = R.CODRUBRO " & _
              " INNER JOIN  ESTADOPRODUCTO E ON P.CODESTADOPRODUCTO = E.CODESTADOPRODUCTO " & _
              " INNER JOIN  IVA I ON P.CODIVA = I.CODIVA " & _
              " INNER JOIN PRECIO PR ON PR.CODPRODUCTO = P.CODPRODUCTO " & _
              " INNER JOIN PRECIOPRIORIDAD PP ON PR.CODPRIORIDAD = PP.CODPRIORIDAD " & _
              " INNER JOIN TIPOCLIENTE T ON PR.CODTIPOCLIENTE = T.CODTIPOCLIENTE " & _
              " INNER JOIN  SUCURSAL S ON PR.CODSUCURSAL = S.CODSUCURSAL " & _
              " INNER JOIN  MONEDA M ON   PR.CODMONEDA = M.CODMONEDA " & _
              " WHERE P.CODEMPRESA = " & empCodigo & " " & _
              " AND P.PRODUCTOACTIVO = 1 " & _
              condiciones & _
              " " & _
              " ORDER BY   "
        ' tipo 1 sorts by the ORDEN* columns: codes padded to five digits, and the barcode to 25,
        ' so numeric codes sort by value. Branch '9' ('00009') comes before '10' ('00010').
        ' Otherwise the raw texts are used, and '10' precedes '9'.
        If tipo = 1 Then
            sql = sql & " ORDENSUCURSAL, ORDENFAMILIA, ORDENLINEA, ORDENRUBRO, ORDENTIPOCLIENTE, ORDENMONEDA  " & orden & " "
        Else
            sql = sql & " NUMSUCURSAL, NUMFAMILIA, NUMLINEA, NUMRUBRO, NUMTIPOCLIENTE, NUMMONEDA " & orden & " "
        End If

        Try

            ds.ReadXml(direccion)

            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader

            While dr.Read

                row = ds.Tables("Detalle").NewRow

                row.Item("Campo1") = dr("NUMSUCURSAL")
                row.Item("Campo2") = dr("SUCURSAL")
                row.Item("Campo3") = dr("NUMFAMILIA")
                row.Item("Campo4") = dr("FAMILIA")
                row.Item("Campo5") = dr("NUMLINEA")
                row.Item("Campo6") = dr("LINEA")
                row.Item("Campo7") = dr("NUMRUBRO")
                row.Item("Campo8") = dr("RUBRO")
                row.Item("Campo9") = dr("NUMTIPOCLIENTE")
                row.Item("Campo10") = dr("TIPOCLIENTE")
                row.Item("Campo11") = dr("NUMMONEDA")
                row.Item("Campo12") = dr("MONEDA")
                row.Item("Campo13") = dr("CODIGO")
                row.Item("Campo14") = dr("DESCRIPCION")
                row.Item("Campo15") = dr("PRIORIDAD")
                ' The rounded PRECIOVENTA is the only price copied into Detalle. Campo1–Campo15
                ' run from branch down to product, matching the report's grouping levels.
                row.Item("Numero1") = dr("PRECIOVENTA")

                ds.Tables("Detalle").Rows.Add(row)
            End While

            row = ds.Tables("Cabecera").NewRow
            ' titulo is stored in the numeric header column Numero1.
            row.Item("Numero1") = titulo
            row.Item("Campo1") = empDescripcion
            row.Item("Campo2") = familia
            row.Item("Campo3") = linea
            row.Item("Campo4") = rubro
            ' The range bounds are printed only when a filter was applied. With an empty
            ' condiciones, Campo5–Campo18 are left unassigned. The branch bounds go in Campo17 and
            ' Campo18, after the currency bounds, not in parameter order.
            If condiciones <> "" Then
                row.Item("Campo5") = codigo_desde
                row.Item("Campo6") = codigo_hasta
                row.Item("Campo7") = familia_desde
                row.Item("Campo8") = familia_hasta
                row.Item("Campo9") = linea_desde
                row.Item("Campo10") = linea_hasta
                row.Item("Campo11") = rubro_desde
                row.Item("Campo12") = rubro_hasta
                row.Item("Campo13") = tipocliente_desde
                row.Item("Campo14") = tipocliente_hasta
                row.Item("Campo15") = moneda_desde
                row.Item("Campo16") = moneda_hasta
                row.Item("Campo17") = sucursal_desde
                row.Item("Campo18") = sucursal_hasta
            End If
            ds.Tables("Cabecera").Rows.Add(row)

        Catch ex As Exception
            MsgBox(ex.ToString)
            ds.Clear()
        Finally
            ser.Cerrar(sqlc)
        End Try

        Return ds

    End Function

    ''' <summary>
    ''' Lists the company's user accounts sorted by name, with their level as text, their creation
    ''' date as dd/mm/yyyy (CONVERT style 103), and the name of the user who recorded them. Detalle
    ''' is filled from Campo2 onward; Campo1 is not assigned.
    ''' </summary>
    Public Function infUsuarios() As DataSet

        '******* LIMPIAMOS LAS VARIABLES
        ds.Clear()
        sql = ""

        '******* ESTABLECEMOS LA NUEVA SENTENCIA SQL
        sql = " SELECT S.CODUSUARIO, RTRIM(S.DESUSUARIO) AS DESUSUARIO, " & _
              " CASE " & _
              " WHEN S.NIVELCUENTA = 1 THEN 'ADMINISTRADOR' " & _
              " WHEN S.NIVELCUENTA = 2 THEN 'SUPERVISOR' " & _
              " WHEN S.NIVELCUENTA = 3 THEN 'OPERADOR' " & _
              " END AS NIVELCUENTA, " & _
              " CONVERT(VARCHAR(10),S.FECGRA,103) AS FECHA, " & _
              " (SELECT DESUSUARIO FROM USUARIO U " & _
              " WHERE S.USUGRA = U.CODUSUARIO) AS USUARIOGRA " & _
              " FROM USUARIO S " & _
              " WHERE S.CODEMPRESA =  " & empCodigo & " " & _
              " ORDER BY  S.DESUSUARIO "

        ' A NIVELCUENTA outside 1–3 gives NULL. USUARIOGRA is NULL when USUGRA matches no user and
        ' reaches the row as DBNull. More than one USUARIO row with the same CODUSUARIO would make
        ' that subquery return several values and fail the whole report.
        Try

            ds.ReadXml(direccion)

            ser.Abrir(sqlc)

            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader

            While dr.Read
                row = ds.Tables("Detalle").NewRow
                row.Item("Campo2") = dr("DESUSUARIO")
                row.Item("Campo3") = dr("NIVELCUENTA")
                row.Item("Campo4") = dr("FECHA")
                row.Item("Campo5") = dr("USUARIOGRA")
                ds.Tables("Detalle").Rows.Add(row)
            End While

            row = ds.Tables("Cabecera").NewRow
            row.Item("Campo1") = empDescripcion
            ds.Tables("Cabecera").Rows.Add(row)

        Catch ex As Exception
            MsgBox(ex.ToString)
            ds.Clear()
        Finally
            ser.Cerrar(sqlc)
        End Try

        Return ds

    End Function

    ''' <summary>
    ''' Builds the currency listing with symbol, and with the 0/1 flags DECIMALES and PRIORIDAD
    ''' shown as NO/SI; any other flag value gives NULL. tipo picks the sort exactly as in
    ''' infGastoCompra.
    ''' </summary>
    Public Function infMoneda(ByVal tipo As Byte) As DataSet

        '******* LIMPIAMOS LAS VARIABLES
        ds.Clear()
        sql = ""

        '******* ESTABLECEMOS LA NUEVA SENTENCIA SQL
        sql = "SELECT REPLICATE('0',5-LEN(RTRIM(NUMMONEDA)))+LTRIM(RTRIM(NUMMONEDA)) AS NUMERO, " & _
              "RTRIM(NUMMONEDA) AS CODIGO, RTRIM(DESMONEDA) AS DESCRIPCION, " & _
              "RTRIM(SIMBOLO) AS SIMBOLO, " & _
              "CASE DECIMALES WHEN 0 THEN 'NO' WHEN 1 THEN 'SI' END AS DECIMALES, " & _
              "CASE PRIORIDAD WHEN 0 THEN 'NO' WHEN 1 THEN 'SI' END AS PREDETERMINADO " & _
              "FROM MONEDA " & _
              "WHERE CODEMPRESA = " & empCodigo & " ORDER BY "

        ' tipo 1 sorts by the zero-padded NUMERO, so numeric codes sort by value. Any other tipo
        ' sorts by the raw text code.
        If tipo = 1 Then
            sql = sql & " NUMERO"
        Else
            sql = sql & " CODIGO"
        End If

        Try

            ds.ReadXml(direccion)

            ser.Abrir(sqlc)

            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader

            While dr.Read
                row = ds.Tables("Detalle").NewRow
                row.Item("Campo1") = dr("CODIGO")
                row.Item("Campo2") = dr("DESCRIPCION")
                row.Item("Campo3") = dr("SIMBOLO")
                row.Item("Campo4") = dr("DECIMALES")
                row.Item("Campo5") = dr("PREDETERMINADO")
                ds.Tables("Detalle").Rows.Add(row)
            End While

            row = ds.Tables("Cabecera").NewRow
            row.Item("Campo1") = empDescripcion
            ds.Tables("Cabecera").Rows.Add(row)

        Catch ex As Exception
            MsgBox(ex.ToString)
            ds.Clear()
        Finally
            ser.Cerrar(sqlc)
        End Try

        Return ds

    End Function

    ''' <summary>
    ''' Builds the stock-adjustment report: one Detalle row per AJUSTEDETALLE line, joined to its
    ''' adjustment, branch, currency, voucher type and product. Each line's total is also expressed
    ''' in the report currency codMoneda. As in InfListaPrecio, the range and date parameters only
    ''' fill the header; filtering comes from condiciones, appended right after the company filter,
    ''' so it must start with AND.
    ''' </summary>
    Public Function InfMovimientoAjustes(ByVal codMoneda As Long, _
                                         ByVal moneda_informe As String, _
                                         ByVal cotizacion As String, _
                                         ByVal canDecimales As Integer, _
                                         ByVal sucursal_desde As String, _
                                         ByVal suc_descripcion_desde As String, _
                                         ByVal sucursal_hasta As String, _
                                         ByVal suc_descripcion_hasta As String, _
                                         ByVal producto_desde As String, _
                                         ByVal producto_descripcion_desde As String, _
                                         ByVal producto_hasta As String, _
                                         ByVal producto_descripcion_hasta As String, _
                                         ByVal fecha_desde As String, _
                                         ByVal fecha_hasta As String, _
                                         ByVal condiciones As String, _
                                         ByVal titulo As Byte) As DataSet

        '******* LIMPIAMOS LAS VARIABLES
        ds.Clear()
        sql = ""

        '******* ESTABLECEMOS LA NUEVA SENTENCIA SQL
        sql = "SELECT RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS SUCURSAL, " & _
              "CONVERT(VARCHAR(10),A.FECHAAJUSTE,103) AS FECHAAJUSTE, " & _
              "RTRIM(T.NUMTIPOCOMPRO) AS NUMCOMPROBANTE, RTRIM(T.DESCOMPROBANTE) AS TIPOCOMPROBANTE, " & _
              "RTRIM (A.NUMAJUSTE) AS NUMERO, M.CODMONEDA, RTRIM(M.NUMMONEDA) AS NUMMONEDA, " & _
              "RTRIM(M.DESMONEDA) AS MONEDA, A.COTIZACION1 AS COTIZACION, " & _
              "RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, RTRIM(P.DESPRODUCTO) AS DESCRIPCION, " & _
              "AD.CANTIDADAJUSTE AS CANTIDAD, AD.COSTOULTIMO AS COSTOULTIMO, " & _
              "AD.CANTIDADAJUSTE * AD.COSTOULTIMO AS TOTAL, " & _
              " A.TOTALCOSTOAJUSTE, " & _
              "CASE TIPOAJUSTE WHEN 0 THEN '(-)' WHEN 1 THEN '(+)' END AS TIPO " & _
              "FROM AJUSTE A INNER JOIN SUCURSAL S ON A.CODSUCURSAL = S.CODSUCURSAL " & _
              "INNER JOIN MONEDA M ON A.CODMONEDA = M.CODMONEDA " & _
              "INNER JOIN TIPOCOMPROBANTE T ON A.CODCOMPROBANTE = T.CODCOMPROBANTE " & _
              "INNER JOIN AJUSTEDETALLE AD ON A.CODAJUSTE = AD.CODAJUSTE " & _
              "INNER JOIN PRODUCTOS P ON AD.CODPRODUCTO = P.CODPRODUCTO " & _
              "WHERE A.CODEMPRESA = " & empCodigo & " " & condiciones & _
              " ORDER BY NUMSUCURSAL, CODIGOBARRA, NUMMONEDA"

        ' The sort uses the unpadded NUMSUCURSAL text, so branch '10' precedes '9'. TIPOAJUSTE 0
        ' shows as (-) and 1 as (+). TOTAL is quantity times last cost with no sign applied, so
        ' the direction appears only in TIPO. TOTALCOSTOAJUSTE repeats on every line of the same
        ' adjustment.
        Try

            ds.ReadXml(direccion)

            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader

            While dr.Read
                ' The Campo/Numero slots are assigned out of numeric order. The numbers are the
                ' layout's column positions, not the SELECT order.
                row = ds.Tables("Detalle").NewRow
                row.Item("Campo1") = dr("NUMSUCURSAL")
                row.Item("Campo11") = dr("SUCURSAL")
                row.Item("Campo7") = dr("CODIGOBARRA")
                row.Item("Campo8") = dr("DESCRIPCION")
                row.Item("Campo9") = dr("NUMMONEDA")
                row.Item("Campo6") = dr("MONEDA")
                row.Item("Campo4") = dr("NUMERO")
                row.Item("Campo3") = dr("TIPOCOMPROBANTE")
                row.Item("Campo10") = dr("TIPO")
                row.Item("Campo2") = dr("FECHAAJUSTE")
                row.Item("Numero4") = dr("COTIZACION")
                row.Item("Numero5") = dr("CANTIDAD")
                row.Item("Numero6") = dr("COSTOULTIMO")
                row.Item("Numero7") = dr("TOTAL")
                ' A line already in the report currency keeps its total, rounded to canDecimales.
                ' Otherwise the total is converted using both quotes: TOTAL × the adjustment's
                ' COTIZACION1 ÷ the report quote. For example, TOTAL 50, COTIZACION 40 and
                ' cotizacion "20" give 50 × 40 / 20 = 100. Option Strict Off lets the Object
                ' reader values and the String cotizacion be combined by late binding at run time.
                ' A non-numeric cotizacion throws when this branch runs, and the error ends in
                ' Catch.
                If codMoneda = dr("CODMONEDA") Then
                    row.Item("Numero8") = Math.Round(dr("TOTAL"), canDecimales)
                Else
                    row.Item("Numero8") = Math.Round((dr("TOTAL") * dr("COTIZACION") / cotizacion), canDecimales)
                End If
                ds.Tables("Detalle").Rows.Add(row)
            End While

            row = ds.Tables("Cabecera").NewRow
            row.Item("Numero1") = titulo
            row.Item("Campo1") = empDescripcion
            row.Item("Campo16") = suc_descripcion_desde
            row.Item("Campo17") = suc_descripcion_hasta
            row.Item("Campo18") = producto_descripcion_desde
            row.Item("Campo19") = producto_descripcion_hasta
            row.Item("Campo14") = fecha_desde
            row.Item("Campo15") = fecha_hasta
            ' The report currency name and quote are written to the header so the printout states
            ' what Numero8 was converted with. Numero2 receives the cotizacion String converted to
            ' that column's type.
            row.Item("Campo28") = moneda_informe
            row.Item("Numero2") = cotizacion
            ds.Tables("Cabecera").Rows.Add(row)

        Catch ex As Exception
            MsgBox(ex.ToString)
            ds.Clear()
        Finally
            ser.Cerrar(sqlc)
        End Try

        Return ds

    End Function

End Class
