/*
 * Writes and reads supplier rows in a SQL Server database through one connection and one command
 * held in fields. Insertar, Modificar and Eliminar each open the connection through the ABD
 * helper, start a named transaction, run one statement followed by an audit call on the same
 * command, then commit and return true, or roll back and return false. The read methods refill
 * DataTables that live in fields and return them, and UltimoNumero reads the highest numeric
 * supplier number of a company. Every method hands the connection back to ser.Cerrar in its
 * finally block. Because command, transaction, reader and adapter are shared fields, calls on one
 * instance must not overlap.
 */
using Funcion;
using VelneLin;
using BD;
using System;
using System.Data;
using System.Data.SqlClient;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
namespace SentProveedor
{
    public class Proveedor
    {
        private Funcion.Funcion funcion;
        private Auditoria auditoria;
        /// <summary>
        /// ser opens and closes sqlc through Abrir and Cerrar, which take the connection by ref.
        /// </summary>
        private ABD ser;
        /// <summary>
        /// Created once in the constructor and reused by every method; each method sets
        /// cmd.Connection and CommandText again before running anything.
        /// </summary>
        private SqlConnection sqlc;
        private SqlCommand cmd;
        private SqlTransaction myTrans;
        private string sql;
        /// <summary>
        /// Each read method clears and refills one of these tables and returns that same object, so
        /// a reference kept from an earlier call shows the new rows.
        /// </summary>
        private DataTable dtCodigo;
        private DataTable dtDescripcion;
        private DataTable dtZona;
        private SqlDataReader dr;
        private SqlDataAdapter da;
        public Proveedor()
        {
            funcion = new Funcion.Funcion();
            auditoria = new Auditoria();
            ser = new ABD();
            dtCodigo = new DataTable("CODIGO");
            dtDescripcion = new DataTable("DESCRIPCION");
            dtZona = new DataTable("ZONA");
            cmd = new SqlCommand();
            sqlc = new SqlConnection();
        }

        // Valor de parametro: "NULL" se envia como nulo
        private object ValorSql(string valor)
        {
            // The marker "NULL" becomes a database NULL; any other value is passed through, and a
            // null string becomes an empty string, so a beneficiario of "NULL" is stored as NULL
            // while a null beneficiario is stored as ''.
            if (valor == "NULL")
                return DBNull.Value;
            return valor ?? "";
        }

