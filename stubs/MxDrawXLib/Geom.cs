// Stand-in for the MxDraw CAD control's COM library (MxDrawXLib): the plane geometry behind curves
// (segments of lines and arcs, intersections, offsets, splits) and small shared helpers.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;

namespace MxDrawXLib
{
    internal static class G
    {
        internal const double Eps = 1e-7;
        internal static string Num(double d) => d.ToString("R", CultureInfo.InvariantCulture);
        internal static double D(string s) => double.Parse(s, CultureInfo.InvariantCulture);
        internal static string Ps(MxDrawPoint p) => Num(p.x) + "," + Num(p.y) + "," + Num(p.z);
        internal static MxDrawPointClass Pp(string s) { var a = s.Split(','); return new MxDrawPointClass(D(a[0]), D(a[1]), a.Length > 2 ? D(a[2]) : 0); }
        internal static MxDrawPointClass P(MxDrawPoint p) => p == null ? new MxDrawPointClass() : new MxDrawPointClass(p.x, p.y, p.z);
        internal static MxDrawPointClass T(MxDrawMatrix3dClass m, MxDrawPoint p) { var r = m.Apply(p.x, p.y, p.z); return new MxDrawPointClass(r[0], r[1], r[2]); }
        internal static double Norm(double a) { a %= 2 * Math.PI; return a < 0 ? a + 2 * Math.PI : a; }
        static readonly int[][] Aci = { new[] { 0, 0, 0 }, new[] { 255, 0, 0 }, new[] { 255, 255, 0 }, new[] { 0, 255, 0 }, new[] { 0, 255, 255 }, new[] { 0, 0, 255 }, new[] { 255, 0, 255 }, new[] { 255, 255, 255 }, new[] { 128, 128, 128 }, new[] { 192, 192, 192 } };
        internal static int[] AciRgb(int i) => i >= 0 && i < Aci.Length ? Aci[i] : new[] { 255, 255, 255 };

