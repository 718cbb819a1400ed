Imports System.Data.SqlClient
Imports BD.BaseDeDato
Imports Funcion.UtilCadena
Imports System.Drawing.Printing
Imports TxtMoneda

Partial Public Class Informes

#Region "Variables"

#End Region

#Region "Informes Customizados"

    Function InfFacturasAnuladas(ByVal DesdeFecha As String, ByVal HastaFecha As String, ByVal DesdeSucursal As String, ByVal HastaSucursal As String, ByVal DesdeNumero As String, ByVal HastaNumero As String, ByVal MonedaInforme As String, _
                  ByVal DesdeComprobante As String, ByVal HastaComprobante As String, ByVal CotizacionMonedaInf As String, ByVal codMoneda As Long, ByVal DesSuc1 As String, ByVal DesSuc2 As String, ByVal DesComprobante1 As String, _
                  ByVal DesComprobante2 As String, ByVal candecimales As Integer, ByVal desdevendedor As String, ByVal hastavendedor As String, Optional ByVal condiciones As String = "") As DataSet

        ' Empties the shared ds, which InfPresupuestosAnulados also fills, so rows left by an
        ' earlier report do not pile up under this one.
        ds.Clear()
        ' condiciones is pasted right after V.ESTADO = 1, so it must be empty or begin with AND,
        ' and it may use the aliases S, TC, CL, V and VE. The inner join to VENDEDOR drops sales
        ' whose CODVENDEDOR has no vendor row. Each *INFORME column is the stored amount times
        ' COTIZACION1. TOTALFACTURA is exenta + gravada + IVA minus discount, e.g. 100 + 200 + 20
        ' - 10 = 310. FECHAVENTA comes back as dd/mm/yyyy text (style 103).
        sql = "SELECT V.NUMVENTA AS NUMFACTURA, RTRIM(TC.NUMTIPOCOMPRO)AS NUMCOMPROBANTE, V.CODMONEDA AS CODMONEDA, " & _
        "RTRIM(TC.DESCOMPROBANTE)AS TIPOCOMPROBANTE, ISNULL(V.PORCENTAJEDESCUENTO, 0) AS PORCENTAJEDESCUENTO, RTRIM(S.NUMSUCURSAL)AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS SUCURSAL, " & _
        "CONVERT(VARCHAR(10), V.FECHAVENTA, 103) AS FECHAVENTA, V.TOTALEXENTA AS TOTALEXENTA, " & _
        "(V.TOTALEXENTA * V.COTIZACION1)AS TOTALEXENTAINFORME, V.TOTALGRAVADA AS TOTALGRAVADA, " & _
        "(V.TOTALGRAVADA * V.COTIZACION1)AS TOTALGRAVADAINFORME, V.TOTALIVA AS TOTALIVA, (V.TOTALIVA * V.COTIZACION1) AS TOTALIVAINFORME, " & _
        "(RTRIM(CL.APELLIDO) + ', ' + RTRIM(CL.NOMBRE))AS CLIENTE, V.TOTALDESCUENTO AS IMPORTEDESCUENTO, (V.TOTALDESCUENTO * V.COTIZACION1) AS IMPORTEDESCUENTOINFORME, V.TOTALEXENTA + V.TOTALGRAVADA + V.TOTALIVA - V.TOTALDESCUENTO AS TOTALFACTURA, " & _
        "(((V.TOTALEXENTA * V.COTIZACION1) + (V.TOTALGRAVADA * V.COTIZACION1) + (V.TOTALIVA * V.COTIZACION1))- ((V.TOTALDESCUENTO * V.COTIZACION1))) " & _
        "AS TOTALFACTURAINFORME " & _
        "FROM SUCURSAL S, TIPOCOMPROBANTE TC, CLIENTES CL, VENTAS V, VENDEDOR VE " & _
        "WHERE V.CODEMPRESA = " & empCodigo & " AND V.CODSUCURSAL = S.CODSUCURSAL AND V.CODCOMPROBANTE = TC.CODCOMPROBANTE AND " & _
        "V.CODVENDEDOR = VE.CODVENDEDOR AND V.CODCLIENTE = CL.CODCLIENTE " & _
        "AND V.ESTADO = 1 " & condiciones & " "
        ' V.FECHAVENTA is qualified, so the sort uses the real date column. Sorting by the
        ' dd/mm/yyyy text alias of the same name would order by day first.
        sql = sql & " ORDER BY NUMSUCURSAL, V.FECHAVENTA, NUMTIPOCOMPRO "

        Try
            'Llenar el DataSet vacio con la estructura de la tabla del informe
            ds.ReadXml(direccion)

            'Abrir conexion
            ser.Abrir(sqlc)

            'Llena el DataReader con la consulta al servidor
            cmd.Connection = sqlc
            cmd.CommandText = sql

            ' dr stays open on sqlc for the whole loop, so nothing else can run on that connection
            ' until the inner Finally closes it.
            dr = cmd.ExecuteReader()

            'Filtra el DataReader en el DataSet
            Try
                While dr.Read
                    row = ds.Tables("Detalle").NewRow

                    ' The Campo/Numero names are the generic columns of the schema loaded from
                    ' direccion; the sale data is spread over them by this fixed mapping.
                    row.Item("Campo6") = dr("NUMFACTURA")
                    row.Item("Campo1") = dr("NUMSUCURSAL")
                    row.Item("Campo5") = dr("CLIENTE")
                    row.Item("Campo3") = dr("NUMCOMPROBANTE")
                    row.Item("Campo4") = dr("TIPOCOMPROBANTE")
                    row.Item("Campo7") = dr("SUCURSAL")

                    row.Item("Campo2") = dr("FECHAVENTA")

                    ' If the sale is already in the report currency, the stored amounts are copied
                    ' unchanged.
                    If codMoneda = dr("CODMONEDA") Then
                        row.Item("Numero1") = dr("TOTALEXENTA")
                        row.Item("Numero2") = dr("TOTALGRAVADA")
                        row.Item("Numero3") = dr("TOTALIVA")
                        row.Item("Numero4") = dr("TOTALFACTURA")

                        row.Item("Numero9") = dr("IMPORTEDESCUENTO")
                    Else
                        ' If the sale is in another currency, the query has already multiplied the
                        ' amount by COTIZACION1, and dividing by the report rate converts it. For
                        ' example, exenta 100 with COTIZACION1 7000 and CotizacionMonedaInf 5000
                        ' gives 100 * 7000 / 5000 = 140. CotizacionMonedaInf arrives as text and
                        ' is converted at run time; text that is not a number raises an error
                        ' handled by the inner Catch.
                        row.Item("Numero1") = dr("TOTALEXENTAINFORME") / CotizacionMonedaInf
                        row.Item("Numero2") = dr("TOTALGRAVADAINFORME") / CotizacionMonedaInf
                        row.Item("Numero3") = dr("TOTALIVAINFORME") / CotizacionMonedaInf
                        row.Item("Numero4") = dr("TOTALFACTURAINFORME") / CotizacionMonedaInf

                        row.Item("Numero9") = dr("IMPORTEDESCUENTOINFORME") / CotizacionMonedaInf
                    End If

                    ' The discount percentage is never converted, and ISNULL in the query turns a
                    ' missing value into 0.
                    row.Item("Numero7") = dr("PORCENTAJEDESCUENTO")

                    ds.Tables("Detalle").Rows.Add(row)
                End While

                ' The single header row is added after the loop, so it exists even when no sale
                ' matched; the report then has a header and no detail. Each range label joins the
                ' trimmed code and description with one space.
                row = ds.Tables("Cabecera").NewRow
                row.Item("Campo1") = empDescripcion
                row.Item("Campo2") = RTrim(DesdeSucursal) & " " & RTrim(DesSuc1)
                row.Item("Campo3") = RTrim(HastaSucursal) & " " & RTrim(DesSuc2)
                row.Item("Campo4") = DesdeNumero
                row.Item("Campo5") = HastaNumero
                row.Item("Campo6") = RTrim(DesdeComprobante) & " " & RTrim(DesComprobante1)
                row.Item("Campo7") = RTrim(HastaComprobante) & " " & RTrim(DesComprobante2)
                row.Item("Campo8") = DesdeFecha
                row.Item("Campo11") = HastaFecha
                row.Item("Campo12") = desdevendedor
                row.Item("Campo13") = hastavendedor
                row.Item("Campo9") = MonedaInforme
                ds.Tables("Cabecera").Rows.Add(row)

            Catch ex As Exception ' Para capturar error interno
                ' Clearing drops the detail rows already added, so a failed read returns an empty
                ' dataset rather than a partial one.
                MsgBox("Error" & vbCrLf & ex.Message)
                ds.Clear()
            Finally
                ' The reader is closed before the connection. ser.Cerrar runs here and again in
                ' the outer Finally, which also runs when ReadXml, Abrir or ExecuteReader fail
                ' before the reader exists.
                dr.Close()
                sqlc.Close()
                ser.Cerrar(sqlc)
            End Try

        Catch ex As Exception ' Para capturar error externo
            ' This catches failures in ReadXml, in opening the connection or in executing the
            ' query. As with the inner handler, the user sees a message box and the caller gets an
            ' empty dataset.
            MsgBox("Error" & vbCrLf & ex.Message)
            ds.Clear()
        Finally
            ser.Cerrar(sqlc)
        End Try

        ' The returned object is the shared ds field itself, which the next report call in this
        ' class clears when it starts.
        Return ds
    End Function
    ''' <summary>
    ''' Same flow as InfFacturasAnuladas, applied to PRESUPUESTOVENTAS rows with ESTADO = 1. The
    ''' budget number goes to Campo6 and its date to Campo2, while the currency rule, the header row
    ''' and the error handling are identical. The Desde/Hasta arguments only label the header; rows
    ''' are narrowed by empCodigo, ESTADO and condiciones.
    ''' </summary>
    Function InfPresupuestosAnulados(ByVal DesdeFecha As String, ByVal HastaFecha As String, ByVal DesdeSucursal As String, ByVal HastaSucursal As String, ByVal DesdeNumero As String, ByVal HastaNumero As String, ByVal MonedaInforme As String, _
             ByVal DesdeComprobante As String, ByVal HastaComprobante As String, ByVal CotizacionMonedaInf As String, ByVal codMoneda As Long, ByVal DesSuc1 As String, ByVal DesSuc2 As String, ByVal DesComprobante1 As String, _
             ByVal DesComprobante2 As String, ByVal candecimales As Integer, ByVal desdevendedor As String, ByVal hastavendedor As String, Optional ByVal condiciones As String = "") As DataSet

        ds.Clear()
        ' condiciones follows PV.ESTADO = 1 and must be empty or start with AND. The totals keep
        ' the same aliases as the sales query, TOTALFACTURA included, so the copy loop reads the
        ' same column names.
        sql = "SELECT PV.NUMPRESUPUESTO AS NUMPRESUPUESTO, RTRIM(TC.NUMTIPOCOMPRO)AS NUMCOMPROBANTE, PV.CODMONEDA AS CODMONEDA, " & _
        "RTRIM(TC.DESCOMPROBANTE)AS TIPOCOMPROBANTE, ISNULL(PV.PORCENTAJEDESCUENTO, 0) AS PORCENTAJEDESCUENTO, RTRIM(S.NUMSUCURSAL)AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS SUCURSAL, " & _
        "CONVERT(VARCHAR(10), PV.FECHAPRESUPUESTO, 103) AS FECHAPRESUPUESTO, PV.TOTALEXENTA AS TOTALEXENTA, " & _
        "(PV.TOTALEXENTA * PV.COTIZACION1)AS TOTALEXENTAINFORME, PV.TOTALGRAVADA AS TOTALGRAVADA, " & _
        "(PV.TOTALGRAVADA * PV.COTIZACION1)AS TOTALGRAVADAINFORME, PV.TOTALIVA AS TOTALIVA, (PV.TOTALIVA * PV.COTIZACION1) AS TOTALIVAINFORME, " & _
        "(RTRIM(CL.APELLIDO) + ', ' + RTRIM(CL.NOMBRE))AS CLIENTE, PV.TOTALDESCUENTO AS IMPORTEDESCUENTO, (PV.TOTALDESCUENTO * PV.COTIZACION1) AS IMPORTEDESCUENTOINFORME, PV.TOTALEXENTA + PV.TOTALGRAVADA + PV.TOTALIVA - PV.TOTALDESCUENTO AS TOTALFACTURA, " & _
        "(((PV.TOTALEXENTA * PV.COTIZACION1) + (PV.TOTALGRAVADA * PV.COTIZACION1) + (PV.TOTALIVA * PV.COTIZACION1))- ((PV.TOTALDESCUENTO * PV.COTIZACION1))) " & _
        "AS TOTALFACTURAINFORME " & _
        "FROM SUCURSAL S, TIPOCOMPROBANTE TC, CLIENTES CL, PRESUPUESTOVENTAS PV, VENDEDOR VE " & _
        "WHERE PV.CODEMPRESA = " & empCodigo & " AND PV.CODSUCURSAL = S.CODSUCURSAL AND PV.CODCOMPROBANTE = TC.CODCOMPROBANTE AND " & _
        "PV.CODVENDEDOR = VE.CODVENDEDOR AND PV.CODCLIENTE = CL.CODCLIENTE " & _
        "AND PV.ESTADO = 1 " & condiciones & " "
        ' Qualifying PV.FECHAPRESUPUESTO makes the sort use the date itself, not the dd/mm/yyyy
        ' text alias.
        sql = sql & " ORDER BY NUMSUCURSAL, PV.FECHAPRESUPUESTO, NUMTIPOCOMPRO "

        Try
            'Llenar el DataSet vacio con la estructura de la tabla del informe
            ds.ReadXml(direccion)

            'Abrir conexion
            ser.Abrir(sqlc)

            'Llena el DataReader con la consulta al servidor
            cmd.Connection = sqlc
            cmd.CommandText = sql

            dr = cmd.ExecuteReader()

            'Filtra el DataReader en el DataSet
            Try
                While dr.Read
                    row = ds.Tables("Detalle").NewRow

                    row.Item("Campo6") = dr("NUMPRESUPUESTO")
                    row.Item("Campo1") = dr("NUMSUCURSAL")
                    row.Item("Campo5") = dr("CLIENTE")
                    row.Item("Campo3") = dr("NUMCOMPROBANTE")
                    row.Item("Campo4") = dr("TIPOCOMPROBANTE")
                    row.Item("Campo7") = dr("SUCURSAL")

                    row.Item("Campo2") = dr("FECHAPRESUPUESTO")

                    ' CODMONEDA equal to the report currency keeps the stored amounts; any other
                    ' currency goes through the conversion branch.
                    If codMoneda = dr("CODMONEDA") Then
                        row.Item("Numero1") = dr("TOTALEXENTA")
                        row.Item("Numero2") = dr("TOTALGRAVADA")
                        row.Item("Numero3") = dr("TOTALIVA")
                        row.Item("Numero4") = dr("TOTALFACTURA")

                        row.Item("Numero9") = dr("IMPORTEDESCUENTO")
                    Else
                        ' Each amount is multiplied by COTIZACION1 and divided by the report rate.
                        ' For example, 50 at 7000 with a report rate of 7000 stays 50.
                        row.Item("Numero1") = dr("TOTALEXENTAINFORME") / CotizacionMonedaInf
                        row.Item("Numero2") = dr("TOTALGRAVADAINFORME") / CotizacionMonedaInf
                        row.Item("Numero3") = dr("TOTALIVAINFORME") / CotizacionMonedaInf
                        row.Item("Numero4") = dr("TOTALFACTURAINFORME") / CotizacionMonedaInf

                        row.Item("Numero9") = dr("IMPORTEDESCUENTOINFORME") / CotizacionMonedaInf
                    End If

                    row.Item("Numero7") = dr("PORCENTAJEDESCUENTO")

                    ds.Tables("Detalle").Rows.Add(row)
                End While

                ' The header row is added even when no budget matched the filters.
                row = ds.Tables("Cabecera").NewRow
                row.Item("Campo1") = empDescripcion
                row.Item("Campo2") = RTrim(DesdeSucursal) & " " & RTrim(DesSuc1)
                row.Item("Campo3") = RTrim(HastaSucursal) & " " & RTrim(DesSuc2)
                row.Item("Campo4") = DesdeNumero
                row.Item("Campo5") = HastaNumero
                row.Item("Campo6") = RTrim(DesdeComprobante) & " " & RTrim(DesComprobante1)
                row.Item("Campo7") = RTrim(HastaComprobante) & " " & RTrim(DesComprobante2)
                row.Item("Campo8") = DesdeFecha
                row.Item("Campo11") = HastaFecha
                row.Item("Campo12") = desdevendedor
                row.Item("Campo13") = hastavendedor
                row.Item("Campo9") = MonedaInforme
                ds.Tables("Cabecera").Rows.Add(row)

            Catch ex As Exception ' Para capturar error interno
                ' Clearing here discards the detail rows added before the failure.
                MsgBox("Error" & vbCrLf & ex.Message)
                ds.Clear()
            Finally
                dr.Close()
                sqlc.Close()
                ser.Cerrar(sqlc)
            End Try

        Catch ex As Exception ' Para capturar error externo
            MsgBox("Error" & vbCrLf & ex.Message)
            ds.Clear()
        Finally
            ser.Cerrar(sqlc)
        End Try

        Return ds
    End Function

#End Region

End Class