        // Insertar Proveedor
        public bool Insertar(string numproveedor, string apellido, string nombre, string dni, string ruc, string direccion, string codciudad, string codzona, string telefono, string celular, string fax, string mail, string web, string codcuenta, string beneficiario, string obs, string condicionpago, string comprobante, string plazopago, string plazoentrega, string ctacheque, long codUsuario, long codEmpresa)
        {
            // Conversion.Val reads leading digits, so an empty, non-numeric or zero code becomes
            // the marker "NULL" that ValorSql turns into DBNull; e.g. codzona "" gives Val 0, then
            // "NULL", and CODZONA is stored as NULL, while "12abc" gives 12 and the original text
            // is kept.
            if (Conversion.Val(codcuenta) == 0)
                codcuenta = "NULL";
            if (Conversion.Val(comprobante) == 0)
                comprobante = "NULL";
            if (Conversion.Val(condicionpago) == 0)
                condicionpago = "NULL";
            if (Conversion.Val(ctacheque) == 0)
                ctacheque = "NULL";
            if (Conversion.Val(codzona) == 0)
                codzona = "NULL";
            if (Conversion.Val(codciudad) == 0)
                codciudad = "NULL";
            // The two plazo values default to the string "0" rather than NULL, so an empty
            // plazopago stores CANTIDADDIAS as 0.
            if (Conversion.Val(plazopago) == 0)
                plazopago = Conversions.ToString(0);
            if (Conversion.Val(plazoentrega) == 0)
                plazoentrega = Conversions.ToString(0);
            // Abrir runs outside the try, so a failure to open the connection is not caught here
            // and reaches the caller.
            ser.Abrir(ref sqlc);
            // The transaction name given here is the one passed to Rollback in the catch block.
            myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarProveedor");
            // SqlClient refuses to run a command on a connection with a pending local transaction
            // unless the command is enlisted, so both Connection and Transaction must be set.
            cmd.Connection = sqlc;
            cmd.Transaction = myTrans;
            try
            {
                sql = "";
                // The new key is MAX+1 computed inside the same statement, so an empty table
                // starts at 1. The locked read makes a concurrent insert wait for this one.
                sql = "DECLARE @CODIGO AS NUMERIC(18) SET @CODIGO = (SELECT ISNULL(MAX(CODPROVEEDOR), 0) + 1 FROM PROVEEDOR WITH (UPDLOCK, HOLDLOCK)) INSERT INTO PROVEEDOR(CODPROVEEDOR, NUMPROVEEDOR, NOMBRE, APELLIDO, NUMCEDULA, RUC, DIRECCION, CODZONA, CODCIUDAD, TELEFONO, CELULAR, FAX, EMAIL, WEB, CODPLANCUENTA, OBSERVACION, CODPLANCUENTACHEQUE, CODCOMPROBANTE, PLAZOENTREGA, CANTIDADDIAS, CODCONDICION, BENEFICIARIO, CODUSUARIO, CODEMPRESA, FECGRA) VALUES(@CODIGO, UPPER(@NUMPROVEEDOR), UPPER(@NOMBRE), UPPER(@APELLIDO), UPPER(@NUMCEDULA), UPPER(@RUC), UPPER(@DIRECCION), @CODZONA, @CODCIUDAD,  UPPER(@TELEFONO), UPPER(@CELULAR), UPPER(@FAX), UPPER(@EMAIL), UPPER(@WEB), @CODPLANCUENTA, UPPER(@OBSERVACION), @CODPLANCUENTACHEQUE, @CODCOMPROBANTE, @PLAZOENTREGA, @CANTIDADDIAS, @CODCONDICION,  @BENEFICIARIO, " + codUsuario + ", " + codEmpresa + ", GETDATE()) ";
                // Text columns are uppercased by SQL UPPER, CODUSUARIO and CODEMPRESA are written
                // into the text as numbers, and FECGRA takes the server clock.
                cmd.CommandText = sql;
                cmd.Parameters.AddWithValue("@NUMPROVEEDOR", numproveedor.TrimEnd());
                // Trailing spaces are trimmed and apostrophes in names and address become spaces,
                // e.g. "O'Neil " is stored as "O NEIL".
                cmd.Parameters.AddWithValue("@NOMBRE", nombre.TrimEnd().Replace("'", " "));
                cmd.Parameters.AddWithValue("@APELLIDO", apellido.TrimEnd().Replace("'", " "));
                cmd.Parameters.AddWithValue("@NUMCEDULA", dni.TrimEnd());
                cmd.Parameters.AddWithValue("@RUC", ruc.TrimEnd());
                cmd.Parameters.AddWithValue("@DIRECCION", direccion.TrimEnd().Replace("'", " "));
                cmd.Parameters.AddWithValue("@CODZONA", ValorSql(codzona));
                cmd.Parameters.AddWithValue("@CODCIUDAD", ValorSql(codciudad));
                cmd.Parameters.AddWithValue("@TELEFONO", telefono.TrimEnd());
                cmd.Parameters.AddWithValue("@CELULAR", celular.TrimEnd());
                cmd.Parameters.AddWithValue("@FAX", fax.TrimEnd());
                cmd.Parameters.AddWithValue("@EMAIL", mail.TrimEnd());
                cmd.Parameters.AddWithValue("@WEB", web.TrimEnd());
                cmd.Parameters.AddWithValue("@CODPLANCUENTA", ValorSql(codcuenta));
                cmd.Parameters.AddWithValue("@OBSERVACION", obs.TrimEnd());
                cmd.Parameters.AddWithValue("@CODPLANCUENTACHEQUE", ValorSql(ctacheque));
                cmd.Parameters.AddWithValue("@CODCOMPROBANTE", ValorSql(comprobante));
                // plazoentrega goes to PLAZOENTREGA and plazopago goes to CANTIDADDIAS.
                cmd.Parameters.AddWithValue("@PLAZOENTREGA", ValorSql(plazoentrega));
                cmd.Parameters.AddWithValue("@CANTIDADDIAS", ValorSql(plazopago));
                cmd.Parameters.AddWithValue("@CODCONDICION", ValorSql(condicionpago));
                cmd.Parameters.AddWithValue("@BENEFICIARIO", ValorSql(beneficiario));
                cmd.ExecuteNonQuery();
                // Cleared before the command is handed to the audit call, so it receives the
                // transaction-bound command without this statement's parameters.
                cmd.Parameters.Clear();
                // Runs before Commit on the same command; the audit text uses the untrimmed names
                // with apostrophes replaced, and the flags are 1, 0, 0 here, 0, 1, 0 in Modificar
                // and 0, 0, 1 in Eliminar.
                auditoria.InsertarTabla("Proveedor", "Codigo = " + numproveedor + " DNI = " + dni + " RUC = " + ruc, apellido.Replace("'", " ") + " " + nombre.Replace("'", " "), 1, 0, 0, codUsuario, codEmpresa, cmd);
                myTrans.Commit();
                return true;
            }
            catch (Exception ex)
            {
                // If the rollback itself throws while the transaction still reports a connection,
                // false is returned without a message; otherwise the original exception is shown
                // and false is returned.
                try
                {
                    myTrans.Rollback("InsertarProveedor");
                }
                catch (Exception ex2)
                {
                    if (myTrans.Connection is object)
                    {
                        return false;
                    }
                }

                Interaction.MsgBox(ex.ToString(), MsgBoxStyle.OkOnly);
                return false;
            }
            finally
            {
                // Cleared again because an exception before the first Clear would leave parameters
                // on the shared command for the next call.
                cmd.Parameters.Clear();
                ser.Cerrar(ref sqlc);
            }
        }

