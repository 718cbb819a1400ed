/*
 * Reads and writes rows of the CONDICIONPAGO table and records each insert, update and delete
 * through auditoria.InsertarTabla, passing it the same command that did the write. Insertar,
 * Modificar and Eliminar each open a connection through ser, run one statement, log it, close the
 * connection, and return false when an exception is caught. The two DsRecorrer methods share the
 * cmd, sqlc and DataTable fields and refill the same DataTable each call, so calls on one instance
 * should not overlap.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace SentCondicionCompra
{
    public class CondicionCompra
    {
        private BD.ABD ser = new BD.ABD();
        private Funcion.Funcion sentFuncion = new Funcion.Funcion();
        private VelneLin.Auditoria auditoria = new VelneLin.Auditoria();
        private Funcion.Funcion max = new Funcion.Funcion();
        private string sql;
        private SqlCommand cmd = new SqlCommand();
        private DataSet ds;
        private SqlDataReader dr;
        private SqlDataAdapter da;
        private DataTable dtdescripcion = new DataTable("DESCRIPCION");
        private DataTable dtcodigo = new DataTable("CODIGO");
        private SqlConnection cnn = new SqlConnection();
        private SqlConnection sqlc = new SqlConnection();
        private SqlTransaction mytrans;
        private string strFecha;
        private System.Globalization.CultureInfo formato = new System.Globalization.CultureInfo("es-PY", true);
        private DateTime fecha;
        private DateTime b;

        public CondicionCompra()
        {
            ser = new BD.ABD();
            dtcodigo = new System.Data.DataTable("CODIGO");
            dtdescripcion = new System.Data.DataTable("DESCRIPCION");
            cmd = new System.Data.SqlClient.SqlCommand();
            sqlc = new System.Data.SqlClient.SqlConnection();
        }

        public bool Insertar(string numcondicion, string descripcion, string tipocondicion, int codusuario, int codempresa)
        {
            cnn = new SqlConnection();
            cnn = ser.Abrir();
            // Conversion.Val reads only the leading number, so an empty, "0" or non-numeric type
            // such as "A" gives 0 and becomes the "NULL" marker, which is sent as DBNull.
            if (Conversion.Val(tipocondicion) == 0) tipocondicion = "NULL";
            try
            {
                sql = "";
                // The new key is the highest CODCONDICION over all companies plus one, so a table
                // whose top key is 7 gets 8 and an empty table gets 1. UPDLOCK and HOLDLOCK keep
                // the read range locked until the insert in the same batch finishes.
                sql = "DECLARE @CODIGO AS NUMERIC(18) SET @CODIGO = (SELECT ISNULL(MAX(CODCONDICION), 0) + 1 FROM CONDICIONPAGO WITH (UPDLOCK, HOLDLOCK)) INSERT INTO CONDICIONPAGO (CODCONDICION,NUMCONDICION,DESCONDICION, TIPOCONDICION, CODUSUARIO, CODEMPRESA, FECGRA)  VALUES (@CODIGO, @NUMCONDICION, @DESCONDICION, @TIPOCONDICION, " + codusuario + "," + codempresa + ", GETDATE())";
                cmd = new SqlCommand(sql, cnn);
                cmd.Parameters.AddWithValue("@NUMCONDICION", numcondicion.ToUpper());
                cmd.Parameters.AddWithValue("@DESCONDICION", descripcion.ToUpper());
                cmd.Parameters.AddWithValue("@TIPOCONDICION", tipocondicion == "NULL" ? (object)DBNull.Value : tipocondicion);
                cmd.ExecuteNonQuery();
                // Clearing the parameters hands the command to InsertarTabla without the insert's
                // values still attached.
                cmd.Parameters.Clear();
                // The three numeric flags mark the kind of change: 1,0,0 here, 0,1,0 in Modificar
                // and 0,0,1 in Eliminar. The row is already written when this runs, so an
                // exception here still returns false after a successful insert.
                auditoria.InsertarTabla("CondicionPago", "Codigo = " + numcondicion, descripcion, 1, 0, 0, codusuario, codempresa, cmd);
            }
            catch (Exception ex)
            {
                Interaction.MsgBox(ex.ToString(), MsgBoxStyle.OkOnly);
                return false;
            }
            finally
            {
                cnn.Close();
            }
            return true;
        }

        public bool Eliminar(long codigo, string numcodigo, string descripcion, long codUsuario, long codEmpresa)
        {
            // Unlike the other writes, this opens and closes the connection through Abrir(ref) and
            // Cerrar.
            ser.Abrir(ref cnn);
            try
            {
                sql = "";
                sql = "DELETE FROM CONDICIONPAGO WHERE CODCONDICION = " + codigo + " ";
                cmd = new SqlCommand(sql, cnn);
                cmd.ExecuteNonQuery();
                auditoria.InsertarTabla("CondicionPago", numcodigo, descripcion, 0, 0, 1, codUsuario, codEmpresa, cmd);
                // Returning from inside try still runs the finally block, so the connection is
                // closed on both outcomes.
                return true;
            }
            catch (Exception)
            {
                return false;
            }
            finally
            {
                ser.Cerrar(ref cnn);
            }
        }

        public bool Modificar(int codcondicioncompra, string numcondicion, string descripcion, string tipocondicion, int codusuario, int codempresa)
        {
            cnn = new SqlConnection();
            cnn = ser.Abrir();
            b = DateTime.Parse(DateAndTime.Now.ToString(formato), formato);
            strFecha = Conversions.ToString(b);
            if (Conversion.Val(tipocondicion) == 0) tipocondicion = "NULL";
            try
            {
                sql = "";
                // NUMCONDICION is not changed here; numcondicion only appears in the audit text.
                // FECGRA is reset to the server's current time.
                sql = "UPDATE CONDICIONPAGO SET  CODUSUARIO=" + codusuario + ", DESCONDICION = @DESCONDICION, CODEMPRESA=" + codempresa + ",  TIPOCONDICION = @TIPOCONDICION ,  FECGRA = GETDATE()  WHERE CODCONDICION= " + codcondicioncompra + "";
                cmd = new SqlCommand(sql, cnn);
                cmd.Parameters.AddWithValue("@DESCONDICION", descripcion.ToUpper());
                cmd.Parameters.AddWithValue("@TIPOCONDICION", tipocondicion == "NULL" ? (object)DBNull.Value : tipocondicion);
                cmd.ExecuteNonQuery();
                cmd.Parameters.Clear();
                auditoria.InsertarTabla("Condicion Pago", "Codigo = " + numcondicion, descripcion, 0, 1, 0, codusuario, codempresa, cmd);
            }
            catch (Exception)
            {
                return false;
            }
            finally
            {
                cnn.Close();
            }
            return true;
        }

        public DataTable DsRecorrerCodigo(long codigo_empresa)
        {
            // Rows are cleared first so results from an earlier call do not pile up; the caller
            // receives this same table instance each time.
            dtcodigo.Rows.Clear();
            ser.Abrir(ref sqlc);

            sql = "";
            sql = "SELECT CODCONDICION FROM CONDICIONPAGO WHERE CODEMPRESA = " + codigo_empresa + "";
            try
            {
                cmd.Connection = sqlc;
                cmd.CommandText = sql;
                da = new SqlDataAdapter(cmd);
                // Exceptions are caught and ignored, so on failure the caller gets the table as it
                // stands, often with no rows.
                da.Fill(dtcodigo);
            }
            catch (Exception)
            {
            }
            finally
            {
                ser.Cerrar(ref sqlc);
            }
            return dtcodigo;

        }

        public DataTable DsRecorrerDescripcion(long codigo_de_busqueda)
        {


            // The same cleared and refilled table is returned on every call, so a table held from
            // an earlier call changes too.
            dtdescripcion.Rows.Clear();
            ser.Abrir(ref sqlc);

            sql = "";
            // RTRIM strips trailing blanks from both columns before they reach the caller.
            sql = "SELECT RTRIM(NUMCONDICION) AS NUMCONDICION, RTRIM(DESCONDICION) AS DESCONDICION FROM CONDICIONPAGO WHERE CODCONDICION = " + codigo_de_busqueda + "";
            try
            {
                cmd.Connection = sqlc;
                cmd.CommandText = sql;
                da = new SqlDataAdapter(cmd);
                da.Fill(dtdescripcion);
            }
            catch (Exception)
            {
            }
            finally
            {
                ser.Cerrar(ref sqlc);
            }
            return dtdescripcion;

        }

    }
}
