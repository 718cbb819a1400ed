' Builds report data sets from the database: company-filtered lists of rubros, talles, client,
' voucher, transport and seller types, and branch product limits, plus a migrated inventory table.
' Each public function clears the shared ds, loads its table layout from the XML at direccion, and
' runs one SQL query on sqlc through cmd. It copies each reader row into a new Detalle row, then
' adds one Cabecera row holding empDescripcion. On any exception the message is shown and the rows
' are cleared, and the connection goes to ser.Cerrar on every path.
Imports System.Windows.Forms
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions

Imports Funcion.Fecha
Imports Ticket
Imports TxtMoneda
Imports BD

Public Class Informes
    ''' <summary>
    ''' Receives sqlc before each query and gets it back in each method's Finally block.
    ''' </summary>
    Dim ser As ABD
    Dim sqlc As SqlConnection
    Dim cmd As SqlCommand
    Dim sql As String
    ''' <summary>
    ''' Shared by every report: each call clears it, reloads the layout from direccion and returns
    ''' this same instance, so a later call on the same object changes what an earlier caller holds.
    ''' </summary>
    Dim ds As DataSet
    Dim dr As SqlDataReader
    Dim row As DataRow
    ''' <summary>
    ''' Path passed to ds.ReadXml; the XML must define the Detalle and Cabecera tables with the
    ''' Campo and Numero columns the methods fill.
    ''' </summary>
    Dim direccion As String

    ''' <summary>
    ''' Concatenated into each company-filtered WHERE clause, so it must be set before a report is
    ''' requested.
    ''' </summary>
    Public empCodigo As Long
    ''' <summary>
    ''' Written to Campo1 of the single Cabecera row of every report.
    ''' </summary>
    Public empDescripcion As String

    ''' <summary>
    ''' Orders rubros by NUMRUBRO cast to a number, so 2 comes before 10; a non-numeric NUMRUBRO
    ''' makes the cast fail, and the catch path returns no rows.
    ''' </summary>
    Public Function infRubro(ByVal tipo As Byte, Optional ByVal TITULO As String = "") As DataSet

        ' Clearing first drops rows left from the previous report, since ds is reused across
        ' calls.
        ds.Clear()

        sql = ""
        sql = " SELECT " & vbCrLf & _
              " REPLICATE('0',5-LEN(RTRIM(NUMRUBRO)))+LTRIM(RTRIM(NUMRUBRO)) AS NUMERO, " & vbCrLf & _
              " RTRIM(NUMRUBRO) AS CODIGO, RTRIM(DESRUBRO) AS DESCRIPCION " & vbCrLf & _
              " FROM RUBRO " & vbCrLf & _
              " WHERE CODEMPRESA = " & CStr(empCodigo) & " " & vbCrLf & _
              " ORDER BY CAST(NUMRUBRO AS NUMERIC) "


        Try
            ' ReadXml must run before the loop because it creates the tables indexed by name
            ' below; if a table is missing, ds.Tables returns Nothing and NewRow throws into the
            ' catch.
            ds.ReadXml(direccion)

            ser.Abrir(sqlc)
            ' The connection given to ser.Abrir is attached to the shared cmd, which every report
            ' reuses.
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            Do While dr.Read
                row = ds.Tables("Detalle").NewRow
                row("Campo1") = dr("CODIGO")
                row("Campo2") = dr("DESCRIPCION")
                ds.Tables("Detalle").Rows.Add(row)
            Loop
            row = ds.Tables("Cabecera").NewRow
            row("Campo1") = empDescripcion
            ' With TITULO "Rubro" the header reads " Listado de Rubros", including the leading
            ' space; the default empty title gives " Listado de s".
            row("Campo2") = " Listado de " + TITULO + "s"
            ds.Tables("Cabecera").Rows.Add(row)

        Catch ex As Exception
            ' Errors are shown in a message box, and ds is returned empty.
            MsgBox(ex.ToString)
            ds.Clear()
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return ds
    End Function
    Public Function InfIventarioMigrado() As DataSet

        ds.Clear()

        ' Reads the whole migrated inventory table with no company filter; COSTO_TOTAL is aliased
        ' to COSTOTOTAL, the name the loop reads.
        sql = "SELECT DESCRIPCION,CANTIDAD,COSTO, COSTO_TOTAL AS COSTOTOTAL FROM inventario2016_migrado$ "

        Try
            ds.ReadXml(direccion)

            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            Do While dr.Read
                row = ds.Tables("Detalle").NewRow

                ' The description goes to Campo8 and the three amounts to Numero1, Numero2 and
                ' Numero4; Numero3 is left unset.
                row("Campo8") = dr("DESCRIPCION")
                row("Numero1") = dr("CANTIDAD")
                row("Numero2") = dr("COSTOTOTAL")
                row("Numero4") = dr("COSTO")

                ds.Tables("Detalle").Rows.Add(row)
            Loop

            row = ds.Tables("Cabecera").NewRow

            'agregamos Cabecera Cabecera
            row("Campo1") = empDescripcion
            ' Str adds a leading space for non-negative numbers, so Campo10 holds the previous
            ' calendar year as text with one space before it.
            row("Campo10") = Str(Now.Year - 1) 'AÑO

            ds.Tables("Cabecera").Rows.Add(row)

        Catch ex As Exception
            MsgBox(ex.ToString)
            ds.Clear()
        Finally
            ' Closes the reader before ser.Cerrar gets the connection; if ExecuteReader failed, dr
            ' may still refer to a reader from an earlier call, and closing it again is harmless.
            If dr IsNot Nothing Then dr.Close()
            ser.Cerrar(sqlc)
        End Try
        Return ds
    End Function
    ''' <summary>
    ''' Lists the maximum quantity allowed per product and branch for the company's products; orden
    ''' is spliced into ORDER BY and may name select aliases, such as "ORDENSUCURSAL,
    ''' ORDENPRODUCTO".
    ''' </summary>
    Public Function infSucursalLimiteProd(ByVal orden As String) As DataSet
        ds.Clear()
        ' Only word characters, whitespace, commas and periods pass; Nothing or anything else,
        ' such as "NUMSUCURSAL;X", falls back to ORDENSUCURSAL.
        If orden Is Nothing OrElse Not Regex.IsMatch(orden, "^[\w\s,\.]+$") Then
            orden = "ORDENSUCURSAL"
        End If
        sql = ""
        ' The ORDEN columns left-pad codes with zeros to 5 and 25 characters, so text sorting
        ' follows numeric order: branch 7 becomes 00007 and sorts before 00012. A code longer than
        ' the width gives NULL, because REPLICATE with a negative count returns NULL.
        sql = " SELECT REPLICATE('0',5-LEN(RTRIM(S.NUMSUCURSAL)))+LTRIM(RTRIM(S.NUMSUCURSAL)) AS ORDENSUCURSAL, " & _
              " REPLICATE('0',25-LEN(RTRIM(P.CODIGOBARRA)))+LTRIM(RTRIM(P.CODIGOBARRA)) AS ORDENPRODUCTO, " & _
              " RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, " & _
              " RTRIM(P.CODIGOBARRA) AS NUMPRODUCTO, RTRIM(P.DESPRODUCTO) AS DESPRODUCTO, " & _
              " SL.CANTIDADMAXIMA AS CANTIDADMAXIMA" & _
              " FROM SUCURSALLIMITEPROD SL " & _
              " INNER JOIN SUCURSAL S ON S.CODSUCURSAL = SL.CODSUCURSAL " & _
              " INNER JOIN PRODUCTOS  P ON P.CODPRODUCTO = SL.CODPRODUCTO " & _
              " WHERE P.CODEMPRESA = " & empCodigo & " " & _
              " ORDER BY  " & orden & " "
        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader()
            Do While dr.Read
                row = ds.Tables("Detalle").NewRow
                row("Campo1") = dr("NUMSUCURSAL")
                row("Campo2") = dr("DESSUCURSAL")
                row("Campo3") = dr("NUMPRODUCTO")
                row("Campo4") = dr("DESPRODUCTO")
                row("Numero1") = dr("CANTIDADMAXIMA")
                ds.Tables("Detalle").Rows.Add(row)
            Loop
            ' The header row for this report carries only the company name.
            row = ds.Tables("Cabecera").NewRow
            row("Campo1") = empDescripcion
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
    ''' tipo picks the sort: 1 orders by the padded NUMERO and any other value by the raw CODIGO
    ''' text. Codes 2 and 10 therefore come out as 2, 10 for tipo 1 and as 10, 2 otherwise.
    ''' </summary>
    Public Function infTalle(ByVal tipo As Byte, Optional ByVal titulo As String = "") As DataSet
        ds.Clear()
        sql = ""
        sql = "SELECT " & _
             "REPLICATE('0',5-LEN(RTRIM(NUMTALLE)))+LTRIM(RTRIM(NUMTALLE)) AS NUMERO, " & _
             "RTRIM(NUMTALLE) AS CODIGO, " & _
             "RTRIM(DESTALLE) AS DESCRIPCION " & _
             "FROM TALLE " & _
             "WHERE CODEMPRESA = " & empCodigo & " " & _
             "ORDER BY "
        If tipo = 1 Then
            sql = sql + " NUMERO"
        Else
            sql = sql + " CODIGO"
        End If

        Try
            ds.ReadXml(direccion)

            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            Do While dr.Read
                row = ds.Tables("Detalle").NewRow
                row("Campo1") = dr("CODIGO")
                row("Campo2") = dr("DESCRIPCION")
                ds.Tables("Detalle").Rows.Add(row)
            Loop
            row = ds.Tables("Cabecera").NewRow
            row("Campo1") = empDescripcion
            ' Unlike infRubro, this title has no leading space: titulo "Talle" gives "Listado de
            ' Talles".
            row("Campo2") = "Listado de " + titulo + "s"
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
    ''' Applies the same tipo sort rule as infTalle to TIPOCLIENTE, with a header that holds only
    ''' the company name.
    ''' </summary>
    Public Function infTipoCliente(ByVal tipo As Byte) As DataSet
        ds.Clear()
        sql = ""
        sql = "SELECT " & _
              "REPLICATE('0',5-LEN(RTRIM(NUMTIPOCLIENTE)))+LTRIM(RTRIM(NUMTIPOCLIENTE)) AS NUMERO, " & _
              "RTRIM(NUMTIPOCLIENTE) AS CODIGO, " & _
              "RTRIM(DESTIPOCLIENTE) AS DESCRIPCION " & _
              "FROM TIPOCLIENTE " & _
              "WHERE CODEMPRESA = " & empCodigo & " " & _
              "ORDER BY "
        If tipo = 1 Then
            sql = sql + " NUMERO"
        Else
            sql = sql + " CODIGO"
        End If

        Try
            ds.ReadXml(direccion)

            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            Do While dr.Read
                row = ds.Tables("Detalle").NewRow
                row("Campo1") = dr("CODIGO")
                row("Campo2") = dr("DESCRIPCION")
                ds.Tables("Detalle").Rows.Add(row)
            Loop
            row = ds.Tables("Cabecera").NewRow
            row("Campo1") = empDescripcion
            ds.Tables("Cabecera").Rows.Add(row)

        Catch ex As Exception
            MsgBox(ex.ToString)
            ds.Clear()
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return ds
    End Function
    Public Function infTipoComprobante(ByVal tipo As Byte) As DataSet
        ds.Clear()
        sql = ""
        ' Each flag column becomes 'X' for 1 and a single space for 0; with no ELSE branch, any
        ' other value or NULL yields NULL. The LEFT OUTER JOIN keeps voucher types without an
        ' account, and ISNULL turns their missing CUENTA and DESCUENTA into a space.
        sql = " SELECT REPLICATE('0',5-LEN(RTRIM(NUMTIPOCOMPRO)))+LTRIM(RTRIM(NUMTIPOCOMPRO)) AS NUMERO, " & _
              "RTRIM(TC.NUMTIPOCOMPRO) AS CODIGO, " & _
              "RTRIM(TC.DESCOMPROBANTE) AS DESCRIPCION, " & _
              " 'COMPRAS' = " & _
              " CASE " & _
              " WHEN TC.COMPRAS = 1 THEN 'X' " & _
              " WHEN TC.COMPRAS = 0 THEN ' ' " & _
              " END, " & _
              " 'VENTAS' = " & _
              " CASE " & _
              " WHEN TC.VENTAS = 1 THEN 'X' " & _
              " WHEN TC.VENTAS = 0 THEN ' ' " & _
              " END, " & _
              " 'COBROS' = " & _
              " CASE " & _
              " WHEN TC.COBROS = 1 THEN 'X' " & _
              " WHEN TC.COBROS = 0 THEN ' ' " & _
              " END, " & _
              " 'PAGOS' = " & _
              " CASE " & _
              " WHEN TC.PAGOS = 1 THEN 'X' " & _
              " WHEN TC.PAGOS = 0 THEN ' ' " & _
              " END, " & _
              " 'INVENTARIO' = " & _
              " CASE " & _
              " WHEN TC.INVENTARIO = 1 THEN 'X' " & _
              " WHEN TC.INVENTARIO = 0 THEN ' ' " & _
              " END, " & _
              " 'NCREDITO' = " & _
              " CASE " & _
              " WHEN TC.NCREDITO = 1 THEN 'X' " & _
              " WHEN TC.NCREDITO = 0 THEN ' ' " & _
              " END, " & _
              " 'NDEBITO' = " & _
              " CASE " & _
              " WHEN TC.NDEBITO = 1 THEN 'X' " & _
              " WHEN TC.NDEBITO = 0 THEN ' ' " & _
              " END, " & _
              " 'OTROS' = " & _
              " CASE " & _
              " WHEN TC.OTROS = 1 THEN 'X' " & _
              " WHEN TC.OTROS = 0 THEN ' ' " & _
              " END, " & _
              " ISNULL(RTRIM(PC.NUMPLANCUENTA),' ') AS CUENTA, " & _
              " ISNULL(RTRIM(PC.DESPLANCUENTA), ' ') AS DESCUENTA " & _
              " FROM TIPOCOMPROBANTE TC " & _
              " LEFT OUTER JOIN PLANCUENTAS PC ON PC.CODPLANCUENTA = TC.CODPLANCUENTA " & _
              " WHERE TC.CODEMPRESA = " & empCodigo & " " & _
              " ORDER BY "
        If tipo = 1 Then
            sql = sql + " NUMERO"
        Else
            sql = sql + " CODIGO"
        End If

        Try
            ds.ReadXml(direccion)

            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            Do While dr.Read
                row = ds.Tables("Detalle").NewRow
                ' The flags go to Campo3 and Campo6 through Campo12, leaving Campo4 and Campo5
                ' unset, and the account number and description go to Campo13 and Campo14.
                row("Campo1") = dr("CODIGO")
                row("Campo2") = dr("DESCRIPCION")
                row("Campo3") = dr("COMPRAS")
                row("Campo6") = dr("VENTAS")
                row("Campo7") = dr("COBROS")
                row("Campo8") = dr("PAGOS")
                row("Campo9") = dr("INVENTARIO")
                row("Campo10") = dr("NCREDITO")
                row("Campo11") = dr("NDEBITO")
                row("Campo12") = dr("OTROS")
                row("Campo13") = dr("CUENTA")
                row("Campo14") = dr("DESCUENTA")
                ds.Tables("Detalle").Rows.Add(row)
            Loop
            row = ds.Tables("Cabecera").NewRow
            row("Campo1") = empDescripcion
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
    ''' Lists transport types; tipo 1 sorts by the zero-padded number and anything else by the code
    ''' text.
    ''' </summary>
    Public Function infTipoTransporte(ByVal tipo As Byte) As DataSet
        ds.Clear()
        sql = ""
        sql = " SELECT REPLICATE('0',5-LEN(RTRIM(NUMTRANSPORTE)))+LTRIM(RTRIM(NUMTRANSPORTE)) AS NUMERO, " & _
              " RTRIM(NUMTRANSPORTE) AS CODIGO, RTRIM(DESTRANSPORTE) AS DESCRIPCION FROM TIPOTRANSPORTE " & _
              " WHERE CODEMPRESA = " & empCodigo & " " & _
              " ORDER BY  "
        If tipo = 1 Then
            sql = sql + " NUMERO"
        Else
            sql = sql + " CODIGO"
        End If

        Try
            ds.ReadXml(direccion)

            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            Do While dr.Read
                row = ds.Tables("Detalle").NewRow
                row("Campo1") = dr("CODIGO")
                row("Campo2") = dr("DESCRIPCION")
                ds.Tables("Detalle").Rows.Add(row)
            Loop
            row = ds.Tables("Cabecera").NewRow
            row("Campo1") = empDescripcion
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
    ''' Lists seller types with the same sort rule and company-only header as infTipoCliente.
    ''' </summary>
    Public Function infTipoVendedor(ByVal tipo As Byte) As DataSet
        ds.Clear()
        sql = ""
        sql = "SELECT " & _
              "REPLICATE('0',5-LEN(RTRIM(NUMTIPOVENDEDOR)))+LTRIM(RTRIM(NUMTIPOVENDEDOR)) AS NUMERO, " & _
              "RTRIM(NUMTIPOVENDEDOR) AS CODIGO, " & _
              "RTRIM(DESTIPOVENDEDOR) AS DESCRIPCION " & _
              "FROM TIPOVENDEDOR " & _
              "WHERE CODEMPRESA = " & empCodigo & " " & _
              "ORDER BY "
        If tipo = 1 Then
            sql = sql + " NUMERO"
        Else
            sql = sql + " CODIGO"
        End If

        Try
            ds.ReadXml(direccion)

            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            Do While dr.Read
                row = ds.Tables("Detalle").NewRow
                row("Campo1") = dr("CODIGO")
                row("Campo2") = dr("DESCRIPCION")
                ds.Tables("Detalle").Rows.Add(row)
            Loop
            row = ds.Tables("Cabecera").NewRow
            row("Campo1") = empDescripcion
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
