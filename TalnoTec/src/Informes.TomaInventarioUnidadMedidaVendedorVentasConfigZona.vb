Imports Funcion.Cadena
Imports Funcion.FechaBD
Imports System.Data.SqlClient
Partial Public Class Informes

#Region "Informes de Inventario"

    ''' <summary>
    ''' Builds the stock-count listing of the current company's products with their family, line,
    ''' rubro, state, original code and entry date. The three corte flags must each be 0 or 1, and
    ''' the eight branches below cover every combination of those values. The same combination
    ''' decides both the ORDER BY columns and which group columns of each Detalle row are filled.
    ''' The filter texts are not applied here; they are only copied into the Cabecera row for the
    ''' report heading.
    ''' </summary>
    Public Function infTomaInventario(ByVal desdeproducto As String, ByVal hastaproducto As String, ByVal familia As String, ByVal desdefamilia As String, ByVal hastafamilia As String, ByVal linea As String, ByVal desdelinea As String, ByVal hastalinea As String, ByVal rubro As String, ByVal desderubro As String, ByVal hastarubro As String, ByVal desdefechaingreso As String, ByVal hastafechaingreso As String, ByVal titulo As Byte, ByVal condiciones As String, ByVal orden As String, ByVal tipo As Byte, ByVal cortefamilia As Byte, ByVal cortelinea As Byte, ByVal corterubro As Byte) As DataSet
        ' The dataset, SQL text, command, reader and row are shared members of the class, so every
        ' report clears them first to drop the rows left by the previous report.
        ds.Clear()
        sql = ""
        ' The ORDEN* columns left-pad codes with zeros so that text sorting follows numeric order:
        ' NUMFAMILIA '12' has LEN 2, gets REPLICATE('0',3), and becomes '00012', which sorts after
        ' '00009' although '12' sorts before '9' as plain text. Products whose family, line or
        ' rubro has no match are dropped by the inner joins, while the left join on state keeps
        ' products with no state. The condiciones text is pasted right after the company test, so
        ' it must be empty or begin with AND.
        sql = " SELECT " & _
                " REPLICATE('0',25-LEN(RTRIM(P.CODIGOBARRA)))+LTRIM(RTRIM(P.CODIGOBARRA)) AS ORDENCODIGO, " & _
                " REPLICATE('0',5-LEN(RTRIM(F.NUMFAMILIA)))+LTRIM(RTRIM(F.NUMFAMILIA)) AS ORDENFAMILIA, " & _
                " REPLICATE('0',5-LEN(RTRIM(L.NUMLINEA)))+LTRIM(RTRIM(L.NUMLINEA)) AS ORDENLINEA, " & _
                " REPLICATE('0',5-LEN(RTRIM(R.NUMRUBRO)))+LTRIM(RTRIM(R.NUMRUBRO)) AS ORDENRUBRO, " & _
                " CONVERT(DATETIME, P.FECHAINGRESO) AS ORDENFECHAINGRESO, " & _
                " RTRIM(P.CODIGOBARRA) AS CODIGO, RTRIM(P.DESPRODUCTO) AS DESCRIPCION, " & _
                " RTRIM(F.NUMFAMILIA) AS NUMFAMILIA, ISNULL(RTRIM(F.DESFAMILIA), '') AS DESFAMILIA, " & _
                " RTRIM(L.NUMLINEA) AS NUMLINEA, ISNULL(RTRIM(L.DESLINEA), '') AS DESLINEA, " & _
                " RTRIM(R.NUMRUBRO) AS NUMRUBRO, ISNULL(RTRIM(R.DESRUBRO),'') AS DESRUBRO, " & _
                " CONVERT(VARCHAR(10), P.FECHAINGRESO, 103) AS FECHAINGRESO, " & _
                " RTRIM(P.CODIGOORIGINAL) AS ORIGINAL, " & _
                " RTRIM(E.NUMESTADOPRODUCTO) AS NUMESTADO, " & _
                " RTRIM(E.DESESTADOPRODUCTO) AS DESESTADO " & _
                " FROM PRODUCTOS P " & _
                " INNER JOIN FAMILIA F ON P.CODFAMILIA = F.CODFAMILIA " & _
                " INNER JOIN LINEA L ON P.CODLINEA = L.CODLINEA " & _
                " INNER JOIN RUBRO R ON P.CODRUBRO = R.CODRUBRO " & _
                " LEFT OUTER JOIN ESTADOPRODUCTO E ON P.CODESTADOPRODUCTO = E.CODESTADOPRODUCTO " & _
                " WHERE " & _
                " P.CODEMPRESA = " & empCodigo & " " & _
                " " & condiciones & " " & _
                " ORDER BY " & _
                " "
        ' tipo = 1 sorts by the zero-padded ORDEN* columns and any other value sorts by the raw
        ' text codes. Only the group levels whose flag is 1 are sorted on, outermost first, and
        ' orden is appended straight after the last one. It must therefore be empty or carry valid
        ' ORDER BY text, such as a comma and further columns.
        If cortefamilia = 1 And cortelinea = 1 And corterubro = 1 Then
            If tipo = 1 Then
                sql = sql & " ORDENFAMILIA, ORDENLINEA, ORDENRUBRO " & orden & " "
            Else
                sql = sql & " NUMFAMILIA, NUMLINEA, NUMRUBRO " & orden & " "
            End If
        ElseIf cortefamilia = 1 And cortelinea = 1 And corterubro = 0 Then
            If tipo = 1 Then
                sql = sql & " ORDENFAMILIA, ORDENLINEA " & orden & " "
            Else
                sql = sql & " NUMFAMILIA, NUMLINEA " & orden & " "
            End If
        ElseIf cortefamilia = 1 And cortelinea = 0 And corterubro = 0 Then
            If tipo = 1 Then
                sql = sql & " ORDENFAMILIA  " & orden & " "
            Else
                sql = sql & " NUMFAMILIA " & orden & " "
            End If
        ElseIf cortefamilia = 1 And cortelinea = 0 And corterubro = 1 Then
            If tipo = 1 Then
                sql = sql & " ORDENFAMILIA, ORDENRUBRO   " & orden & " "
            Else
                sql = sql & " NUMFAMILIA, NUMRUBRO " & orden & " "
            End If
        ElseIf cortefamilia = 0 And cortelinea = 1 And corterubro = 1 Then
            If tipo = 1 Then
                sql = sql & " ORDENLINEA, ORDENRUBRO " & orden & " "
            Else
                sql = sql & "  NUMLINEA, NUMRUBRO " & orden & " "
            End If
        ElseIf cortefamilia = 0 And cortelinea = 1 And corterubro = 0 Then
            If tipo = 1 Then
                sql = sql & " ORDENLINEA " & orden & " "
            Else
                sql = sql & "  NUMLINEA " & orden & " "
            End If
        ElseIf cortefamilia = 0 And cortelinea = 0 And corterubro = 1 Then
            If tipo = 1 Then
                sql = sql & " ORDENRUBRO " & orden & " "
            Else
                sql = sql & "  NUMRUBRO " & orden & " "
            End If
        ElseIf cortefamilia = 0 And cortelinea = 0 And corterubro = 0 Then
            ' With no group breaks, orden is the whole sort list, and an empty orden falls back to
            ' the padded product code.
            sql = sql & If(orden = "", "ORDENCODIGO", orden) & " "
        End If

        ' Every failure in loading, opening, reading or filling lands in the Catch block, which
        ' leaves ds cleared, so callers receive an empty dataset rather than an exception.
        Try
            ' Loads the report layout from the XML at direccion. It must define the Detalle and
            ' Cabecera tables and their Campo/Numero columns, or the NewRow calls fail.
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            ' The reader returns rows in the ORDER BY chosen above, and the Detalle rows keep that
            ' order because they are only ever appended.
            dr = cmd.ExecuteReader
            Do While dr.Read() = True
                ' Body del informe(impresion) 
                row = ds.Tables("Detalle").NewRow
                row.Item("Campo1") = dr.Item("CODIGO")
                row.Item("Campo2") = dr.Item("DESCRIPCION")
                ' Uses the same flag combinations as the ORDER BY. The group levels that are not
                ' selected get empty strings, so the report shows codes and descriptions only for
                ' the active breaks.
                If cortefamilia = 1 And cortelinea = 1 And corterubro = 1 Then
                    row.Item("Campo3") = dr.Item("NUMFAMILIA")
                    row.Item("Campo4") = dr.Item("DESFAMILIA")
                    row.Item("Campo5") = dr.Item("NUMLINEA")
                    row.Item("Campo6") = dr.Item("DESLINEA")
                    row.Item("Campo7") = dr.Item("NUMRUBRO")
                    row.Item("Campo8") = dr.Item("DESRUBRO")
                ElseIf cortefamilia = 1 And cortelinea = 1 And corterubro = 0 Then
                    row.Item("Campo3") = dr.Item("NUMFAMILIA")
                    row.Item("Campo4") = dr.Item("DESFAMILIA")
                    row.Item("Campo5") = dr.Item("NUMLINEA")
                    row.Item("Campo6") = dr.Item("DESLINEA")
                    row.Item("Campo7") = ""
                    row.Item("Campo8") = ""
                ElseIf cortefamilia = 1 And cortelinea = 0 And corterubro = 0 Then
                    row.Item("Campo3") = dr.Item("NUMFAMILIA")
                    row.Item("Campo4") = dr.Item("DESFAMILIA")
                    row.Item("Campo5") = ""
                    row.Item("Campo6") = ""
                    row.Item("Campo7") = ""
                    row.Item("Campo8") = ""
                ElseIf cortefamilia = 1 And cortelinea = 0 And corterubro = 1 Then
                    row.Item("Campo3") = dr.Item("NUMFAMILIA")
                    row.Item("Campo4") = dr.Item("DESFAMILIA")
                    row.Item("Campo5") = ""
                    row.Item("Campo6") = ""
                    row.Item("Campo7") = dr.Item("NUMRUBRO")
                    row.Item("Campo8") = dr.Item("DESRUBRO")
                ElseIf cortefamilia = 0 And cortelinea = 1 And corterubro = 1 Then
                    row.Item("Campo3") = ""
                    row.Item("Campo4") = ""
                    row.Item("Campo5") = dr.Item("NUMLINEA")
                    row.Item("Campo6") = dr.Item("DESLINEA")
                    row.Item("Campo7") = dr.Item("NUMRUBRO")
                    row.Item("Campo8") = dr.Item("DESRUBRO")
                ElseIf cortefamilia = 0 And cortelinea = 1 And corterubro = 0 Then
                    row.Item("Campo3") = ""
                    row.Item("Campo4") = ""
                    row.Item("Campo5") = dr.Item("NUMLINEA")
                    row.Item("Campo6") = dr.Item("DESLINEA")
                    row.Item("Campo7") = ""
                    row.Item("Campo8") = ""
                ElseIf cortefamilia = 0 And cortelinea = 0 And corterubro = 1 Then
                    row.Item("Campo3") = ""
                    row.Item("Campo4") = ""
                    row.Item("Campo5") = ""
                    row.Item("Campo6") = ""
                    row.Item("Campo7") = dr.Item("NUMRUBRO")
                    row.Item("Campo8") = dr.Item("DESRUBRO")
                ElseIf cortefamilia = 0 And cortelinea = 0 And corterubro = 0 Then
                    row.Item("Campo3") = ""
                    row.Item("Campo4") = ""
                    row.Item("Campo5") = ""
                    row.Item("Campo6") = ""
                    row.Item("Campo7") = ""
                    row.Item("Campo8") = ""
                End If
                ' DESESTADO comes from the left join and is DBNull for products without a state.
                ' FECHAINGRESO is already text in style 103, for example 05/03/2021.
                row.Item("Campo9") = dr.Item("DESESTADO")
                row.Item("Campo10") = dr.Item("ORIGINAL")
                row.Item("Campo11") = dr.Item("FECHAINGRESO")
                ds.Tables("Detalle").Rows.Add(row)
            Loop
            'Cabecera del informe
            row = ds.Tables("Cabecera").NewRow
            ' The heading carries the title choice and the three break flags as numbers, so the
            ' report layout can tell which groups are active.
            row.Item("Numero1") = titulo
            row.Item("Numero2") = cortefamilia
            row.Item("Numero3") = cortelinea
            row.Item("Numero4") = corterubro
            row.Item("Campo1") = empDescripcion
            ' The filter descriptions and the from/to ranges are copied as received, for display
            ' only.
            row.Item("Campo2") = familia
            row.Item("Campo3") = linea
            row.Item("Campo4") = rubro
            row.Item("Campo5") = desdeproducto
            row.Item("Campo6") = hastaproducto
            row.Item("Campo7") = desdefamilia
            row.Item("Campo8") = hastafamilia
            row.Item("Campo9") = desdelinea
            row.Item("Campo10") = hastalinea
            row.Item("Campo11") = desderubro
            row.Item("Campo12") = hastarubro
            ' Campo13 to Campo24 are skipped and the entry-date range goes into Campo25 and
            ' Campo26.
            row.Item("Campo25") = desdefechaingreso
            row.Item("Campo26") = hastafechaingreso
            ds.Tables("Cabecera").Rows.Add(row)
        Catch ex As Exception
            ' Shows the full exception text to the user, and then empties the dataset so that no
            ' partial Detalle rows are returned.
            MsgBox(ex.ToString)
            ds.Clear()
        Finally
            ' Runs on success and on failure, so the connection opened by ser.Abrir is always
            ' handed back to ser.Cerrar.
            ser.Cerrar(sqlc)
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' Lists the company's units of measure, with only code and description per Detalle row plus
    ''' the company name in the heading.
    ''' </summary>
    Public Function infUnidadMedida(ByVal tipo As Byte) As DataSet
        ds.Clear()
        sql = ""
        ' NUMERO pads the code to five characters for numeric-looking order. With codes '2' and
        ' '10', tipo = 1 yields '00002' before '00010', while CODIGO order puts '10' before '2'.
        sql = "SELECT REPLICATE('0',5-LEN(RTRIM(NUMMEDIDA)))+LTRIM(RTRIM(NUMMEDIDA)) AS NUMERO, RTRIM(NUMMEDIDA) AS CODIGO, RTRIM(DESMEDIDA) AS DESCRIPCION FROM UNIDADMEDIDA WHERE CODEMPRESA = " & empCodigo & " ORDER BY "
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
            Do While dr.Read() = True
                ' Body del informe(impresion) 
                row = ds.Tables("Detalle").NewRow
                ' The padded NUMERO is used only for sorting, and the row shows the trimmed code.
                row.Item("Campo1") = dr.Item("CODIGO")
                row.Item("Campo2") = dr.Item("DESCRIPCION")
                ds.Tables("Detalle").Rows.Add(row)
            Loop
            'Cabecera del informe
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

