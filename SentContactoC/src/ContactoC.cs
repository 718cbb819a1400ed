/*
 * ContactoC writes and reads rows of NOMBRECONTACTO2 and logs each change through
 * Auditoria.InsertarTabla, passing it the command it just used so the audit row goes over the same
 * connection. Each method gets its own connection from ABD.Abrir and closes it before returning.
 * Only Insertar wraps its work in a transaction. The write methods catch every exception and
 * return false instead of throwing. The SQL text, command, adapter and connection live in instance
 * fields, so calls on one instance overwrite each other's state.
 */
using BD;
using Funcion;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using VelneLin;
using System;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;
using System.Globalization;

namespace SentContactoC
{
	public class ContactoC
	{
		private ABD ser;

		private Funcion.Funcion sentFuncion;

		private Auditoria auditoria;

		private Funcion.Funcion max;

		private string sql;

		private SqlCommand cmd;

		private DataSet ds;

		private SqlDataReader dr;

		private SqlDataAdapter da;

		private SqlConnection cnn;

		private SqlTransaction myTrans;

		private string strFecha;

		private CultureInfo formato;

		private DateTime fecha;

		private DateTime b;

		public ContactoC()
		{
			ser = new ABD();
			sentFuncion = new Funcion.Funcion();
			auditoria = new Auditoria();
			max = new Funcion.Funcion();
			// The second argument makes the es-PY culture honour user overrides of its formats.
			formato = new CultureInfo("es-PY", true);
		}

		public bool Insertar(string numcontacto, string desnombrecontacto2, int usugra, int codempresa, int codcargo, int codcliente)
		{
			cnn = new SqlConnection();
			ABD aBD = new ABD();
			cnn = aBD.Abrir();
			SqlCommand sqlCommand = cnn.CreateCommand();
			// The next number comes from the current maximum plus one, read before the transaction
			// opens; checked makes an overflow throw here. That number keys the audit row, and
			// NUMCONTACTO takes the caller's number.
			long num = checked(sentFuncion.Maximo("CODNOMBRECONTACTO2", "NOMBRECONTACTO2") + 1);
			// The current time is formatted with es-PY and parsed back, so b keeps only what the
			// culture's default pattern prints and the fractional seconds are dropped.
			b = DateTime.Parse(DateAndTime.Now.ToString(formato), formato);
			strFecha = Conversions.ToString(b);
			myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "ContactoClienteInsertar");
			sqlCommand.Connection = cnn;
			sqlCommand.Transaction = myTrans;
			try
			{
				sql = "";
				sql = "";
				sql = "INSERT INTO NOMBRECONTACTO2(NUMCONTACTO, DESNOMBRECONTACTO2, CODUSUARIO, CODEMPRESA, CODCARGO, CODCLIENTE, FECGRA) " + " VALUES (@numcontacto, @desnombrecontacto2, " + usugra + "," + codempresa + "," + codcargo + "," + codcliente + ",'" + strFecha + "')";
				sqlCommand.CommandText = sql;
				// Null text becomes an empty string because a parameter with a null value is not
				// sent to SQL Server and the insert would fail.
				sqlCommand.Parameters.AddWithValue("@numcontacto", numcontacto ?? "");
				sqlCommand.Parameters.AddWithValue("@desnombrecontacto2", desnombrecontacto2 ?? "");
				sqlCommand.ExecuteNonQuery();
				// The parameters are cleared so that Auditoria can reuse this command, which still
				// carries myTrans.
				sqlCommand.Parameters.Clear();
				// The audit row is written inside the same transaction, so if it fails the contact
				// insert is rolled back too. The flags 1,0,0 here become 0,1,0 in Modificar and
				// 0,0,1 in Eliminar1.
				auditoria.InsertarTabla("NombreContacto2", "Codigo = " + Conversions.ToString(num), desnombrecontacto2, 1, 0, 0, usugra, codempresa, sqlCommand);
				myTrans.Commit();
				return true;
			}
			catch (Exception ex)
			{
				try
				{
					// The rollback names the transaction given to BeginTransaction.
					myTrans.Rollback("ContactoClienteInsertar");
				}
				catch (SqlException sqlExc)
				{
					SqlException ex2 = sqlExc;
					// Whether or not the connection is still attached, the caller gets false.
					if (myTrans.Connection != null)
					{
						return false;
					}
				}
				return false;
			}
			finally
			{
				cnn.Close();
			}
		}

