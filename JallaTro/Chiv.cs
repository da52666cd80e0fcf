// The apps' logger (Chiv) and the app and ERP information that it writes with each message.
using System.Data;
using System.Data.SqlClient;

namespace JallaTro
{
    /// <summary>
    /// Logger whose prefix is built once in the constructor and written in front of every message
    /// that TE sends to the shared log file.
    /// </summary>
    public class Chiv
    {
        private readonly string prefix;

        public Chiv(string appName, string appVersion, string erpVersion, string database)
        {
            prefix = appName + " " + appVersion;
            // Empty or null parts are left out: app "Board", version "2.1", ERP "9.0" and database
            // "DB1" give "Board 2.1 - ERP 9.0 - DB1".
            if (!string.IsNullOrEmpty(erpVersion)) prefix += " - ERP " + erpVersion;
            if (!string.IsNullOrEmpty(database)) prefix += " - " + database;
        }

        /// <summary>
        /// The ERP version and the database name (the Initial Catalog of the sysadm connection
        /// string) come from VisualInfoAllApps. When it is null, both are null and the prefix has
        /// only the app and version. DbVersion stays null until RefreshVisualInfo has run.
        /// </summary>
        public Chiv(MainAppInfo info)
            : this(info.AppName, info.AppVersion, info.VisualInfoAllApps?.DbVersion,
                   info.VisualInfoAllApps == null ? null : new SqlConnectionStringBuilder(info.VisualInfoAllApps.ConnectionStringSysadmSql).InitialCatalog)
        {
        }

        public void TE(string msg)
        {
            TorsatraSharedData.LOG_TO_FILE(prefix + ": " + msg);
        }
    }

    public class MainAppInfo
    {
        public string AppName { get; set; }
        public string AppVersion { get; set; }
        public VisualInfoAllApps VisualInfoAllApps { get; set; }
    }

    public class VisualInfoAllApps
    {
        public string ConnectionStringSysadmSql { get; set; }
        public string DbVersion { get; private set; }

        /// <summary>
        /// Reads DBVERSION from the first row of APPLICATION_GLOBAL. An empty table sets DbVersion
        /// to null, and connection or SQL errors propagate.
        /// </summary>
        public void RefreshVisualInfo()
        {
            var dt = new DataTable();
            using (var conn = new SqlConnection(ConnectionStringSysadmSql))
            using (var da = new SqlDataAdapter("SELECT DBVERSION FROM APPLICATION_GLOBAL", conn))
            {
                da.Fill(dt);
            }
            DbVersion = dt.Rows.Count > 0 ? dt.Rows[0]["DBVERSION"].ToString() : null;
        }
    }
}
