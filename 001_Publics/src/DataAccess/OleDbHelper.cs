/*
 * Runs SQL text against an OLE DB data source, with each call building its own connection from the
 * string stored at construction. The non-query and scalar calls open, run and close the connection
 * inside the method. The reader call leaves the connection open until the caller closes the
 * reader. The table call lets the data adapter manage the connection.
 */
using System;
using System.Data;
using System.Data.OleDb;
using System.Windows.Forms;

namespace DataAccess
{
    class OleDbHelper
    {
        /// <summary>
        /// Holds the connection string read from the resource lookup in the constructor;
        /// CreateConnection casts it to string each time.
        /// </summary>
        object sb;

        public OleDbConnection CreateConnection()
        {
            return new OleDbConnection((string)this.sb);
        }

        /// <summary>
        /// Returns the affected-row count from ExecuteNonQuery; the finally block closes the
        /// connection whether the command succeeds or throws.
        /// </summary>
        public int RunNonQuery(string sql)
        {
            int result;
            OleDbConnection oleDbConnection = this.CreateConnection();
            try
            {
                oleDbConnection.Open();
                OleDbCommand oleDbCommand = new OleDbCommand(sql, oleDbConnection);
                result = oleDbCommand.ExecuteNonQuery();
            }
            catch (Exception ex)
            {
                throw ex;
            }
            finally
            {
                if (oleDbConnection.State != ConnectionState.Closed)
                {
                    oleDbConnection.Close();
                }
            }
            return result;
        }

        public OleDbDataReader QueryReader(string sql)
        {
            OleDbConnection oleDbConnection = this.CreateConnection();
            oleDbConnection.Open();
            OleDbCommand oleDbCommand = new OleDbCommand(sql, oleDbConnection);
            // CommandBehavior.CloseConnection ties the connection to the reader, so the caller
            // must close or dispose the returned reader to release it.
            return oleDbCommand.ExecuteReader(CommandBehavior.CloseConnection);
        }

        public DataTable QueryTable(string sql)
        {
            DataSet dataSet = new DataSet();
            OleDbConnection oleDbConnection = this.CreateConnection();
            OleDbDataAdapter oleDbDataAdapter = new OleDbDataAdapter(sql, oleDbConnection);

            // Fill opens and closes a closed connection by itself; only the first table of the
            // filled set is returned.
            oleDbDataAdapter.Fill(dataSet);
            return dataSet.Tables[0];
        }

        public object QueryScalar(string sql)
        {
            OleDbConnection oleDbConnection = this.CreateConnection();
            object result;
            try
            {
                oleDbConnection.Open();
                OleDbCommand oleDbCommand = new OleDbCommand(sql, oleDbConnection);
                result = oleDbCommand.ExecuteScalar();
            }
            catch (Exception ex)
            {
                throw ex;
            }
            finally
            {
                oleDbConnection.Close();
            }
            return result;
        }

        public OleDbHelper()
        {
            this.sb = LookupStrings.ResourceStrings.pADXAEF8bD(18754);
        }
    }
}
