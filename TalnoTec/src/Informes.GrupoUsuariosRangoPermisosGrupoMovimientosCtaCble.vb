Imports System.Data.SqlClient

Partial Public Class Informes

#Region "GRUPOS DE ACCESO"

    ''' <summary>
    ''' Builds the access-group listing: one Detalle row per group and user pair, plus a single
    ''' Cabecera row with the heading values. Everything goes into the ds that this method shares
    ''' with the other report methods, and that ds is what it returns.
    ''' </summary>
    Public Function infGrupoUsuarios(ByVal empCodigo As Long, ByVal empDescripcion As String, ByVal sucCodigo As Long,
                                     ByVal sucDescripcion As String, ByVal desde As String, ByVal hasta As String,
                                     ByVal titulo As Byte) As DataSet
        ' Clearing first drops the rows left by the previous report, because ds, sql, cmd and dr
        ' are reused from call to call instead of being created here.
        ds.Clear()
        sql = ""
        ' The CASE has no ELSE, so a NIVELGRUPO other than 1, 2 or 3 yields NULL. The LEFT JOIN
        ' keeps a group with no users as one row whose DESUSUARIO is '', while a group with three
        ' users gives three rows.
        sql = " SELECT RTRIM(G.NUMGRUPO) AS NUMGRUPO, RTRIM(G.DESCRIPCION) AS DESCRIPCION, " &
              " CASE " &
              " WHEN G.NIVELGRUPO = 1 THEN 'ADMINISTRADOR' " &
              " WHEN G.NIVELGRUPO = 2 THEN 'SUPERVISOR' " &
              " WHEN G.NIVELGRUPO = 3 THEN 'OPERADOR' " &
              " END AS NIVELGRUPO, " &
              " CONVERT(VARCHAR(10),G.FECGRA,103) AS FECHA, " &
              " ISNULL(RTRIM(U.DESUSUARIO),'') AS DESUSUARIO " &
              " FROM GRUPO_ACCESO G " &
              " LEFT OUTER JOIN USUARIO U ON U.CODIGO_GRUPO = G.CODIGO_GRUPO AND U.CODEMPRESA = G.CODEMPRESA " &
              " WHERE G.CODEMPRESA = @empCodigo "
        ' Each bound is an inclusive text comparison on the description and is skipped when empty.
        ' With desde "A" and hasta "C", "COMPRAS" is left out because it sorts after "C".
        If desde <> "" Then sql = sql & " AND G.DESCRIPCION >= @desde "
        If hasta <> "" Then sql = sql & " AND G.DESCRIPCION <= @hasta "
        sql = sql & " ORDER BY G.DESCRIPCION, U.DESUSUARIO "

        Try
            ' ReadXml loads the XML at direccion, which has to provide the Detalle and Cabecera
            ' tables filled below.
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@empCodigo", empCodigo)
            cmd.Parameters.AddWithValue("@desde", desde)
            cmd.Parameters.AddWithValue("@hasta", hasta)
            dr = cmd.ExecuteReader
            While dr.Read
                row = ds.Tables("Detalle").NewRow
                row("Campo1") = dr("NUMGRUPO")
                row("Campo2") = dr("DESCRIPCION")
                row("Campo3") = dr("NIVELGRUPO")
                row("Campo4") = dr("FECHA")
                row("Campo5") = dr("DESUSUARIO")
                ds.Tables("Detalle").Rows.Add(row)
            End While
            ' The header row is added after the loop, so it is present even when the query returns
            ' no rows.
            row = ds.Tables("Cabecera").NewRow
            row("Numero1") = titulo
            row("Campo1") = empDescripcion
            row("Campo2") = sucDescripcion
            row("Campo3") = desde
            row("Campo4") = hasta
            ds.Tables("Cabecera").Rows.Add(row)
        Catch ex As Exception
            ' On any error the exception text is shown to the user and ds is cleared, so the
            ' caller gets empty tables rather than a partly filled report.
            MsgBox(ex.ToString)
            ds.Clear()
        Finally
            ' Clearing parameters and closing through ser in Finally leaves the shared command and
            ' connection ready for the next report, whether or not the query failed.
            cmd.Parameters.Clear()
            ser.Cerrar(sqlc)
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' Lists, for each group and module, which permissions the group holds, ordered by system,
    ''' module and group. The system and group range arguments only go into the header; the rows are
    ''' filtered by the class-level empCodigo and by condiciones.
    ''' </summary>
    Public Function infRangoPermisosGrupo(desdesistema As String, hastasistema As String,
                                          desdeGrupo As String, hastaGrupo As String, condiciones As String,
                                          titulo As Byte) As DataSet
        ds.Clear()
        sql = ""
        ' Any flag other than 0, NULL included, prints as 'Si', because NULL = 0 is not true and
        ' falls to ELSE. condiciones is pasted straight after the WHERE test, so it has to be
        ' empty or begin with AND. The INNER JOINs drop permission rows whose group, module or
        ' system is missing.
        sql = " SELECT MU.CODMODULO AS CODMODULO, " &
              " CASE WHEN MU.[SELECT] = 0 THEN 'No' ELSE 'Si' END AS SELECTS, " &
              " CASE WHEN MU.[INSERT] = 0 THEN 'No' ELSE 'Si' END AS INSERTS, " &
              " CASE WHEN MU.[UPDATE] = 0 THEN 'No' ELSE 'Si' END AS UPDATES, " &
              " CASE WHEN MU.[DELETE] = 0 THEN 'No' ELSE 'Si' END AS DELETES, " &
              " CASE WHEN MU.[PRINT] = 0 THEN 'No' ELSE 'Si' END AS PRINTS, " &
              " CASE WHEN MU.[LIMITECREDITO] = 0 THEN 'No' ELSE 'Si' END AS LIMITECREDITO, " &
              " CASE WHEN MU.[DESC] = 0 THEN 'No' ELSE 'Si' END AS DESCUENTOS, " &
              " CASE WHEN MU.VENCIDAS = 0 THEN 'No' ELSE 'Si' END AS VENCIDAS, " &
              " CASE WHEN MU.ANULAR = 0 THEN 'No' ELSE 'Si' END AS ANULAR, " &
              " RTRIM(M.DESMODULO) AS DESMODULO, RTRIM(U.DESCRIPCION) AS DESGRUPO, " &
              " RTRIM(S.DESSISTEMAS) AS DESSISTEMA, RTRIM(S.NUMSISTEMAS) AS NUMSISTEMA " &
              " FROM MODULOGRUPO MU " &
              " INNER JOIN GRUPO_ACCESO U ON MU.CODIGO_GRUPO = U.CODIGO_GRUPO " &
              " INNER JOIN MODULOS M ON MU.CODMODULO = M.CODMODULO " &
              " INNER JOIN SISTEMAS S ON M.CODSISTEMAS = S.CODSISTEMAS " &
              " WHERE MU.CODEMPRESA = @empCodigo " &
              condiciones & " ORDER BY DESSISTEMA, DESMODULO, DESGRUPO "
        Try
            ds.ReadXml(direccion)
            ser.Abrir(sqlc)
            cmd.Connection = sqlc
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@empCodigo", empCodigo)
            dr = cmd.ExecuteReader
            While dr.Read
                row = ds.Tables("Detalle").NewRow
                ' Detalle columns don't follow the SELECT order: Campo5 to Campo9 hold insert,
                ' update, delete, select and print, in that order.
                row("Campo1") = dr("NUMSISTEMA")
                row("Campo2") = dr("DESSISTEMA")
                row("Campo3") = dr("DESMODULO")
                row("Campo4") = dr("DESGRUPO")
                row("Campo5") = dr("INSERTS")
                row("Campo6") = dr("UPDATES")
                row("Campo7") = dr("DELETES")
                row("Campo8") = dr("SELECTS")
                row("Campo9") = dr("PRINTS")
                row("Campo10") = dr("LIMITECREDITO")
                row("Campo11") = dr("DESCUENTOS")
                row("Campo12") = dr("VENCIDAS")
                row("Campo13") = dr("ANULAR")
                ds.Tables("Detalle").Rows.Add(row)
            End While
            row = ds.Tables("Cabecera").NewRow
            row("Numero1") = titulo
            row("Campo1") = empDescripcion
            row("Campo2") = desdesistema
            row("Campo3") = hastasistema
            row("Campo4") = desdeGrupo
            row("Campo5") = hastaGrupo
            ds.Tables("Cabecera").Rows.Add(row)
        Catch ex As Exception
            MsgBox(ex.ToString)
            ds.Clear()
        Finally
            cmd.Parameters.Clear()
            ser.Cerrar(sqlc)
        End Try
        Return ds
    End Function

#End Region

#Region "AUDITORIA"

    'Los movimientos de las cuentas contables se auditan en AUDITORIAMOVIMIENTOS como los demás:
    'la condición del formulario (usuario, comprobante, movimiento y fechas) es la del informe por usuario
    Public Function infMovimientosActPorUsuarioCtaCble(desdeUsuario As String, hastaUsuario As String,
                                                       desdeFecha As String, hastaFecha As String, condiciones As String,
                                                       titulo As Byte) As DataSet
        ' No condition is added here, so any restriction to accounting-account movements has to
        ' arrive in condiciones.
        Return infMovimientosActPorUsuario(desdeUsuario, hastaUsuario, desdeFecha, hastaFecha, condiciones, titulo)
    End Function

#End Region

End Class
