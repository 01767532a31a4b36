// Stand-in for ADOX (the Jet catalogue, a Windows COM library): plain types with the members that
// 011 TransDB and 006 PocketTrans call. There is no Jet engine here: Catalog.Create makes the
// (empty) database file named by the connection string; a catalogue whose ActiveConnection is an
// ADO.NET connection (or a connection string, opened through ODBC) lists that database's tables and
// columns, and appending a table or a column runs CREATE TABLE / ALTER TABLE ADD on it.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.Odbc;
using System.IO;
using System.Linq;

namespace ADOX
{
    public enum DataTypeEnum
    {
        adInteger = 3, adDouble = 5, adDate = 7, adBoolean = 11, adVarWChar = 202, adLongVarWChar = 203
    }

    public class Property
    {
        public object Value { get; set; }
    }

    public class Properties
    {
        private readonly Dictionary<string, Property> items = new Dictionary<string, Property>(StringComparer.OrdinalIgnoreCase);
        public Property this[object name]
        {
            get
            {
                Property p;
                if (!items.TryGetValue(name.ToString(), out p)) items[name.ToString()] = p = new Property();
                return p;
            }
        }
        public void Refresh() { }
    }

    public class Catalog
    {
        private object activeConnection;
        private Tables tables;

        /// Creates the database file named by Data Source (or DBQ / Database) of the connection string.
        public object Create(string connectString)
        {
            var b = new DbConnectionStringBuilder(true) { ConnectionString = connectString };
            object path = null;
            foreach (var k in new[] { "Data Source", "DBQ", "Database" })
                if (b.TryGetValue(k, out path)) break;
            using (new FileStream(path.ToString(), FileMode.CreateNew)) { }
            return null;
        }

        public object ActiveConnection
        {
            get { return activeConnection; }
            set { activeConnection = value; tables = null; }
        }

        internal DbConnection Connection
        {
            get
            {
                var s = activeConnection as string;
                if (s != null) activeConnection = new OdbcConnection(s);
                var c = activeConnection as DbConnection;
                if (c != null && c.State != ConnectionState.Open) c.Open();
                return c;
            }
        }

        internal void Execute(string sql)
        {
            var c = Connection;
            if (c == null) return;
            using (var cmd = c.CreateCommand()) { cmd.CommandText = sql; cmd.ExecuteNonQuery(); }
        }

        public Tables Tables
        {
            get { if (tables == null) { tables = new Tables(this); tables.Refresh(); } return tables; }
        }
    }

    public class CatalogClass : Catalog { }

    public class Tables : IEnumerable
    {
        private readonly Catalog cat;
        private readonly List<Table> list = new List<Table>();
        internal Tables(Catalog c) { cat = c; }

        /// Reads the tables of the active connection again.
        public void Refresh()
        {
            list.Clear();
            var c = cat.Connection;
            if (c == null) return;
            foreach (DataRow r in c.GetSchema("Tables").Rows)
            {
                var t = new Table { Name = r["TABLE_NAME"].ToString(), ParentCatalog = cat, Type = r["TABLE_TYPE"].ToString().ToUpper() };
                foreach (DataRow k in c.GetSchema("Columns", new[] { null, null, t.Name }).Rows)
                    t.Columns.Add(new Column
                    {
                        Name = k["COLUMN_NAME"].ToString(),
                        Type = TypeOf(k["TYPE_NAME"].ToString()),
                        DefinedSize = k["COLUMN_SIZE"] is DBNull ? 0 : Convert.ToInt32(k["COLUMN_SIZE"]),
                        ParentCatalog = cat
                    });
                list.Add(t);
            }
        }

        private static DataTypeEnum TypeOf(string sqlType)
        {
            var s = sqlType.ToUpper();
            if (s.Contains("INT") || s == "COUNTER") return DataTypeEnum.adInteger;
            if (s.Contains("DOUBLE") || s.Contains("REAL") || s.Contains("FLOAT") || s.Contains("NUMERIC")) return DataTypeEnum.adDouble;
            if (s.Contains("DATE") || s.Contains("TIME")) return DataTypeEnum.adDate;
            if (s.Contains("BOOL") || s == "BIT") return DataTypeEnum.adBoolean;
            if (s.Contains("MEMO") || s.Contains("LONG") || s == "TEXT") return DataTypeEnum.adLongVarWChar;
            return DataTypeEnum.adVarWChar;
        }

        public Table this[string name]
        {
            get { return list.FirstOrDefault(t => string.Equals(t.Name, name, StringComparison.OrdinalIgnoreCase)); }
        }

        /// Adds the table to the catalogue and creates it in the database with its columns.
        public void Append(Table t)
        {
            t.ParentCatalog = cat;
            cat.Execute("CREATE TABLE [" + t.Name + "] (" + string.Join(",", t.Columns.Cast<Column>().Select(k => k.Definition)) + ")");
            t.created = true;
            list.Add(t);
        }

        public IEnumerator GetEnumerator() { return list.GetEnumerator(); }
    }

    public class Table
    {
        internal bool created;
        public Table() { Columns = new Columns(this); Properties = new Properties(); Type = "TABLE"; }
        public string Name { get; set; }
        public Catalog ParentCatalog { get; set; }
        public string Type { get; internal set; }
        public Columns Columns { get; private set; }
        public Properties Properties { get; private set; }
    }

    public class Columns : IEnumerable
    {
        private readonly Table table;
        private readonly List<Column> list = new List<Column>();
        internal Columns(Table t) { table = t; }

        internal void Add(Column k) { list.Add(k); }

        /// Adds the column (the Column keeps its own Type; type names the type of a bare name); on a
        /// table already in the database it runs ALTER TABLE ADD.
        public void Append(Column k, DataTypeEnum type)
        {
            if (table.created && table.ParentCatalog != null)
                table.ParentCatalog.Execute("ALTER TABLE [" + table.Name + "] ADD COLUMN " + k.Definition);
            list.Add(k);
        }

        public void Refresh() { }

        public IEnumerator GetEnumerator() { return list.GetEnumerator(); }
    }

    public class Column
    {
        public Column() { Properties = new Properties(); Type = DataTypeEnum.adVarWChar; }
        public string Name { get; set; }
        public DataTypeEnum Type { get; set; }
        public int DefinedSize { get; set; }
        public Catalog ParentCatalog { get; set; }
        public Properties Properties { get; private set; }

        internal string Definition
        {
            get
            {
                string t;
                switch (Type)
                {
                    case DataTypeEnum.adInteger: t = true.Equals(Properties["Autoincrement"].Value) ? "COUNTER" : "INTEGER"; break;
                    case DataTypeEnum.adDouble: t = "DOUBLE"; break;
                    case DataTypeEnum.adDate: t = "DATETIME"; break;
                    case DataTypeEnum.adBoolean: t = "BIT"; break;
                    case DataTypeEnum.adLongVarWChar: t = "MEMO"; break;
                    default: t = "VARCHAR(" + (DefinedSize > 0 ? DefinedSize : 255) + ")"; break;
                }
                return "[" + Name + "] " + t;
            }
        }
    }
}
