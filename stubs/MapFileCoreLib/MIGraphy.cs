// Stand-in for the outside COM map engine MapFileCoreLib.MIGraphy that CadLib's CadCore drives.
// Only the members CadLib calls. It draws nothing and reads no map files; it keeps layers and
// objects in memory so that CadCore's object calls (AddObj/GetObj/GetAllObj/DelObj/EditObj) work.
// File and real coordinates are the same here (no map projection), screen = real.
using System;
using System.Collections.Generic;
using System.Linq;

namespace MapFileCoreLib
{
    public class MIGraphy
    {
        class Rec
        {
            public int Code, Type, Status, Pen, Pattern;
            public string Caption;
            public double[] Vals;
        }

        readonly SortedDictionary<int, SortedDictionary<int, Rec>> layers = new SortedDictionary<int, SortedDictionary<int, Rec>>();
        readonly Dictionary<string, KeyValuePair<int, string>> aliases = new Dictionary<string, KeyValuePair<int, string>>();
        readonly List<int> selected = new List<int>();
        int nextFid = 1;
        double viewX, viewY, viewScale = 1;

        public int FocusCaptured { get; set; } = 2;
        public int AxisCaptured { get; set; } = 2;
        public int LineCaptured { get; set; } = 2;
        public int CrossCaptured { get; set; } = 2;
        public int uprightCaptured { get; set; } = 2;
        public int mediaPtCaptured { get; set; } = 2;
        public int MoveEnable { get; set; }
        public int MouseFunc { get; set; }
        public int Tool { get; set; }
        public int AppMode { get; set; }
        public int YAxis { get; set; } = -1;
        public int Width { get; set; }
        public int Height { get; set; }
        public IntPtr FormHandle { get; set; }
        public int ctrlKey { get; set; }
        public double offsetX { get; set; }
        public double offsetY { get; set; }
        public int PaperID { get; set; }
        public int UnDoEnabled => 0;
        public int ReDoEnabled => 0;

        SortedDictionary<int, Rec> Layer(int fno)
        {
            if (!layers.TryGetValue(fno, out var l)) layers[fno] = l = new SortedDictionary<int, Rec>();
            return l;
        }

        public void OpenMapSpace(string fileName, object reserved) { layers.Clear(); aliases.Clear(); }
        public void SetSysPath(string sysPath) { }
        public void AddLayer(string fileName, string aliasName, int fno, int afterFno)
        {
            Layer(fno);
            aliases[aliasName ?? ""] = new KeyValuePair<int, string>(fno, fileName);
        }
        public void DelLayer(string aliasName, ref string fileName)
        {
            if (aliases.TryGetValue(aliasName ?? "", out var a)) { layers.Remove(a.Key); fileName = a.Value; aliases.Remove(aliasName ?? ""); }
        }
        public void DelLayerByFno(int fno, int delFile) { layers.Remove(fno); }
        public void HaveLayer(int fno, ref int ret) { ret = layers.ContainsKey(fno) ? 1 : 0; }
        public void IsLayerEmpty(int fno, ref int ret) { ret = !layers.TryGetValue(fno, out var l) || l.Count == 0 ? 1 : 0; }
        public void AddValidLayer(int fno) { }
        public void AddResourceBlock(int fno, int kind, int width, int pattern, int style, int foreColor, int backColor) { }
        public void OperateLayerParam(int fno, ref int isSelect, ref int isVisible, ref int isWriteable, ref int isCaptured, ref int maxScale, ref int minScale,
            ref int isDataNeeded, ref int isUseLayerStyle, ref int penColor, ref int penWidth, ref int brushPattern, ref int brushFore, ref int brushBack,
            ref string font, ref int symbol, ref int size, ref int fontColor, ref int isNeedLabel, ref int isLabelOverlap, ref int labelColor,
            ref int labelField, ref string labelFont, ref int labelSize, ref int labelMinView, int operation) { }
        public void OptLayerFilter(int fno, int operation, ref object filters) { }

        // The record handed back holds GetValues' numbers with the pen and pattern codes where
        // CadLib's Read expects them: in front for polylines (codes 8 and 60), behind for lines,
        // arcs, rectangles and ellipses. Other kinds are kept but not handed back (no data).
        static readonly int[] PenFirst = { 8, 60 };
        static readonly int[] PenLast = { 5, 11, 20, 26, 61 };

