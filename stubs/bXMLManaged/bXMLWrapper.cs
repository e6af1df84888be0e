// Stand-in of the bXMLManaged library: a small binary-XML tree (tag ids, attributes, text and reals) written to and read from its own binary form, or written as plain XML.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.IO.Compression;
using System.Text;
using System.Xml;

namespace bXMLManaged
{
    /// <summary>
    /// One file and its element tree. Elements are handed out as IntPtr handles (never IntPtr.Zero);
    /// every read call on IntPtr.Zero gives an empty value. The binary form keeps tag ids, not names,
    /// so the tag table may be registered before writing or after reading.
    /// </summary>
    public class bXMLWrapper
    {
        private const string Magic = "BXML";
        private const int Version = 1;

        private enum Kind : byte { None, Text, Reals, Int, Bool }

        private class Value
        {
            public Kind Kind;
            public string Text;
            public double[] Reals;
            public int Int;
            public bool Bool;

            public override string ToString()
            {
                switch (Kind)
                {
                    case Kind.Text: return Text;
                    case Kind.Reals:
                        string[] parts = new string[Reals.Length];
                        for (int i = 0; i < Reals.Length; i++)
                            parts[i] = Reals[i].ToString("R", CultureInfo.InvariantCulture);
                        return string.Join(" ", parts);
                    case Kind.Int: return Int.ToString(CultureInfo.InvariantCulture);
                    case Kind.Bool: return Bool ? "true" : "false";
                    default: return null;
                }
            }

            public double GetReal(int index)
            {
                switch (Kind)
                {
                    case Kind.Reals: return index >= 0 && index < Reals.Length ? Reals[index] : 0.0;
                    case Kind.Int: return index == 0 ? Int : 0.0;
                    case Kind.Bool: return index == 0 && Bool ? 1.0 : 0.0;
                    case Kind.Text:
                        string[] parts = (Text ?? "").Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
                        double d;
                        return index >= 0 && index < parts.Length && double.TryParse(parts[index], NumberStyles.Float, CultureInfo.InvariantCulture, out d) ? d : 0.0;
                    default: return 0.0;
                }
            }
        }

        private class Attribute
        {
            public int TagId = -1;      // attribute named by a tag id
            public string Key;          // or by a literal name (SetAttribute)
            public Value Value;
        }

        private class Node
        {
            public int TagId;
            public bool Compressed;
            public List<Attribute> Attributes = new List<Attribute>();
            public Value Data = new Value();
            public List<IntPtr> Children = new List<IntPtr>();
        }

        private readonly string path;
        private readonly Dictionary<int, string> tags = new Dictionary<int, string>();
        private readonly List<Node> nodes = new List<Node>();
        private IntPtr root = IntPtr.Zero;

        public bXMLWrapper(string path, int tagCount)
        {
            this.path = path;
        }

        public void AddTag(int tagId, string name)
        {
            tags[tagId] = name;
        }

        // ---- write side ----

        public IntPtr AddRootElement(int tagId)
        {
            nodes.Clear();
            root = NewNode(tagId);
            return root;
        }

        public IntPtr AddRootElement(uint tagId)
        {
            return AddRootElement((int)tagId);
        }

        public IntPtr AddChildElement(IntPtr parent, int tagId)
        {
            Node p = Get(parent);
            if (p == null)
                return IntPtr.Zero;
            IntPtr child = NewNode(tagId);
            p.Children.Add(child);
            return child;
        }

        public IntPtr AddChildElement(IntPtr parent, uint tagId)
        {
            return AddChildElement(parent, (int)tagId);
        }

        public void SetText(IntPtr element, string text)
        {
            SetData(element, new Value { Kind = Kind.Text, Text = text });
        }

        public void SetReal(IntPtr element, double value)
        {
            SetData(element, new Value { Kind = Kind.Reals, Reals = new[] { value } });
        }

        public unsafe void SetRealArray(IntPtr element, double* values, int count)
        {
            double[] reals = new double[count];
            for (int i = 0; i < count; i++)
                reals[i] = values[i];
            SetData(element, new Value { Kind = Kind.Reals, Reals = reals });
        }

        public void SetInt(IntPtr element, int value)
        {
            SetData(element, new Value { Kind = Kind.Int, Int = value });
        }

        public void SetBool(IntPtr element, bool value)
        {
            SetData(element, new Value { Kind = Kind.Bool, Bool = value });
        }

        public void SetTextAttribute(IntPtr element, int tagId, string text)
        {
            SetAttr(element, tagId, null, new Value { Kind = Kind.Text, Text = text });
        }

        public void SetTextAttribute(IntPtr element, uint tagId, string text)
        {
            SetTextAttribute(element, (int)tagId, text);
        }

