' Creates, updates, deletes and reads product rows in PRODUCTOS, and writes the stock rows for
' each branch in PRODUCTOSUCURSAL, over SQL Server. Every method uses the same connection, command
' and transaction fields. ser.Abrir is called before the work starts and ser.Cerrar in Finally,
' and the write methods commit or roll back a transaction they name themselves. Insertar and
' Modificar first turn blank or zero inputs into the "NULL" marker and change comma-decimal
' strings to period form. ValorNumerico and ValorTexto then turn those strings into parameter
' values. Insertar, Modificar and Eliminar also write an audit entry through the command that
' still carries the open transaction, so the audit runs before the commit.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.IO
Imports System.Globalization
Imports Funcion.Funcion

Partial Public Class Producto
    Dim funcion As New Funcion.Funcion
    ''' <summary>
    ''' InsertarTabla receives cmd while cmd.Transaction is still set, so the audit call runs before
    ''' the commit of the product change it describes; the three numeric flags passed are 1,0,0 from
    ''' Insertar, 0,1,0 from Modificar and 0,0,1 from Eliminar.
    ''' </summary>
    Dim auditoria As New VelneLin.Auditoria
    Dim ser As New BD.ABD
    ''' <summary>
    ''' sqlc, cmd and myTrans are shared by every method, and each method sets cmd.Connection and
    ''' often cmd.Transaction again, so two calls on the same instance must not overlap.
    ''' </summary>
    Dim sqlc As New SqlClient.SqlConnection
    Dim cmd As New SqlClient.SqlCommand
    Dim myTrans As SqlClient.SqlTransaction

    Private sql As String
    ''' <summary>
    ''' Each of these two tables is emptied and refilled by its Ds method and returned as the same
    ''' object each time.
    ''' </summary>
    Private dtCodigo As New DataTable("CODIGO")
    Private dtDescripcion As New DataTable("DESCRIPCION")
    Private dr As SqlClient.SqlDataReader
    Private da As SqlClient.SqlDataAdapter

    ''' <summary>
    ''' Holds the image file opened by Insertar or Modificar; the Finally blocks close it even when
    ''' the read or the update fails.
    ''' </summary>
    Private file As FileStream
    Private datos() As Byte

    Private i As Integer

    ''****************************************************************************************************************************************************************************************************************************************************************
    'INSERTAR UN REGISTRO
    ''****************************************************************************************************************************************************************************************************************************************************************
    Public Function Insertar(ByVal codigoBarra As String, ByVal codigoOriginal As String, ByVal codProveedor As Long, ByVal codFamilia As Long, ByVal codLinea As Long, ByVal codRubro As String, _
                             ByVal numColor As String, ByVal co_codEmpresa As String, ByVal numtalle As String, ByVal ta_codempresa As String, ByVal codIva As Integer, ByVal codMedida As Integer, ByVal codEstadoProducto As String, _
                             ByVal codMoneda As Integer, ByVal codDescuento As Integer, ByVal cuentaMercaderia As String, ByVal cuentaVenta As String, ByVal cuentaCosto As String, ByVal desProducto As String, _
                             ByVal fechaIngreso As String, ByVal productoActivo As Integer, ByVal ultimoCosto As String, ByVal costoAnterior As String, ByVal costopp As String, ByVal porcenComi As String, _
                             ByVal stockMinimo As String, ByVal stockMaximo As String, ByVal ordenListaPrecio As String, ByVal numFamilia As String, ByVal numLinea As String, ByVal numRubro As String, _
                             ByVal codUsuario As Long, ByVal codEmpresa As Long, Optional direccionImagen As String = "") As Boolean

        ' -1 is what VB gives for True converted to Integer, and it is stored as 1; every other
        ' value passes through unchanged.
        If productoActivo = -1 Then
            productoActivo = 1
        End If

        ' The string is compared numerically, so an account of 0 becomes the "NULL" marker, and
        ' ValorNumerico later sends it as DBNull.
        If cuentaMercaderia = 0 Then
            cuentaMercaderia = "NULL"
        End If
        If cuentaVenta = 0 Then
            cuentaVenta = "NULL"
        End If
        If cuentaCosto = 0 Then
            cuentaCosto = "NULL"
        End If

        If codigoOriginal = "" Then
            codigoOriginal = ""
        End If

        ' A color is stored only as a pair: if either the color number or its company is blank,
        ' both become "NULL", so the row never keeps half a color key. The same rule applies to
        ' talle below.
        If numColor = "" Then
            numColor = "NULL"
            co_codEmpresa = "NULL"
        End If
        If co_codEmpresa = "" Then
            co_codEmpresa = "NULL"
            numColor = "NULL"
        End If

        If numtalle = "" Then
            numtalle = "NULL"
            ta_codempresa = "NULL"
        End If
        If ta_codempresa = "" Then
            ta_codempresa = "NULL"
            numtalle = "NULL"
        End If

        'ORDENLISTAPRECIO
        If ordenListaPrecio = "" Then
            ' An empty price order becomes 0 rather than reaching Decimal.Parse, which would throw
            ' on an empty string.
            ordenListaPrecio = "0"
        End If

        'ULTIMO COSTO
        ultimoCosto = ultimoCosto.Replace(".", "")
        ' Converts comma-decimal input to the invariant form that ValorNumerico parses: "1.234,56"
        ' loses its thousands dots to "1234,56", and the comma then becomes a period to give
        ' "1234.56". Input typed with a period as decimal, such as "1.5", becomes "15".
        ultimoCosto = ultimoCosto.Replace(",", ".")

        'COSTO ANTERIOR
        costoAnterior = costoAnterior.Replace(".", "")
        costoAnterior = costoAnterior.Replace(",", ".")

        'COSTO PROMEDIO
        costopp = costopp.Replace(".", "")
        costopp = costopp.Replace(",", ".")

        'STOCK MINIMO
        stockMinimo = stockMinimo.Replace(".", "")
        stockMinimo = stockMinimo.Replace(",", ".")

        'STOCK MAXIMO
        stockMaximo = stockMaximo.Replace(".", "")
        stockMaximo = stockMaximo.Replace(",", ".")

        ' BeginTransaction needs an open connection, so sqlc goes through ser.Abrir first; the
        ' transaction name is reused by Rollback in the Catch.
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarProducto")

        cmd.Connection = sqlc
        ' Every statement in this method runs through this one command, so the insert, the image
        ' update and the audit all belong to the same transaction.
        cmd.Transaction = myTrans

        Try

            sql = ""
            ' The new code is MAX+1 read under UPDLOCK and HOLDLOCK, so a second insert running at
            ' the same time waits for this transaction to end instead of computing the same
            ' number. An empty table gives ISNULL(NULL,0)+1 = 1, and a table whose highest code is
            ' 41 gives 42.
            sql = "DECLARE @CODIGO AS NUMERIC(18) SET @CODIGO = (SELECT ISNULL(MAX(CODPRODUCTO), 0) + 1 FROM PRODUCTOS WITH (UPDLOCK, HOLDLOCK)) INSERT INTO PRODUCTOS(CODPRODUCTO, CODRUBRO, CODFAMILIA, CODLINEA, NUMCOLOR, COL_CODEMPRESA, NUMTALLE, TAL_CODEMPRESA, " _
                 & "CODIVA, CODMEDIDA, CODMONEDA, CODESTADOPRODUCTO, CUENTAMERCADERIA, CUENTAVENTA, CUENTACOSTO, CODDESCUENTO, CODUSUARIO, CODEMPRESA, DESPRODUCTO, CODIGOBARRA, COSTOANTERIOR, STOCKMINIMO, STOCKMAXIMO, FECHAINGRESO, " _
                 & "CODIGOORIGINAL, PRODUCTOACTIVO, ULTIMOCOSTO,  COSTOPP, PORCENCOMI, FECGRA, CODPROVEEDOR, ORDPRE) VALUES (@CODIGO, @CODRUBRO, " & codFamilia & ", " & codLinea & ",  "

            sql = sql & "@NUMCOLOR, @COL_CODEMPRESA, @NUMTALLE, "

            sql = sql & "@TAL_CODEMPRESA, " & codIva & ", " & codMedida & ", " & codMoneda & ", @CODESTADOPRODUCTO, @CUENTAMERCADERIA, @CUENTAVENTA, @CUENTACOSTO, " _
                & codDescuento & ", " & codUsuario & ", " & codEmpresa & ", UPPER(@DESPRODUCTO), UPPER(@CODIGOBARRA), @COSTOANTERIOR, @STOCKMINIMO, @STOCKMAXIMO, " _
                & "@FECHAINGRESO, UPPER(@CODIGOORIGINAL), " & productoActivo & ", @ULTIMOCOSTO,  @COSTOPP, @PORCENCOMI, GETDATE(), " & codProveedor & ", @ORDPRE)"

            ' Returns the generated code as a one-row result set, which is why this batch is run
            ' with ExecuteReader rather than ExecuteNonQuery.
            sql = sql & "SELECT @CODIGO AS CODIGO "

            ' porcenComi, codRubro and codEstadoProducto skip the comma-to-period step above, so
            ' they must already be plain invariant numbers or the literal "NULL".
            cmd.Parameters.AddWithValue("@CODRUBRO", ValorNumerico(codRubro))
            cmd.Parameters.AddWithValue("@NUMCOLOR", ValorTexto(numColor))
            cmd.Parameters.AddWithValue("@COL_CODEMPRESA", ValorNumerico(co_codEmpresa))
            cmd.Parameters.AddWithValue("@NUMTALLE", ValorTexto(numtalle))
            cmd.Parameters.AddWithValue("@TAL_CODEMPRESA", ValorNumerico(ta_codempresa))
            cmd.Parameters.AddWithValue("@CODESTADOPRODUCTO", ValorNumerico(codEstadoProducto))
            cmd.Parameters.AddWithValue("@CUENTAMERCADERIA", ValorNumerico(cuentaMercaderia))
            cmd.Parameters.AddWithValue("@CUENTAVENTA", ValorNumerico(cuentaVenta))
            cmd.Parameters.AddWithValue("@CUENTACOSTO", ValorNumerico(cuentaCosto))
            ' Trailing spaces are trimmed here, and the SQL upper-cases the description, barcode
            ' and original code, so stored values are uppercase whatever the caller passes.
            cmd.Parameters.AddWithValue("@DESPRODUCTO", desProducto.TrimEnd)
            cmd.Parameters.AddWithValue("@CODIGOBARRA", codigoBarra.TrimEnd)
            cmd.Parameters.AddWithValue("@COSTOANTERIOR", ValorNumerico(costoAnterior))
            cmd.Parameters.AddWithValue("@STOCKMINIMO", ValorNumerico(stockMinimo))
            cmd.Parameters.AddWithValue("@STOCKMAXIMO", ValorNumerico(stockMaximo))
            ' The entry date goes in as a string parameter, so SQL Server converts it using the
            ' server's date settings.
            cmd.Parameters.AddWithValue("@FECHAINGRESO", fechaIngreso)
            cmd.Parameters.AddWithValue("@CODIGOORIGINAL", codigoOriginal.TrimEnd)
            cmd.Parameters.AddWithValue("@ULTIMOCOSTO", ValorNumerico(ultimoCosto))
            cmd.Parameters.AddWithValue("@COSTOPP", ValorNumerico(costopp))
            cmd.Parameters.AddWithValue("@PORCENCOMI", ValorNumerico(porcenComi))
            cmd.Parameters.AddWithValue("@ORDPRE", ValorNumerico(ordenListaPrecio))

            cmd.CommandText = sql
            ' The reader must be closed before cmd runs another statement on the same connection,
            ' which the Close inside the If does once the code has been read.
            dr = cmd.ExecuteReader

            Dim codigo As Long
            If dr.HasRows Then
                dr.Read()
                codigo = dr.Item("CODIGO")
                dr.Close()
            End If
            ' Clears the insert parameters so the following UPDATE on the reused command carries
            ' only @IMAGEN.
            cmd.Parameters.Clear()

            If direccionImagen <> "" Then
                ' Reads the whole file into datos: an array of Length-1 as upper bound holds
                ' exactly Length bytes, for example 0 to 2047 for a 2048-byte file.
                file = New FileStream(direccionImagen, FileMode.Open)
                ReDim datos(file.Length - 1)
                file.Read(datos, 0, file.Length)

                sql = ""
                sql = "UPDATE PRODUCTOS SET IMAGEN = @IMAGEN WHERE CODPRODUCTO = " & codigo & " "
                cmd.CommandText = sql
                cmd.Parameters.Add("@IMAGEN", SqlDbType.Image)

                cmd.Parameters("@IMAGEN").Value = datos
                cmd.ExecuteNonQuery()

                file.Close()
            Else
                sql = ""
                ' With no image path the IMAGEN column is set to NULL explicitly, so the row never
                ' keeps a leftover value.
                sql = "UPDATE PRODUCTOS SET IMAGEN = NULL WHERE CODPRODUCTO = " & codigo & " "
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            End If

            ' The audit text uses the raw codigoBarra and desProducto, not the trimmed and
            ' upper-cased values sent to the table.
            auditoria.InsertarTabla("Producto", "Codigo de Barra = " & codigoBarra & " Codigo Original = " & codigoOriginal & " ", _
                                    "Codigo Familia = " & numFamilia & " Codigo Linea =  " & numLinea & " Codigo Rubro =  " & numRubro & "  Descripcion =  " & desProducto & " ", _
                                    1, 0, 0, codUsuario, codEmpresa, cmd)

            ' The commit comes only after the insert, the image update and the audit have all
            ' succeeded, so any failure before it leaves none of them stored.
            myTrans.Commit()

            Return True
        Catch ex As Exception
            Try
                ' Rolls back by the name given at BeginTransaction.
                myTrans.Rollback("InsertarProducto")
            Catch
                ' If the rollback itself fails while the transaction still has a connection, the
                ' method returns False at once without showing the message box.
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            ' Failures are reported to the user here and signalled to the caller only through the
            ' False result.
            MsgBox(ex.ToString)
            Return False
        Finally
            ' The Finally runs on every path, including the early returns, so parameters are
            ' cleared and the connection is handed back to ser.Cerrar each time.
            cmd.Parameters.Clear()
            If file IsNot Nothing Then file.Close()
            ser.Cerrar(sqlc)
        End Try

    End Function

    ''****************************************************************************************************************************************************************************************************************************************************************
    'MODIFICAR UN REGISTRO
    ''****************************************************************************************************************************************************************************************************************************************************************
    Public Function Modificar(ByVal codigo As Long, ByVal codigoOriginal As String, ByVal codProveedor As Long, ByVal codFamilia As Long, ByVal codLinea As Long, ByVal codRubro As String, _
                             ByVal numColor As String, ByVal co_codEmpresa As String, ByVal numtalle As String, ByVal ta_codempresa As String, ByVal codIva As Integer, ByVal codMedida As Integer, ByVal codEstadoProducto As String, _
                             ByVal codMoneda As Integer, ByVal codDescuento As Integer, ByVal cuentaMercaderia As String, ByVal cuentaVenta As String, ByVal cuentaCosto As String, ByVal desProducto As String, _
                             ByVal fechaIngreso As String, ByVal productoActivo As Integer, ByVal ultimoCosto As String, ByVal costoAnterior As String, ByVal costopp As String, ByVal porcenComi As String, _
                             ByVal stockMinimo As String, ByVal stockMaximo As String, ByVal codigoBarra As String, ByVal numFamilia As String, ByVal numLinea As String, ByVal numRubro As String, _
                             ByVal ordenListaPrecio As String, ByVal codUsuario As Long, ByVal codEmpresa As Long, Optional direccionImagen As String = "") As Boolean


        ' These normalization steps match Insertar line for line, so a change to input handling
        ' has to be made in both methods.
        If productoActivo = -1 Then
            productoActivo = 1
        End If

        If cuentaMercaderia = 0 Then
            cuentaMercaderia = "NULL"
        End If
        If cuentaVenta = 0 Then
            cuentaVenta = "NULL"
        End If
        If cuentaCosto = 0 Then
            cuentaCosto = "NULL"
        End If

        If codigoOriginal = "" Then
            codigoOriginal = ""
        End If

        If numColor = "" Then
            numColor = "NULL"
            co_codEmpresa = "NULL"
        End If
        If co_codEmpresa = "" Then
            co_codEmpresa = "NULL"
            numColor = "NULL"
        End If

        If numtalle = "" Then
            numtalle = "NULL"
            ta_codempresa = "NULL"
        End If
        If ta_codempresa = "" Then
            ta_codempresa = "NULL"
            numtalle = "NULL"
        End If

        'ORDENLISTAPRECIO
        If ordenListaPrecio = "" Then
            ordenListaPrecio = "0"
        End If

        'ULTIMO COSTO
        ultimoCosto = ultimoCosto.Replace(".", "")
        ultimoCosto = ultimoCosto.Replace(",", ".")

        'COSTO ANTERIOR
        costoAnterior = costoAnterior.Replace(".", "")
        costoAnterior = costoAnterior.Replace(",", ".")

        'COSTO PROMEDIO
        costopp = costopp.Replace(".", "")
        costopp = costopp.Replace(",", ".")

        'STOCK MINIMO
        stockMinimo = stockMinimo.Replace(".", "")
        stockMinimo = stockMinimo.Replace(",", ".")

        'STOCK MAXIMO
        stockMaximo = stockMaximo.Replace(".", "")
        stockMaximo = stockMaximo.Replace(",", ".")

        ser.Abrir(sqlc)
        ' Uses its own transaction name, which the Rollback in the Catch below must repeat
        ' exactly.
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarProducto")

        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try

            sql = ""
            ' CODIGOBARRA is not in the SET list, so the barcode cannot change through this
            ' method; codigoBarra is used only in the audit text.
            sql = "UPDATE PRODUCTOS SET CODRUBRO = @CODRUBRO, CODFAMILIA = " & codFamilia & ", CODLINEA = " & codLinea & ", "

            sql = sql & "NUMCOLOR = @NUMCOLOR, "
            sql = sql & "COL_CODEMPRESA = @COL_CODEMPRESA, "
            sql = sql & "NUMTALLE = @NUMTALLE, "
            sql = sql & "TAL_CODEMPRESA = @TAL_CODEMPRESA, CODIVA = " & codIva & ", CODMEDIDA = " & codMedida & ", " _
                      & "CODMONEDA = " & codMoneda & ", CODESTADOPRODUCTO = @CODESTADOPRODUCTO, CUENTAMERCADERIA = @CUENTAMERCADERIA, " _
                      & "CUENTAVENTA = @CUENTAVENTA, CUENTACOSTO = @CUENTACOSTO, CODDESCUENTO = " & codDescuento & ", CODUSUARIO = " & codUsuario & ", CODEMPRESA = " & codEmpresa & ", " _
                      & "DESPRODUCTO = UPPER(@DESPRODUCTO), COSTOANTERIOR = @COSTOANTERIOR, ULTIMOCOSTO  = @ULTIMOCOSTO, STOCKMINIMO = @STOCKMINIMO, STOCKMAXIMO = @STOCKMAXIMO, " _
                      & "FECHAINGRESO = @FECHAINGRESO, CODIGOORIGINAL = UPPER(@CODIGOORIGINAL), CODPROVEEDOR = " & codProveedor & ", COSTOPP = @COSTOPP,  " _
                      & "PRODUCTOACTIVO = " & productoActivo & ", ORDPRE = @ORDPRE, PORCENCOMI = @PORCENCOMI, FECGRA = GETDATE() WHERE CODPRODUCTO = " & codigo & "" & ""

            cmd.Parameters.AddWithValue("@CODRUBRO", ValorNumerico(codRubro))
            cmd.Parameters.AddWithValue("@NUMCOLOR", ValorTexto(numColor))
            cmd.Parameters.AddWithValue("@COL_CODEMPRESA", ValorNumerico(co_codEmpresa))
            cmd.Parameters.AddWithValue("@NUMTALLE", ValorTexto(numtalle))
            cmd.Parameters.AddWithValue("@TAL_CODEMPRESA", ValorNumerico(ta_codempresa))
            cmd.Parameters.AddWithValue("@CODESTADOPRODUCTO", ValorNumerico(codEstadoProducto))
            cmd.Parameters.AddWithValue("@CUENTAMERCADERIA", ValorNumerico(cuentaMercaderia))
            cmd.Parameters.AddWithValue("@CUENTAVENTA", ValorNumerico(cuentaVenta))
            cmd.Parameters.AddWithValue("@CUENTACOSTO", ValorNumerico(cuentaCosto))
            cmd.Parameters.AddWithValue("@DESPRODUCTO", desProducto.TrimEnd)
            cmd.Parameters.AddWithValue("@COSTOANTERIOR", ValorNumerico(costoAnterior))
            cmd.Parameters.AddWithValue("@ULTIMOCOSTO", ValorNumerico(ultimoCosto))
            cmd.Parameters.AddWithValue("@STOCKMINIMO", ValorNumerico(stockMinimo))
            cmd.Parameters.AddWithValue("@STOCKMAXIMO", ValorNumerico(stockMaximo))
            cmd.Parameters.AddWithValue("@FECHAINGRESO", fechaIngreso)
            cmd.Parameters.AddWithValue("@CODIGOORIGINAL", codigoOriginal.TrimEnd)
            cmd.Parameters.AddWithValue("@COSTOPP", ValorNumerico(costopp))
            cmd.Parameters.AddWithValue("@ORDPRE", ValorNumerico(ordenListaPrecio))
            cmd.Parameters.AddWithValue("@PORCENCOMI", ValorNumerico(porcenComi))

            cmd.CommandText = sql
            ' ExecuteNonQuery succeeds even if no row has this code; the image update and audit
            ' still run and the method returns True.
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()

            If direccionImagen <> "" Then
                file = New FileStream(direccionImagen, FileMode.Open)
                ReDim datos(file.Length - 1)
                file.Read(datos, 0, file.Length)

                sql = ""
                sql = "UPDATE PRODUCTOS SET IMAGEN = @IMAGEN WHERE CODPRODUCTO = " & codigo & "" & ""
                cmd.CommandText = sql
                cmd.Parameters.Add("@IMAGEN", SqlDbType.Image)

                cmd.Parameters("@IMAGEN").Value = datos
                cmd.ExecuteNonQuery()

                file.Close()
            Else
                sql = ""
                ' Calling Modificar without an image path removes any image already stored for the
                ' product.
                sql = "UPDATE PRODUCTOS SET IMAGEN = NULL WHERE CODPRODUCTO = " & codigo & "" & ""
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            End If

            ' The audit flags 0,1,0 mark this entry as a modification, inside the same transaction
            ' as the update.
            auditoria.InsertarTabla("Producto", "Codigo de Barra = " & codigoBarra & " Codigo Original = " & codigoOriginal & " ", "Codigo Familia = " & numFamilia & " Codigo Linea =  " & numLinea & "  Codigo Rubro =  " & numRubro & "  Descripcion =  " & desProducto & " ", _
                                    0, 1, 0, codUsuario, codEmpresa, cmd)

            myTrans.Commit()

            Return True
        Catch ex As Exception
            Try
                ' On failure both the product update and the image update are undone together,
                ' because they share myTrans.
                myTrans.Rollback("ModificarProducto")
            Catch
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            MsgBox(ex.ToString)
            Return False
        Finally
            cmd.Parameters.Clear()
            If file IsNot Nothing Then file.Close()
            ser.Cerrar(sqlc)
        End Try

    End Function

    ''****************************************************************************************************************************************************************************************************************************************************************
    'ELIMINAR UN REGISTRO
    ''****************************************************************************************************************************************************************************************************************************************************************
    Public Function Eliminar(ByVal codigo As Long, ByVal codigoBarra As String, ByVal codigoOriginal As String, ByVal desProducto As String, ByVal numFamilia As String, _
                             ByVal numLinea As String, ByVal numRubro As String, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)
        ' Eliminar opens and closes its connection with ser like the other write methods.
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarProducto")

        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            sql = ""
            ' If the row cannot be deleted, for example because another table still refers to it,
            ' the exception goes to the Catch, the transaction is rolled back and no audit entry
            ' remains.
            sql = "DELETE FROM PRODUCTOS WHERE CODPRODUCTO = " & codigo & " "
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            ' The description fields are passed in by the caller because the row has already been
            ' deleted and cannot be read back.
            auditoria.InsertarTabla("Producto", "Codigo de Barra = " & codigoBarra & " Codigo Original = " & codigoOriginal & " ", "Codigo Familia = " & numFamilia & " Codigo Linea =  " & numLinea & " Codigo Rubro =  " & numRubro & "  Descripcion =  " & desProducto & " ", _
                                    0, 0, 1, codUsuario, codEmpresa, cmd)
            myTrans.Commit()

            Return True
        Catch ex As Exception
            Try
                ' Unlike Insertar and Modificar, no message box is shown on failure; the caller
                ' only sees False.
                myTrans.Rollback("EliminarProducto")
            Catch
                If Not myTrans.Connection Is Nothing Then

                    Return False
                End If
            End Try
            ' Reached when the rollback succeeded, or when it failed after the transaction had
            ' lost its connection.
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try

    End Function

    ''****************************************************************************************************************************************************************************************************************************************************************
    'RECORRER EL DATA GRND PARA CODIGO BARRA
    ''****************************************************************************************************************************************************************************************************************************************************************
    Public Function DsRecorrerCodigo(ByVal codigo_empresa As Long) As DataTable
        ' The same DataTable instance is returned on every call. Clearing it here also empties any
        ' table a caller kept from an earlier call, and that table is then refilled.
        dtCodigo.Rows.Clear()
        ' The adapter is built on cmd, so the query runs on whatever connection ser.Abrir has just
        ' prepared.
        ser.Abrir(sqlc)
        da = New SqlClient.SqlDataAdapter

        sql = ""
        ' Returns only the product codes of one company, one column per row.
        sql = "SELECT CODPRODUCTO FROM PRODUCTOS WHERE CODEMPRESA = " & codigo_empresa & "" & ""
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlClient.SqlDataAdapter(cmd)
            ' Fill appends to dtCodigo, which is why its rows were cleared first.
            da.Fill(dtCodigo)
        Catch ex As Exception

        Finally
            ' Any exception is swallowed, so a failed query returns an empty table rather than an
            ' error.
            ser.Cerrar(sqlc)
        End Try

        Return dtCodigo
    End Function

    ''****************************************************************************************************************************************************************************************************************************************************************
    'RECORRER EL DATA GRND PARA DESCRIPCION
    ''****************************************************************************************************************************************************************************************************************************************************************
    Public Function DsRecorrerDescripcion(ByVal codigo As Long) As DataTable
        ' Cleared so the table holds only the one product asked for; the previous caller's
        ' reference sees the same change.
        dtDescripcion.Rows.Clear()
        ser.Abrir(sqlc)

        sql = ""

        ' The INNER JOINs require matching rubro, familia, linea, IVA, medida, moneda, descuento
        ' and estado rows, or the product returns no row at all. Talle, color, proveedor and the
        ' three accounts are LEFT JOINs with ISNULL defaults of '' or 0, and color and talle also
        ' match on the product's company. Style 103 formats the date as dd/mm/yyyy.
        sql = " SELECT P.CODPRODUCTO AS CODPRODUCTO, " _
            & " RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, " _
            & "RTRIM(P.CODIGOORIGINAL) AS CODIGOORIGINAL, " _
            & " RTRIM(P.DESPRODUCTO) AS DESPRODUCTO, " _
            & " CONVERT(VARCHAR(10), P.FECHAINGRESO, 103) AS FECHAINGRESO, " _
            & "P.PRODUCTOACTIVO AS PRODUCTOACTIVO, " _
            & " ISNULL(P.COSTOANTERIOR, 0) AS COSTOANTERIOR, " _
            & " ISNULL(P.ULTIMOCOSTO, 0) AS ULTIMOCOSTO, " _
            & " ISNULL(P.COSTOPP, 0) AS COSTOPROMEDIO, " _
            & " ISNULL(P.PORCENCOMI, 0) AS PORCENCOMI, " _
            & " ISNULL(P.ORDPRE, 0) AS ORDENPRECIO, " _
            & " ISNULL(P.STOCKMAXIMO, 0) AS STOCKMAXIMO," _
            & "ISNULL(P.STOCKMINIMO, 0) AS STOCKMINIMO, " _
            & " ISNULL(PRO.CODPROVEEDOR,0) AS CODPROVEEDOR, " _
            & " ISNULL(RTRIM(PRO.NUMPROVEEDOR),'')  AS NUMPROVEEDOR, " _
            & " ISNULL(RTRIM(PRO.APELLIDO)+' '+ RTRIM(PRO.NOMBRE),'') AS DESPROVEEDOR, " _
            & " ISNULL(P.CUENTAMERCADERIA, 0) AS CUENTAMERCADERIA, " _
            & " ISNULL(RTRIM(CM.NUMPLANCUENTA),'') AS NUMPLANCUENTAMERCADERIA, " _
            & " ISNULL(RTRIM(CM.DESPLANCUENTA),'') AS DESPLANCUENTAMERCADERIA, " _
            & " ISNULL(P.CUENTAVENTA, 0) AS CUENTAVENTA, " _
            & " ISNULL(RTRIM(CV.NUMPLANCUENTA),'') AS NUMPLANCUENTAVENTA, " _
            & " ISNULL(RTRIM(CV.DESPLANCUENTA),'') AS DESPLANCUENTAVENTA, " _
            & " ISNULL(P.CUENTACOSTO, 0) AS CUENTACOSTO, " _
            & " ISNULL(RTRIM(CC.NUMPLANCUENTA),'') AS NUMPLANCUENTACOSTO, " _
            & " ISNULL(RTRIM(CC.DESPLANCUENTA),'') AS DESPLANCUENTACOSTO, " _
            & " R.CODRUBRO AS CODRUBRO, " _
            & " RTRIM(R.NUMRUBRO) AS NUMRUBRO, " _
            & " RTRIM(R.DESRUBRO) AS DESRUBRO, " _
            & " F.CODFAMILIA AS CODFAMILIA, " _
            & " RTRIM(F.NUMFAMILIA) AS NUMFAMILIA, " _
            & " RTRIM(F.DESFAMILIA) AS DESFAMILIA, " _
            & " L.CODLINEA AS CODLINEA, " _
            & " RTRIM(L.NUMLINEA) AS NUMLINEA, " _
            & " RTRIM(L.DESLINEA) AS DESLINEA, " _
            & " ISNULL(RTRIM(CO.NUMCOLOR), '') AS NUMCOLOR, " _
            & " ISNULL(RTRIM(CO.DESCOLOR), '') AS DESCOLOR, " _
            & " ISNULL(CO.CODEMPRESA, 0) AS CO_CODEMPRESA, " _
            & " ISNULL(RTRIM(TA.NUMTALLE), '') AS NUMTALLE, " _
            & " ISNULL(RTRIM(TA.DESTALLE), '') AS DESTALLE, " _
            & " ISNULL(TA.CODEMPRESA, 0) AS TA_CODEMPRESA, " _
            & " I.CODIVA AS CODIVA, " _
            & " RTRIM(I.NUMIVA) AS NUMIVA, " _
            & " RTRIM(I.DESIVA) AS DESIVA, " _
            & " ME.CODMEDIDA AS CODMEDIDA, " _
            & " RTRIM(ME.NUMMEDIDA) AS NUMMEDIDA, " _
            & " RTRIM(ME.DESMEDIDA) AS DESMEDIDA, " _
            & " MO.CODMONEDA AS CODMONEDA, " _
            & " RTRIM(MO.NUMMONEDA) AS NUMMONEDA, " _
            & " RTRIM(MO.DESMONEDA) AS DESMONEDA, " _
            & " E.CODESTADOPRODUCTO AS CODESTADOPRODUCTO, " _
            & " RTRIM(E.NUMESTADOPRODUCTO) AS NUMESTADOPRODUCTO, " _
            & " RTRIM(E.DESESTADOPRODUCTO) AS DESESTADOPRODUCTO, " _
            & " D.CODDESCUENTO AS CODDESCUENTO, " _
            & " RTRIM(D.NUMDESCUENTO) AS NUMDESCUENTO, " _
            & " D.PORCENTAJEDESCUENTO AS PORCENTAJEDESCUENTO, " _
            & " ISNULL(IMAGEN, '') AS IMAGEN " _
            & " FROM PRODUCTOS P INNER JOIN RUBRO R ON P.CODRUBRO = R.CODRUBRO " _
            & " INNER JOIN FAMILIA F ON P.CODFAMILIA = F.CODFAMILIA " _
            & " INNER JOIN LINEA L ON P.CODLINEA = L.CODLINEA " _
            & " INNER JOIN IVA I ON P.CODIVA = I.CODIVA " _
            & " INNER JOIN UNIDADMEDIDA ME ON P.CODMEDIDA = ME.CODMEDIDA " _
            & " INNER JOIN MONEDA MO ON P.CODMONEDA = MO.CODMONEDA " _
            & " INNER JOIN DESCUENTOPRODUCTO D ON P.CODDESCUENTO = D.CODDESCUENTO " _
            & " INNER JOIN ESTADOPRODUCTO E ON P.CODESTADOPRODUCTO = E.CODESTADOPRODUCTO " _
            & " LEFT OUTER JOIN TALLE TA ON P.NUMTALLE = TA.NUMTALLE AND TA.CODEMPRESA = P.CODEMPRESA " _
            & " LEFT OUTER JOIN COLOR CO ON P.NUMCOLOR = CO.NUMCOLOR AND CO.CODEMPRESA = P.CODEMPRESA " _
            & " LEFT OUTER JOIN PROVEEDOR PRO ON P.CODPROVEEDOR = PRO.CODPROVEEDOR " _
            & " LEFT OUTER JOIN PLANCUENTAS CM ON P.CUENTAMERCADERIA = CM.CODPLANCUENTA " _
            & " LEFT OUTER JOIN PLANCUENTAS CV ON P.CUENTAVENTA = CV.CODPLANCUENTA " _
            & " LEFT OUTER JOIN PLANCUENTAS CC ON P.CUENTACOSTO = CC.CODPLANCUENTA " _
            & " WHERE P.CODPRODUCTO = " & codigo & "" & ""

        ' The query is read-only and does not set cmd.Transaction.
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dtDescripcion)
        Catch ex As Exception
            ' Errors are shown to the user and the table is returned empty or partly filled.
            MsgBox(ex.ToString)
        Finally

            ser.Cerrar(sqlc)
        End Try

        ' The caller gets one row when the product and all its required references exist, or none
        ' otherwise.
        Return dtDescripcion
    End Function

    ''****************************************************************************************************************************************************************************************************************************************************************
    ''INSERTAR UNA EXISTENCIA
    ''****************************************************************************************************************************************************************************************************************************************************************
    Public Function InsertarExistencia(ByVal codigoBarra As String, ByVal codsucursal As String, ByVal cantidad As String, ByVal costopp As String, _
                                       ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean

        ser.Abrir(sqlc)
        ' No product code is generated here; the caller must pass an existing CODPRODUCTO in
        ' codigoBarra.
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarExistencia")

        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        ' Same conversion as Insertar: "12,5" becomes "12.5" and "1.000" becomes "1000".
        costopp = costopp.Replace(".", "")
        costopp = costopp.Replace(",", ".")

        cantidad = cantidad.Replace(".", "")
        cantidad = cantidad.Replace(",", ".")

        Try
            sql = ""
            ' @CANTIDAD fills both CANTIDAD and STOCKINICIAL, so a new branch row starts with its
            ' current quantity equal to its initial stock, and both dates are set to the server
            ' time.
            sql = "INSERT INTO PRODUCTOSUCURSAL(CODPRODUCTO, CODSUCURSAL, CANTIDAD, STOCKINICIAL, ULTIMOINVENTARIO, COSTOPPALCIERRE, FECGRA) " _
                  & "VALUES (@CODPRODUCTO, @CODSUCURSAL, @CANTIDAD, @CANTIDAD, GETDATE() , @COSTOPP, GETDATE())"

            ' The codigoBarra argument is parsed as a decimal and bound as the product code, so a
            ' non-numeric barcode throws and the insert is rolled back.
            cmd.Parameters.AddWithValue("@CODPRODUCTO", ValorNumerico(codigoBarra))
            cmd.Parameters.AddWithValue("@CODSUCURSAL", ValorNumerico(codsucursal))
            cmd.Parameters.AddWithValue("@CANTIDAD", ValorNumerico(cantidad))
            cmd.Parameters.AddWithValue("@COSTOPP", ValorNumerico(costopp))

            cmd.CommandText = sql
            ' No audit entry is written for stock rows, so codUsuario and codEmpresa do not take
            ' part in this statement.
            cmd.ExecuteNonQuery()

            myTrans.Commit()

            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("InsertarExistencia")
            Catch
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            MsgBox(ex.ToString)
            Return False
        Finally
            cmd.Parameters.Clear()
            ser.Cerrar(sqlc)
        End Try


    End Function

    ''****************************************************************************************************************************************************************************************************************************************************************
    ''MODIFICAR UNA EXISTENCIA
    ''****************************************************************************************************************************************************************************************************************************************************************
    Public Function ModificarExistencia(ByVal codigoBarra As String, ByVal codsucursal As String, ByVal cantidad As String, ByVal costopp As String, _
                                        ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean

        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarExistencia")

        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        costopp = costopp.Replace(".", "")
        costopp = costopp.Replace(",", ".")

        cantidad = cantidad.Replace(".", "")
        cantidad = cantidad.Replace(",", ".")

        Try
            sql = ""
            ' Only CANTIDAD changes; STOCKINICIAL, the inventory date and COSTOPPALCIERRE keep
            ' their values, and costopp is normalized but not bound.
            sql = " UPDATE PRODUCTOSUCURSAL SET CANTIDAD = @CANTIDAD  WHERE CODPRODUCTO = @CODPRODUCTO AND CODSUCURSAL = @CODSUCURSAL "

            cmd.Parameters.AddWithValue("@CANTIDAD", ValorNumerico(cantidad))
            cmd.Parameters.AddWithValue("@CODPRODUCTO", ValorNumerico(codigoBarra))
            cmd.Parameters.AddWithValue("@CODSUCURSAL", ValorNumerico(codsucursal))

            cmd.CommandText = sql
            ' A product and branch pair with no row affects zero rows without error, and the
            ' method still commits and returns True.
            cmd.ExecuteNonQuery()

            ' The commit covers just this one UPDATE.
            myTrans.Commit()

            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("ModificarExistencia")
            Catch
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            MsgBox(ex.ToString)
            Return False
        Finally
            cmd.Parameters.Clear()
            ser.Cerrar(sqlc)
        End Try


    End Function

    ''' <summary>
    ''' Turns the "NULL" marker set by the callers into DBNull and anything else into a Decimal.
    ''' NumberStyles.Float allows a sign, a period and an exponent but no thousands separator, so
    ''' "1234.56" parses and "1,234" or "" throw FormatException.
    ''' </summary>
    Private Function ValorNumerico(ByVal valor As String) As Object
        If valor = "NULL" Then
            Return DBNull.Value
        End If
        ' InvariantCulture fixes the period as the decimal separator whatever the machine's
        ' regional settings are.
        Return Decimal.Parse(valor, NumberStyles.Float, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Same "NULL" marker rule as ValorNumerico, but any other text, including an empty string, is
    ''' passed through unchanged.
    ''' </summary>
    Private Function ValorTexto(ByVal valor As String) As Object
        If valor = "NULL" Then
            Return DBNull.Value
        End If
        Return valor
    End Function

End Class
