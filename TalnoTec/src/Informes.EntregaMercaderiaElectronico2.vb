' Builds the data behind a printed delivery note (remisión). A DataSet whose schema comes from an
' XML file gets one "Cabecera" header row for each row of a header query, plus "Detalle" item rows
' padded to at least 14, and is then returned for the report to render. The steps run in a fixed
' order: read the XML, open a connection through BD.ABD, pick one of four header batches by TIPO,
' copy the header reader's columns into Campo fields, then run the detail query on the same
' connection. The command, reader, SQL text and helper are the shared cnn, cmd, dar, sql and
' funcion members, not locals, so this method reuses them and leaves its own instances in them.
' Failures inside the Try blocks are absorbed: the connection goes back through Abd.Cerrar and the
' DataSet is returned however far filling got.
Imports System.Data.SqlClient

Partial Public Class Informes

    ''' <summary>
    ''' The method has no Await, so the whole body runs synchronously on the caller's thread and the
    ''' returned Task is already complete. Direccion names the XML file that supplies the schema.
    ''' EmpCodigo selects the company whose RUCCONTRIBUYENTE fills Campo10. TIPO chooses the header
    ''' batch and codremision keys the REMISION row. codcomprobante, qr and cdc drive the QR image
    ''' and the code in Campo23.
    ''' </summary>
    Public Async Function ImpEntregaMercaderiaElectronico2(Direccion As String, EmpCodigo As Long, EmpDescripcion As String, NumRemision As String, num_comprobante As String, codcomprobante As Long, _
                                                                                fechaRemision As String, TIPO As Integer, codremision As String, url_api As String, qr As String, cdc As String) As Task(Of DataSet)
        ' The XML at Direccion must define tables named "Cabecera" and "Detalle" with the Campo,
        ' numero and Imagen1 columns written below. If a table is missing, ds.Tables(name) returns
        ' Nothing and the first NewRow on it throws. ReadXml sits outside the Try, so a missing or
        ' malformed file raises straight to the caller before any connection is opened.
        Dim ds As New DataSet
        ds.ReadXml(Direccion)
        ' The connection is also opened outside the Try, so a failure in Abrir reaches the caller
        ' directly. Once inside the Try, the connection is handed back through Abd.Cerrar by
        ' either the inner Finally or the outer Catch.
        Dim Abd As New BD.ABD
        cnn = Abd.Abrir
        Try
            ' sql is a shared member, so it is cleared first. With a TIPO other than 1 to 4 it
            ' stays empty, ExecuteReader then throws because the command has no text, and the
            ' outer Catch returns ds holding only what the XML supplied.
            sql = ""
            If TIPO = 1 Then
                ' The batch first resolves each related value into its own variable through a
                ' scalar subquery keyed by @CODREMISION, then emits one SELECT from
                ' V_NOTAREMISION_CABECERA joined to the note's branch. ISNULL inside a subquery
                ' only covers a NULL column; when no row matches, the variable itself is NULL. For
                ' example, a vehicle code with no VEHICULOS row leaves @MARCA and @CHAPA NULL. If
                ' a subquery finds more than one row, SQL Server raises an error and the whole
                ' batch fails.
                sql = "DECLARE @CODCIUDADSALIDA AS INT,@CODSUCURSAL AS INT,@MARCA AS VARCHAR(50), " & vbCrLf &
           "@CODVEHICULO AS INT,@CODREMISION AS INT,@CHAPA AS VARCHAR(10), @CHOFER AS VARCHAR(50), " & vbCrLf &
           "@CODCHOFER AS INT,@DOCUMENTOCHOFER AS VARCHAR(20),@DIRECCIONCHOFER AS VARCHAR(100), " & vbCrLf &
           "@PROVEEDOR AS VARCHAR(50),@CODVENTA AS INT,@KMSRECORRIDOS AS INT,@CONDICIONNEGO AS INT, " & vbCrLf &
           "@CODMODALIDADTRANSPORTE AS INT,@TIPOTRANSPORTE AS INT,@DESTIPOVEHICULO AS VARCHAR(50), " & vbCrLf &
           "@RESPONSABLECODIGO AS INT,@RESPONDABLECOSTO AS INT,@NUMEROREMISION AS VARCHAR(50) " & vbCrLf &
           "SET @CODREMISION = @CODREMISIONPARAM" & vbCrLf &
           "SET @CODSUCURSAL = (SELECT CODSUCURSAL FROM REMISION WHERE CODREMISION = @CODREMISION)" & vbCrLf &
           "SET @CODCIUDADSALIDA = (SELECT ISNULL(CODCIUDADDE,0) FROM SUCURSAL WHERE CODSUCURSAL = @CODSUCURSAL) " & vbCrLf &
           "SET @CODVEHICULO = (SELECT ISNULL(CODVEHICULO,0) FROM REMISION WHERE CODREMISION = @CODREMISION) " & vbCrLf &
           "SET @MARCA = (SELECT ISNULL(MARCA,'') FROM VEHICULOS WHERE CODVEHICULO = @CODVEHICULO) " & vbCrLf &
           "SET @CHAPA = (SELECT ISNULL(CHAPANRO,'') FROM VEHICULOS WHERE CODVEHICULO = @CODVEHICULO) " & vbCrLf &
           "SET @CODCHOFER = (SELECT ISNULL(CODCHOFER,0) FROM REMISION WHERE CODREMISION = @CODREMISION) " & vbCrLf &
           "SET @CHOFER = (SELECT ISNULL(DESCHOFER,'') FROM CHOFERES WHERE CODCHOFER = @CODCHOFER) " & vbCrLf &
           "SET @DOCUMENTOCHOFER = (SELECT ISNULL(CEDULA,'') FROM CHOFERES WHERE CODCHOFER = @CODCHOFER ) " & vbCrLf &
           "SET @DIRECCIONCHOFER = (SELECT DIRECCION FROM CHOFERES WHERE CODCHOFER = @CODCHOFER) " & vbCrLf &
           "SET @CODVENTA = (SELECT ISNULL(CODVENTA,0) FROM REMISION WHERE CODREMISION = @CODREMISION) " & vbCrLf &
           "SET @KMSRECORRIDOS = (SELECT ISNULL(KMSRECORRIDOS,1) FROM REMISION WHERE CODREMISION = @CODREMISION) " & vbCrLf &
           "SET @CONDICIONNEGO = (SELECT ISNULL(CODCONDICIONNEGOCIACION,0) FROM REMISION WHERE CODREMISION = @CODREMISION) " & vbCrLf &
           "SET @CODMODALIDADTRANSPORTE = (SELECT ISNULL(CODMODALIDADTRANSPORTE,1) FROM VEHICULOS WHERE CODVEHICULO = @CODVEHICULO) " & vbCrLf &
           "SET @TIPOTRANSPORTE = (SELECT CASE WHEN ISNULL(PROPIEDAD,0) = 0 THEN 1 ELSE 2 END AS TIPO FROM VEHICULOS WHERE CODVEHICULO = @CODVEHICULO) " & vbCrLf &
           "SET @DESTIPOVEHICULO = (SELECT ISNULL(DESTIPOVEHICULO,'') FROM TIPOVEHICULO WHERE CODTIPOVEHICULO = (SELECT " & vbCrLf &
           StrDup(22, vbTab) & "                    CODTIPOVEHICULO FROM VEHICULOS WHERE CODVEHICULO = @CODVEHICULO)) " & vbCrLf &
           "SET @RESPONSABLECODIGO = (SELECT ISNULL(CODRESPONSABLEREMISION,1) FROM REMISION WHERE CODREMISION = @CODREMISION) " & vbCrLf &
           "SET @RESPONDABLECOSTO = (SELECT ISNULL(CODRESPONSABLECOSTO,1) FROM REMISION WHERE CODREMISION = @CODREMISION) " & vbCrLf &
           "SET @NUMEROREMISION = (SELECT NUMREMISION FROM REMISION WHERE CODREMISION = @CODREMISION) " & vbCrLf &
           "/*      -----------------------------------------------      */ " & vbCrLf &
           "Select  @NUMEROREMISION As NUMERO, FECHAHORA As FECHAEMISION,1 As GRUPO ,'' AS FECGRA, " & vbCrLf &
           "FECHAHORA  FECHATERMINO, 0 As CODCLIENTE, V.NOMBRERAZONSOCIAL As CLIENTE, " & vbCrLf &
           "TIMBRADO as NumeroTimbrado, FECHAINITIMB as FechaInicioTimbrado, " & vbCrLf &
           "rucReceptor AS RUCCLIENTE,  " & vbCrLf &
           "CASE  RTRIM(ISNULL(S.DIRECCION,'')) WHEN '' THEN ''ELSE RTRIM(ISNULL(S.DIRECCION,'')) END AS direccionSalida " & vbCrLf &
           ", ISNULL(S.CODCIUDADDE,1) As NUMCIUDADPARTIDA, " & vbCrLf &
           "ISNULL((SELECT RTRIM(C.DESCIUDADDE) FROM CIUDADDE C WHERE C.CODCIUDADDE = @CODCIUDADSALIDA),'')DESCIUDADPARTIDA, " & vbCrLf &
           "(SELECT CC.CODDEPARTAMENTO FROM CIUDADDE CC WHERE CC.CODCIUDADDE = ISNULL(S.CODCIUDADDE,1)) AS NUMDPTOPARTIDA, " & vbCrLf &
           "ISNULL((SELECT RTRIM(C.DESDEPARTAMENTO) FROM CIUDADDE C WHERE C.CODCIUDADDE = @CODCIUDADSALIDA),'')DESDPTOPARTIDA, " & vbCrLf &
           "0 as NROCASAPARTIDA, " & vbCrLf &
           "ISNULL((SELECT RTRIM(C.DESCIUDADDE) FROM CIUDADDE C WHERE C.CODCIUDADDE=@CODCIUDADSALIDA),'') AS CIDTOPARTIDA, " & vbCrLf &
           "--ISNULL((SELECT RTRIM(C.DESCIUDADDE) FROM CIUDADDE C WHERE C.CODCIUDADDE= codigoCiudadEntrega),'') AS CIDTOLLEGADA, " & vbCrLf &
           "V.DIRECCION as DIRECCIONLLEGADA, " & vbCrLf &
           "--V.codigoCiudadEntrega As NUMCIUDADLLEGADA, " & vbCrLf &
           "ISNULL(descripcionCiudadReceptor,'') as DESCIUDADLLEGADA, " & vbCrLf &
           " V.codigoDepartamentoReceptor as NUMDPTOLLEGADA, " & vbCrLf &
           "ISNULL((SELECT RTRIM(C.DESDEPARTAMENTO) FROM CIUDADDE C WHERE C.CODCIUDADDE=codigoCiudadReceptor),'')as DESDPTOLLEGADA, '' as NROCASALLEGADA, " & vbCrLf &
           "0 AS CODVEHICULO,  " & vbCrLf &
           "@MARCA as VEHICULO, " & vbCrLf &
           "@CHAPA as NROCHAPA, '' as RUA,  " & vbCrLf &
           "0 CODCHOFER, @CHOFER as CONDUCTOR,@DOCUMENTOCHOFER as CEDULACONDUCTOR,@DIRECCIONCHOFER as DIRECCIONCONDUCTOR, " & vbCrLf &
           "'EMPRESA MODELO SRL' AS PROVEEDOR, '80000000-0' As RUC, '' As DIR_TRANS, " & vbCrLf &
           "0 AS CODCOMPROBANTE, '' AS DESCOMPROBANTE, '' NUMVENTA, @CODVENTA AS CODVENTA,'' AS NROTIMBRADO,'' AS FECHAVENTA,'' NROFACFLETE, " & vbCrLf &
           "@KMSRECORRIDOS AS KMSRECORRIDOS, 0 As PRECIOFLETE, 0 As IVAFLETE, " & vbCrLf &
           "UPPER(ISNULL((SELECT RTRIM(C.DESCONDICIONNEGOCIACION) FROM CONDICIONNEGOCIACION C WHERE C.CODCONDICIONNEGOCIACION= @CONDICIONNEGO),''))CONDICIONNEGO, " & vbCrLf &
           "UPPER(ISNULL((SELECT RTRIM(C.DESMODALIDADTRANSPORTE) FROM MODALIDADTRANSPORTE C WHERE C.CODMODALIDADTRANSPORTE=@CODMODALIDADTRANSPORTE),''))MODALIDADTRANS, " & vbCrLf &
           "Case WHEN @TIPOTRANSPORTE = 1 THEN 'PROPIO' ELSE 'TERCERO' END AS TIPOTRANS, " & vbCrLf &
           " ELECTRONICO AS ELECTRONICO, " & vbCrLf &
           "UPPER(ISNULL((SELECT RTRIM(C.DESMOTIVOEMISION) FROM MOTIVOEMISION C WHERE C.CODMOTIVOEMISION= V.MOTIVOEMISION And C.CODTIPOMOTIVO=7),''))MOTIVOEMI, " & vbCrLf &
           "UPPER(ISNULL((SELECT RTRIM(C.DESRESPONSABLEREMISION) FROM RESPONSABLEREMISION C WHERE C.CODRESPONSABLEREMISION = @RESPONSABLECODIGO ),''))RESPONSABLEEMI, " & vbCrLf &
           "UPPER(@DESTIPOVEHICULO)TIPOVEHICULO,UPPER(ISNULL((SELECT RTRIM(C.DESRESPONSABLECOSTO) FROM RESPONSABLECOSTO C WHERE C.CODRESPONSABLECOSTO= @RESPONDABLECOSTO),''))RESPONSABLECOSTO,  ISNULL(S.DESSUCURSAL,0) AS DESCRIPCIONSUCURSAL, ISNULL(S.TELEFONO,0) AS TELEFONOEMPRESA,  ISNULL(S.DIRECCION,0) AS DIRECCIONEMPRESA " & vbCrLf &
           "From [dbo].[V_NOTAREMISION_CABECERA] V " & vbCrLf &
           "INNER JOIN SUCURSAL S ON S.CODSUCURSAL = (SELECT CODSUCURSAL FROM REMISION WHERE CODREMISION = @CODREMISION) " & vbCrLf &
           "Where ID_DE = @CODREMISION"

            ElseIf TIPO = 2 Then
                ' TIPO 2 adds three lookups: the note's CODTRANSFERENCIA, the destination branch
                ' code from TRANFERENCIA, and that branch's DESSUCURSAL. It reports that
                ' description as CLIENTE in place of the view's NOMBRERAZONSOCIAL; the other
                ' columns match the TIPO 1 batch. When the note has no transfer the chain yields
                ' NULL, and Campo6 receives DBNull.Value.
                sql = " DECLARE @CODCIUDADSALIDA AS INT,@CODSUCURSAL AS INT,@MARCA AS VARCHAR(50), " & vbCrLf &
           "@CODVEHICULO AS INT,@CODREMISION AS INT,@CHAPA AS VARCHAR(10), @CHOFER AS VARCHAR(50)," & vbCrLf &
           "@CODCHOFER AS INT,@DOCUMENTOCHOFER AS VARCHAR(20),@DIRECCIONCHOFER AS VARCHAR(100), " & vbCrLf &
           "@PROVEEDOR AS VARCHAR(50),@CODVENTA AS INT,@KMSRECORRIDOS AS INT,@CONDICIONNEGO AS INT," & vbCrLf &
           "@CODMODALIDADTRANSPORTE AS INT,@TIPOTRANSPORTE AS INT,@DESTIPOVEHICULO AS VARCHAR(50), " & vbCrLf &
           "@RESPONSABLECODIGO AS INT,@RESPONDABLECOSTO AS INT,@NUMEROREMISION AS VARCHAR(50), " & vbCrLf &
           "@SUCURSALDESTINO AS VARCHAR(50),@CODSUCURSALDESTINO AS INT,@CODTRANSFERENCIA AS INT " & vbCrLf &
           "SET @CODREMISION = @CODREMISIONPARAM" & vbCrLf &
           "SET @CODSUCURSAL = (SELECT CODSUCURSAL FROM REMISION WHERE CODREMISION = @CODREMISION) " & vbCrLf &
           "SET @CODCIUDADSALIDA = (SELECT ISNULL(CODCIUDADDE,0) FROM SUCURSAL WHERE CODSUCURSAL = @CODSUCURSAL) " & vbCrLf &
           "SET @CODVEHICULO = (SELECT ISNULL(CODVEHICULO,0) FROM REMISION WHERE CODREMISION = @CODREMISION) " & vbCrLf &
           "SET @MARCA = (SELECT ISNULL(MARCA,'') FROM VEHICULOS WHERE CODVEHICULO = @CODVEHICULO) " & vbCrLf &
           "SET @CHAPA = (SELECT ISNULL(CHAPANRO,'') FROM VEHICULOS WHERE CODVEHICULO = @CODVEHICULO) " & vbCrLf &
           "SET @CODCHOFER = (SELECT ISNULL(CODCHOFER,0) FROM REMISION WHERE CODREMISION = @CODREMISION) " & vbCrLf &
           "SET @CHOFER = (SELECT ISNULL(DESCHOFER,'') FROM CHOFERES WHERE CODCHOFER = @CODCHOFER) " & vbCrLf &
           "SET @DOCUMENTOCHOFER = (SELECT ISNULL(CEDULA,'') FROM CHOFERES WHERE CODCHOFER = @CODCHOFER ) " & vbCrLf &
           "SET @DIRECCIONCHOFER = (SELECT DIRECCION FROM CHOFERES WHERE CODCHOFER = @CODCHOFER) " & vbCrLf &
           "SET @CODVENTA = (SELECT ISNULL(CODVENTA,0) FROM REMISION WHERE CODREMISION = @CODREMISION) " & vbCrLf &
           "SET @KMSRECORRIDOS = (SELECT ISNULL(KMSRECORRIDOS,1) FROM REMISION WHERE CODREMISION = @CODREMISION) " & vbCrLf &
           "SET @CONDICIONNEGO = (SELECT ISNULL(CODCONDICIONNEGOCIACION,0) FROM REMISION WHERE CODREMISION = @CODREMISION) " & vbCrLf &
           "SET @CODMODALIDADTRANSPORTE = (SELECT ISNULL(CODMODALIDADTRANSPORTE,1) FROM VEHICULOS WHERE CODVEHICULO = @CODVEHICULO) " & vbCrLf &
           "SET @TIPOTRANSPORTE = (SELECT CASE WHEN ISNULL(PROPIEDAD,0) = 0 THEN 1 ELSE 2 END AS TIPO FROM VEHICULOS WHERE CODVEHICULO = @CODVEHICULO) " & vbCrLf &
           "SET @DESTIPOVEHICULO = (SELECT ISNULL(DESTIPOVEHICULO,'') FROM TIPOVEHICULO WHERE CODTIPOVEHICULO = (SELECT " & vbCrLf &
           StrDup(22, vbTab) & "                    CODTIPOVEHICULO FROM VEHICULOS WHERE CODVEHICULO = @CODVEHICULO)) " & vbCrLf &
           "SET @RESPONSABLECODIGO = (SELECT ISNULL(CODRESPONSABLEREMISION,1) FROM REMISION WHERE CODREMISION = @CODREMISION) " & vbCrLf &
           "SET @RESPONDABLECOSTO = (SELECT ISNULL(CODRESPONSABLECOSTO,1) FROM REMISION WHERE CODREMISION = @CODREMISION) " & vbCrLf &
           "SET @NUMEROREMISION = (SELECT NUMREMISION FROM REMISION WHERE CODREMISION = @CODREMISION) " & vbCrLf &
           "SET @CODTRANSFERENCIA = (SELECT CODTRANSFERENCIA FROM REMISION WHERE CODREMISION = @CODREMISION) " & vbCrLf &
           "SET @CODSUCURSALDESTINO = (SELECT SUCURSALDESTINO FROM TRANFERENCIA WHERE CODTRANSFERENCIA = @CODTRANSFERENCIA) " & vbCrLf &
           "SET @SUCURSALDESTINO = (SELECT DESSUCURSAL FROM SUCURSAL WHERE CODSUCURSAL = @CODSUCURSALDESTINO) " & vbCrLf &
           "/*      -----------------------------------------------      */ " & vbCrLf &
           " " & vbCrLf &
           "Select  @NUMEROREMISION As NUMERO, FECHAHORA As FECHAEMISION,1 As GRUPO ,'' AS FECGRA, " & vbCrLf &
           "FECHAHORA  FECHATERMINO, 0 As CODCLIENTE, @SUCURSALDESTINO As CLIENTE, " & vbCrLf &
           "TIMBRADO as NumeroTimbrado, FECHAINITIMB as FechaInicioTimbrado, " & vbCrLf &
           "rucReceptor AS RUCCLIENTE, " & vbCrLf &
           "CASE  RTRIM(ISNULL(S.DIRECCION,'')) WHEN '' THEN ''ELSE RTRIM(ISNULL(S.DIRECCION,'')) END AS direccionSalida " & vbCrLf &
           ", ISNULL(S.CODCIUDADDE,1) As NUMCIUDADPARTIDA, " & vbCrLf &
           "ISNULL((SELECT RTRIM(C.DESCIUDADDE) FROM CIUDADDE C WHERE C.CODCIUDADDE = @CODCIUDADSALIDA),'')DESCIUDADPARTIDA, " & vbCrLf &
           "(SELECT CC.CODDEPARTAMENTO FROM CIUDADDE CC WHERE CC.CODCIUDADDE = ISNULL(S.CODCIUDADDE,1)) AS NUMDPTOPARTIDA, " & vbCrLf &
           "ISNULL((SELECT RTRIM(C.DESDEPARTAMENTO) FROM CIUDADDE C WHERE C.CODCIUDADDE = @CODCIUDADSALIDA),'')DESDPTOPARTIDA, " & vbCrLf &
           " 0 as NROCASAPARTIDA, " & vbCrLf &
           " ISNULL((SELECT RTRIM(C.DESCIUDADDE) FROM CIUDADDE C WHERE C.CODCIUDADDE=@CODCIUDADSALIDA),'') AS CIDTOPARTIDA, " & vbCrLf &
           "--ISNULL((SELECT RTRIM(C.DESCIUDADDE) FROM CIUDADDE C WHERE C.CODCIUDADDE= codigoCiudadEntrega),'') AS CIDTOLLEGADA, " & vbCrLf &
           "V.DIRECCION as DIRECCIONLLEGADA, " & vbCrLf &
           "--V.codigoCiudadEntrega As NUMCIUDADLLEGADA, " & vbCrLf &
           " ISNULL(descripcionCiudadReceptor,'') as DESCIUDADLLEGADA, " & vbCrLf &
           " V.codigoDepartamentoReceptor as NUMDPTOLLEGADA, " & vbCrLf &
           "ISNULL((SELECT RTRIM(C.DESDEPARTAMENTO) FROM CIUDADDE C WHERE C.CODCIUDADDE=codigoCiudadReceptor),'')as DESDPTOLLEGADA, '' as NROCASALLEGADA, " & vbCrLf &
           "0 AS CODVEHICULO,  " & vbCrLf &
           "@MARCA as VEHICULO, " & vbCrLf &
           "@CHAPA as NROCHAPA, '' as RUA,  " & vbCrLf &
           "0 CODCHOFER, @CHOFER as CONDUCTOR,@DOCUMENTOCHOFER as CEDULACONDUCTOR,@DIRECCIONCHOFER as DIRECCIONCONDUCTOR, " & vbCrLf &
           "'EMPRESA MODELO SRL' AS PROVEEDOR, '80000000-0' As RUC, '' As DIR_TRANS, " & vbCrLf &
           "0 AS CODCOMPROBANTE, '' AS DESCOMPROBANTE, '' NUMVENTA, @CODVENTA AS CODVENTA,'' AS NROTIMBRADO,'' AS FECHAVENTA,'' NROFACFLETE, " & vbCrLf &
           "@KMSRECORRIDOS AS KMSRECORRIDOS, 0 As PRECIOFLETE, 0 As IVAFLETE, " & vbCrLf &
           "UPPER(ISNULL((SELECT RTRIM(C.DESCONDICIONNEGOCIACION) FROM CONDICIONNEGOCIACION C WHERE C.CODCONDICIONNEGOCIACION= @CONDICIONNEGO),''))CONDICIONNEGO, " & vbCrLf &
           "UPPER(ISNULL((SELECT RTRIM(C.DESMODALIDADTRANSPORTE) FROM MODALIDADTRANSPORTE C WHERE C.CODMODALIDADTRANSPORTE=@CODMODALIDADTRANSPORTE),''))MODALIDADTRANS, " & vbCrLf &
           "Case WHEN @TIPOTRANSPORTE = 1 THEN 'PROPIO' ELSE 'TERCERO' END AS TIPOTRANS, " & vbCrLf &
           " ELECTRONICO AS ELECTRONICO, " & vbCrLf &
           "UPPER(ISNULL((SELECT RTRIM(C.DESMOTIVOEMISION) FROM MOTIVOEMISION C WHERE C.CODMOTIVOEMISION= V.MOTIVOEMISION And C.CODTIPOMOTIVO=7),''))MOTIVOEMI, " & vbCrLf &
           "UPPER(ISNULL((SELECT RTRIM(C.DESRESPONSABLEREMISION) FROM RESPONSABLEREMISION C WHERE C.CODRESPONSABLEREMISION = @RESPONSABLECODIGO ),''))RESPONSABLEEMI, " & vbCrLf &
           "UPPER(@DESTIPOVEHICULO)TIPOVEHICULO,UPPER(ISNULL((SELECT RTRIM(C.DESRESPONSABLECOSTO) FROM RESPONSABLECOSTO C WHERE C.CODRESPONSABLECOSTO= @RESPONDABLECOSTO),''))RESPONSABLECOSTO,  ISNULL(S.DESSUCURSAL,0) AS DESCRIPCIONSUCURSAL, ISNULL(S.TELEFONO,0) AS TELEFONOEMPRESA,  ISNULL(S.DIRECCION,0) AS DIRECCIONEMPRESA " & vbCrLf &
           "From [dbo].[V_NOTAREMISION_CABECERA] V " & vbCrLf &
           "INNER JOIN SUCURSAL S ON S.CODSUCURSAL = (SELECT CODSUCURSAL FROM REMISION WHERE CODREMISION = @CODREMISION)  " & vbCrLf &
           "Where ID_DE = @CODREMISION/* And NumRemision ='0010030000006'*/"

            ElseIf TIPO = 3 Then
                ' TIPO 3 sends the same batch text as TIPO 1, so an edit to one branch's query
                ' must be copied to the others to keep them aligned. TIPOTRANS comes from
                ' @TIPOTRANSPORTE: a PROPIEDAD of 0 or NULL gives 1 and 'PROPIO', any other value
                ' gives 2 and 'TERCERO'. With no matching vehicle row, @TIPOTRANSPORTE is NULL,
                ' the test NULL = 1 is not true, and the column reads 'TERCERO'.
                sql = "DECLARE @CODCIUDADSALIDA AS INT,@CODSUCURSAL AS INT,@MARCA AS VARCHAR(50), " & vbCrLf &
           "@CODVEHICULO AS INT,@CODREMISION AS INT,@CHAPA AS VARCHAR(10), @CHOFER AS VARCHAR(50), " & vbCrLf &
           "@CODCHOFER AS INT,@DOCUMENTOCHOFER AS VARCHAR(20),@DIRECCIONCHOFER AS VARCHAR(100), " & vbCrLf &
           "@PROVEEDOR AS VARCHAR(50),@CODVENTA AS INT,@KMSRECORRIDOS AS INT,@CONDICIONNEGO AS INT, " & vbCrLf &
           "@CODMODALIDADTRANSPORTE AS INT,@TIPOTRANSPORTE AS INT,@DESTIPOVEHICULO AS VARCHAR(50), " & vbCrLf &
           "@RESPONSABLECODIGO AS INT,@RESPONDABLECOSTO AS INT,@NUMEROREMISION AS VARCHAR(50) " & vbCrLf &
           "SET @CODREMISION = @CODREMISIONPARAM" & vbCrLf &
           "SET @CODSUCURSAL = (SELECT CODSUCURSAL FROM REMISION WHERE CODREMISION = @CODREMISION)" & vbCrLf &
           "SET @CODCIUDADSALIDA = (SELECT ISNULL(CODCIUDADDE,0) FROM SUCURSAL WHERE CODSUCURSAL = @CODSUCURSAL) " & vbCrLf &
           "SET @CODVEHICULO = (SELECT ISNULL(CODVEHICULO,0) FROM REMISION WHERE CODREMISION = @CODREMISION) " & vbCrLf &
           "SET @MARCA = (SELECT ISNULL(MARCA,'') FROM VEHICULOS WHERE CODVEHICULO = @CODVEHICULO) " & vbCrLf &
           "SET @CHAPA = (SELECT ISNULL(CHAPANRO,'') FROM VEHICULOS WHERE CODVEHICULO = @CODVEHICULO) " & vbCrLf &
           "SET @CODCHOFER = (SELECT ISNULL(CODCHOFER,0) FROM REMISION WHERE CODREMISION = @CODREMISION) " & vbCrLf &
           "SET @CHOFER = (SELECT ISNULL(DESCHOFER,'') FROM CHOFERES WHERE CODCHOFER = @CODCHOFER) " & vbCrLf &
           "SET @DOCUMENTOCHOFER = (SELECT ISNULL(CEDULA,'') FROM CHOFERES WHERE CODCHOFER = @CODCHOFER ) " & vbCrLf &
           "SET @DIRECCIONCHOFER = (SELECT DIRECCION FROM CHOFERES WHERE CODCHOFER = @CODCHOFER) " & vbCrLf &
           "SET @CODVENTA = (SELECT ISNULL(CODVENTA,0) FROM REMISION WHERE CODREMISION = @CODREMISION) " & vbCrLf &
           "SET @KMSRECORRIDOS = (SELECT ISNULL(KMSRECORRIDOS,1) FROM REMISION WHERE CODREMISION = @CODREMISION) " & vbCrLf &
           "SET @CONDICIONNEGO = (SELECT ISNULL(CODCONDICIONNEGOCIACION,0) FROM REMISION WHERE CODREMISION = @CODREMISION) " & vbCrLf &
           "SET @CODMODALIDADTRANSPORTE = (SELECT ISNULL(CODMODALIDADTRANSPORTE,1) FROM VEHICULOS WHERE CODVEHICULO = @CODVEHICULO) " & vbCrLf &
           "SET @TIPOTRANSPORTE = (SELECT CASE WHEN ISNULL(PROPIEDAD,0) = 0 THEN 1 ELSE 2 END AS TIPO FROM VEHICULOS WHERE CODVEHICULO = @CODVEHICULO) " & vbCrLf &
           "SET @DESTIPOVEHICULO = (SELECT ISNULL(DESTIPOVEHICULO,'') FROM TIPOVEHICULO WHERE CODTIPOVEHICULO = (SELECT " & vbCrLf &
           StrDup(22, vbTab) & "                    CODTIPOVEHICULO FROM VEHICULOS WHERE CODVEHICULO = @CODVEHICULO)) " & vbCrLf &
           "SET @RESPONSABLECODIGO = (SELECT ISNULL(CODRESPONSABLEREMISION,1) FROM REMISION WHERE CODREMISION = @CODREMISION) " & vbCrLf &
           "SET @RESPONDABLECOSTO = (SELECT ISNULL(CODRESPONSABLECOSTO,1) FROM REMISION WHERE CODREMISION = @CODREMISION) " & vbCrLf &
           "SET @NUMEROREMISION = (SELECT NUMREMISION FROM REMISION WHERE CODREMISION = @CODREMISION) " & vbCrLf &
           "/*      -----------------------------------------------      */ " & vbCrLf &
           "Select  @NUMEROREMISION As NUMERO, FECHAHORA As FECHAEMISION,1 As GRUPO ,'' AS FECGRA, " & vbCrLf &
           "FECHAHORA  FECHATERMINO, 0 As CODCLIENTE, V.NOMBRERAZONSOCIAL As CLIENTE, " & vbCrLf &
           "TIMBRADO as NumeroTimbrado, FECHAINITIMB as FechaInicioTimbrado, " & vbCrLf &
           "rucReceptor AS RUCCLIENTE,  " & vbCrLf &
           "CASE  RTRIM(ISNULL(S.DIRECCION,'')) WHEN '' THEN ''ELSE RTRIM(ISNULL(S.DIRECCION,'')) END AS direccionSalida " & vbCrLf &
           ", ISNULL(S.CODCIUDADDE,1) As NUMCIUDADPARTIDA, " & vbCrLf &
           "ISNULL((SELECT RTRIM(C.DESCIUDADDE) FROM CIUDADDE C WHERE C.CODCIUDADDE = @CODCIUDADSALIDA),'')DESCIUDADPARTIDA, " & vbCrLf &
           "(SELECT CC.CODDEPARTAMENTO FROM CIUDADDE CC WHERE CC.CODCIUDADDE = ISNULL(S.CODCIUDADDE,1)) AS NUMDPTOPARTIDA, " & vbCrLf &
           "ISNULL((SELECT RTRIM(C.DESDEPARTAMENTO) FROM CIUDADDE C WHERE C.CODCIUDADDE = @CODCIUDADSALIDA),'')DESDPTOPARTIDA, " & vbCrLf &
           "0 as NROCASAPARTIDA, " & vbCrLf &
           "ISNULL((SELECT RTRIM(C.DESCIUDADDE) FROM CIUDADDE C WHERE C.CODCIUDADDE=@CODCIUDADSALIDA),'') AS CIDTOPARTIDA, " & vbCrLf &
           "--ISNULL((SELECT RTRIM(C.DESCIUDADDE) FROM CIUDADDE C WHERE C.CODCIUDADDE= codigoCiudadEntrega),'') AS CIDTOLLEGADA, " & vbCrLf &
           "V.DIRECCION as DIRECCIONLLEGADA, " & vbCrLf &
           "--V.codigoCiudadEntrega As NUMCIUDADLLEGADA, " & vbCrLf &
           "ISNULL(descripcionCiudadReceptor,'') as DESCIUDADLLEGADA, " & vbCrLf &
           " V.codigoDepartamentoReceptor as NUMDPTOLLEGADA, " & vbCrLf &
           "ISNULL((SELECT RTRIM(C.DESDEPARTAMENTO) FROM CIUDADDE C WHERE C.CODCIUDADDE=codigoCiudadReceptor),'')as DESDPTOLLEGADA, '' as NROCASALLEGADA, " & vbCrLf &
           "0 AS CODVEHICULO,  " & vbCrLf &
           "@MARCA as VEHICULO, " & vbCrLf &
           "@CHAPA as NROCHAPA, '' as RUA,  " & vbCrLf &
           "0 CODCHOFER, @CHOFER as CONDUCTOR,@DOCUMENTOCHOFER as CEDULACONDUCTOR,@DIRECCIONCHOFER as DIRECCIONCONDUCTOR, " & vbCrLf &
           "'EMPRESA MODELO SRL' AS PROVEEDOR, '80000000-0' As RUC, '' As DIR_TRANS, " & vbCrLf &
           "0 AS CODCOMPROBANTE, '' AS DESCOMPROBANTE, '' NUMVENTA, @CODVENTA AS CODVENTA,'' AS NROTIMBRADO,'' AS FECHAVENTA,'' NROFACFLETE, " & vbCrLf &
           "@KMSRECORRIDOS AS KMSRECORRIDOS, 0 As PRECIOFLETE, 0 As IVAFLETE, " & vbCrLf &
           "UPPER(ISNULL((SELECT RTRIM(C.DESCONDICIONNEGOCIACION) FROM CONDICIONNEGOCIACION C WHERE C.CODCONDICIONNEGOCIACION= @CONDICIONNEGO),''))CONDICIONNEGO, " & vbCrLf &
           "UPPER(ISNULL((SELECT RTRIM(C.DESMODALIDADTRANSPORTE) FROM MODALIDADTRANSPORTE C WHERE C.CODMODALIDADTRANSPORTE=@CODMODALIDADTRANSPORTE),''))MODALIDADTRANS, " & vbCrLf &
           "Case WHEN @TIPOTRANSPORTE = 1 THEN 'PROPIO' ELSE 'TERCERO' END AS TIPOTRANS, " & vbCrLf &
           " ELECTRONICO AS ELECTRONICO, " & vbCrLf &
           "UPPER(ISNULL((SELECT RTRIM(C.DESMOTIVOEMISION) FROM MOTIVOEMISION C WHERE C.CODMOTIVOEMISION= V.MOTIVOEMISION And C.CODTIPOMOTIVO=7),''))MOTIVOEMI, " & vbCrLf &
           "UPPER(ISNULL((SELECT RTRIM(C.DESRESPONSABLEREMISION) FROM RESPONSABLEREMISION C WHERE C.CODRESPONSABLEREMISION = @RESPONSABLECODIGO ),''))RESPONSABLEEMI, " & vbCrLf &
           "UPPER(@DESTIPOVEHICULO)TIPOVEHICULO,UPPER(ISNULL((SELECT RTRIM(C.DESRESPONSABLECOSTO) FROM RESPONSABLECOSTO C WHERE C.CODRESPONSABLECOSTO= @RESPONDABLECOSTO),''))RESPONSABLECOSTO,  ISNULL(S.DESSUCURSAL,0) AS DESCRIPCIONSUCURSAL, ISNULL(S.TELEFONO,0) AS TELEFONOEMPRESA,  ISNULL(S.DIRECCION,0) AS DIRECCIONEMPRESA " & vbCrLf &
           "From [dbo].[V_NOTAREMISION_CABECERA] V " & vbCrLf &
           "INNER JOIN SUCURSAL S ON S.CODSUCURSAL = (SELECT CODSUCURSAL FROM REMISION WHERE CODREMISION = @CODREMISION) " & vbCrLf &
           "Where ID_DE = @CODREMISION"

            ElseIf TIPO = 4 Then
                ' TIPO 4 also repeats the TIPO 1 batch. Its defaults differ by column: a NULL
                ' KMSRECORRIDOS becomes 1 and a NULL responsible code becomes 1 before its
                ' description lookup. The branch name, phone and address fall back to 0 through
                ' ISNULL(...,0), until the later SUCURSAL lookups overwrite those three header
                ' fields.
                sql = "DECLARE @CODCIUDADSALIDA AS INT,@CODSUCURSAL AS INT,@MARCA AS VARCHAR(50), " & vbCrLf &
           "@CODVEHICULO AS INT,@CODREMISION AS INT,@CHAPA AS VARCHAR(10), @CHOFER AS VARCHAR(50), " & vbCrLf &
           "@CODCHOFER AS INT,@DOCUMENTOCHOFER AS VARCHAR(20),@DIRECCIONCHOFER AS VARCHAR(100), " & vbCrLf &
           "@PROVEEDOR AS VARCHAR(50),@CODVENTA AS INT,@KMSRECORRIDOS AS INT,@CONDICIONNEGO AS INT, " & vbCrLf &
           "@CODMODALIDADTRANSPORTE AS INT,@TIPOTRANSPORTE AS INT,@DESTIPOVEHICULO AS VARCHAR(50), " & vbCrLf &
           "@RESPONSABLECODIGO AS INT,@RESPONDABLECOSTO AS INT,@NUMEROREMISION AS VARCHAR(50) " & vbCrLf &
           "SET @CODREMISION = @CODREMISIONPARAM" & vbCrLf &
           "SET @CODSUCURSAL = (SELECT CODSUCURSAL FROM REMISION WHERE CODREMISION = @CODREMISION)" & vbCrLf &
           "SET @CODCIUDADSALIDA = (SELECT ISNULL(CODCIUDADDE,0) FROM SUCURSAL WHERE CODSUCURSAL = @CODSUCURSAL) " & vbCrLf &
           "SET @CODVEHICULO = (SELECT ISNULL(CODVEHICULO,0) FROM REMISION WHERE CODREMISION = @CODREMISION) " & vbCrLf &
           "SET @MARCA = (SELECT ISNULL(MARCA,'') FROM VEHICULOS WHERE CODVEHICULO = @CODVEHICULO) " & vbCrLf &
           "SET @CHAPA = (SELECT ISNULL(CHAPANRO,'') FROM VEHICULOS WHERE CODVEHICULO = @CODVEHICULO) " & vbCrLf &
           "SET @CODCHOFER = (SELECT ISNULL(CODCHOFER,0) FROM REMISION WHERE CODREMISION = @CODREMISION) " & vbCrLf &
           "SET @CHOFER = (SELECT ISNULL(DESCHOFER,'') FROM CHOFERES WHERE CODCHOFER = @CODCHOFER) " & vbCrLf &
           "SET @DOCUMENTOCHOFER = (SELECT ISNULL(CEDULA,'') FROM CHOFERES WHERE CODCHOFER = @CODCHOFER ) " & vbCrLf &
           "SET @DIRECCIONCHOFER = (SELECT DIRECCION FROM CHOFERES WHERE CODCHOFER = @CODCHOFER) " & vbCrLf &
           "SET @CODVENTA = (SELECT ISNULL(CODVENTA,0) FROM REMISION WHERE CODREMISION = @CODREMISION) " & vbCrLf &
           "SET @KMSRECORRIDOS = (SELECT ISNULL(KMSRECORRIDOS,1) FROM REMISION WHERE CODREMISION = @CODREMISION) " & vbCrLf &
           "SET @CONDICIONNEGO = (SELECT ISNULL(CODCONDICIONNEGOCIACION,0) FROM REMISION WHERE CODREMISION = @CODREMISION) " & vbCrLf &
           "SET @CODMODALIDADTRANSPORTE = (SELECT ISNULL(CODMODALIDADTRANSPORTE,1) FROM VEHICULOS WHERE CODVEHICULO = @CODVEHICULO) " & vbCrLf &
           "SET @TIPOTRANSPORTE = (SELECT CASE WHEN ISNULL(PROPIEDAD,0) = 0 THEN 1 ELSE 2 END AS TIPO FROM VEHICULOS WHERE CODVEHICULO = @CODVEHICULO) " & vbCrLf &
           "SET @DESTIPOVEHICULO = (SELECT ISNULL(DESTIPOVEHICULO,'') FROM TIPOVEHICULO WHERE CODTIPOVEHICULO = (SELECT " & vbCrLf &
           StrDup(22, vbTab) & "                    CODTIPOVEHICULO FROM VEHICULOS WHERE CODVEHICULO = @CODVEHICULO)) " & vbCrLf &
           "SET @RESPONSABLECODIGO = (SELECT ISNULL(CODRESPONSABLEREMISION,1) FROM REMISION WHERE CODREMISION = @CODREMISION) " & vbCrLf &
           "SET @RESPONDABLECOSTO = (SELECT ISNULL(CODRESPONSABLECOSTO,1) FROM REMISION WHERE CODREMISION = @CODREMISION) " & vbCrLf &
           "SET @NUMEROREMISION = (SELECT NUMREMISION FROM REMISION WHERE CODREMISION = @CODREMISION) " & vbCrLf &
           "/*      -----------------------------------------------      */ " & vbCrLf &
           "Select  @NUMEROREMISION As NUMERO, FECHAHORA As FECHAEMISION,1 As GRUPO ,'' AS FECGRA, " & vbCrLf &
           "FECHAHORA  FECHATERMINO, 0 As CODCLIENTE, V.NOMBRERAZONSOCIAL As CLIENTE, " & vbCrLf &
           "TIMBRADO as NumeroTimbrado, FECHAINITIMB as FechaInicioTimbrado, " & vbCrLf &
           "rucReceptor AS RUCCLIENTE,  " & vbCrLf &
           "CASE  RTRIM(ISNULL(S.DIRECCION,'')) WHEN '' THEN ''ELSE RTRIM(ISNULL(S.DIRECCION,'')) END AS direccionSalida " & vbCrLf &
           ", ISNULL(S.CODCIUDADDE,1) As NUMCIUDADPARTIDA, " & vbCrLf &
           "ISNULL((SELECT RTRIM(C.DESCIUDADDE) FROM CIUDADDE C WHERE C.CODCIUDADDE = @CODCIUDADSALIDA),'')DESCIUDADPARTIDA, " & vbCrLf &
           "(SELECT CC.CODDEPARTAMENTO FROM CIUDADDE CC WHERE CC.CODCIUDADDE = ISNULL(S.CODCIUDADDE,1)) AS NUMDPTOPARTIDA, " & vbCrLf &
           "ISNULL((SELECT RTRIM(C.DESDEPARTAMENTO) FROM CIUDADDE C WHERE C.CODCIUDADDE = @CODCIUDADSALIDA),'')DESDPTOPARTIDA, " & vbCrLf &
           "0 as NROCASAPARTIDA, " & vbCrLf &
           "ISNULL((SELECT RTRIM(C.DESCIUDADDE) FROM CIUDADDE C WHERE C.CODCIUDADDE=@CODCIUDADSALIDA),'') AS CIDTOPARTIDA, " & vbCrLf &
           "--ISNULL((SELECT RTRIM(C.DESCIUDADDE) FROM CIUDADDE C WHERE C.CODCIUDADDE= codigoCiudadEntrega),'') AS CIDTOLLEGADA, " & vbCrLf &
           "V.DIRECCION as DIRECCIONLLEGADA, " & vbCrLf &
           "--V.codigoCiudadEntrega As NUMCIUDADLLEGADA, " & vbCrLf &
           "ISNULL(descripcionCiudadReceptor,'') as DESCIUDADLLEGADA, " & vbCrLf &
           " V.codigoDepartamentoReceptor as NUMDPTOLLEGADA, " & vbCrLf &
           "ISNULL((SELECT RTRIM(C.DESDEPARTAMENTO) FROM CIUDADDE C WHERE C.CODCIUDADDE=codigoCiudadReceptor),'')as DESDPTOLLEGADA, '' as NROCASALLEGADA, " & vbCrLf &
           "0 AS CODVEHICULO,  " & vbCrLf &
           "@MARCA as VEHICULO, " & vbCrLf &
           "@CHAPA as NROCHAPA, '' as RUA,  " & vbCrLf &
           "0 CODCHOFER, @CHOFER as CONDUCTOR,@DOCUMENTOCHOFER as CEDULACONDUCTOR,@DIRECCIONCHOFER as DIRECCIONCONDUCTOR, " & vbCrLf &
           "'EMPRESA MODELO SRL' AS PROVEEDOR, '80000000-0' As RUC, '' As DIR_TRANS, " & vbCrLf &
           "0 AS CODCOMPROBANTE, '' AS DESCOMPROBANTE, '' NUMVENTA, @CODVENTA AS CODVENTA,'' AS NROTIMBRADO,'' AS FECHAVENTA,'' NROFACFLETE, " & vbCrLf &
           "@KMSRECORRIDOS AS KMSRECORRIDOS, 0 As PRECIOFLETE, 0 As IVAFLETE, " & vbCrLf &
           "UPPER(ISNULL((SELECT RTRIM(C.DESCONDICIONNEGOCIACION) FROM CONDICIONNEGOCIACION C WHERE C.CODCONDICIONNEGOCIACION= @CONDICIONNEGO),''))CONDICIONNEGO, " & vbCrLf &
           "UPPER(ISNULL((SELECT RTRIM(C.DESMODALIDADTRANSPORTE) FROM MODALIDADTRANSPORTE C WHERE C.CODMODALIDADTRANSPORTE=@CODMODALIDADTRANSPORTE),''))MODALIDADTRANS, " & vbCrLf &
           "Case WHEN @TIPOTRANSPORTE = 1 THEN 'PROPIO' ELSE 'TERCERO' END AS TIPOTRANS, " & vbCrLf &
           " ELECTRONICO AS ELECTRONICO, " & vbCrLf &
           "UPPER(ISNULL((SELECT RTRIM(C.DESMOTIVOEMISION) FROM MOTIVOEMISION C WHERE C.CODMOTIVOEMISION= V.MOTIVOEMISION And C.CODTIPOMOTIVO=7),''))MOTIVOEMI, " & vbCrLf &
           "UPPER(ISNULL((SELECT RTRIM(C.DESRESPONSABLEREMISION) FROM RESPONSABLEREMISION C WHERE C.CODRESPONSABLEREMISION = @RESPONSABLECODIGO ),''))RESPONSABLEEMI, " & vbCrLf &
           "UPPER(@DESTIPOVEHICULO)TIPOVEHICULO,UPPER(ISNULL((SELECT RTRIM(C.DESRESPONSABLECOSTO) FROM RESPONSABLECOSTO C WHERE C.CODRESPONSABLECOSTO= @RESPONDABLECOSTO),''))RESPONSABLECOSTO,  ISNULL(S.DESSUCURSAL,0) AS DESCRIPCIONSUCURSAL, ISNULL(S.TELEFONO,0) AS TELEFONOEMPRESA,  ISNULL(S.DIRECCION,0) AS DIRECCIONEMPRESA " & vbCrLf &
           "From [dbo].[V_NOTAREMISION_CABECERA] V " & vbCrLf &
           "INNER JOIN SUCURSAL S ON S.CODSUCURSAL = (SELECT CODSUCURSAL FROM REMISION WHERE CODREMISION = @CODREMISION) " & vbCrLf &
           "Where ID_DE = @CODREMISION"
            End If

            ' The command runs on the shared cnn that was opened above, and its reader replaces
            ' whatever dar held before.
            cmd = New SqlCommand(sql, cnn)
            ' @CODREMISIONPARAM is bound from the codremision string, so it travels as text and
            ' the batch converts it when assigning the INT variable @CODREMISION. Text that is not
            ' a whole number makes the batch fail, and the outer Catch takes over.
            cmd.Parameters.AddWithValue("@CODREMISIONPARAM", codremision)
            ' dar must be closed before the detail command runs on the same connection, because a
            ' connection allows only one open reader unless multiple active result sets are
            ' enabled.
            dar = cmd.ExecuteReader()
            Dim row As DataRow

            ' Each row the header batch returns becomes one Cabecera row. With no rows the loop is
            ' skipped and only the warning after it is shown.
            While dar.Read
                ' NewRow builds a row with the Cabecera schema but leaves it detached. It joins
                ' the table only at Rows.Add at the end of the loop, so an exception partway
                ' through leaves no partial header row in ds.
                row = ds.Tables("Cabecera").NewRow()
                row = ds.Tables("Cabecera").NewRow()
                ' The company's trimmed RUCCONTRIBUYENTE is fetched once per header row. EmpCodigo
                ' is a Long, so the concatenated SQL text always contains a plain number.
                Dim rucEMpresa As String = funcion.ExecuteScalar("select isnull(RTRIM(RUCCONTRIBUYENTE), '') from empresa where CODEMPRESA = " & EmpCodigo & " ")
                ' A NULL note number, which happens when no REMISION row matches, cannot convert
                ' to String and throws here. That ends header processing through the outer Catch,
                ' and the detail query never runs.
                Dim cod_generado_formateado As String = dar("NUMERO")
                ' Splits the first 13 characters into groups of 3, 3 and 7, e.g. "0010020000123"
                ' becomes "001-002-0000123". A NUMERO shorter than 13 characters throws
                ' ArgumentOutOfRangeException, which leaves through the outer Catch.
                cod_generado_formateado = cod_generado_formateado.Substring(0, 3) & "-" & cod_generado_formateado.Substring(3, 3) & "-" & cod_generado_formateado.Substring(6, 7)
                row("Campo10") = rucEMpresa
                ' The timbrado number and start date come straight from the view's TIMBRADO and
                ' FECHAINITIMB columns, with no fallback for NULL.
                row("Campo4") = dar("NumeroTimbrado")
                row("Campo13") = dar("FechaInicioTimbrado")
                ' Campo5 stores NUMERO exactly as the batch returns it, not the dashed form.
                row("Campo5") = dar("NUMERO")

                Try

                    ' The QR image and code are attached only for a nonzero codcomprobante that
                    ' funcion.esElectronico accepts. CInt throws OverflowException above
                    ' Integer.MaxValue. That, like any failure in generar, is caught by the empty
                    ' Catch, so the row is still produced without Imagen1 and Campo23.
                    If codcomprobante <> 0 Then
                        If funcion.esElectronico(CInt(codcomprobante)) Then
                            Dim bytes() As Byte

                            ' funcion.generar turns the qr text into the bytes stored in Imagen1.
                            bytes = funcion.generar(qr)
                            row("Imagen1") = bytes

                            ' cdc reaches Campo23 only after the image step succeeded, since an
                            ' exception in generar skips this assignment too.
                            row("Campo23") = cdc

                        End If
                    End If
                Catch ex As Exception

                End Try

                ' FECGRA is always '' in every batch, so Campo1 holds the emission date as text
                ' followed by one space. The & operator converts the date to a String using the
                ' current culture's format.
                row("Campo1") = dar("FECHAEMISION") & " " & dar("FECGRA")
                row("Campo2") = dar("RUCCLIENTE")
                row("Campo6") = dar("CLIENTE")

                row("Campo38") = dar("DESCRIPCIONSUCURSAL")
                row("Campo39") = dar("TELEFONOEMPRESA")
                row("Campo40") = dar("DIRECCIONEMPRESA")

                ' MOTIVOEMI is the upper-cased MOTIVOEMISION description for the view's
                ' MOTIVOEMISION, restricted to CODTIPOMOTIVO=7. RESPONSABLEEMI is the description
                ' for the note's responsible code, which defaults to 1 when NULL. Both are '' when
                ' no description row matches.
                row("Campo18") = dar("MOTIVOEMI")
                row("Campo12") = dar("RESPONSABLEEMI")

                ' Campo9 keeps the emission value itself. Campo22 gets FECHATERMINO, which every
                ' batch fills from the same FECHAHORA column, so both dates are equal.
                row("Campo9") = dar("FECHAEMISION")
                row("Campo22") = dar("FECHATERMINO")
                ' Departure fields come from the note's branch city (@CODCIUDADSALIDA) and arrival
                ' fields from the view's receiver columns. The city and department descriptions
                ' fall back to '' when NULL or not found. DIRECCIONLLEGADA has no fallback and
                ' arrives as DBNull when NULL.
                row("Campo8") = dar("DESCIUDADPARTIDA")
                row("Campo36") = dar("DESDPTOPARTIDA")
                row("Campo3") = dar("DIRECCIONLLEGADA")
                row("Campo11") = dar("DESCIUDADLLEGADA")
                row("Campo37") = dar("DESDPTOLLEGADA")

                ' KMSRECORRIDOS goes into the numeric column numero4. A NULL in REMISION arrives
                ' as 1 because of the batch's ISNULL(...,1).
                row("numero4") = dar("KMSRECORRIDOS")

                ' TIPOTRANS is 'PROPIO' or 'TERCERO'. MODALIDADTRANS and CONDICIONNEGO arrive
                ' already upper-cased by the batch, or as '' when their description rows are
                ' missing.
                row("Campo28") = dar("TIPOTRANS")
                row("Campo29") = dar("MODALIDADTRANS")
                ' RESPONSABLECOSTO arrives upper-cased from the batch and is lower-cased here, so
                ' "ABC" prints as "abc". ToString turns a DBNull into "".
                row("Campo30") = dar("RESPONSABLECOSTO").ToString().ToLower()
                row("Campo34") = dar("CONDICIONNEGO")
                ' VEHICULO carries the vehicle's MARCA. RUA is a fixed empty literal in every
                ' batch, so Campo19 is always "".
                row("Campo17") = dar("VEHICULO")
                row("Campo27") = dar("NROCHAPA")
                row("Campo19") = dar("RUA")
                row("Campo14") = dar("TIPOVEHICULO")
                ' PROVEEDOR and RUC are constant text written into every batch, not read from a
                ' table, so Campo25 and Campo26 are identical for every note.
                row("Campo25") = dar("PROVEEDOR")
                row("Campo26") = dar("RUC")
                ' The driver fields come from CHOFERES through REMISION.CODCHOFER. The name and ID
                ' number fall back to '' on NULL, but DIRECCION has no ISNULL, so a NULL address
                ' reaches Campo24 as DBNull.
                row("Campo20") = dar("CONDUCTOR")
                row("Campo21") = dar("CEDULACONDUCTOR")
                row("Campo24") = dar("DIRECCIONCONDUCTOR")

                ' ELECTRONICO chooses the label in Campo31: 1 gives "Electronico", 3 leaves it
                ' empty, and any other value prints "Impreso".
                If dar("ELECTRONICO") = "1" Then
                    row("Campo31") = "Electronico"
                ElseIf dar("ELECTRONICO") = "3" Then
                    row("Campo31") = ""
                Else
                    row("Campo31") = "Impreso"
                End If

                ' These three lookups overwrite Campo38, Campo40 and Campo39, which were set from
                ' the batch, so the stored values are the trimmed DESSUCURSAL, DIRECCION and
                ' TELEFONO, with '' instead of 0 when NULL. CLng(codremision) throws for
                ' non-numeric text; the header row is then never added and control leaves through
                ' the outer Catch.
                row("Campo38") = funcion.ExecuteScalar("SELECT ISNULL(RTRIM(DESSUCURSAL),'') FROM SUCURSAL WHERE CODSUCURSAL IN (SELECT CODSUCURSAL FROM REMISION WHERE CODREMISION = " & CLng(codremision) & ")")
                row("Campo40") = funcion.ExecuteScalar("SELECT ISNULL(RTRIM(DIRECCION),'') FROM SUCURSAL WHERE CODSUCURSAL IN (SELECT CODSUCURSAL FROM REMISION WHERE CODREMISION = " & CLng(codremision) & ")")
                row("Campo39") = funcion.ExecuteScalar("SELECT ISNULL(RTRIM(TELEFONO),'') FROM SUCURSAL WHERE CODSUCURSAL IN (SELECT CODSUCURSAL FROM REMISION WHERE CODREMISION = " & CLng(codremision) & ")")
                ' numero2 takes GRUPO, which is the constant 1 in every batch.
                row("numero2") = dar("GRUPO")
                ' The row is added to Cabecera only here, after every field assignment has
                ' succeeded.
                ds.Tables("Cabecera").Rows.Add(row)
            End While
            ' HasRows still reports whether the result had any rows after the loop has consumed
            ' them. The message box is modal, so a missing note blocks the caller until it is
            ' dismissed, and the detail query still runs afterwards.
            If dar.HasRows = False Then MsgBox("No se obtuvieron los datos a imprimir.", MsgBoxStyle.Exclamation, "ATENCIÓN")
            dar.Close()

            sql = ""
            ' The detail batch converts the parameter to INT the same way. It then lists the
            ' view's items for the note with the unit's number and description from a LEFT JOIN,
            ' so an item without a matching unit still appears, with NULL unit columns.
            ' CAST(Cantidad AS INT) drops any fraction, e.g. 2.75 becomes 2.
            sql = "DECLARE @NUMREMISION AS VARCHAR(25),@CODREMISION AS INT " & vbCrLf &
             "SET @CODREMISION = @CODREMISIONPARAM" & vbCrLf &
             "SET @NUMREMISION = (SELECT NUMREMISION FROM REMISION WHERE CODREMISION = @CODREMISION) " & vbCrLf &
           "select @NUMREMISION as NumRemision, " & vbCrLf &
           "Codigo as CodigoBarra, ume.NUMUNIDADMEDIDADE as unidamedida, " & vbCrLf &
           "ume.DESUNIDADMEDIDADE as desunidadmmedida, Descripcion as Producto, " & vbCrLf &
           "CAST(Cantidad AS INT) as Cantidad " & vbCrLf &
           "from [dbo].[V_NOTAREMISION_DETALLE]  v " & vbCrLf &
           "left join UNIDADMEDIDADE ume on v.unidadMedida = ume.CODUNIDADMEDIDADE " & vbCrLf &
           "where ID_DE = @CODREMISION"
            cmd = New SqlCommand(sql, cnn)
            ' The same codremision text is bound again because each SqlCommand carries its own
            ' parameter collection.
            cmd.Parameters.AddWithValue("@CODREMISIONPARAM", codremision)
            ' This call sits outside the inner Try, so a failing detail batch goes to the outer
            ' Catch; the header rows already added stay in ds.
            dar = cmd.ExecuteReader
            Try
                ' cont starts at the default 0, counts the item rows added, and sets how many
                ' blank rows follow.
                Dim cont As Integer
                While dar.Read
                    row = ds.Tables("Detalle").NewRow()
                    ' The lookup "CANTIDAD" matches the column aliased Cantidad because
                    ' SqlDataReader falls back to a case-insensitive name match; the same holds
                    ' for CODIGOBARRA and PRODUCTO.
                    row("numero1") = dar("CANTIDAD")

                    ' Campo5 receives the unit number (unidamedida), not its description. A NULL
                    ' from the LEFT JOIN is stored as DBNull.
                    row("Campo4") = dar("CODIGOBARRA")
                    row("Campo5") = dar("unidamedida")
                    row("Campo2") = dar("PRODUCTO")
                    ds.Tables("Detalle").Rows.Add(row)
                    cont += 1

                End While

                ' Pads Detalle to at least 14 rows: 9 items add 5 blank rows, while 14 or more add
                ' none. Only Campo2 is set, to an empty string; the other columns keep their
                ' defaults.
                If cont < 14 Then

                    ' i is the shortfall, 14 - cont, and the loop runs exactly i times, from 0 to
                    ' i - 1.
                    Dim i As Integer = 14 - cont
                    Dim t As Integer = 0
                    For t = 0 To i - 1
                        row = ds.Tables("Detalle").NewRow()
                        row("Campo2") = ""

                        ds.Tables("Detalle").Rows.Add(row)
                    Next

                End If

            Catch ex As Exception
                ' A failure while reading or mapping items is shown in a message box with the full
                ' exception text. Items already added stay in Detalle, and no padding is added.
                MsgBox(ex.ToString)
            Finally
                ' The Finally closes the detail reader and hands back the connection whether or
                ' not the items loaded. When this inner Catch handled the error, the outer Catch
                ' is not reached.
                dar.Close()
                Abd.Cerrar(cnn)
            End Try
        Catch ex As Exception
            ' Reached for failures in the header batch, header mapping, CLng or the detail command
            ' itself. dar may still be the open header reader, so it is closed before the
            ' connection is handed back. No message is shown on this path.
            If dar IsNot Nothing Then dar.Close()
            Abd.Cerrar(cnn)
        Finally

        End Try
        ' ds is returned on every path that reaches here. Apart from any message boxes, an empty
        ' or partly filled Cabecera or Detalle is the caller's only sign that something failed.
        Return ds
    End Function
End Class