        // One piece of a curve: a straight segment, or an arc of signed sweep from angle A0.
        internal struct Seg
        {
            public bool IsArc; public double X0, Y0, X1, Y1, Cx, Cy, R, A0, Sw;
            public static Seg Line(MxDrawPoint a, MxDrawPoint b) => new Seg { X0 = a.x, Y0 = a.y, X1 = b.x, Y1 = b.y };
            public static Seg Arc(double cx, double cy, double r, double a0, double sw) => new Seg { IsArc = true, Cx = cx, Cy = cy, R = r, A0 = a0, Sw = sw };
            public static Seg Bulge(MxDrawPoint a, MxDrawPoint b, double bulge)
            {
                if (Math.Abs(bulge) < 1e-12) return Line(a, b);
                double sw = 4 * Math.Atan(bulge), dx = b.x - a.x, dy = b.y - a.y, chord = Math.Sqrt(dx * dx + dy * dy);
                if (chord < 1e-12) return Line(a, b);
                double r = chord / (2 * Math.Sin(Math.Abs(sw) / 2)), h = r * Math.Cos(sw / 2), mx = (a.x + b.x) / 2, my = (a.y + b.y) / 2;
                double s = Math.Sign(bulge), cx = mx - s * h * dy / chord, cy = my + s * h * dx / chord;
                return Arc(cx, cy, Math.Abs(r), Math.Atan2(a.y - cy, a.x - cx), sw);
            }
            public static Seg? ThreePoint(double x1, double y1, double x2, double y2, double x3, double y3)
            {
                double d = 2 * (x1 * (y2 - y3) + x2 * (y3 - y1) + x3 * (y1 - y2)); if (Math.Abs(d) < 1e-12) return null;
                double cx = ((x1 * x1 + y1 * y1) * (y2 - y3) + (x2 * x2 + y2 * y2) * (y3 - y1) + (x3 * x3 + y3 * y3) * (y1 - y2)) / d;
                double cy = ((x1 * x1 + y1 * y1) * (x3 - x2) + (x2 * x2 + y2 * y2) * (x1 - x3) + (x3 * x3 + y3 * y3) * (x2 - x1)) / d;
                double a1 = Math.Atan2(y1 - cy, x1 - cx), a2 = Norm(Math.Atan2(y2 - cy, x2 - cx) - a1), a3 = Norm(Math.Atan2(y3 - cy, x3 - cx) - a1);
                double sw = a2 < a3 ? a3 : a3 - 2 * Math.PI;
                return Arc(cx, cy, Math.Sqrt((x1 - cx) * (x1 - cx) + (y1 - cy) * (y1 - cy)), a1, sw);
            }
            public double Len => IsArc ? Math.Abs(Sw) * R : Math.Sqrt((X1 - X0) * (X1 - X0) + (Y1 - Y0) * (Y1 - Y0));
            public MxDrawPointClass At(double d)
            {
                if (!IsArc) { var l = Len; double t = l < 1e-15 ? 0 : d / l; return new MxDrawPointClass(X0 + (X1 - X0) * t, Y0 + (Y1 - Y0) * t); }
                var a = A0 + Math.Sign(Sw) * d / R; return new MxDrawPointClass(Cx + R * Math.Cos(a), Cy + R * Math.Sin(a));
            }
            public MxDrawVector3d Tangent(double d)
            {
                if (!IsArc) { var v = new MxDrawVector3dClass(X1 - X0, Y1 - Y0); v.Normalize(); return v; }
                var a = A0 + Math.Sign(Sw) * d / R; var s = Math.Sign(Sw); return new MxDrawVector3dClass(-Math.Sin(a) * s, Math.Cos(a) * s);
            }
            // Distance along the piece of the point closest to (x, y); with ext, along the whole line or circle.
            public double Closest(double x, double y, bool ext)
            {
                if (!IsArc)
                {
                    double dx = X1 - X0, dy = Y1 - Y0, l2 = dx * dx + dy * dy; if (l2 < 1e-24) return 0;
                    double t = ((x - X0) * dx + (y - Y0) * dy) / l2; if (!ext) t = Math.Max(0, Math.Min(1, t)); return t * Math.Sqrt(l2);
                }
                double rel = OnArc(Math.Atan2(y - Cy, x - Cx));
                if (rel >= 0) return rel * R;
                if (ext) return Norm(Math.Sign(Sw) * (Math.Atan2(y - Cy, x - Cx) - A0)) * R;
                return At(0).DistanceTo(new MxDrawPointClass(x, y)) <= At(Len).DistanceTo(new MxDrawPointClass(x, y)) ? 0 : Len;
            }
            // Sweep from A0 to angle a along the arc's direction, or -1 if a lies outside the arc.
            public double OnArc(double a) { var rel = Norm(Math.Sign(Sw) * (a - A0)); if (rel <= Math.Abs(Sw) + 1e-9) return rel; if (rel > 2 * Math.PI - 1e-9) return 0; return -1; }
            public bool Contains(double x, double y, bool ext)
            {
                if (ext && !IsArc) return true;
                if (IsArc) return ext || OnArc(Math.Atan2(y - Cy, x - Cx)) >= 0;
                double dx = X1 - X0, dy = Y1 - Y0, l2 = dx * dx + dy * dy, t = l2 < 1e-24 ? 0 : ((x - X0) * dx + (y - Y0) * dy) / l2, tol = 1e-9 / Math.Max(Math.Sqrt(l2), 1e-9);
                return t >= -tol - 1e-9 && t <= 1 + tol + 1e-9;
            }
            public double AreaTerm()
            {
                if (!IsArc) return X0 * Y1 - X1 * Y0;
                var p = At(0); var q = At(Len);
                return p.x * q.y - q.x * p.y + R * R * (Sw - Math.Sin(Sw));
            }
            public MxDrawEntityClass ToEntity()
            {
                if (!IsArc) return new MxDrawLineClass { StartPoint = new MxDrawPointClass(X0, Y0), EndPoint = new MxDrawPointClass(X1, Y1) };
                if (Math.Abs(Sw) >= 2 * Math.PI - 1e-9) return new MxDrawCircleClass { Center = new MxDrawPointClass(Cx, Cy), Radius = R };
                var a = new MxDrawArcClass { Center = new MxDrawPointClass(Cx, Cy), Radius = R };
                if (Sw > 0) { a.StartAngle = A0; a.EndAngle = A0 + Sw; } else { a.StartAngle = A0 + Sw; a.EndAngle = A0; }
                return a;
            }
        }

        internal static bool SegExt(List<Seg> segs, ref double x0, ref double y0, ref double x1, ref double y1)
        {
            foreach (var s in segs)
            {
                var pts = new List<MxDrawPoint> { s.At(0), s.At(s.Len) };
                if (s.IsArc) for (int k = 0; k < 4; k++) { var a = k * Math.PI / 2; if (s.OnArc(a) >= 0) pts.Add(new MxDrawPointClass(s.Cx + s.R * Math.Cos(a), s.Cy + s.R * Math.Sin(a))); }
                foreach (var p in pts) { x0 = Math.Min(x0, p.x); y0 = Math.Min(y0, p.y); x1 = Math.Max(x1, p.x); y1 = Math.Max(y1, p.y); }
            }
            return segs.Count > 0;
        }

