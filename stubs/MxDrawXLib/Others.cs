// Stand-in for the MxDraw CAD control's COM library (MxDrawXLib): texts, block references, hatches,
// dimensions, solids and custom entities.
using System;
using System.Collections.Generic;
using System.Linq;

namespace MxDrawXLib
{
    public partial class MxDrawTextClass
    {
        internal MxDrawPoint pos = new MxDrawPointClass(), align = new MxDrawPointClass();
        public string TextString { get; set; } = "";
        public MxDrawPoint Position { get => G.P(pos); set { AssertWriteEnabled(); pos = G.P(value); } }
        public MxDrawPoint AlignmentPoint { get => G.P(align); set { AssertWriteEnabled(); align = G.P(value); } }
        public double Height { get; set; } = 2.5;
        public double Rotation { get; set; }
        public double WidthFactor { get; set; } = 1;
        public string TextStyle { get; set; } = "Standard";
        public MCAD_McHorizontalAlignment HorizontalMode { get; set; }
        public MCAD_McVerticalAlignment VerticalMode { get; set; }
        internal override string DxfName => "TEXT";
        internal MxDrawPoint Anchor => HorizontalMode == 0 && VerticalMode == 0 ? pos : align;
        internal override IEnumerable<MxDrawPoint> ExtentPoints()
        {
            double w = (TextString ?? "").Length * Height * 0.7 * WidthFactor, h = Height;
            double fx = HorizontalMode == MCAD_McHorizontalAlignment.mcHorizontalAlignmentCenter ? 0.5 : HorizontalMode == MCAD_McHorizontalAlignment.mcHorizontalAlignmentRight ? 1 : 0;
            double fy = VerticalMode == MCAD_McVerticalAlignment.mcVerticalAlignmentMiddle ? 0.5 : VerticalMode == MCAD_McVerticalAlignment.mcVerticalAlignmentTop ? 1 : 0;
            var a = Anchor; double c = Math.Cos(Rotation), s = Math.Sin(Rotation);
            foreach (var (u, v) in new[] { (0.0, 0.0), (w, 0.0), (w, h), (0.0, h) })
            { double px = u - fx * w, py = v - fy * h; yield return new MxDrawPointClass(a.x + px * c - py * s, a.y + px * s + py * c); }
        }
        internal override void Xf(MxDrawMatrix3dClass m)
        {
            var d = G.T(m, new MxDrawPointClass(pos.x + Math.Cos(Rotation), pos.y + Math.Sin(Rotation)));
            pos = G.T(m, pos); align = G.T(m, align); Height *= m.Scale; Rotation = G.Norm(Math.Atan2(d.y - pos.y, d.x - pos.x));
        }
        internal override void Write(Dictionary<string, string> d) { d["text"] = TextString; d["pos"] = G.Ps(pos); d["align"] = G.Ps(align); d["h"] = G.Num(Height); d["rot"] = G.Num(Rotation); d["wf"] = G.Num(WidthFactor); d["style"] = TextStyle; d["hm"] = ((int)HorizontalMode).ToString(); d["vm"] = ((int)VerticalMode).ToString(); }
        internal override void Read(Dictionary<string, string> d) { TextString = d["text"]; pos = G.Pp(d["pos"]); align = G.Pp(d["align"]); Height = G.D(d["h"]); Rotation = G.D(d["rot"]); WidthFactor = G.D(d["wf"]); TextStyle = d["style"]; HorizontalMode = (MCAD_McHorizontalAlignment)int.Parse(d["hm"]); VerticalMode = (MCAD_McVerticalAlignment)int.Parse(d["vm"]); }
    }

    public partial class MxDrawAttributeClass
    {
        public string Tag { get; set; } = "";
        public bool IsInvisible { get; set; }
        internal override string DxfName => "ATTRIB";
        internal override void Write(Dictionary<string, string> d) { base.Write(d); d["tag"] = Tag; d["inv"] = IsInvisible ? "1" : "0"; }
        internal override void Read(Dictionary<string, string> d) { base.Read(d); Tag = d["tag"]; IsInvisible = d["inv"] == "1"; }
    }

