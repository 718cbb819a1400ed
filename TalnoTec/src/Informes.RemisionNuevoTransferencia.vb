' Builds the datasets for printing delivery notes (remisiones): one function for notes tied to a
' sale or budget, one for notes tied to a transfer between branches. Each function loads a report
' layout from an XML file, fills its Cabecera table from a SqlDataReader over a header query, then
' fills Detalle from a SqlDataAdapter over a line query. Both share the class fields cnn, sql, cmd
' and dar. The header reader must be closed before the detail adapter uses the same connection,
' and the connection is closed in the detail step's Finally. Errors are shown in a message box and
' clear the dataset instead of being rethrown.
Imports System.Data.SqlClient
Imports BD.ABD
Imports System.String


Partial Public Class Informes


#Region "REMISION E IMPRESION "
    ''' <summary>
    ''' Returns the print dataset for a sale-linked delivery note, chosen by company, note number,
    ''' delivery date and, when given, voucher type number; Direccion is the path of the XML file
    ''' that supplies the Cabecera and Detalle tables.
    ''' </summary>
    Public Function impremisionnuevo(ByVal Direccion As String, ByVal EmpCodigo As Long, ByVal EmpDescripcion As String, ByVal NumRemision As String, ByVal num_comprobante As String, ByVal codcomprobante As Long, ByVal fechaRemision As String, ByVal codremision As Long) As DataSet

        Dim ds As New DataSet
        Dim dr As DataRow

        'CREACION DE LA CONEXION A LA BASE DE DATOS 
        Dim BD As New BD.ABD()
        ' The connection opened here is held in cnn across both queries and is closed by BD.Cerrar
        ' at the end of the detail step.
        cnn = BD.Abrir

        'realizando una consulta para obtener la informacion enviada por la interface 
        sql = ""
        ' Inner joins on SUCURSAL, CLIENTES and EMPRESA leave out notes lacking any of them, while
        ' the other left joins turn missing sale, budget, vehicle, driver or location data into ''
        ' or 0 via ISNULL. Style 103 gives dd/mm/yyyy; FECGRA uses style 108 cut to varchar(5),
        ' leaving hh:mm. RUCCLIENTE falls back to NUMCEDULA when RUC is null or empty.
        sql = " select VE.CODREMISION, ISNULL(VE.CODVENTA,0) AS CODVENTA,
/* SE COMENTA LO DE TINTOMETRICO YA QUE ES REFERENCIA A PELRATEC 
 isnull((Select MAX(T.CODVENTA) AS COD FROM  TINTOMETRICO T WHERE VE.CODVENTA = T.CODVENTA ), 0) as CODTINTO, */
 VE.NUMREMISION as NUMREMISION,VE.OBSERVACION AS MOTIVO, 
 convert(varchar(10), VE.FECHAENTREGA, 103) as FECHAREMISION, 
 convert(varchar(5), VE.FECGRA, 108) as FECGRA, 
 convert(varchar(10), VE.FECHATERMINO, 103) as FECHATERMINO, 
 Ve.CODCLIENTE, rtrim(C.NOMBRE) + ' ' + rtrim(C.APELLIDO) as CLIENTE, 
 case when C.RUC is null then rtrim(C.NUMCEDULA) 
 when C.RUC = '' then rtrim(C.NUMCEDULA) else rtrim(C.RUC) end as RUCCLIENTE, 
 isnull(rtrim(SU.DIRECCION), '') as DIRECCIONPARTIDA, 
 isnull(rtrim(C1.NUMCIUDAD), '') as NUMCIUDADPARTIDA, 
 isnull(rtrim(C1.DESCIUDAD), '') as DESCIUDADPARTIDA, 
 isnull(rtrim(D1.NUMDEPARTAMENTO), '') as NUMDPTOPARTIDA, 
 isnull(rtrim(D1.DESDEPARTAMENTO), '') as DESDPTOPARTIDA, 
 /*isnull(rtrim(E.DIRECCION), '') as DIRECCIONPARTIDA,*/ 
 isnull((RTRIM(C1.DESCIUDAD) + '- ' +RTRIM(D1.DESDEPARTAMENTO) ),'') AS CIDTOPARTIDA, 
  isnull((RTRIM(C2.DESCIUDAD) + '- ' +RTRIM(D2.DESDEPARTAMENTO) ),'') AS CIDTOLLEGADA, 
 isnull(rtrim(VE.OBSERVACION), '') as DIRECCIONLLEGADA, 
 isnull(rtrim(C2.NUMCIUDAD), '') as NUMCIUDADLLEGADA, 
 isnull(rtrim(C2.DESCIUDAD), '') as DESCIUDADLLEGADA, 
 isnull(rtrim(D2.NUMDEPARTAMENTO), '') as NUMDPTOLLEGADA, 
 isnull(rtrim(D2.DESDEPARTAMENTO), '') as DESDPTOLLEGADA, 
 VE.CODVEHICULO, isnull(rtrim(VH.DESVEHICULO),'') as VEHICULO, 
 rtrim(VH.CHAPANRO) as NROCHAPA, --isnull(rtrim(VH.RUA),'') as RUA, 
 VE.CODCHOFER, rtrim(CH.DESCHOFER) as CONDUCTOR, 
 isnull(rtrim(CH.CEDULA),'') as CEDULACONDUCTOR, 
 isnull(rtrim(CH.DIRECCION),'') as DIRECCIONCONDUCTOR, 
 --ISNULL((RTRIM(PR.APELLIDO)+', ' + RTRIM(PR.NOMBRE)),'') AS PROVEEDOR,  --ISNULL(PR.RUC,'') AS RUC,ISNULL(PR.DIRECCION,'') AS DIR_TRANS,
 isnull(T.CODCOMPROBANTE,0) as CODCOMPROBANTE, ISNULL(rtrim(T.DESCOMPROBANTE),'') as DESCOMPROBANTE, 
 isnull(rtrim(V.NUMVENTA),'') as NUMVENTA, isnull(V.CODVENTA,0)CODVENTA, 
 ISNULL(convert(varchar(10), (V.FECHAVENTA), 103),'') as FECHAVENTA, 
ISNULL(PV.NUMPRESUPUESTO,0) as NUMPRESUPUESTO,
ISNULL(CONVERT(varchar(10),PV.FECHAPRESUPUESTO,103),'')  AS FECHAPRESUPUESTO,
 isnull(Tcp.CODCOMPROBANTE,0) as CODCOMPROBANTEp, ISNULL(rtrim(Tcp.DESCOMPROBANTE),'') as DESCOMPROBANTEp, 
 isnull(rtrim(VE.NROFACTFLETE), '')AS NROFACTFLETE,  
 isnull(VE.KMSRECORRIDOS,0)as KMSRECORRIDOS, 
 isnull(VE.PRECIOFLETE,0) as PRECIOFLETE, isnull(VE.IVAFLETE,0) as IVAFLETE 
 from REMISION  VE 
--INNER JOIN REMISIONDETALLE RED ON RED.CODREMISION=VE.CODREMISION 
 LEFT OUTER JOIN VENTAS V on VE.CODVENTA = V.CODVENTA 
LEFT OUTER JOIN PRESUPUESTOVENTAS PV on VE.CODPRESUPUESTO=PV.CODPRESUPUESTO 
 LEFT OUTER JOIN TIPOCOMPROBANTE TCp on TCp.CODCOMPROBANTE = pv.CODCOMPROBANTE 
 inner join SUCURSAL SU on SU.CODSUCURSAL = VE.CODSUCURSAL 
 LEFT OUTER JOIN  ZONA Z1 on SU.CODZONA = Z1.CODZONA 
 LEFT OUTER JOIN  CIUDAD C1 on Z1.CODCIUDAD = C1.CODCIUDAD 
 LEFT OUTER JOIN  DEPARTAMENTO D1 on C1.CODDEPARTAMENTO = D1.CODDEPARTAMENTO 
 LEFT OUTER JOIN TIPOCOMPROBANTE T on V.CODCOMPROBANTE = T.CODCOMPROBANTE 
 LEFT OUTER JOIN TIPOCOMPROBANTE TC on TC.CODCOMPROBANTE = VE.CODCOMPROBANTE 
 inner join CLIENTES C on  Ve.CODCLIENTE = C.CODCLIENTE 
 LEFT OUTER JOIN  ZONA Z2 on C.CODZONA = Z2.CODZONA 
 LEFT OUTER JOIN  CIUDAD C2 on Z2.CODCIUDAD = C2.CODCIUDAD 
 LEFT OUTER JOIN  DEPARTAMENTO D2 on C2.CODDEPARTAMENTO = D2.CODDEPARTAMENTO 
 LEFT OUTER JOIN  VEHICULOS VH on VE.CODVEHICULO = VH.CODVEHICULO 
 LEFT OUTER JOIN  CHOFERES CH on VE.CODCHOFER = CH.CODCHOFER 
 --LEFT OUTER JOIN PROVEEDOR PR ON CH.CODPROVEEDOR= PR.CODPROVEEDOR 
 inner join EMPRESA E on VE.CODEMPRESA = E.CODEMPRESA 
 where VE.CODEMPRESA = " & EmpCodigo & "
 and VE.NUMREMISION =@NumRemision 
 --and V.CODCOMPROBANTE = " & codcomprobante & "
 and VE.FECHAENTREGA = @fechaRemision 
"
        ' The voucher-type clause is appended only for a non-empty num_comprobante, so an empty
        ' value lets notes of any voucher type match.
        If num_comprobante <> "" Then
            sql = sql & " and TC.NUMTIPOCOMPRO = @num_comprobante 
"
        End If
        sql = sql & " order by VE.CODREMISION 
"
        Try
            ' The XML must define Cabecera and Detalle tables with the Campo and numero1 columns
            ' written below; otherwise NewRow or Item throws and the Catch clears the dataset.
            ds.ReadXml(Direccion)
            cmd = New SqlCommand(sql, cnn)
            ' If(...,"") replaces Nothing with an empty string so each parameter has a value.
            ' @num_comprobante is added even when its clause is absent. fechaRemision is sent as
            ' text for SQL Server to convert when comparing it with FECHAENTREGA, so its format
            ' must suit the server's date settings.
            cmd.Parameters.AddWithValue("@NumRemision", If(NumRemision, ""))
            cmd.Parameters.AddWithValue("@fechaRemision", If(fechaRemision, ""))
            cmd.Parameters.AddWithValue("@num_comprobante", If(num_comprobante, ""))
            dar = cmd.ExecuteReader
            While dar.Read
                dr = ds.Tables("Cabecera").NewRow
                ' The referenced document is chosen in order: the linked sale when NUMVENTA is
                ' non-empty, else the budget when NUMPRESUPUESTO is not 0, else blanks. For
                ' example, a note with no sale and budget number 45 prints the budget's voucher
                ' description, 45 and the budget date.
                Dim NumComprobante As String
                Dim Pw7 As String
                Dim FechaVenta As String

                'DATOS DEL COMPROBANTE

                If dar.Item("NUMVENTA") <> "" Then

                    Pw7 = dar.Item("DESCOMPROBANTE")
                    NumComprobante = dar.Item("NUMVENTA")
                    FechaVenta = dar.Item("FECHAVENTA")

                Else

                    ' NUMPRESUPUESTO is 0 rather than null when no budget is linked, because the
                    ' query wraps it in ISNULL.
                    If dar.Item("NUMPRESUPUESTO") <> 0 Then

                        Pw7 = dar.Item("DESCOMPROBANTEP")
                        NumComprobante = dar.Item("NUMPRESUPUESTO")
                        FechaVenta = dar.Item("FECHAPRESUPUESTO")
                    Else

                        Pw7 = ""
                        NumComprobante = ""
                        FechaVenta = ""

                    End If

                End If

                dr.Item("Campo1") = dar.Item("FECHAREMISION")
                dr.Item("Campo6") = dar.Item("CLIENTE")
                dr.Item("Campo2") = dar.Item("RUCCLIENTE")

                dr.Item("Campo12") = dar.Item("MOTIVO")
                dr.Item("Campo31") = Pw7 'TIPO COMPROBANTE DE VENTA que hace referencia
                dr.Item("Campo30") = NumComprobante 'numero de la venta
                dr.Item("Campo34") = FechaVenta
                ' Campo9 joins delivery date and recording time with a space, giving dd/mm/yyyy
                ' hh:mm.
                dr.Item("Campo9") = dar.Item("FECHAREMISION") & " " & dar.Item("FECGRA")
                dr.Item("Campo35") = dar.Item("FECHATERMINO")
                dr.Item("Campo22") = dar.Item("CONDUCTOR")
                ' Campo14 gets the constant "X" on every header row of this report; the transfer
                ' report does not set it.
                dr.Item("Campo14") = "X"

                ' One Cabecera row is added per reader row. Notes sharing the same number and date
                ' in the company give several header rows.
                ds.Tables("Cabecera").Rows.Add(dr)
            End While
        Catch ex As Exception
            MsgBox(ex.ToString)
            ds.Clear()
        Finally
            ' The reader must be closed before the adapter below runs on cnn, because a connection
            ' serves one open reader at a time by default. Being in Finally, this also happens
            ' after an error.
            If dar IsNot Nothing Then dar.Close()
        End Try
        sql = ""
        ' The detail lines are filtered by company, note number and delivery date, and by voucher
        ' type when num_comprobante is non-empty, as in the header query.
        sql = " SELECT  RE.NUMREMISION AS REMISION, 
  /* RTRIM(P.DESPRODUCTO) AS PRODUCTO, RED.CANTIDAD, L.NUMLINEA AS NUMLINEA, L.DESLINEA AS DESCRIPCIONLINEA, UM.DESMEDIDA AS DESMEDIDA */
  RTRIM(LTRIM(P.DESPRODUCTO)) +' COD. BARRA: ' + ISNULL(RTRIM(LTRIM(P.CODIGOBARRA)),'') 
                 + ' LINEA: ' +  ISNULL(RTRIM(LTRIM(L.DESLINEA)),'') AS PRODUCTO,
 ISNULL(RTRIM(LTRIM(UM.DESMEDIDA)),'') AS DESMEDIDA, 
 RED.CANTIDAD AS CANTIDAD
 FROM REMISION RE
 INNER JOIN REMISIONDETALLE RED ON RE.CODREMISION = RED.CODREMISION 
 LEFT OUTER JOIN VENTAS V ON RE.CODVENTA = V.CODVENTA
 INNER JOIN SUCURSAL S ON RE.CODSUCURSAL = S.CODSUCURSAL
 INNER JOIN PRODUCTOS P ON RED.CODPRODUCTO = P.CODPRODUCTO
 LEFT OUTER JOIN UNIDADMEDIDA U ON P.CODMEDIDA = U.CODMEDIDA
 inner join CLIENTES C on  RE.CODCLIENTE = C.CODCLIENTE
 INNER JOIN LINEA L ON P.CODLINEA = L.CODLINEA
 INNER JOIN UNIDADMEDIDA UM ON P.CODMEDIDA = UM.CODMEDIDA 
 LEFT OUTER JOIN TIPOCOMPROBANTE TC on RE.CODCOMPROBANTE = TC.CODCOMPROBANTE
 where RE.CODEMPRESA = " & EmpCodigo & "
 and RE.NUMREMISION = @NumRemision 
 and RE.FECHAENTREGA = @fechaRemision 
"
        If num_comprobante <> "" Then
            sql = sql & " and TC.NUMTIPOCOMPRO = @num_comprobante 
"
        End If
        ' Ordering by RED.LINEANUMERO keeps Detalle in the note's line order. The inner joins on
        ' PRODUCTOS, LINEA and UNIDADMEDIDA leave out lines whose product lacks a line or unit.
        sql = sql & " order by RED.LINEANUMERO 
"
        Try
            Dim dt As New DataTable("DETALLE")
            Try
                Dim da As SqlDataAdapter
                da = New SqlDataAdapter(sql, cnn)
                da.SelectCommand.Parameters.AddWithValue("@NumRemision", If(NumRemision, ""))
                da.SelectCommand.Parameters.AddWithValue("@fechaRemision", If(fechaRemision, ""))
                da.SelectCommand.Parameters.AddWithValue("@num_comprobante", If(num_comprobante, ""))
                ' If Fill fails, dt stays empty, no detail rows are added and the header rows are
                ' cleared.
                da.Fill(dt)
            Catch ex As Exception
                MsgBox(ex.ToString())
                ds.Clear()
            End Try


            Try
                Dim i1 As Integer
                For i1 = 0 To dt.Rows.Count - 1
                    ' Only positive quantities are printed. For example, lines with quantities 5,
                    ' 0 and 2 produce two Detalle rows.
                    If dt.Rows(i1).Item("CANTIDAD") > 0 Then
                        dr = ds.Tables("Detalle").NewRow
                        dr.Item("numero1") = dt.Rows(i1).Item("CANTIDAD")
                        dr.Item("Campo5") = dt.Rows(i1).Item("DESMEDIDA")
                        dr.Item("Campo2") = dt.Rows(i1).Item("PRODUCTO")

                        ds.Tables("Detalle").Rows.Add(dr)
                    End If
                Next
            Catch ex As Exception
                MsgBox(ex.ToString())
                ds.Clear()
            Finally
                dt.Dispose()
                If dar IsNot Nothing Then dar.Close()
                ' Closes the connection opened by BD.Abrir, whether or not the detail step failed.
                BD.Cerrar(cnn)
            End Try

        Finally

        End Try
        ' The dataset is returned even after a failed query, emptied by the Catch that showed
        ' the error.
        Return ds
    End Function
    ''' <summary>
    ''' Same contract for a delivery note tied to a branch transfer. Here codcomprobante must equal
    ''' the transfer's voucher code T.CODCOMPROBANTE, and num_comprobante is compared with the
    ''' note's own voucher code R.CODCOMPROBANTE.
    ''' </summary>
    Public Function impremisiontransferencia(ByVal Direccion As String, ByVal EmpCodigo As Long, ByVal EmpDescripcion As String, ByVal NumRemision As String, ByVal num_comprobante As String, ByVal codcomprobante As Long, ByVal fechaRemision As String, ByVal codremision As Long) As DataSet

        Dim ds As New DataSet
        Dim dr As DataRow

        'CREACION DE LA CONEXION A LA BASE DE DATOS 
        Dim BD As New BD.ABD()
        cnn = BD.Abrir

        'realizando una consulta para obtener la informacion enviada por la interface 
        sql = ""
        ' Though TRANFERENCIA is left-joined, the WHERE test on T.CODCOMPROBANTE drops notes with
        ' no linked transfer, since T's columns are null for them. Unlike the voucher clause in
        ' impremisionnuevo, the R.CODCOMPROBANTE = @num_comprobante condition is always part of
        ' the query. Origin and destination branch labels are built from number and description.
        sql = "SELECT