        // Modificar Proveedor
        public bool Modificar(long codigo, string numproveedor, string apellido, string nombre, string dni, string ruc, string direccion, string codciudad, string codzona, string telefono, string celular, string fax, string mail, string web, string codcuenta, string beneficiario, string obs, string condicionpago, string comprobante, string plazopago, string plazoentrega, string ctacheque, long codUsuario, long codEmpresa)
        {
            // Same zero-to-"NULL" mapping as in Insertar.
            if (Conversion.Val(codcuenta) == 0)
                codcuenta = "NULL";
            if (Conversion.Val(comprobante) == 0)
                comprobante = "NULL";
            if (Conversion.Val(condicionpago) == 0)
                condicionpago = "NULL";
            if (Conversion.Val(ctacheque) == 0)
                ctacheque = "NULL";
            if (Conversion.Val(codzona) == 0)
                codzona = "NULL";
            if (Conversion.Val(codciudad) == 0)
                codciudad = "NULL";
            ser.Abrir(ref sqlc);
            myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarProveedor");
            cmd.Connection = sqlc;
            cmd.Transaction = myTrans;
            try
            {
                sql = "";
                // Only the row whose CODPROVEEDOR equals codigo changes; NUMPROVEEDOR is not in
                // the SET list, so numproveedor only feeds the audit text, and CODUSUARIO,
                // CODEMPRESA and FECGRA are overwritten with the caller's values and the server
                // time.
                sql = "UPDATE PROVEEDOR SET NOMBRE = UPPER(@NOMBRE), APELLIDO = UPPER(@APELLIDO), NUMCEDULA = UPPER(@NUMCEDULA), RUC = UPPER(@RUC), DIRECCION = UPPER(@DIRECCION), CODCIUDAD = @CODCIUDAD, CODZONA = @CODZONA , TELEFONO = UPPER(@TELEFONO), CELULAR = UPPER(@CELULAR), FAX = UPPER(@FAX), EMAIL = UPPER(@EMAIL), WEB = UPPER(@WEB), BENEFICIARIO = @BENEFICIARIO ,CODPLANCUENTA = @CODPLANCUENTA, OBSERVACION = UPPER(@OBSERVACION), CODUSUARIO = " + codUsuario + ", CODEMPRESA = " + codEmpresa + ", FECGRA = GETDATE() WHERE CODPROVEEDOR = " + codigo;
                cmd.CommandText = sql;
                cmd.Parameters.AddWithValue("@NOMBRE", nombre.TrimEnd().Replace("'", " "));
                cmd.Parameters.AddWithValue("@APELLIDO", apellido.TrimEnd().Replace("'", " "));
                cmd.Parameters.AddWithValue("@NUMCEDULA", dni.TrimEnd());
                cmd.Parameters.AddWithValue("@RUC", ruc.TrimEnd());
                cmd.Parameters.AddWithValue("@DIRECCION", direccion.TrimEnd().Replace("'", " "));
                cmd.Parameters.AddWithValue("@CODCIUDAD", ValorSql(codciudad));
                cmd.Parameters.AddWithValue("@CODZONA", ValorSql(codzona));
                cmd.Parameters.AddWithValue("@TELEFONO", telefono.TrimEnd());
                cmd.Parameters.AddWithValue("@CELULAR", celular.TrimEnd());
                cmd.Parameters.AddWithValue("@FAX", fax.TrimEnd());
                cmd.Parameters.AddWithValue("@EMAIL", mail.TrimEnd());
                cmd.Parameters.AddWithValue("@WEB", web.TrimEnd());
                cmd.Parameters.AddWithValue("@BENEFICIARIO", ValorSql(beneficiario));
                cmd.Parameters.AddWithValue("@CODPLANCUENTA", ValorSql(codcuenta));
                cmd.Parameters.AddWithValue("@OBSERVACION", obs.TrimEnd());
                // The affected row count is not checked, so a codigo that matches no row still
                // commits and returns true.
                cmd.ExecuteNonQuery();
                cmd.Parameters.Clear();
                auditoria.InsertarTabla("Proveedor", "Codigo = " + numproveedor + " DNI = " + dni + " RUC = " + ruc, apellido.Replace("'", " ") + " " + nombre.Replace("'", " "), 0, 1, 0, codUsuario, codEmpresa, cmd);
                myTrans.Commit();
                return true;
            }
            catch (Exception ex)
            {
                // Same rollback handling as Insertar.
                try
                {
                    myTrans.Rollback("ModificarProveedor");
                }
                catch (Exception ex2)
                {
                    if (myTrans.Connection is object)
                    {
                        return false;
                    }
                }

                Interaction.MsgBox(ex.ToString(), MsgBoxStyle.OkOnly);
                return false;
            }
            finally
            {
                cmd.Parameters.Clear();
                ser.Cerrar(ref sqlc);
            }
        }

