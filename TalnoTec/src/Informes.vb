Option Strict Off
Option Explicit On

Imports BD.My.Resources
Imports System.Windows.Forms
Imports System.Drawing.Printing
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices

Partial Public Class Informes

#Region "Declaraciones"

    ''' <summary>
    ''' These helpers are created with each Informes object. sistema supplies the application path
    ''' in the constructor, and funcion handles table lookups, scalar queries and rounding for the
    ''' invoice builder elsewhere in this class.
    ''' </summary>
    Dim funcion As Funcion.Funcion = New Funcion.Funcion
    Dim funcionCadena As Funcion.Cadenas = New Funcion.Cadenas
    Dim sistema As Funcion.Sistema = New Funcion.Sistema
    ''' <summary>
    ''' cmd1 and sqlc1 get fresh instances and an unlimited timeout in the constructor, but the
    ''' report methods in this file work through cmd and sqlc instead.
    ''' </summary>
    Dim sqlc1 As SqlClient.SqlConnection
    Dim cmd1 As SqlClient.SqlCommand
    Dim myTrans As SqlTransaction
    Dim drDias As SqlDataReader
    Dim dar As SqlDataReader
    Dim da As SqlDataAdapter
    Private dtFormaCobro As New DataTable
    Dim cnn As New SqlConnection
    ''' <summary>
    ''' All of these are declared As Object. With Option Strict Off, any use of them is late-bound
    ''' and their real type is only checked at run time.
    ''' </summary>
    Dim lcRet, lcStart, lcStop, lcCheck, lnAsc, lnI, lnLong, lnCheckSum, aa As Object
    Private CodIv As Long, Cohefi As Decimal
    Dim TipoCliente As String
    Dim dar2, dar3 As SqlClient.SqlDataReader
    Dim cnn2 As New SqlClient.SqlConnection
    Dim cnn3 As New SqlClient.SqlConnection
    Dim cmd2, cmd3 As SqlClient.SqlCommand
    Dim sentFuncion As New Funcion.Cadenas
    Dim sentfuncion1 As New Funcion.Funcion
    Dim drow As DataRow
#End Region

#Region "Inicializacion"

    ''' <summary>
    ''' Prepares the command, connection and dataset that every report method in this file reuses,
    ''' then works out where the schema file lives. The report methods rely on these members being
    ''' set here before any of them is called.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        ser = New BD.ABD
        cmd = New SqlCommand
        sqlc = New SqlConnection
        cmd1 = New SqlCommand
        sqlc1 = New SqlConnection
        ' A CommandTimeout of 0 makes ADO.NET wait indefinitely, so long audit queries are not cut
        ' off by the default 30-second limit.
        cmd.CommandTimeout = 0
        cmd1.CommandTimeout = 0
        ' This single dataset is shared. Each report clears it, refills it and returns the same
        ' object, so a DataSet handed out by an earlier call is emptied when the next report runs.
        ds = New DataSet("INFORME")
        ' The Finally block is empty, so an error while resolving the path is not caught and
        ' escapes from the constructor.
        Try
            direccion = sistema.AppPath(False)
            ' When the path ends in bin, the last four characters (the backslash and bin) are cut
            ' off so the schema is looked for one level up. Example: X:\Programa\bin becomes
            ' X:\Programa, and then X:\Programa\DsBalance.xsd.
            If direccion.Substring(direccion.Length - 3, 3) = "bin" Then direccion = direccion.Substring(0, direccion.Length - 4)
            ' Every report reads this file into ds before filling it, so it must define the
            ' Cabecera and Detalle tables with the Campo and Numero columns the methods write to.
            direccion = direccion + "\DsBalance.xsd"
        Finally

        End Try
    End Sub

#End Region

#Region "Sistemas"

    Dim detalle As New DataTable
    Dim Acumular As New DataTable

    ''' <summary>
    ''' Lists the current company's systems as one Detalle row per system (code and description),
    ''' plus one Cabecera row carrying the company description.
    ''' </summary>
    Public Function infSistemas() As DataSet
        Me.ds.Clear()
        Me.sql = ""
        ' The code is left-padded with zeros to five characters only for sorting, so numeric codes
        ' order as numbers: 9 becomes 00009 and sorts before 00012. A code longer than five
        ' characters gives REPLICATE a negative count, which yields NULL in SQL Server, so those
        ' rows sort first.
        Me.sql = "" & _
            " SELECT REPLICATE('0',5-LEN(RTRIM(NUMSISTEMAS)))+LTRIM(RTRIM(NUMSISTEMAS)) AS CODIGOORDEN, " & _
            " RTRIM(NUMSISTEMAS)  AS CODIGO, " & _
            " RTRIM(DESSISTEMAS) AS DESCRIPCION" & _
            " FROM SISTEMAS " & _
            " WHERE CODEMPRESA =  " & empCodigo & " " & _
            " ORDER BY  CODIGOORDEN "


        Try
            ' The schema must be loaded before NewRow, because Detalle and Cabecera are looked up
            ' by name and the loop writes into their named columns.
            Me.ds.ReadXml(Me.direccion)
            ' The connection is opened inside the Try so the Finally below closes it whatever
            ' happens after this point.
            Me.ser.Abrir(Me.sqlc)
            Me.cmd.Connection = Me.sqlc
            Me.cmd.CommandText = Me.sql
            Me.dr = Me.cmd.ExecuteReader
            ' Each result row becomes one Detalle row. An empty result leaves Detalle empty, but
            ' the header row is still added.
            While Me.dr.Read
                Me.row = Me.ds.Tables("Detalle").NewRow
                Me.row("Campo1") = Me.dr("CODIGO")
                Me.row("Campo2") = Me.dr("DESCRIPCION")
                Me.ds.Tables("Detalle").Rows.Add(Me.row)
            End While
            ' The header is added only after the detail loop, so an error while reading rows skips
            ' it and the Catch empties everything.
            Me.row = Me.ds.Tables("Cabecera").NewRow
            Me.row("Campo1") = Me.empDescripcion
            Me.ds.Tables("Cabecera").Rows.Add(Me.row)
        Catch ex As Exception
            ' Errors are shown to the user and not rethrown. The caller can only tell that a
            ' report failed from the emptied dataset.
            MsgBox(ex.ToString)
            Me.ds.Clear()
        Finally
            ' Running in Finally means the connection is closed on both the success and the error
            ' path.
            Me.ser.Cerrar(Me.sqlc)
        End Try
        Return Me.ds
    End Function

#End Region

#Region "Sucursal"

    ''' <summary>
    ''' Follows the same flow as infSistemas, adding address, phone and a zone path for each branch.
    ''' tipo only changes the sort column.
    ''' </summary>
    Public Function infSucursal(ByVal tipo As Byte) As DataSet
        'tipo: 1 - orden por numero, 2 orden por codigo
        Me.ds.Clear()
        Me.sql = ""
        ' Under the default CONCAT_NULL_YIELDS_NULL setting, a branch with no zone, or a zone
        ' whose city, department or country is missing, makes the whole path NULL. ISNULL then
        ' turns it into a single space rather than a partial path.
        Me.sql = "SELECT REPLICATE('0',5-LEN(S.NUMSUCURSAL))+LTRIM(RTRIM(S.NUMSUCURSAL)) AS NUMERO," & _
             "RTRIM(S.NUMSUCURSAL) AS CODIGO, " & _
             "RTRIM(S.DESSUCURSAL) AS DESCRIPCION, " & _
             "RTRIM(S.TELEFONO) AS TELEFONO, " & _
             "RTRIM(S.DIRECCION) AS DIRECCION, ISNULL(S.CODZONA,0) AS CODZONA, " & _
             "ISNULL((RTRIM(Z.DESZONA)+' / '+RTRIM(P.DESPAIS)+' / '+RTRIM(D.DESDEPARTAMENTO)+" & _
             "' / '+RTRIM(C.DESCIUDAD)),' ') AS DESZONA " & _
             "FROM SUCURSAL S " & _
             "LEFT OUTER JOIN ZONA Z ON S.CODZONA = Z.CODZONA " & _
             "LEFT OUTER JOIN CIUDAD C ON Z.CODCIUDAD = C.CODCIUDAD " & _
             "LEFT OUTER JOIN DEPARTAMENTO D ON C.CODDEPARTAMENTO = " & _
             "D.CODDEPARTAMENTO LEFT OUTER JOIN PAIS P ON D.CODPAIS = P.CODPAIS " & _
             "WHERE S.CODEMPRESA = " & Me.empCodigo & " ORDER BY "
        ' Example for codes 2 and 10: NUMERO sorts 00002 before 00010, while CODIGO sorts the text
        ' 10 before 2. Any tipo other than 1 falls through to the CODIGO order.
        If tipo = 1 Then 'Orden por numero
            Me.sql = Me.sql & " NUMERO"
        Else 'Orden por codigo
            Me.sql = Me.sql & " CODIGO"
        End If
        Try
            Me.ds.ReadXml(Me.direccion)
            Me.ser.Abrir(Me.sqlc)
            Me.cmd.Connection = Me.sqlc
            Me.cmd.CommandText = Me.sql
            Me.dr = Me.cmd.ExecuteReader
            While Me.dr.Read
                Me.row = Me.ds.Tables("Detalle").NewRow
                Me.row("Campo1") = Me.dr("CODIGO")
                Me.row("Campo2") = Me.dr("DESCRIPCION")
                Me.row("Campo3") = Me.dr("DIRECCION")
                Me.row("Campo4") = Me.dr("TELEFONO")
                Me.row("Campo5") = Me.dr("DESZONA")
                Me.ds.Tables("Detalle").Rows.Add(Me.row)
            End While
            Me.row = Me.ds.Tables("Cabecera").NewRow
            Me.row("Campo1") = Me.empDescripcion
            Me.ds.Tables("Cabecera").Rows.Add(Me.row)
        Catch ex As Exception
            MsgBox(ex.ToString)
            Me.ds.Clear()
        Finally
            Me.ser.Cerrar(Me.sqlc)
        End Try
        Return Me.ds
    End Function

#End Region

#Region "Auditoria de Tablas"
    ''' <summary>
    ''' Table audit report sorted by date, then user, then table. The next two methods build the
    ''' same query and rows and differ only in ORDER BY, so any change to columns or mapping has to
    ''' be made in all three.
    ''' </summary>
    Public Function infTablasActPorFecha( _
        ByVal desdeUsuario As String, _
        ByVal hastaUsuario As String, _
        ByVal desdeFecha As String, _
        ByVal hastaFecha As String, _
        ByVal condiciones As String, _
        ByVal titulo As Byte) As DataSet
        Me.ds.Clear()
        Me.sql = ""
        ' condiciones is appended as raw SQL right after the company filter, so any extra filter
        ' it carries must start with a connector such as AND. The user and date bounds passed in
        ' are not applied here; they only appear in the header. The CASE checks the flags in
        ' order, so a row with several flags set reports the first one, and a row with none gives
        ' NULL.
        Me.sql = "" & _
            " SELECT A.CODIGO AS NUMEROABM, E.NOMFANTASIA AS EMPRESA, A.TABLA AS ARCHIVO, " & _
            " A.NUMCODIGO AS CODIGO, A.DESCRIPCION AS DESCRIPCION, " & _
            " A.USUARIO, A.NIVEL, " & _
            " CASE " & _
            " WHEN A.INSERTAR = 1 THEN 'Registro creado' " & _
            " WHEN A.MODIFICAR = 1 THEN 'Registro modificado' " & _
            " WHEN A.ELIMINAR = 1 THEN 'Registro eliminado' " & _
            " END AS ABM, " & _
            " CONVERT(VARCHAR(10), A.FECHA, 103) AS FECHAABM, " & _
            " CONVERT(VARCHAR(10), A.FECHA, 108) AS HORAABM " & _
            " FROM AUDITORIATABLAS A INNER JOIN EMPRESA E ON A.EMPRESA = E.CODEMPRESA " & _
            " WHERE CODEMPRESA = " & Me.empCodigo & " " & condiciones & _
            " ORDER BY A.FECHA, A.USUARIO, ARCHIVO "
        Try
            Me.ds.ReadXml(Me.direccion)
            Me.ser.Abrir(Me.sqlc)
            Me.cmd.Connection = Me.sqlc
            Me.cmd.CommandText = Me.sql
            Me.dr = Me.cmd.ExecuteReader
            While Me.dr.Read
                Me.row = Me.ds.Tables("Detalle").NewRow
                ' Numero1 keeps the audit record's own number. The date and time are stored as the
                ' formatted dd/mm/yyyy and hh:mi:ss text from the query, not as date values.
                Me.row("Numero1") = Me.dr("NUMEROABM")
                Me.row("Campo1") = Me.dr("CODIGO") 'Codigo
                Me.row("Campo2") = Me.dr("DESCRIPCION") 'Descripcion
                Me.row("Campo3") = Me.dr("USUARIO")
                Me.row("Campo4") = Me.dr("NIVEL")
                Me.row("Campo5") = Me.dr("FECHAABM")
                Me.row("Campo6") = Me.dr("HORAABM")
                Me.row("Campo7") = Me.dr("ARCHIVO")
                Me.row("Campo8") = Me.dr("ABM")
                Me.ds.Tables("Detalle").Rows.Add(Me.row)
            End While
            Me.row = Me.ds.Tables("Cabecera").NewRow
            ' titulo is copied as given into Numero1, and the four range strings are stored only
            ' as printed values.
            Me.row("Numero1") = titulo
            Me.row("Campo1") = Me.empDescripcion
            Me.row("Campo2") = desdeUsuario
            Me.row("Campo3") = hastaUsuario
            Me.row("Campo4") = desdeFecha
            Me.row("Campo5") = hastaFecha
            Me.ds.Tables("Cabecera").Rows.Add(Me.row)
        Catch ex As Exception
            MsgBox(ex.ToString)
            Me.ds.Clear()
        Finally
            Me.ser.Cerrar(Me.sqlc)
        End Try
        Return Me.ds
    End Function
    ''' <summary>
    ''' Same query and mapping as infTablasActPorFecha, but rows are grouped by table first, then by
    ''' date and user.
    ''' </summary>
    Public Function infTablasActPorTabla( _
       ByVal desdeUsuario As String, _
       ByVal hastaUsuario As String, _
       ByVal desdeFecha As String, _
       ByVal hastaFecha As String, _
       ByVal condiciones As String, _
       ByVal titulo As Byte) As DataSet
        Me.ds.Clear()
        Me.sql = ""
        Me.sql = "" & _
            " SELECT A.CODIGO AS NUMEROABM, E.NOMFANTASIA AS EMPRESA, A.TABLA AS ARCHIVO, " & _
            " A.NUMCODIGO AS CODIGO, A.DESCRIPCION AS DESCRIPCION, " & _
            " A.USUARIO, A.NIVEL, " & _
            " CASE " & _
            " WHEN A.INSERTAR = 1 THEN 'Registro creado' " & _
            " WHEN A.MODIFICAR = 1 THEN 'Registro modificado' " & _
            " WHEN A.ELIMINAR = 1 THEN 'Registro eliminado' " & _
            " END AS ABM, " & _
            " CONVERT(VARCHAR(10), A.FECHA, 103) AS FECHAABM, " & _
            " CONVERT(VARCHAR(10), A.FECHA, 108) AS HORAABM " & _
            " FROM AUDITORIATABLAS A INNER JOIN EMPRESA E ON A.EMPRESA = E.CODEMPRESA " & _
            " WHERE CODEMPRESA = " & Me.empCodigo & " " & condiciones & _
            " ORDER BY ARCHIVO, A.FECHA, A.USUARIO "

        Try
            Me.ds.ReadXml(Me.direccion)
            Me.ser.Abrir(Me.sqlc)
            Me.cmd.Connection = Me.sqlc
            Me.cmd.CommandText = Me.sql
            Me.dr = Me.cmd.ExecuteReader
            While Me.dr.Read
                Me.row = Me.ds.Tables("Detalle").NewRow
                Me.row("Numero1") = Me.dr("NUMEROABM")
                Me.row("Campo1") = Me.dr("CODIGO")
                Me.row("Campo2") = Me.dr("DESCRIPCION")
                Me.row("Campo3") = Me.dr("USUARIO")
                Me.row("Campo4") = Me.dr("NIVEL")
                Me.row("Campo5") = Me.dr("FECHAABM")
                Me.row("Campo6") = Me.dr("HORAABM")
                Me.row("Campo7") = Me.dr("ARCHIVO")
                Me.row("Campo8") = Me.dr("ABM")
                Me.ds.Tables("Detalle").Rows.Add(Me.row)
            End While
            Me.row = Me.ds.Tables("Cabecera").NewRow
            Me.row("Numero1") = titulo
            Me.row("Campo1") = Me.empDescripcion
            Me.row("Campo2") = desdeUsuario
            Me.row("Campo3") = hastaUsuario
            Me.row("Campo4") = desdeFecha
            Me.row("Campo5") = hastaFecha
            Me.ds.Tables("Cabecera").Rows.Add(Me.row)
        Catch ex As Exception
            MsgBox(ex.ToString)
            Me.ds.Clear()
        Finally
            Me.ser.Cerrar(Me.sqlc)
        End Try
        Return Me.ds
    End Function
    ''' <summary>
    ''' Same query and mapping again, ordered by user first, then by date and table.
    ''' </summary>
    Public Function infTablasActPorUsuario( _
       ByVal desdeUsuario As String, _
       ByVal hastaUsuario As String, _
       ByVal desdeFecha As String, _
       ByVal hastaFecha As String, _
       ByVal condiciones As String, _
       ByVal titulo As Byte) As DataSet
        Me.ds.Clear()
        Me.sql = ""
        Me.sql = "" & _
            " SELECT A.CODIGO AS NUMEROABM, E.NOMFANTASIA AS EMPRESA, A.TABLA AS ARCHIVO, " & _
            " A.NUMCODIGO AS CODIGO, A.DESCRIPCION AS DESCRIPCION, " & _
            " A.USUARIO, A.NIVEL, " & _
            " CASE " & _
            " WHEN A.INSERTAR = 1 THEN 'Registro creado' " & _
            " WHEN A.MODIFICAR = 1 THEN 'Registro modificado' " & _
            " WHEN A.ELIMINAR = 1 THEN 'Registro eliminado' " & _
            " END AS ABM, " & _
            " CONVERT(VARCHAR(10), A.FECHA, 103) AS FECHAABM, " & _
            " CONVERT(VARCHAR(10), A.FECHA, 108) AS HORAABM " & _
            " FROM AUDITORIATABLAS A INNER JOIN EMPRESA E ON A.EMPRESA = E.CODEMPRESA " & _
            " WHERE CODEMPRESA = " & Me.empCodigo & " " & condiciones & _
            " ORDER BY A.USUARIO, A.FECHA, ARCHIVO "
        Try
            Me.ds.ReadXml(Me.direccion)
            Me.ser.Abrir(Me.sqlc)
            Me.cmd.Connection = Me.sqlc
            Me.cmd.CommandText = Me.sql
            Me.dr = Me.cmd.ExecuteReader
            While Me.dr.Read
                Me.row = Me.ds.Tables("Detalle").NewRow
                Me.row("Numero1") = Me.dr("NUMEROABM")
                Me.row("Campo1") = Me.dr("CODIGO")
                Me.row("Campo2") = Me.dr("DESCRIPCION")
                Me.row("Campo3") = Me.dr("USUARIO")
                Me.row("Campo4") = Me.dr("NIVEL")
                Me.row("Campo5") = Me.dr("FECHAABM")
                Me.row("Campo6") = Me.dr("HORAABM")
                Me.row("Campo7") = Me.dr("ARCHIVO")
                Me.row("Campo8") = Me.dr("ABM")
                Me.ds.Tables("Detalle").Rows.Add(Me.row)
            End While
            Me.row = Me.ds.Tables("Cabecera").NewRow
            Me.row("Numero1") = titulo
            Me.row("Campo1") = Me.empDescripcion
            Me.row("Campo2") = desdeUsuario
            Me.row("Campo3") = hastaUsuario
            Me.row("Campo4") = desdeFecha
            Me.row("Campo5") = hastaFecha
            Me.ds.Tables("Cabecera").Rows.Add(Me.row)
        Catch ex As Exception
            MsgBox(ex.ToString)
            Me.ds.Clear()
        Finally
            Me.ser.Cerrar(Me.sqlc)
        End Try
        Return Me.ds
    End Function

#End Region

#Region "Auditoria de movimientos"
    ''' <summary>
    ''' Movement audit report sorted by date, then user, then movement. infMovimientosActPorMov
    ''' below differs only in ORDER BY. condiciones is again inserted verbatim after the company
    ''' filter, and the range parameters only reach the header.
    ''' </summary>
    Public Function infMovimientosActPorFecha( _
        ByVal desdeUsuario As String, _
        ByVal hastaUsuario As String, _
        ByVal desdeFecha As String, _
        ByVal hastaFecha As String, _
        ByVal condiciones As String, _
        ByVal titulo As Byte) As DataSet
        Me.ds.Clear()
        Me.sql = ""
        ' ORDENFECHA converts FECHA to DATETIME so that sorting follows the actual moment, not the
        ' dd/mm/yyyy text in FECHAABM. As in the table audit, the CASE reports the first flag that
        ' is set, or NULL when none is.
        Me.sql = "" & _
            " SELECT A.CODIGO AS NUMEROABM, E.NOMFANTASIA AS EMPRESA, A.MOVIMIENTO AS MOVIMIENTO, " & _
            " A.SUCURSAL AS SUCURSAL, A.COMPROBANTE AS COMPROBANTE, " & _
            " A.IMPORTE, " & _
            " A.NUMERO AS NUMERO, A.MONEDA AS MONEDA, A.COTIZACION1, A.COTIZACION2, " & _
            " A.FECHAMOVIMIENTO, A.FECHAPROCESO,A.DETALLE AS LINEASDETALLE, " & _
            " A.USUARIO, A.NIVEL, " & _
            " CASE " & _
            " WHEN A.INSERTAR = 1 THEN 'Registro creado' " & _
            " WHEN A.MODIFICAR = 1 THEN 'Registro modificado' " & _
            " WHEN A.ELIMINAR = 1 THEN 'Registro eliminado' " & _
            " END AS ABM, " & _
            " CONVERT(DATETIME, A.FECHA) AS ORDENFECHA, " & _
            " CONVERT(VARCHAR(10), A.FECHA, 103) AS FECHAABM, " & _
            " CONVERT(VARCHAR(10), A.FECHA, 108) AS HORAABM " & _
            " FROM AUDITORIAMOVIMIENTOS A INNER JOIN EMPRESA E ON A.EMPRESA = E.CODEMPRESA " & _
            " WHERE E.CODEMPRESA = " & Me.empCodigo & " " & condiciones & _
            " ORDER BY ORDENFECHA, A.USUARIO, MOVIMIENTO "
        Try
            Me.ds.ReadXml(Me.direccion)
            Me.ser.Abrir(Me.sqlc)
            Me.cmd.Connection = Me.sqlc
            Me.cmd.CommandText = Me.sql
            Me.dr = Me.cmd.ExecuteReader
            While Me.dr.Read
                Me.row = Me.ds.Tables("Detalle").NewRow
                ' Numero1 and sixteen Campo columns are filled. Amounts, exchange rates and dates
                ' are copied exactly as read, with no rounding or formatting.
                Me.row("Numero1") = Me.dr("NUMEROABM")
                Me.row("Campo1") = Me.dr("SUCURSAL")
                Me.row("Campo2") = Me.dr("COMPROBANTE")
                Me.row("Campo3") = Me.dr("USUARIO")
                Me.row("Campo4") = Me.dr("NIVEL")
                Me.row("Campo5") = Me.dr("FECHAABM")
                Me.row("Campo6") = Me.dr("HORAABM")
                Me.row("Campo7") = Me.dr("MOVIMIENTO")
                Me.row("Campo8") = Me.dr("ABM")
                Me.row("Campo9") = Me.dr("MONEDA")
                Me.row("Campo10") = Me.dr("FECHAMOVIMIENTO")
                Me.row("Campo11") = Me.dr("FECHAPROCESO")
                Me.row("Campo12") = Me.dr("LINEASDETALLE")
                Me.row("Campo13") = Me.dr("NUMERO")
                Me.row("Campo14") = Me.dr("IMPORTE")
                Me.row("Campo15") = Me.dr("COTIZACION1")
                Me.row("Campo16") = Me.dr("COTIZACION2")
                Me.ds.Tables("Detalle").Rows.Add(Me.row)
            End While
            ' One header row is added per call, and only when every detail row was read without
            ' error.
            Me.row = Me.ds.Tables("Cabecera").NewRow
            Me.row("Numero1") = titulo
            Me.row("Campo1") = Me.empDescripcion
            Me.row("Campo2") = desdeUsuario
            Me.row("Campo3") = hastaUsuario
            Me.row("Campo4") = desdeFecha
            Me.row("Campo5") = hastaFecha
            Me.ds.Tables("Cabecera").Rows.Add(Me.row)
        Catch ex As Exception
            MsgBox(ex.ToString)
            Me.ds.Clear()
        Finally
            Me.ser.Cerrar(Me.sqlc)
        End Try
        Return Me.ds
    End Function
    ''' <summary>
    ''' Same as infMovimientosActPorFecha, but grouped by movement first, then by date and user.
    ''' </summary>
    Public Function infMovimientosActPorMov( _
        ByVal desdeUsuario As String, _
        ByVal hastaUsuario As String, _
        ByVal desdeFecha As String, _
        ByVal hastaFecha As String, _
        ByVal condiciones As String, _
        ByVal titulo As Byte) As DataSet
        Me.ds.Clear()
        Me.sql = ""
        Me.sql = "" & _
            " SELECT A.CODIGO AS NUMEROABM, E.NOMFANTASIA AS EMPRESA, A.MOVIMIENTO AS MOVIMIENTO, " & _
            " A.SUCURSAL AS SUCURSAL, A.COMPROBANTE AS COMPROBANTE, " & _
            " A.IMPORTE, " & _
            " A.NUMERO AS NUMERO, A.MONEDA AS MONEDA, A.COTIZACION1, A.COTIZACION2, " & _
            " A.FECHAMOVIMIENTO, A.FECHAPROCESO,A.DETALLE AS LINEASDETALLE, " & _
            " A.USUARIO, A.NIVEL, " & _
            " CASE " & _
            " WHEN A.INSERTAR = 1 THEN 'Registro creado' " & _
            " WHEN A.MODIFICAR = 1 THEN 'Registro modificado' " & _
            " WHEN A.ELIMINAR = 1 THEN 'Registro eliminado' " & _
            " END AS ABM, " & _
            " CONVERT(DATETIME, A.FECHA) AS ORDENFECHA, " & _
            " CONVERT(VARCHAR(10), A.FECHA, 103) AS FECHAABM, " & _
            " CONVERT(VARCHAR(10), A.FECHA, 108) AS HORAABM " & _
            " FROM AUDITORIAMOVIMIENTOS A INNER JOIN EMPRESA E ON A.EMPRESA = E.CODEMPRESA " & _
            " WHERE E.CODEMPRESA = " & Me.empCodigo & " " & condiciones & _
            " ORDER BY MOVIMIENTO, ORDENFECHA, A.USUARIO "
        Try
            Me.ds.ReadXml(Me.direccion)
            Me.ser.Abrir(Me.sqlc)
            Me.cmd.Connection = Me.sqlc
            Me.cmd.CommandText = Me.sql
            Me.dr = Me.cmd.ExecuteReader
            While Me.dr.Read
                Me.row = Me.ds.Tables("Detalle").NewRow
                Me.row("Numero1") = Me.dr("NUMEROABM")
                Me.row("Campo1") = Me.dr("SUCURSAL")
                Me.row("Campo2") = Me.dr("COMPROBANTE")
                Me.row("Campo3") = Me.dr("USUARIO")
                Me.row("Campo4") = Me.dr("NIVEL")
                Me.row("Campo5") = Me.dr("FECHAABM")
                Me.row("Campo6") = Me.dr("HORAABM")
                Me.row("Campo7") = Me.dr("MOVIMIENTO")
                Me.row("Campo8") = Me.dr("ABM")
                Me.row("Campo9") = Me.dr("MONEDA")
                Me.row("Campo10") = Me.dr("FECHAMOVIMIENTO")
                Me.row("Campo11") = Me.dr("FECHAPROCESO")
                Me.row("Campo12") = Me.dr("LINEASDETALLE")
                Me.row("Campo13") = Me.dr("NUMERO")
                Me.row("Campo14") = Me.dr("IMPORTE")
                Me.row("Campo15") = Me.dr("COTIZACION1")
                Me.row("Campo16") = Me.dr("COTIZACION2")
                Me.ds.Tables("Detalle").Rows.Add(Me.row)
            End While
            Me.row = Me.ds.Tables("Cabecera").NewRow
            Me.row("Numero1") = titulo
            Me.row("Campo1") = Me.empDescripcion
            Me.row("Campo2") = desdeUsuario
            Me.row("Campo3") = hastaUsuario
            Me.row("Campo4") = desdeFecha
            Me.row("Campo5") = hastaFecha
            Me.ds.Tables("Cabecera").Rows.Add(Me.row)
        Catch ex As Exception
            MsgBox(ex.ToString)
            Me.ds.Clear()
        Finally
            Me.ser.Cerrar(Me.sqlc)
        End Try
        Return Me.ds
    End Function
#End Region

#Region "Imprimiendo"
    Dim OrdenCuenta As String
    Dim Orden As Long
    Dim m_nFirstCharOnPage As Integer
    Public codigobarra As String


#End Region

#Region "Venta"
    ''' <summary>
    ''' These are class-level fields, so their values persist across calls on the same Informes
    ''' instance instead of resetting in each method.
    ''' </summary>
    Dim items As Integer
    Dim b, c As String
    Dim SaldoCajaGuaranies, SubTotal As Decimal
#End Region
End Class
