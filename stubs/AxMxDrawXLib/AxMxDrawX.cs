// Stand-in for the MxDraw CAD ActiveX control (AxMxDrawXLib.AxMxDrawX): a plain Windows Forms control that
// holds one in-memory drawing (MxDrawXLib stand-in) and a command line under the drawing area, where
// prompts ask and the user (or SendStringToExecute) answers. Nothing is rendered.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;
using MxDrawXLib;

namespace AxMxDrawXLib
{
    public partial class AxMxDrawX : UserControl, ISupportInitialize, IMxControl
    {
        MxDrawDatabaseClass db = new MxDrawDatabaseClass();
        readonly AxMxDrawXEventMulticaster sink;
        readonly Panel drawArea = new Panel { Dock = DockStyle.Fill };
        readonly Panel cmdPanel = new Panel { Dock = DockStyle.Bottom, Height = 24 };
        readonly Label promptLabel = new Label { Dock = DockStyle.Left, AutoSize = true };
        readonly TextBox cmdLine = new TextBox { Dock = DockStyle.Fill };
        readonly List<string> pending = new List<string>();
        readonly Stack<string> running = new Stack<string>();
        readonly Dictionary<string, double> layerBright = new Dictionary<string, double>(StringComparer.OrdinalIgnoreCase);
        string typed; bool waiting, stopAll, showCmd = true;
        double vx0 = 0, vy0 = 0, vx1 = 1000, vy1 = 1000;
        MxDrawPoint lastInput;

        public AxMxDrawX()
        {
            sink = new AxMxDrawXEventMulticaster(this); Attach(db);
            Application.Idle += OnIdle; Disposed += (s, e) => Application.Idle -= OnIdle;
            cmdPanel.Controls.Add(cmdLine); cmdPanel.Controls.Add(promptLabel);
            Controls.Add(drawArea); Controls.Add(cmdPanel);
            cmdLine.KeyDown += (s, e) =>
            {
                if (e.KeyCode == Keys.Enter) { e.SuppressKeyPress = true; var t = cmdLine.Text; cmdLine.Clear(); if (waiting) typed = t; else RunCommand(t); }
                else if (e.KeyCode == Keys.Escape) { e.SuppressKeyPress = true; cmdLine.Clear(); if (waiting) typed = null; stopEsc = waiting; }
            };
        }
        bool stopEsc;

        void Attach(MxDrawDatabaseClass d)
        {
            db = d; d.Events = sink;
            d.Modified += (o, erased) => sink.ObjectModifyed(o.ObjectID, erased);
        }

        public AxHost.State OcxState { get; set; }
        public void BeginInit() { }
        public void EndInit() { sink.InitComplete(); }

        // ---- the command line ----
        public bool ShowCommandWindow { get => showCmd; set { showCmd = value; cmdPanel.Visible = value || waiting; } }
        public bool ShowToolBars { get; set; }
        public bool ShowStatusBar { get; set; }
        public void ShowToolBar(string name, bool show) { }
        public string CommandLineHistory { get; private set; } = "";
        void Echo(string s) => CommandLineHistory += s + Environment.NewLine;

        MxDrawDatabase IMxControl.Database => db;
        // A prompt's question: answered from what was queued, else from the text box while messages are pumped.
        string IMxControl.Ask(string message)
        {
            if (stopAll) { if (running.Count == 0) stopAll = false; return null; }
            if (pending.Count > 0) { var a = Next(); Echo(message + a); return Note(a); }
            promptLabel.Text = message; cmdPanel.Visible = true; waiting = true; typed = null; stopEsc = false;
            bool got = false;
            try
            {
                while (!IsDisposed && !stopAll)
                {
                    if (pending.Count > 0) { typed = Next(); got = true; break; }
                    if (typed != null || stopEsc) { got = typed != null; break; }
                    Application.DoEvents(); System.Threading.Thread.Sleep(5);
                }
            }
            finally
            {
                waiting = false; promptLabel.Text = ""; cmdPanel.Visible = showCmd;
                if (stopAll && running.Count == 0) { stopAll = false; sink.CommandEnded(""); } // a prompt outside any command was stopped
            }
            var r = got ? typed : null; Echo(message + (r ?? "*Cancel*")); return Note(r);
        }
        string Note(string a)
        {
            var p = a?.Trim().Split(' ')[0]; if (p != null && p.Contains(","))
            { var f = p.TrimStart('@').Split(','); if (f.Length >= 2 && double.TryParse(f[0], System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out var x) && double.TryParse(f[1], System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out var y)) lastInput = new MxDrawPointClass { x = x, y = y }; }
            return a;
        }