#End Region

#Region "Informes de Ventas"

    ''' <summary>
    ''' Lists the company's sellers with contact data, seller type, branches, user and supervisor.
    ''' It follows the same load, read, fill and close sequence as the inventory reports.
    ''' </summary>
    Public Function infVendedor(ByVal tipo As Byte, ByVal nombre_listado As String) As DataSet
        ds.Clear()
        sql = ""
        ' Every related table is left-joined, so sellers missing a type, branch, user or
        ' supervisor still appear. ISNULL turns the missing branch, user and supervisor texts into
        ' empty strings. DIRECCION, TELEFONO and CELULAR have no ISNULL and come back as DBNull
        ' when the stored value is NULL.
        sql = " SELECT " & _
        " REPLICATE('0',5-LEN(RTRIM(V.NUMVENDEDOR)))+LTRIM(RTRIM(V.NUMVENDEDOR)) AS NUMERO, " & _
        " RTRIM(V.NUMVENDEDOR) AS CODIGO, RTRIM(V.DESVENDEDOR) AS DESCRIPCION, " & _
        " RTRIM(V.DIRECCION)AS DIRECCION, RTRIM(V.TELEFONO)AS TELEFONO, " & _
        " RTRIM(V.CELULAR)AS CELULAR, " & _
        " RTRIM(T.DESTIPOVENDEDOR) AS DESTIPOVENDEDOR, " & _
        " ISNULL(RTRIM(S.DESSUCURSAL),'') AS DESSUCURSALPERTENECE, " & _
        " ISNULL(RTRIM(SU.DESSUCURSAL),'') AS DESSUCURSALPRODUCTO, " & _
        " ISNULL(RTRIM(U.DESUSUARIO),'') AS DESUSUARIO, " & _
        " ISNULL(RTRIM(SV.NUMSUPERVISOR),'')  AS NUMSUPERVISOR, " & _
        " ISNULL(RTRIM(SV.DESCRIPCION),'') AS DESSUPERVISOR " & _
        " FROM VENDEDOR V " & _
        " LEFT OUTER JOIN TIPOVENDEDOR T ON V.CODTIPOVENDEDOR = T.CODTIPOVENDEDOR " & _
        " LEFT OUTER JOIN SUCURSAL S ON V.CODSUCURSALPERTENECE = S.CODSUCURSAL " & _
        " LEFT OUTER JOIN SUCURSAL SU ON  V.CODSUCURSALPRODUCTO = SU.CODSUCURSAL " & _
        " LEFT OUTER JOIN  USUARIO U ON  V.USUARIO = U.CODUSUARIO " & _
        " LEFT OUTER JOIN SUPERVISORVENTA SV ON SV.CODSUPERVISOR = V.CODSUPERVISOR " & _
        " WHERE V.CODEMPRESA =  " & empCodigo & "" & _
        "  ORDER BY "
        ' tipo = 1 orders by the zero-padded seller number, and any other value orders by the raw
        ' code text.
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
            Do While dr.Read() = True
                ' Body del informe(impresion) 
                row = ds.Tables("Detalle").NewRow
                ' Campo6 to Campo9 hold the user, owning branch, product branch and supervisor
                ' name, in that order.
                row.Item("Campo1") = dr.Item("CODIGO")
                row.Item("Campo2") = dr.Item("DESCRIPCION")
                row.Item("Campo3") = dr.Item("DIRECCION")
                row.Item("Campo4") = dr.Item("TELEFONO")
                row.Item("Campo5") = dr.Item("CELULAR")
                row.Item("Campo6") = dr.Item("DESUSUARIO")
                row.Item("Campo7") = dr.Item("DESSUCURSALPERTENECE")
                row.Item("Campo8") = dr.Item("DESSUCURSALPRODUCTO")
                row.Item("Campo9") = dr.Item("DESSUPERVISOR")
                ds.Tables("Detalle").Rows.Add(row)
            Loop
            'Cabecera del informe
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
    ''' Reads the company's sales settings and turns the stored flag values into display text for
    ''' the report. It takes no parameters and applies no ORDER BY, so with several settings rows
    ''' their order is whatever the database returns.
    ''' </summary>
    Public Function infVentasConfig() As DataSet
        ds.Clear()
        sql = ""
        ' The CASE expressions have no ELSE, so a flag value outside the listed ones (for example
        ' CONTROLLIMITE = 2) becomes NULL. A MODIFICAPRECIO of 0 shows a single space rather than
        ' text. When no client is linked, the name expression gives ISNULL '' + ' ' + '', which is
        ' a single space. Otherwise it gives, for example, 'Ana' + ' ' + 'Diaz'.
        sql = " SELECT " & _
        " V.VENCIMIENTOFACTURA AS VENCIMIENTOFACTURA, " & _
        " V.PORCIENTODESCUENTO AS PORCIENTODESCUENTO, " & _
        " CASE " & _
        " WHEN V.CONTROLLIMITE = 1 THEN 'Si' " & _
        " WHEN V.CONTROLLIMITE = 0 THEN 'No' " & _
        " END AS CONTROLLIMITE, " & _
        " CASE " & _
        " WHEN V.MODIFICAPRECIO = 2 THEN 'Solo Aumentar Precio' " & _
        " WHEN V.MODIFICAPRECIO = 1 THEN 'Aumentar o disminuir precio' " & _
        " WHEN V.MODIFICAPRECIO = 0 THEN ' ' " & _
        " END AS MODIFICAPRECIO, " & _
        " CASE " & _
        " WHEN V.STOCKNEGATIVO = 1 THEN 'Si' " & _
        " WHEN V.STOCKNEGATIVO = 0 THEN 'No' " & _
        " END AS STOCKNEGATIVO, " & _
        " ISNULL(V.CLIENTE,0) AS CODCLIENTE, " & _
        " RTRIM(ISNULL(C.NUMCLIENTE, '')) AS NUMCLIENTE, " & _
        " RTRIM(ISNULL(C.NOMBRE, '')) + ' '+ RTRIM(ISNULL(C.APELLIDO,'')) AS DESCRIPCIONCLIENTE, " & _
        " RTRIM(ISNULL(P.DESPRODUCTO, '')) AS PRODUCTO " & _
        " FROM VENTASCONFIG V LEFT OUTER JOIN CLIENTES C ON V.CLIENTE = C.CODCLIENTE " & _
                              " LEFT OUTER JOIN PRODUCTOS P ON V.PRODUCTODESCUENTO = P.CODPRODUCTO " & _
        " WHERE V.CODEMPRESA = " & empCodigo & " "
        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            Do While dr.Read() = True
                ' Body del informe(impresion) 
                row = ds.Tables("Detalle").NewRow
                ' The numeric settings go into Numero1 and Numero2, and the translated flags go
                ' into Campo1 to Campo3.
                row.Item("Numero1") = dr.Item("VENCIMIENTOFACTURA")
                row.Item("Numero2") = dr.Item("PORCIENTODESCUENTO")
                row.Item("Campo1") = dr.Item("CONTROLLIMITE")
                row.Item("Campo2") = dr.Item("MODIFICAPRECIO")
                row.Item("Campo3") = dr.Item("STOCKNEGATIVO")
                ' The client and the discount product come from left joins and are already reduced
                ' to empty strings when no match exists.
                row.Item("Campo7") = dr.Item("NUMCLIENTE")
                row.Item("Campo8") = dr.Item("DESCRIPCIONCLIENTE")
                row.Item("Campo9") = dr.Item("PRODUCTO")
                ds.Tables("Detalle").Rows.Add(row)
            Loop
            'Cabecera del informe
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
    ''' Lists the company's zones grouped by the city each one belongs to. The inner join drops
    ''' zones whose city is not found.
    ''' </summary>
    Public Function infZona(ByVal tipo As Byte) As DataSet
        ds.Clear()
        sql = ""
        ' CIUDAD and NUMERO are zero-padded to five characters. CODIGOCIUDAD and CODIGO are the
        ' trimmed raw codes.
        sql = "SELECT REPLICATE('0',5-LEN(RTRIM(Z.NUMZONA)))+LTRIM(RTRIM(Z.NUMZONA)) AS NUMERO, RTRIM(Z.NUMZONA) AS CODIGO, RTRIM(Z.DESZONA) AS DESCRIPCION, REPLICATE('0',5-LEN(RTRIM(C.NUMCIUDAD)))+LTRIM(RTRIM(C.NUMCIUDAD)) AS CIUDAD, RTRIM(C.NUMCIUDAD) AS CODIGOCIUDAD, RTRIM(C.DESCIUDAD) AS DESCIUDAD FROM ZONA Z INNER JOIN CIUDAD C ON Z.CODCIUDAD = C.CODCIUDAD WHERE Z.CODEMPRESA = " & empCodigo & " ORDER BY "
        ' The sort is always city first and then zone, so the zones of one city stay together.
        ' tipo only chooses between padded and raw codes.
        If tipo = 1 Then
            sql = sql & " CIUDAD, NUMERO"
        Else
            sql = sql & " CODIGOCIUDAD, CODIGO"
        End If
        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            Do While dr.Read() = True
                ' Body del informe(impresion) 
                row = ds.Tables("Detalle").NewRow
                ' The city description goes into Campo3, next to the zone code and description, so
                ' the report can group its rows by city.
                row.Item("Campo1") = dr.Item("CODIGO")
                row.Item("Campo3") = dr.Item("DESCIUDAD")
                row.Item("Campo2") = dr.Item("DESCRIPCION")
                ds.Tables("Detalle").Rows.Add(row)
            Loop
            'Cabecera del informe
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
    ''' Maps a month number to its Spanish name: mes = 9 returns "Setiembre". The array is sized 0
    ''' to 12 and slot 0 is never filled, so mes = 0 returns Nothing and any value outside 0 to 12
    ''' raises IndexOutOfRangeException. mes is passed ByRef but the function never changes it.
    ''' </summary>
    Public Function textomes(ByRef mes As Integer) As String
        Dim meses() As String
        ReDim meses(12)
        meses(1) = "Enero"
        meses(2) = "Febrero"
        meses(3) = "Marzo"
        meses(4) = "Abril"
        meses(5) = "Mayo"
        meses(6) = "Junio"
        meses(7) = "Julio"
        meses(8) = "Agosto"
        meses(9) = "Setiembre"
        meses(10) = "Octubre"
        meses(11) = "Noviembre"
        meses(12) = "Diciembre"
        textomes = meses(mes)
    End Function

#End Region

End Class
