Imports System.Data.SqlClient
Partial Public Class Informes

    ' --------------------- Informes Gestion Clientes ----------------------'

    '      *******************   Funcion de barras  *******************     '
    Public Function infResumenVentasIVARECALCULADO(ByVal Direccion As String, ByVal EmpCodigo As Long, ByVal EmpDescripcion As String, ByVal desdeSucursal As String,
                                    ByVal hastaSucursal As String, ByVal desdeCliente As String, ByVal hastaCliente As String, ByVal desdeFecha As String,
                                    ByVal hastaFecha As String, ByVal desdeMoneda As String, ByVal hastaMoneda As String, ByVal codMoneda As Long, ByVal MonedaInforme As String,
                                    ByVal desMonedaInforme As String, ByVal CotizacionMonedaInf As Decimal, ByVal decimalMonedaInf As Integer, ByVal condiciones As String,
                                    ByVal desdeComprobante As String, ByVal hastaComprobante As String, ByVal compra As Byte) As DataSet

        ' Builds a VAT sales summary with one Detalle row per sale in state 0. The exempt, 5% and
        ' 10% taxable and VAT amounts are summed from DBO.FNDETALLEVENTA for that sale. The
        ' EmpCodigo and Direccion parameters are used instead of the class fields of the same
        ' name, because Visual Basic names are case-insensitive. condiciones follows the company
        ' code with no space, so it must start with a space and a connector.
        ds.Clear()
        sql = ""
        ' FECHAORDEN keeps the sale date as a datetime so ORDER BY sorts chronologically. Sorting
        ' the dd/mm/yyyy text would put 02/03/2024 before 15/01/2024.
        sql = " SELECT V.CODVENTA AS CODVENTA, CONVERT(VARCHAR(10), V.FECHAVENTA, 103) AS FECHAVENTA, " &
              "  CAST(V.FECHAVENTA AS DATETIME) AS FECHAORDEN, " &
              "  (CASE V.MODALIDADPAGO WHEN 0 THEN 'CONTADO' ELSE 'CREDITO' END) AS MODALIDAD, " &
              "  RTRIM(V.NUMVENTA) AS NUMERO, " &
              " M.CODMONEDA AS CODMONEDA, RTRIM(M.NUMMONEDA) AS NUMMONEDA, RTRIM(M.DESMONEDA) AS DESMONEDA, V.COTIZACION1 AS COTIZACION, " &
              "  RTRIM(TC.NUMTIPOCOMPRO) AS NUMCOMPROBANTE, ISNULL(RTRIM(TC.DESCOMPROBANTE),'') AS DESCOMPROBANTE, " &
              " (V.TOTALEXENTA + V.TOTALGRAVADA + V.TOTALIVA - V.TOTALDESCUENTO) AS TOTALFACTURA, " &
              " RTRIM(CL.NUMCLIENTE) AS NUMCLIENTE, LTRIM(RTRIM(CL.APELLIDO) + ' ' + RTRIM(CL.NOMBRE)) AS CLIENTE, " &
              " ISNULL(RTRIM(CL.RUC),'') AS RUC " &
              " FROM VENTAS V INNER JOIN SUCURSAL S ON V.CODSUCURSAL = S.CODSUCURSAL  " &
              " INNER JOIN CLIENTES CL ON V.CODCLIENTE = CL.CODCLIENTE  " &
              " /* INNER JOIN ZONA Z ON CL.CODZONA = Z.CODZONA */  " &
              " INNER JOIN TIPOCOMPROBANTE TC ON V.CODCOMPROBANTE = TC.CODCOMPROBANTE  " &
              " INNER JOIN MONEDA M ON V.CODMONEDA = M.CODMONEDA  " &
              " /* INNER JOIN VENTASDETALLE VD ON V.CODVENTA = VD.CODVENTA */" &
              "  /* INNER JOIN IVA I ON VD.IVA = I.PORCENTAJEIVA */ " &
              " WHERE V.ESTADO = 0 " &
              " AND V.CODEMPRESA = " & EmpCodigo & condiciones &
              " ORDER BY FECHAORDEN, NUMERO "


        Try
            ds.ReadXml(Direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            ' The sale headers are buffered into a DataTable first because the same connection and
            ' command run a second query for each sale. An open SqlDataReader would block another
            ' command on that connection.
            Dim dtVenta As New DataTable("VENTA")
            da = New SqlDataAdapter(cmd)
            da.Fill(dtVenta)
            Dim NumVenta As String = ""
            ' Each sale's CODVENTA is placed directly into the function call text, so it must be
            ' numeric.
            For i = 0 To dtVenta.Rows.Count - 1
                NumVenta = dtVenta.Rows(i)("CODVENTA")

                sql = ""
                ' Grouping by CODVENTA collapses the function's lines into one row of sums. If the
                ' function returns no lines, no row comes back and the amounts below are never
                ' set.
                sql = "SELECT SUM(EXENTA) AS EXENTA, SUM(GRAVADA5) AS GRAVADA5, SUM(GRAVADA10) AS GRAVADA10, SUM(IVA5) AS IVA5, SUM(IVA10) AS IVA10 " &
                        " FROM DBO.FNDETALLEVENTA(" & NumVenta & " ) " &
                        "GROUP BY CODVENTA "
                cmd.Connection = sqlc
                cmd.CommandText = sql

                dr = cmd.ExecuteReader
                row = ds.Tables("Detalle").NewRow

                row("Campo3") = dtVenta.Rows(i)("NUMCLIENTE")
                row("Campo4") = dtVenta.Rows(i)("CLIENTE")
                row("Campo7") = dtVenta.Rows(i)("CODVENTA")
                row("Campo8") = dtVenta.Rows(i)("NUMCOMPROBANTE") + " - " + dtVenta.Rows(i)("DESCOMPROBANTE")
                row("Campo9") = dtVenta.Rows(i)("NUMERO")
                row("Campo10") = dtVenta.Rows(i)("FECHAVENTA")
                row("Campo11") = dtVenta.Rows(i)("RUC")
                row("Numero7") = 2

                ' Amounts are copied as-is when the sale is already in the report currency.
                ' Otherwise each becomes amount × the sale's rate / CotizacionMonedaInf, rounded
                ' to decimalMonedaInf. For example, 1000 at rate 1, shown at rate 7000 with 2
                ' decimals, is 0.14.
                While dr.Read
                    If codMoneda = dtVenta.Rows(i)("CODMONEDA") Then
                        row("Numero1") = dr("EXENTA")
                        row("Numero2") = dr("GRAVADA10")
                        row("Numero5") = dr("GRAVADA5")
                        row("Numero4") = dr("IVA10")
                        row("Numero3") = dr("IVA5")
                        row("Numero6") = dr("GRAVADA10") + dr("GRAVADA5") + dr("IVA10") + dr("IVA5") + dr("EXENTA")
                    Else
                        row("Numero1") = Math.Round(dr("EXENTA") * dtVenta.Rows(i)("COTIZACION") / CotizacionMonedaInf, decimalMonedaInf)
                        row("Numero2") = Math.Round(dr("GRAVADA10") * dtVenta.Rows(i)("COTIZACION") / CotizacionMonedaInf, decimalMonedaInf)
                        row("Numero5") = Math.Round(dr("GRAVADA5") * dtVenta.Rows(i)("COTIZACION") / CotizacionMonedaInf, decimalMonedaInf)
                        row("Numero4") = Math.Round(dr("IVA10") * dtVenta.Rows(i)("COTIZACION") / CotizacionMonedaInf, decimalMonedaInf)
                        row("Numero3") = Math.Round(dr("IVA5") * dtVenta.Rows(i)("COTIZACION") / CotizacionMonedaInf, decimalMonedaInf)
                        ' The converted total is rounded from the unrounded sum, so it can differ
                        ' by one unit in the last decimal from the sum of the five rounded parts.
                        row("Numero6") = Math.Round((dr("GRAVADA10") + dr("GRAVADA5") + dr("IVA10") + dr("IVA5") + dr("EXENTA")) * dtVenta.Rows(i)("COTIZACION") / CotizacionMonedaInf, decimalMonedaInf)
                    End If
                End While

                ' The reader must be closed before the next sale's ExecuteReader on the shared
                ' command.
                dr.Close()
                ds.Tables("Detalle").Rows.Add(row)
            Next

            row = ds.Tables("Cabecera").NewRow
            row("Campo1") = EmpDescripcion
            row("Campo2") = desdeSucursal
            row("Campo3") = hastaSucursal
            row("Campo4") = desdeFecha
            row("Campo5") = hastaFecha
            row("Campo6") = desdeComprobante
            row("Campo7") = hastaComprobante
            row("Campo8") = desdeCliente
            row("Campo9") = hastaCliente
            row("Campo10") = desdeMoneda
            row("Campo11") = hastaMoneda
            row("Campo12") = desMonedaInforme
            Select Case compra
                Case 0
                    row("Campo14") = "TODOS"
                Case 1
                    row("Campo14") = "CONTADO"
                Case 2
                    row("Campo14") = "CRÉDITO"
            End Select

            ds.Tables("Cabecera").Rows.Add(row)


        Catch ex As System.Exception
            ' Any failure, including one in a per-sale query, empties ds, so no partial report is
            ' returned.
            MsgBox(ex.ToString())
            ds.Clear()

        Finally
            ser.Cerrar(sqlc)
        End Try

        Return ds
    End Function


    ''' <summary>
    ''' Encodes temp as a Code 128 character string: the text is framed by fixed start and stop
    ''' characters, with a check character placed before the stop. Each character's value is its
    ''' code minus 32. The checksum starts from the start character's value and adds value ×
    ''' position, and the check character is (sum mod 103) + 32. For example, "AB" adds 33×1 + 34×2
    ''' = 101 to the start value.
    ''' </summary>
    Public Function bar128(ByVal temp As String)
        lcStart = Chr(136) : lcStop = Chr(138)
        lnCheckSum = Asc(lcStart) - 32
        lcRet = temp
        lnLong = Len(lcRet)

        For lnI = 1 To lnLong
            lnAsc = Asc(Mid(lcRet, lnI, 1)) - 32

            ' A character whose value falls outside 0 to 99 (codes below 32 or above 131) is
            ' replaced by a space, which has value 0, so the checksum matches the text actually
            ' encoded.
            If Not (lnAsc >= 0 And lnAsc <= 99) Then
                lcRet = Left(lcRet, lnI - 1) & " " & Mid(lcRet, lnI + 1)
                lnAsc = Asc(Mid(lcRet, lnI, 1)) - 32
            End If
            lnCheckSum = lnCheckSum + (lnAsc * lnI)
        Next
        aa = lnCheckSum Mod 103
        aa = aa + 32
        lcCheck = Chr(aa)
        lcRet = lcStart + lcRet + lcCheck + lcStop
        ' The remapping of space, Chr(127) and Chr(128) runs after the checksum, so the check
        ' value is based on the unmapped codes. The remapping also applies to the check character
        ' when it lands on one of them.
        lcRet = Replace(lcRet, " ", Chr(232))
        lcRet = Replace(lcRet, Chr(127), Chr(192))
        lcRet = Replace(lcRet, Chr(128), Chr(193))
        Return lcRet
    End Function

    ''' <summary>
    ''' Expands a detail table into barcode labels: each row yields CANTIDAD identical Detalle rows,
    ''' so a count of 3 gives three labels and a count of zero or less gives none. detdetalle must
    ''' contain the DESCRIPCION, CODIGO, Precio and CANTIDAD columns. Unlike the report methods,
    ''' this fills a new local DataSet, so later calls do not clear the result.
    ''' </summary>
    Public Function ImpEtiqueta(ByVal detdetalle As DataTable, ByVal Telefono As String) As DataSet

        Dim dsEtiqueta As New DataSet
        dsEtiqueta.ReadXml(direccion)
        Dim row As DataRow
        Dim conta As Long
        Dim codBarras As String
        Dim descripcion As String
        Dim cantidad As Long
        Dim fila As Long
        Dim importeiva5, importeiva10 As Decimal
        Try
            conta = 0
            If detdetalle.Rows.Count > 0 Then

                For fila = 0 To detdetalle.Rows.Count - 1
                    cantidad = detdetalle.Rows(fila)("CANTIDAD")
                    For c As Long = 1 To cantidad
                        row = dsEtiqueta.Tables("Detalle").NewRow
                        descripcion = detdetalle.Rows(fila)("DESCRIPCION")

                        ' Only descriptions longer than 56 characters after trimming are cut. The
                        ' cut keeps the first 56 characters of the untrimmed text, leading spaces
                        ' included.
                        If descripcion.Trim().Length() > 56 Then
                            descripcion = descripcion.Substring(0, 56)
                        End If
                        row("Campo1") = descripcion
                        row("Campo6") = RTrim(detdetalle.Rows(fila)("CODIGO")) + " - Prec " + RTrim(detdetalle.Rows(fila)("Precio"))
                        row("Campo7") = Telefono
                        ' The barcode is built from the code with trailing spaces removed, so
                        ' padded database codes add no spaces to the checksum.
                        codBarras = RTrim(detdetalle.Rows(fila)("CODIGO"))
                        codBarras = bar128(codBarras)
                        row("Campo4") = codBarras
                        dsEtiqueta.Tables("Detalle").Rows.Add(row)
                    Next
                    conta = conta + 1
                Next
            End If
            ' A Cabecera row is always added, even when detdetalle is empty, so the report always
            ' has its single header.
            row = dsEtiqueta.Tables("Cabecera").NewRow
            dsEtiqueta.Tables("Cabecera").Rows.Add(row)

        Catch ex As System.Exception
            MsgBox(ex.ToString())
            dsEtiqueta.Clear()
        Finally
            cnn.Close()
        End Try
        Return dsEtiqueta
    End Function
    ''' <summary>
    ''' Performs the same label expansion as ImpEtiqueta for purchase lines, except that Campo6
    ''' shows only the code with no price, so detCompra needs no Precio column.
    ''' </summary>
    Public Function ImpEtiquetaCompra(ByVal detCompra As DataTable, ByVal Telefono As String) As DataSet

        Dim dsEtiqueta As New DataSet
        dsEtiqueta.ReadXml(direccion)
        Dim row As DataRow
        Dim conta As Long
        Dim codBarras As String
        Dim descripcion As String
        Dim cantidad As Long
        Dim fila As Long
        Dim importeiva5, importeiva10 As Decimal
        Try
            conta = 0
            If detCompra.Rows.Count > 0 Then

                For fila = 0 To detCompra.Rows.Count - 1
                    cantidad = detCompra.Rows(fila)("CANTIDAD")
                    For c As Long = 1 To cantidad
                        row = dsEtiqueta.Tables("Detalle").NewRow
                        descripcion = detCompra.Rows(fila)("DESCRIPCION")

                        If descripcion.Trim().Length() > 56 Then
                            descripcion = descripcion.Substring(0, 56)
                        End If
                        row("Campo1") = descripcion
                        row("Campo6") = RTrim(detCompra.Rows(fila)("CODIGO"))
                        row("Campo7") = Telefono
                        codBarras = RTrim(detCompra.Rows(fila)("CODIGO"))
                        codBarras = bar128(codBarras)
                        row("Campo4") = codBarras
                        dsEtiqueta.Tables("Detalle").Rows.Add(row)
                    Next
                    conta = conta + 1
                Next
            End If
            row = dsEtiqueta.Tables("Cabecera").NewRow
            dsEtiqueta.Tables("Cabecera").Rows.Add(row)

        Catch ex As System.Exception
            MsgBox(ex.ToString())
            dsEtiqueta.Clear()
        Finally
            cnn.Close()
        End Try
        Return dsEtiqueta
    End Function

End Class
