// Stand-in for DAO (Data Access Objects), the COM interface of the Jet database engine. Neither Jet
// nor COM can be had on this machine, so this carries only the DAO names the program uses, with
// DAO's numeric values: every member that would reach a database file throws
// NotSupportedException, and the rest are plain objects, so callers compile and run up to there.

using System;
using System.Collections.Generic;

namespace DAO
{
    public enum DataTypeEnum
    {
        dbBoolean = 1,
        dbByte = 2,
        dbInteger = 3,
        dbLong = 4,
        dbCurrency = 5,
        dbSingle = 6,
        dbDouble = 7,
        dbDate = 8,
        dbText = 10,
        dbMemo = 12,
    }

    public enum DatabaseTypeEnum { dbEncrypt = 2, dbVersion40 = 64 }

    // The locale argument of CreateDatabase: its collating order, as DAO spells it.
    public static class LanguageConstants
    {
        public const string dbLangJapanese = ";LANGID=0x0411;CP=932;COUNTRY=0";
    }

    public enum SynchronizeTypeEnum { dbRepImpExpChanges = 4 }

    public enum RecordsetTypeEnum { dbOpenDynaset = 2 }

    public enum RecordsetOptionEnum { dbConsistent = 32 }

    public enum LockTypeEnum { dbOptimistic = 3 }

    public enum FieldAttributeEnum
    {
        dbAutoIncrField = 16,
        dbSystemField = 8192,
    }

    public class DBEngine
    {
        public Workspaces Workspaces { get; } = new Workspaces(new Workspace("#Default Workspace#"));

        public void CompactDatabase(string srcName, string dstName, object dstLocale = null, object options = null, object srcLocale = null) =>
            throw Jet.NotAvailable();
    }

    public class Workspace
    {
        internal Workspace(string name) => Name = name;

        public string Name { get; }

        public Database CreateDatabase(string name, string locale, object option = null) => throw Jet.NotAvailable();

        public Database OpenDatabase(string name, object options = null, object readOnly = null, object connect = null) =>
            throw Jet.NotAvailable();

        // No database is ever opened, so there is nothing to close.
        public void Close() { }
    }

    // No Database is ever handed out (OpenDatabase and CreateDatabase throw); the members are here
    // so callers compile.
    public class Database
    {
        internal Database() { }

        public TableDefs TableDefs => throw Jet.NotAvailable();
        public Properties Properties => throw Jet.NotAvailable();

        public Property CreateProperty(object name = null, object type = null, object value = null, object ddl = null) =>
            throw Jet.NotAvailable();

        public void Execute(string query, object options = null) => throw Jet.NotAvailable();

        public Recordset OpenRecordset(string name, object type = null, object options = null, object lockEdit = null) =>
            throw Jet.NotAvailable();

        public void MakeReplica(string pathName, string description, object options = null) => throw Jet.NotAvailable();

        public void Synchronize(string dbPathName, object exchangeType = null) => throw Jet.NotAvailable();

        public void Close() { }
    }

    public class TableDef
    {
        internal TableDef() { }

        public string Name { get; set; }
        public Fields Fields { get; } = new Fields();
    }

    public class Field
    {
        internal Field() { }

        public string Name { get; set; }
        public short Type { get; set; }
        public int Size { get; set; }
        public int Attributes { get; set; }
        public bool AllowZeroLength { get; set; }
    }

    public class Property
    {
        internal Property() { }

        public string Name { get; set; }
        public short Type { get; set; }
        public object Value { get; set; }
    }

    public class Recordset
    {
        internal Recordset() { }

        public Fields Fields { get; } = new Fields();

        public void Close() { }
    }

    // The collections are indexed, as in DAO, by ordinal or by name; the C# indexers are the
    // default Item properties that Visual Basic calls as Workspaces(0) or TableDefs.Item(name).
    public class Workspaces
    {
        readonly List<Workspace> items;

        internal Workspaces(params Workspace[] workspaces) => items = new List<Workspace>(workspaces);

        public int Count => items.Count;
        public Workspace this[object item] => Jet.Item(items, item, w => w.Name);
    }

    public class TableDefs
    {
        readonly List<TableDef> items = new List<TableDef>();

        internal TableDefs() { }

        public int Count => items.Count;
        public TableDef this[object item] => Jet.Item(items, item, t => t.Name);
    }

    public class Fields
    {
        readonly List<Field> items = new List<Field>();

        internal Fields() { }

        public int Count => items.Count;
        public Field this[object item] => Jet.Item(items, item, f => f.Name);
    }

    public class Properties
    {
        readonly List<Property> items = new List<Property>();

        internal Properties() { }

        public int Count => items.Count;
        public Property this[object item] => Jet.Item(items, item, p => p.Name);

        // As in DAO, a name already in the collection can't be appended again.
        public void Append(Property property)
        {
            if (items.Exists(p => string.Equals(p.Name, property.Name, StringComparison.OrdinalIgnoreCase)))
                throw new ArgumentException($"A property named '{property.Name}' already exists.");
            items.Add(property);
        }
    }

    static class Jet
    {
        internal static NotSupportedException NotAvailable() => new NotSupportedException("DAO (Jet) is not available on this machine");

        internal static T Item<T>(List<T> items, object item, Func<T, string> nameOf) where T : class
        {
            var found = item is string name
                ? items.Find(x => string.Equals(nameOf(x), name, StringComparison.OrdinalIgnoreCase))
                : Convert.ToInt32(item) is var index && index >= 0 && index < items.Count ? items[index] : null;
            return found ?? throw new ArgumentException($"Item not found in this collection: {item}.");
        }
    }
}