ISNULL(R.CODREMISION,0) AS CODREMISION, 
ISNULL(T.CODTRANSFERENCIA,0) AS CODTRANSFERENCIA, 
ISNULL(R.CODCOMPROBANTE,0) AS CODCOMPROBANTE, 
ISNULL(TC.NUMTIPOCOMPRO,'') AS NUMCOMPROBANTE, 
ISNULL(TC.DESCOMPROBANTE,'') AS DESCOMPROBANTE, 
ISNULL(R.NUMREMISION, '') AS NUMREMISION, 
convert(varchar(10), R.FECHAENTREGA, 103) as FECHAREMISION, 
convert(varchar(5), R.FECGRA, 108) as FECGRA, 
convert(varchar(10), R.FECHATERMINO, 103) as FECHATERMINO, 
ISNULL(T.CODSUCURSAL,0) AS CODSUCURSALORIGEN, RTRIM(LTRIM(SO.NUMSUCURSAL))+' '+RTRIM(LTRIM(SO.DESSUCURSAL)) AS SUCURSALORIGEN, 
ISNULL(T.SUCURSALDESTINO,0) AS CODSUCURSALDESTINO, RTRIM(LTRIM(SD.NUMSUCURSAL))+' '+RTRIM(LTRIM(SD.DESSUCURSAL)) AS SUCURSALDESTINO, 
ISNULL(MT.DESMOTIVOEMISION,0) AS MOTIVO, 
ISNULL(R.CODVEHICULO,0) AS CODVEHICULO, ISNULL(V.DESVEHICULO,'') AS VEHICULO, ISNULL(V.CHAPANRO,'') AS CHAPANRO, 
ISNULL(R.CODCHOFER,0) AS CODCHOFER, ISNULL(CH.DESCHOFER,'') AS CONDUCTOR, ISNULL(CH.CEDULA,'') AS CEDULACONDUCTOR, 
ISNULL(T.CODCOMPROBANTE,0) AS CODCOMPROBANTET, ISNULL(TCF.NUMTIPOCOMPRO,'') AS NUMCOMPROBANTET, ISNULL(TCF.DESCOMPROBANTE,'') AS DESCOMPROBANTET, 
ISNULL(T.NUMTRANSFERENCIA,'') AS NUMTRANSFERENCIA, 
convert(varchar(10), T.FECHATRANSFERENCIA, 103) as FECHATRANSFERENCIA, 
isnull(R.KMSRECORRIDOS,0) as KMSRECORRIDOS 
FROM REMISION R 
LEFT JOIN TRANFERENCIA T ON R.CODTRANSFERENCIA = T.CODTRANSFERENCIA 
-- REMISION 
LEFT JOIN TIPOCOMPROBANTE TC ON R.CODCOMPROBANTE = TC.CODCOMPROBANTE 
LEFT JOIN SUCURSAL S ON R.CODSUCURSAL = S.CODSUCURSAL 
LEFT JOIN VEHICULOS V ON R.CODVEHICULO = V.CODVEHICULO 
LEFT JOIN CHOFERES CH ON R.CODCHOFER = CH.CODCHOFER 
LEFT JOIN MOTIVOEMISION MT ON R.CODMOTIVOEMISION = MT.CODMOTIVOEMISION 
-- TRANSFERENCIA 
LEFT JOIN SUCURSAL SO ON T.CODSUCURSAL = SO.CODSUCURSAL 
LEFT JOIN SUCURSAL SD ON T.SUCURSALDESTINO = SD.CODSUCURSAL 
LEFT JOIN TIPOCOMPROBANTE TCF ON T.CODCOMPROBANTE = TCF.CODCOMPROBANTE 
 WHERE R.CODEMPRESA = " & EmpCodigo & " AND r.NUMREMISION = @NumRemision AND T.CODCOMPROBANTE = " & codcomprobante & "
 AND R.FECHAENTREGA = @fechaRemision AND R.CODCOMPROBANTE = @num_comprobante"
        Try
            ' As in impremisionnuevo, the XML file must supply the Cabecera and Detalle tables
            ' used below.
            ds.ReadXml(Direccion)
            cmd = New SqlCommand(sql, cnn)
            cmd.Parameters.AddWithValue("@NumRemision", If(NumRemision, ""))
            cmd.Parameters.AddWithValue("@fechaRemision", If(fechaRemision, ""))
            cmd.Parameters.AddWithValue("@num_comprobante", If(num_comprobante, ""))
            dar = cmd.ExecuteReader
            While dar.Read
                dr = ds.Tables("Cabecera").NewRow
                ' Reference data comes from the transfer when NUMTRANSFERENCIA is non-empty,
                ' otherwise the three fields stay blank; there is no budget fallback here.
                Dim NumComprobante As String
                Dim Pw7 As String
                Dim FechaVenta As String

                'DATOS DEL COMPROBANTE

                If dar.Item("NUMTRANSFERENCIA") <> "" Then

                    Pw7 = dar.Item("DESCOMPROBANTET")
                    NumComprobante = dar.Item("NUMTRANSFERENCIA")
                    FechaVenta = dar.Item("FECHATRANSFERENCIA")

                Else
                    Pw7 = ""
                    NumComprobante = ""
                    FechaVenta = ""
                End If

                dr.Item("Campo1") = dar.Item("FECHAREMISION")
                ' Campo6 holds origin and destination labels separated by two spaces, each label
                ' being branch number, a space and the branch description.
                dr.Item("Campo6") = dar.Item("SUCURSALORIGEN") & "  " & dar.Item("SUCURSALDESTINO")
                dr.Item("Campo12") = dar.Item("MOTIVO")
                dr.Item("Campo31") = Pw7
                dr.Item("Campo30") = NumComprobante
                dr.Item("Campo34") = FechaVenta
                dr.Item("Campo9") = dar.Item("FECHAREMISION") & " " & dar.Item("FECGRA")
                dr.Item("Campo35") = dar.Item("FECHATERMINO")
                ' Concatenating "" adds nothing, so name and ID number run together. For example,
                ' NAME and 123 give NAME123.
                dr.Item("Campo22") = dar.Item("CONDUCTOR") & "" & dar.Item("CEDULACONDUCTOR")

                ds.Tables("Cabecera").Rows.Add(dr)
            End While
        Catch ex As Exception
            MsgBox(ex.ToString)
            ds.Clear()
        Finally
            ' Closing here frees cnn for the detail adapter, as in the sale-note function.
            If dar IsNot Nothing Then dar.Close()
        End Try
        sql = ""
        ' Same product description, unit and quantity columns as the sale-note detail. Rows are
        ' filtered by company, note number, note voucher code and delivery date, without the
        ' transfer voucher check of the header query, and ordered by line number.
        sql = "SELECT RE.NUMREMISION AS REMISION, RE.CODCOMPROBANTE,
             RTRIM(LTRIM(P.DESPRODUCTO))+' COD. BARRA: ' + ISNULL(RTRIM(LTRIM(P.CODIGOBARRA)),'') 
                 + ' LINEA: ' +  ISNULL(RTRIM(LTRIM(L.DESLINEA)),'') AS PRODUCTO,
