// Stand-in for the MxDraw CAD control's COM library (MxDrawXLib): lines, arcs, circles, ellipses, polylines.
using System;
using System.Collections.Generic;
using System.Linq;

namespace MxDrawXLib
{
    public partial class MxDrawLineClass
    {
        MxDrawPoint s = new MxDrawPointClass(), e = new MxDrawPointClass();
        public MxDrawPoint StartPoint { get => new MxDrawPointClass(s.x, s.y, s.z); set { AssertWriteEnabled(); s = G.P(value); } }
        public MxDrawPoint EndPoint { get => new MxDrawPointClass(e.x, e.y, e.z); set { AssertWriteEnabled(); e = G.P(value); } }
        internal override string DxfName => "LINE";
        internal override List<G.Seg> Segments() => new List<G.Seg> { G.Seg.Line(s, e) };
        internal override void Xf(MxDrawMatrix3dClass m) { s = G.T(m, s); e = G.T(m, e); }
        internal override IEnumerable<MxDrawPoint> ExtentPoints() => new[] { s, e };
        internal override void Write(Dictionary<string, string> d) { d["s"] = G.Ps(s); d["e"] = G.Ps(e); }
        internal override void Read(Dictionary<string, string> d) { s = G.Pp(d["s"]); e = G.Pp(d["e"]); }
    }

    public partial class MxDrawCircleClass
    {
        internal MxDrawPoint c = new MxDrawPointClass(); internal double r;
        public MxDrawPoint Center { get => G.P(c); set { AssertWriteEnabled(); c = G.P(value); } }
        public double Radius { get => r; set { AssertWriteEnabled(); r = value; } }
        internal override string DxfName => "CIRCLE";
        internal override List<G.Seg> Segments() => new List<G.Seg> { G.Seg.Arc(c.x, c.y, r, 0, 2 * Math.PI) };
        internal override void Xf(MxDrawMatrix3dClass m) { c = G.T(m, c); r *= m.Scale; }
        internal override IEnumerable<MxDrawPoint> ExtentPoints() => new[] { new MxDrawPointClass(c.x - r, c.y - r), new MxDrawPointClass(c.x + r, c.y + r) };
        internal override void Write(Dictionary<string, string> d) { d["c"] = G.Ps(c); d["r"] = G.Num(r); }
        internal override void Read(Dictionary<string, string> d) { c = G.Pp(d["c"]); r = G.D(d["r"]); }
    }

    public partial class MxDrawArcClass
    {
        internal MxDrawPoint c = new MxDrawPointClass(); internal double r, a0, a1;
        public MxDrawPoint Center { get => G.P(c); set { AssertWriteEnabled(); c = G.P(value); } }
        public double Radius { get => r; set { AssertWriteEnabled(); r = value; } }
        public double StartAngle { get => a0; set { AssertWriteEnabled(); a0 = G.Norm(value); } }
        public double EndAngle { get => a1; set { AssertWriteEnabled(); a1 = G.Norm(value); } }
        public bool computeArc(double x1, double y1, double x2, double y2, double x3, double y3)
        {
            var a = G.Seg.ThreePoint(x1, y1, x2, y2, x3, y3); if (a == null) return false;
            AssertWriteEnabled(); var sg = a.Value; c = new MxDrawPointClass(sg.Cx, sg.Cy); r = sg.R;
            if (sg.Sw > 0) { a0 = G.Norm(sg.A0); a1 = G.Norm(sg.A0 + sg.Sw); } else { a0 = G.Norm(sg.A0 + sg.Sw); a1 = G.Norm(sg.A0); }
            return true;
        }
        internal override string DxfName => "ARC";
        internal override List<G.Seg> Segments() { var sw = G.Norm(a1 - a0); if (sw < 1e-12) sw = 2 * Math.PI; return new List<G.Seg> { G.Seg.Arc(c.x, c.y, r, a0, sw) }; }
        internal override void Xf(MxDrawMatrix3dClass m)
        {
            var sp = G.T(m, GetStartPoint()); var ep = G.T(m, GetEndPoint()); c = G.T(m, c); r *= m.Scale;
            if (m.Mirrors) { var t = sp; sp = ep; ep = t; }
            a0 = G.Norm(Math.Atan2(sp.y - c.y, sp.x - c.x)); a1 = G.Norm(Math.Atan2(ep.y - c.y, ep.x - c.x));
        }
        internal override bool Extents(ref double x0, ref double y0, ref double x1, ref double y1) => G.SegExt(Segments(), ref x0, ref y0, ref x1, ref y1);
        internal override void Write(Dictionary<string, string> d) { d["c"] = G.Ps(c); d["r"] = G.Num(r); d["a0"] = G.Num(a0); d["a1"] = G.Num(a1); }
        internal override void Read(Dictionary<string, string> d) { c = G.Pp(d["c"]); r = G.D(d["r"]); a0 = G.D(d["a0"]); a1 = G.D(d["a1"]); }
    }

