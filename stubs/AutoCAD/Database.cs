// Stand-in for AutoCAD's drawing database (Autodesk.AutoCAD.DatabaseServices): ids, objects, transactions, the database.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public enum OpenMode { ForRead = 0, ForWrite = 1 }

    internal static class Err
    {
        internal static Exception Fail(Runtime.ErrorStatus status) => new Runtime.Exception(status);
    }

    public struct Handle
    {
        public Handle(long value) { Value = value; }
        public long Value { get; }
        public override string ToString() => Value.ToString("X");
        public override bool Equals(object o) => o is Handle h && h.Value == Value;
        public override int GetHashCode() => Value.GetHashCode();
    }

    public struct ObjectId
    {
        private readonly Database db;
        private readonly long handle;
        internal ObjectId(Database db, long handle) { this.db = db; this.handle = handle; }
        // the pointer form packs the database's number above the handle
        public ObjectId(IntPtr oldId) : this(Database.ByIndex((int)(oldId.ToInt64() >> 40)), oldId.ToInt64() & ((1L << 40) - 1)) { }
        public IntPtr OldIdPtr => handle == 0 ? IntPtr.Zero : new IntPtr(((long)db.index << 40) | handle);
        public static ObjectId Null => new ObjectId();
        public Database Database => db;
        public Handle Handle => new Handle(handle);
        public bool IsNull => handle == 0;
        internal DBObject Target => db?.Find(handle);
        public bool IsErased => Target?.IsErased ?? false;
        public DBObject GetObject(OpenMode mode) => GetObject(mode, false);
        public DBObject Open(OpenMode mode) => db == null ? throw Err.Fail(Runtime.ErrorStatus.NullObjectId) : db.Open(this, mode, false, null);
        public DBObject GetObject(OpenMode mode, bool openErased)
        {
            if (db == null) throw Err.Fail(Runtime.ErrorStatus.NullObjectId);
            return db.TransactionManager.TopTransaction != null
                ? db.TransactionManager.TopTransaction.GetObject(this, mode, openErased)
                : db.Open(this, mode, openErased, null);
        }
        public static bool operator ==(ObjectId a, ObjectId b) => a.handle == b.handle && (a.handle == 0 || a.db == b.db);
        public static bool operator !=(ObjectId a, ObjectId b) => !(a == b);
        public override bool Equals(object o) => o is ObjectId i && i == this;
        public override int GetHashCode() => handle.GetHashCode();
        public override string ToString() => "(" + handle + ")";
    }

    public class ObjectIdCollection : List<ObjectId>
    {
        public ObjectIdCollection() { }
        public ObjectIdCollection(ObjectId[] ids) : base(ids) { }
        public new int Add(ObjectId id) { base.Add(id); return Count - 1; }
    }

    public class DBObjectCollection : List<DBObject>
    {
        public new int Add(DBObject o) { base.Add(o); return Count - 1; }
    }

    public delegate void ObjectEventHandler(object sender, ObjectEventArgs e);

    public class ObjectEventArgs : EventArgs
    {
        public ObjectEventArgs(DBObject obj) { DBObject = obj; }
        public DBObject DBObject { get; }
    }

    public class DBObject : IDisposable
    {
        internal long handle;
        internal bool writeOpen;
        private ResultBuffer xdata;
        public Database Database { get; internal set; }
        public ObjectId ObjectId => handle == 0 ? ObjectId.Null : new ObjectId(Database, handle);
        public ObjectId Id => ObjectId;
        public Handle Handle => new Handle(handle);
        public ObjectId OwnerId { get; internal set; }
        public bool IsErased { get; private set; }
        public bool IsNewObject => handle == 0;
        public bool IsWriteEnabled => handle == 0 || writeOpen;
        /// <summary>
        /// Always true in this stub, whereas AutoCAD reports whether the object is currently open.
        /// </summary>
        public bool IsReadEnabled => true;
        public bool IsModified => writeOpen;
        public static bool operator ==(DBObject a, DBObject b) => ReferenceEquals(a, b);
        public static bool operator !=(DBObject a, DBObject b) => !ReferenceEquals(a, b);
        public override bool Equals(object o) => ReferenceEquals(this, o);
        public override int GetHashCode() => base.GetHashCode();
        public ObjectId ExtensionDictionary { get; private set; }

        public void Erase() => Erase(true);
        public virtual void Erase(bool erasing)
        {
            CheckWrite();
            EraseOwned(erasing);
        }
        // an object's sub-objects and its extension dictionary with its entries go with it
        void EraseOwned(bool erasing)
        {
            IsErased = erasing;
            foreach (var sub in SubObjects) sub.IsErased = erasing;
            if (this is DBDictionary dict) foreach (var e in dict) e.Value.Target?.EraseOwned(erasing);
            ExtensionDictionary.Target?.EraseOwned(erasing);
        }
        // open/close style: closing an object opened for write outside any transaction notifies ObjectModified
        public void Close()
        {
            if (Database == null || Database.TransactionManager.TopTransaction != null) return;
            bool notify = writeOpen && !IsErased;
            writeOpen = false;
            if (notify) Database.RaiseModified(this);
        }
        // a resident object is closed; one outside a database holds nothing to free
        public void Dispose() { if (handle != 0) Close(); }
        public void UpgradeOpen()
        {
            if (handle != 0 && !writeOpen) { writeOpen = true; Database?.NoteWrite(this); }
        }
        internal void CheckWrite()
        {
            if (!IsWriteEnabled) throw Err.Fail(Runtime.ErrorStatus.NotOpenForWrite);
        }

        public void CreateExtensionDictionary()
        {
            if (!ExtensionDictionary.IsNull && !ExtensionDictionary.IsErased) return;
            if (Database == null) throw Err.Fail(Runtime.ErrorStatus.NoDatabase);
            var d = new DBDictionary { OwnerId = ObjectId };
            ExtensionDictionary = Database.AddDBObject(d);
        }
        public ResultBuffer XData
        {
            get => xdata == null ? null : new ResultBuffer(xdata.AsArray());
            set
            {
                CheckWrite();
                // replaces the data of each application named in value, keeps the others
                var groups = Split(xdata);
                foreach (var g in Split(value)) groups[(string)g.Value[0].Value] = g.Value.Count > 1 ? g.Value : null;
                var all = groups.Values.Where(v => v != null).SelectMany(v => v).ToArray();
                xdata = all.Length == 0 ? null : new ResultBuffer(all);
            }
        }
        private static Dictionary<string, List<TypedValue>> Split(ResultBuffer rb)
        {
            var res = new Dictionary<string, List<TypedValue>>(StringComparer.OrdinalIgnoreCase);
            List<TypedValue> cur = null;
            if (rb != null)
                foreach (var tv in rb)
                {
                    if (tv.TypeCode == (short)DxfCode.ExtendedDataRegAppName) res[(string)tv.Value] = cur = new List<TypedValue>();
                    if (cur != null) cur.Add(tv);
                }
            return res;
        }

        public virtual object AcadObject => Interop.Common.AcadObject.Wrap(this);
        public virtual string Describe() => "";
        internal virtual void Forget(ObjectId child) { }
        internal virtual IEnumerable<DBObject> SubObjects => Enumerable.Empty<DBObject>();
    }

    public class Database
    {
        private readonly SortedDictionary<long, DBObject> objects = new SortedDictionary<long, DBObject>();
        private long nextHandle = 1;
        private readonly HashSet<DBObject> modified = new HashSet<DBObject>();
        private static readonly List<Database> all = new List<Database>();
        internal readonly int index;
        internal static Database ByIndex(int i) { lock (all) return i > 0 && i <= all.Count ? all[i - 1] : null; }

        /// <summary>
        /// noDocument is ignored in this stub. The default drawing here has only these tables and
        /// the named objects dictionary, while AutoCAD's also holds others, such as dimension
        /// styles, views and viewports, which have no id properties here.
        /// </summary>
        public Database(bool buildDefaultDrawing, bool noDocument)
        {
            TransactionManager = new TransactionManager(this);
            lock (all) { all.Add(this); index = all.Count; }
            if (!buildDefaultDrawing) return;
            var bt = new BlockTable();
            BlockTableId = AddDBObject(bt);
            bt.Add(new BlockTableRecord { Name = BlockTableRecord.ModelSpace });
            bt.Add(new BlockTableRecord { Name = BlockTableRecord.PaperSpace });
            var lt = new LayerTable();
            LayerTableId = AddDBObject(lt);
            var lineTypes = new LinetypeTable();
            LinetypeTableId = AddDBObject(lineTypes);
            foreach (var n in new[] { "ByBlock", "ByLayer", "Continuous" }) lineTypes.Add(new LinetypeTableRecord { Name = n });
            lt.Add(new LayerTableRecord { Name = "0", LinetypeObjectId = lineTypes["Continuous"] });
            var ts = new TextStyleTable();
            TextStyleTableId = AddDBObject(ts);
            ts.Add(new TextStyleTableRecord { Name = "Standard" });
            RegAppTableId = AddDBObject(new RegAppTable());
            NamedObjectsDictionaryId = AddDBObject(new DBDictionary());
        }

        public TransactionManager TransactionManager { get; }
        public ObjectId BlockTableId { get; }
        public ObjectId LayerTableId { get; }
        public ObjectId LinetypeTableId { get; }
        public ObjectId TextStyleTableId { get; }
        public ObjectId RegAppTableId { get; }
        public ObjectId NamedObjectsDictionaryId { get; }
        /// <summary>
        /// Always the model space record in this stub, even where AutoCAD would give paper space
        /// because a layout is current.
        /// </summary>
        public ObjectId CurrentSpaceId => ((BlockTable)Find(BlockTableId.Handle.Value))[BlockTableRecord.ModelSpace];
        public event ObjectEventHandler ObjectModified;

        public ObjectId AddDBObject(DBObject obj) => AddDBObject(obj, nextHandle);
        public ObjectId AddDBObject(DBObject obj, long handle)
        {
            if (obj.handle != 0) return obj.ObjectId;
            if (objects.ContainsKey(handle)) throw Err.Fail(Runtime.ErrorStatus.DuplicateKey);
            obj.Database = this;
            obj.handle = handle;
            obj.writeOpen = true;
            nextHandle = Math.Max(nextHandle, handle + 1);
            objects[obj.handle] = obj;
            TransactionManager.TopTransaction?.added.Add(obj);
            foreach (var sub in obj.SubObjects) { sub.OwnerId = obj.ObjectId; AddDBObject(sub); }
            return obj.ObjectId;
        }
        public IEnumerable<DBObject> AllObjects => objects.Values.Where(o => !o.IsErased).ToList();
        public DBObject GetObjectByHandle(long handle) => Find(handle);
        public bool TryGetObjectId(Handle objHandle, out ObjectId id)
        {
            id = objects.ContainsKey(objHandle.Value) ? new ObjectId(this, objHandle.Value) : ObjectId.Null;
            return !id.IsNull;
        }
        internal DBObject Find(long handle) => objects.TryGetValue(handle, out var o) ? o : null;

        internal DBObject Open(ObjectId id, OpenMode mode, bool openErased, Transaction tr)
        {
            var o = id.Database == this ? Find(id.Handle.Value) : null;
            if (o == null) throw Err.Fail(id.IsNull ? Runtime.ErrorStatus.NullObjectId : Runtime.ErrorStatus.InvalidObjectId);
            if (o.IsErased && !openErased) throw Err.Fail(Runtime.ErrorStatus.WasErased);
            if (mode == OpenMode.ForWrite) { o.writeOpen = true; NoteWrite(o); }
            return o;
        }
        internal void NoteWrite(DBObject o)
        {
            if (TransactionManager.TopTransaction != null) modified.Add(o);
        }
        internal void Remove(DBObject o)
        {
            objects.Remove(o.handle);
            if (o.OwnerId.Target is DBObject owner) owner.Forget(o.ObjectId);
            o.handle = 0;
            o.Database = null;
        }
        internal void EndOuter(bool committed, HashSet<DBObject> addedEver)
        {
            var changed = modified.ToList();
            modified.Clear();
            if (committed)
                foreach (var o in changed)
                    if (o.handle != 0 && !o.IsErased && !addedEver.Contains(o)) RaiseModified(o);
            modified.Clear();
            foreach (var o in objects.Values) o.writeOpen = false;
        }
        internal void RaiseModified(DBObject o) => ObjectModified?.Invoke(this, new ObjectEventArgs(o));
        public Handle Handseed { get => new Handle(nextHandle); set => nextHandle = Math.Max(nextHandle, value.Value); }
    }

    public static class HostApplicationServices
    {
        public static Database WorkingDatabase { get; set; }
    }

    public class Transaction : IDisposable
    {
        internal readonly List<DBObject> added = new List<DBObject>();
        private readonly TransactionManager tm;
        private bool done;
        internal Transaction(TransactionManager tm) { this.tm = tm; }
        public DBObject GetObject(ObjectId id, OpenMode mode) => GetObject(id, mode, false);
        public DBObject GetObject(ObjectId id, OpenMode mode, bool openErased) => tm.Database.Open(id, mode, openErased, this);
        public void AddNewlyCreatedDBObject(DBObject obj, bool add)
        {
            if (add) { if (obj.handle == 0) tm.Database.AddDBObject(obj); }
            else if (obj.handle != 0) tm.Database.Remove(obj);
        }
        public void Commit() { if (!done) { done = true; tm.End(this, true); } }
        /// <summary>
        /// Abort only removes the objects this transaction added, and changes made to objects that
        /// already existed stay. AutoCAD instead rolls back every change made in the transaction.
        /// </summary>
        public void Abort()
        {
            if (done) return;
            done = true;
            for (int i = added.Count - 1; i >= 0; i--) if (added[i].handle != 0) tm.Database.Remove(added[i]);
            tm.End(this, false);
        }
        public void Dispose() { if (!done) Abort(); }
    }

    public class TransactionManager
    {
        private readonly List<Transaction> stack = new List<Transaction>();
        private readonly HashSet<DBObject> addedEver = new HashSet<DBObject>();
        internal TransactionManager(Database db) { Database = db; }
        internal Database Database { get; }
        public Transaction TopTransaction => stack.Count == 0 ? null : stack[stack.Count - 1];
        public int NumberOfActiveTransactions => stack.Count;
        public Transaction StartTransaction() { var t = new Transaction(this); stack.Add(t); return t; }
        public void AddNewlyCreatedDBObject(DBObject obj, bool add)
        {
            if (TopTransaction == null) throw Err.Fail(Runtime.ErrorStatus.NoActiveTransactions);
            TopTransaction.AddNewlyCreatedDBObject(obj, add);
        }
        internal void End(Transaction t, bool committed)
        {
            int i = stack.LastIndexOf(t);
            if (i < 0) return;
            if (committed) foreach (var o in t.added) addedEver.Add(o);
            if (i == 0)
            {
                // as in AutoCAD, the outer commit's notifications see the transaction still active
                var added = new HashSet<DBObject>(addedEver);
                addedEver.Clear();
                Database.EndOuter(committed, added);
                stack.Clear();
                return;
            }
            // transactions started inside t end with it
            stack.RemoveRange(i, stack.Count - i);
            if (committed) stack[stack.Count - 1].added.AddRange(t.added);
        }
    }
}
