// Stand-in for the MxDraw CAD control's COM library (MxDrawXLib): the drawing file (one plain text format
// of the stand-in's own for .dwg/.mxg/.dxf files and binary streams) and the undo log.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;

namespace MxDrawXLib
{
    // One line per object: Kind<TAB>id<TAB>owner<TAB>key=value<TAB>...; values escape \t, \n and \\.
    internal static class DrawingFile
    {
        const string Head = "MXDRAW-STANDIN-DRAWING 1";
        static string Esc(string s) => (s ?? "").Replace("\\", "\\\\").Replace("\t", "\\t").Replace("\n", "\\n").Replace("\r", "\\r");
        static string Unesc(string s)
        {
            var b = new StringBuilder();
            for (int i = 0; i < s.Length; i++)
                if (s[i] == '\\' && i + 1 < s.Length) { var c = s[++i]; b.Append(c == 't' ? '\t' : c == 'n' ? '\n' : c == 'r' ? '\r' : c); } else b.Append(s[i]);
            return b.ToString();
        }
        static string Val(object v) => v is int i ? "i" + i : v is long l ? "l" + l : v is double d ? "d" + G.Num(d) : v is MxDrawPoint p ? "p" + G.Ps(p) : v is MxDrawMcDbObjectClass o ? "o" + o.Id : "s" + Convert.ToString(v, System.Globalization.CultureInfo.InvariantCulture);
        static object Parse(MxDrawDatabaseClass db, string s, List<Action> later, Action<object> set)
        {
            var b = s.Substring(1);
            switch (s[0]) { case 'i': return int.Parse(b); case 'l': return long.Parse(b); case 'd': return G.D(b); case 'p': return G.Pp(b); case 'o': later.Add(() => set(db.Objs.TryGetValue(long.Parse(b), out var o) ? o : null)); return null; default: return b; }
        }
        static string Rb(MxDrawResbufClass r) => string.Join("\u001f", r.L.Select(kv => kv.Key + ":" + Val(kv.Value)));
        static MxDrawResbufClass PRb(MxDrawDatabaseClass db, string s, List<Action> later)
        {
            var r = new MxDrawResbufClass(); if (s == "") return r;
            foreach (var it in s.Split('\u001f')) { var i = it.IndexOf(':'); int code = int.Parse(it.Substring(0, i)); int idx = r.L.Count; r.L.Add(new KeyValuePair<int, object>(code, null)); r.L[idx] = new KeyValuePair<int, object>(code, Parse(db, it.Substring(i + 1), later, o => r.L[idx] = new KeyValuePair<int, object>(code, o))); }
            return r;
        }

        internal static void Write(MxDrawDatabaseClass db, Stream s)
        {
            var w = new StreamWriter(s, new UTF8Encoding(false)); w.NewLine = "\n";
            w.WriteLine(Head);
            w.WriteLine("Database\t0\t0\tlayer=" + Esc(db.CurrentlyLayerName) + "\tltype=" + Esc(db.CurrentlyLineTypeName) + "\tltscale=" + G.Num(db.LinetypeScale) + "\tnext=" + db.NextId + string.Concat(db.props.Select(p => "\tprop:" + Esc(p.Key) + "=" + Esc(Rb((MxDrawResbufClass)p.Value)))));
            var order = new List<MxDrawMcDbObjectClass>();
            foreach (var t in new MxDrawSymbolTableClass[] { db.Layers, db.Linetypes, db.TextStyles, db.DimStyles, db.Blocks }) order.AddRange(t.Recs.Where(r => !r.Erased));
            foreach (var b in db.Blocks.Recs.OfType<MxDrawBlockTableRecordClass>().Where(r => !r.Erased)) order.AddRange(b.Entities().SelectMany(e => new MxDrawMcDbObjectClass[] { e }.Concat(((e as MxDrawBlockReferenceClass)?.Attrs ?? new List<MxDrawAttributeClass>()))));
            void Dict(MxDrawDictionaryClass d) { foreach (var kv in d.Items.Where(k => !k.Value.Erased)) { order.Add(kv.Value); if (kv.Value is MxDrawDictionaryClass sub) Dict(sub); } }
            Dict(db.Named);
            foreach (var o in order)
            {
                var d = new Dictionary<string, string>();
                if (o is MxDrawSymbolTableRecordClass r) d["name"] = r.Name;
                if (o is MxDrawLayerTableRecordClass l) { d["off"] = l.IsOff ? "1" : "0"; d["frozen"] = l.IsFrozen ? "1" : "0"; d["locked"] = l.IsLocked ? "1" : "0"; d["color"] = l.color.Code; d["lw"] = ((int)l.Lineweight).ToString(); d["ltype"] = l.LinetypeName; }
                if (o is MxDrawBlockTableRecordClass br) d["origin"] = G.Ps(br.origin);
                if (o is MxDrawDimStyleTableRecordClass ds) d["vars"] = string.Join(";", ds.Vars.Select(v => v.Key + "=" + G.Num(v.Value)));
                if (o is MxDrawXRecordClass x) d["data"] = Rb(x.Data);
                if (o.Owner is MxDrawDictionaryClass od) d["key"] = od.Items.First(k => k.Value == o).Key;
                if (o is MxDrawEntityClass e)
                {
                    d["layer"] = e.Layer; d["color"] = e.color.Code; d["lw"] = ((int)e.Lineweight).ToString(); d["ltype"] = e.LineType; d["ltscale"] = G.Num(e.LinetypeScale); d["visible"] = e.Visible ? "1" : "0";
                    foreach (var xd in e.XData) d["x:" + xd.Key] = string.Join("\u001f", xd.Value.Select(Val));
                    e.Write(d);
                }
                foreach (var p in o.Props) d["prop:" + p.Key] = Rb((MxDrawResbufClass)p.Value);
                w.WriteLine(o.GetType().Name.Replace("MxDraw", "").Replace("Class", "") + "\t" + o.Id + "\t" + (o.Owner?.Id ?? 0) + "\t" + string.Join("\t", d.Select(kv => Esc(kv.Key) + "=" + Esc(kv.Value))));
            }
            w.Flush();
        }

