// Stand-in for the MxDraw CAD control's COM library (MxDrawXLib): the in-memory drawing database, its
// symbol tables, block records, iterators, named-object dictionary and xrecords.
using System;
using System.Collections.Generic;
using System.Linq;

namespace MxDrawXLib
{
    public partial class MxDrawDatabaseClass
    {
        internal static MxDrawDatabaseClass Current;
        internal _DMxDrawXEvents Events;
        internal MxDrawResbuf EventRet; // what a handler returned through the control's SetEventRetEx
        internal readonly Dictionary<long, MxDrawMcDbObjectClass> Objs = new Dictionary<long, MxDrawMcDbObjectClass>();
        internal long NextId = 0x20;
        internal MxDrawLayerTableClass Layers; internal MxDrawBlockTableClass Blocks; internal MxDrawLinetypeTableClass Linetypes;
        internal MxDrawTextStyleTableClass TextStyles; internal MxDrawDimStyleTableClass DimStyles; internal MxDrawDictionaryClass Named;
        internal readonly UndoLog Undo;
        internal string FileName = "";
        internal event Action<MxDrawMcDbObjectClass, bool> Modified;
        public MxDrawDatabaseClass() { Undo = new UndoLog(this); Init(); }
        internal void Init()
        {
            Objs.Clear(); NextId = 0x20;
            Layers = Reg(new MxDrawLayerTableClass()); Blocks = Reg(new MxDrawBlockTableClass()); Linetypes = Reg(new MxDrawLinetypeTableClass());
            TextStyles = Reg(new MxDrawTextStyleTableClass()); DimStyles = Reg(new MxDrawDimStyleTableClass()); Named = Reg(new MxDrawDictionaryClass());
            Layers.Add("0"); Blocks.Add("*Model_Space"); Linetypes.Add("Continuous"); TextStyles.Add("Standard"); DimStyles.Add("Standard");
            CurrentlyLayerName = "0"; CurrentlyLineTypeName = "ByLayer"; LinetypeScale = 1;
        }
        internal T Reg<T>(T o) where T : MxDrawMcDbObjectClass { o.Db = this; o.Erased = false; if (o.Id == 0 || Objs.ContainsKey(o.Id) && Objs[o.Id] != o) o.Id = NextId++; else NextId = Math.Max(NextId, o.Id + 1); Objs[o.Id] = o; return o; }
        internal void Changed(MxDrawMcDbObjectClass o, bool erased) => Modified?.Invoke(o, erased);
        public string CurrentlyLayerName { get; set; }
        public string CurrentlyLineTypeName { get; set; }
        public string CurrentlyTextStyle { get; set; } = "Standard";
        public double LinetypeScale { get; set; }
        public MxDrawLayerTable GetLayerTable() => Layers;
        public MxDrawBlockTable GetBlockTable() => Blocks;
        public MxDrawLinetypeTable GetLinetypeTable() => Linetypes;
        public MxDrawTextStyleTable GetTextStyleTable() => TextStyles;
        public MxDrawDimStyleTable GetDimStyleTable() => DimStyles;
        public MxDrawDictionary GetNamedObjectsDictionary() => Named;
        public MxDrawBlockTableRecord CurrentSpace() => Blocks.GetAt("*Model_Space", false);
        public MxDrawMcDbObject ObjectIdToObject(long id) => Objs.TryGetValue(id, out var o) && !o.Erased ? o : null;
        public MxDrawMcDbObject HandleToObject(string handle) { try { return ObjectIdToObject(Convert.ToInt64(handle, 16)); } catch (FormatException) { return null; } catch (ArgumentException) { return null; } }
        internal Dictionary<string, MxDrawResbuf> props = new Dictionary<string, MxDrawResbuf>(StringComparer.OrdinalIgnoreCase);
        public MxDrawResbuf GetProp(string name)
        {
            if (props.TryGetValue(name, out var r)) return r;
            if (name != "getMaxDrawOrder" && name != "getMinDrawOrder") return null;
            var orders = Objs.Values.OfType<MxDrawEntityClass>().Where(e => !e.Erased && e.Owner != null).Select(e => e.DrawOrder).DefaultIfEmpty(0);
            var res = new MxDrawResbufClass(); res.AddLong(name == "getMaxDrawOrder" ? orders.Max() : orders.Min()); return res;
        }
        public void SetProp(string name, MxDrawResbuf val) => props[name] = val;
        public bool ReadDwgFile(string path, string password = "") { if (!System.IO.File.Exists(path)) return false; using (var s = System.IO.File.OpenRead(path)) DrawingFile.Read(this, s); FileName = path; return true; }
        public bool SaveAs(string path = null, int version = 0) { path = string.IsNullOrEmpty(path) ? FileName : path; if (string.IsNullOrEmpty(path)) return false; using (var s = System.IO.File.Create(path)) DrawingFile.Write(this, s); FileName = path; return true; }
        // Copies the model space of another drawing in as a block named blockName (or into model space when empty).
        public long Insert(MxDrawDatabase source, string blockName = "", MxDrawPoint basePt = null)
        {
            var src = (MxDrawDatabaseClass)source; var target = string.IsNullOrEmpty(blockName) ? (MxDrawBlockTableRecordClass)CurrentSpace() : (MxDrawBlockTableRecordClass)Blocks.Add(blockName);
            foreach (MxDrawDimStyleTableRecordClass d in src.DimStyles.Live())
                if (!DimStyles.Has(d.Name)) { var n = (MxDrawDimStyleTableRecordClass)DimStyles.Add(d.Name); foreach (var v in d.Vars) n.Vars[v.Key] = v.Value; }
            foreach (var e in ((MxDrawBlockTableRecordClass)src.CurrentSpace()).Entities()) { if (e is MxDrawBlockReferenceClass br && !string.IsNullOrEmpty(br.block)) CopyBlock(src, br.block); target.AddEntity((MxDrawEntity)e.Clone()); }
            return target.Id;
        }
        internal void CopyBlock(MxDrawDatabaseClass src, string name)
        {
            if (Blocks.Has(name) || !src.Blocks.Has(name)) return;
            var from = (MxDrawBlockTableRecordClass)src.Blocks.GetAt(name, false); var to = (MxDrawBlockTableRecordClass)Blocks.Add(name); to.origin = G.P(from.origin);
            foreach (var e in from.Entities()) { if (e is MxDrawBlockReferenceClass br) CopyBlock(src, br.block); to.AddEntity((MxDrawEntity)e.Clone()); }
        }
        // Writes the entities of ids (or objects) into a new drawing with basePt as origin.
        public MxDrawDatabase Wblock(MxDrawResbuf ids, MxDrawPoint basePt)
        {
            var db = new MxDrawDatabaseClass(); var ms = (MxDrawBlockTableRecordClass)db.CurrentSpace(); var m = new MxDrawMatrix3dClass();
            if (basePt != null) m.Translation(new MxDrawVector3dClass(-basePt.x, -basePt.y, -basePt.z));
            foreach (var kv in ((MxDrawResbufClass)ids).L)
            {
                var e = kv.Value as MxDrawEntityClass ?? (kv.Value is long id ? ObjectIdToObject(id) as MxDrawEntityClass : null); if (e == null) continue;
                if (e is MxDrawBlockReferenceClass br) db.CopyBlock(this, br.block);
                if (!db.Layers.Has(e.Layer)) db.Layers.Add(e.Layer);
                var c = (MxDrawEntityClass)e.Clone(); c.Xf(m); ms.AddEntity(c);
            }
            return db;
        }
        // The control takes a database by this number (CallEx "MxDrawInsertDwg"/"Mx_Marge").
        internal static readonly Dictionary<long, MxDrawDatabaseClass> Live = new Dictionary<long, MxDrawDatabaseClass>();
        long ptr;
        public long InteriorPoint { get { if (ptr == 0) { ptr = 0x7000000 + Live.Count + 1; Live[ptr] = this; } return ptr; } }
    }

