/*
 * Stores and reads rows of the FAMILIA table. Insertar, Modificar and Eliminar each open the
 * shared connection through ser, start a named ReadCommitted transaction, run one statement on the
 * shared command and pass that command to auditoria.InsertarTabla. They then commit, or roll back
 * and return false on any exception, and close the connection in finally. The two DsRecorrer
 * methods refill and return DataTables that the instance keeps between calls. Every method reuses
 * the same connection and command fields, so calls on one instance must not overlap.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using BD;
using Funcion;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using VelneLin;
using sentFamilia;
using sentFamilia.My;

namespace sentFamilia
{
	public class Familia
	{
		private Funcion.Funcion funcion;

		private Auditoria auditoria;

		private ABD ser;

		private SqlConnection sqlc;

		private SqlCommand cmd;

		private SqlTransaction myTrans;

		private string sql;

		private DataTable dtCodigo;

		private DataTable dtDescripcion;

		private SqlDataReader dr;

		private SqlDataAdapter da;

		public Familia()
		{
			funcion = new Funcion.Funcion();
			auditoria = new Auditoria();
			ser = new ABD();
			dtCodigo = new DataTable("CODIGO");
			dtDescripcion = new DataTable("DESCRIPCION");
			cmd = new SqlCommand();
			sqlc = new SqlConnection();
		}

		public bool Insertar(string codigo, string descripcion, string producto1, long codUsuario, long codEmpresa)
		{
			ser.Abrir(ref sqlc);
			// BeginTransaction needs an open connection. The name given here is used again by
			// Rollback in the catch block.
			myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarFamilia");
			cmd.Connection = sqlc;
			// SqlClient refuses to run a command on a connection with a pending transaction unless
			// the command carries that transaction.
			cmd.Transaction = myTrans;
			try
			{
				sql = "";
				// The new key is the current maximum plus one. UPDLOCK and HOLDLOCK hold that read
				// until commit, so two inserts cannot take the same maximum. With keys up to 7 the
				// row gets 8, and on an empty table ISNULL makes it 1.
				sql = "DECLARE @CODIGO AS NUMERIC(18) SET @CODIGO = (SELECT ISNULL(MAX(CODFAMILIA), 0) + 1 FROM FAMILIA WITH (UPDLOCK, HOLDLOCK)) INSERT INTO FAMILIA(CODFAMILIA, NUMFAMILIA, DESFAMILIA, CODUSUARIO, CODEMPRESA, FECGRA) VALUES(@CODIGO, UPPER(@NUMFAMILIA), UPPER(@DESFAMILIA), " + codUsuario + ", " + codEmpresa + ", GETDATE())";
				cmd.CommandText = sql;
				// Parameters are cleared before and after so they do not carry over into the audit
				// call or the next statement.
				cmd.Parameters.Clear();
				cmd.Parameters.AddWithValue("@NUMFAMILIA", codigo ?? "");
				cmd.Parameters.AddWithValue("@DESFAMILIA", descripcion ?? "");
				cmd.ExecuteNonQuery();
				cmd.Parameters.Clear();
				Auditoria obj = auditoria;
				string tabla = producto1;
				if (tabla == null)
				{
					tabla = "";
				}
				// The audit call gets the command still bound to the transaction. The flags 1,0,0
				// mark the insert case, against 0,1,0 in Modificar and 0,0,1 in Eliminar.
				obj.InsertarTabla(tabla, codigo, descripcion, 1, 0, 0, codUsuario, codEmpresa, cmd);
				myTrans.Commit();
				return true;
			}
			catch (Exception)
			{
				try
				{
					// If this rollback itself throws, false is still returned.
					myTrans.Rollback("InsertarFamilia");
				}
				catch (Exception)
				{
					if (myTrans.Connection != null)
					{
						return false;
					}
				}
				return false;
			}
			finally
			{
				ser.Cerrar(ref sqlc);
			}
		}

		public bool Modificar(long codigo, string numcodigo, string descripcion, string producto1, long codUsuario, long codEmpresa)
		{
			ser.Abrir(ref sqlc);
			myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarFamilia");
			cmd.Connection = sqlc;
			cmd.Transaction = myTrans;
			try
			{
				sql = "";
				// Only the description, user and timestamp change. numcodigo goes to the audit
				// record only.
				sql = "UPDATE FAMILIA SET DESFAMILIA = UPPER(@DESFAMILIA), CODUSUARIO = " + codUsuario + ", FECGRA = GETDATE() WHERE CODFAMILIA = " + codigo;
				cmd.CommandText = sql;
				cmd.Parameters.Clear();
				cmd.Parameters.AddWithValue("@DESFAMILIA", descripcion ?? "");
				cmd.ExecuteNonQuery();
				cmd.Parameters.Clear();
				Auditoria obj = auditoria;
				string tabla = producto1;
				if (tabla == null)
				{
					tabla = "";
				}
				obj.InsertarTabla(tabla, numcodigo, descripcion, 0, 1, 0, codUsuario, codEmpresa, cmd);
				myTrans.Commit();
				return true;
			}
			catch (Exception ex)
			{
				try
				{
					myTrans.Rollback("ModificarFamilia");
				}
				catch (Exception)
				{
					if (myTrans.Connection != null)
					{
						return false;
					}
				}
				// Unlike the other two writers, this one shows the exception text before returning
				// false.
				Interaction.MsgBox(ex.ToString());
				return false;
			}
			finally
			{
				ser.Cerrar(ref sqlc);
			}
		}

		public bool Eliminar(long codigo, string numcodigo, string descripcion, string producto1, long codUsuario, long codEmpresa)
		{
			ser.Abrir(ref sqlc);
			myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarFamilia");
			cmd.Connection = sqlc;
			cmd.Transaction = myTrans;
			try
			{
				sql = "";
				sql = "DELETE FROM FAMILIA WHERE CODFAMILIA = " + codigo + " ";
				cmd.CommandText = sql;
				cmd.ExecuteNonQuery();
				Auditoria obj = auditoria;
				string tabla = producto1;
				if (tabla == null)
				{
					tabla = "";
				}
				obj.InsertarTabla(tabla, numcodigo, descripcion, 0, 0, 1, codUsuario, codEmpresa, cmd);
				myTrans.Commit();
				return true;
			}
			catch (Exception)
			{
				try
				{
					myTrans.Rollback("EliminarFamilia");
				}
				catch (Exception)
				{
					if (myTrans.Connection != null)
					{
						return false;
					}
				}
				return false;
			}
			finally
			{
				ser.Cerrar(ref sqlc);
			}
		}

		public DataTable DsRecorrerCodigo(long codigo_empresa)
		{
			// Only the rows are cleared; the columns from earlier fills stay. Each call returns
			// the same table object, so a reference from an earlier call sees the new rows.
			dtCodigo.Rows.Clear();
			ser.Abrir(ref sqlc);
			sql = "";
			// Returns every family code of the company.
			sql = "SELECT CODFAMILIA FROM FAMILIA WHERE CODEMPRESA = " + codigo_empresa;
			try
			{
				cmd.Connection = sqlc;
				cmd.CommandText = sql;
				da = new SqlDataAdapter(cmd);
				// If the query throws, no exception reaches the caller and the table is still
				// returned.
				da.Fill(dtCodigo);
			}
			catch (Exception)
			{
			}
			finally
			{
				ser.Cerrar(ref sqlc);
			}
			return dtCodigo;
		}

		public DataTable DsRecorrerDescripcion(long codigo)
		{
			dtDescripcion.Rows.Clear();
			ser.Abrir(ref sqlc);
			sql = "";
			// RTRIM strips trailing spaces from both columns.
			sql = "SELECT RTRIM(NUMFAMILIA) AS NUMFAMILIA, RTRIM(DESFAMILIA) AS DESFAMILIA FROM FAMILIA WHERE CODFAMILIA = " + codigo;
			try
			{
				cmd.Connection = sqlc;
				cmd.CommandText = sql;
				da = new SqlDataAdapter(cmd);
				da.Fill(dtDescripcion);
			}
			catch (Exception)
			{
			}
			finally
			{
				ser.Cerrar(ref sqlc);
			}
			return dtDescripcion;
		}
	}
}