    public partial class MxDrawAttributeDefinitionClass
    {
        public string Tag { get; set; } = "";
        public string Prompt { get; set; } = "";
        internal override string DxfName => "ATTDEF";
        internal override void Write(Dictionary<string, string> d) { base.Write(d); d["tag"] = Tag; d["prompt"] = Prompt; }
        internal override void Read(Dictionary<string, string> d) { base.Read(d); Tag = d["tag"]; Prompt = d["prompt"]; }
    }

    public partial class MxDrawMTextClass
    {
        internal MxDrawPoint loc = new MxDrawPointClass();
        public string Contents { get; set; } = "";
        public MxDrawPoint Location { get => G.P(loc); set { AssertWriteEnabled(); loc = G.P(value); } }
        public double TextHeight { get; set; } = 2.5;
        public double Rotation { get; set; }
        public double Width { get; set; }
        internal override string DxfName => "MTEXT";
        internal override IEnumerable<MxDrawPoint> ExtentPoints()
        {
            var lines = (Contents ?? "").Replace("\\P", "\n").Split('\n');
            double w = Width > 0 ? Width : lines.Max(l => l.Length) * TextHeight * 0.7, h = lines.Length * TextHeight * 1.5;
            double c = Math.Cos(Rotation), s = Math.Sin(Rotation);
            foreach (var (u, v) in new[] { (0.0, 0.0), (w, 0.0), (w, -h), (0.0, -h) }) yield return new MxDrawPointClass(loc.x + u * c - v * s, loc.y + u * s + v * c);
        }
        internal override void Xf(MxDrawMatrix3dClass m) { var d = G.T(m, new MxDrawPointClass(loc.x + Math.Cos(Rotation), loc.y + Math.Sin(Rotation))); loc = G.T(m, loc); TextHeight *= m.Scale; Width *= m.Scale; Rotation = G.Norm(Math.Atan2(d.y - loc.y, d.x - loc.x)); }
        internal override void Write(Dictionary<string, string> d) { d["text"] = Contents; d["loc"] = G.Ps(loc); d["h"] = G.Num(TextHeight); d["rot"] = G.Num(Rotation); d["w"] = G.Num(Width); }
        internal override void Read(Dictionary<string, string> d) { Contents = d["text"]; loc = G.Pp(d["loc"]); TextHeight = G.D(d["h"]); Rotation = G.D(d["rot"]); Width = G.D(d["w"]); }
    }