        string Next() { var a = pending[0]; pending.RemoveAt(0); return a; }
        // Lines of text (separated by Enter) wait in order: the next prompts take them as answers; what is
        // still there when the program is idle and no prompt waits runs as a command of the control.
        public void SendStringToExecute(string text)
        {
            var parts = (text ?? "").Replace("\r\n", "\n").Split('\r', '\n');
            for (int i = 0; i < parts.Length; i++) if (i < parts.Length - 1 || parts[i] != "") pending.Add(parts[i]);
        }
        void OnIdle(object sender, EventArgs e) { while (!waiting && running.Count == 0 && pending.Count > 0 && !IsDisposed) RunCommand(Next()); }
        public void SendStringToExecuteFun(string text, object param) => SendStringToExecute(text);
        void RunCommand(string line)
        {
            var words = line.Trim().Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries); if (words.Length == 0) return;
            var name = words[0].ToLowerInvariant();
            pending.InsertRange(0, words.Skip(1));
            Echo("命令: " + line.Trim());
            switch (name)
            {
                case "u": case "undo": Begin(name); db.Undo.Back(); End(name); break;
                case "redo": Begin(name); db.Undo.Forward(); End(name); break;
                case "zoom": Begin(name); var a = words.Length > 1 ? Next() : ((IMxControl)this).Ask("[全部(A)/窗口(W)]:"); if (string.Equals(a, "a", StringComparison.OrdinalIgnoreCase)) ZoomAll(); End(name); break;
                case "regen": Regen(); break;
                default: pending.Clear(); Echo("未知命令\"" + words[0] + "\"。"); break;
            }
        }
        void Begin(string name) { if (name != "u" && name != "undo" && name != "redo") db.Undo.Mark(); running.Push(name); sink.CommandWillStart(name); }
        void End(string name) { running.Pop(); pending.Clear(); sink.CommandEnded(name); }

        public bool IsRuningCommand() { string n = null; return IsRuningCommand(ref n); }
        public bool IsRuningCommand(ref string name) { if (running.Count == 0 && !waiting) return false; name = running.Count > 0 ? running.Peek() : ""; return true; }
        public void StopAllCommand() { if (running.Count == 0 && !waiting) return; stopAll = true; pending.Clear(); }
        // Runs the program's command id through ImplementCommandEvent, as the control does.
        public bool DoCommand(int id)
        {
            var name = "DoCommand" + id; db.Undo.Mark(); Begin(name);
            try { sink.ImplementCommandEvent((short)id); }
            finally { End(name); if (running.Count == 0) stopAll = false; }
            return true;
        }