        public void SetRealAttribute(IntPtr element, int tagId, double value)
        {
            SetAttr(element, tagId, null, new Value { Kind = Kind.Reals, Reals = new[] { value } });
        }

        public void SetAttribute(IntPtr element, string key, string text)
        {
            SetAttr(element, -1, key, new Value { Kind = Kind.Text, Text = text });
        }

        /// <summary>
        /// Marks a finished element: its subtree is stored deflated in the binary file.
        /// </summary>
        public void bXMLElement_Compress(IntPtr element)
        {
            Node n = Get(element);
            if (n != null)
                n.Compressed = true;
        }

        public void bXMLFile_WriteBinary()
        {
            using (BinaryWriter w = new BinaryWriter(File.Create(path), Encoding.UTF8))
            {
                w.Write(Encoding.ASCII.GetBytes(Magic));
                w.Write(Version);
                w.Write(root != IntPtr.Zero);
                if (root != IntPtr.Zero)
                    WriteNode(w, root);
            }
        }

        /// <summary>
        /// Writes the tree as indented plain XML; element and attribute names come from the tag table.
        /// </summary>
        public void bXMLFile_WriteXML()
        {
            XmlWriterSettings settings = new XmlWriterSettings { Indent = true, Encoding = new UTF8Encoding(false) };
            using (XmlWriter w = XmlWriter.Create(path, settings))
            {
                w.WriteStartDocument();
                if (root != IntPtr.Zero)
                    WriteXmlNode(w, Get(root));
                w.WriteEndDocument();
            }
        }

        // ---- read side ----

        /// <summary>
        /// Reads the whole file. A missing or 0-byte file reads as a tree without root.
        /// </summary>
        public bool bXMLFile_ReadBinary()
        {
            nodes.Clear();
            root = IntPtr.Zero;
            if (!File.Exists(path) || new FileInfo(path).Length == 0)
                return false;
            using (BinaryReader r = new BinaryReader(File.OpenRead(path), Encoding.UTF8))
            {
                if (Encoding.ASCII.GetString(r.ReadBytes(4)) != Magic || r.ReadInt32() != Version)
                    throw new InvalidDataException("Not a binary XML file: " + path);
                if (r.ReadBoolean())
                    root = ReadNode(r);
            }
            return root != IntPtr.Zero;
        }

        public IntPtr RootElement()
        {
            return root;
        }

        public IntPtr GetChildByTag(IntPtr element, int tagId)
        {
            Node n = Get(element);
            if (n != null)
                foreach (IntPtr child in n.Children)
                    if (Get(child).TagId == tagId)
                        return child;
            return IntPtr.Zero;
        }

        public int ChildCount(IntPtr element)
        {
            Node n = Get(element);
            return n == null ? 0 : n.Children.Count;
        }

        public IntPtr GetChildByIndex(IntPtr element, int index)
        {
            Node n = Get(element);
            return n == null || index < 0 || index >= n.Children.Count ? IntPtr.Zero : n.Children[index];
        }

        /// <summary>
        /// The whole file is in memory once read, so locking an element has nothing to load.
        /// </summary>
        public void Lock(IntPtr element)
        {
        }

        public void Unlock(IntPtr element, bool modified)
        {
        }

        public string GetTextData(IntPtr element)
        {
            Node n = Get(element);
            return n == null ? null : n.Data.ToString();
        }

        public double GetRealData(IntPtr element)
        {
            return GetRealData(element, 0);
        }

        public double GetRealData(IntPtr element, int index)
        {
            Node n = Get(element);
            return n == null ? 0.0 : n.Data.GetReal(index);
        }

        public string GetTextAttribute(IntPtr element, int tagId)
        {
            Attribute a = FindAttr(Get(element), tagId, null);
            return a == null ? null : a.Value.ToString();
        }

        /// <summary>
        /// NaN when the attribute is absent or holds no number.
        /// </summary>
        public double GetRealAttribute(IntPtr element, int tagId)
        {
            Attribute a = FindAttr(Get(element), tagId, null);
            if (a == null)
                return double.NaN;
            if (a.Value.Kind == Kind.Reals)
                return a.Value.Reals[0];
            double d;
            return double.TryParse(a.Value.Text, NumberStyles.Float, CultureInfo.InvariantCulture, out d) ? d : double.NaN;
        }

        // ---- helpers ----

        private IntPtr NewNode(int tagId)
        {
            nodes.Add(new Node { TagId = tagId });
            return new IntPtr(nodes.Count);
        }

        private Node Get(IntPtr handle)
        {
            long i = handle.ToInt64();
            return i > 0 && i <= nodes.Count ? nodes[(int)(i - 1)] : null;
        }

        private void SetData(IntPtr element, Value value)
        {
            Node n = Get(element);
            if (n != null)
                n.Data = value;
        }