    public partial class MxDrawEllipseClass
    {
        internal MxDrawPoint c = new MxDrawPointClass(); internal MxDrawVector3d major = new MxDrawVector3dClass(1, 0); internal double ratio = 1;
        public MxDrawPoint Center { get => G.P(c); set { AssertWriteEnabled(); c = G.P(value); } }
        public MxDrawVector3d MajorAxis { get => major; set { AssertWriteEnabled(); major = value; } }
        public double RadiusRatio { get => ratio; set { AssertWriteEnabled(); ratio = value; } }
        internal override string DxfName => "ELLIPSE";
        internal override List<G.Seg> Segments()
        {
            var l = new List<G.Seg>(); const int n = 72; double ax = major.x, ay = major.y, bx = -ay * ratio, by = ax * ratio;
            MxDrawPoint prev = null;
            for (int i = 0; i <= n; i++) { double t = 2 * Math.PI * i / n; var p = new MxDrawPointClass(c.x + ax * Math.Cos(t) + bx * Math.Sin(t), c.y + ay * Math.Cos(t) + by * Math.Sin(t)); if (prev != null) l.Add(G.Seg.Line(prev, p)); prev = p; }
            return l;
        }
        internal override void Xf(MxDrawMatrix3dClass m) { var e = G.T(m, new MxDrawPointClass(c.x + major.x, c.y + major.y)); c = G.T(m, c); major = new MxDrawVector3dClass(e.x - c.x, e.y - c.y); }
        internal override bool Extents(ref double x0, ref double y0, ref double x1, ref double y1) => G.SegExt(Segments(), ref x0, ref y0, ref x1, ref y1);
        internal override void Write(Dictionary<string, string> d) { d["c"] = G.Ps(c); d["ax"] = G.Num(major.x) + "," + G.Num(major.y); d["ratio"] = G.Num(ratio); }
        internal override void Read(Dictionary<string, string> d) { c = G.Pp(d["c"]); var a = G.Pp(d["ax"]); major = new MxDrawVector3dClass(a.x, a.y); ratio = G.D(d["ratio"]); }
    }