        // ---- the drawing ----
        public void MakeCurrentOcx() { Prompt.Host = this; MxDrawDatabaseClass.Current = db; }
        public MxDrawDatabase GetDatabase() => db;
        public MxDrawMcDbObject ObjectIdToObject(long id) => db.ObjectIdToObject(id);
        public MxDrawMcDbObject HandleToObject(string handle) => db.HandleToObject(handle);
        public MxDrawDictionary GetNamedObjectsDictionary() => db.GetNamedObjectsDictionary();
        public MxDrawBlockTable GetBlockTable() => db.GetBlockTable();
        public string LayerName { get => db.CurrentlyLayerName; set { if (!db.Layers.Has(value)) db.Layers.Add(value); db.CurrentlyLayerName = value; } }
        public string TextStyle { get => db.CurrentlyTextStyle; set => db.CurrentlyTextStyle = value; }
        public int DrawColor { get; set; } = 256;
        // The line type entities drawn through the control take ("" or "ByLayer": the layer's).
        public string LineType { get; set; } = "";
        public long AddLayer(string name) => ((MxDrawLayerTableRecordClass)db.Layers.Add(name)).ObjectID;
        public void Erase(long id) => (db.ObjectIdToObject(id) as MxDrawMcDbObjectClass)?.Erase();
        // A named group: an xrecord of object ids under "ACAD_GROUP" in the named-object dictionary; null when there is none.
        public MxDrawResbuf GetGroup(string name) => ((db.Named.GetAt("ACAD_GROUP") as MxDrawDictionaryClass)?.GetAt(name) as MxDrawXRecordClass)?.GetXRecordData();
        public long AddTextStyle2(string name, string fontName, double xScale) { var r = (MxDrawTextStyleTableRecordClass)db.TextStyles.Add(name); r.FileName = fontName; r.XScale = xScale; return r.ObjectID; }
        long Put(MxDrawEntityClass e) { e.Layer = db.CurrentlyLayerName; if (DrawColor != 256) e.colorIndex = DrawColor; if (!string.IsNullOrEmpty(LineType)) e.LineType = LineType; return ((MxDrawBlockTableRecordClass)db.CurrentSpace()).AddEntity(e); }
        public long DrawEntity(MxDrawEntity ent) => ((MxDrawBlockTableRecordClass)db.CurrentSpace()).AddEntity(ent);
        public long DrawLine(double x1, double y1, double x2, double y2) => Put(new MxDrawLineClass { StartPoint = P(x1, y1), EndPoint = P(x2, y2) });
        public long DrawCircle(double cx, double cy, double radius) => Put(new MxDrawCircleClass { Center = P(cx, cy), Radius = radius });
        public long DrawArc1(double cx, double cy, double radius, double startAngle, double endAngle) => Put(new MxDrawArcClass { Center = P(cx, cy), Radius = radius, StartAngle = startAngle, EndAngle = endAngle });
        public long DrawPoint(double x, double y) => Put(new MxDrawPointEntityClass { Position = P(x, y) });
        public long DrawText(double x, double y, string text, double height, double rotation, MCAD_McHorizontalAlignment horizontalMode, MCAD_McVerticalAlignment verticalMode)
            => Put(new MxDrawTextClass { TextString = text, Height = height, Rotation = rotation, HorizontalMode = horizontalMode, VerticalMode = verticalMode, Position = P(x, y), AlignmentPoint = P(x, y), TextStyle = TextStyle });
        public long DrawMText(double x, double y, string contents, double height = 2.5, double width = 0, double rotation = 0, int attachment = 1)
            => Put(new MxDrawMTextClass { Contents = contents, Location = P(x, y), TextHeight = height, Width = width, Rotation = rotation });
        public long DrawDimAligned(double x1, double y1, double x2, double y2, double x3, double y3) => Put(new MxDrawDimAlignedClass { XLine1Point = P(x1, y1), XLine2Point = P(x2, y2), DimLinePoint = P(x3, y3) });
        public string GetMTextContent(long id) => (db.ObjectIdToObject(id) as MxDrawMTextClass)?.Contents ?? "";
        static MxDrawPoint P(double x, double y) => new MxDrawPointClass { x = x, y = y };

        // Draw order: kept as the entity's "drawOrder" property; a larger number draws later (on top).
        public void SetEntityDrawOrder(long id, int order) { var r = new MxDrawResbufClass(); r.AddLong(order); (db.ObjectIdToObject(id) as MxDrawMcDbObjectClass)?.SetProp("drawOrder", r); }
        public int GetEntityDrawOrder(long id) => (db.ObjectIdToObject(id) as MxDrawMcDbObjectClass)?.DrawOrder ?? 0;

        // ---- selection ----
        public MxDrawSelectionSet NewSelectionSet() => new MxDrawSelectionSetClass();
        public void AddCurrentSelect(long id, bool isHighlight = true, bool isRaiseEvent = false)
        {
            if (db.ObjectIdToObject(id) is MxDrawEntityClass e && !db.Selection.Contains(id)) { db.Selection.Add(id); if (isHighlight) e.Highlight(true); if (isRaiseEvent) sink.SelectModified(db.Selection.ToArray(), Modified(e), true); }
        }
        // The event's pModifyId: a resbuf of the entities added or removed, as the handlers read it.
        static MxDrawResbuf Modified(params MxDrawEntity[] es) { var r = new MxDrawResbufClass(); foreach (var e in es) r.AddObject(e); return r; }
        public void ClearCurrentSelect()
        {
            var gone = db.Selected().ToArray(); foreach (var e in gone) e.Highlight(false);
            var had = db.Selection.Count > 0; db.Selection.Clear(); if (had) sink.SelectModified(new long[0], Modified(gone), false);
        }
        public void EnableGripPoint(bool enable) { }

