// Stand-in of the CAD host's drawing database: object ids, objects, transactions and the block table.
using System;
using System.Collections;
using System.Collections.Generic;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public enum OpenMode
    {
        ForRead,
        ForWrite
    }

    public enum DxfCode
    {
        Start = 0
    }

    public struct ObjectId
    {
        internal ObjectId(long handle) { Handle = handle; }
        internal long Handle { get; }
        public bool IsNull { get { return Handle == 0; } }

        public override string ToString()
        {
            return "(" + Handle + ")";
        }
    }

    public struct TypedValue
    {
        public TypedValue(int typeCode, object value) { TypeCode = typeCode; Value = value; }
        public int TypeCode { get; }
        public object Value { get; }
    }

    public class DBObject
    {
        public ObjectId ObjectId { get; internal set; }

        /// <summary>The DXF class name that selection filters match.</summary>
        internal string DxfName { get; set; }
    }

    public class Entity : DBObject
    {
        public HyperLinkCollection Hyperlinks { get; } = new HyperLinkCollection();
    }

    public class HyperLink
    {
        public string DisplayString { get; set; }
    }

    public class HyperLinkCollection : IEnumerable<HyperLink>
    {
        private readonly List<HyperLink> links = new List<HyperLink>();
        public int Count { get { return links.Count; } }
        /// <summary>
        /// Add is internal here, so only the host can add links, unlike AutoCAD, where
        /// HyperLinkCollection.Add is public.
        /// </summary>
        internal void Add(HyperLink link) { links.Add(link); }
        public IEnumerator<HyperLink> GetEnumerator() { return links.GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return links.GetEnumerator(); }
    }

    public class BlockTableRecord : DBObject
    {
        public const string ModelSpace = "*Model_Space";
    }

    public class BlockTable : DBObject
    {
        internal readonly Dictionary<string, ObjectId> Records = new Dictionary<string, ObjectId>(StringComparer.OrdinalIgnoreCase);
        /// <summary>
        /// A missing name throws KeyNotFoundException here, while AutoCAD throws its own runtime
        /// exception.
        /// </summary>
        public ObjectId this[string name] { get { return Records[name]; } }
    }

    /// <summary>
    /// The objects of one drawing, by id. Entities are kept in drawing order for selection.
    /// </summary>
    public class Database
    {
        private readonly Dictionary<long, DBObject> objects = new Dictionary<long, DBObject>();
        private long nextHandle = 1;

        public Database()
        {
            TransactionManager = new TransactionManager(this);
            BlockTable table = new BlockTable();
            BlockTableId = Add(table);
            table.Records[BlockTableRecord.ModelSpace] = Add(new BlockTableRecord());
        }

        public TransactionManager TransactionManager { get; }
        public ObjectId BlockTableId { get; }
        internal List<Entity> Entities { get; } = new List<Entity>();

        internal ObjectId Add(DBObject obj)
        {
            obj.ObjectId = new ObjectId(nextHandle++);
            objects[obj.ObjectId.Handle] = obj;
            if (obj is Entity)
                Entities.Add((Entity)obj);
            return obj.ObjectId;
        }

        internal DBObject Get(ObjectId id)
        {
            DBObject obj;
            if (!objects.TryGetValue(id.Handle, out obj))
                throw new InvalidOperationException("No object with id " + id);
            return obj;
        }
    }

    public class TransactionManager
    {
        private readonly Database database;
        internal TransactionManager(Database database) { this.database = database; }

        public Transaction StartTransaction()
        {
            return new Transaction();
        }

        /// <summary>
        /// The mode is ignored and no transaction has to be started here, unlike AutoCAD, where
        /// GetObject opens the object for read or write inside the top transaction and throws when
        /// none is active.
        /// </summary>
        public DBObject GetObject(ObjectId id, OpenMode mode)
        {
            return database.Get(id);
        }

        public DBObject GetObject(ObjectId id, OpenMode mode, bool openErased)
        {
            return database.Get(id);
        }
    }

    /// <summary>
    /// The stand-in drawing is only read, so there is nothing to commit or roll back.
    /// </summary>
    public class Transaction : IDisposable
    {
        public void Abort()
        {
        }

        public void Dispose()
        {
        }
    }
}
