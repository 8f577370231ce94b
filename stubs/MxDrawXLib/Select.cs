// Stand-in for the MxDraw CAD control's COM library (MxDrawXLib): selection sets and their filters.
using System;
using System.Collections.Generic;
using System.Linq;

namespace MxDrawXLib
{
    internal static class Filter
    {
        internal static bool Usable(MxDrawDatabaseClass db, MxDrawEntityClass e)
        {
            if (e.Erased || !e.Visible) return false;
            var l = db.Layers.GetAt(e.Layer) as MxDrawLayerTableRecordClass;
            return l == null || !l.IsOff && !l.IsFrozen;
        }
        // Codes: 0/5020 type name or class name (or custom entity guid, or block name), 8 layer, 2 block name, 62 colour,
        // 1001 xdata application, 1000 xdata string; values may hold wildcards and comma lists.
        internal static bool Match(MxDrawEntityClass e, MxDrawResbuf filter)
        {
            if (filter == null) return true;
            string app = null;
            foreach (var kv in ((MxDrawResbufClass)filter).L)
            {
                var v = Convert.ToString(kv.Value, System.Globalization.CultureInfo.InvariantCulture);
                switch (kv.Key)
                {
                    case 0: case 5020:
                        var names = new List<string> { e.DxfName, e.GetType().Name }; // also the class name TypeName() gives
                        if (e is MxDrawBlockReferenceClass br) { names.Add("BLOCKREFERENCE"); names.Add(br.block); }
                        if (e is MxDrawCustomEntityClass ce) { names.Add(ce.Guid); names.Add("ACAD_PROXY_ENTITY"); }
                        if (e is MxDrawPolylineClass) names.Add("POLYLINE");
                        if (e is MxDrawDimensionClass) names.Add("DIMENSION");
                        if (!names.Any(n => G.Wild(v, n))) return false; break;
                    case 8: if (!G.Wild(v, e.Layer)) return false; break;
                    case 2: if (!(e is MxDrawBlockReferenceClass b2) || !G.Wild(v, b2.block)) return false; break;
                    case 62: if (e.colorIndex != Convert.ToInt32(kv.Value)) return false; break;
                    case 1001: app = v; if (!e.XData.Keys.Any(k => G.Wild(v, k))) return false; break;
                    case 1000: if (!e.XData.Where(x => app == null || G.Wild(app, x.Key)).Any(x => x.Value.Any(o => o is string s && G.Wild(v, s)))) return false; break;
                }
            }
            return true;
        }
        internal static double Distance(MxDrawEntityClass e, MxDrawPoint pt)
        {
            var segs = G.SegsOf(e);
            if (segs.Count > 0) return segs.Min(s => s.At(s.Closest(pt.x, pt.y, false)).DistanceTo(pt));
            double x0 = double.MaxValue, y0 = double.MaxValue, x1 = double.MinValue, y1 = double.MinValue;
            if (!e.Extents(ref x0, ref y0, ref x1, ref y1)) return double.MaxValue;
            double dx = Math.Max(0, Math.Max(x0 - pt.x, pt.x - x1)), dy = Math.Max(0, Math.Max(y0 - pt.y, pt.y - y1));
            return Math.Sqrt(dx * dx + dy * dy);
        }
        internal static bool Inside(double x, double y, IList<MxDrawPoint> poly)
        {
            bool c = false;
            for (int i = 0, j = poly.Count - 1; i < poly.Count; j = i++)
                if ((poly[i].y > y) != (poly[j].y > y) && x < (poly[j].x - poly[i].x) * (y - poly[i].y) / (poly[j].y - poly[i].y) + poly[i].x) c = !c;
            return c;
        }
        // A point on an edge of the polygon (a window takes what lies on its edge).
        internal static bool OnBorder(MxDrawPoint p, IList<MxDrawPoint> poly)
        {
            for (int i = 0, j = poly.Count - 1; i < poly.Count; j = i++)
            {
                double dx = poly[i].x - poly[j].x, dy = poly[i].y - poly[j].y, len2 = dx * dx + dy * dy;
                double t = len2 == 0 ? 0 : Math.Max(0, Math.Min(1, ((p.x - poly[j].x) * dx + (p.y - poly[j].y) * dy) / len2));
                double ex = poly[j].x + t * dx - p.x, ey = poly[j].y + t * dy - p.y;
                if (Math.Sqrt(ex * ex + ey * ey) <= 1e-9 * Math.Max(1, Math.Sqrt(len2))) return true;
            }
            return false;
        }
        // window: wholly inside; crossing: inside or touching the boundary.
        internal static bool InPolygon(MxDrawEntityClass e, IList<MxDrawPoint> poly, bool crossing)
        {
            var segs = G.SegsOf(e); var pts = new List<MxDrawPoint>();
            foreach (var s in segs) for (int k = 0; k <= 8; k++) pts.Add(s.At(s.Len * k / 8));
            if (segs.Count == 0) { double x0 = double.MaxValue, y0 = double.MaxValue, x1 = double.MinValue, y1 = double.MinValue; if (!e.Extents(ref x0, ref y0, ref x1, ref y1)) return false; pts.AddRange(new[] { new MxDrawPointClass(x0, y0), new MxDrawPointClass(x1, y0), new MxDrawPointClass(x1, y1), new MxDrawPointClass(x0, y1) }); }
            bool all = pts.All(p => Inside(p.x, p.y, poly) || OnBorder(p, poly)), any = pts.Any(p => Inside(p.x, p.y, poly));
            if (!crossing) return all;
            if (any) return true;
            var border = new MxDrawPolylineClass { IsClosedStatus = true }; foreach (var p in poly) border.AddVertexAt(p, 0, 0, 0);
            if (segs.Count > 0) return G.Intersect(border, e, MCAD_McExtendOption.mcExtendNone).Count > 0;
            return poly.Any(p => Distance(e, p) == 0);
        }
    }