    public partial class MxDrawBlockReferenceClass
    {
        internal MxDrawPoint pos = new MxDrawPointClass(); internal string bname = ""; internal long bid;
        // The block is kept by record id once in a database (so a renamed record keeps its references), else by name.
        internal MxDrawBlockTableRecordClass Rec()
        {
            var db = Db ?? MxDrawDatabaseClass.Current; if (db == null) return null;
            if (Db != null && bid != 0 && db.Objs.TryGetValue(bid, out var o) && o is MxDrawBlockTableRecordClass r && !r.Erased) return r;
            var r2 = db.Blocks.GetAt(bname, false) as MxDrawBlockTableRecordClass; if (r2 != null && Db != null) bid = r2.Id; return r2;
        }
        internal string block { get => Rec()?.Name ?? bname; set { bname = value; bid = 0; } }
        internal List<MxDrawAttributeClass> Attrs = new List<MxDrawAttributeClass>();
        internal MxDrawScale3dClass scale = new MxDrawScale3dClass();
        public MxDrawPoint Position { get => G.P(pos); set { AssertWriteEnabled(); pos = G.P(value); } }
        public double Rotation { get; set; }
        public MxDrawScale3d ScaleFactors { get => scale; set { AssertWriteEnabled(); scale = new MxDrawScale3dClass { sx = value.sx, sy = value.sy, sz = value.sz }; } }
        public string GetBlockName() => block;
        public MxDrawBlockTableRecord BlockTableRecord => Rec();
        public int AttributeCount => Attrs.Count;
        public MxDrawAttribute AttributeItem(int index) => Attrs[index];
        public MxDrawAttribute AppendAttribute() { var a = new MxDrawAttributeClass { Db = Db }; a.CopyLook(this); Attrs.Add(a); return a; }
        internal override string DxfName => "INSERT";
        internal MxDrawMatrix3dClass Matrix()
        {
            var m = new MxDrawMatrix3dClass(); double c = Math.Cos(Rotation), s = Math.Sin(Rotation); var rec = (MxDrawBlockTableRecordClass)BlockTableRecord; var o = rec?.origin ?? new MxDrawPointClass();
            m.M[0, 0] = c * scale.sx; m.M[0, 1] = -s * scale.sy; m.M[1, 0] = s * scale.sx; m.M[1, 1] = c * scale.sy; m.M[2, 2] = scale.sz;
            m.M[0, 3] = pos.x - (m.M[0, 0] * o.x + m.M[0, 1] * o.y); m.M[1, 3] = pos.y - (m.M[1, 0] * o.x + m.M[1, 1] * o.y); m.M[2, 3] = pos.z;
            return m;
        }
        public override MxDrawResbuf Explode()
        {
            var r = new MxDrawResbufClass(); var rec = (MxDrawBlockTableRecordClass)BlockTableRecord; if (rec == null) return r;
            var m = Matrix();
            foreach (var e in rec.Entities())
            {
                if (e is MxDrawAttributeDefinitionClass) continue;
                var c = (MxDrawEntityClass)e.Clone(); c.Xf(m);
                if (c.layer == null || c.layer == "0") { c.layer = layer; } if (c.color.IsByBlock()) c.color = color.Dup();
                r.AddObject(c);
            }
            foreach (var a in Attrs) if (!a.IsInvisible) r.AddObject(a.Clone());
            return r;
        }
        internal override bool Extents(ref double x0, ref double y0, ref double x1, ref double y1)
        {
            bool any = false;
            foreach (var kv in ((MxDrawResbufClass)Explode()).L) if (kv.Value is MxDrawEntityClass e) any |= e.Extents(ref x0, ref y0, ref x1, ref y1);
            if (!any) { x0 = Math.Min(x0, pos.x); y0 = Math.Min(y0, pos.y); x1 = Math.Max(x1, pos.x); y1 = Math.Max(y1, pos.y); }
            return true;
        }
        internal override void Xf(MxDrawMatrix3dClass m)
        {
            var d = G.T(m, new MxDrawPointClass(pos.x + Math.Cos(Rotation), pos.y + Math.Sin(Rotation))); pos = G.T(m, pos);
            Rotation = G.Norm(Math.Atan2(d.y - pos.y, d.x - pos.x)); scale.sx *= m.Scale; scale.sy *= m.Mirrors ? -m.Scale : m.Scale;
            foreach (var a in Attrs) a.Xf(m);
        }
        internal override void CopyGeom() { bname = block; bid = 0; scale = new MxDrawScale3dClass { sx = scale.sx, sy = scale.sy, sz = scale.sz }; Attrs = Attrs.Select(a => (MxDrawAttributeClass)a.Clone()).ToList(); }
        internal override void Write(Dictionary<string, string> d) { d["pos"] = G.Ps(pos); d["block"] = block; d["rot"] = G.Num(Rotation); d["scale"] = G.Num(scale.sx) + "," + G.Num(scale.sy) + "," + G.Num(scale.sz); }
        internal override void Read(Dictionary<string, string> d) { pos = G.Pp(d["pos"]); block = d["block"]; Rotation = G.D(d["rot"]); var s = G.Pp(d["scale"]); scale = new MxDrawScale3dClass { sx = s.x, sy = s.y, sz = s.z }; }
    }