    public partial class MxDrawSymbolTableRecordClass
    {
        string name = "";
        // An entity refers to its layer record: renaming a layer renames it on the entities of its drawing.
        public string Name
        {
            get => name;
            set
            {
                if (this is MxDrawLayerTableRecordClass && Db != null)
                    foreach (var e in Db.Objs.Values.OfType<MxDrawEntityClass>()) if (string.Equals(e.Layer, name, StringComparison.OrdinalIgnoreCase)) e.layer = value;
                name = value;
            }
        }
    }

    public partial class MxDrawSymbolTableClass
    {
        internal readonly List<MxDrawSymbolTableRecordClass> Recs = new List<MxDrawSymbolTableRecordClass>();
        internal virtual MxDrawSymbolTableRecordClass Make() => new MxDrawSymbolTableRecordClass();
        public bool Has(string name) => Recs.Any(r => !r.Erased && string.Equals(r.Name, name, StringComparison.OrdinalIgnoreCase));
        internal MxDrawSymbolTableRecordClass Get(string name, bool openErased = false) => Recs.FirstOrDefault(r => (openErased || !r.Erased) && string.Equals(r.Name, name, StringComparison.OrdinalIgnoreCase));
        internal MxDrawSymbolTableRecordClass AddRec(string name)
        {
            var r = Get(name); if (r != null) return r;
            r = Make(); r.Name = name; r.Owner = this; Db?.Reg(r); Db?.Undo.Added(r); Recs.Add(r); return r;
        }
        internal void Adopt(MxDrawSymbolTableRecordClass r) { r.Owner = this; Recs.Add(r); }
        internal List<object> Live() => Recs.Where(r => !r.Erased).ToList<object>();
        public int Count => Recs.Count(r => !r.Erased);
    }

