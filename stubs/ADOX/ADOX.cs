// Stand-in for ADOX (the Jet catalogue, a Windows COM library): plain types with the members that
// 011 TransDB and 006 PocketTrans call. There is no Jet engine here: Catalog.Create makes the
// (empty) database file named by the connection string; tables, columns and properties are kept
// in memory by the catalogue that they are appended to.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data.Common;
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
        public Property this[string name]
        {
            get
            {
                Property p;
                if (!items.TryGetValue(name, out p)) items[name] = p = new Property();
                return p;
            }
        }
        public void Refresh() { }
    }

    public class Catalog
    {
        public Catalog() { Tables = new Tables(); }

        /// Creates the database file named by Data Source of the (OLE DB) connection string; an
        /// existing file or a string without Data Source (an ODBC one) is an error, as with the real catalogue.
        public object Create(string connectString)
        {
            var b = new DbConnectionStringBuilder(true) { ConnectionString = connectString };
            object path;
            if (!b.TryGetValue("Data Source", out path)) throw new ArgumentException("No Data Source: " + connectString);
            using (new FileStream(path.ToString(), FileMode.CreateNew)) { }
            return null;
        }

        public object ActiveConnection { get; set; }
        public Tables Tables { get; private set; }
    }

    public class CatalogClass : Catalog { }

    public class Tables : IEnumerable
    {
        private readonly List<Table> list = new List<Table>();

        public Table this[string name]
        {
            get { return list.FirstOrDefault(t => string.Equals(t.Name, name, StringComparison.OrdinalIgnoreCase)); }
        }

        public void Append(Table t) { list.Add(t); }
        public void Refresh() { }
        public IEnumerator GetEnumerator() { return list.GetEnumerator(); }
    }

    public class Table
    {
        public Table() { Columns = new Columns(); Properties = new Properties(); Type = "TABLE"; }
        public string Name { get; set; }
        public Catalog ParentCatalog { get; set; }
        public string Type { get; private set; }
        public Columns Columns { get; private set; }
        public Properties Properties { get; private set; }
    }

    public class Columns : IEnumerable
    {
        private readonly List<Column> list = new List<Column>();

        /// Adds the column; type is the type of a column given by name, a Column keeps its own.
        public void Append(Column column, DataTypeEnum type) { list.Add(column); }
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
    }
}