    public partial class MxDrawHatchClass
    {
        internal List<MxDrawPolylineClass> Loops = new List<MxDrawPolylineClass>();
        public string PatternName { get; set; } = "SOLID";
        public int HatchStyle { get; set; }
        public double PatternScale { get; set; } = 1;
        public double PatternAngle { get; set; }
        internal override string DxfName => "HATCH";
        // A loop is given as points (code 10) each optionally followed by its bulge (code 42), or as
        // curve objects; looptype is kept for the caller only.
        public bool AppendLoop(int loopType, MxDrawResbuf loop)
        {
            AssertWriteEnabled(); var pl = new MxDrawPolylineClass { IsClosedStatus = true };
            foreach (var kv in ((MxDrawResbufClass)loop).L)
            {
                if (kv.Value is MxDrawPoint p) pl.AddVertexAt(p, 0, 0, 0);
                else if (kv.Value is double b && pl.NumVerts > 0) pl.SetBulgeAt(pl.NumVerts - 1, b);
                else if (kv.Value is MxDrawPolylineClass opl) foreach (var v in opl.Vs) pl.AddVertexAt(v.P, v.B, 0, 0);
                else if (kv.Value is MxDrawCurveClass c) foreach (var s in c.Segments()) pl.AddVertexAt(s.At(0), s.IsArc ? Math.Tan(s.Sw / 4) : 0, 0, 0);
                else if (kv.Value is long id && (Db ?? MxDrawDatabaseClass.Current)?.ObjectIdToObject(id) is MxDrawCurveClass ic) foreach (var s in ic.Segments()) pl.AddVertexAt(s.At(0), s.IsArc ? Math.Tan(s.Sw / 4) : 0, 0, 0);
            }
            if (pl.NumVerts < 2) return false;
            Loops.Add(pl); return true;
        }
        public int NumLoops => Loops.Count;
        public MxDrawResbuf GetPolylines() { var r = new MxDrawResbufClass(); foreach (var l in Loops) { var c = (MxDrawPolylineClass)l.Clone(); c.CopyLook(this); r.AddObject(c); } return r; }
        public override MxDrawResbuf Explode() => GetPolylines();
        internal override bool Extents(ref double x0, ref double y0, ref double x1, ref double y1) { bool any = false; foreach (var l in Loops) any |= l.Extents(ref x0, ref y0, ref x1, ref y1); return any; }
        internal override void Xf(MxDrawMatrix3dClass m) { foreach (var l in Loops) l.Xf(m); PatternScale *= m.Scale; }
        internal override void CopyGeom() { Loops = Loops.Select(l => (MxDrawPolylineClass)l.Clone()).ToList(); }
        internal override void Write(Dictionary<string, string> d) { d["pattern"] = PatternName; d["style"] = HatchStyle.ToString(); d["pscale"] = G.Num(PatternScale); d["pangle"] = G.Num(PatternAngle); for (int i = 0; i < Loops.Count; i++) { var t = new Dictionary<string, string>(); Loops[i].Write(t); d["loop" + i] = t["v"]; } }
        internal override void Read(Dictionary<string, string> d)
        {
            PatternName = d["pattern"]; HatchStyle = int.Parse(d["style"]); PatternScale = G.D(d["pscale"]); PatternAngle = G.D(d["pangle"]);
            for (int i = 0; d.ContainsKey("loop" + i); i++) { var p = new MxDrawPolylineClass(); p.Read(new Dictionary<string, string> { ["v"] = d["loop" + i], ["closed"] = "1" }); Loops.Add(p); }
        }
    }

