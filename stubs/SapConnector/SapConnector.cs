// Stand-in for SAP's .NET connector and the SAP system behind it (neither is served).
// Only the members the project calls. The stand-in SAP system keeps each RFC function's tables in
// SAP/<FUNCTION>.xml under the program's base directory: a DataSet XML whose tables are the
// function's table parameters. An import parameter P_X keeps the rows whose column X equals its
// value. A function without a file is unknown and fails.
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;

namespace SAP.Middleware.Connector
{
    public class RfcConfigParameters : Dictionary<string, string> { }

    public static class RfcDestinationManager
    {
        public static RfcDestination GetDestination(RfcConfigParameters parameters) => new RfcDestination(parameters["NAME"]);
    }

    public class RfcDestination
    {
        internal RfcDestination(string name)
        {
            Name = name;
            Repository = new RfcRepository();
        }

        public string Name { get; }

        public RfcRepository Repository { get; }
    }

    public class RfcRepository
    {
        public IRfcFunction CreateFunction(string name)
        {
            string file = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SAP", name + ".xml");
            if (!File.Exists(file)) throw new InvalidOperationException("Function module " + name + " not found");
            return new RfcFunction(file);
        }
    }

    public interface IRfcFunction
    {
        void SetValue(string name, object value);
        void Invoke(RfcDestination destination);
        IRfcTable GetTable(string name);
    }

    public interface IRfcTable
    {
        int RowCount { get; }
        IRfcStructure this[int index] { get; }
    }

    public interface IRfcStructure
    {
        object GetValue(string name);
    }

    class RfcFunction : IRfcFunction
    {
        readonly string file;
        readonly Dictionary<string, string> imports = new Dictionary<string, string>();
        DataSet tables;

        public RfcFunction(string file) { this.file = file; }

        public void SetValue(string name, object value) => imports[name] = Convert.ToString(value);

        public void Invoke(RfcDestination destination)
        {
            tables = new DataSet();
            tables.ReadXml(file);
        }

        public IRfcTable GetTable(string name)
        {
            DataTable table = tables.Tables[name] ?? throw new InvalidOperationException("Table " + name + " not found");
            var rows = table.Rows.Cast<DataRow>().Where(row => imports.All(p =>
                !p.Key.StartsWith("P_") || Convert.ToString(row[p.Key.Substring(2)]) == p.Value));
            return new RfcTable(rows.ToList());
        }
    }

    class RfcTable : IRfcTable
    {
        readonly List<DataRow> rows;

        public RfcTable(List<DataRow> rows) { this.rows = rows; }

        public int RowCount => rows.Count;

        public IRfcStructure this[int index] => new RfcStructure(rows[index]);
    }

    class RfcStructure : IRfcStructure
    {
        readonly DataRow row;

        public RfcStructure(DataRow row) { this.row = row; }

        public object GetValue(string name) => row[name];
    }
}
