' Inserts and updates product rows and per-branch stock rows in SQL Server, each inside its own
' transaction. Every public method follows the same sequence: ser.Abrir(sqlc), begin a named
' transaction on sqlc, attach it to the class-level cmd, build the SQL into the class-level sql
' string, execute, then commit, or roll back on error. The Finally block clears cmd.Parameters and
' calls ser.Cerrar(sqlc). Because cmd, sql, sqlc, myTrans, dr, file and datos are members shared
' by all these methods, two of these calls must not overlap on the same instance. Optional foreign
' keys use the text "NULL" as a marker, which ValorSql converts to DBNull.
Option Strict Off

Imports System.Data.SqlClient
Imports System.IO
Imports System.Resources

Partial Public Class Producto

    ''' <summary>
    ''' Creates a product from mostly string inputs and returns True once the transaction commits.
    ''' The new CODPRODUCTO is produced inside the INSERT batch and then used to set or clear the
    ''' image. Any failure rolls back the insert, the image update and the audit together.
    ''' </summary>
    Public Function Insertar(ByVal codigoBarra As String, ByVal codigoOriginal As String, ByVal codigoanterior As String, ByVal descripcionproveedor As String, ByVal codProveedor As String, ByVal codFamilia As Long, ByVal codLinea As Long, ByVal codRubro As String, ByVal codcategoria As String, _
                    ByVal codsubcategoria As String, ByVal codmarca As String, ByVal numColor As String, ByVal co_codEmpresa As String, ByVal numtalle As String, ByVal ta_codempresa As String, ByVal codIva As Int32, ByVal codMedida As Int32, ByVal codEstadoProducto As String, ByVal codMoneda As Integer, ByVal codDescuento As Int32, _
                    ByVal cuentaMercaderia As String, ByVal cuentaVenta As String, ByVal cuentaCosto As String, ByVal desProducto As String, ByVal fechaIngreso As String, ByVal productoActivo As Integer, ByVal ultimoCosto As String, ByVal costoAnterior As String, ByVal porcenComi As String, ByVal stockMinimo As String, _
                    ByVal stockMaximo As String, ByVal ordenListaPrecio As String, ByVal numFamilia As String, ByVal numLinea As String, ByVal numRubro As String, ByVal paquete As String, ByVal cantidad As String, ByVal porcentajecantidad As String, ByVal observacion As String, ByVal codigoultimo As String, ByVal codUsuario As Long, ByVal codEmpresa As Long, Optional ByVal direccionImagen As String = "") As Boolean
        Dim codigo As Long
        ' A value of -1, which is what a Visual Basic True converts to, is stored as 1. Any other
        ' value is written to PRODUCTOACTIVO as given.
        If productoActivo = -1 Then productoActivo = 1

        ' Under Option Strict Off, the account string is converted to a number for this
        ' comparison. An account of "0" or "0.0" becomes the "NULL" marker, which ValorSql later
        ' turns into a database NULL.
        If cuentaMercaderia = 0 Then cuentaMercaderia = "NULL"
        If cuentaVenta = 0 Then cuentaVenta = "NULL"
        If cuentaCosto = 0 Then cuentaCosto = "NULL"

        If codigoOriginal = "" Then codigoOriginal = ""
        ' Colour is a pair of number and company. If either half is blank, both become "NULL", so
        ' a row never gets a colour number without its company or a company without its number.
        If numColor = "" Then 'Color
            numColor = "NULL"
            co_codEmpresa = "NULL"
        End If
        If co_codEmpresa = "" Then 'Color
            co_codEmpresa = "NULL"
            numColor = "NULL"
        End If

        ' Size follows the same pairing rule as colour: a blank number or a blank company clears
        ' both halves.
        If numtalle = "" Then 'talle
            numtalle = "NULL"
            ta_codempresa = "NULL"
        End If
        If ta_codempresa = "" Then 'talle
            ta_codempresa = "NULL"
            numtalle = "NULL"
        End If
        ' A blank price-list order is stored as 0, not as NULL.
        If ordenListaPrecio = "" Then ordenListaPrecio = "0"
        ' Amounts arrive in comma-decimal form. Dots are removed first and then the comma becomes
        ' a dot, so "1.234,56" becomes "1234.56". The order matters: reversing the two steps would
        ' delete the decimal point.
        ultimoCosto = ultimoCosto.Replace(".", "")
        ultimoCosto = ultimoCosto.Replace(",", ".")
        costoAnterior = costoAnterior.Replace(".", "")
        costoAnterior = costoAnterior.Replace(",", ".")

        paquete = paquete.Replace(".", "")
        paquete = paquete.Replace(",", ".")
        ' Thousand dots are removed only when a comma is present. So "1.234,5" becomes "1234.5",
        ' but "12.5" stays "12.5" because its dot is already the decimal point.
        If porcentajecantidad.Contains(",") Then porcentajecantidad = porcentajecantidad.Replace(".", "")
        porcentajecantidad = porcentajecantidad.Replace(",", ".")

        ser.Abrir(sqlc)
        ' The transaction is named so that Rollback can target it by name. It is stored in the
        ' shared myTrans, and cmd must carry it or SqlClient refuses to run the command on a
        ' connection that has a pending transaction.
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarProducto")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            ' The next code is MAX(CODPRODUCTO)+1, or 1 on an empty table. UPDLOCK and HOLDLOCK
            ' keep the range locked until commit, so a concurrent insert waits instead of reading
            ' the same maximum.
            sql = "DECLARE @CODIGO AS NUMERIC(18) SET @CODIGO = (SELECT ISNULL(MAX(CODPRODUCTO), 0) + 1 FROM PRODUCTOS WITH (UPDLOCK, HOLDLOCK)) INSERT INTO PRODUCTOS(CODPRODUCTO, CODRUBRO, CODFAMILIA, CODLINEA, CODCATEGORIA, CODSUBCATEGORIA, CODMARCA,  NUMCOLOR, COL_CODEMPRESA, NUMTALLE, TAL_CODEMPRESA, CODIVA, CODMEDIDA, CODMONEDA, CODESTADOPRODUCTO, CUENTAMERCADERIA, CUENTAVENTA, CUENTACOSTO, CODDESCUENTO, CODUSUARIO, CODEMPRESA, DESPRODUCTO, CODIGOBARRA, COSTOANTERIOR, STOCKMINIMO, STOCKMAXIMO, FECHAINGRESO, CODIGOORIGINAL, PRODUCTOACTIVO, ULTIMOCOSTO, PORCENCOMI, FECGRA, CODPROVEEDOR, ORDPRE, STOCKPAQUETE, CANTIDAD, PORCENCANTIDAD, OBSERVACION, CODIGOANTERIOR, DESCRIPCION, COSTOPP, CODIGOULTIMO) VALUES (@CODIGO, @CODRUBRO, " & codFamilia & ", " & codLinea & ", @CODCATEGORIA, @CODSUBCATEGORIA, @CODMARCA,   "
            cmd.Parameters.AddWithValue("@CODRUBRO", ValorSql(codRubro))
            cmd.Parameters.AddWithValue("@CODCATEGORIA", ValorSql(codcategoria))
            cmd.Parameters.AddWithValue("@CODSUBCATEGORIA", ValorSql(codsubcategoria))
            cmd.Parameters.AddWithValue("@CODMARCA", ValorSql(codmarca))
            ' A missing colour number is written as the literal NULL in the SQL text. Otherwise it
            ' is passed as a parameter, and the company always goes through ValorSql.
            If numColor = "NULL" Then
                sql = sql & numColor & ", "
            Else
                sql = sql & "@NUMCOLOR, "
                cmd.Parameters.AddWithValue("@NUMCOLOR", numColor)
            End If
            sql = sql & "@COL_CODEMPRESA, "
            cmd.Parameters.AddWithValue("@COL_CODEMPRESA", ValorSql(co_codEmpresa))
            If numtalle = "NULL" Then
                sql = sql & numtalle & ", "
            Else
                sql = sql & "@NUMTALLE, "
                cmd.Parameters.AddWithValue("@NUMTALLE", numtalle)
            End If


            ' Numeric arguments (family, line, VAT, measure, currency, discount, user, company,
            ' active flag) are concatenated into the text. String fields are parameters. COSTOPP
            ' is given the same value as ULTIMOCOSTO on insert. Description, bar code and original
            ' code are upper-cased by SQL Server, not in .NET.
            sql = sql & "@TAL_CODEMPRESA, " & codIva & ", " & codMedida & ", " & codMoneda & ", @CODESTADOPRODUCTO, @CUENTAMERCADERIA, @CUENTAVENTA, @CUENTACOSTO, " & codDescuento & ", " & codUsuario & ", " & codEmpresa & ", UPPER(@DESPRODUCTO), UPPER(@CODIGOBARRA), @COSTOANTERIOR, @STOCKMINIMO, @STOCKMAXIMO, @FECHAINGRESO, UPPER(@CODIGOORIGINAL), " & productoActivo & ", @ULTIMOCOSTO, @PORCENCOMI, GETDATE(), @CODPROVEEDOR, @ORDPRE, @STOCKPAQUETE, @CANTIDAD, @PORCENCANTIDAD , @OBSERVACION, @CODIGOANTERIOR, @DESCRIPCION, @ULTIMOCOSTO,@CODIGOULTIMO) "
            cmd.Parameters.AddWithValue("@TAL_CODEMPRESA", ValorSql(ta_codempresa))
            cmd.Parameters.AddWithValue("@CODESTADOPRODUCTO", ValorSql(codEstadoProducto))
            cmd.Parameters.AddWithValue("@CUENTAMERCADERIA", ValorSql(cuentaMercaderia))
            cmd.Parameters.AddWithValue("@CUENTAVENTA", ValorSql(cuentaVenta))
            cmd.Parameters.AddWithValue("@CUENTACOSTO", ValorSql(cuentaCosto))
            cmd.Parameters.AddWithValue("@COSTOANTERIOR", ValorSql(costoAnterior))
            cmd.Parameters.AddWithValue("@STOCKMINIMO", ValorSql(stockMinimo))
            cmd.Parameters.AddWithValue("@STOCKMAXIMO", ValorSql(stockMaximo))
            cmd.Parameters.AddWithValue("@ULTIMOCOSTO", ValorSql(ultimoCosto))
            cmd.Parameters.AddWithValue("@PORCENCOMI", ValorSql(porcenComi))
            cmd.Parameters.AddWithValue("@CODPROVEEDOR", ValorSql(codProveedor))
            cmd.Parameters.AddWithValue("@ORDPRE", ValorSql(ordenListaPrecio))
            cmd.Parameters.AddWithValue("@STOCKPAQUETE", ValorSql(paquete))
            cmd.Parameters.AddWithValue("@CANTIDAD", ValorSql(cantidad))
            cmd.Parameters.AddWithValue("@PORCENCANTIDAD", ValorSql(porcentajecantidad))
            ' The texts are trimmed only at the end. Nothing-valued optional texts become empty
            ' strings through If(x, ""), so they are stored as '' rather than NULL.
            cmd.Parameters.AddWithValue("@DESPRODUCTO", desProducto.TrimEnd)
            cmd.Parameters.AddWithValue("@CODIGOBARRA", codigoBarra.TrimEnd())
            cmd.Parameters.AddWithValue("@FECHAINGRESO", If(fechaIngreso, ""))
            cmd.Parameters.AddWithValue("@CODIGOORIGINAL", codigoOriginal.TrimEnd)
            cmd.Parameters.AddWithValue("@OBSERVACION", If(observacion, ""))
            cmd.Parameters.AddWithValue("@CODIGOANTERIOR", If(codigoanterior, ""))
            cmd.Parameters.AddWithValue("@DESCRIPCION", If(descripcionproveedor, ""))
            cmd.Parameters.AddWithValue("@CODIGOULTIMO", If(codigoultimo, ""))
            ' The batch ends by selecting @CODIGO, so a single ExecuteReader both inserts the row
            ' and returns the code it was given.
            sql = sql & "SELECT @CODIGO AS CODIGO "
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            ' If no row comes back, codigo stays 0 and the image update below matches no product.
            ' The reader is closed before the next command because an open reader blocks other
            ' commands on the same connection.
            If dr.HasRows Then
                dr.Read()
                codigo = CType(dr("CODIGO"), Long)
                dr.Close()
            End If
            ' The parameters of the insert are removed so the image command carries only @IMAGEN.
            cmd.Parameters.Clear()

            ' When a path is given, the whole file is read into datos and written to IMAGEN. If
            ' the file cannot be opened, the exception reaches the Catch block and the new product
            ' is rolled back. With no path, IMAGEN is explicitly set to NULL.
            If direccionImagen <> "" Then
                file = New FileStream(direccionImagen, FileMode.Open)
                ReDim datos(file.Length)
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
                sql = "UPDATE PRODUCTOS SET IMAGEN = NULL WHERE CODPRODUCTO = " & codigo & " "
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            End If

            ' The audit call runs before Commit and receives cmd. If it throws, the Catch block
            ' rolls back the product insert as well.
            auditoria.InsertarTabla("Producto", "Codigo de Barra = " & codigoBarra & " Codigo Original = " & codigoOriginal & " ", "Codigo Familia = " & numFamilia & " Codigo Linea =  " & numLinea & " Codigo Rubro =  " & numRubro & "  Descripcion =  " & desProducto & " ", 1, 0, 0, codUsuario, codEmpresa, cmd)
            myTrans.Commit()
            Return True
        Catch ex As Exception
            ' If the rollback itself fails while myTrans still has a connection, the method
            ' returns False without a message. Otherwise the original error is shown and False is
            ' returned.
            Try
                myTrans.Rollback("InsertarProducto")
            Catch exr As Exception
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            MsgBox(ex.ToString)
            Return False
        Finally
            ' Clearing here keeps the parameters of a failed call from leaking into the next use
            ' of the shared cmd. The connection is then handed back to ser.Cerrar.
            cmd.Parameters.Clear()
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Rewrites every editable column of the product whose CODPRODUCTO is codigo. It uses the same
    ''' normalisation, NULL markers and transaction sequence as Insertar.
    ''' </summary>
    Public Function Modificar(ByVal codigo As Long, ByVal codigobarra As String, ByVal codigoOriginal As String, ByVal codigoanterior As String, ByVal descripcionproveedor As String, ByVal codProveedor As String, ByVal codFamilia As Long, ByVal codLinea As Long, ByVal codRubro As String, ByVal codcategoria As String, _
                    ByVal codsubcategoria As String, ByVal codmarca As String, ByVal numColor As String, ByVal co_codEmpresa As String, ByVal numtalle As String, ByVal ta_codempresa As String, ByVal codIva As Int32, ByVal codMedida As Int32, ByVal codEstadoProducto As String, ByVal codMoneda As Integer, ByVal codDescuento As Int32, _
                    ByVal cuentaMercaderia As String, ByVal cuentaVenta As String, ByVal cuentaCosto As String, ByVal desProducto As String, ByVal fechaIngreso As String, ByVal productoActivo As Integer, ByVal ultimoCosto As String, ByVal costoAnterior As String, ByVal porcenComi As String, ByVal stockMinimo As String, _
                    ByVal stockMaximo As String, ByVal numFamilia As String, ByVal numLinea As String, ByVal numRubro As String, ByVal ordenListaPrecio As String, ByVal paquete As String, ByVal cantidad As String, ByVal porcentajecantidad As String, ByVal observacion As String, ByVal codigoultimo As String, ByVal codUsuario As Long, ByVal codEmpresa As Long, Optional ByVal direccionImagen As String = "") As Boolean
        If productoActivo = -1 Then productoActivo = 1
        ' Account, colour, size, order and amount rules match Insertar exactly. The same inputs
        ' therefore give the same stored values on insert and on edit.
        If cuentaMercaderia = 0 Then cuentaMercaderia = "NULL"
        If cuentaVenta = 0 Then cuentaVenta = "NULL"
        If cuentaCosto = 0 Then cuentaCosto = "NULL"
        If codigoOriginal = "" Then codigoOriginal = ""

        If numColor = "" Then 'Color
            numColor = "NULL"
            co_codEmpresa = "NULL"
        End If
        If co_codEmpresa = "" Then 'Color
            co_codEmpresa = "NULL"
            numColor = "NULL"
        End If

        If numtalle = "" Then 'talle
            numtalle = "NULL"
            ta_codempresa = "NULL"
        End If
        If ta_codempresa = "" Then 'talle
            ta_codempresa = "NULL"
            numtalle = "NULL"
        End If
        If ordenListaPrecio = "" Then ordenListaPrecio = "0"
        ultimoCosto = ultimoCosto.Replace(".", "")
        ultimoCosto = ultimoCosto.Replace(",", ".")
        costoAnterior = costoAnterior.Replace(".", "")
        costoAnterior = costoAnterior.Replace(",", ".")

        paquete = paquete.Replace(".", "")
        paquete = paquete.Replace(",", ".")

        If porcentajecantidad.Contains(",") Then porcentajecantidad = porcentajecantidad.Replace(".", "")
        porcentajecantidad = porcentajecantidad.Replace(",", ".")

        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarProducto")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            ' CODPRODUCTO is never changed here; it only selects the row in the WHERE clause built
            ' at the end of the statement.
            sql = "UPDATE PRODUCTOS SET CODRUBRO = @CODRUBRO, CODFAMILIA = " & codFamilia & ", CODLINEA = " & codLinea & ", CODCATEGORIA = @CODCATEGORIA, CODSUBCATEGORIA = @CODSUBCATEGORIA , CODMARCA =  @CODMARCA , "
            cmd.Parameters.AddWithValue("@CODRUBRO", ValorSql(codRubro))
            cmd.Parameters.AddWithValue("@CODCATEGORIA", ValorSql(codcategoria))
            cmd.Parameters.AddWithValue("@CODSUBCATEGORIA", ValorSql(codsubcategoria))
            cmd.Parameters.AddWithValue("@CODMARCA", ValorSql(codmarca))
            If numColor = "NULL" Then
                sql = sql & "NUMCOLOR = " & numColor & ", "
            Else
                sql = sql & "NUMCOLOR = @NUMCOLOR, "
                cmd.Parameters.AddWithValue("@NUMCOLOR", numColor)
            End If
            sql = sql & "COL_CODEMPRESA = @COL_CODEMPRESA, "
            cmd.Parameters.AddWithValue("@COL_CODEMPRESA", ValorSql(co_codEmpresa))

            If numtalle = "NULL" Then
                sql = sql & "NUMTALLE = " & numtalle & ", "
            Else
                sql = sql & "NUMTALLE = @NUMTALLE, "
                cmd.Parameters.AddWithValue("@NUMTALLE", numtalle)
            End If

            ' Unlike Insertar, COSTOPP is set from the previous cost (@COSTOANTERIOR), not from
            ' the last cost. PRODUCTOACTIVO, the numeric codes and codigo are concatenated into
            ' the text, while the other values are parameters.
            sql = sql & "TAL_CODEMPRESA = @TAL_CODEMPRESA, CODIVA = " & codIva & ", CODMEDIDA = " & codMedida & ", CODMONEDA = " & codMoneda & ", CODESTADOPRODUCTO = @CODESTADOPRODUCTO, CUENTAMERCADERIA = @CUENTAMERCADERIA, CUENTAVENTA = @CUENTAVENTA, CUENTACOSTO = @CUENTACOSTO, CODDESCUENTO = " & codDescuento & ", " & _
                      "CODUSUARIO = " & codUsuario & ", CODEMPRESA = " & codEmpresa & ", " & _
                      "DESPRODUCTO = UPPER(@DESPRODUCTO), COSTOANTERIOR = @COSTOANTERIOR, ULTIMOCOSTO  = @ULTIMOCOSTO, COSTOPP = @COSTOANTERIOR,   STOCKMINIMO = @STOCKMINIMO, STOCKMAXIMO = @STOCKMAXIMO, STOCKPAQUETE = @STOCKPAQUETE, CANTIDAD = @CANTIDAD, PORCENCANTIDAD = @PORCENCANTIDAD, OBSERVACION = @OBSERVACION, DESCRIPCION = @DESCRIPCION , FECHAINGRESO = @FECHAINGRESO, CODIGOORIGINAL = UPPER(@CODIGOORIGINAL), CODIGOANTERIOR = @CODIGOANTERIOR, CODIGOULTIMO = @CODIGOULTIMO, CODPROVEEDOR = @CODPROVEEDOR,  PRODUCTOACTIVO = " & productoActivo & ", ORDPRE = @ORDPRE, PORCENCOMI = @PORCENCOMI, FECGRA = GETDATE() WHERE CODPRODUCTO = " & codigo & ""
            cmd.Parameters.AddWithValue("@TAL_CODEMPRESA", ValorSql(ta_codempresa))
            cmd.Parameters.AddWithValue("@CODESTADOPRODUCTO", ValorSql(codEstadoProducto))
            cmd.Parameters.AddWithValue("@CUENTAMERCADERIA", ValorSql(cuentaMercaderia))
            cmd.Parameters.AddWithValue("@CUENTAVENTA", ValorSql(cuentaVenta))
            cmd.Parameters.AddWithValue("@CUENTACOSTO", ValorSql(cuentaCosto))
            cmd.Parameters.AddWithValue("@COSTOANTERIOR", ValorSql(costoAnterior))
            cmd.Parameters.AddWithValue("@ULTIMOCOSTO", ValorSql(ultimoCosto))
            cmd.Parameters.AddWithValue("@STOCKMINIMO", ValorSql(stockMinimo))
            cmd.Parameters.AddWithValue("@STOCKMAXIMO", ValorSql(stockMaximo))
            cmd.Parameters.AddWithValue("@STOCKPAQUETE", ValorSql(paquete))
            cmd.Parameters.AddWithValue("@CANTIDAD", ValorSql(cantidad))
            cmd.Parameters.AddWithValue("@PORCENCANTIDAD", ValorSql(porcentajecantidad))
            cmd.Parameters.AddWithValue("@CODPROVEEDOR", ValorSql(codProveedor))
            cmd.Parameters.AddWithValue("@ORDPRE", ValorSql(ordenListaPrecio))
            cmd.Parameters.AddWithValue("@PORCENCOMI", ValorSql(porcenComi))
            cmd.Parameters.AddWithValue("@DESPRODUCTO", desProducto.TrimEnd())
            ' Observation and supplier description are upper-cased in .NET here, whereas Insertar
            ' stores them as given. These two arguments are read without the If(x, "") fallback
            ' used for the other optional texts.
            cmd.Parameters.AddWithValue("@OBSERVACION", observacion.ToUpper())
            cmd.Parameters.AddWithValue("@DESCRIPCION", descripcionproveedor.ToUpper())
            cmd.Parameters.AddWithValue("@FECHAINGRESO", If(fechaIngreso, ""))
            cmd.Parameters.AddWithValue("@CODIGOORIGINAL", codigoOriginal.TrimEnd)
            cmd.Parameters.AddWithValue("@CODIGOANTERIOR", If(codigoanterior, ""))
            cmd.Parameters.AddWithValue("@CODIGOULTIMO", If(codigoultimo, ""))
            FileOpen(1, "C:\LOCO.TXT", OpenMode.Output, OpenAccess.Write)
            WriteLine(1, sql)
            FileClose(1)
            cmd.CommandText = sql
            ' If no row has this codigo, the UPDATE affects nothing, raises no error, and the
            ' method still commits and returns True.
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()
            ' Passing no image path sets IMAGEN to NULL, so an edit without a path removes any
            ' image already stored.
            If direccionImagen <> "" Then
                file = New FileStream(direccionImagen, FileMode.Open)
                ReDim datos(file.Length)
                file.Read(datos, 0, file.Length)
                sql = ""
                sql = "UPDATE PRODUCTOS SET IMAGEN = @IMAGEN WHERE CODPRODUCTO = " & codigo & ""
                cmd.CommandText = sql
                cmd.Parameters.Add("@IMAGEN", SqlDbType.Image)
                cmd.Parameters("@IMAGEN").Value = datos
                cmd.ExecuteNonQuery()
                file.Close()
            Else
                sql = ""
                sql = "UPDATE PRODUCTOS SET IMAGEN = NULL WHERE CODPRODUCTO = " & codigo & ""
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            End If
            ' The audit is written in the same try block as the update. Its numeric flags differ
            ' from the ones Insertar passes.
            auditoria.InsertarTabla("Producto", "Codigo de Barra = " & codigobarra & " Codigo Original = " & codigoOriginal & " ", "Codigo Familia = " & numFamilia & " Codigo Linea =  " & numLinea & "  Codigo Rubro =  " & numRubro & "  Descripcion =  " & desProducto & " ", 0, 1, 0, codUsuario, codEmpresa, cmd)
            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("ModificarProducto")
            Catch exr As Exception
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
    ''' Despite its long parameter list, this method writes only CODIGOORIGINAL and FECGRA of the
    ''' row with CODPRODUCTO = codigo.
    ''' </summary>
    Public Function ModificarGarterex(ByVal codigo As Long, ByVal codigoOriginal As String, ByVal codProveedor As String, ByVal codFamilia As Long, ByVal codLinea As Long, ByVal codRubro As String, ByVal numColor As String, ByVal co_codEmpresa As String, ByVal numtalle As String, ByVal ta_codempresa As String, ByVal codIva As Int32, ByVal codMedida As Int32, ByVal codEstadoProducto As String, ByVal codMoneda As Integer, ByVal codDescuento As Int32, _
                    ByVal cuentaMercaderia As String, ByVal cuentaVenta As String, ByVal cuentaCosto As String, ByVal desProducto As String, ByVal fechaIngreso As String, ByVal productoActivo As Integer, ByVal ultimoCosto As String, ByVal costoAnterior As String, ByVal porcenComi As String, ByVal stockMinimo As String, _
                    ByVal stockMaximo As String, ByVal codigoBarra As String, ByVal numFamilia As String, ByVal numLinea As String, ByVal numRubro As String, ByVal ordenListaPrecio As String, ByVal codUsuario As Long, ByVal codEmpresa As Long, Optional ByVal direccionImagen As String = "") As Boolean

        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarProducto")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            ' A Nothing original code is stored as an empty string, not as NULL. FECGRA is stamped
            ' by the server.
            sql = "UPDATE PRODUCTOS SET CODIGOORIGINAL = @CODIGOORIGINAL, FECGRA = GETDATE() WHERE CODPRODUCTO = " & codigo & ""
            cmd.Parameters.AddWithValue("@CODIGOORIGINAL", If(codigoOriginal, ""))
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("ModificarProducto")
            Catch exr As Exception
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
    ''' Sets PESOMINIMO and PESOMAXIMO to 0 and ACTUALIZARSTOCK to 1 on every product of the given
    ''' company in a single statement.
    ''' </summary>
    Public Function ActualizarCamposNulos(ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ActualizarProducto")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            ' No parameters are added to cmd here, so the Finally block does not need to clear
            ' them.
            sql = "UPDATE PRODUCTOS SET PESOMINIMO = 0, PESOMAXIMO = 0, ACTUALIZARSTOCK = 1 WHERE CODEMPRESA = " & codEmpresa
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("ActualizarProducto")
            Catch exr As Exception
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Creates the stock row of a product in one branch and returns True on commit. The same amount
    ''' is used both as current quantity and as initial stock.
    ''' </summary>
    Public Function InsertarStock(ByVal CodProducto As Long, ByVal Codigo_Sucursal As Long, ByVal cantidad As String) As Boolean

        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarStockProducto")

        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        ' The quantity is normalised as a comma-decimal number: "1.500,25" becomes "1500.25". A
        ' quantity of "NULL" would be stored as a database NULL through ValorSql.
        cantidad = cantidad.Replace(".", "")
        cantidad = cantidad.Replace(",", ".")

        Try
            sql = ""
            ' ULTIMOINVENTARIO and FECGRA are both set to the server time. UBICACION,
            ' COSTOPPALCIERRE and CANTIDADLIMITE start as NULL.
            sql = "INSERT INTO PRODUCTOSUCURSAL(CODPRODUCTO, CODSUCURSAL, CANTIDAD, STOCKINICIAL, ULTIMOINVENTARIO,  UBICACION,FECGRA,COSTOPPALCIERRE, CANTIDADLIMITE) " & _
                  " VALUES (" & CodProducto & ", " & Codigo_Sucursal & ", @CANTIDAD,@CANTIDAD, GETDATE(), NULL, GETDATE(),NULL,NULL)"
            cmd.Parameters.AddWithValue("@CANTIDAD", ValorSql(cantidad))

            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            myTrans.Commit()
            Return True
        Catch ex As Exception
            ' The message box appears only after a successful rollback. Only a SqlException from
            ' Rollback is caught here; any other exception type from Rollback leaves the method.
            Try
                myTrans.Rollback("InsertarStockProducto")
                MsgBox(ex.ToString)
            Catch exr As SqlException
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            cmd.Parameters.Clear()
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Overwrites both CANTIDAD and STOCKINICIAL of one product in one branch with the same
    ''' normalised amount.
    ''' </summary>
    Public Function ModificarStock(ByVal CodProducto As Long, ByVal Codigo_Sucursal As Long, ByVal cantidad As String) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarStockProducto")

        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        cantidad = cantidad.Replace(".", "")
        cantidad = cantidad.Replace(",", ".")

        Try
            sql = ""
            ' Product and branch codes are concatenated into the WHERE clause. If no row matches,
            ' nothing changes and True is still returned.
            sql = "UPDATE PRODUCTOSUCURSAL SET CANTIDAD = @CANTIDAD, STOCKINICIAL = @CANTIDAD  WHERE CODPRODUCTO = " & CodProducto & " AND CODSUCURSAL = " & Codigo_Sucursal & " "
            cmd.Parameters.AddWithValue("@CANTIDAD", ValorSql(cantidad))
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                ' As in InsertarStock, only a SqlException from the rollback is caught, but here
                ' no message is shown for the original error.
                myTrans.Rollback("ModificarStockProducto")
            Catch exr As SqlException
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            cmd.Parameters.Clear()
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Maps the exact text "NULL" to DBNull.Value so AddWithValue sends a database NULL. Any other
    ''' string, including an empty one, is passed unchanged.
    ''' </summary>
    Private Function ValorSql(ByVal valor As String) As Object
        If valor = "NULL" Then Return DBNull.Value
        Return valor
    End Function

End Class
