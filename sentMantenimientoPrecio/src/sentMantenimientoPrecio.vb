' Keeps price rows in the PRECIO table for one product. Each row is keyed by product, branch,
' client type, currency, priority and company. The class can insert, update and delete these rows,
' check whether any exist, and read product codes, descriptions and joined price details into
' DataTables. Every method opens the shared connection with ser.Abrir, closes it with ser.Cerrar
' in a Finally block and reuses the one SqlCommand field, so calls on the same instance must not
' overlap. Write methods run one statement inside a named ReadCommitted transaction and report the
' outcome as True or False instead of throwing.
Imports System.Data.SqlClient

Public Class sentMantenimientoPrecio


    Dim funcion As New Funcion.Funcion
    Dim ser As New BD.ABD
    ''' <summary>
    ''' The connection and command are shared by every method. Each call sets the command's
    ''' Connection and CommandText again, and the methods that bind parameters clear the earlier
    ''' ones first.
    ''' </summary>
    Dim sqlc As New SqlClient.SqlConnection
    Dim cmd As New SqlClient.SqlCommand
    Dim myTrans As SqlTransaction
    Dim sql As String
    ''' <summary>
    ''' The tables dtCodigo, dtDescripcion and dt are handed to callers as the same objects. The
    ''' next matching call clears their rows, so a table kept by a caller is emptied and refilled by
    ''' a later call.
    ''' </summary>
    Dim dtCodigo As New DataTable("CODIGO")
    Dim dtDescripcion As New DataTable("DESCRIPCION")
    Dim dr As SqlDataReader
    Dim da As SqlDataAdapter
    Dim ds As DataSet
    Dim dt As New DataTable("RESULTADO")

    Public Function Insertar(ByVal CodProducto As Long, ByVal CodTipoCliente As Long, _
    ByVal CodMoneda As Long, ByVal CodPrioridad As Long, ByVal Codigo_Sucursal As Long, _
    ByVal PrecioVenta As String, ByVal Codigo_Usuario As Long, ByVal Codigo_Empresa As Long) As Boolean

        ' Turns a price written with '.' thousands separators and a ',' decimal mark into
        ' dot-decimal form: "1.234,50" becomes "1234,50", then "1234.50". The order matters,
        ' because doing the comma replace first would give "123450". Input must use the comma
        ' form, since "12.5" would become "125".
        PrecioVenta = PrecioVenta.Replace(".", "")
        PrecioVenta = PrecioVenta.Replace(",", ".")

        ser.Abrir(sqlc)
        ' The transaction name is repeated in Rollback below, so both strings must stay the same.
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarPrecio")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            ' Key values are Longs concatenated as digits, while the price goes in as a string
            ' parameter and the server converts it to the column type. FECGRA is stamped with the
            ' server's clock.
            sql = "INSERT INTO PRECIO(CODPRODUCTO, CODSUCURSAL, CODTIPOCLIENTE, CODMONEDA," & _
            "CODEMPRESA, PRECIOVENTA,CODPRIORIDAD ,CODUSUARIO, FECGRA) " & _
            "VALUES (" & CodProducto & ", " & Codigo_Sucursal & ", " & CodTipoCliente & ", " & _
            CodMoneda & ", " & Codigo_Empresa & ", @PrecioVenta, " & CodPrioridad & "," & Codigo_Usuario & ", GETDATE ())"

            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@PrecioVenta", PrecioVenta)
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            myTrans.Commit()
            Return True
        Catch ex As Exception
            ' If the rollback itself raises a SqlException, both branches still end in False, so
            ' any failure reports False.
            Try
                myTrans.Rollback("InsertarPrecio")
            Catch te As Data.SqlClient.SqlException
                If Not (myTrans.Connection Is Nothing) Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ' Runs after the Return value is chosen, so the connection is closed on success and on
            ' failure.
            ser.Cerrar(sqlc)

        End Try

    End Function

    Public Function Eliminar(ByVal CodProducto As Long, ByVal CodTipoCliente As Long, _
    ByVal CodMoneda As Long, ByVal CodPrioridad As Long, ByVal Codigo_Sucursal As Long, _
    ByVal PrecioVenta As String, ByVal Codigo_Usuario As Long, ByVal Codigo_Empresa As Long) As Boolean


        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarPrecios")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            ' Deletes every row that matches all six key columns. A match of zero rows still
            ' commits and returns True, because the affected count is not checked.
            sql = "DELETE FROM PRECIO" & _
            " WHERE CODSUCURSAL=" & Codigo_Sucursal & " AND CODPRODUCTO=" & CodProducto & " AND CODTIPOCLIENTE=" & CodTipoCliente & _
            " AND CODPRIORIDAD = " & CodPrioridad & _
            " AND CODMONEDA = " & CodMoneda & _
            " AND CODEMPRESA=" & Codigo_Empresa & ""

            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("EliminarPrecios")
            Catch te As Data.SqlClient.SqlException
                If Not (myTrans.Connection Is Nothing) Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Removes every price row of one product within one company, across all branches, client
    ''' types, currencies and priorities. It uses the same transaction and error pattern as
    ''' Insertar.
    ''' </summary>
    Public Function EliminarTodo(ByVal CodProducto As Long, ByVal Codigo_Empresa As Long) As Boolean

        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarTodosPrecios")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            sql = "DELETE FROM PRECIO" & _
            " WHERE CODPRODUCTO=" & CodProducto & _
            " AND CODEMPRESA=" & Codigo_Empresa & " "

            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("EliminarTodosPrecios")
            Catch te As Data.SqlClient.SqlException
                If Not (myTrans.Connection Is Nothing) Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    Public Function Modificar(ByVal CodProducto As Long, ByVal CodTipoCliente As Long, _
    ByVal CodMoneda As Long, ByVal CodPrioridad As Long, ByVal Codigo_Sucursal As Long, _
    ByVal PrecioVenta As String, ByVal Codigo_Usuario As Long, ByVal Codigo_Empresa As Long) As Boolean

        ' Uses the same separator conversion as Insertar and needs the same comma-decimal input.
        PrecioVenta = PrecioVenta.Replace(".", "")
        PrecioVenta = PrecioVenta.Replace(",", ".")

        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarPrecio")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            ' Changes only the price and FECGRA. If no row matches the six-column key, the call
            ' still returns True. ExisteDetallePrecio tests the same six columns, which lets a
            ' caller choose between this method and Insertar.
            sql = "UPDATE PRECIO SET PRECIOVENTA = " & _
            "@PrecioVenta , FECGRA = GETDATE() WHERE codempresa = " & Codigo_Empresa & " and codsucursal = " & Codigo_Sucursal & _
            " and codproducto = " & CodProducto & " and codtipocliente = " & CodTipoCliente & " and codmoneda = " & CodMoneda & " and codprioridad = " & CodPrioridad & " "

            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@PrecioVenta", PrecioVenta)
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("ModificarPrecio")
            Catch te As Data.SqlClient.SqlException
                If Not (myTrans.Connection Is Nothing) Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try

    End Function


    'Recorrer los productos ingresados comprendidos entre el codigo ingresado
    Public Function DsRecorrerCodigo(ByVal Codigo_Empresa As Long) As DataTable

        ' Clearing only the rows keeps the columns from earlier fills. Any error is swallowed, so
        ' a failed query returns the table empty rather than throwing.
        dtCodigo.Rows.Clear()
        ser.Abrir(sqlc)

        sql = ""
        ' Lists only products marked with PRODUCTOACTIVO = 1 for the given company.
        sql = "SELECT CODPRODUCTO FROM PRODUCTOS WHERE CODEMPRESA = " & Codigo_Empresa & " AND PRODUCTOACTIVO = 1"

        Try
            cmd.CommandText = sql
            cmd.Connection = sqlc

            da = New SqlDataAdapter(cmd)

            da.Fill(dtCodigo)

        Catch ex As Exception
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtCodigo

    End Function

    'Recorrer los productos ingresados comprendidos entre el codigo ingresado
    Public Function DsRecorrerDescripcion(ByVal codigo_de_busqueda As Long, ByVal empcodigo As Long) As DataTable

        ' Fills one product's code, trimmed barcode and trimmed description. If the code does not
        ' exist for that company, the table comes back with no rows.
        dtDescripcion.Rows.Clear()
        ser.Abrir(sqlc)

        sql = ""
        sql = "SELECT CODPRODUCTO, RTRIM(CODIGOBARRA) AS CODIGOBARRA, RTRIM(DESPRODUCTO) AS DESPRODUCTO FROM  PRODUCTOS WHERE CODPRODUCTO = " & codigo_de_busqueda & " AND CODEMPRESA = " & empcodigo & ""

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)

            da.Fill(dtDescripcion)

        Catch ex As Exception
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtDescripcion

    End Function

    Public Function ExistePrecio(ByVal Codigo_Producto As String, ByVal Codigo_Empresa As Long) As Boolean

        ser.Abrir(sqlc)

        sql = ""
        ' The CASE runs the same count twice and maps zero to 'False' and anything above zero to
        ' 'True'. A count cannot be negative, so Existe always holds one of the two strings. The
        ' product code is bound as a string parameter.
        sql = "select case when (SELECT count(*) as cantidad FROM PRECIO where codempresa = " & Codigo_Empresa & " and codproducto = @CodProducto) <= 0  then 'False' when (SELECT count(*) as cantidad FROM PRECIO where codempresa = " & Codigo_Empresa & " and codproducto = @CodProducto) > 0  then 'True' end as Existe "

        Try
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@CodProducto", Codigo_Producto)
            cmd.CommandText = sql
            cmd.Connection = sqlc

            dr = cmd.ExecuteReader
            Try
                ' The query always returns exactly one row, so Read is not checked before Existe
                ' is read.
                dr.Read()

                If (dr.Item("Existe") = "True") Then
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception

            Finally
                ' The reader is closed before the connection. The outer Finally calls Cerrar a
                ' second time, and it also closes the connection when ExecuteReader fails. In that
                ' case the exception reaches the caller, because the outer Try has no Catch.
                dr.Close()
                ser.Cerrar(sqlc)
            End Try
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    Public Function ExisteDetallePrecio(ByVal Codigo_Producto As String, ByVal Codigo_Sucursal As Long, ByVal Codigo_Empresa As Long, ByVal Codigo_TipoCliente As Long, ByVal Codigo_Moneda As Long, ByVal Codigo_Prioridad As Long) As Boolean

        ser.Abrir(sqlc)

        sql = ""
        ' Uses the same two-count CASE as ExistePrecio but filters on all six key columns. The two
        ' subqueries list the columns in a different order, but the filter is the same.
        sql = "select case when (SELECT count(*) as cantidad FROM PRECIO where codempresa = " & Codigo_Empresa & " and CODPRODUCTO = @CodProducto and codsucursal = " & Codigo_Sucursal & " and codprioridad = " & Codigo_Prioridad & " and codtipocliente = " & Codigo_TipoCliente & " and codmoneda = " & Codigo_Moneda & ") <= 0  then 'False' when (SELECT count(*) as cantidad FROM PRECIO where codempresa = " & Codigo_Empresa & " and CODPRODUCTO = @CodProducto and codsucursal = " & Codigo_Sucursal & " and codtipocliente = " & Codigo_TipoCliente & " and codprioridad = " & Codigo_Prioridad & " and codmoneda = " & Codigo_Moneda & ") > 0  then 'True' end as Existe "

        Try
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@CodProducto", Codigo_Producto)
            cmd.CommandText = sql
            cmd.Connection = sqlc

            dr = cmd.ExecuteReader
            Try
                dr.Read()

                If (dr.Item("Existe") = "True") Then
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception

            Finally
                dr.Close()
                ser.Cerrar(sqlc)
            End Try
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    Public Function CargarPrecio(ByVal codigo_de_busqueda As Long, ByVal canDecimales As Integer, ByVal empcodigo As Long) As DataTable

        dt.Rows.Clear()
        ser.Abrir(sqlc)

        sql = ""
        ' The inner joins drop any price row whose branch, currency, client type, priority,
        ' product or IVA row is missing. PRECIOVENTABRUTO is a constant 0 column next to
        ' COHEFICIENTE and DECIMALES, so filling it is left to whoever uses the table.
        sql = "SELECT PR.CODTIPOCLIENTE, RTRIM(TC.NUMTIPOCLIENTE) AS NUMTIPOCLIENTE, RTRIM(TC.DESTIPOCLIENTE) AS DESTIPOCLIENTE, PR.CODSUCURSAL,RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL,RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, PR.CODMONEDA, RTRIM(M.NUMMONEDA) AS NUMMONEDA,  RTRIM(M.DESMONEDA) AS DESMONEDA, PR.CODPRIORIDAD,RTRIM(PP.NUMPRIORIDAD) AS NUMPRIORIDAD,RTRIM(PP.DESPRIORIDAD) AS DESPRIORIDAD, PR.CODPRODUCTO,RTRIM(PO.CODIGOBARRA) AS CODIGOBARRA,RTRIM(PO.DESPRODUCTO) AS DESPRODUCTO, PR.CODUSUARIO, PR.CODEMPRESA, PR.PRECIOVENTA AS PRECIOVENTANETO, 0 AS PRECIOVENTABRUTO, I.COHEFICIENTE AS COHEFICIENTE, PR.FECGRA, M.DECIMALES FROM PRECIO PR INNER JOIN SUCURSAL S ON PR.CODSUCURSAL = S.CODSUCURSAL INNER JOIN MONEDA M ON PR.CODMONEDA = M.CODMONEDA INNER JOIN TIPOCLIENTE TC ON PR.CODTIPOCLIENTE = TC.CODTIPOCLIENTE INNER JOIN PRECIOPRIORIDAD PP ON PR.CODPRIORIDAD = PP.CODPRIORIDAD INNER JOIN PRODUCTOS PO ON PR.CODPRODUCTO = PO.CODPRODUCTO INNER JOIN IVA I ON PO.CODIVA = I.CODIVA WHERE PR.CODPRODUCTO = " & codigo_de_busqueda & " AND PR.CODEMPRESA = " & empcodigo & ""

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)

            da.Fill(dt)

        Catch ex As Exception
            ' Unlike the other read methods, this one shows the full exception text in a message
            ' box. It then still returns the table, which may be empty or only partly filled.
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dt

    End Function

End Class
