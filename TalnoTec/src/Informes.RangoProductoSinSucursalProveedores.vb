Imports System.Data.SqlClient
Imports BD.Funcion
Imports BD.ABD
Imports System.Windows.Forms
Imports System.Data


Partial Public Class Informes

#Region "Inventario"

    ''' <summary>
    ''' Produces the same costed listing as infRangoProductoPorSucursal, with the same query shape,
    ''' flag handling, currency conversion and Cabecera layout, but the sucursal is not a sort key.
    ''' There is still one row per product and sucursal, and Campo9 and Campo10 still carry the
    ''' sucursal, but rows are ordered only by the enabled familia, linea and rubro keys and then
    ''' orden. The query adds P.CODEMPRESA AS EMPRESA so that the case with all flags off has a
    ''' column to sort by.
    ''' </summary>
    Public Function infRangoProductoSINSucursal(ByVal desdesucursal As String, ByVal hastasucursal As String, ByVal desdeproducto As String, ByVal hastaproducto As String, ByVal familia As String, ByVal desdefamilia As String, ByVal hastafamilia As String, ByVal linea As String, ByVal desdelinea As String, ByVal hastalinea As String, ByVal rubro As String, ByVal desderubro As String, ByVal hastarubro As String, ByVal desdefechaingreso As String, ByVal hastafechaingreso As String, ByVal monedainforme As Long, ByVal monedadescripcion As String, ByVal cotizacion As String, ByVal canDecimales As Integer, ByVal tipocosto As Byte, ByVal titulo As Byte, ByVal condiciones As String, ByVal orden As String, ByVal tipo As Byte, ByVal cortefamilia As Byte, ByVal cortelinea As Byte, ByVal corterubro As Byte) As DataSet


        ds.Clear()
        sql = ""

        ' Apart from EMPRESA, the SELECT, joins and filters match the per-sucursal report. Only
        ' active products of empCodigo with a PRODUCTOSUCURSAL row are listed, and the
        ' latest-cotización conversion is in the *INFORME columns, which are DBNull when a
        ' currency has no cotización. condiciones must be empty or begin with AND.
        sql = " SELECT REPLICATE('0',25-LEN(RTRIM(P.CODIGOBARRA)))+LTRIM(RTRIM(P.CODIGOBARRA)) AS ORDENCODIGO, " & _
              " REPLICATE('0',5-LEN(RTRIM(F.NUMFAMILIA)))+LTRIM(RTRIM(F.NUMFAMILIA)) AS ORDENFAMILIA, " & _
              " REPLICATE('0',5-LEN(RTRIM(L.NUMLINEA)))+LTRIM(RTRIM(L.NUMLINEA)) AS ORDENLINEA, " & _
              " REPLICATE('0',5-LEN(RTRIM(R.NUMRUBRO)))+LTRIM(RTRIM(R.NUMRUBRO)) AS ORDENRUBRO, " & _
              " REPLICATE('0',5-LEN(RTRIM(S.NUMSUCURSAL)))+LTRIM(RTRIM(S.NUMSUCURSAL)) AS ORDENSUCURSAL, " & _
              " CONVERT(DATETIME, P.FECHAINGRESO) AS ORDENFECHAINGRESO, " & _
              " RTRIM(P.CODIGOBARRA) AS CODIGO, RTRIM(P.DESPRODUCTO) AS DESCRIPCION, " & _
              " RTRIM(F.NUMFAMILIA) AS NUMFAMILIA, ISNULL(RTRIM(F.DESFAMILIA), '') AS DESFAMILIA, " & _
              " RTRIM(L.NUMLINEA) AS NUMLINEA, ISNULL(RTRIM(L.DESLINEA), '') AS DESLINEA, " & _
              " RTRIM(R.NUMRUBRO) AS NUMRUBRO, ISNULL(RTRIM(R.DESRUBRO),'') AS DESRUBRO, " & _
              " CONVERT(VARCHAR(10), P.FECHAINGRESO, 103) AS FECHAINGRESO, " & _
              " RTRIM(P.CODIGOORIGINAL) AS ORIGINAL, " & _
              " RTRIM(E.NUMESTADOPRODUCTO) AS NUMESTADO, " & _
              " RTRIM(E.DESESTADOPRODUCTO) AS DESESTADO," & _
              " P.CODEMPRESA AS EMPRESA , RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS SUCURSAL, " & _
              " PS.CANTIDAD AS CANTIDAD, P.CODMONEDA AS CODMONEDA, RTRIM(M.NUMMONEDA) AS NUMMONEDA, " & _
              " RTRIM(M.DESMONEDA) AS MONEDA, P.ULTIMOCOSTO AS ULTIMOCOSTO, " & _
              " (P.ULTIMOCOSTO * PS.CANTIDAD) AS TOTALULTIMOCOSTO, " & _
              " P.ULTIMOCOSTO * (SELECT ISNULL(FACTORVENTA,0) FROM COTIZACION WHERE CODMONEDA = " & _
              "  P.CODMONEDA " & _
              "  AND FECHAMOVIMIENTO = (SELECT MAX(FECHAMOVIMIENTO) FROM COTIZACION WHERE CODMONEDA = " & _
              "  P.CODMONEDA " & _
              " )) AS ULTIMOCOSTOINFORME, " & _
              " (P.ULTIMOCOSTO * PS.CANTIDAD) * (SELECT ISNULL(FACTORVENTA,0) FROM COTIZACION WHERE CODMONEDA = " & _
              "  P.CODMONEDA " & _
              " AND FECHAMOVIMIENTO = (SELECT MAX(FECHAMOVIMIENTO) FROM COTIZACION WHERE CODMONEDA = P.CODMONEDA )) " & _
              "AS TOTALULTIMOCOSTOINFORME, " & _
              " P.COSTOPP AS COSTOPROMEDIO, " & _
              " (ISNULL(P.COSTOPP,0) * PS.CANTIDAD) AS TOTALCOSTOPROMEDIO, " & _
              " ISNULL(P.COSTOPP,0) * (SELECT ISNULL(FACTORVENTA,0) FROM COTIZACION WHERE CODMONEDA = " & _
              " P.CODMONEDA " & _
              " AND FECHAMOVIMIENTO = (SELECT MAX(FECHAMOVIMIENTO) FROM COTIZACION WHERE CODMONEDA = " & _
              " P.CODMONEDA )) AS COSTOPROMEDIOINFORME, " & _
              " (ISNULL(P.COSTOPP,0) * PS.CANTIDAD) * (SELECT ISNULL(FACTORVENTA,0) FROM COTIZACION WHERE CODMONEDA = " & _
              "  P.CODMONEDA " & _
              " AND FECHAMOVIMIENTO = (SELECT MAX(FECHAMOVIMIENTO) FROM COTIZACION WHERE CODMONEDA = " & _
              " P.CODMONEDA )) AS TOTALCOSTOPROMEDIOINFORME " & _
              " FROM PRODUCTOS P " & _
              " INNER JOIN FAMILIA F ON P.CODFAMILIA = F.CODFAMILIA " & _
              " INNER JOIN LINEA L ON P.CODLINEA = L.CODLINEA " & _
              " INNER JOIN RUBRO R ON P.CODRUBRO = R.CODRUBRO " & _
              " INNER JOIN MONEDA M ON P.CODMONEDA = M.CODMONEDA " & _
              " INNER JOIN PRODUCTOSUCURSAL PS ON P.CODPRODUCTO = PS.CODPRODUCTO " & _
              " INNER JOIN SUCURSAL S ON PS.CODSUCURSAL = S.CODSUCURSAL " & _
              " LEFT OUTER JOIN ESTADOPRODUCTO E ON P.CODESTADOPRODUCTO = E.CODESTADOPRODUCTO " & _
              " WHERE P.PRODUCTOACTIVO = 1 AND P.CODEMPRESA = " & empCodigo & " " & condiciones & "  ORDER BY "

        ' Each flag combination maps to the familia, linea and rubro keys that are switched on,
        ' using padded ORDEN* keys for tipo 1 and raw NUM* text otherwise. For example, flags
        ' 0,1,1 with tipo 2 give ORDER BY NUMLINEA, NUMRUBRO followed by orden. A flag outside 0
        ' and 1 leaves a bare ORDER BY that the server rejects, which ends in an empty ds.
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
                sql = sql & "  ORDENFAMILIA, ORDENRUBRO   " & orden & " "
            Else
                sql = sql & "  NUMFAMILIA, NUMRUBRO " & orden & " "
            End If
        ElseIf cortefamilia = 0 And cortelinea = 1 And corterubro = 1 Then
            If tipo = 1 Then
                sql = sql & "  ORDENLINEA, ORDENRUBRO " & orden & " "
            Else
                sql = sql & "  NUMLINEA, NUMRUBRO " & orden & " "
            End If
        ElseIf cortefamilia = 0 And cortelinea = 1 And corterubro = 0 Then
            If tipo = 1 Then
                sql = sql & "  ORDENLINEA " & orden & " "
            Else
                sql = sql & " NUMLINEA " & orden & " "
            End If
        ElseIf cortefamilia = 0 And cortelinea = 0 And corterubro = 1 Then
            If tipo = 1 Then
                sql = sql & " ORDENRUBRO " & orden & " "
            Else
                sql = sql & "  NUMRUBRO " & orden & " "
            End If
        ElseIf cortefamilia = 0 And cortelinea = 0 And corterubro = 0 Then
            ' With every level off, both tipo branches sort by EMPRESA. The WHERE clause fixes
            ' P.CODEMPRESA to empCodigo, so EMPRESA is equal on every row and the order comes only
            ' from orden; with orden empty, the server may return rows in any order.
            If tipo = 1 Then
                sql = sql & " EMPRESA " & orden & " "
            Else
                sql = sql & " EMPRESA " & orden & " "
            End If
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
                ' Campo3 to Campo8 are filled or set to '' by the same flags as the sort, so only
                ' the active grouping levels carry a number and description.
                If cortefamilia = 1 And cortelinea = 1 And corterubro = 1 Then
                    row("Campo3") = dr("NUMFAMILIA")
                    row("Campo4") = dr("DESFAMILIA")
                    row("Campo5") = dr("NUMLINEA")
                    row("Campo6") = dr("DESLINEA")
                    row("Campo7") = dr("NUMRUBRO")
                    row("Campo8") = dr("DESRUBRO")
                ElseIf cortefamilia = 1 And cortelinea = 1 And corterubro = 0 Then
                    row("Campo3") = dr("NUMFAMILIA")
                    row("Campo4") = dr("DESFAMILIA")
                    row("Campo5") = dr("NUMLINEA")
                    row("Campo6") = dr("DESLINEA")
                    row("Campo7") = ""
                    row("Campo8") = ""
                ElseIf cortefamilia = 1 And cortelinea = 0 And corterubro = 0 Then
                    row("Campo3") = dr("NUMFAMILIA")
                    row("Campo4") = dr("DESFAMILIA")
                    row("Campo5") = ""
                    row("Campo6") = ""
                    row("Campo7") = ""
                    row("Campo8") = ""
                ElseIf cortefamilia = 1 And cortelinea = 0 And corterubro = 1 Then
                    row("Campo3") = dr("NUMFAMILIA")
                    row("Campo4") = dr("DESFAMILIA")
                    row("Campo5") = ""
                    row("Campo6") = ""
                    row("Campo7") = dr("NUMRUBRO")
                    row("Campo8") = dr("DESRUBRO")
                ElseIf cortefamilia = 0 And cortelinea = 1 And corterubro = 1 Then
                    row("Campo3") = ""
                    row("Campo4") = ""
                    row("Campo5") = dr("NUMLINEA")
                    row("Campo6") = dr("DESLINEA")
                    row("Campo7") = dr("NUMRUBRO")
                    row("Campo8") = dr("DESRUBRO")
                ElseIf cortefamilia = 0 And cortelinea = 1 And corterubro = 0 Then
                    row("Campo3") = ""
                    row("Campo4") = ""
                    row("Campo5") = dr("NUMLINEA")
                    row("Campo6") = dr("DESLINEA")
                    row("Campo7") = ""
                    row("Campo8") = ""
                ElseIf cortefamilia = 0 And cortelinea = 0 And corterubro = 1 Then
                    row("Campo3") = ""
                    row("Campo4") = ""
                    row("Campo5") = ""
                    row("Campo6") = ""
                    row("Campo7") = dr("NUMRUBRO")
                    row("Campo8") = dr("DESRUBRO")
                ElseIf cortefamilia = 0 And cortelinea = 0 And corterubro = 0 Then
                    row("Campo3") = ""
                    row("Campo4") = ""
                    row("Campo5") = ""
                    row("Campo6") = ""
                    row("Campo7") = ""
                    row("Campo8") = ""
                End If
                ' Sucursal number and name, entry date, currency number and quantity are set on
                ' every row, even though the sucursal plays no part in the ordering here.
                row("Campo9") = dr("NUMSUCURSAL")
                row("Campo10") = dr("SUCURSAL")
                row("Campo11") = dr("FECHAINGRESO")
                row("Campo12") = dr("NUMMONEDA")
                row("Numero1") = dr("CANTIDAD")
                'MONTOS
                If monedainforme = dr("CODMONEDA") Then
                    ' This branch runs when the product's CODMONEDA equals monedainforme: the
                    ' native cost goes to Numero2 unrounded, and only the total in Numero3 is
                    ' rounded to canDecimales.
                    If tipocosto = 1 Then
                        row("Numero2") = dr("COSTOPROMEDIO")
                        row("Numero3") = Math.Round(dr("TOTALCOSTOPROMEDIO"), canDecimales)
                    Else
                        row("Numero2") = dr("ULTIMOCOSTO")
                        row("Numero3") = Math.Round(dr("TOTALULTIMOCOSTO"), canDecimales)
                    End If
                Else
                    If tipocosto = 1 Then
                        ' With a different currency, cost × latest FACTORVENTA ÷ cotizacion is
                        ' rounded to canDecimales. For example, COSTOPP 5, CANTIDAD 4, FACTORVENTA
                        ' 30, cotizacion "15" and canDecimales 2 give Numero2 10 and Numero3 40. A
                        ' DBNull converted cost stays DBNull, and cotizacion is converted to a
                        ' number at run time for each row.
                        row("Numero2") = If(IsDBNull(dr("COSTOPROMEDIOINFORME")), CObj(DBNull.Value), Math.Round(dr("COSTOPROMEDIOINFORME") / cotizacion, canDecimales))
                        row("Numero3") = If(IsDBNull(dr("TOTALCOSTOPROMEDIOINFORME")), CObj(DBNull.Value), Math.Round(dr("TOTALCOSTOPROMEDIOINFORME") / cotizacion, canDecimales))
                    Else
                        row("Numero2") = If(IsDBNull(dr("ULTIMOCOSTOINFORME")), CObj(DBNull.Value), Math.Round(dr("ULTIMOCOSTOINFORME") / cotizacion, canDecimales))
                        row("Numero3") = If(IsDBNull(dr("TOTALULTIMOCOSTOINFORME")), CObj(DBNull.Value), Math.Round(dr("TOTALULTIMOCOSTOINFORME") / cotizacion, canDecimales))
                    End If
                End If
                ds.Tables("Detalle").Rows.Add(row)
            Loop
            ' Cabecera follows the per-sucursal layout: titulo and the corte flags in Numero1 to
            ' Numero4, filter texts in Campo1 to Campo12 and Campo25 to Campo30, and captions in
            ' Campo31 and Campo32 chosen by tipocosto.
            row = ds.Tables("Cabecera").NewRow
            row("Numero1") = titulo
            row("Numero2") = cortefamilia
            row("Numero3") = cortelinea
            row("Numero4") = corterubro
            row("Campo1") = empDescripcion
            row("Campo2") = familia
            row("Campo3") = linea
            row("Campo4") = rubro
            row("Campo5") = desdeproducto
            row("Campo6") = hastaproducto
            row("Campo7") = desdefamilia
            row("Campo8") = hastafamilia
            row("Campo9") = desdelinea
            row("Campo10") = hastalinea
            row("Campo11") = desderubro
            row("Campo12") = hastarubro
            row("Campo25") = desdefechaingreso
            row("Campo26") = hastafechaingreso
            row("Campo27") = desdesucursal
            row("Campo28") = hastasucursal
            row("Campo29") = monedadescripcion
            row("Campo30") = cotizacion
            If tipocosto = 1 Then
                row("Campo31") = "Costo Promedio"
                row("Campo32") = "Total"
            Else
                row("Campo31") = "Costo Unitario"
                row("Campo32") = "Total"
            End If
            ds.Tables("Cabecera").Rows.Add(row)
        Catch ex As Exception
            ' Errors show the exception text in a message box and leave ds empty for the caller.
            MsgBox(ex.ToString)
            ds.Clear()
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return ds
    End Function