    public partial class MxDrawSymbolTableIteratorClass
    {
        internal readonly List<object> Items; internal int Pos;
        public MxDrawSymbolTableIteratorClass() { Items = new List<object>(); }
        internal MxDrawSymbolTableIteratorClass(List<object> items) { Items = items; }
        public void Start(bool forward = true, bool skipErased = true) => Pos = 0;
        public bool Done() => Pos >= Items.Count;
        public void Step(bool forward = true, bool skipErased = true) => Pos++;
        internal object Cur => Done() ? null : Items[Pos];
    }

    public partial class MxDrawLayerTableRecordClass
    {
        internal MxDrawMcCmColorClass color = new MxDrawMcCmColorClass(7);
        public bool IsOff { get; set; }
        public bool IsFrozen { get; set; }
        public bool IsLocked { get; set; }
        public MxDrawMcCmColor Color { get => color; set { AssertWriteEnabled(); color = ((MxDrawMcCmColorClass)value).Dup(); } }
        public MCAD_LWEIGHT Lineweight { get; set; }
        public string LinetypeName { get; set; } = "Continuous";
    }


    public partial class MxDrawLinetypeTableRecordClass
    {
        public string Comments { get; set; } = "";
    }

    public partial class MxDrawTextStyleTableRecordClass
    {
        public string FileName { get; set; } = "";
        public double TextSize { get; set; }
        public double XScale { get; set; } = 1;
    }

    public partial class MxDrawDimStyleTableRecordClass
    {
        internal Dictionary<int, double> Vars = new Dictionary<int, double>();
        public void SetDimVarDouble(int code, double val) => Vars[code] = val;
        public void SetDimVarInt(int code, int val) => Vars[code] = val;
        public double GetDimVarDouble(int code) => Vars.TryGetValue(code, out var v) ? v : 0;
        public int GetDimVarInt(int code) => Vars.TryGetValue(code, out var v) ? (int)v : 0;
    }



