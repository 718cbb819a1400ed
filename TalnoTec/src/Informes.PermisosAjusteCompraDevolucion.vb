Imports BD.ABD
Imports System.Data.SqlClient
Imports Funcion.Fecha.clsFecha
Imports TxtMoneda.TxtMoneda
Imports System.Math
Imports Funcion.Programa.FPrograma
Imports TalnoTec.Informe

Partial Public Class Informes

#Region "AUDITORIA"

    ''' <summary>
    ''' Builds the audit report for the current company, with one detail row per audit record and a
    ''' single header row that echoes the filter values and the title code. The user and date
    ''' arguments are only copied to the header, so any filtering on them has to arrive through
    ''' condiciones.
    ''' </summary>
    Public Function infMovimientosActPorUsuario(desdeUsuario As String, hastaUsuario As String,
                                    desdeFecha As String, hastaFecha As String, condiciones As String,
                                    titulo As Byte) As DataSet
        ' The dataset is not declared in this method, so rows left by an earlier report are
        ' cleared before the layout is read again from direccion.
        ds.Clear()
        sql = ""
        ' condiciones is appended straight after the company filter, so it must be empty or begin
        ' with AND. Rows come out grouped by user and then by audit time. Style 103 gives
        ' dd/mm/yyyy and style 108 gives hh:mi:ss. INSERTAR is tested first, so a record flagged
        ' both inserted and modified shows 'Registro creado'. A record with none of the three
        ' flags gets a NULL ABM because the CASE has no ELSE.
        sql = " SELECT A.CODIGO AS NUMEROABM, " &
              " E.NOMFANTASIA AS EMPRESA, " &
              " A.MOVIMIENTO AS MOVIMIENTO, " &
              " A.SUCURSAL AS SUCURSAL, " &
              " A.COMPROBANTE AS COMPROBANTE, " &
              " A.IMPORTE, " &
              " A.NUMERO AS NUMERO, " &
              " A.MONEDA AS MONEDA, A.COTIZACION1, A.COTIZACION2, " &
              " A.FECHAMOVIMIENTO, A.FECHAPROCESO," &
              "A.DETALLE AS LINEASDETALLE, " &
              " A.USUARIO, A.NIVEL, " &
              " CASE " &
              " WHEN A.INSERTAR = 1 THEN 'Registro creado' " &
              " WHEN A.MODIFICAR = 1 THEN 'Registro modificado' " &
              " WHEN A.ELIMINAR = 1 THEN 'Registro eliminado' " &
              " END AS ABM, " &
              " CONVERT(DATETIME, A.FECHA) AS ORDENFECHA, " &
              " CONVERT(VARCHAR(10), A.FECHA, 103) AS FECHAABM, " &
              " CONVERT(VARCHAR(10), A.FECHA, 108) AS HORAABM " &
              " FROM AUDITORIAMOVIMIENTOS A " &
              " INNER JOIN EMPRESA E ON A.EMPRESA = E.CODEMPRESA " &
              " WHERE E.CODEMPRESA = " & empCodigo & " " & condiciones &
               " ORDER BY  A.USUARIO, ORDENFECHA, MOVIMIENTO "

        Try
            ' The layout is loaded inside the Try, so a missing or unreadable file is reported
            ' through the message box just like a query error.
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            While dr.Read
                ' Each audit record fills the generic slots that the report binds to: Numero1
                ' takes the audit code and Campo1 to Campo16 take the rest. Changing which alias
                ' goes to which slot moves values on the printout.
                row = ds.Tables("Detalle").NewRow
                row("Numero1") = dr("NUMEROABM")
                row("Campo1") = dr("SUCURSAL")
                row("Campo2") = dr("COMPROBANTE")
                row("Campo3") = dr("USUARIO")
                row("Campo4") = dr("NIVEL")
                row("Campo5") = dr("FECHAABM")
                row("Campo6") = dr("HORAABM")
                row("Campo7") = dr("MOVIMIENTO")
                row("Campo8") = dr("ABM")
                row("Campo9") = dr("MONEDA")
                row("Campo10") = dr("FECHAMOVIMIENTO")
                row("Campo11") = dr("FECHAPROCESO")
                row("Campo12") = dr("LINEASDETALLE")
                row("Campo13") = dr("NUMERO")
                row("Campo14") = dr("IMPORTE")
                row("Campo15") = dr("COTIZACION1")
                row("Campo16") = dr("COTIZACION2")
                ds.Tables("Detalle").Rows.Add(row)
            End While
            ' The header row is added after the loop, so it exists even when the query returns no
            ' records.
            row = ds.Tables("Cabecera").NewRow
            row("Numero1") = titulo
            row("Campo1") = empDescripcion
            row("Campo2") = desdeUsuario
            row("Campo3") = hastaUsuario
            row("Campo4") = desdeFecha
            row("Campo5") = hastaFecha
            ds.Tables("Cabecera").Rows.Add(row)
        Catch ex As Exception
            ' On any failure the message is shown and every table is emptied. The caller then
            ' receives a dataset with no rows instead of an exception.
            MsgBox(ex.ToString)
            ds.Clear()
        Finally
            ' Finally runs on success and on failure, so the connection opened above always
            ' reaches ser.Cerrar.
            ser.Cerrar(sqlc)
        End Try
        Return ds
    End Function