        // Eliminar Proveedor
        public bool Eliminar(long codigo, string numproveedor, string dni, string ruc, string apellido, string nombre, long codUsuario, long codEmpresa)
        {
            ser.Abrir(ref sqlc);
            myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarProveedor");
            cmd.Connection = sqlc;
            cmd.Transaction = myTrans;
            try
            {
                sql = "";
                // Deletes by key alone; as in Modificar, a codigo with no row still commits and
                // returns true.
                sql = "DELETE FROM PROVEEDOR WHERE CODPROVEEDOR = " + codigo + " ";
                cmd.CommandText = sql;
                cmd.ExecuteNonQuery();
                // Here the audit names are passed as given, without the apostrophe replacement
                // used by Insertar and Modificar.
                auditoria.InsertarTabla("Proveedor", "Codigo = " + numproveedor + " DNI = " + dni + " RUC = " + ruc, apellido + " " + nombre, 0, 0, 1, codUsuario, codEmpresa, cmd);
                myTrans.Commit();
                return true;
            }
            catch (Exception ex)
            {
                try
                {
                    myTrans.Rollback("EliminarProveedor");
                }
                catch (Exception ex2)
                {
                    if (myTrans.Connection is object)
                    {
                        return false;
                    }
                }

                // La eliminacion es por FK por eso no se muestra mensaje
                return false;
            }
            finally
            {
                ser.Cerrar(ref sqlc);
            }
        }

        // Recorremos for Codigo
        public DataTable DsRecorrerCodigo(long codigo_empresa)
        {
            // Clearing rows keeps the columns from earlier fills, and the same table object is
            // returned on every call.
            dtCodigo.Rows.Clear();
            ser.Abrir(ref sqlc);
            da = new SqlDataAdapter();
            sql = "";
            // Lists every supplier key of one company.
            sql = "SELECT CODPROVEEDOR FROM PROVEEDOR WHERE CODEMPRESA = " + codigo_empresa;
            // Any error is swallowed, so the caller then gets the emptied table.
            try
            {
                cmd.Connection = sqlc;
                cmd.CommandText = sql;
                da = new SqlDataAdapter(cmd);
                da.Fill(dtCodigo);
            }
            catch (Exception ex)
            {
            }
            finally
            {
                ser.Cerrar(ref sqlc);
            }
            return dtCodigo;
        }

