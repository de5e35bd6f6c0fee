/*
 * Runs SQL text over OLE DB using the connection string stored under the "ConnString" app setting.
 * Each method opens a new connection in the shared field and runs one command. The connection is
 * closed in finally, except in GetDataReader, where the returned reader closes it. An
 * OleDbException is rethrown as its inner exception when it has one.
 */
using System.Data;
using OleDb;
using System.Data.SqlClient;
using System.Configuration;

namespace EasyColl{
	public class DataAccess 
	{
		private string strConnStr;
		OleDbConnection objconn;
		
		public DataAccess()
		{
			strConnStr  = ConfigurationSettings.AppSettings.Get("ConnString");
		}

		public void ExecuteQuery(string strQuery)
		{
			OleDbCommand objcmd;

			try
			{
				objconn =new OleDbConnection(strConnStr);
				objconn.Open();
				objcmd=new OleDbCommand(strQuery,objconn);
				objcmd.CommandType =CommandType.Text ;
				objcmd.ExecuteNonQuery();
			}
			catch(OleDbException e)
			{
				throw e.InnerException ?? e;
			}
			finally
			{
				objconn.Close();
				objcmd = null;
			}


		}

		public object ExecuteScaler(string strQuery, params object[] values)
		{
			OleDbCommand objcmd;

			try
			{
				objconn =new OleDbConnection(strConnStr);
				objconn.Open();
				objcmd=new OleDbCommand(strQuery,objconn);
				foreach (object value in values)
					objcmd.Parameters.AddWithValue("?", value);
				return objcmd.ExecuteScalar();
			}
			catch(OleDbException e)
			{
				throw e.InnerException ?? e;
			}
			finally
			{
				objconn.Close();
				objcmd = null;
			}


		}

		public DataSet GetDataSet(string strQuery)
		{
			OleDbCommand objcmd;
			OleDbDataAdapter oAdapter;
			try
			{
				objconn=new OleDbConnection(strConnStr);
				objconn.Open();
				objcmd=new OleDbCommand(strQuery,objconn);
				oAdapter= new OleDbDataAdapter(objcmd);
				DataSet ds=new DataSet();
				// Fill adds one table to the DataSet per result set the query returns.
				oAdapter.Fill(ds);
				return(ds);
			}
			catch(OleDbException e)
			{
				throw e.InnerException ?? e;
			}
			finally
			{
				objconn.Close();
				objcmd =null ;
				oAdapter =null;
			}


		}

		public OleDbDataReader GetDataReader(string strQuery)
		{
			OleDbCommand objcmd;

			try
			{
				objconn=new OleDbConnection(strConnStr);
				objconn.Open();
				objcmd=new OleDbCommand(strQuery,objconn);
				// The connection stays open until the caller closes the reader, so the caller must
				// close it.
				OleDbDataReader objdr=objcmd.ExecuteReader(CommandBehavior.CloseConnection);
				return(objdr);
			}
			catch(OleDbException e)
			{
				// No finally closes the connection here, so close it on failure before rethrowing.
				objconn.Close();
				throw e.InnerException ?? e;
			}
			finally
			{
				objcmd =null;

			}


		}

		~DataAccess()
		{
				strConnStr = null;
				objconn = null;

		}
	}
}