#End Region

#Region "USUARIOS"
    ''' <summary>
    ''' Lists the modules of each system for the current company, ordered by system number and then
    ''' module code. The two range arguments only reach the header.
    ''' </summary>
    Public Function infRangoModulos(desdesistema As String, hastasistema As String, condiciones As String) As DataSet
        ds.Clear()
        sql = ""

        ' CODIGOORDEN left-pads the system number to five characters so that text order matches
        ' numeric order. For example, '7' becomes '00007' and sorts before '00012', while a plain
        ' '7' would sort after '12'. A number longer than five characters gives REPLICATE a
        ' negative count, which yields NULL. The comma join together with the CODSISTEMAS equality
        ' behaves as an inner join.
        sql = " SELECT M.CODMODULO, RTRIM(M.DESMODULO) AS DESMODULOS, " &
    "REPLICATE('0',5-LEN(RTRIM(S.NUMSISTEMAS)))+LTRIM(RTRIM(S.NUMSISTEMAS)) AS CODIGOORDEN, " &
            " RTRIM(S.NUMSISTEMAS)  AS CODSISTEMAS, " &
             "  RTRIM(S.DESSISTEMAS) AS DESSISTEMAS " &
             " FROM MODULOS M, SISTEMAS S " &
        " WHERE  S.CODSISTEMAS = M.CODSISTEMAS AND M.CODEMPRESA = " &
                  empCodigo & " " & condiciones & "  ORDER BY  CODIGOORDEN, M.CODMODULO "
        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            While dr.Read
                row = ds.Tables("Detalle").NewRow
                row("Campo1") = dr("CODSISTEMAS")
                row("Campo2") = dr("DESSISTEMAS")
                row("Campo3") = dr("DESMODULOS")
                ds.Tables("Detalle").Rows.Add(row)
            End While
            ' This header carries no title number. Campo1 to Campo3 hold the company and the
            ' system range.
            row = ds.Tables("Cabecera").NewRow
            row("Campo1") = empDescripcion
            row("Campo2") = desdesistema
            row("Campo3") = hastasistema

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
    ''' Lists each user's permission flags per module for the current company, ordered by system
    ''' description and then module description.
    ''' </summary>
    Public Function infRangoPermisos(desdesistema As String, hastasistema As String,
                                     desdeUsuario As String, hastaUsuario As String, condiciones As String,
                                    titulo As Byte) As DataSet
        ds.Clear()
        sql = ""

        ' The permission columns are bracketed because SELECT, INSERT, UPDATE, DELETE, PRINT and
        ' DESC are reserved words. A flag shows 'No' only when it equals 0. Any other value,
        ' including NULL, shows 'Si', because NULL = 0 is not true.
        sql = " SELECT MU.CODMODULO AS CODMODULO, " &
            " REPLICATE('0',5-LEN(RTRIM(S.NUMSISTEMAS)))+LTRIM(RTRIM(S.NUMSISTEMAS)) AS CODIGOORDEN, " &
    " CASE " &
    " WHEN  MU.[SELECT] = 0 THEN 'No' ELSE 'Si' END AS SELECTS, " &
    " CASE WHEN MU.[INSERT] = 0 THEN 'No' ELSE 'Si'  END AS INSERTS, " &
    " CASE WHEN  MU.[UPDATE] = 0 THEN 'No' ELSE 'Si' END AS UPDATES, " &
    " CASE WHEN MU.[DELETE] = 0 THEN 'No' ELSE 'Si' END  AS DELETES, " &
    " CASE WHEN MU.[PRINT] = 0 THEN 'No' ELSE 'Si'  END AS PRINTS, " &
    " CASE WHEN MU.[LIMITECREDITO] = 0 THEN 'No' ELSE 'Si'END AS LIMITECREDITO, " &
    " CASE WHEN MU.[DESC] = 0 THEN 'No'ELSE 'Si' END AS DESCUENTOS, " &
    " CASE WHEN MU.VENCIDAS = 0 THEN 'No' ELSE 'Si' END AS VENCIDAS, " &
    " CASE WHEN  MU.ANULAR = 0 THEN 'No' ELSE 'Si' END AS ANULAR, " &
    " RTRIM(M.DESMODULO) AS DESMODULO, RTRIM(U.DESUSUARIO) AS DESUSUARIO, " &
    " RTRIM(S.DESSISTEMAS) AS DESSISTEMA, RTRIM(S.NUMSISTEMAS) AS NUMSISTEMA " &
    " FROM MODULOUSUARIO MU " &
    " INNER JOIN USUARIO U ON" &
    " MU.CODUSUARIO = U.CODUSUARIO " &
    " INNER JOIN MODULOS M ON" &
    " MU.CODMODULO = M.CODMODULO " &
    " INNER JOIN SISTEMAS S ON" &
    " M.CODSISTEMAS = S.CODSISTEMAS " &
    " WHERE MU.CODEMPRESA  = " & empCodigo & "  " &
     condiciones & "  ORDER BY DESSISTEMA, DESMODULO "
        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            While dr.Read
                row = ds.Tables("Detalle").NewRow
                    ' The flags are written in the order insert, update, delete, select, print,
                    ' which differs from their order in the SELECT list.
                    row("Campo1") = dr("NUMSISTEMA")
                    row("Campo2") = dr("DESSISTEMA")
                    row("Campo3") = dr("DESMODULO")
                    row("Campo4") = dr("DESUSUARIO")
                    row("Campo5") = dr("INSERTS")
                    row("Campo6") = dr("UPDATES")
                    row("Campo7") = dr("DELETES")
                    row("Campo8") = dr("SELECTS")
                    row("Campo9") = dr("PRINTS")
                    row("Campo10") = dr("LIMITECREDITO")
                    row("Campo11") = dr("DESCUENTOS")
                    row("Campo12") = dr("VENCIDAS")
                    row("Campo13") = dr("ANULAR")
                    ds.Tables("Detalle").Rows.Add(row)

            End While
            ' Numero1 holds the title code, followed by the company, the system range and the user
            ' range.
            row = ds.Tables("Cabecera").NewRow
            row("Numero1") = titulo
            row("Campo1") = empDescripcion
            row("Campo2") = desdesistema
            row("Campo3") = hastasistema
            row("Campo4") = desdeUsuario
            row("Campo5") = hastaUsuario
            ds.Tables("Cabecera").Rows.Add(row)
        Catch ex As Exception
            MsgBox(ex.ToString)
            ds.Clear()
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return ds
    End Function
#End Region

#Region "STOCK"

    ''' <summary>
    ''' Prints one stock adjustment, with one detail row per product line in line order and one
    ''' header row built from the adjustment itself. It selects by adjustment code alone, without
    ''' the company filter that the audit and user reports apply.
    ''' </summary>
    Public Function ImpAjuste(codajuste As Long, ByVal canDecimales As Integer) As DataSet
        ds.Clear()
        sql = ""
        ' SQL Server computes TOTALAJUSTE as last cost times adjusted quantity, and the client
        ' rounds it later.
        sql = "SELECT A.CODAJUSTE  AS CODAJUSTE,CONVERT(VARCHAR(10),A.FECHAAJUSTE,103) AS FECHAAJUSTE, " &
            "RTRIM(A.NUMAJUSTE) AS NUMAJUSTE, A.TIPOAJUSTE AS TIPOAJUSTE, RTRIM(C.NUMCONCEPTO) AS NUMCONCEPTO, " &
            "RTRIM(C.DESCONCEPTO) AS DESCONCEPTO, " &
            " RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, " &
            "RTRIM(TC.NUMTIPOCOMPRO) AS NUMTIPOCOMPRO, RTRIM(TC.DESCOMPROBANTE) AS DESCOMPROBANTE, " &
            "AD.CANTIDADAJUSTE, AD.COSTOULTIMO, (AD.COSTOULTIMO * AD.CANTIDADAJUSTE) AS TOTALAJUSTE, " &
            "RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, RTRIM(P.DESPRODUCTO) AS DESPRODUCTO " &
            "FROM AJUSTE A INNER JOIN SUCURSAL S ON A.CODSUCURSAL = S.CODSUCURSAL " &
            "INNER JOIN TIPOCOMPROBANTE TC ON A.CODCOMPROBANTE = TC.CODCOMPROBANTE " &
            "INNER JOIN CONCEPTO C ON A.CODCONCEPTO = C.CODCONCEPTO " &
            "INNER JOIN AJUSTEDETALLE AD ON A.CODAJUSTE = AD.CODAJUSTE " &
            "INNER JOIN PRODUCTOS P ON AD.CODPRODUCTO = P.CODPRODUCTO " &
            "WHERE A.CODAJUSTE = " & codajuste & " ORDER BY LINEANUMERO"
        Try
            ' These variables are overwritten on every row. The join repeats the adjustment
            ' columns on each line, so the header gets the values from the last row read.
            Dim fecha, numero, nombre, descrip, coddes As String
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            Dim tipoajuste As String
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            While dr.Read
                row = ds.Tables("Detalle").NewRow
                fecha = dr("FECHAAJUSTE")
                numero = dr("NUMAJUSTE")
                nombre = dr("DESCOMPROBANTE")
                coddes = dr("DESSUCURSAL")
                descrip = dr("DESCONCEPTO")
                ' Only TIPOAJUSTE 1 counts as an increase. A value of 0, 2 or anything else prints
                ' as a decrease.
                If dr("TIPOAJUSTE") = 1 Then
                    tipoajuste = "Ajuste en mas (+)"
                Else
                    tipoajuste = "Ajuste en menos (-)"
                End If
                row("Campo1") = dr("CODIGOBARRA")
                row("Campo2") = dr("DESPRODUCTO")
                row("Numero1") = dr("CANTIDADAJUSTE")
                row("Numero2") = dr("COSTOULTIMO")
                ' Math.Round rounds midpoints to the even digit by default. At two decimals, 0.125
                ' gives 0.12 and 0.135 gives 0.14.
                row("Numero3") = Math.Round(dr("TOTALAJUSTE"), canDecimales)
                ds.Tables("Detalle").Rows.Add(row)
            End While
            ' The reader is closed here once every line is read, before the header row is built.
            dr.Close()
            row = ds.Tables("Cabecera").NewRow
            row("Campo1") = empDescripcion
            row("Campo2") = coddes
            row("Campo3") = nombre
            row("Campo4") = numero
            row("Campo5") = fecha
            row("Campo6") = descrip
            row("Campo7") = tipoajuste
            ds.Tables("Cabecera").Rows.Add(row)
        Catch ex As Exception
            MsgBox(ex.ToString)
            ds.Clear()
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return ds
    End Function