		/// <summary>
		/// The delete and its audit row are not in a transaction. If the audit fails, the row stays
		/// deleted and the method still returns false.
		/// </summary>
		public bool Eliminar1(string valor_de_la_clave_primaria, long emp, long usu)
		{
			cnn = ser.Abrir();
			sql = "";
			try
			{
				// The description is read before the delete, because the audit row records it
				// after the row is gone.
				string text = sentFuncion.Descripcion_Tabla("DESNOMBRECONTACTO2", "NOMBRECONTACTO2", "codnombrecontacto2", valor_de_la_clave_primaria.Trim(), emp);
				sql = "DELETE FROM NOMBRECONTACTO2 WHERE codnombrecontacto2 = @codigo";
				cmd = new SqlCommand(sql, cnn);
				cmd.Parameters.AddWithValue("@codigo", valor_de_la_clave_primaria.Trim());
				cmd.ExecuteNonQuery();
				cmd.Parameters.Clear();
				auditoria.InsertarTabla("NombreContacto2", "Codigo = " + valor_de_la_clave_primaria.Trim(), text, 0, 0, 1, usu, emp, cmd);
			}
			catch (Exception exc)
			{
				return false;
			}
			finally
			{
				cnn.Close();
			}
			return true;
		}

		public bool Modificar(int codnombrecontacto2, string numcontacto, string desnombrecontacto2, int usugra, int codempresa, int codcargo, int codcliente)
		{
			cnn = new SqlConnection();
			cnn = ser.Abrir();
			b = DateTime.Parse(DateAndTime.Now.ToString(formato), formato);
			strFecha = Conversions.ToString(b);
			try
			{
				sql = "";
				// The contact's NUMCONTACTO is left unchanged; only the description, user,
				// company, position, client and timestamp are rewritten.
				sql = "UPDATE NOMBRECONTACTO2 SET DESNOMBRECONTACTO2=@desnombrecontacto2,  CODUSUARIO=" + usugra + ", CODEMPRESA=" + codempresa + ",  CODCARGO = " + codcargo + ", CODCLIENTE = " + codcliente + ",  FECGRA = '" + strFecha + "' WHERE CODNOMBRECONTACTO2=" + codnombrecontacto2;
				cmd = new SqlCommand(sql, cnn);
				cmd.Parameters.AddWithValue("@desnombrecontacto2", desnombrecontacto2 ?? "");
				cmd.ExecuteNonQuery();
				cmd.Parameters.Clear();
				auditoria.InsertarTabla("NombreContacto2", "Codigo = " + numcontacto, desnombrecontacto2, 0, 1, 0, usugra, codempresa, cmd);
			}
			catch (Exception exc)
			{
				return false;
			}
			finally
			{
				cnn.Close();
			}
			return true;
		}

		public DataSet DsRecorrerCodigo(long codigo_empresa)
		{
			cnn = new SqlConnection();
			cnn = ser.Abrir();
			da = new SqlDataAdapter();
			sql = "";
			// The result is one table holding only the contact codes of the given company.
			sql = "SELECT CODNOMBRECONTACTO2 FROM NOMBRECONTACTO2 WHERE CODEMPRESA = " + codigo_empresa;
			da = new SqlDataAdapter(sql, cnn);
			ds = new DataSet();
			da.Fill(ds);
			cnn.Close();
			return ds;
		}

		public DataSet DsRecorrerDescripcion(long codigo_de_busqueda, long codigo_empresa)
		{
			cnn = new SqlConnection();
			cnn = ser.Abrir();
			da = new SqlDataAdapter();
			sql = "";
			// These are inner joins written in the WHERE clause, so a contact whose position or
			// client row is missing is left out. NOMBRE comes out as surname, comma, first name,
			// for example "X,Y".
			sql = "SELECT N.CODNOMBRECONTACTO2, RTRIM(N.NUMCONTACTO) as NUMCONTACTO, RTRIM(N.DESNOMBRECONTACTO2) AS DESNOMBRECONTACTO2,  N.CODCARGO, rtrim(C.NUMCARGO) AS NUMCARGO, RTRIM(C.DESCARGO) AS DESCARGO, N.CODCLIENTE, RTRIM(CLI.NUMCLIENTE) AS NUMCLIENTE, RTRIM(RTRIM(CLI.APELLIDO)+','+RTRIM(CLI.NOMBRE)) AS NOMBRE, N.FECGRA " + " FROM NOMBRECONTACTO2 N, CARGOCONTACTO C, CLIENTES CLI " + " WHERE N.CODEMPRESA = " + codigo_empresa + " AND N.CODCARGO = C.CODCARGO AND N.CODCLIENTE = CLI.CODCLIENTE AND N.CODNOMBRECONTACTO2 = " + codigo_de_busqueda;
			da = new SqlDataAdapter(sql, cnn);
			ds = new DataSet();
			da.Fill(ds);
			cnn.Close();
			return ds;
		}
	}
}
