using System;
using System.Data;
using System.Data.OleDb;
using System.Windows.Forms;

namespace DataAccess
{
    class OleDbHelper
    {
        object sb;

        public OleDbConnection CreateConnection()
        {
            OleDbConnection oleDbConnection;
            oleDbConnection = new OleDbConnection((string)this.sb);
            return oleDbConnection;
        }

        public int RunNonQuery(string sql)
        {
            int result;
            OleDbConnection oleDbConnection = this.CreateConnection();
            try
            {
                oleDbConnection.Open();
                int num = 0;
                OleDbCommand oleDbCommand = new OleDbCommand(sql, oleDbConnection);
                num = oleDbCommand.ExecuteNonQuery();
                result = num;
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
            OleDbDataReader result;
            OleDbDataReader oleDbDataReader = null;
            OleDbConnection oleDbConnection = this.CreateConnection();
            oleDbConnection.Open();
            OleDbCommand oleDbCommand = new OleDbCommand(sql, oleDbConnection);
            oleDbDataReader = oleDbCommand.ExecuteReader(CommandBehavior.CloseConnection);
            result = oleDbDataReader;
            return result;
        }

        public DataTable QueryTable(string sql)
        {
            DataSet dataSet = new DataSet();
            OleDbConnection oleDbConnection = this.CreateConnection();
            OleDbDataAdapter oleDbDataAdapter = new OleDbDataAdapter(sql, oleDbConnection);

            oleDbDataAdapter.Fill(dataSet);
            DataTable result = dataSet.Tables[0];
            return result;
        }

        public object QueryScalar(string sql)
        {
            OleDbConnection oleDbConnection = this.CreateConnection();
            object result;
            object obj = null;
            try
            {
                oleDbConnection.Open();
                OleDbCommand oleDbCommand = new OleDbCommand(sql, oleDbConnection);
                obj = oleDbCommand.ExecuteScalar();
                result = obj;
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
