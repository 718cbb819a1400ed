' Builds the data for a printed delivery-note report and returns it as a DataSet. The method loads
' a DataSet from an XML file, then reads one remission from SQL Server. One of four header views
' is picked by TIPO and its rows fill "Cabecera". The item view fills "Detalle", which is padded
' with blank rows to a minimum of 14. The shared class-level connection, command, reader and SQL
' text (cnn, cmd, dar, sql) pass work between the steps. ObtenerDatoSucursal reuses that open
' connection, so it only works after cn.Abrir and while no reader is open on it.
Imports System.Data.SqlClient
Imports BD
Imports Funcion

Partial Public Class Informes


    ''' <summary>
    ''' Only Direccion, EmpCodigo, TIPO, codremision, qr and cdc change what this method produces.
    ''' Any exception is caught by the outer handler, and the DataSet is still returned with
    ''' whatever rows were added before the failure. Callers cannot tell a partial result from a
    ''' complete one except by inspecting the tables.
    ''' </summary>
    Public Function ImpEntregaMercaderiaElectronico(Direccion As String, EmpCodigo As Long, EmpDescripcion As String, NumRemision As String, num_comprobante As String, codcomprobante As Long, fechaRemision As String, TIPO As Integer, codremision As String, url_api As String, qr As String, cdc As String) As DataSet

        ' The XML file at Direccion must define the "Cabecera" and "Detalle" tables and every
        ' Campo, numero and Imagen1 column written below. Assigning to a missing table or column
        ' throws and ends the fill early.
        Dim dts As DataSet = New DataSet
        dts.ReadXml(Direccion)

        Dim mDataRow As DataRow
        Dim ua As Long

        ' cnn is a class-level field, not a local. ObtenerDatoSucursal and both readers below
        ' depend on it staying open until the Finally blocks close it.
        Dim cn As ABD = New ABD
        cnn = cn.Abrir
        Try
            Dim cont As Integer

            sql = ""

            ' All four header queries return the same column aliases, so the row-building loop
            ' below works unchanged whatever TIPO is. They differ only in the source view and in a
            ' few columns the loop does not copy. Each query joins SUCURSAL through a scalar
            ' subquery on REMISION. Because of that, SQL Server raises an error if more than one
            ' REMISION row shares the CODREMISION.
            If TIPO = 1 Then
                sql = " Select " & _
                        " NumRemision As NUMERO, fechaHoraEmision As FECHAEMISION,1 As GRUPO ,'' AS FECGRA," & vbCrLf &
                        " fechaFuturaEmisionFactura  FECHATERMINO, 0 As CODCLIENTE, V.razonSocialReceptor As CLIENTE," & vbCrLf &
                        " numerotimbrado as NumeroTimbrado, fechaInicioTimbrado as FechaInicioTimbrado," & vbCrLf &
                        " rucReceptor AS RUCCLIENTE, direccionSalida As DIRECCIONPARTIDA, codigoCiudadSalida As NUMCIUDADPARTIDA," & vbCrLf &
                        " ISNULL((SELECT RTRIM(C.DESCIUDADDE) FROM CIUDADDE C WHERE C.CODCIUDADDE= codigoCiudadSalida),'')DESCIUDADPARTIDA," & vbCrLf &
                        " V.codigoDepartamentoSalida as NUMDPTOPARTIDA," & vbCrLf &
                        " ISNULL((SELECT RTRIM(C.DESDEPARTAMENTO) FROM CIUDADDE C WHERE C.CODCIUDADDE=codigoCiudadSalida),'')DESDPTOPARTIDA," & vbCrLf &
                        "  V.numeroCasaSalida as NROCASAPARTIDA," & vbCrLf &
                        "  ISNULL((SELECT RTRIM(C.DESCIUDADDE) FROM CIUDADDE C WHERE C.CODCIUDADDE=codigoCiudadSalida),'') AS CIDTOPARTIDA, " & vbCrLf &
                        " ISNULL((SELECT RTRIM(C.DESCIUDADDE) FROM CIUDADDE C WHERE C.CODCIUDADDE= codigoCiudadEntrega),'') AS CIDTOLLEGADA," & vbCrLf &
                        " V.direccionEntrega as DIRECCIONLLEGADA, V.codigoCiudadEntrega As NUMCIUDADLLEGADA,  " & vbCrLf &
                        "  ISNULL((SELECT RTRIM(C.DESCIUDADDE) FROM CIUDADDE C WHERE C.CODCIUDADDE= codigoCiudadEntrega),'') as DESCIUDADLLEGADA,  " & vbCrLf &
                        "  V.codigoDepartamentoEntrega as NUMDPTOLLEGADA," & vbCrLf &
                        " ISNULL((SELECT RTRIM(C.DESDEPARTAMENTO) FROM CIUDADDE C WHERE C.CODCIUDADDE=codigoCiudadEntrega),'')as DESDPTOLLEGADA, V.numeroCasaEntrega as NROCASALLEGADA," & vbCrLf &
                        " 0 AS CODVEHICULO,  V.marca as VEHICULO,V.numeroIdentificacion as NROCHAPA, '' as RUA,  " & vbCrLf &
                        " 0 CODCHOFER, V.nombreCompleto as CONDUCTOR,V.numeroDocumentoChofer as CEDULACONDUCTOR,V.direccionChofer as DIRECCIONCONDUCTOR," & vbCrLf &
                        " V.nombreRazonSocialtransportista AS PROVEEDOR, V.ructransportista As RUC, V.domicioFiscal As DIR_TRANS," & vbCrLf &
                        " 0 AS CODCOMPROBANTE, '' AS DESCOMPROBANTE, '' NUMVENTA, CODVENTA,'' AS NROTIMBRADO,'' AS FECHAVENTA,'' NROFACFLETE," & vbCrLf &
                        " V.kmsEstimadosRecorrido AS KMSRECORRIDOS, 0 As PRECIOFLETE, 0 As IVAFLETE," & vbCrLf &
                        " UPPER(ISNULL((SELECT RTRIM(C.DESCONDICIONNEGOCIACION) FROM CONDICIONNEGOCIACION C WHERE C.CODCONDICIONNEGOCIACION= V.condicionNegacion),''))CONDICIONNEGO," & vbCrLf &
                        " UPPER(ISNULL((SELECT RTRIM(C.DESMODALIDADTRANSPORTE) FROM MODALIDADTRANSPORTE C WHERE C.CODMODALIDADTRANSPORTE=V.modalidadTransporteCodigo),''))MODALIDADTRANS," & vbCrLf &
                        " Case WHEN tipoTransporteCodigo = 1 THEN 'PROPIO' ELSE 'TERCERO' END AS TIPOTRANS," & vbCrLf &
                        "  ELECTRONICO AS ELECTRONICO," & vbCrLf &
                        " UPPER(ISNULL((SELECT RTRIM(C.DESMOTIVOEMISION) FROM MOTIVOEMISION C WHERE C.CODMOTIVOEMISION= V.motivoEmisionCodigo And C.CODTIPOMOTIVO=7),''))MOTIVOEMI," & vbCrLf &
                        " UPPER(ISNULL((SELECT RTRIM(C.DESRESPONSABLEREMISION) FROM RESPONSABLEREMISION C WHERE C.CODRESPONSABLEREMISION= V.responsableEmisionCodigo ),''))RESPONSABLEEMI," & vbCrLf &
                        " UPPER(V.tipoVehiculo)TIPOVEHICULO,UPPER(ISNULL((SELECT RTRIM(C.DESRESPONSABLECOSTO) FROM RESPONSABLECOSTO C WHERE C.CODRESPONSABLECOSTO= V.responsableCostoFlete),''))RESPONSABLECOSTO, " &
                        " ISNULL(S.DESSUCURSAL,0) AS DESCRIPCIONSUCURSAL, ISNULL(S.TELEFONO,0) AS TELEFONOEMPRESA, " &
                        " ISNULL(S.DIRECCION,0) AS DIRECCIONEMPRESA " & vbCrLf &
                        " From [dbo].[VISTA_CABECERA_NOTAREMISION_PR_NOTRANS] V" & vbCrLf &
                        " INNER JOIN SUCURSAL S ON S.CODSUCURSAL = (SELECT CODSUCURSAL FROM REMISION WHERE CODREMISION = V.CODREMISION) " & vbCrLf &
                        " Where CODREMISION = @codremision/* And NumRemision = @NumRemision*/" & vbCrLf

            ElseIf TIPO = 2 Then
                ' Same shape as TIPO 1, but ELECTRONICO is the constant 3 and CODVENTA the
                ' constant 0. As a result, Campo31 is always set to an empty string for this
                ' branch.
                sql = " Select " & _
                        " NumRemision As NUMERO, fechaHoraEmision As FECHAEMISION,1 As GRUPO ,'' AS FECGRA," & vbCrLf &
                        " fechaFuturaEmisionFactura  FECHATERMINO, 0 As CODCLIENTE, V.razonSocialReceptor As CLIENTE," & vbCrLf &
                        " numerotimbrado as NumeroTimbrado, fechaInicioTimbrado as FechaInicioTimbrado," & vbCrLf &
                        " rucReceptor AS RUCCLIENTE, direccionSalida As DIRECCIONPARTIDA, codigoCiudadSalida As NUMCIUDADPARTIDA," & vbCrLf &
                        " ISNULL((SELECT RTRIM(C.DESCIUDADDE) FROM CIUDADDE C WHERE C.CODCIUDADDE= codigoCiudadSalida),'')DESCIUDADPARTIDA," & vbCrLf &
                        " V.codigoDepartamentoSalida as NUMDPTOPARTIDA," & vbCrLf &
                        " ISNULL((SELECT RTRIM(C.DESDEPARTAMENTO) FROM CIUDADDE C WHERE C.CODCIUDADDE=codigoCiudadSalida),'')DESDPTOPARTIDA," & vbCrLf &
                        "  V.numeroCasaSalida as NROCASAPARTIDA," & vbCrLf &
                        "  ISNULL((SELECT RTRIM(C.DESCIUDADDE) FROM CIUDADDE C WHERE C.CODCIUDADDE=codigoCiudadSalida),'') AS CIDTOPARTIDA, " & vbCrLf &
                        " ISNULL((SELECT RTRIM(C.DESCIUDADDE) FROM CIUDADDE C WHERE C.CODCIUDADDE= codigoCiudadEntrega),'') AS CIDTOLLEGADA," & vbCrLf &
                        " V.direccionEntrega as DIRECCIONLLEGADA, V.codigoCiudadEntrega As NUMCIUDADLLEGADA,  " & vbCrLf &
                        "  ISNULL((SELECT RTRIM(C.DESCIUDADDE) FROM CIUDADDE C WHERE C.CODCIUDADDE= codigoCiudadEntrega),'') as DESCIUDADLLEGADA,  " & vbCrLf &
                        "  V.codigoDepartamentoEntrega as NUMDPTOLLEGADA," & vbCrLf &
                        " ISNULL((SELECT RTRIM(C.DESDEPARTAMENTO) FROM CIUDADDE C WHERE C.CODCIUDADDE=codigoCiudadEntrega),'')as DESDPTOLLEGADA, V.numeroCasaEntrega as NROCASALLEGADA," & vbCrLf &
                        " 0 AS CODVEHICULO,  V.marca as VEHICULO,V.numeroIdentificacion as NROCHAPA, '' as RUA,  " & vbCrLf &
                        " 0 CODCHOFER, V.nombreCompleto as CONDUCTOR,V.numeroDocumentoChofer as CEDULACONDUCTOR,V.direccionChofer as DIRECCIONCONDUCTOR," & vbCrLf &
                        " V.nombreRazonSocialtransportista AS PROVEEDOR, V.ructransportista As RUC, V.domicioFiscal As DIR_TRANS," & vbCrLf &
                        " 0 AS CODCOMPROBANTE, '' AS DESCOMPROBANTE, '' NUMVENTA, /*cdcDocumentoReferenciado AS CDCVENTA,*/ 0 AS CODVENTA,'' AS NROTIMBRADO,'' AS FECHAVENTA,'' NROFACFLETE," & vbCrLf &
                        " V.kmsEstimadosRecorrido AS KMSRECORRIDOS, 0 As PRECIOFLETE, 0 As IVAFLETE," & vbCrLf &
                        " UPPER(ISNULL((SELECT RTRIM(C.DESCONDICIONNEGOCIACION) FROM CONDICIONNEGOCIACION C WHERE C.CODCONDICIONNEGOCIACION= V.condicionNegacion),''))CONDICIONNEGO," & vbCrLf &
                        " UPPER(ISNULL((SELECT RTRIM(C.DESMODALIDADTRANSPORTE) FROM MODALIDADTRANSPORTE C WHERE C.CODMODALIDADTRANSPORTE=V.modalidadTransporteCodigo),''))MODALIDADTRANS," & vbCrLf &
                        " Case WHEN tipoTransporteCodigo = 1 THEN 'PROPIO' ELSE 'TERCERO' END AS TIPOTRANS," & vbCrLf &
                        "  3 AS ELECTRONICO," & vbCrLf &
                        " UPPER(ISNULL((SELECT RTRIM(C.DESMOTIVOEMISION) FROM MOTIVOEMISION C WHERE C.CODMOTIVOEMISION= V.motivoEmisionCodigo And C.CODTIPOMOTIVO=7),''))MOTIVOEMI," & vbCrLf &
                        " UPPER(ISNULL((SELECT RTRIM(C.DESRESPONSABLEREMISION) FROM RESPONSABLEREMISION C WHERE C.CODRESPONSABLEREMISION= V.responsableEmisionCodigo ),''))RESPONSABLEEMI," & vbCrLf &
                        " UPPER(V.tipoVehiculo)TIPOVEHICULO,UPPER(ISNULL((SELECT RTRIM(C.DESRESPONSABLECOSTO) FROM RESPONSABLECOSTO C WHERE C.CODRESPONSABLECOSTO= V.responsableCostoFlete),''))RESPONSABLECOSTO, " &
                        " ISNULL(S.DESSUCURSAL,0) AS DESCRIPCIONSUCURSAL, ISNULL(S.TELEFONO,0) AS TELEFONOEMPRESA, " &
                        " ISNULL(S.DIRECCION,0) AS DIRECCIONEMPRESA" & vbCrLf &
                        " From [dbo].[VISTA_CABECERA_NOTAREMISION_SINFAC_DE_TRANSFERENCIA] V" & vbCrLf &
                        " INNER JOIN SUCURSAL S ON S.CODSUCURSAL = (SELECT CODSUCURSAL FROM REMISION WHERE CODREMISION = V.CODREMISION) " & vbCrLf &
                        " Where CODREMISION = @codremision/* And NumRemision = @NumRemision*/" & vbCrLf
            ElseIf TIPO = 3 Then
                ' Same as TIPO 2 except for the source view. The emission date comes from a column
                ' named FECHAEMISION rather than fechaHoraEmision.
                sql = " Select " & _
                        " NumRemision As NUMERO, FECHAEMISION As FECHAEMISION,1 As GRUPO ,'' AS FECGRA," & vbCrLf &
                        " fechaFuturaEmisionFactura  FECHATERMINO, 0 As CODCLIENTE, V.razonSocialReceptor As CLIENTE," & vbCrLf &
                        " numerotimbrado as NumeroTimbrado, fechaInicioTimbrado as FechaInicioTimbrado," & vbCrLf &
                        " rucReceptor AS RUCCLIENTE, direccionSalida As DIRECCIONPARTIDA, codigoCiudadSalida As NUMCIUDADPARTIDA," & vbCrLf &
                        " ISNULL((SELECT RTRIM(C.DESCIUDADDE) FROM CIUDADDE C WHERE C.CODCIUDADDE= codigoCiudadSalida),'')DESCIUDADPARTIDA," & vbCrLf &
                        " V.codigoDepartamentoSalida as NUMDPTOPARTIDA," & vbCrLf &
                        " ISNULL((SELECT RTRIM(C.DESDEPARTAMENTO) FROM CIUDADDE C WHERE C.CODCIUDADDE=codigoCiudadSalida),'')DESDPTOPARTIDA," & vbCrLf &
                        "  V.numeroCasaSalida as NROCASAPARTIDA," & vbCrLf &
                        "  ISNULL((SELECT RTRIM(C.DESCIUDADDE) FROM CIUDADDE C WHERE C.CODCIUDADDE=codigoCiudadSalida),'') AS CIDTOPARTIDA, " & vbCrLf &
                        " ISNULL((SELECT RTRIM(C.DESCIUDADDE) FROM CIUDADDE C WHERE C.CODCIUDADDE= codigoCiudadEntrega),'') AS CIDTOLLEGADA," & vbCrLf &
                        " V.direccionEntrega as DIRECCIONLLEGADA, V.codigoCiudadEntrega As NUMCIUDADLLEGADA,  " & vbCrLf &
                        "  ISNULL((SELECT RTRIM(C.DESCIUDADDE) FROM CIUDADDE C WHERE C.CODCIUDADDE= codigoCiudadEntrega),'') as DESCIUDADLLEGADA,  " & vbCrLf &
                        "  V.codigoDepartamentoEntrega as NUMDPTOLLEGADA," & vbCrLf &
                        " ISNULL((SELECT RTRIM(C.DESDEPARTAMENTO) FROM CIUDADDE C WHERE C.CODCIUDADDE=codigoCiudadEntrega),'')as DESDPTOLLEGADA, V.numeroCasaEntrega as NROCASALLEGADA," & vbCrLf &
                        " 0 AS CODVEHICULO,  V.marca as VEHICULO,V.numeroIdentificacion as NROCHAPA, '' as RUA,  " & vbCrLf &
                        " 0 CODCHOFER, V.nombreCompleto as CONDUCTOR,V.numeroDocumentoChofer as CEDULACONDUCTOR,V.direccionChofer as DIRECCIONCONDUCTOR," & vbCrLf &
                        " V.nombreRazonSocialtransportista AS PROVEEDOR, V.ructransportista As RUC, V.domicioFiscal As DIR_TRANS," & vbCrLf &
                        " 0 AS CODCOMPROBANTE, '' AS DESCOMPROBANTE, '' NUMVENTA, /*cdcDocumentoReferenciado AS CDCVENTA,*/0 AS CODVENTA,'' AS NROTIMBRADO,'' AS FECHAVENTA,'' NROFACFLETE," & vbCrLf &
                        " V.kmsEstimadosRecorrido AS KMSRECORRIDOS, 0 As PRECIOFLETE, 0 As IVAFLETE," & vbCrLf &
                        " UPPER(ISNULL((SELECT RTRIM(C.DESCONDICIONNEGOCIACION) FROM CONDICIONNEGOCIACION C WHERE C.CODCONDICIONNEGOCIACION= V.condicionNegacion),''))CONDICIONNEGO," & vbCrLf &
                        " UPPER(ISNULL((SELECT RTRIM(C.DESMODALIDADTRANSPORTE) FROM MODALIDADTRANSPORTE C WHERE C.CODMODALIDADTRANSPORTE=V.modalidadTransporteCodigo),''))MODALIDADTRANS," & vbCrLf &
                        " Case WHEN tipoTransporteCodigo = 1 THEN 'PROPIO' ELSE 'TERCERO' END AS TIPOTRANS," & vbCrLf &
                        "  3 AS ELECTRONICO," & vbCrLf &
                        " UPPER(ISNULL((SELECT RTRIM(C.DESMOTIVOEMISION) FROM MOTIVOEMISION C WHERE C.CODMOTIVOEMISION= V.motivoEmisionCodigo And C.CODTIPOMOTIVO=7),''))MOTIVOEMI," & vbCrLf &
                        " UPPER(ISNULL((SELECT RTRIM(C.DESRESPONSABLEREMISION) FROM RESPONSABLEREMISION C WHERE C.CODRESPONSABLEREMISION= V.responsableEmisionCodigo ),''))RESPONSABLEEMI," & vbCrLf &
                        " UPPER(V.tipoVehiculo)TIPOVEHICULO,UPPER(ISNULL((SELECT RTRIM(C.DESRESPONSABLECOSTO) FROM RESPONSABLECOSTO C WHERE C.CODRESPONSABLECOSTO= V.responsableCostoFlete),''))RESPONSABLECOSTO, " &
                        " ISNULL(S.DESSUCURSAL,0) AS DESCRIPCIONSUCURSAL, ISNULL(S.TELEFONO,0) AS TELEFONOEMPRESA, " &
                        " ISNULL(S.DIRECCION,0) AS DIRECCIONEMPRESA" & vbCrLf &
                        " From [dbo].[VISTA_CABECERA_NOTAREMISION_PR_PRESUPUESTOO] V" & vbCrLf &
                        " INNER JOIN SUCURSAL S ON S.CODSUCURSAL = (SELECT CODSUCURSAL FROM REMISION WHERE CODREMISION = V.CODREMISION) " & vbCrLf &
                        " Where CODREMISION = @codremision/* And NumRemision = @NumRemision*/" & vbCrLf
            ElseIf TIPO = 4 Then
                ' This branch reads FECHA as FECHAEMISION and lists GRUPO before it. It emits 20
                ' as CODCHOFER and has no CODVENTA column. None of these differences matter to the
                ' loop below, because it reads columns by alias and never reads CODCHOFER or
                ' CODVENTA. ELECTRONICO is again the constant 3.
                sql = " Select " & _
                        " NumRemision As NUMERO,1 As GRUPO,FECHA AS FECHAEMISION ,'' AS FECGRA, " & vbCrLf &
                        "fechaFuturaEmisionFactura  FECHATERMINO, 0 As CODCLIENTE, V.razonSocialReceptor As CLIENTE, " & vbCrLf &
                        "numerotimbrado as NumeroTimbrado, fechaInicioTimbrado as FechaInicioTimbrado, " & vbCrLf &
                        "rucReceptor AS RUCCLIENTE, direccionSalida As DIRECCIONPARTIDA, codigoCiudadSalida As NUMCIUDADPARTIDA, " & vbCrLf &
                        "ISNULL((SELECT RTRIM(C.DESCIUDADDE) FROM CIUDADDE C WHERE C.CODCIUDADDE= codigoCiudadSalida),'')DESCIUDADPARTIDA, " & vbCrLf &
                        "V.codigoDepartamentoSalida as NUMDPTOPARTIDA, " & vbCrLf &
                        "ISNULL((SELECT RTRIM(C.DESDEPARTAMENTO) FROM CIUDADDE C WHERE C.CODCIUDADDE=codigoCiudadSalida),'')DESDPTOPARTIDA, " & vbCrLf &
                        "V.numeroCasaSalida as NROCASAPARTIDA, " & vbCrLf &
                        "ISNULL((SELECT RTRIM(C.DESCIUDADDE) FROM CIUDADDE C WHERE C.CODCIUDADDE=codigoCiudadSalida),'') AS CIDTOPARTIDA, " & vbCrLf &
                        "ISNULL((SELECT RTRIM(C.DESCIUDADDE) FROM CIUDADDE C WHERE C.CODCIUDADDE= codigoCiudadEntrega),'') AS CIDTOLLEGADA, " & vbCrLf &
                        "V.direccionEntrega as DIRECCIONLLEGADA, V.codigoCiudadEntrega As NUMCIUDADLLEGADA,  " & vbCrLf &
                        "ISNULL((SELECT RTRIM(C.DESCIUDADDE) FROM CIUDADDE C WHERE C.CODCIUDADDE= codigoCiudadEntrega),'') as DESCIUDADLLEGADA, " & vbCrLf &
                        " V.codigoDepartamentoEntrega as NUMDPTOLLEGADA, " & vbCrLf &
                        "ISNULL((SELECT RTRIM(C.DESDEPARTAMENTO) FROM CIUDADDE C WHERE C.CODCIUDADDE=codigoCiudadEntrega),'')as DESDPTOLLEGADA, V.numeroCasaEntrega as NROCASALLEGADA, " & vbCrLf &
                        "0 AS CODVEHICULO,  V.marca as VEHICULO,V.numeroIdentificacion as NROCHAPA, '' as RUA,  " & vbCrLf &
                        "20 CODCHOFER, V.nombreCompleto as CONDUCTOR,V.numeroDocumentoChofer as CEDULACONDUCTOR,V.direccionChofer as DIRECCIONCONDUCTOR, " & vbCrLf &
                        "V.nombreRazonSocialtransportista AS PROVEEDOR, V.ructransportista As RUC, V.domicioFiscal As DIR_TRANS, " & vbCrLf &
                        "0 AS CODCOMPROBANTE, '' AS DESCOMPROBANTE, '' NUMVENTA, /*cdcDocumentoReferenciado AS CDCVENTA,*/'' AS NROTIMBRADO,'' AS FECHAVENTA,'' NROFACFLETE, " & vbCrLf &
                        "V.kmsEstimadosRecorrido AS KMSRECORRIDOS, 0 As PRECIOFLETE, 0 As IVAFLETE, " & vbCrLf &
                        "UPPER(ISNULL((SELECT RTRIM(C.DESCONDICIONNEGOCIACION) FROM CONDICIONNEGOCIACION C WHERE C.CODCONDICIONNEGOCIACION= V.condicionNegacion),''))CONDICIONNEGO, " & vbCrLf &
                        "UPPER(ISNULL((SELECT RTRIM(C.DESMODALIDADTRANSPORTE) FROM MODALIDADTRANSPORTE C WHERE C.CODMODALIDADTRANSPORTE=V.modalidadTransporteCodigo),''))MODALIDADTRANS, " & vbCrLf &
                        "Case WHEN tipoTransporteCodigo = 1 THEN 'PROPIO' ELSE 'TERCERO' END AS TIPOTRANS, " & vbCrLf &
                        " 3 AS ELECTRONICO, " & vbCrLf &
                        "UPPER(ISNULL((SELECT RTRIM(C.DESMOTIVOEMISION) FROM MOTIVOEMISION C WHERE C.CODMOTIVOEMISION= V.motivoEmisionCodigo And C.CODTIPOMOTIVO=7),''))MOTIVOEMI, " & vbCrLf &
                        "UPPER(ISNULL((SELECT RTRIM(C.DESRESPONSABLEREMISION) FROM RESPONSABLEREMISION C WHERE C.CODRESPONSABLEREMISION= V.responsableEmisionCodigo ),''))RESPONSABLEEMI, " & vbCrLf &
                        "UPPER(V.tipoVehiculo)TIPOVEHICULO,UPPER(ISNULL((SELECT RTRIM(C.DESRESPONSABLECOSTO) FROM RESPONSABLECOSTO C WHERE C.CODRESPONSABLECOSTO= V.responsableCostoFlete),''))RESPONSABLECOSTO, " &
                        " ISNULL(S.DESSUCURSAL,0) AS DESCRIPCIONSUCURSAL, ISNULL(S.TELEFONO,0) AS TELEFONOEMPRESA, " &
                        " ISNULL(S.DIRECCION,0) AS DIRECCIONEMPRESA " & vbCrLf &
                        "From [dbo].[VISTA_CABECERA_NOTAREMISION_NADA] V " & vbCrLf &
                        "INNER JOIN SUCURSAL S ON S.CODSUCURSAL = (SELECT CODSUCURSAL FROM REMISION WHERE CODREMISION = V.CODREMISION) " & vbCrLf &
                        " Where CODREMISION = @codremision/* And NumRemision = @NumRemision*/" & vbCrLf
            End If

            ' The three branch lookups run before the header reader opens. A connection without
            ' multiple active result sets cannot run another command while a reader is open on it.
            ' Each query uses IN, so several matching REMISION rows give no error here;
            ' ExecuteScalar simply takes the first value. Each lookup returns DBNull.Value when no
            ' branch matches.
            Dim desSucursal As Object = ObtenerDatoSucursal("SELECT ISNULL(RTRIM(DESSUCURSAL),'') FROM SUCURSAL WHERE CODSUCURSAL IN (SELECT CODSUCURSAL FROM REMISION WHERE CODREMISION = @codremision)", codremision)
            Dim direccionSucursal As Object = ObtenerDatoSucursal("SELECT ISNULL(RTRIM(DIRECCION),'') FROM SUCURSAL WHERE CODSUCURSAL IN (SELECT CODSUCURSAL FROM REMISION WHERE CODREMISION = @codremision)", codremision)
            Dim telefonoSucursal As Object = ObtenerDatoSucursal("SELECT ISNULL(RTRIM(TELEFONO),'') FROM SUCURSAL WHERE CODSUCURSAL IN (SELECT CODSUCURSAL FROM REMISION WHERE CODREMISION = @codremision)", codremision)

            ' cmd and dar are shared fields reassigned here and again for the detail query. Only
            ' one reader is open on cnn at a time, because the header reader is closed before the
            ' detail reader is created.
            cmd = New SqlCommand(sql, cnn)
            cmd.Parameters.AddWithValue("@codremision", codremision)
            dar = cmd.ExecuteReader()
            ' Each header row read produces one Cabecera row. In practice this is expected to be
            ' one row per codremision, but nothing enforces that. When there are several rows,
            ' each gets its own RucEmisor lookup and QR image.
            Do While dar.Read
                mDataRow = dts.Tables("Cabecera").NewRow
                mDataRow = dts.Tables("Cabecera").NewRow

                'cabecera
                Dim RucEmisor As String = funcion.ExecuteScalar("select isnull(RTRIM(RUCCONTRIBUYENTE), '') from empresa where CODEMPRESA = " & EmpCodigo & " ")

                Dim NumRemisionElec As String = dar!NUMERO
                NumRemisionElec = NumRemisionElec.Substring(0, 3) + "-" + NumRemisionElec.Substring(3, 3) + "-" + NumRemisionElec.Substring(6, 7)

                ' The issuer RUC comes from the empresa table using EmpCodigo. That lookup is
                ' concatenated into the SQL text, which works because the value is a Long rather
                ' than user text.
                mDataRow!Campo10 = RucEmisor
                mDataRow!Campo4 = dar!NumeroTimbrado
                mDataRow!Campo13 = dar!FechaInicioTimbrado
                mDataRow!Campo5 = dar!NUMERO 'numero de nota de remision
                ' QR generation has its own handler so that a failure does not abort the header
                ' row. Campo23 is assigned after generar, so if generar throws, both Imagen1 and
                ' Campo23 (the cdc value) are left unset. The rest of the row is still filled.
                Try
                    Dim file As Byte() = funcion.generar(qr)
                    mDataRow!Imagen1 = file 'imagen QR
                    mDataRow!Campo23 = cdc
                Catch ex As Exception

                End Try
                ' FECGRA is the empty string in all four header queries. Campo1 therefore ends up
                ' as the emission date followed by a single trailing space, for example
                ' "15/03/2024 " once the date is converted to text.
                mDataRow!Campo1 = dar!FECHAEMISION & " " & dar!FECGRA
                mDataRow!Campo2 = dar!RUCCLIENTE
                mDataRow!Campo6 = dar!CLIENTE
                mDataRow!Campo38 = dar!DESCRIPCIONSUCURSAL
                mDataRow!Campo39 = dar!TELEFONOEMPRESA
                mDataRow!Campo40 = dar!DIRECCIONEMPRESA
                mDataRow!Campo18 = dar!MOTIVOEMI
                mDataRow!Campo12 = dar!RESPONSABLEEMI
                mDataRow!Campo9 = dar!FECHAEMISION
                mDataRow!Campo22 = dar!FECHATERMINO
                mDataRow!Campo7 = dar!DIRECCIONPARTIDA
                mDataRow!Campo8 = dar!DESCIUDADPARTIDA
                mDataRow!Campo36 = dar!DESDPTOPARTIDA
                mDataRow!Campo3 = dar!DIRECCIONLLEGADA
                mDataRow!Campo11 = dar!DESCIUDADLLEGADA
                mDataRow!Campo37 = dar!DESDPTOLLEGADA
                mDataRow!numero4 = dar!KMSRECORRIDOS
                mDataRow!numero5 = dar!NROCASAPARTIDA
                mDataRow!numero6 = dar!NROCASALLEGADA
                mDataRow!Campo28 = dar!TIPOTRANS
                mDataRow!Campo29 = dar!MODALIDADTRANS
                ' Only the cost-responsible text is lowercased here. The SQL already uppercased
                ' it, so a value read as "EMISOR" is stored as "emisor".
                mDataRow!Campo30 = dar!RESPONSABLECOSTO.ToString.ToLower
                mDataRow!Campo34 = dar!CONDICIONNEGO
                mDataRow!Campo17 = dar!VEHICULO
                mDataRow!Campo27 = dar!NROCHAPA
                mDataRow!Campo19 = dar!RUA
                mDataRow!Campo14 = dar!TIPOVEHICULO
                mDataRow!Campo25 = dar!PROVEEDOR
                mDataRow!Campo26 = dar!RUC
                mDataRow!Campo20 = dar!CONDUCTOR
                mDataRow!Campo21 = dar!CEDULACONDUCTOR
                mDataRow!Campo24 = dar!DIRECCIONCONDUCTOR
                ' The comparison of ELECTRONICO against a string relies on late-bound conversion.
                ' For TIPO 2, 3 and 4 the query returns 3, so Campo31 becomes an empty string. For
                ' TIPO 1 the view's value decides: 1 gives "Electronico", 3 gives an empty string,
                ' and anything else gives "Impreso".
                If dar!ELECTRONICO = "1" Then
                    mDataRow!Campo31 = "Electronico"
                ElseIf dar!ELECTRONICO = "3" Then
                    mDataRow!Campo31 = ""
                Else
                    mDataRow!Campo31 = "Impreso"
                End If
                ' These three assignments replace the branch values set from the header query
                ' above, and the last write wins. Campo39 ends up holding the telephone and Campo40
                ' the address.
                mDataRow!Campo38 = desSucursal
                mDataRow!Campo39 = telefonoSucursal
                mDataRow!Campo40 = direccionSucursal
                ' GRUPO is the constant 1 in every header query, so numero2 is always 1 for rows
                ' produced here.
                mDataRow!numero2 = dar!GRUPO

                ' mDataRow is detached until this Add. A failure in any assignment above means the
                ' row is never added to Cabecera.
                dts.Tables("Cabecera").Rows.Add(mDataRow)
            Loop
            ' HasRows is checked after the loop, and the detail query still runs when it is False.
            ' That leaves an empty Cabecera table but possibly filled Detalle rows.
            If dar.HasRows = False Then
                MsgBox("No se obtuvieron los datos a imprimir.", MsgBoxStyle.Exclamation, "ATENCIÓN")
            End If
            dar.Close()
            sql = ""

            ' The left join keeps items whose unit code has no UNIDADMEDIDADE match; for those
            ' items, unidamedida comes back null. Only CANTIDAD, CODIGOBARRA, unidamedida and
            ' PRODUCTO are copied to the report; the NumRemision and desunidadmmedida columns are
            ' read but not used.
            sql = "select NUMREMISION as NumRemision, " & vbCrLf &
                  "codigoInternoItem as CodigoBarra, ume.NUMUNIDADMEDIDADE as unidamedida, " & vbCrLf &
                  "ume.DESUNIDADMEDIDADE as desunidadmmedida, descripcionItem as Producto, " & vbCrLf &
                  "cantidadItem as Cantidad " & vbCrLf &
                  "from [dbo].[VISTA_DETALLE_NOTAREMISION_DE_PR]  v " & vbCrLf &
                  "left join UNIDADMEDIDADE ume on v.unidadMedida = ume.CODUNIDADMEDIDADE " & vbCrLf &
                  "where CODREMISION = @codremision/* and NUMREMISION = @NumRemision*/"

            ' The detail reader reuses the shared cnn. This is possible only because the header
            ' reader was closed just before.
            cmd = New SqlCommand(sql, cnn)
            cmd.Parameters.AddWithValue("@codremision", codremision)
            dar = cmd.ExecuteReader()
            ' This inner handler catches failures while reading items, so a bad item row stops the
            ' loop without reaching the outer handler. The rows already added stay in Detalle.
            Try
                Do While dar.Read
                    mDataRow = dts.Tables("Detalle").NewRow
                    ' cont counts the real item rows added. It starts at the Integer default of 0
                    ' and feeds the padding step below.
                    mDataRow!numero1 = dar!CANTIDAD
                    mDataRow!Campo4 = dar!CODIGOBARRA
                    mDataRow!Campo5 = dar!unidamedida
                    mDataRow!Campo2 = dar!PRODUCTO
                    dts.Tables("Detalle").Rows.Add(mDataRow)
                    cont = cont + 1
                Loop
                ' Detalle is padded with blank rows up to 14 rows in total, presumably to give the
                ' report layout a fixed item area. With 9 items, filas = 14 - 9 = 5 blank rows are
                ' added. With 14 or more items, nothing is added.
                If cont < 14 Then
                    Dim filas As New Integer
                    filas = 14 - cont

                    Dim i As Integer = 0
                    ' Each padding row sets only Campo2 to an empty string. Its other columns keep
                    ' the defaults from the XML schema, or DBNull.
                    For i = 0 To filas - 1
                        mDataRow = dts.Tables("Detalle").NewRow
                        mDataRow!Campo2 = ""
                        dts.Tables("Detalle").Rows.Add(mDataRow)
                    Next
                End If
            Catch ex As Exception
            Finally
                ' This Finally closes the detail reader and the connection once the items are
                ' read. The outer Finally then runs too and calls dar.Close and cn.Cerrar a second
                ' time on the same objects.
                dar.Close()
                cn.Cerrar(cnn)
            End Try
        Catch ex As Exception
        Finally
            ' The outer Finally covers failures that happen before the detail step, such as a bad
            ' header query or an empty sql when TIPO is not 1 to 4. The Nothing check covers the
            ' case where no reader has been assigned yet.
            If dar IsNot Nothing Then dar.Close()
            cn.Cerrar(cnn)
        End Try
        ' The same DataSet loaded from the XML file is returned, now with the Cabecera and Detalle
        ' rows added during this call.
        Return dts
    End Function

    Private Function ObtenerDatoSucursal(consulta As String, codremision As String) As Object
        Using cmdSucursal As New SqlCommand(consulta, cnn)
            cmdSucursal.Parameters.AddWithValue("@codremision", codremision)
            Dim resultado As Object = cmdSucursal.ExecuteScalar()
            ' ExecuteScalar returns Nothing when the query yields no rows. Returning DBNull.Value
            ' in that case gives the caller the database-null marker, so the value can be assigned
            ' straight into a DataRow column.
            If resultado Is Nothing Then
                Return DBNull.Value
            End If
            Return resultado
        End Using
    End Function

End Class