        // Points where the full lines/circles of two pieces meet.
        static IEnumerable<double[]> Raw(Seg a, Seg b)
        {
            if (!a.IsArc && !b.IsArc)
            {
                double d1x = a.X1 - a.X0, d1y = a.Y1 - a.Y0, d2x = b.X1 - b.X0, d2y = b.Y1 - b.Y0, den = d1x * d2y - d1y * d2x;
                if (Math.Abs(den) < 1e-12 * Math.Max(1, Math.Sqrt((d1x * d1x + d1y * d1y) * (d2x * d2x + d2y * d2y)))) yield break;
                double t = ((b.X0 - a.X0) * d2y - (b.Y0 - a.Y0) * d2x) / den;
                yield return new[] { a.X0 + d1x * t, a.Y0 + d1y * t };
            }
            else if (a.IsArc && b.IsArc)
            {
                double dx = b.Cx - a.Cx, dy = b.Cy - a.Cy, d = Math.Sqrt(dx * dx + dy * dy);
                if (d < 1e-12 || d > a.R + b.R + Eps || d < Math.Abs(a.R - b.R) - Eps) yield break;
                double l = (a.R * a.R - b.R * b.R + d * d) / (2 * d), h = Math.Sqrt(Math.Max(0, a.R * a.R - l * l)), mx = a.Cx + dx * l / d, my = a.Cy + dy * l / d;
                yield return new[] { mx - h * dy / d, my + h * dx / d };
                if (h > Eps) yield return new[] { mx + h * dy / d, my - h * dx / d };
            }
            else
            {
                var ln = a.IsArc ? b : a; var c = a.IsArc ? a : b;
                double dx = ln.X1 - ln.X0, dy = ln.Y1 - ln.Y0, fx = ln.X0 - c.Cx, fy = ln.Y0 - c.Cy, A = dx * dx + dy * dy, B = 2 * (fx * dx + fy * dy), C = fx * fx + fy * fy - c.R * c.R;
                if (A < 1e-24) yield break;
                double disc = B * B - 4 * A * C; if (disc < -Eps * A) yield break; disc = Math.Sqrt(Math.Max(0, disc));
                yield return new[] { ln.X0 + dx * (-B - disc) / (2 * A), ln.Y0 + dy * (-B - disc) / (2 * A) };
                if (disc > 1e-12) yield return new[] { ln.X0 + dx * (-B + disc) / (2 * A), ln.Y0 + dy * (-B + disc) / (2 * A) };
            }
        }

        internal static MxDrawPoints Intersect(MxDrawEntityClass a, MxDrawEntityClass b, MCAD_McExtendOption opt)
        {
            var res = new MxDrawPointsClass(); if (b == null) return res;
            foreach (var (c, o) in new[] { (a as MxDrawCustomEntityClass, b), (b as MxDrawCustomEntityClass, a) })
                if (c != null && c.AskIntersect(o, (short)opt) is MxDrawResbufClass r)
                { foreach (var kv in r.L) if (kv.Value is MxDrawPoint p) res.Add2(p); return res; }
            bool ea = opt == MCAD_McExtendOption.mcExtendThisEntity || opt == MCAD_McExtendOption.mcExtendBoth;
            bool eb = opt == MCAD_McExtendOption.mcExtendOtherEntity || opt == MCAD_McExtendOption.mcExtendBoth;
            var sa = SegsOf(a); var sb = SegsOf(b);
            ea &= sa.Count == 1; eb &= sb.Count == 1; // only a single line or arc extends
            foreach (var x in sa) foreach (var y in sb) foreach (var p in Raw(x, y))
                        if (x.Contains(p[0], p[1], ea) && y.Contains(p[0], p[1], eb) && !res.L.Any(q => Math.Abs(q.x - p[0]) < 1e-6 && Math.Abs(q.y - p[1]) < 1e-6))
                            res.Add(p[0], p[1]);
            return res;
        }

        internal static List<Seg> SegsOf(MxDrawEntityClass e)
        {
            if (e is MxDrawCurveClass c) return c.Segments();
            var l = new List<Seg>();
            if (e is MxDrawBlockReferenceClass || e is MxDrawCustomEntityClass || e is MxDrawHatchClass)
                foreach (var o in ((MxDrawResbufClass)e.Explode()).L) if (o.Value is MxDrawEntityClass s) l.AddRange(SegsOf(s));
            return l;
        }

