// Stand-in for System.Data.SqlServerCe (SQL Server Compact 4.0, Windows-only and not served).
// Only the members the project calls. The work is handed to SQLite: Data Source names the
// SQLite file, and the SQL Server dialect the project writes (GetDate, DATEDIFF, CONVERT style
// 120, + joining strings) is turned into SQLite calls before it runs.
using System.Data.Common;
using System.Globalization;
using System.Text.RegularExpressions;
using Microsoft.Data.Sqlite;

namespace System.Data.SqlServerCe
{
    public class SqlCeConnection : SqliteConnection
    {
        public SqlCeConnection() { }

        public SqlCeConnection(string connectionString) { ConnectionString = connectionString; }

        // SQLite has no use for Password or Persist Security Info: only the Data Source is kept,
        // unpooled, so that a file made anew is read anew.
        public override string ConnectionString
        {
            get { return base.ConnectionString; }
            set
            {
                var source = new DbConnectionStringBuilder { ConnectionString = value ?? "" };
                base.ConnectionString = source.ContainsKey("Data Source") ? "Data Source=" + source["Data Source"] + ";Pooling=False" : "";
            }
        }

        public override void Open()
        {
            base.Open();
            CreateFunction("GETDATE", () => DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff"));
            CreateFunction("DATEDIFF", (string part, string from, string to) => DateDiff(part, from, to));
            CreateFunction("CONVERT", (string type, string value, long style) =>
                style == 120 ? ParseDate(value).ToString("yyyy-MM-dd HH:mm:ss") : value);
        }

        protected override DbCommand CreateDbCommand() => new SqlCeCommand { Connection = this };

        // SQL Server counts the boundaries crossed: midnights for dd, minute marks for mi.
        static long? DateDiff(string part, string from, string to)
        {
            if (from == null || to == null) return null;
            DateTime a = ParseDate(from), b = ParseDate(to);
            switch (part.ToLowerInvariant())
            {
                case "dd": case "day": return (long)(b.Date - a.Date).TotalDays;
                case "mi": case "minute": return (long)(Minute(b) - Minute(a)).TotalMinutes;
                default: throw new NotSupportedException("DATEDIFF " + part);
            }
        }

        static DateTime Minute(DateTime d) => new DateTime(d.Year, d.Month, d.Day, d.Hour, d.Minute, 0);

        static DateTime ParseDate(string value) => DateTime.Parse(value, CultureInfo.InvariantCulture);
    }

    public class SqlCeCommand : SqliteCommand
    {
        public SqlCeCommand() { }

        public SqlCeCommand(string commandText, SqlCeConnection connection)
        {
            CommandText = commandText;
            Connection = connection;
        }

        public override string CommandText
        {
            get { return base.CommandText; }
            set { base.CommandText = ToSqlite(value); }
        }

        protected override DbParameter CreateDbParameter() => new SqlCeParameter();

        // The date part of DATEDIFF and the type of CONVERT become strings; + beside a string
        // literal joins strings, as || does in SQLite.
        static string ToSqlite(string sql)
        {
            if (sql == null) return null;
            sql = Regex.Replace(sql, @"\bDATEDIFF\(\s*(\w+)\s*,", "DATEDIFF('$1',", RegexOptions.IgnoreCase);
            sql = Regex.Replace(sql, @"\bCONVERT\(\s*(\w+)(\(\s*\d+\s*\))?\s*,", "CONVERT('$1',", RegexOptions.IgnoreCase);
            sql = Regex.Replace(sql, @"\+(\s*')", "||$1");
            return Regex.Replace(sql, @"('\s*)\+", "$1||");
        }
    }

    // SqliteParameter drops SourceVersion, which the builder's WHERE clause needs for the original values.
    public class SqlCeParameter : SqliteParameter
    {
        public override DataRowVersion SourceVersion { get; set; } = DataRowVersion.Current;
    }

    public class SqlCeDataAdapter : DbDataAdapter
    {
        public SqlCeDataAdapter() { }

        public SqlCeDataAdapter(SqlCeCommand selectCommand) { SelectCommand = selectCommand; }

        public SqlCeDataAdapter(string selectCommandText, SqlCeConnection selectConnection)
            : this(new SqlCeCommand(selectCommandText, selectConnection)) { }

        public SqlCeDataAdapter(string selectCommandText, string selectConnectionString)
            : this(selectCommandText, new SqlCeConnection(selectConnectionString)) { }

        public new SqlCeCommand SelectCommand
        {
            get { return (SqlCeCommand)base.SelectCommand; }
            set { base.SelectCommand = value; }
        }

        public event EventHandler<RowUpdatingEventArgs> RowUpdating;

        protected override void OnRowUpdating(RowUpdatingEventArgs value) => RowUpdating?.Invoke(this, value);
    }

    // Gives the adapter the INSERT, UPDATE and DELETE commands for its single-table SELECT.
    public class SqlCeCommandBuilder : DbCommandBuilder
    {
        public SqlCeCommandBuilder()
        {
            QuotePrefix = "[";
            QuoteSuffix = "]";
        }

        public SqlCeCommandBuilder(SqlCeDataAdapter adapter) : this() { DataAdapter = adapter; }

        // The builder sets Size 0, on which SQLite would cut every string to nothing: -1 keeps it whole.
        protected override void ApplyParameterInfo(DbParameter parameter, DataRow row, StatementType statementType, bool whereClause)
            => parameter.Size = -1;

        protected override string GetParameterName(int parameterOrdinal) => "@p" + parameterOrdinal;

        protected override string GetParameterName(string parameterName) => "@" + parameterName;

        protected override string GetParameterPlaceholder(int parameterOrdinal) => GetParameterName(parameterOrdinal);

        protected override void SetRowUpdatingHandler(DbDataAdapter adapter)
        {
            var ce = (SqlCeDataAdapter)adapter;
            if (adapter == DataAdapter) ce.RowUpdating -= Handler;
            else ce.RowUpdating += Handler;
        }

        void Handler(object sender, RowUpdatingEventArgs e) => RowUpdatingHandler(e);
    }
}