    public partial class MxDrawBlockTableRecordClass
    {
        internal readonly List<long> Ids = new List<long>();
        internal MxDrawPoint origin = new MxDrawPointClass();
        public MxDrawPoint Origin { get => G.P(origin); set { AssertWriteEnabled(); origin = G.P(value); } }
        internal IEnumerable<MxDrawEntityClass> Entities() => Ids.Select(i => Db.ObjectIdToObject(i)).OfType<MxDrawEntityClass>().ToList();
        public MxDrawBlockTableRecordIterator NewIterator() => new MxDrawBlockTableRecordIteratorClass(Entities().ToList<object>());
        public long AddEntity(MxDrawEntity ent)
        {
            var e = (MxDrawEntityClass)ent; if (e.Db != null && e.Db != Db) e = (MxDrawEntityClass)e.Clone();
            if (e.Id != 0 && e.Db == Db && Ids.Contains(e.Id)) return e.Id;
            Db.Reg(e); e.Owner = this; foreach (var a in (e as MxDrawBlockReferenceClass)?.Attrs ?? new List<MxDrawAttributeClass>()) a.Db = Db;
            if (e.layer == null) e.layer = Db.CurrentlyLayerName;
            if (!Db.Layers.Has(e.Layer)) Db.Layers.Add(e.Layer);
            Ids.Add(e.Id); Db.Undo.Added(e); Db.Changed(e, false); return e.Id;
        }
        public long AddEntityEx(MxDrawEntity ent) => AddEntity(ent);
        T Put<T>(T e) where T : MxDrawEntityClass { AddEntity(e); return e; }
        public MxDrawLine AddLine(double x1, double y1, double x2, double y2) => Put(new MxDrawLineClass { StartPoint = new MxDrawPointClass(x1, y1), EndPoint = new MxDrawPointClass(x2, y2) });
        public MxDrawArc AddArc(double cx, double cy, double radius, double startAngle, double endAngle) => Put(new MxDrawArcClass { Center = new MxDrawPointClass(cx, cy), Radius = radius, StartAngle = startAngle, EndAngle = endAngle });
        public long AddCircle(double cx, double cy, double radius) => Put(new MxDrawCircleClass { Center = new MxDrawPointClass(cx, cy), Radius = radius }).Id;
        public long AddEllipse(double cx, double cy, double majorX, double majorY, double radiusRatio) => Put(new MxDrawEllipseClass { Center = new MxDrawPointClass(cx, cy), MajorAxis = new MxDrawVector3dClass(majorX, majorY), RadiusRatio = radiusRatio }).Id;
        public MxDrawBlockReference InsertBlock(double x, double y, string blockName, double scale, double angle)
        {
            if (!Db.Blocks.Has(blockName)) return null;
            var br = new MxDrawBlockReferenceClass { Position = new MxDrawPointClass(x, y), Rotation = angle, block = blockName };
            br.scale.sx = br.scale.sy = br.scale.sz = scale;
            foreach (var ad in ((MxDrawBlockTableRecordClass)Db.Blocks.GetAt(blockName)).Entities().OfType<MxDrawAttributeDefinitionClass>())
            { var a = (MxDrawAttributeClass)br.AppendAttribute(); a.TextString = ad.TextString; a.Tag = ad.Tag; a.Height = ad.Height; a.Position = ad.Position; a.Xf(br.Matrix()); }
            return Put(br);
        }
        public override void Erase() { foreach (var e in Entities()) e.Erase(); base.Erase(); }
        internal void SortByDrawOrder() { var s = Ids.Select((x, i) => (x, i, o: (Db.ObjectIdToObject(x) as MxDrawMcDbObjectClass)?.DrawOrder ?? 0)).OrderBy(t => t.o).ThenBy(t => t.i).Select(t => t.x).ToList(); Ids.Clear(); Ids.AddRange(s); }
        // Reading "CXML_<type>" creates a custom entity of that registered type here and answers its id.
        internal override MxDrawResbuf Computed(string name)
        {
            if (!name.StartsWith("CXML_", StringComparison.Ordinal) || Db == null) return null;
            var ce = new MxDrawCustomEntityClass { Guid = name.Substring(5) }; AddEntity(ce); var r = new MxDrawResbufClass(); r.Put(ce, 330); return r;
        }
    }

    public partial class MxDrawLayerTableClass
    {
        internal override MxDrawSymbolTableRecordClass Make() => new MxDrawLayerTableRecordClass();
        public MxDrawLayerTableRecord GetAt(string name, bool openErased = false) => (MxDrawLayerTableRecord)Get(name, openErased);
        public MxDrawLayerTableRecord Add(string name) => (MxDrawLayerTableRecord)AddRec(name);
        public MxDrawLayerTableIterator NewIterator() => new MxDrawLayerTableIteratorClass(Live());
    }

    public partial class MxDrawLayerTableIteratorClass
    {
        public MxDrawLayerTableIteratorClass() { }
        internal MxDrawLayerTableIteratorClass(List<object> items) : base(items) { }
        public MxDrawLayerTableRecord GetRecord() => (MxDrawLayerTableRecord)Cur;
    }

    public partial class MxDrawLinetypeTableClass
    {
        internal override MxDrawSymbolTableRecordClass Make() => new MxDrawLinetypeTableRecordClass();
        public MxDrawLinetypeTableRecord GetAt(string name, bool openErased = false) => (MxDrawLinetypeTableRecord)Get(name, openErased);
        public MxDrawLinetypeTableRecord Add(string name) => (MxDrawLinetypeTableRecord)AddRec(name);
    }

    public partial class MxDrawTextStyleTableClass
    {
        internal override MxDrawSymbolTableRecordClass Make() => new MxDrawTextStyleTableRecordClass();
        public MxDrawTextStyleTableRecord GetAt(string name, bool openErased = false) => (MxDrawTextStyleTableRecord)Get(name, openErased);
        public MxDrawTextStyleTableRecord Add(string name) => (MxDrawTextStyleTableRecord)AddRec(name);
    }

