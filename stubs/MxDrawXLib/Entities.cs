// Stand-in for the MxDraw CAD control's COM library (MxDrawXLib): database objects and entities.
using System;
using System.Collections.Generic;
using System.Linq;

namespace MxDrawXLib
{
    public partial class MxDrawMcDbObjectClass
    {
        internal MxDrawDatabaseClass Db;
        internal long Id;
        internal bool Erased;
        internal MxDrawMcDbObjectClass Owner;
        internal Dictionary<string, MxDrawResbuf> Props = new Dictionary<string, MxDrawResbuf>(StringComparer.OrdinalIgnoreCase);
        public long ObjectID => Id;
        public string handle => Id == 0 ? "" : Id.ToString("X");
        public MxDrawDatabase Database => Db;
        public bool IsErased() => Erased;
        public virtual string ObjectName => GetType().Name.Replace("Class", "").Replace("MxDraw", "McDb");
        public void AssertWriteEnabled() { Db?.Undo.Touch(this); }
        public virtual void Erase() { if (Db != null && !Erased) { Db.Undo.Touch(this); Erased = true; Db.Changed(this, true); } }
        public MxDrawResbuf GetProp(string name) => Props.TryGetValue(name, out var r) ? r : Computed(name);
        // A named whole number kept with the entity (custom entities keep theirs with their other values).
        public virtual void SetLong(string name, int val) { var r = new MxDrawResbufClass(); r.AddLong(val); SetProp(name, r); }
        public virtual int GetLong(string name) => Props.TryGetValue(name, out var r) && r.Count > 0 ? r.AtLong(0) : 0;
        internal virtual MxDrawResbuf Computed(string name) => null;
        // "drawOrder" (a long) places the entity among its owner's entities: a larger number draws later.
        public void SetProp(string name, MxDrawResbuf val) { AssertWriteEnabled(); Props[name] = val; if (name == "drawOrder") (Owner as MxDrawBlockTableRecordClass)?.SortByDrawOrder(); }
        internal int DrawOrder => Props.TryGetValue("drawOrder", out var r) && r.Count > 0 ? r.AtLong(0) : 0;
        public MxDrawMcDbObject Clone() { var c = (MxDrawMcDbObjectClass)MemberwiseClone(); c.DeepCopy(); c.Id = 0; c.Db = null; c.Owner = null; c.Erased = false; return c; }
        internal virtual void DeepCopy() { Props = Props.ToDictionary(p => p.Key, p => ((MxDrawResbufClass)p.Value).Copy(), StringComparer.OrdinalIgnoreCase); }
        internal virtual void Write(Dictionary<string, string> d) { }
        internal virtual void Read(Dictionary<string, string> d) { }
    }