        // Recorremos for Descripcion
        public DataTable DsRecorrerDescripcion(long codigo)
        {
            // Rows are cleared first, so after an error shown by the catch the method still
            // returns an empty table.
            dtDescripcion.Rows.Clear();
            ser.Abrir(ref sqlc);
            sql = "";
            // Left outer joins keep a supplier whose zone or account is missing, giving CODZONA
            // and CUENTAPROVEEDOR 0 and blank zone and account text; the filter is the supplier
            // key only, with no company condition.
            sql = "SELECT P.CODPROVEEDOR AS CODPROVEEDOR, RTRIM(P.NUMPROVEEDOR) AS NUMPROVEEDOR, RTRIM(P.NOMBRE) AS NOMBRE, RTRIM(P.APELLIDO) AS APELLIDO, RTRIM(P.NUMCEDULA) AS NUMCEDULA, RTRIM(P.RUC) AS RUC, ISNULL(RTRIM(P.DIRECCION), ' ') AS DIRECCION, RTRIM(P.TELEFONO) AS TELEFONO, RTRIM(P.CELULAR) AS CELULAR, RTRIM(P.FAX) AS FAX, ISNULL(RTRIM(P.EMAIL), ' ') AS EMAIL, ISNULL(RTRIM(P.WEB), ' ') AS WEB, ISNULL(Z.CODZONA, 0) AS CODZONA, ISNULL(RTRIM(Z.NUMZONA), '') AS NUMZONA, ISNULL(RTRIM(Z.DESZONA), '') AS DESZONA, ISNULL(PC.CODPLANCUENTA, 0) AS CUENTAPROVEEDOR, ISNULL(RTRIM(PC.NUMPLANCUENTA), ' ') AS NUMCUENTAPROVEEDOR, ISNULL(RTRIM(PC.DESPLANCUENTA), ' ') AS DESCUENTAPROVEEDOR, RTRIM(P.OBSERVACION) AS OBSERVACION FROM PROVEEDOR P LEFT OUTER JOIN ZONA Z ON P.CODZONA = Z.CODZONA LEFT OUTER JOIN PLANCUENTAS PC ON P.CODPLANCUENTA = PC.CODPLANCUENTA WHERE P.CODPROVEEDOR = " + codigo + " ";
            try
            {
                cmd.Connection = sqlc;
                cmd.CommandText = sql;
                da = new SqlDataAdapter(cmd);
                da.Fill(dtDescripcion);
            }
            catch (Exception ex)
            {
                Interaction.MsgBox(ex.ToString(), MsgBoxStyle.OkOnly);
            }
            finally
            {
                ser.Cerrar(ref sqlc);
            }
            return dtDescripcion;
        }

        // Trae los datos de zona para vincular con Proveedor
        public DataTable Zona(long codEmpresa)
        {
            dtZona.Rows.Clear();
            ser.Abrir(ref sqlc);
            sql = "";
            // Inner joins drop any zone whose city, department or country row is missing; each
            // DESCRIPCION reads zone / country / department / city, CODIGO is the zone key, and
            // rows are sorted by zone name.
            sql = "SELECT (RTRIM(Z.DESZONA)+' / '+RTRIM(P.DESPAIS)+' / '+RTRIM(D.DESDEPARTAMENTO)+' / '+RTRIM(C.DESCIUDAD)) AS DESCRIPCION, Z.CODZONA AS CODIGO FROM ZONA Z INNER JOIN CIUDAD C ON Z.CODCIUDAD = C.CODCIUDAD INNER JOIN DEPARTAMENTO D ON C.CODDEPARTAMENTO = D.CODDEPARTAMENTO  INNER JOIN PAIS P ON D.CODPAIS = P.CODPAIS WHERE Z.CODEMPRESA = " + codEmpresa + " ORDER BY Z.DESZONA";
            try
            {
                cmd.Connection = sqlc;
                cmd.CommandText = sql;
                da = new SqlDataAdapter(cmd);
                da.Fill(dtZona);
            }
            catch (Exception ex)
            {
                // Errors are swallowed and yield an empty table.
            }
            finally
            {
                ser.Cerrar(ref sqlc);
            }
            return dtZona;
        }

        // Ultimo Proveedor
        public string UltimoNumero(long codEmpresa)
        {
            ser.Abrir(ref sqlc);
            sql = "";
            // Only NUMPROVEEDOR values that ISNUMERIC accepts are cast and compared as numbers,
            // and ISNULL yields 0 when none exist; e.g. "0007", "12" and "A3" give 12.
            sql = "SELECT ISNULL(MAX(CAST(NUMPROVEEDOR AS NUMERIC(10))), 0) AS ULTIMO FROM PROVEEDOR WHERE ISNUMERIC(NUMPROVEEDOR) = 1 AND CODEMPRESA = " + codEmpresa;
            // Stays 0 if the query fails, so the method then returns "0" after showing the
            // message.
            long ultimo = 0L;
            try
            {
                cmd.Connection = sqlc;
                cmd.CommandText = sql;
                dr = cmd.ExecuteReader();
                // An aggregate without GROUP BY returns exactly one row, so the loop reads a
                // single value.
                while (dr.Read())
                    ultimo = Conversions.ToLong(dr["ULTIMO"]);
            }
            catch (Exception ex)
            {
                Interaction.MsgBox(ex.ToString(), MsgBoxStyle.OkOnly);
            }
            finally
            {
                // dr is a field, so it is checked before Close, and the reader is closed before
                // the connection goes back to Cerrar.
                if (dr is object)
                    dr.Close();
                ser.Cerrar(ref sqlc);
            }
            return Conversions.ToString(ultimo);
        }
    }
}