ISNULL(RTRIM(LTRIM(UM.DESMEDIDA)),'') AS DESMEDIDA, 
             RED.CANTIDAD AS CANTIDAD 
FROM REMISION RE
             INNER JOIN REMISIONDETALLE RED ON RE.CODREMISION = RED.CODREMISION 
             LEFT OUTER JOIN TRANFERENCIA T ON RE.CODTRANSFERENCIA = T.CODTRANSFERENCIA
             INNER JOIN PRODUCTOS P ON RED.CODPRODUCTO = P.CODPRODUCTO
             LEFT OUTER JOIN UNIDADMEDIDA U ON P.CODMEDIDA = U.CODMEDIDA
             INNER JOIN LINEA L ON P.CODLINEA = L.CODLINEA
             INNER JOIN UNIDADMEDIDA UM ON P.CODMEDIDA = UM.CODMEDIDA 
             LEFT OUTER JOIN TIPOCOMPROBANTE TC on RE.CODCOMPROBANTE = TC.CODCOMPROBANTE 
where RE.CODEMPRESA = " & EmpCodigo & "
And RE.NUMREMISION = @NumRemision AND RE.CODCOMPROBANTE =@num_comprobante And RE.FECHAENTREGA = @fechaRemision order by RED.LINEANUMERO "
        Try
            Dim dt As New DataTable("DETALLE")
            Try
                Dim da As SqlDataAdapter
                da = New SqlDataAdapter(sql, cnn)
                da.SelectCommand.Parameters.AddWithValue("@NumRemision", If(NumRemision, ""))
                da.SelectCommand.Parameters.AddWithValue("@num_comprobante", If(num_comprobante, ""))
                da.SelectCommand.Parameters.AddWithValue("@fechaRemision", If(fechaRemision, ""))
                ' If Fill fails, dt stays empty, no Detalle rows are added and the header rows
                ' already loaded are cleared.
                da.Fill(dt)
            Catch ex As Exception
                MsgBox(ex.ToString())
                ds.Clear()
            End Try


            Try
                Dim i1 As Integer
                For i1 = 0 To dt.Rows.Count - 1
                    ' Same rule as the sale-note report: lines with zero or negative quantity are
                    ' skipped.
                    If dt.Rows(i1).Item("CANTIDAD") > 0 Then
                        dr = ds.Tables("Detalle").NewRow
                        dr.Item("numero1") = dt.Rows(i1).Item("CANTIDAD")
                        dr.Item("Campo5") = dt.Rows(i1).Item("DESMEDIDA")
                        dr.Item("Campo2") = dt.Rows(i1).Item("PRODUCTO")

                        ds.Tables("Detalle").Rows.Add(dr)
                    End If
                Next
            Catch ex As Exception
                MsgBox(ex.ToString())
                ds.Clear()
            Finally
                dt.Dispose()
                If dar IsNot Nothing Then dar.Close()
                ' Closes the connection opened at the start of this function, after the header
                ' reader has been closed again.
                BD.Cerrar(cnn)
            End Try

        Finally

        End Try
        ' The dataset is returned even when a step failed, emptied by whichever Catch reported the
        ' error.
        Return ds
    End Function
#End Region

End Class