    public partial class MxDrawDimensionClass
    {
        internal MxDrawPoint p1 = new MxDrawPointClass(), p2 = new MxDrawPointClass(), dl = new MxDrawPointClass();
        internal Dictionary<int, double> Vars = new Dictionary<int, double>();
        public MxDrawPoint XLine1Point { get => G.P(p1); set { AssertWriteEnabled(); p1 = G.P(value); } }
        public MxDrawPoint XLine2Point { get => G.P(p2); set { AssertWriteEnabled(); p2 = G.P(value); } }
        public MxDrawPoint DimLinePoint { get => G.P(dl); set { AssertWriteEnabled(); dl = G.P(value); } }
        public string DimensionStyle { get; set; } = "Standard";
        public string DimensionText { get; set; } = "";
        public void SetDimVarDouble(int code, double val) { AssertWriteEnabled(); Vars[code] = val; }
        public void SetDimVarInt(int code, int val) { AssertWriteEnabled(); Vars[code] = val; }
        public double GetDimVarDouble(int code) => Vars.TryGetValue(code, out var v) ? v : 0;
        public void RecomputeDimBlock(bool isForce = true) { }
        public virtual double Measurement() => p1.DistanceTo(p2);
        internal override string DxfName => "DIMENSION";
        internal override IEnumerable<MxDrawPoint> ExtentPoints() => new[] { p1, p2, dl };
        internal override void Xf(MxDrawMatrix3dClass m) { p1 = G.T(m, p1); p2 = G.T(m, p2); dl = G.T(m, dl); }
        internal override void CopyGeom() { Vars = new Dictionary<int, double>(Vars); }
        internal override void Write(Dictionary<string, string> d) { d["p1"] = G.Ps(p1); d["p2"] = G.Ps(p2); d["dl"] = G.Ps(dl); d["style"] = DimensionStyle; d["text"] = DimensionText; d["vars"] = string.Join(";", Vars.Select(v => v.Key + "=" + G.Num(v.Value))); }
        internal override void Read(Dictionary<string, string> d)
        {
            p1 = G.Pp(d["p1"]); p2 = G.Pp(d["p2"]); dl = G.Pp(d["dl"]); DimensionStyle = d["style"]; DimensionText = d["text"];
            foreach (var v in d["vars"].Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries)) { var kv = v.Split('='); Vars[int.Parse(kv[0])] = G.D(kv[1]); }
        }
    }

    public partial class MxDrawDimAlignedClass
    {
        internal override string DxfName => "ALIGNEDDIMENSION";
    }

    public partial class MxDrawDimRotatedClass
    {
        public double Rotation { get; set; }
        internal override string DxfName => "ROTATEDDIMENSION";
        public override double Measurement() => Math.Abs((p2.x - p1.x) * Math.Cos(Rotation) + (p2.y - p1.y) * Math.Sin(Rotation));
        internal override void Write(Dictionary<string, string> d) { base.Write(d); d["rot"] = G.Num(Rotation); }
        internal override void Read(Dictionary<string, string> d) { base.Read(d); Rotation = G.D(d["rot"]); }
    }

    public partial class MxDrawSolidClass
    {
        internal MxDrawPoint[] P = { new MxDrawPointClass(), new MxDrawPointClass(), new MxDrawPointClass(), new MxDrawPointClass() };
        public MxDrawPoint GetPointAt(int index) => G.P(P[index]);
        public void SetPointAt(int index, MxDrawPoint pt) { AssertWriteEnabled(); P[index] = G.P(pt); }
        internal override string DxfName => "SOLID";
        internal override IEnumerable<MxDrawPoint> ExtentPoints() => P;
        internal override void Xf(MxDrawMatrix3dClass m) { for (int i = 0; i < 4; i++) P[i] = G.T(m, P[i]); }
        internal override void CopyGeom() { P = P.Select(G.P).ToArray<MxDrawPoint>(); }
        internal override void Write(Dictionary<string, string> d) { d["p"] = string.Join(";", P.Select(G.Ps)); }
        internal override void Read(Dictionary<string, string> d) { P = d["p"].Split(';').Select(G.Pp).ToArray<MxDrawPoint>(); }
    }

    public partial class MxDrawPointEntityClass
    {
        internal MxDrawPoint pos = new MxDrawPointClass();
        public MxDrawPoint Position { get => G.P(pos); set { AssertWriteEnabled(); pos = G.P(value); } }
        internal override string DxfName => "POINT";
        internal override IEnumerable<MxDrawPoint> ExtentPoints() => new[] { pos };
        internal override void Xf(MxDrawMatrix3dClass m) { pos = G.T(m, pos); }
        internal override void Write(Dictionary<string, string> d) { d["pos"] = G.Ps(pos); }
        internal override void Read(Dictionary<string, string> d) { pos = G.Pp(d["pos"]); }
    }

    public partial class MxDrawMcCmColorClass
    {
        internal bool IsByBlock() => !_rgb && _index == 0;
        internal MxDrawMcCmColorClass Dup() => (MxDrawMcCmColorClass)MemberwiseClone();
    }
}
