Imports System.Data.SqlClient
Imports Xunit

' Funcion y BD contra la base de prueba (usuario ADMIN/admin de la empresa 1, database/03_first_rows.sql).
Public Class FuncionTests

    ''' <summary>
    ''' A single Funcion instance serves every step of each fact below, and the facts read rows
    ''' already seeded for company 1 in the test database.
    ''' </summary>
    Private ReadOnly fun As New Funcion.Funcion

    <Fact>
    Public Sub UsuarioDevuelveSuFilaPorNombreEnSuEmpresa()
        ' The company argument is a Decimal (1D), and the row comes back as an open SqlDataReader
        ' that is closed before the next query.
        Dim dr As SqlDataReader = fun.usuario("ADMIN", "admin", 1D)
        Assert.True(dr.Read())
        Assert.Equal("admin", dr("password"))
        Assert.Equal(1L, CLng(dr("codigo")))
        Assert.Equal("ADMIN", dr("usuario"))
        Assert.Equal(1, CInt(dr("nivel")))
        Assert.Equal(1L, CLng(dr("empresa")))
        Assert.Equal(1L, CLng(dr("habilitado")))
        Assert.Equal(0L, CLng(dr("caduca")))
        dr.Close()
        ' Whatever the password: the caller compares it with the row's.
        dr = fun.usuario("ADMIN", "otra", 1D)
        Assert.True(dr.Read())
        Assert.Equal("admin", dr("password"))
        dr.Close()
        ' The same user and password under company 2 give an empty reader, so the lookup is scoped
        ' by company.
        dr = fun.usuario("ADMIN", "admin", 2D)
        Assert.False(dr.Read())
        dr.Close()
        ' Empresa and Sucursal return DataSets whose rows sit in a table named "Table", and
        ' DataTable.Select picks out code 1.
        Dim empresas As DataSet = fun.Empresa()
        Assert.Equal("EMPRESA MODELO S.A.", empresas.Tables("Table").Select("CODIGO = 1")(0)("NOMBRE"))
        Assert.Equal("CASA MATRIZ", fun.Sucursal(1D).Tables("Table").Select("CODIGO = 1")(0)("NOMBRE"))
    End Sub

    <Fact>
    Public Sub DescripcionTablaAceptaLosTrozosDeSqlDeSusLlamadas()
        ' The arguments are the column to return, the table, the column compared, the value and
        ' the company; both a Long key and a text key are accepted.
        Assert.Equal("CASA MATRIZ", fun.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", 1L, 1))
        ' With no matching row the result is the string "0", not Nothing.
        Assert.Equal("0", fun.Descripcion_Tabla("DESUSUARIO", "USUARIO", "DESUSUARIO", "NADIE", 1))
        Assert.Equal("0", fun.Descripcion_Tabla("DESUSUARIO", "USUARIO", "CODUSUARIO <> 1 AND DESUSUARIO", "ADMIN", 1))
        ' A numeric column comes back as text, here "1".
        Assert.Equal("1", fun.Descripcion_Tabla("NIVELCUENTA", "USUARIO", "CODUSUARIO", 1L, 1))
        ' In these calls the column and condition arguments are expression fragments. The asserted
        ' results show they become part of the query, so aggregates, products and extra conditions
        ' work, and CDec reads the numeric result.
        Assert.Equal(1D, CDec(fun.Descripcion_Tabla("''), SUM(CODSUCURSAL", "SUCURSAL", "CODEMPRESA = 1 AND CODSUCURSAL", "1", 1)))
        Assert.Equal(1D, CDec(fun.Descripcion_Tabla("''), (CODUSUARIO * NIVELCUENTA", "USUARIO", "DESUSUARIO", "ADMIN", 1)))
        Assert.Equal(1D, CDec(fun.Descripcion_Tabla("'') AS NADA,ISNULL(U.NIVELCUENTA,0", "USUARIO U", "U.CODUSUARIO = 1  AND CODEMPRESA = 1 --------", "CALTAVEL(", 1)))
        Assert.Equal(1D, CDec(fun.Descripcion_Tabla("1), (CODEMPRESA", "EMPRESA WHERE CODEMPRESA = 1 --", "", "", 1)))
    End Sub

    <Fact>
    Public Sub ValidarTablaDevuelveElMayorCodigoOCero()
        ' Validar_Tabla returns the matching code as a Long, and the same user under company 2
        ' gives 0.
        Assert.Equal(1L, fun.Validar_Tabla("CODUSUARIO", "USUARIO", "DESUSUARIO", "ADMIN", 1))
        Assert.Equal(0L, fun.Validar_Tabla("CODUSUARIO", "USUARIO", "DESUSUARIO", "ADMIN", 2))
        ' An expression passed as the first argument is evaluated: CODUSUARIO + 1 for user 1 gives
        ' 2.
        Assert.Equal(2L, fun.Validar_Tabla("CODUSUARIO + 1", "USUARIO", "CODEMPRESA = 1 ---", 1L, 1))
        Assert.Equal(1L, fun.Validar_Tabla("CODSUCURSAL", "SUCURSAL", "NUMSUCURSAL", "1' AND CODSUCURSAL = 1 ---", 1))
        ' Maximo is only required to be at least 1, because other rows in the database may raise
        ' it.
        Assert.True(fun.Maximo("CODUSUARIO", "USUARIO") >= 1)
        Assert.Equal(1L, fun.Cantidad_De_Registros("CODUSUARIO", "USUARIO", "DESUSUARIO", "ADMIN", 1))
    End Sub

    <Fact>
    Public Sub NumeroaLetrasEscribeElImporte()
        ' NumeroaLetras is Shared, and 1500 is written with "UN" before MIL.
        Assert.Equal("UN MIL QUINIENTOS", Funcion.Funcion.NumeroaLetras(1500))
        Assert.Equal("CERO", Funcion.Funcion.NumeroaLetras(0))
        Assert.Equal("CIENTO UNO", Funcion.Funcion.NumeroaLetras(101D))
        ' 21021 shows the short form "VEINTIUN" before MIL but "VEINTIUNO" in final position.
        Assert.Equal("VEINTIUN MIL VEINTIUNO", Funcion.Funcion.NumeroaLetras(21021))
        Assert.Equal("UN MILLON CIEN MIL", Funcion.Funcion.NumeroaLetras(1100000))
        Assert.Equal("DOS MILLONES QUINIENTOS TREINTA Y UN MIL SETECIENTOS", Funcion.Funcion.NumeroaLetras(2531700.0))
        ' Cents are written as a fraction over 100, so 120.5 gives "CON 50/100".
        Assert.Equal("CIENTO VEINTE CON 50/100", Funcion.Funcion.NumeroaLetras(120.5D))
    End Sub

    <Fact>
    Public Sub AjusteRedondeaALosDecimalesDeLaMoneda()
        ' 2.5 with 0 decimals gives 3, so halves round away from zero; banker's rounding would
        ' give 2.
        Assert.Equal(3D, fun.Ajuste(2.5D, 0))
        Assert.Equal(1234.57D, fun.Ajuste(1234.565, 2))
        ' DBNull yields 0 instead of throwing.
        Assert.Equal(0D, fun.Ajuste(DBNull.Value, 2))
        ' The string form must match FormatNumber with the same number of decimals, so it follows
        ' the current culture's separators.
        Assert.Equal(FormatNumber(7300.5, 2), fun.AjusteDecimalesString(7300.5D, 2))
    End Sub

End Class
