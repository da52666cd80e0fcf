// Runs SQL commands against the ERP's SQL Server database.
using System.Data;
using System.Data.SqlClient;

namespace JallaTro
{
    public static class SqlScriptsExecutor
    {
        /// <summary>
        /// Fill opens and closes the connection itself, and the command's own Connection is
        /// replaced by one built from connectionString. Without clearTableFirst, the new rows are
        /// added to those already in dt.
        /// </summary>
        public static void GenericTableFillerSql(DataTable dt, SqlCommand command, string connectionString, bool clearTableFirst)
        {
            using (var conn = new SqlConnection(connectionString))
            using (var da = new SqlDataAdapter(command))
            {
                command.Connection = conn;
                if (clearTableFirst) dt.Clear();
                da.Fill(dt);
            }
        }
    }
}