    public partial class MxDrawDimStyleTableClass
    {
        internal override MxDrawSymbolTableRecordClass Make() => new MxDrawDimStyleTableRecordClass();
        public MxDrawDimStyleTableRecord GetAt(string name, bool openErased = false) => (MxDrawDimStyleTableRecord)Get(name, openErased);
        public MxDrawDimStyleTableRecord Add(string name) => (MxDrawDimStyleTableRecord)AddRec(name);
    }

    public partial class MxDrawBlockTableClass
    {
        internal override MxDrawSymbolTableRecordClass Make() => new MxDrawBlockTableRecordClass();
        public MxDrawBlockTableRecord GetAt(string name, bool openErased = false) => (MxDrawBlockTableRecord)Get(name, openErased);
        public MxDrawBlockTableRecord Add(string name) => (MxDrawBlockTableRecord)AddRec(name);
        public MxDrawBlockTableIterator NewIterator() => new MxDrawBlockTableIteratorClass(Live());
    }

    public partial class MxDrawBlockTableIteratorClass
    {
        public MxDrawBlockTableIteratorClass() { }
        internal MxDrawBlockTableIteratorClass(List<object> items) : base(items) { }
        public MxDrawBlockTableRecord GetRecord() => (MxDrawBlockTableRecord)Cur;
    }

    public partial class MxDrawBlockTableRecordIteratorClass
    {
        public MxDrawBlockTableRecordIteratorClass() { }
        internal MxDrawBlockTableRecordIteratorClass(List<object> items) : base(items) { }
        public MxDrawEntity GetEntity() => (MxDrawEntity)Cur;
    }

    public partial class MxDrawXRecordClass
    {
        internal MxDrawResbufClass Data = new MxDrawResbufClass();
        public void SetXRecordData(MxDrawResbuf data) { AssertWriteEnabled(); Data = (MxDrawResbufClass)((MxDrawResbufClass)data).Copy(); }
        public MxDrawResbuf GetXRecordData() => Data.Copy();
        internal override void DeepCopy() { base.DeepCopy(); Data = (MxDrawResbufClass)Data.Copy(); }
    }

    public partial class MxDrawDictionaryClass
    {
        internal readonly Dictionary<string, MxDrawMcDbObjectClass> Items = new Dictionary<string, MxDrawMcDbObjectClass>(StringComparer.OrdinalIgnoreCase);
        public MxDrawMcDbObject GetAt(string name, bool openErased = false) => Items.TryGetValue(name, out var o) && (openErased || !o.Erased) ? o : null;
        public MxDrawXRecord AddXRecord(string name) { var x = GetAt(name) as MxDrawXRecordClass; return x ?? Put(name, new MxDrawXRecordClass()); }
        public MxDrawDictionary AddDictionary(string name) { var x = GetAt(name) as MxDrawDictionaryClass; return x ?? Put(name, new MxDrawDictionaryClass()); }
        T Put<T>(string name, T o) where T : MxDrawMcDbObjectClass { AssertWriteEnabled(); Db?.Reg(o); o.Owner = this; Items[name] = o; return o; }
        public bool Remove(string name) { AssertWriteEnabled(); if (!Items.TryGetValue(name, out var o)) return false; o.Erase(); return Items.Remove(name); }
        public int Count => Items.Count(i => !i.Value.Erased);
        public MxDrawDictionaryIterator NewIterator() => new MxDrawDictionaryIteratorClass(Items.Where(i => !i.Value.Erased).ToList());
    }

    public partial class MxDrawDictionaryIteratorClass
    {
        readonly List<KeyValuePair<string, MxDrawMcDbObjectClass>> items; int pos;
        public MxDrawDictionaryIteratorClass() { items = new List<KeyValuePair<string, MxDrawMcDbObjectClass>>(); }
        internal MxDrawDictionaryIteratorClass(List<KeyValuePair<string, MxDrawMcDbObjectClass>> l) { items = l; }
        public bool Done() => pos >= items.Count;
        public bool Step() => ++pos < items.Count;
        public string Name => Done() ? "" : items[pos].Key;
        public MxDrawMcDbObject GetObject() => Done() ? null : items[pos].Value;
        public long ObjectId => Done() ? 0 : items[pos].Value.ObjectID;
    }
}
