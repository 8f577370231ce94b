// Stand-in for the MxDraw CAD control's COM library (MxDrawXLib): the command-line prompts. A prompt asks
// the current control's command line (IMxControl, the AxMxDrawX stand-in) and reads the typed answer:
// "x,y" for a point, a point near an entity to pick it, a number, a keyword, nothing or Esc.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text.RegularExpressions;

namespace MxDrawXLib
{
    // What the library needs of the current control: ask on its command line (null = Esc / cancelled),
    // its drawing, its view.
    public interface IMxControl
    {
        string Ask(string message);
        MxDrawDatabase Database { get; }
        void ZoomWindow(double minX, double minY, double maxX, double maxY);
    }

    // The application object: works on the current control.
    public partial class MxDrawApplicationClass
    {
        public void ZoomWindow(double minX, double minY, double maxX, double maxY) => Prompt.Host?.ZoomWindow(minX, minY, maxX, maxY);
    }

    internal static class Prompt
    {
        internal static IMxControl Host;

        // How the last answer ended a prompt, as the control's "Mx_GetMcEdJigExitStatus" tells it:
        // 0 a value, 1 Esc (cancelled), 2 Enter (an empty answer).
        internal static int LastExit;

        internal static string Ask(string message)
        {
            var a = Host?.Ask(message ?? "");
            LastExit = a == null ? 1 : a.Trim() == "" ? 2 : 0;
            return a;
        }

        internal static bool TryPoint(string s, MxDrawPoint basePt, out MxDrawPointClass p)
        {
            p = null; var t = s.Trim(); bool rel = t.StartsWith("@"); if (rel) t = t.Substring(1);
            var a = t.Split(',');
            if (a.Length < 2 || a.Length > 3) return false;
            var v = new double[3];
            for (int i = 0; i < a.Length; i++) if (!double.TryParse(a[i].Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, out v[i])) return false;
            p = new MxDrawPointClass(v[0], v[1], v[2]);
            if (rel && basePt != null) { p.x += basePt.x; p.y += basePt.y; p.z += basePt.z; }
            return true;
        }

        internal static bool TryNum(string s, out double d) => double.TryParse(s.Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, out d);

        // Keywords are read from the message as in "Pick [Undo(U)/Exit(E)]": the letters in brackets, or the words.
        internal static string Keyword(string message, string answer)
        {
            var m = Regex.Match(message ?? "", @"\[([^\]]*)\]"); if (!m.Success || answer.Trim() == "") return null;
            foreach (var item in m.Groups[1].Value.Split('/'))
            {
                var k = Regex.Match(item, @"\(([^)]*)\)"); var key = k.Success ? k.Groups[1].Value : item.Trim();
                if (string.Equals(key, answer.Trim(), StringComparison.OrdinalIgnoreCase) || string.Equals(item.Trim(), answer.Trim(), StringComparison.OrdinalIgnoreCase)) return key;
            }
            return null;
        }

        internal static MxDrawDatabaseClass Db => (MxDrawDatabaseClass)Host?.Database ?? MxDrawDatabaseClass.Current;

        // The visible, unlocked model-space entity nearest to pt within the pick distance that passes the filter.
        internal static MxDrawEntityClass Pick(MxDrawPoint pt, MxDrawResbuf filter)
        {
            var db = Db; if (db == null) return null;
            var ents = ((MxDrawBlockTableRecordClass)db.CurrentSpace()).Entities().Where(e => Filter.Usable(db, e) && Filter.Match(e, filter)).ToList();
            double x0 = double.MaxValue, y0 = double.MaxValue, x1 = double.MinValue, y1 = double.MinValue;
            foreach (var e in ents) e.Extents(ref x0, ref y0, ref x1, ref y1);
            var tol = ents.Count == 0 ? 0 : Math.Max(1e-6, 0.01 * Math.Sqrt((x1 - x0) * (x1 - x0) + (y1 - y0) * (y1 - y0)));
            MxDrawEntityClass best = null; double bd = double.MaxValue;
            foreach (var e in ents) { var d = Filter.Distance(e, pt); if (d <= tol && d < bd) { bd = d; best = e; } }
            return best;
        }
    }

    // The shared work of the nine prompt classes.
    internal class PromptState
    {
        internal string Message = "", Picked = "";
        internal bool AllowNone;
        internal MxDrawResbuf ExData, Filter;
        internal MxDrawPoint BasePoint; internal bool UseBase;
        internal MxDrawCustomEntityClass UserDraw;
        internal MxDrawPoint Point, PickPoint; internal MxDrawEntity Entity; internal double Number; internal string Text = "";
        internal bool HasDefault; internal string DefaultText; internal double Default; internal double Min = double.MinValue, Max = double.MaxValue;

