// Stand-in for AutoCAD's symbol tables, dictionaries, Xrecords and result buffers (Autodesk.AutoCAD.DatabaseServices).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public abstract class SymbolTable : DBObject, IEnumerable<ObjectId>
    {
        internal readonly List<ObjectId> ids = new List<ObjectId>();
        private SymbolTableRecord Rec(ObjectId id) => (SymbolTableRecord)id.Target;
        private ObjectId Lookup(string name) =>
            ids.FirstOrDefault(i => !i.IsErased && string.Equals(Rec(i).Name, name, StringComparison.OrdinalIgnoreCase));
        public bool Has(string name) => !Lookup(name).IsNull;
        public ObjectId this[string name]
        {
            get { var id = Lookup(name); if (id.IsNull) throw Err.Fail(Runtime.ErrorStatus.KeyNotFound); return id; }
        }
        /// <summary>
        /// The record is added without checking that the table is open for write, whereas the
        /// library throws when it is not.
        /// </summary>
        public ObjectId Add(SymbolTableRecord rec)
        {
            if (Has(rec.Name)) throw Err.Fail(Runtime.ErrorStatus.DuplicateKey);
            rec.OwnerId = ObjectId;
            var id = Database.AddDBObject(rec);
            ids.Add(id);
            return id;
        }
        public IEnumerator<ObjectId> GetEnumerator() => ids.Where(i => !i.IsErased).ToList().GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
        internal override void Forget(ObjectId child) => ids.Remove(child);
    }

    public abstract class SymbolTableRecord : DBObject
    {
        public string Name { get; set; } = "";
        public override string Describe() => Name;
    }

    public class BlockTable : SymbolTable { }
    public class LayerTable : SymbolTable { }
    public class TextStyleTable : SymbolTable { }
    public class LinetypeTable : SymbolTable { }
    public class RegAppTable : SymbolTable { }
    public class RegAppTableRecord : SymbolTableRecord { }

    public class BlockTableRecord : SymbolTableRecord, IEnumerable<ObjectId>
    {
        public static readonly string ModelSpace = "*Model_Space";
        public static readonly string PaperSpace = "*Paper_Space";
        internal readonly List<ObjectId> ids = new List<ObjectId>();
        public Point3d Origin { get; set; }
        public BlockScaling BlockScaling { get; set; }
        public UnitsValue Units { get; set; }
        public bool Explodable { get; set; } = true;
        public bool IsLayout => Name.StartsWith("*Model_Space", StringComparison.OrdinalIgnoreCase) || Name.StartsWith("*Paper_Space", StringComparison.OrdinalIgnoreCase);
        /// <summary>
        /// No check is made that this block record is open for write or that the entity is not
        /// already in a database, whereas the library throws in both cases.
        /// </summary>
        public ObjectId AppendEntity(Entity entity)
        {
            if (Database == null) throw Err.Fail(Runtime.ErrorStatus.NotInDatabase);
            entity.OwnerId = ObjectId;
            var id = Database.AddDBObject(entity);
            ids.Add(id);
            return id;
        }
        public IEnumerator<ObjectId> GetEnumerator() => ids.Where(i => !i.IsErased).ToList().GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
        internal override void Forget(ObjectId child) => ids.Remove(child);
    }

    public class LayerTableRecord : SymbolTableRecord
    {
        public Color Color { get; set; } = Color.FromColorIndex(ColorMethod.ByAci, 7);
        public ObjectId LinetypeObjectId { get; set; }
        public override string Describe() => Name + " color " + Color;
    }

    public class TextStyleTableRecord : SymbolTableRecord
    {
        public string FileName { get; set; } = "txt";
        public double TextSize { get; set; }
        public double XScale { get; set; } = 1;
        public double ObliquingAngle { get; set; }
        public bool IsVertical { get; set; }
        public bool IsShapeFile { get; set; }
    }

    public class LinetypeTableRecord : SymbolTableRecord
    {
        public string AsciiDescription { get; set; } = "";
    }

    public struct DBDictionaryEntry
    {
        public DBDictionaryEntry(string key, ObjectId value) { Key = key; Value = value; }
        public string Key { get; }
        public ObjectId Value { get; }
    }

    public class DBDictionary : DBObject, IEnumerable<DBDictionaryEntry>
    {
        private readonly List<DBDictionaryEntry> entries = new List<DBDictionaryEntry>();
        private int Index(string key) => entries.FindIndex(e => string.Equals(e.Key, key, StringComparison.OrdinalIgnoreCase) && !e.Value.IsErased);
        public bool Contains(string key) => Index(key) >= 0;
        public ObjectId GetAt(string key)
        {
            int i = Index(key);
            if (i < 0) throw Err.Fail(Runtime.ErrorStatus.KeyNotFound);
            return entries[i].Value;
        }
        public ObjectId SetAt(string key, DBObject value)
        {
            if (Database == null) throw Err.Fail(Runtime.ErrorStatus.NotInDatabase);
            int i = Index(key);
            if (i >= 0) { var old = entries[i].Value.Target; entries.RemoveAt(i); if (old != null && old != value) { old.writeOpen = true; old.Erase(); } }
            value.OwnerId = ObjectId;
            var id = Database.AddDBObject(value);
            entries.Add(new DBDictionaryEntry(key, id));
            return id;
        }
        public void Remove(ObjectId id) => entries.RemoveAll(e => e.Value == id);
        public IEnumerator<DBDictionaryEntry> GetEnumerator() => entries.Where(e => !e.Value.IsErased).ToList().GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
        internal override void Forget(ObjectId child) => Remove(child);
        public override string Describe() => string.Join(", ", this.Select(e => e.Key));
    }

    public class Xrecord : DBObject
    {
        private ResultBuffer data;
        // A record that holds no values gives Nothing, as the host's does.
        public ResultBuffer Data
        {
            get => data == null || data.AsArray().Length == 0 ? null : new ResultBuffer(data.AsArray());
            set => data = value == null ? null : new ResultBuffer(value.AsArray());
        }
        public override string Describe() => data == null ? "" : string.Join(" ", data.Select(v => v.ToString()));
    }

    public struct TypedValue
    {
        public TypedValue(int typeCode, object value) { TypeCode = (short)typeCode; Value = value; }
        public short TypeCode { get; }
        public object Value { get; }
        public override string ToString() => "(" + TypeCode + "," + Convert.ToString(Value, System.Globalization.CultureInfo.InvariantCulture) + ")";
    }

    public class ResultBuffer : IEnumerable<TypedValue>
    {
        private readonly List<TypedValue> values = new List<TypedValue>();
        public ResultBuffer() { }
        public ResultBuffer(params TypedValue[] values) { this.values.AddRange(values); }
        public void Add(TypedValue value) => values.Add(value);
        public TypedValue[] AsArray() => values.ToArray();
        public ResultBufferEnumerator GetEnumerator() => new ResultBufferEnumerator(values);
        IEnumerator<TypedValue> IEnumerable<TypedValue>.GetEnumerator() => GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
        public override string ToString() => string.Join("", values);
    }

    public class ResultBufferEnumerator : IEnumerator<TypedValue>
    {
        private readonly List<TypedValue> values;
        private int i = -1;
        internal ResultBufferEnumerator(List<TypedValue> values) { this.values = values; }
        public TypedValue Current => values[i];
        object IEnumerator.Current => Current;
        public bool MoveNext() => ++i < values.Count;
        public void Reset() => i = -1;
        public void Dispose() { }
    }

    /// <summary>
    /// Only four members of the library's much larger DxfCode enumeration are defined here, so
    /// other group codes, such as 8 for the layer, have to be written as plain numbers.
    /// </summary>
    public enum DxfCode { Start = 0, Text = 1, ExtendedDataAsciiString = 1000, ExtendedDataRegAppName = 1001 }
}