        // ---- view ----
        public void UpdateDisplay() => drawArea.Invalidate();
        public void Regen() => drawArea.Invalidate();
        public void ZoomWindow(double minX, double minY, double maxX, double maxY) { vx0 = Math.Min(minX, maxX); vy0 = Math.Min(minY, maxY); vx1 = Math.Max(minX, maxX); vy1 = Math.Max(minY, maxY); }
        public void ZoomAll() { double a = 0, b = 0, c = 0, d = 0; if (GetMcDbDatabaseBound(ref a, ref b, ref c, ref d)) ZoomWindow(a, b, c, d); }
        public void PutEntityInView(long id, double percent = 80)
        {
            MxDrawPoint a = null, b = null; if (!((db.ObjectIdToObject(id) as MxDrawEntity)?.GetBoundingBox(ref a, ref b) ?? false)) return;
            double f = 100 / Math.Max(1, percent), cx = (a.x + b.x) / 2, cy = (a.y + b.y) / 2, w = (b.x - a.x) * f / 2, h = (b.y - a.y) * f / 2;
            ZoomWindow(cx - w, cy - h, cx + w, cy + h);
        }
        public bool GetMcDbDatabaseBound(ref double minX, ref double minY, ref double maxX, ref double maxY)
        {
            double x0 = double.MaxValue, y0 = double.MaxValue, x1 = double.MinValue, y1 = double.MinValue; bool any = false;
            foreach (var e in ((MxDrawBlockTableRecordClass)db.CurrentSpace()).Entities()) any |= e.Extents(ref x0, ref y0, ref x1, ref y1);
            if (any) { minX = x0; minY = y0; maxX = x1; maxY = y1; }
            return any;
        }
        double Scale => Math.Max((vx1 - vx0) / Math.Max(1, drawArea.ClientSize.Width), (vy1 - vy0) / Math.Max(1, drawArea.ClientSize.Height));
        public MxDrawPoint ViewToDocCoord(double x, double y) => P(vx0 + x * Scale, vy1 - y * Scale);
        public MxDrawPoint DocToViewCoord(double x, double y) => P((x - vx0) / Scale, (vy1 - y) / Scale);
        public MxDrawPoint DocToScreenCoord(double x, double y) { var v = DocToViewCoord(x, y); var s = drawArea.PointToScreen(new System.Drawing.Point((int)v.x, (int)v.y)); return P(s.X, s.Y); }
        public double ViewLongToDocCoord(double length) => length * Scale;
        public MxDrawPoint GetInputCursorPos() => lastInput ?? P(0, 0);
        public void SaveCursor() { }
        public void RestoreCursor() { }
        public void SetCurrentLayout(string name) { }
        public void SetSysVarLong(string name, int value) { sysVars[name] = value; sink.SysVarChanged(name); }
        public int GetSysVarLong(string name) => sysVars.TryGetValue(name, out var v) ? v : 0;
        readonly Dictionary<string, int> sysVars = new Dictionary<string, int>(StringComparer.OrdinalIgnoreCase);
        // A popup menu file of the control's own format is not read here; no item is picked.
        public int TrackPopupMenu(double x, double y, string menuFile) => 0;

        // ---- files ----
        public string GetFileName() => db.FileName;
        public bool OpenDwgFile(string path)
        {
            var d = new MxDrawDatabaseClass(); if (!d.ReadDwgFile(path)) return false;
            Attach(d); MxDrawDatabaseClass.Current = db; layerBright.Clear(); sink.OpenFileComplete(); return true;
        }
        public bool SaveDwgFile(string path) => db.SaveAs(path);
        public bool ReadBinStream(object bytes, string password, int flags)
        {
            if (!(bytes is byte[] b)) return false;
            var d = new MxDrawDatabaseClass();
            try { using (var s = new System.IO.MemoryStream(b)) DrawingFile.Read(d, s); } catch (System.IO.InvalidDataException) { return false; }
            Attach(d); MxDrawDatabaseClass.Current = db; sink.OpenFileComplete(); return true;
        }
        public bool WriteBinStream(ref object buffer, string password, int flags)
        {
            using (var s = new System.IO.MemoryStream()) { DrawingFile.Write(db, s); buffer = s.ToArray(); }
            return true;
        }

