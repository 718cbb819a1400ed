Imports System.Data.SqlClient
Imports System.Data
Imports BD
Imports Ticket
Imports TxtMoneda
Imports Funcion
Partial Public Class Informes


    Function infRangoClientes(desdecliente As String, hastacliente As String, desdevendedor As String, hastavendedor As String, desdecobrador As String, hastacobrador As String, desdetipocli As String, hastatipocli As String, desdefecha As String, hastafecha As String, desdezona As String, hastazona As String, ByVal titulo As Byte, ByVal condiciones As String, ByVal orden As String, ByVal detalle As Byte, ByVal tipo As Byte) As DataSet

        ' ds is not declared in this method, so Clear empties any rows left from an earlier report
        ' before the XML tables are loaded and filled again.
        ds.Clear()
        sql = ""

        ' The ORDEN columns left-pad codes with zeros so that text sorting follows numeric order;
        ' for example, NUMZONA '7' becomes '00007' and sorts before '00012'. If a code is longer
        ' than the pad width, REPLICATE gets a negative count and the column becomes NULL.
        ' condiciones is appended right after the company test, so it must be empty or begin with
        ' AND. The desde/hasta parameters are not used in this query; any range filtering has to
        ' come through condiciones.
        sql = "SELECT REPLICATE('0',10-LEN(RTRIM(C.NUMCLIENTE)))+LTRIM(RTRIM(C.NUMCLIENTE)) AS ORDENCLIENTE, " _
        & "REPLICATE('0',5-LEN(RTRIM(Z.NUMZONA)))+LTRIM(RTRIM(Z.NUMZONA)) AS ORDENZONA, " _
        & "REPLICATE('0',30-LEN(RTRIM(C.NUMCEDULA)))+LTRIM(RTRIM(C.NUMCEDULA)) AS ORDENDNI, " _
        & "REPLICATE('0',50-LEN(RTRIM(C.NUMEROTOL)))+LTRIM(RTRIM(C.NUMEROTOL)) AS ORDENTOL, " _
        & "CONVERT(DATETIME, C.FECHAINGRESO) AS ORDENFECHAINGRESO, " _
        & "ISNULL(V.CODVENDEDOR, 0) AS CODVENDEDOR, " _
        & "ISNULL(RTRIM(V.NUMVENDEDOR), ' ') AS NUMVENDEDOR, " _
        & "ISNULL(RTRIM(V.DESVENDEDOR), ' ') AS DESVENDEDOR, " _
        & "ISNULL(CO.CODCOBRADOR, 0) AS CODCOBRADOR, " _
        & "ISNULL(RTRIM(CO.NUMCOBRADOR), ' ') AS NUMCOBRADOR, " _
        & "ISNULL(RTRIM(CO.DESCOBRADOR), ' ') AS DESCOBRADOR, " _
        & "ISNULL(TC.CODTIPOCLIENTE, 0) AS CODTIPOCLIENTE, " _
        & "ISNULL(RTRIM(TC.NUMTIPOCLIENTE), ' ') AS NUMTIPOCLIENTE, " _
        & "ISNULL(RTRIM(TC.DESTIPOCLIENTE), ' ') AS DESTIPOCLIENTE, " _
        & "ISNULL(Z.CODZONA, 0) AS CODZONA, ISNULL(RTRIM(Z.NUMZONA), '') AS NUMZONA, " _
        & "ISNULL(RTRIM(Z.DESZONA), '') AS DESZONA, ISNULL(PC.CODPLANCUENTA, 0) AS CODPLANCUENTA, " _
        & "ISNULL(RTRIM(PC.NUMPLANCUENTA), ' ') AS NUMPLANCUENTA, " _
        & "ISNULL(RTRIM(PC.DESPLANCUENTA), ' ') AS DESPLANCUENTA, " _
        & "ISNULL(C.CODIGOCOMISION, ' ') AS CODIGOCOMISION, " _
        & "RTRIM(C.NUMCLIENTE) AS NUMCLIENTE, RTRIM(RTRIM(C.APELLIDO) + ' ' + RTRIM(C.NOMBRE)) AS DESCLIENTE, " _
        & "RTRIM(C.NUMCEDULA) AS DNI, RTRIM(C.RUC) AS RUC, RTRIM(C.DIRECCION) AS DIRECCION, " _
        & "RTRIM(C.DIRENVIO) AS DIRENVIO, RTRIM(C.TELEFONO) AS TELEFONO, RTRIM(C.CELULAR) AS CELULAR, " _
        & "RTRIM(C.FAX) AS FAX, RTRIM(C.EMAIL) AS MAIL, RTRIM(C.WEB) AS WEB, " _
        & "C.LIMCREDITO AS LIMITECREDITO, C.PORCENTAJE AS PORCENTAJE, C.DIASVENCIMIENTO AS DIASVENCIMIENTO, " _
        & "RTRIM(C.CONDICIONVENTA) AS CONDICIONVENTA, " _
        & "'EXENTO' = CASE WHEN C.CLIENTEEXENTO = 0 THEN 'NO' WHEN C.CLIENTEEXENTO = 1 THEN 'SI' END, " _
        & "RTRIM(C.OBSERVACION) AS OBS, " _
        & "CONVERT(VARCHAR(10), C.FECHAINGRESO, 103) AS FECHAINGRESO " _
        & "FROM CLIENTES C " _
        & "LEFT OUTER JOIN ZONA Z ON C.CODZONA = Z.CODZONA " _
        & "LEFT OUTER JOIN PLANCUENTAS PC ON C.CODPLANCUENTA = PC.CODPLANCUENTA " _
        & "LEFT OUTER JOIN TIPOCLIENTE TC ON C.CODTIPOCLIENTE = TC.CODTIPOCLIENTE " _
        & "LEFT OUTER JOIN VENDEDOR V ON C.CODVENDEDOR = V.CODVENDEDOR " _
        & "LEFT OUTER JOIN COBRADOR CO ON C.CODCOBRADOR = CO.CODCOBRADOR " _
        & "WHERE C.CODEMPRESA = " & empCodigo & " " & condiciones & " " _
        & "ORDER BY  "

        ' With tipo 1 the sort uses the padded zone, so '2' comes before '10'. Any other value
        ' sorts NUMZONA as plain text, where '10' comes before '2'. orden is placed after the
        ' column, so it holds a direction such as ASC or DESC, or is empty.
        If tipo = 1 Then
            sql = sql & " ORDENZONA " & orden & "  "
        Else
            sql = sql & " NUMZONA " & orden & " "
        End If

        ' ReadXml must run before the loop, because the Detalle and Cabecera tables it loads are
        ' looked up by name below.
        Try
            'RANGO CLIENTES
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader

            ' Each reader row becomes one Detalle row. Only the columns below are copied, by
            ' alias, into the generic Campo and Numero fields. The other selected columns are read
            ' but not copied.
            Do While dr.Read()
                row = ds.Tables("Detalle").NewRow()

                row("Campo1") = dr("NUMCLIENTE")
                row("Campo3") = dr("DESCLIENTE")
                row("Campo4") = dr("DNI")
                row("Campo5") = dr("RUC")
                row("Campo6") = dr("DIRECCION")
                row("Campo7") = dr("DESZONA")
                row("Campo8") = dr("TELEFONO")
                row("Campo9") = dr("CELULAR")
                row("Campo10") = dr("FAX")
                row("Campo11") = dr("MAIL")
                row("Campo12") = dr("WEB")
                row("Campo13") = dr("DESCOBRADOR")
                row("Campo14") = dr("DESVENDEDOR")
                row("Numero1") = dr("LIMITECREDITO")
                row("Campo16") = dr("OBS")
                row("Campo17") = dr("NUMPLANCUENTA")
                row("Campo18") = dr("DESPLANCUENTA")
                row("Campo20") = dr("FECHAINGRESO")
                row("Campo21") = dr("NUMZONA")
                ds.Tables("Detalle").Rows.Add(row)
            Loop

            'CABECERA 
            row = ds.Tables("Cabecera").NewRow()
            ' The single header row holds the title flag, the company name, every desde/hasta
            ' value and the detalle flag, so the layout can print the selection the report was run
            ' with.
            row("Numero2") = titulo
            row("Campo1") = empDescripcion
            row("Campo2") = desdecliente
            row("Campo5") = hastacliente
            row("Campo3") = desdezona
            row("Campo6") = hastazona
            row("Campo4") = desdefecha
            row("Campo7") = hastafecha
            row("Campo8") = desdetipocli
            row("Campo9") = hastatipocli
            row("Campo10") = desdecobrador
            row("Campo11") = hastacobrador
            row("Campo12") = desdevendedor
            row("Campo13") = hastavendedor
            row("Numero1") = detalle
            ds.Tables("Cabecera").Rows.Add(row)
        Catch ex As Exception
            ' On any error the exception text is shown and ds is cleared, so the caller gets an
            ' empty DataSet rather than a partial report.
            MsgBox(ex.ToString)
            ds.Clear()

        Finally
            ' This runs whether or not the query succeeded, so the connection opened by ser.Abrir
            ' is passed to ser.Cerrar.
            ser.Cerrar(sqlc)
        End Try
        Return ds
    End Function

End Class