        public void AddObj(int objCode, int fno, ref int fid, string caption, int type, int status, int penCode, int patternCode, object vals)
        {
            if (fid <= 0) fid = nextFid;
            nextFid = Math.Max(nextFid, fid + 1);
            Layer(fno)[fid] = new Rec { Code = objCode, Caption = caption, Type = type, Status = status, Pen = penCode, Pattern = patternCode, Vals = ((double[])vals).ToArray() };
        }
        public void EditObj(int objCode, int fno, int fid, int editType, string caption, int type, int status, object vals, int penCode, int patternCode)
        {
            var l = Layer(fno);
            l.TryGetValue(fid, out var old);
            l[fid] = new Rec { Code = objCode, Caption = caption, Type = type, Status = status, Vals = ((double[])vals).ToArray(),
                Pen = penCode == -1 ? old?.Pen ?? 1 : penCode, Pattern = patternCode == -1 ? old?.Pattern ?? 0 : patternCode };
        }
        public void DelObj(int fno, int fid) { if (layers.TryGetValue(fno, out var l)) l.Remove(fid); }
        public void GetRec(int fno, int fid, ref string caption, ref int type, ref int status)
        {
            if (layers.TryGetValue(fno, out var l) && l.TryGetValue(fid, out var r)) { caption = r.Caption; type = r.Type; status = r.Status; }
        }
        public void GetObj(int fno, int fid, ref string caption, ref int type, ref int status, ref int objType, ref object data)
        {
            data = null;
            if (!layers.TryGetValue(fno, out var l) || !l.TryGetValue(fid, out var r)) return;
            caption = r.Caption; type = r.Type; status = r.Status; objType = r.Code;
            if (PenFirst.Contains(r.Code)) data = new double[] { r.Pen, r.Pattern }.Concat(r.Vals).ToArray();
            else if (PenLast.Contains(r.Code)) data = r.Vals.Concat(new double[] { r.Pen, r.Pattern }).ToArray();
        }
        public void GetAllObj(int fno, ref object ret)
        {
            ret = layers.TryGetValue(fno, out var l) && l.Count > 0 ? l.Keys.ToArray() : null;
        }
        public void GetObjByField(int fno, ref object vals, int fieldId, int fieldValue) { vals = null; }
        public void GetFidsByPenCode(int fno, int penCode, ref object vals)
        {
            var f = layers.TryGetValue(fno, out var l) ? l.Where(p => p.Value.Pen == penCode).Select(p => p.Key).ToArray() : new int[0];
            vals = f.Length > 0 ? f : null;
        }
        public void GetLayerObj(int fno, int penCode, int x1, int y1, int x2, int y2, int isCmp, ref object vals) { vals = null; }
        public void SetObjPattern(int fno, int fid, int patternCode) { if (layers.TryGetValue(fno, out var l) && l.TryGetValue(fid, out var r)) r.Pattern = patternCode; }
        public void SetObjColor(int fno, int fid, int colorCode) { if (layers.TryGetValue(fno, out var l) && l.TryGetValue(fid, out var r)) r.Pen = colorCode; }

        public void FileToReal(int fx, int fy, ref double x, ref double y) { x = fx; y = fy; }
        public void RealToFile(double x, double y, ref int fx, ref int fy) { fx = (int)Math.Round(x); fy = (int)Math.Round(y); }
        public void SrcToReal(int sx, int sy, ref double x, ref double y) { x = sx; y = sy; }
        public void RealToSrc(double x, double y, ref int sx, ref int sy) { sx = (int)Math.Round(x); sy = (int)Math.Round(y); }
        public void SetCurView(double x, double y, double scale) { viewX = x; viewY = y; viewScale = scale; }
        public void GetCurView(ref double x, ref double y, ref double scale) { x = viewX; y = viewY; scale = viewScale; }
        public void ViewAll(int[] fnos) { }
        public void LocateGraphyObj(int fno, int fid, ref int ret) { ret = layers.TryGetValue(fno, out var l) && l.ContainsKey(fid) ? 1 : 0; }

        public void AppendSelected(int fno, int fid, int repaint) { selected.Add(fno); selected.Add(fid); }
        public void RemoveSelected(int fno, int fid, int repaint)
        {
            for (int i = 0; i + 1 < selected.Count; i += 2)
                if (selected[i] == fno && selected[i + 1] == fid) { selected.RemoveRange(i, 2); return; }
        }
        public void ClearSelected(int repaint) { selected.Clear(); }
        public void GetSelectedObj(ref object ret) { ret = selected.Count > 0 ? selected.ToArray() : null; }
        public void SelectAllObj(int fno)
        {
            if (layers.TryGetValue(fno, out var l)) foreach (var fid in l.Keys) { selected.Add(fno); selected.Add(fid); }
        }
        public void SelectLayerGraphy(int x, int y, int fno, int penCode, int x2, int y2, int mode) { }
        public void GetCtrlFid(ref int fno, ref int fid) { fno = -1; fid = -1; }

        public void GetTracePS(ref int num, ref object ps) { num = 0; ps = new int[0]; }
        public void AddTracePt(int sx, int sy, int ox, int oy) { }
        public void ResetTrace() { }
        public void GetCapturePT(int x, int y) { }
        public void SetTipInfo(int tipType, string label, string value1, string value2, int inputBox, int x, int y) { }
        public void GetTipValue(ref string value1, ref string value2, ref double dValue2, ref int x, ref int y) { }

        public void SetPanelStatus(int status) { }
        public void Resize(int width, int height) { Width = width; Height = height; }
        public void MapPaint(int mode) { }
        public void AddClip(int minX, int minY, int maxX, int maxY) { }
        public void MouseClick(int button, int x, int y) { }
        public void MouseDClick(int x, int y) { }
        public void MouseDown(int button, int x, int y) { }
        public void MouseUp(int button, int x, int y) { }
        public void MouseMove(int flag, int x, int y) { }
        public void MouseWheel(int x, int y, int delta) { }
        public void KeyPress(int key) { }

        public void NewStep() { }
        public void UnDo() { }
        public void ReDo() { }
        public void Save() { }
        public void Cancel() { }
    }
}