#End Region

#Region " Proveedores "

    ''' <summary>
    ''' Lists the proveedores of empCodigo with contact data, zona and account plan. Filtering is
    ''' done entirely by condiciones; the desde/hasta arguments and titulo only go to the Cabecera
    ''' row. tipo 1 sorts by the zero-padded zona number and any other value by its raw text, and
    ''' orden adds further keys.
    ''' </summary>
    Public Function infRangoProveedores(ByVal desdeproveedor As String, ByVal hastaproveedor As String, ByVal desdefecha As String, ByVal hastafecha As String, ByVal desdezona As String, ByVal hastazona As String, ByVal titulo As Byte, ByVal condiciones As String, ByVal orden As String, ByVal tipo As Byte) As DataSet
        ds.Clear()
        sql = ""
        ' PROVEEDOR, ZONA, DNI and RUC are zero-padded to 5, 5, 10 and 10 characters so orden or
        ' condiciones can use them as numeric-like keys; a value longer than its width makes
        ' REPLICATE return NULL. ZONA and PLANCUENTAS are optional joins: ISNULL gives 0 for
        ' missing codes, '' for NUMZONA and DESZONA, and a single space for the plan columns,
        ' DIRECCION, EMAIL and WEB. TELEFONO, CELULAR, FAX and OBSERVACION are not wrapped and can
        ' reach Detalle as DBNull.
        sql = "SELECT REPLICATE('0',5-LEN(RTRIM(P.NUMPROVEEDOR)))+LTRIM(RTRIM(P.NUMPROVEEDOR)) AS PROVEEDOR, " & _
             "REPLICATE('0',5-LEN(RTRIM(Z.NUMZONA)))+LTRIM(RTRIM(Z.NUMZONA)) AS ZONA," & _
             "REPLICATE('0',10-LEN(RTRIM(P.NUMCEDULA)))+LTRIM(RTRIM(P.NUMCEDULA)) AS DNI," & _
             "REPLICATE('0',10-LEN(RTRIM(P.RUC)))+LTRIM(RTRIM(P.RUC)) AS RUC," & _
             "RTRIM(P.RUC) AS ORDENRUC," & _
             " CONVERT(DATETIME, P.FECGRA) AS ORDENFECHA," & _
             " P.CODPROVEEDOR AS CODPROVEEDOR," & _
             " RTRIM(P.NUMPROVEEDOR) AS ORNUMPROVEEDOR," & _
             " RTRIM(RTRIM(P.APELLIDO)+ ' '+RTRIM(P.NOMBRE)) AS DESPROVEEDOR," & _
             " RTRIM(P.NUMCEDULA) AS NUMCEDULA," & _
             " RTRIM(P.RUC) AS ORRUC," & _
             " ISNULL(RTRIM(P.DIRECCION), ' ') AS DIRECCION," & _
             " RTRIM(P.TELEFONO) AS TELEFONO," & _
             " RTRIM(P.CELULAR) AS CELULAR," & _
             " RTRIM(P.FAX) AS FAX," & _
             " ISNULL(RTRIM(P.EMAIL), ' ') AS EMAIL," & _
             " ISNULL(RTRIM(P.WEB), ' ') AS WEB," & _
             " ISNULL(Z.CODZONA, 0) AS CODZONA," & _
             " ISNULL(RTRIM(Z.NUMZONA), '') AS NUMZONA," & _
             " ISNULL(RTRIM(Z.DESZONA), '') AS DESZONA," & _
             " ISNULL(PC.CODPLANCUENTA, 0) AS CODPLANCUENTA," & _
             " ISNULL(RTRIM(PC.NUMPLANCUENTA), ' ') AS NUMPLANCUENTA," & _
             " ISNULL(RTRIM(PC.DESPLANCUENTA), ' ') AS DESPLANCUENTA," & _
             " CONVERT(VARCHAR(10), P.FECGRA, 103) AS FECHAGRA," & _
             " RTRIM(P.OBSERVACION) AS OBSERVACION" & _
             " FROM PROVEEDOR P LEFT OUTER JOIN ZONA Z ON P.CODZONA = Z.CODZONA" & _
             " LEFT OUTER JOIN PLANCUENTAS PC ON P.CODPLANCUENTA = PC.CODPLANCUENTA" & _
             " WHERE P.CODEMPRESA = " & Me.empCodigo & " " & condiciones & _
             " ORDER BY "

        ' A proveedor without zona has a NULL ZONA, because the padding is built from a missing
        ' NUMZONA, and an empty NUMZONA. In ascending order SQL Server places both ahead of any
        ' real zona, so such proveedores head the list for either tipo. orden follows the zona
        ' key, so a non-empty value must start with a comma or a direction. condiciones follows
        ' the company test, so it must be empty or begin with AND.
        If tipo = 1 Then
            sql = sql & " ZONA " & orden & " "
        Else
            sql = sql & " NUMZONA " & orden & " "
        End If

        Try
            ds.ReadXml(Me.direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            Do While dr.Read
                row = ds.Tables("Detalle").NewRow
                ' Campo1 is the unpadded proveedor number. DESPROVEEDOR joins apellido and nombre
                ' with a space, and the outer RTRIM removes that trailing space when nombre is
                ' blank. Campo6 holds the zona description and Campo16 its number.
                row("Campo1") = dr("ORNUMPROVEEDOR")
                row("Campo2") = dr("DESPROVEEDOR")
                row("Campo3") = dr("NUMCEDULA")
                row("Campo4") = dr("ORRUC")
                row("Campo5") = dr("DIRECCION")
                row("Campo6") = dr("DESZONA")
                row("Campo7") = dr("TELEFONO")
                row("Campo8") = dr("CELULAR")
                row("Campo9") = dr("FAX")
                row("Campo10") = dr("EMAIL")
                row("Campo11") = dr("WEB")
                row("Campo12") = dr("NUMPLANCUENTA")
                row("Campo13") = dr("DESPLANCUENTA")
                row("Campo14") = dr("OBSERVACION")
                row("Campo15") = dr("FECHAGRA")
                row("Campo16") = dr("NUMZONA")
                ds.Tables("Detalle").Rows.Add(row)
            Loop
            ' The Cabecera pairs are split across columns, with desde values in Campo2 to Campo4
            ' and hasta values in Campo5 to Campo7: proveedor uses Campo2 and Campo5, zona Campo3
            ' and Campo6, and fecha Campo4 and Campo7.
            row = ds.Tables("Cabecera").NewRow
            row("Numero1") = titulo
            row("Campo1") = empDescripcion
            row("Campo2") = desdeproveedor
            row("Campo5") = hastaproveedor
            row("Campo3") = desdezona
            row("Campo6") = hastazona
            row("Campo4") = desdefecha
            row("Campo7") = hastafecha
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

End Class
