// Stand-in for the MxDraw CAD control's COM library (MxDrawXLib): the custom entity, whose drawing,
// extents, grips and transforms the program supplies through the control's CustomEntity_* events.
using System;
using System.Collections.Generic;
using System.Linq;

namespace MxDrawXLib
{
    public partial class MxDrawCustomEntityClass
    {
        internal Dictionary<string, object> Vals = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
        public string Guid { get; set; } = "";
        internal override string DxfName => "McDbCustomEntity";
        public void BeginSetValue() => AssertWriteEnabled();
        public void EntSetValue() => Db?.Changed(this, false);
        void Put(string n, object v) { AssertWriteEnabled(); Vals[n] = v; }
        public override void SetLong(string name, int val) => Put(name, val);
        public void SetLongPtr(string name, long val) => Put(name, val);
        public long GetLongPtr(string name) => Vals.TryGetValue(name, out var v) ? Convert.ToInt64(v) : 0;
        public void SetDouble(string name, double val) => Put(name, val);
        public void SetString(string name, string val) => Put(name, val ?? "");
        public void SetPoint(string name, MxDrawPoint val) => Put(name, G.P(val));
        public override int GetLong(string name) => Vals.TryGetValue(name, out var v) ? Convert.ToInt32(v) : 0;
        public double GetDouble(string name) => Vals.TryGetValue(name, out var v) ? Convert.ToDouble(v) : 0;
        public string GetString(string name) => Vals.TryGetValue(name, out var v) ? Convert.ToString(v, System.Globalization.CultureInfo.InvariantCulture) : "";
        public override MxDrawPoint GetPoint(string name) => Vals.TryGetValue(name, out var v) && v is MxDrawPoint p ? G.P(p) : new MxDrawPointClass();
        public bool IsHave(string name) => Vals.ContainsKey(name);
        internal _DMxDrawXEvents Ev => (Db ?? MxDrawDatabaseClass.Current)?.Events;
        // The program's CustomEntity_intersectWith handler answers with points through SetEventRetEx.
        internal MxDrawResbuf AskIntersect(MxDrawEntityClass other, short type)
        {
            var db = Db ?? MxDrawDatabaseClass.Current; if (db?.Events == null) return null;
            int ok = 0; db.EventRet = null; db.Events.CustomEntity_intersectWith(this, other, type, ref ok);
            return ok != 0 ? db.EventRet : null;
        }
        internal override void Xf(MxDrawMatrix3dClass m)
        {
            int ok = 0; Ev?.CustomEntity_transformBy(this, m, ref ok);
            if (ok == 0) foreach (var k in Vals.Keys.ToList()) if (Vals[k] is MxDrawPoint p) Vals[k] = G.T(m, p);
        }
        internal override bool Extents(ref double x0, ref double y0, ref double x1, ref double y1)
        {
            double a = 0, b = 0, c = 0, d = 0; int ok = 0; Ev?.CustomEntity_getGeomExtents(this, ref a, ref b, ref c, ref d, ref ok);
            if (ok != 0) { x0 = Math.Min(x0, a); y0 = Math.Min(y0, b); x1 = Math.Max(x1, c); y1 = Math.Max(y1, d); return true; }
            bool any = false;
            foreach (var kv in ((MxDrawResbufClass)Explode()).L) if (kv.Value is MxDrawEntityClass e) any |= e.Extents(ref x0, ref y0, ref x1, ref y1);
            if (!any) foreach (var p in Vals.Values.OfType<MxDrawPoint>()) { any = true; x0 = Math.Min(x0, p.x); y0 = Math.Min(y0, p.y); x1 = Math.Max(x1, p.x); y1 = Math.Max(y1, p.y); }
            return any;
        }
        public override MxDrawResbuf Explode()
        {
            var r = new MxDrawResbufClass(); var wd = new MxDrawWorldDrawClass(); int ret = 0;
            Ev?.CustomEntity_Explode(this, wd, ref ret);
            foreach (var e in wd.Drawn) { if (e.layer == null || e.layer == "0") e.layer = layer; r.AddObject(e); }
            return r;
        }
        internal override void CopyGeom() { Vals = Vals.ToDictionary(k => k.Key, k => k.Value is MxDrawPoint p ? G.P(p) : k.Value, StringComparer.OrdinalIgnoreCase); }
        internal override void Write(Dictionary<string, string> d)
        {
            d["guid"] = Guid;
            foreach (var kv in Vals) d[(kv.Value is int ? "i:" : kv.Value is double ? "d:" : kv.Value is MxDrawPoint ? "p:" : "s:") + kv.Key] = kv.Value is MxDrawPoint p ? G.Ps(p) : kv.Value is double x ? G.Num(x) : Convert.ToString(kv.Value);
        }
        internal override void Read(Dictionary<string, string> d)
        {
            Guid = d["guid"];
            foreach (var kv in d.Where(k => k.Key.Length > 2 && k.Key[1] == ':'))
            {
                var n = kv.Key.Substring(2);
                switch (kv.Key[0]) { case 'i': Vals[n] = int.Parse(kv.Value); break; case 'd': Vals[n] = G.D(kv.Value); break; case 'p': Vals[n] = G.Pp(kv.Value); break; default: Vals[n] = kv.Value; break; }
            }
        }
    }