    public partial class MxDrawEntityClass
    {
        internal string layer;
        internal MxDrawMcCmColorClass color = new MxDrawMcCmColorClass();
        internal Dictionary<string, List<object>> XData = new Dictionary<string, List<object>>(StringComparer.OrdinalIgnoreCase);
        internal bool highlighted;
        public string Layer { get => layer ?? "0"; set { AssertWriteEnabled(); layer = value; } }
        public int colorIndex { get => color.colorIndex; set { AssertWriteEnabled(); color = new MxDrawMcCmColorClass(value); } }
        public MxDrawMcCmColor TrueColor { get => color; set { AssertWriteEnabled(); color = ((MxDrawMcCmColorClass)value).Dup(); } }
        public MCAD_LWEIGHT Lineweight { get; set; } = MCAD_LWEIGHT.mcLnWtByLayer;
        public string LineType { get; set; } = "ByLayer";
        public double LinetypeScale { get; set; } = 1;
        public bool Visible { get; set; } = true;
        public string Dxf0 => DxfName;
        internal virtual string DxfName => "ENTITY";
        public void Highlight(bool isHighlight) => highlighted = isHighlight;
        // A named point kept with the entity (custom entities keep theirs with their other values).
        public virtual MxDrawPoint GetPoint(string name) => Props.TryGetValue(name, out var r) && r.Count > 0 && r.AtPoint(0) != null ? G.P(r.AtPoint(0)) : new MxDrawPointClass();
        public MxDrawPoints IntersectWith(MxDrawEntity other, MCAD_McExtendOption option = MCAD_McExtendOption.mcExtendNone) => G.Intersect(this, (MxDrawEntityClass)other, option);
        // xdata: values per application name, by index.
        List<object> X(string app) { if (!XData.TryGetValue(app, out var l)) XData[app] = l = new List<object>(); return l; }
        void SetX(string app, int index, object v) { AssertWriteEnabled(); var l = X(app); while (l.Count <= index) l.Add(null); l[index] = v; }
        object GetX(string app, int index) => XData.TryGetValue(app, out var l) && index < l.Count ? l[index] : null;
        public bool SetxDataString(string app, int index, string val) { SetX(app, index, val); return true; }
        public bool SetxDataLong(string app, int index, int val) { SetX(app, index, val); return true; }
        public bool SetxDataDouble(string app, int index, double val) { SetX(app, index, val); return true; }
        public bool SetxDataPoint(string app, int index, MxDrawPoint val) { SetX(app, index, new MxDrawPointClass(val.x, val.y, val.z)); return true; }
        public bool GetxDataString(string app, int index, ref string val) { var v = GetX(app, index); if (v == null) return false; val = Convert.ToString(v, System.Globalization.CultureInfo.InvariantCulture); return true; }
        public bool GetxDataLong(string app, int index, ref int val) { var v = GetX(app, index); if (v == null) return false; val = Convert.ToInt32(v); return true; }
        public bool GetxDataDouble(string app, int index, ref double val) { var v = GetX(app, index); if (v == null) return false; val = Convert.ToDouble(v); return true; }
        public string GetxDataString2(string app, int index) { string s = ""; GetxDataString(app, index, ref s); return s; }
        public int GetxDataLong2(string app, int index) { int s = 0; GetxDataLong(app, index, ref s); return s; }
        public double GetxDataDouble2(string app, int index) { double s = 0; GetxDataDouble(app, index, ref s); return s; }
        public MxDrawPoint GetxDataPoint2(string app, int index) => GetX(app, index) as MxDrawPoint;
        public MxDrawResbuf GetAllAppName() { var r = new MxDrawResbufClass(); foreach (var k in XData.Keys) r.AddAppName(k); return r; }
        public void DeleteXData(string app) { AssertWriteEnabled(); XData.Remove(app); }
        public MxDrawResbuf GetXData(string app)
        {
            var r = new MxDrawResbufClass();
            foreach (var kv in XData.Where(k => app == null || app == "" || app == "*" || string.Equals(k.Key, app, StringComparison.OrdinalIgnoreCase)))
            {
                r.AddAppName(kv.Key);
                foreach (var v in kv.Value) if (v is int i) r.AddLong(i, 1071); else if (v is double d) r.AddDouble(d, 1040); else if (v is MxDrawPoint p) r.AddPoint(p, 1010); else r.AddString(Convert.ToString(v), 1000);
            }
            return r;
        }
        public void SetXData(MxDrawResbuf data)
        {
            AssertWriteEnabled(); List<object> cur = null;
            foreach (var kv in ((MxDrawResbufClass)data).L)
                if (kv.Key == 1001) { cur = X((string)kv.Value); cur.Clear(); } else cur?.Add(kv.Value);
        }
        internal override void DeepCopy() { base.DeepCopy(); color = color.Dup(); XData = XData.ToDictionary(k => k.Key, k => k.Value.ToList(), StringComparer.OrdinalIgnoreCase); CopyGeom(); }
        internal virtual void CopyGeom() { }
        // Geometry: every entity moves through one transform.
        internal virtual void Xf(MxDrawMatrix3dClass m) { }
        internal virtual IEnumerable<MxDrawPoint> ExtentPoints() => Enumerable.Empty<MxDrawPoint>();
        public void TransformBy(MxDrawMatrix3d mat) { AssertWriteEnabled(); Xf((MxDrawMatrix3dClass)mat); Db?.Changed(this, false); }
        public void Move(MxDrawPoint fromPt, MxDrawPoint toPt) { var m = new MxDrawMatrix3dClass(); m.Translation(new MxDrawVector3dClass(toPt.x - fromPt.x, toPt.y - fromPt.y, toPt.z - fromPt.z)); TransformBy(m); }
        public void Rotate(MxDrawPoint basePt, double angle) { var m = new MxDrawMatrix3dClass(); m.Rotation(angle, null, basePt); TransformBy(m); }
        public void Mirror(MxDrawPoint pt1, MxDrawPoint pt2) { var m = new MxDrawMatrix3dClass(); m.Mirroring(pt1, pt2); TransformBy(m); }
        public void ScaleEntity(MxDrawPoint basePt, double scale) { var m = new MxDrawMatrix3dClass(); m.Scaling(scale, basePt); TransformBy(m); }
        public bool GetBoundingBox(ref MxDrawPoint minPt, ref MxDrawPoint maxPt)
        {
            double x0 = double.MaxValue, y0 = double.MaxValue, x1 = double.MinValue, y1 = double.MinValue;
            if (!Extents(ref x0, ref y0, ref x1, ref y1)) return false;
            minPt = new MxDrawPointClass(x0, y0); maxPt = new MxDrawPointClass(x1, y1); return true;
        }
        public MxDrawPoints GetBoundingBox2()
        {
            var r = new MxDrawPointsClass(); MxDrawPoint a = null, b = null;
            if (GetBoundingBox(ref a, ref b)) { r.Add2(a); r.Add2(b); }
            return r;
        }
        internal virtual bool Extents(ref double x0, ref double y0, ref double x1, ref double y1)
        {
            bool any = false;
            foreach (var p in ExtentPoints()) { any = true; x0 = Math.Min(x0, p.x); y0 = Math.Min(y0, p.y); x1 = Math.Max(x1, p.x); y1 = Math.Max(y1, p.y); }
            return any;
        }
        public virtual MxDrawResbuf Explode() => new MxDrawResbufClass();
        // Copy puts the copy into the drawing beside the source (same owner), as the program's callers
        // read it (they use the copy's handle, or only set its layer); Clone gives one outside the drawing.
        public MxDrawEntity Copy() { var c = (MxDrawEntity)Clone(); (Owner as MxDrawBlockTableRecordClass)?.AddEntity(c); return c; }
        internal IEnumerable<G.Seg> Segs() => this is MxDrawCurveClass c ? c.Segments() : Enumerable.Empty<G.Seg>();
    }