    public partial class MxDrawPolylineClass
    {
        internal class V { public MxDrawPoint P; public double B, W0, W1; }
        internal List<V> Vs = new List<V>();
        bool closed;
        internal override string DxfName => "LWPOLYLINE";
        public int NumVerts => Vs.Count;
        public bool IsClosedStatus { get => closed; set { AssertWriteEnabled(); closed = value; } }
        // Closed: marked so, or its last vertex lies on its first.
        public bool IsClosed() => closed || Vs.Count > 2 && Vs[0].P.DistanceTo(Vs[Vs.Count - 1].P) < 1e-6;
        // The point lies inside the outline (straight edges between the vertices).
        public bool PointInPolygon(double x, double y) => Filter.Inside(x, y, Vs.Select(v => v.P).ToList());
        public double ConstantWidth { get => Vs.Count > 0 ? Vs[0].W0 : 0; set { AssertWriteEnabled(); foreach (var v in Vs) v.W0 = v.W1 = value; } }
        public void AddVertexAt(MxDrawPoint pt, double bulge = 0, double startWidth = -1, double endWidth = -1)
        {
            AssertWriteEnabled(); var cw = Vs.Count > 0 ? Vs[Vs.Count - 1].W1 : 0;
            Vs.Add(new V { P = G.P(pt), B = bulge, W0 = startWidth < 0 ? cw : startWidth, W1 = endWidth < 0 ? cw : endWidth });
        }
        public void InsertVertexAt(int index, MxDrawPoint pt, double bulge = 0, double startWidth = 0, double endWidth = 0) { AssertWriteEnabled(); Vs.Insert(index, new V { P = G.P(pt), B = bulge, W0 = Math.Max(0, startWidth), W1 = Math.Max(0, endWidth) }); }
        public void RemoveVertexAt(int index) { AssertWriteEnabled(); Vs.RemoveAt(index); }
        public MxDrawPoint GetPointAt(int index) => G.P(Vs[index].P);
        public void SetPointAt(int index, MxDrawPoint pt) { AssertWriteEnabled(); Vs[index].P = G.P(pt); }
        public double GetBulgeAt(int index) => Vs[index].B;
        public void SetBulgeAt(int index, double bulge) { AssertWriteEnabled(); Vs[index].B = bulge; }
        public void SetWidthsAt(int index, double startWidth, double endWidth) { AssertWriteEnabled(); Vs[index].W0 = startWidth; Vs[index].W1 = endWidth; }
        public void GetWidthsAt(int index, ref double startWidth, ref double endWidth) { startWidth = Vs[index].W0; endWidth = Vs[index].W1; }
        internal override List<G.Seg> Segments()
        {
            var l = new List<G.Seg>(); int n = Vs.Count;
            for (int i = 0; i < (closed ? n : n - 1); i++) l.Add(G.Seg.Bulge(Vs[i].P, Vs[(i + 1) % n].P, Vs[i].B));
            return l;
        }
        public override MxDrawPoint GetStartPoint() => Vs.Count == 0 ? null : G.P(Vs[0].P);
        public override MxDrawPoint GetEndPoint() => Vs.Count == 0 ? null : G.P(closed ? Vs[0].P : Vs[Vs.Count - 1].P);
        internal override void Xf(MxDrawMatrix3dClass m)
        {
            foreach (var v in Vs) { v.P = G.T(m, v.P); if (m.Mirrors) v.B = -v.B; v.W0 *= m.Scale; v.W1 *= m.Scale; }
        }
        internal override bool Extents(ref double x0, ref double y0, ref double x1, ref double y1) => Vs.Count == 1 ? base.Extents(ref x0, ref y0, ref x1, ref y1) : G.SegExt(Segments(), ref x0, ref y0, ref x1, ref y1);
        internal override IEnumerable<MxDrawPoint> ExtentPoints() => Vs.Select(v => v.P);
        internal override void CopyGeom() { Vs = Vs.Select(v => new V { P = G.P(v.P), B = v.B, W0 = v.W0, W1 = v.W1 }).ToList(); }
        public override MxDrawResbuf Explode()
        {
            var r = new MxDrawResbufClass();
            foreach (var s in Segments()) { var e = s.ToEntity(); e.CopyLook(this); r.AddObject(e); }
            return r;
        }
        // "UNIONBLOCKDATA": the polyline's pieces (lines and arcs), as Explode gives them.
        internal override MxDrawResbuf Computed(string name) => name == "UNIONBLOCKDATA" ? Explode() : base.Computed(name);
        internal override void Write(Dictionary<string, string> d) { d["closed"] = closed ? "1" : "0"; d["v"] = string.Join(";", Vs.Select(v => G.Ps(v.P) + "|" + G.Num(v.B) + "|" + G.Num(v.W0) + "|" + G.Num(v.W1))); }
        internal override void Read(Dictionary<string, string> d)
        {
            closed = d["closed"] == "1"; Vs.Clear();
            foreach (var s in d["v"].Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries)) { var p = s.Split('|'); Vs.Add(new V { P = G.Pp(p[0]), B = G.D(p[1]), W0 = G.D(p[2]), W1 = G.D(p[3]) }); }
        }
    }

    public partial class MxDrawCurveClass
    {
        public MxDrawResbuf OffsetCurves2(double dist, MxDrawPoint sidePt) => G.Offset(this, dist, sidePt);
        public MxDrawResbuf SplitCurves2(MxDrawResbuf points) => G.Split(this, points);
    }
}