        internal static void Read(MxDrawDatabaseClass db, Stream s)
        {
            var lines = new StreamReader(s, Encoding.UTF8).ReadToEnd().Split('\n').Select(l => l.TrimEnd('\r')).Where(l => l != "").ToList();
            if (lines.Count == 0 || lines[0] != Head) throw new InvalidDataException("not a drawing of the MxDraw stand-in");
            db.Init(); db.Selection.Clear(); db.Undo.Clear(); var later = new List<Action>();
            foreach (var line in lines.Skip(1))
            {
                var f = line.Split('\t'); var kind = f[0]; long id = long.Parse(f[1]), owner = long.Parse(f[2]);
                var d = f.Skip(3).Select(x => { var i = x.IndexOf('='); return new KeyValuePair<string, string>(Unesc(x.Substring(0, i)), Unesc(x.Substring(i + 1))); }).ToDictionary(k => k.Key, k => k.Value);
                if (kind == "Database") { db.CurrentlyLayerName = d["layer"]; db.CurrentlyLineTypeName = d["ltype"]; db.LinetypeScale = G.D(d["ltscale"]); foreach (var p in d.Where(k => k.Key.StartsWith("prop:"))) db.props[p.Key.Substring(5)] = PRb(db, p.Value, later); continue; }
                var type = typeof(DrawingFile).Assembly.GetType("MxDrawXLib.MxDraw" + kind + "Class") ?? throw new InvalidDataException("unknown kind " + kind);
                var ownerObj = db.Objs.TryGetValue(owner, out var oo) ? oo : null;
                MxDrawMcDbObjectClass o;
                if (typeof(MxDrawSymbolTableRecordClass).IsAssignableFrom(type))
                {
                    var table = (MxDrawSymbolTableClass)ownerObj; var r = (MxDrawSymbolTableRecordClass)table.Get(d["name"]);
                    if (r == null) { r = (MxDrawSymbolTableRecordClass)Activator.CreateInstance(type); r.Name = d["name"]; r.Id = id; db.Reg(r); table.Adopt(r); }
                    o = r;
                }
                else { o = (MxDrawMcDbObjectClass)Activator.CreateInstance(type); o.Id = id; db.Reg(o); o.Owner = ownerObj; }
                if (o is MxDrawLayerTableRecordClass l) { l.IsOff = d["off"] == "1"; l.IsFrozen = d["frozen"] == "1"; l.IsLocked = d["locked"] == "1"; l.color = MxDrawMcCmColorClass.Parse(d["color"]); l.Lineweight = (MCAD_LWEIGHT)int.Parse(d["lw"]); l.LinetypeName = d["ltype"]; }
                if (o is MxDrawBlockTableRecordClass br) br.origin = G.Pp(d["origin"]);
                if (o is MxDrawDimStyleTableRecordClass ds) foreach (var v in d["vars"].Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries)) { var kv = v.Split('='); ds.Vars[int.Parse(kv[0])] = G.D(kv[1]); }
                if (o is MxDrawXRecordClass x) x.Data = PRb(db, d["data"], later);
                if (ownerObj is MxDrawDictionaryClass od) od.Items[d["key"]] = o;
                if (o is MxDrawEntityClass e)
                {
                    e.layer = d["layer"]; e.color = MxDrawMcCmColorClass.Parse(d["color"]); e.Lineweight = (MCAD_LWEIGHT)int.Parse(d["lw"]); e.LineType = d["ltype"]; e.LinetypeScale = G.D(d["ltscale"]); e.Visible = d["visible"] == "1";
                    foreach (var xd in d.Where(k => k.Key.StartsWith("x:")))
                    {
                        var list = new List<object>(); e.XData[xd.Key.Substring(2)] = list;
                        foreach (var v in xd.Value == "" ? new string[0] : xd.Value.Split('\u001f')) { int idx = list.Count; list.Add(null); list[idx] = Parse(db, v, later, ob => list[idx] = ob); }
                    }
                    e.Read(d);
                    if (ownerObj is MxDrawBlockTableRecordClass ob2) ob2.Ids.Add(e.Id);
                    else if (ownerObj is MxDrawBlockReferenceClass bref && e is MxDrawAttributeClass at) bref.Attrs.Add(at);
                }
                foreach (var p in d.Where(k => k.Key.StartsWith("prop:"))) o.Props[p.Key.Substring(5)] = PRb(db, p.Value, later);
            }
            foreach (var a in later) a();
        }
    }

    // Undo steps: each step keeps, per object touched, a copy of its state before the first change
    // (null for an object the step added). Undoing a step keeps the states it replaced for redo.
    internal class UndoLog
    {
        readonly MxDrawDatabaseClass db;
        readonly List<Dictionary<MxDrawMcDbObjectClass, MxDrawMcDbObjectClass>> steps = new List<Dictionary<MxDrawMcDbObjectClass, MxDrawMcDbObjectClass>>(), redo = new List<Dictionary<MxDrawMcDbObjectClass, MxDrawMcDbObjectClass>>();
        bool restoring;
        internal UndoLog(MxDrawDatabaseClass db) { this.db = db; }
        internal void Clear() { steps.Clear(); redo.Clear(); }
        internal void Mark() { if (steps.Count == 0 || steps[steps.Count - 1].Count > 0) steps.Add(new Dictionary<MxDrawMcDbObjectClass, MxDrawMcDbObjectClass>()); }
        Dictionary<MxDrawMcDbObjectClass, MxDrawMcDbObjectClass> Cur { get { if (steps.Count == 0) steps.Add(new Dictionary<MxDrawMcDbObjectClass, MxDrawMcDbObjectClass>()); return steps[steps.Count - 1]; } }
        static MxDrawMcDbObjectClass Snap(MxDrawMcDbObjectClass o) { var c = (MxDrawMcDbObjectClass)o.Clone(); c.Erased = o.Erased; return c; }
        internal void Touch(MxDrawMcDbObjectClass o) { if (restoring || o.Id == 0 || Cur.ContainsKey(o)) return; redo.Clear(); Cur[o] = Snap(o); }
        internal void Added(MxDrawMcDbObjectClass o) { if (restoring || Cur.ContainsKey(o)) return; redo.Clear(); Cur[o] = null; }
        internal bool CanBack => steps.Any(s => s.Count > 0);
        internal bool CanForward => redo.Count > 0;
        internal bool Back()
        {
            while (steps.Count > 0 && steps[steps.Count - 1].Count == 0) steps.RemoveAt(steps.Count - 1);
            if (steps.Count == 0) return false;
            var st = steps[steps.Count - 1]; steps.RemoveAt(steps.Count - 1); redo.Add(Restore(st)); return true;
        }
        internal bool Forward()
        {
            if (redo.Count == 0) return false;
            var st = redo[redo.Count - 1]; redo.RemoveAt(redo.Count - 1); steps.Add(Restore(st)); return true;
        }
        Dictionary<MxDrawMcDbObjectClass, MxDrawMcDbObjectClass> Restore(Dictionary<MxDrawMcDbObjectClass, MxDrawMcDbObjectClass> st)
        {
            var inverse = new Dictionary<MxDrawMcDbObjectClass, MxDrawMcDbObjectClass>(); restoring = true;
            try
            {
                foreach (var kv in st)
                {
                    inverse[kv.Key] = Snap(kv.Key);
                    if (kv.Value == null) { kv.Key.Erased = true; db.Changed(kv.Key, true); continue; }
                    for (var t = kv.Key.GetType(); t != typeof(object); t = t.BaseType)
                        foreach (var f in t.GetFields(BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public | BindingFlags.DeclaredOnly))
                            if (f.Name != "Id" && f.Name != "Db" && f.Name != "Owner" && !f.IsInitOnly) f.SetValue(kv.Key, f.GetValue(kv.Value));
                    db.Changed(kv.Key, kv.Key.Erased);
                }
            }
            finally { restoring = false; }
            return inverse;
        }
    }
}