    public partial class MxDrawSelectionSetClass
    {
        internal readonly List<MxDrawEntityClass> L = new List<MxDrawEntityClass>();
        public int Count => L.Count;
        public MxDrawEntity Item(int index) => L[index];
        public void Clear() => L.Clear();
        public void Free() => L.Clear();
        MxDrawDatabaseClass Db => Prompt.Db;
        // Select-all (hidden: true) takes hidden entities and those on layers that are off or frozen, as the control does.
        IEnumerable<MxDrawEntityClass> All(MxDrawResbuf filter, bool hidden = false) => Db == null ? Enumerable.Empty<MxDrawEntityClass>() : ((MxDrawBlockTableRecordClass)Db.CurrentSpace()).Entities().Where(e => (hidden ? !e.Erased : Filter.Usable(Db, e)) && Filter.Match(e, filter));
        void Keep(IEnumerable<MxDrawEntityClass> es) { foreach (var e in es) if (!L.Contains(e)) L.Add(e); }
        static List<MxDrawPoint> Box(MxDrawPoint a, MxDrawPoint b) => new List<MxDrawPoint> {
            new MxDrawPointClass(Math.Min(a.x, b.x), Math.Min(a.y, b.y)), new MxDrawPointClass(Math.Max(a.x, b.x), Math.Min(a.y, b.y)),
            new MxDrawPointClass(Math.Max(a.x, b.x), Math.Max(a.y, b.y)), new MxDrawPointClass(Math.Min(a.x, b.x), Math.Max(a.y, b.y)) };
        public void AllSelect(MxDrawResbuf filter = null) { L.Clear(); Keep(All(filter, true)); }
        public void Select(MCAD_McSelect mode = MCAD_McSelect.mcSelectionSetUserSelect, MxDrawPoint pt1 = null, MxDrawPoint pt2 = null, MxDrawResbuf filter = null)
        {
            L.Clear(); int m = (int)mode;
            if (m == (int)MCAD_McSelect.mcSelectionSetAll) { Keep(All(filter, true)); return; }
            if ((m == 0 || m == 1) && pt1 != null && pt2 != null) { var box = Box(pt1, pt2); Keep(All(filter).Where(e => Filter.InPolygon(e, box, m == 1))); return; }
            if (pt1 != null && pt2 == null) { SelectAtPoint(pt1, filter); return; }
            UserSelect(filter);
        }
        public void SelectByPolygon(MCAD_McSelect mode, MxDrawPoints points, MxDrawResbuf filter = null)
        {
            L.Clear(); var poly = ((MxDrawPointsClass)points).L; int m = (int)mode;
            Keep(All(filter).Where(e => Filter.InPolygon(e, poly, !(m == 6 || m == 26 || m == 0))));
        }
        public void SelectAtPoint(MxDrawPoint pt, MxDrawResbuf filter = null)
        {
            L.Clear(); var e = Prompt.Pick(pt, filter); if (e != null) L.Add(e);
        }
        // The control's current selection (the grip-selected entities), filtered.
        public void CurrentSelect(MxDrawResbuf filter = null) { L.Clear(); if (Db != null) Keep(Db.Selected().Where(e => Filter.Match(e, filter))); }
        // On the command line: a point picks an entity, two points "x1,y1 x2,y2" select by window, Enter ends.
        void UserSelect(MxDrawResbuf filter)
        {
            while (true)
            {
                var a = Prompt.Ask("选择对象:"); if (a == null) { L.Clear(); return; }
                if (a.Trim() == "") return;
                var parts = a.Trim().Split(new[] { ' ', ';' }, StringSplitOptions.RemoveEmptyEntries);
                if (parts.Length == 2 && Prompt.TryPoint(parts[0], null, out var p1) && Prompt.TryPoint(parts[1], null, out var p2))
                    Keep(All(filter).Where(e => Filter.InPolygon(e, Box(p1, p2), p2.x < p1.x)));
                else if (parts.Length == 1 && Prompt.TryPoint(parts[0], null, out var p)) { var e = Prompt.Pick(p, filter); if (e != null) Keep(new[] { e }); }
            }
        }
    }

    public partial class MxDrawDatabaseClass
    {
        internal readonly List<long> Selection = new List<long>();
        internal IEnumerable<MxDrawEntityClass> Selected() => Selection.Select(i => ObjectIdToObject(i)).OfType<MxDrawEntityClass>().ToList();
    }
}