    public partial class MxDrawCurveClass
    {
        internal virtual List<G.Seg> Segments() => new List<G.Seg>();
        public virtual MxDrawPoint GetStartPoint() { var s = Segments(); return s.Count == 0 ? null : s[0].At(0); }
        public virtual MxDrawPoint GetEndPoint() { var s = Segments(); return s.Count == 0 ? null : s[s.Count - 1].At(s[s.Count - 1].Len); }
        public double GetLength2() => Segments().Sum(s => s.Len);
        public double Length2 => GetLength2();
        public MxDrawPoint GetPointAtDist2(double dist)
        {
            var segs = Segments(); if (segs.Count == 0 || dist < -1e-9 || dist > GetLength2() + 1e-9) return null;
            foreach (var s in segs) { if (dist <= s.Len + 1e-9) return s.At(Math.Min(dist, s.Len)); dist -= s.Len; }
            var l = segs[segs.Count - 1]; return l.At(l.Len);
        }
        public double GetDistAtPoint2(MxDrawPoint pt)
        {
            double acc = 0, best = double.MaxValue, res = -1;
            foreach (var s in Segments()) { var t = s.Closest(pt.x, pt.y, false); var d = s.At(t).DistanceTo(pt); if (d < best) { best = d; res = acc + t; } acc += s.Len; }
            return res;
        }
        public MxDrawPoint GetClosestPointTo2(MxDrawPoint pt, bool extend = false)
        {
            MxDrawPoint best = null; double bd = double.MaxValue; var segs = Segments();
            for (int i = 0; i < segs.Count; i++)
            {
                var p = segs[i].At(segs[i].Closest(pt.x, pt.y, extend && segs.Count == 1)); var d = p.DistanceTo(pt);
                if (d < bd) { bd = d; best = p; }
            }
            return best;
        }
        public double GetArea2()
        {
            var segs = Segments(); if (segs.Count == 0) return 0;
            double a = 0;
            foreach (var s in segs) a += s.AreaTerm();
            if (!(segs[0].At(0).IsEqualTo(segs[segs.Count - 1].At(segs[segs.Count - 1].Len), 1e-6))) { var p = segs[segs.Count - 1].At(segs[segs.Count - 1].Len); var q = segs[0].At(0); a += p.x * q.y - q.x * p.y; }
            return Math.Abs(a / 2);
        }
        public double GetStartParam() => 0;
        public double StartParam => 0;
        public double GetEndParam() => GetLength2();
        // Tangent of the curve at the point of it closest to pt.
        public MxDrawVector3d GetFirstDerivEx(MxDrawPoint pt) { MxDrawVector3d v = new MxDrawVector3dClass(); GetFirstDeriv(GetDistAtPoint2(GetClosestPointTo2(pt)), ref v); return v; }
        public bool GetFirstDeriv(double param, ref MxDrawVector3d vec)
        {
            double d = param;
            foreach (var s in Segments()) { if (d <= s.Len + 1e-9) { vec = s.Tangent(Math.Min(d, s.Len)); return true; } d -= s.Len; }
            return false;
        }
        public MxDrawPoints GetSamplePoints(int count)
        {
            var r = new MxDrawPointsClass(); var len = GetLength2(); if (count < 2) count = 2;
            for (int i = 0; i < count; i++) r.Add2(GetPointAtDist2(len * i / (count - 1)));
            return r;
        }
    }
}