        private static Attribute FindAttr(Node n, int tagId, string key)
        {
            if (n != null)
                foreach (Attribute a in n.Attributes)
                    if (key == null ? a.Key == null && a.TagId == tagId : a.Key == key)
                        return a;
            return null;
        }

        private void SetAttr(IntPtr element, int tagId, string key, Value value)
        {
            Node n = Get(element);
            if (n == null)
                return;
            Attribute a = FindAttr(n, tagId, key);
            if (a == null)
                n.Attributes.Add(a = new Attribute { TagId = tagId, Key = key });
            a.Value = value;
        }

        private string TagName(int tagId)
        {
            string name;
            return tags.TryGetValue(tagId, out name) ? name : "tag" + tagId.ToString(CultureInfo.InvariantCulture);
        }

        private static void WriteValue(BinaryWriter w, Value v)
        {
            w.Write((byte)v.Kind);
            switch (v.Kind)
            {
                case Kind.Text: w.Write(v.Text ?? ""); break;
                case Kind.Reals:
                    w.Write(v.Reals.Length);
                    foreach (double d in v.Reals)
                        w.Write(d);
                    break;
                case Kind.Int: w.Write(v.Int); break;
                case Kind.Bool: w.Write(v.Bool); break;
            }
        }

        private static Value ReadValue(BinaryReader r)
        {
            Value v = new Value { Kind = (Kind)r.ReadByte() };
            switch (v.Kind)
            {
                case Kind.Text: v.Text = r.ReadString(); break;
                case Kind.Reals:
                    v.Reals = new double[r.ReadInt32()];
                    for (int i = 0; i < v.Reals.Length; i++)
                        v.Reals[i] = r.ReadDouble();
                    break;
                case Kind.Int: v.Int = r.ReadInt32(); break;
                case Kind.Bool: v.Bool = r.ReadBoolean(); break;
            }
            return v;
        }

        private void WriteNode(BinaryWriter w, IntPtr handle)
        {
            Node n = Get(handle);
            w.Write(n.TagId);
            w.Write(n.Compressed);
            if (!n.Compressed)
            {
                WriteBody(w, n);
                return;
            }
            MemoryStream packed = new MemoryStream();
            using (DeflateStream z = new DeflateStream(packed, CompressionMode.Compress, true))
            using (BinaryWriter zw = new BinaryWriter(z, Encoding.UTF8))
                WriteBody(zw, n);
            w.Write((int)packed.Length);
            w.Write(packed.ToArray());
        }

        private void WriteBody(BinaryWriter w, Node n)
        {
            w.Write(n.Attributes.Count);
            foreach (Attribute a in n.Attributes)
            {
                w.Write(a.Key != null);
                if (a.Key != null)
                    w.Write(a.Key);
                else
                    w.Write(a.TagId);
                WriteValue(w, a.Value);
            }
            WriteValue(w, n.Data);
            w.Write(n.Children.Count);
            foreach (IntPtr child in n.Children)
                WriteNode(w, child);
        }

        private IntPtr ReadNode(BinaryReader r)
        {
            IntPtr handle = NewNode(r.ReadInt32());
            Node n = Get(handle);
            if (!r.ReadBoolean())
            {
                ReadBody(r, n);
                return handle;
            }
            n.Compressed = true;
            byte[] packed = r.ReadBytes(r.ReadInt32());
            using (DeflateStream z = new DeflateStream(new MemoryStream(packed), CompressionMode.Decompress))
            using (BinaryReader zr = new BinaryReader(z, Encoding.UTF8))
                ReadBody(zr, n);
            return handle;
        }

        private void ReadBody(BinaryReader r, Node n)
        {
            int attrCount = r.ReadInt32();
            for (int i = 0; i < attrCount; i++)
            {
                Attribute a = new Attribute();
                if (r.ReadBoolean())
                    a.Key = r.ReadString();
                else
                    a.TagId = r.ReadInt32();
                a.Value = ReadValue(r);
                n.Attributes.Add(a);
            }
            n.Data = ReadValue(r);
            int childCount = r.ReadInt32();
            for (int i = 0; i < childCount; i++)
                n.Children.Add(ReadNode(r));
        }

        private void WriteXmlNode(XmlWriter w, Node n)
        {
            w.WriteStartElement(TagName(n.TagId));
            foreach (Attribute a in n.Attributes)
                w.WriteAttributeString(a.Key ?? TagName(a.TagId), a.Value.ToString() ?? "");
            string text = n.Data.ToString();
            if (text != null)
                w.WriteString(text);
            foreach (IntPtr child in n.Children)
                WriteXmlNode(w, Get(child));
            w.WriteEndElement();
        }
    }
}