        internal MCAD_McUiPrStatus Run(Func<string, bool> accept)
        {
            while (true)
            {
                Picked = "";
                var a = Prompt.Ask(Message);
                if (a == null) return MCAD_McUiPrStatus.mcCancel;
                if (a.Trim() == "")
                {
                    if (HasDefault) { Number = Default; return MCAD_McUiPrStatus.mcOk; }
                    if (DefaultText != null) { Picked = DefaultText; return MCAD_McUiPrStatus.mcKeyWord; }
                    return MCAD_McUiPrStatus.mcNone; // an empty answer ends the input; only Esc cancels
                }
                var k = Prompt.Keyword(Message, a); if (k != null) { Picked = k; return MCAD_McUiPrStatus.mcKeyWord; }
                if (accept(a)) { Preview(); return MCAD_McUiPrStatus.mcOk; }
            }
        }
        // The control draws the prompt's preview (DynWorldDraw) where the cursor is; here once, at the answer.
        void Preview()
        {
            var ev = Prompt.Db?.Events; var at = Point ?? PickPoint; if (UserDraw == null || ev == null || at == null) return;
            int ret = 0; ev.DynWorldDraw(at.x, at.y, new MxDrawWorldDrawClass(), UserDraw, ref ret);
        }
        internal MxDrawCustomEntity InitUserDraw(string guid) { UserDraw = new MxDrawCustomEntityClass { Guid = guid ?? "" }; return UserDraw; }
        internal bool PointAnswer(string a) { if (!Prompt.TryPoint(a, BasePoint, out var p)) return false; Point = p; return true; }
        internal bool NumberAnswer(string a, bool integer)
        {
            if (!Prompt.TryNum(a, out var d) || integer && d != Math.Floor(d) || d < Min || d > Max) return false;
            Number = d; return true;
        }
        internal bool DistAnswer(string a)
        {
            if (NumberAnswer(a, false)) return true;
            if (BasePoint != null && Prompt.TryPoint(a, BasePoint, out var p)) { Number = p.DistanceTo(BasePoint); return true; }
            return false;
        }
        internal bool AngleAnswer(string a)
        {
            if (Prompt.TryNum(a, out var deg)) { Number = deg * Math.PI / 180; return true; }
            if (BasePoint != null && Prompt.TryPoint(a, BasePoint, out var p)) { Number = G.Norm(Math.Atan2(p.y - BasePoint.y, p.x - BasePoint.x)); return true; }
            return false;
        }
        internal bool EntityAnswer(string a)
        {
            if (!Prompt.TryPoint(a, null, out var p)) return false;
            var e = Prompt.Pick(p, Filter); if (e == null) return false;
            Entity = e; PickPoint = p; return true;
        }
    }

    public partial class MxDrawUtilityClass
    {
        public MxDrawPoint GetPoint(MxDrawPoint basePt = null, string message = "")
        {
            var st = new PromptState { Message = message, BasePoint = basePt };
            return st.Run(st.PointAnswer) == MCAD_McUiPrStatus.mcOk ? st.Point : null;
        }
        public MxDrawEntity GetEntity(ref MxDrawPoint pickPoint, string message = "")
        {
            var st = new PromptState { Message = message };
            if (st.Run(st.EntityAnswer) != MCAD_McUiPrStatus.mcOk) return null;
            pickPoint = st.PickPoint; return st.Entity;
        }
        public string GetString(bool allowSpaces = true, string message = "")
        {
            var st = new PromptState { Message = message };
            return st.Run(a => { st.Text = a; return true; }) == MCAD_McUiPrStatus.mcOk ? st.Text : null;
        }
    }

    public partial class MxDrawServiceClass
    {
        MxDrawDatabaseClass db;
        public bool Open(string path, string password = "") { db = new MxDrawDatabaseClass(); return db.ReadDwgFile(path, password); }
        public MxDrawDatabase GetDatabase() => db ?? (db = new MxDrawDatabaseClass());
        // Makes the service's drawing the one that prompts and commands work on, in place of a control's.
        public void MakeCurrent() { Prompt.Host = null; MxDrawDatabaseClass.Current = (MxDrawDatabaseClass)GetDatabase(); }
    }
}