        // ---- event returns and the control's named functions ----
        public void SetEventRetEx(MxDrawResbuf ret) => db.EventRet = ret;
        public MxDrawResbuf CustomEventParam { get; set; }
        public MxDrawResbuf Cal(string name) => CallEx(name, null);
        public MxDrawResbuf Call(string name, object param = null) { var r = new MxDrawResbufClass(); if (param != null) r.Add(param, param is string ? 1 : param is double ? 40 : 90); return CallEx(name, r); }
        public MxDrawResbuf CallLongParam1(string name, int param) { var r = new MxDrawResbufClass(); r.AddLong(param); return CallEx(name, r); }
        public MxDrawResbuf CallEx(string name, MxDrawResbuf param)
        {
            var p = (MxDrawResbufClass)param ?? new MxDrawResbufClass(); var r = new MxDrawResbufClass(); string n = running.Count > 0 ? running.Peek() : null;
            switch (name)
            {
                case "Mx_UndoMark": db.Undo.Mark(); break;
                case "Mx_CanUndo": r.AddString(db.Undo.CanBack ? "Ok" : "Failed"); return r;
                case "Mx_CanRedo": r.AddString(db.Undo.CanForward ? "Ok" : "Failed"); return r;
                case "Mx_IsRuningCommand": r.AddString(n != null || waiting ? "Ok" : "Failed"); r.AddString(n ?? ""); return r;
                case "Mx_IsErased": r.AddString(db.Objs.TryGetValue(p.AtObjectId(0), out var o) && o.Erased ? "Ok" : "Failed"); return r;
                case "Mx_ClearAllHighlight": foreach (var e in db.Objs.Values.OfType<MxDrawEntityClass>()) e.Highlight(false); break;
                case "Mx_NewSelectionSet": r.AddObject(NewSelectionSet()); break;
                case "Mx_AddCurrentSelectEx": for (int i = 0; i < p.Count; i++) AddCurrentSelect(p.AtObjectId(i), true, false); break;
                case "Mx_GetLayerBright": if (!db.Layers.Has(p.AtString(0))) { r.AddString("Failed"); return r; } r.AddString("Ok"); r.AddDouble(layerBright.TryGetValue(p.AtString(0), out var bv) ? bv : 100); return r;
                case "Mx_SetLayerBright": if (!db.Layers.Has(p.AtString(0))) { r.AddString("Failed"); return r; } layerBright[p.AtString(0)] = p.AtDouble(1); break;
                case "Mx_SetPreviousInputPoint": lastInput = p.Count > 0 ? p.AtPoint(0) : null; break;
                case "Mx_ClearPreviousInputPoint": lastInput = null; break;
                case "Mx_GetMcEdJigExitStatus": r.AddString("Ok"); r.AddLong(Prompt.LastExit); return r;
                case "MxDrawInsertDwg": case "Mx_Marge":
                    if (!MxDrawDatabaseClass.Live.TryGetValue(p.AtObjectId(0), out var src)) { r.AddString("Failed"); return r; }
                    foreach (var l in src.Layers.Recs.Where(x => !x.Erased)) if (!db.Layers.Has(l.Name)) { var nl = (MxDrawLayerTableRecordClass)db.Layers.Add(l.Name); var sl = (MxDrawLayerTableRecordClass)l; nl.Color = sl.Color; nl.IsOff = sl.IsOff; nl.IsLocked = sl.IsLocked; nl.IsFrozen = sl.IsFrozen; }
                    db.Insert(src); break;
                default: Echo("未知函数\"" + name + "\"。"); r.AddString("Failed"); return r;
            }
            r.AddString("Ok"); return r;
        }
    }
}