        internal static MxDrawResbuf Offset(MxDrawCurveClass c, double dist, MxDrawPoint side)
        {
            var r = new MxDrawResbufClass(); var segs = c.Segments(); if (segs.Count == 0) return r;
            // which side: sign of the cross product at the closest piece
            double best = double.MaxValue; int sideSign = 1;
            foreach (var s in segs) { var t = s.Closest(side.x, side.y, false); var p = s.At(t); var d = p.DistanceTo(side); if (d < best) { best = d; var tg = s.Tangent(t); sideSign = tg.x * (side.y - p.y) - tg.y * (side.x - p.x) >= 0 ? 1 : -1; } }
            var off = new List<Seg>();
            foreach (var s in segs)
            {
                if (!s.IsArc) { var tg = s.Tangent(0); double nx = -tg.y * dist * sideSign, ny = tg.x * dist * sideSign; off.Add(new Seg { X0 = s.X0 + nx, Y0 = s.Y0 + ny, X1 = s.X1 + nx, Y1 = s.Y1 + ny }); }
                else { var nr = s.R - Math.Sign(s.Sw) * sideSign * dist; if (nr <= 0) continue; var o = s; o.R = nr; off.Add(o); }
            }
            if (c is MxDrawPolylineClass pl)
            {
                var np = new MxDrawPolylineClass(); np.CopyLook(pl);
                var pts = new List<MxDrawPoint>();
                for (int i = 0; i < off.Count; i++)
                {
                    MxDrawPoint start = off[i].At(0);
                    bool joinPrev = i > 0 || pl.IsClosedStatus;
                    if (joinPrev) { var prev = off[(i - 1 + off.Count) % off.Count]; var j = Raw(prev, off[i]).OrderBy(p => Math.Abs(p[0] - start.x) + Math.Abs(p[1] - start.y)).FirstOrDefault(); if (j != null) start = new MxDrawPointClass(j[0], j[1]); }
                    pts.Add(start);
                }
                if (!pl.IsClosedStatus) pts.Add(off[off.Count - 1].At(off[off.Count - 1].Len));
                for (int i = 0; i < pts.Count; i++) np.AddVertexAt(pts[i], i < off.Count && off[i].IsArc ? Math.Tan(off[i].Sw / 4) : 0, 0, 0);
                np.IsClosedStatus = pl.IsClosedStatus; r.AddObject(np);
            }
            else foreach (var s in off) { var e = s.ToEntity(); e.CopyLook(c); r.AddObject(e); }
            return r;
        }

        internal static MxDrawResbuf Split(MxDrawCurveClass c, MxDrawResbuf points)
        {
            var r = new MxDrawResbufClass(); var len = c.GetLength2();
            var cuts = ((MxDrawResbufClass)points).L.Select(k => k.Value as MxDrawPoint).Where(p => p != null).Select(p => c.GetDistAtPoint2(p)).Where(d => d > Eps && d < len - Eps).Distinct().OrderBy(d => d).ToList();
            cuts.Insert(0, 0); cuts.Add(len);
            var segs = c.Segments();
            for (int i = 0; i + 1 < cuts.Count; i++)
            {
                var pieces = Sub(segs, cuts[i], cuts[i + 1]);
                MxDrawEntityClass e;
                if (c is MxDrawPolylineClass || pieces.Count > 1)
                {
                    var pl = new MxDrawPolylineClass();
                    foreach (var s in pieces) pl.AddVertexAt(s.At(0), s.IsArc ? Math.Tan(s.Sw / 4) : 0, 0, 0);
                    pl.AddVertexAt(pieces[pieces.Count - 1].At(pieces[pieces.Count - 1].Len), 0, 0, 0); e = pl;
                }
                else e = pieces[0].ToEntity();
                e.CopyLook(c); r.AddObject(e);
            }
            return r;
        }

        static List<Seg> Sub(List<Seg> segs, double from, double to)
        {
            var l = new List<Seg>(); double acc = 0;
            foreach (var s in segs)
            {
                double a = Math.Max(from, acc), b = Math.Min(to, acc + s.Len);
                if (b - a > Eps)
                {
                    if (!s.IsArc) l.Add(Seg.Line(s.At(a - acc), s.At(b - acc)));
                    else { var n = s; n.A0 = s.A0 + Math.Sign(s.Sw) * (a - acc) / s.R; n.Sw = Math.Sign(s.Sw) * (b - a) / s.R; l.Add(n); }
                }
                acc += s.Len;
            }
            return l;
        }

        internal static bool Wild(string pattern, string text)
        {
            if (text == null) text = "";
            foreach (var p in pattern.Split(','))
            {
                var rx = "^" + System.Text.RegularExpressions.Regex.Escape(p.Trim()).Replace("\\*", ".*").Replace("\\?", ".") + "$";
                if (System.Text.RegularExpressions.Regex.IsMatch(text, rx, System.Text.RegularExpressions.RegexOptions.IgnoreCase)) return true;
            }
            return false;
        }
    }

    public partial class MxDrawEntityClass
    {
        internal void CopyLook(MxDrawEntityClass from) { layer = from.layer; color = from.color.Dup(); Lineweight = from.Lineweight; LineType = from.LineType; }
    }
}