#End Region


#Region "IMPRIMIR"

    ''' <summary>
    ''' Prints one purchase with its supplier, branch and responsible person. It produces one detail
    ''' row per product line in line order and one header row with the totals stored on the
    ''' purchase.
    ''' </summary>
    Public Function ImpCompra(codcompra As Long, candecimalesimporte As Integer) As DataSet
        Dim fecha, numero, nombre, codsuc, desres, numpvo, nompvo As String
        Dim telefono As String
        Dim subtotal, totaliva, totaldescuento, totalventa As Decimal
        ds.Clear()
        sql = ""
        ' Every total is wrapped in ISNULL, so a NULL total prints as 0 instead of failing the
        ' Decimal assignment below. SUBTOTAL is the exempt amount plus the taxed amount. The
        ' RESPONSABLE join matches both the number and the company stored on the purchase.
        sql = "SELECT C.CODCOMPRA AS CODCOMPRA, " &
            "RTRIM(C.NUMCOMPRA) AS NUMCOMPRA, " &
            "C.CODCOMPROBANTE AS CODCOMPROBANTE, " &
            "RTRIM(TC.NUMTIPOCOMPRO) AS NUMTIPOCOMPRO, " &
            "RTRIM(TC.DESCOMPROBANTE) AS DESCOMPROBANTE, " &
            "CONVERT(VARCHAR(10), C.FECHACOMPRA,103) AS FECHACOMPRA," &
            "RTRIM(P.NUMPROVEEDOR) AS NUMPROVEEDOR, " &
            "RTRIM(P.APELLIDO) + ' ' + RTRIM(P.NOMBRE) AS PROVEEDOR," &
            "RTRIM(P.TELEFONO) AS TELEFONO, " &
            "RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS DESSUCURSAL," &
            "RTRIM(C.NUMRESPONSABLE) AS NUMRESPONSABLE, " &
            "RTRIM(R.DESRESPONSABLE) AS DESRESPONSABLE," &
            "RTRIM(PR.CODIGOBARRA) AS CODIGOBARRA, " &
            "RTRIM(PR.DESPRODUCTO) AS DESPRODUCTO," &
            "CD.CANTIDADCOMPRA AS CANTIDADCOMPRA, " &
            "CD.COSTOUNITARIO AS COSTOUNITARIO," &
            "CD.COSTOBRUTO AS COSTOBRUTO, " &
            "CD.CODPRODUCTO AS CODPRODUCTO, " &
            "(ISNULL(C.TOTALEXENTA,0) + ISNULL(C.TOTALGRAVADA,0)) AS SUBTOTAL," &
            "ISNULL(C.TOTALDESCUENTO,0) AS TOTALDESCUENTO," &
            "ISNULL(C.TOTALIVA,0) AS TOTALIVA," &
            "ISNULL(C.TOTALCOMPRA,0) AS TOTALCOMPRA " &
            "FROM COMPRAS C INNER JOIN TIPOCOMPROBANTE TC ON C.CODCOMPROBANTE = TC.CODCOMPROBANTE " &
            "INNER JOIN PROVEEDOR P ON C.CODPROVEEDOR = P.CODPROVEEDOR " &
            "INNER JOIN SUCURSAL S ON C.CODSUCURSAL = S.CODSUCURSAL " &
            "INNER JOIN RESPONSABLE R ON C.NUMRESPONSABLE = R.NUMRESPONSABLE " &
            "AND C.RES_CODEMPRESA = R.CODEMPRESA " &
            "INNER JOIN COMPRASDETALLE CD ON C.CODCOMPRA = CD.CODCOMPRA " &
            "INNER JOIN PRODUCTOS PR ON CD.CODPRODUCTO = PR.CODPRODUCTO " &
            "WHERE C.CODCOMPRA = " & codcompra &
            " ORDER BY CD.LINEANUMERO"
        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            While dr.Read
                row = ds.Tables("Detalle").NewRow
                fecha = dr("FECHACOMPRA")
                numero = dr("NUMCOMPRA")
                nombre = dr("DESCOMPROBANTE")
                codsuc = dr("DESSUCURSAL")
                desres = dr("DESRESPONSABLE")
                numpvo = dr("NUMPROVEEDOR")
                nompvo = dr("PROVEEDOR")
                ' ToString turns a NULL phone into an empty string. The other fields are assigned
                ' directly, so a NULL in any of them would fail the String conversion and end in
                ' the catch.
                telefono = dr("TELEFONO").ToString
                subtotal = dr("SUBTOTAL")
                totaliva = dr("TOTALIVA")
                totaldescuento = dr("TOTALDESCUENTO")
                totalventa = dr("TOTALCOMPRA")
                row("Campo8") = dr("CODIGOBARRA")
                row("Campo9") = dr("DESPRODUCTO")
                row("Numero2") = dr("CANTIDADCOMPRA")
                row("Numero3") = dr("COSTOBRUTO")
                ' The line amount is computed here from quantity and COSTOBRUTO and rounded to
                ' candecimalesimporte. For example, 3 units at 1.255 give 3.765, which rounds to
                ' 3.76 at two decimals.
                row("Numero5") = Math.Round((dr("CANTIDADCOMPRA") * dr("COSTOBRUTO")), candecimalesimporte)
                ds.Tables("Detalle").Rows.Add(row)
            End While
            ' The header uses the same slots as ImpDevolucion: Campo2 number, Campo3 date, Campo4
            ' branch, Campo6 voucher type, Campo7 party, Numero1 subtotal, Numero2 discount,
            ' Numero3 VAT and Numero6 total. Campo5 and Campo8 are extra here.
            row = ds.Tables("Cabecera").NewRow
            row("Campo1") = empDescripcion
            row("Campo4") = codsuc
            row("Campo5") = desres
            row("Campo2") = numero
            row("Campo3") = fecha
            row("Campo6") = nombre
            row("Campo7") = nompvo
            row("Campo8") = telefono
            row("Numero6") = totalventa
            row("Numero1") = subtotal
            row("Numero2") = totaldescuento
            row("Numero3") = totaliva
            ds.Tables("Cabecera").Rows.Add(row)
        Catch ex As Exception
            MsgBox(ex.ToString)
            ds.Clear()
        Finally
            ' The reader is closed only if one was assigned, and always before the connection.
            If dr IsNot Nothing Then dr.Close()
            ser.Cerrar(sqlc)
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' Prints one customer return in the same shape as ImpCompra, with the customer in place of the
    ''' supplier and no responsible person or phone.
    ''' </summary>
    Public Function ImpDevolucion(coddevolucion As Long, candecimales As Integer) As DataSet
        ds.Clear()
        ' This load runs before the Try, so a failure reading the layout file reaches the caller
        ' as an exception rather than a message box.
        ds.ReadXml(direccion)
        Dim fecha, numero, nombre, codsuc, codcli, nomcli As String
        Dim subtotal, totaliva, totaldescuento, totaldevolucion As Decimal
        sql = ""

        ' These totals have no ISNULL, so a NULL in TOTALEXENTA or TOTALGRAVADA makes SUBTOTAL
        ' NULL. Assigning that to a Decimal then throws, and the catch empties the dataset. The
        ' line total is multiplied in SQL and is never rounded.
        sql = " SELECT RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, " &
              " RTRIM(TC.NUMTIPOCOMPRO) AS NUMTIPOCOMPRO, RTRIM(TC.DESCOMPROBANTE) AS DESCOMPROBANTE, " &
              " RTRIM(D.NUMDEVOLUCION) AS NUMDEVOLUCION, " &
              " CONVERT(VARCHAR(10), D.FECHADEVOLUCION,103) AS FECHADEVOLUCION, " &
              " RTRIM(C.NUMCLIENTE) AS NUMCLIENTE, RTRIM(C.APELLIDO) + ' ' + RTRIM(C.NOMBRE) AS CLIENTES, " &
              " RTRIM(PR.CODIGOBARRA) AS CODIGOBARRA, RTRIM(PR.DESPRODUCTO) AS DESPRODUCTO, " &
              " DD.CANTIDADDEVUELTA AS CANTIDADDEVUELTA, " &
              " DD.PRECIONETO AS PRECIONETO, " &
              " DD.CANTIDADDEVUELTA * DD.PRECIONETO AS TOTALDEVOLUCION, " &
              " D.TOTALEXENTA + D.TOTALGRAVADA AS SUBTOTAL, " &
              " D.TOTALDESCUENTO AS TOTALDESCUENTO, " &
              " D.TOTALIVA AS TOTALIVA, " &
              " D.TOTALDEVOLUCION AS TOTALGENERAL " &
              " FROM DEVOLUCION D INNER JOIN SUCURSAL S ON D.CODSUCURSAL = S.CODSUCURSAL " &
              " INNER JOIN TIPOCOMPROBANTE TC ON D.CODCOMPROBANTE = TC.CODCOMPROBANTE " &
              " INNER JOIN CLIENTES C ON D.CODCLIENTE = C.CODCLIENTE " &
              " INNER JOIN DEVOLUCIONDETALLE DD ON D.CODDEVOLUCION = DD.CODDEVOLUCION " &
              " INNER JOIN PRODUCTOS PR ON DD.CODPRODUCTO = PR.CODPRODUCTO " &
              " WHERE D.CODDEVOLUCION = " & coddevolucion & " " &
              " ORDER BY DD.LINEANUMERO"
        Try
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            While dr.Read
                row = ds.Tables("Detalle").NewRow
                fecha = dr("FECHADEVOLUCION")
                numero = dr("NUMDEVOLUCION")
                nombre = dr("DESCOMPROBANTE")
                codsuc = dr("DESSUCURSAL")
                codcli = dr("NUMCLIENTE")
                nomcli = dr("CLIENTES")
                subtotal = dr("SUBTOTAL")
                totaliva = dr("TOTALIVA")
                totaldescuento = dr("TOTALDESCUENTO")
                totaldevolucion = dr("TOTALGENERAL")
                row("Campo8") = dr("CODIGOBARRA")
                row("Campo9") = dr("DESPRODUCTO")
                row("Numero2") = dr("CANTIDADDEVUELTA")
                row("Numero3") = dr("PRECIONETO")
                ' Numero5 takes the per-line product computed by the query. The document total
                ' reaches the header from TOTALGENERAL instead.
                row("Numero5") = dr("TOTALDEVOLUCION")
                ds.Tables("Detalle").Rows.Add(row)

            End While
            row = ds.Tables("Cabecera").NewRow
            row("Campo1") = empDescripcion
            row("Campo4") = codsuc
            row("Campo2") = numero
            row("Campo3") = fecha
            row("Campo6") = nombre
            row("Campo7") = nomcli
            row("Numero6") = totaldevolucion
            row("Numero1") = subtotal
            row("Numero2") = totaldescuento
            row("Numero3") = totaliva
            ds.Tables("Cabecera").Rows.Add(row)
        Catch ex As Exception
            MsgBox(ex.ToString)
            ds.Clear()
        Finally
            If dr IsNot Nothing Then dr.Close()
            ser.Cerrar(sqlc)
        End Try
        Return ds
    End Function
#End Region

End Class