    // Collects what a custom entity or a dynamic preview draws.
    public partial class MxDrawWorldDrawClass
    {
        internal readonly List<MxDrawEntityClass> Drawn = new List<MxDrawEntityClass>();
        public int Color { get; set; } = 256;
        public string Layer { get; set; } = "0";
        public double LineWidth { get; set; }
        public string LineType { get; set; } = "ByLayer";
        public string TextStyle { get; set; } = "Standard";
        public int Draworder { get; set; }
        public void SetColorIndex(int index) => Color = index;
        T Add<T>(T e) where T : MxDrawEntityClass
        {
            if (e.color.IsByLayer() && Color != 256) e.color = new MxDrawMcCmColorClass(Color);
            if (e.layer == null && Layer != "0") e.layer = Layer;
            Drawn.Add(e); return e;
        }
        public void DrawEntity(MxDrawEntity ent) { if (ent != null) Drawn.Add((MxDrawEntityClass)((MxDrawEntityClass)ent).Clone()); }
        public void DrawLine(double x1, double y1, double x2, double y2) => Add(new MxDrawLineClass { StartPoint = new MxDrawPointClass(x1, y1), EndPoint = new MxDrawPointClass(x2, y2) });
        public void DrawCircle(double cx, double cy, double radius) => Add(new MxDrawCircleClass { Center = new MxDrawPointClass(cx, cy), Radius = radius });
        public void DrawArc2(double x1, double y1, double x2, double y2, double x3, double y3) { var a = new MxDrawArcClass(); if (a.computeArc(x1, y1, x2, y2, x3, y3)) Add(a); }
        public void DrawArc3(double x1, double y1, double x2, double y2, double bulge) { var p = new MxDrawPolylineClass(); p.AddVertexAt(new MxDrawPointClass(x1, y1), bulge, 0, 0); p.AddVertexAt(new MxDrawPointClass(x2, y2), 0, 0, 0); Add(p); }
        public void DrawPoint(double x, double y) => Add(new MxDrawPointEntityClass { Position = new MxDrawPointClass(x, y) });
        public void DrawText(double x, double y, string text, double height, double rotation, int horizontalMode, int verticalMode)
        {
            var t = new MxDrawTextClass { TextString = text, Height = height, Rotation = rotation, HorizontalMode = (MCAD_McHorizontalAlignment)horizontalMode, VerticalMode = (MCAD_McVerticalAlignment)verticalMode, TextStyle = TextStyle };
            t.Position = t.AlignmentPoint = new MxDrawPointClass(x, y); Add(t);
        }
        public void DrawPolyline(MxDrawPoints points, object widths = null, object startWidths = null, object endWidths = null)
        {
            var p = new MxDrawPolylineClass(); for (int i = 0; i < points.Count; i++) p.AddVertexAt(points.Item(i), 0, LineWidth, LineWidth); Add(p);
        }
    }
}
