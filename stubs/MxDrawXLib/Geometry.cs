// Stand-in for the MxDraw CAD control's COM library (MxDrawXLib): points, vectors, matrices, point lists,
// colours and result buffers.
using System;
using System.Collections.Generic;

namespace MxDrawXLib
{
    public partial class MxDrawPointClass
    {
        public MxDrawPointClass() { }
        internal MxDrawPointClass(double x, double y, double z = 0) { this.x = x; this.y = y; this.z = z; }
        public double x { get; set; }
        public double y { get; set; }
        public double z { get; set; }
        public double DistanceTo(MxDrawPoint pt) => Math.Sqrt((pt.x - x) * (pt.x - x) + (pt.y - y) * (pt.y - y) + (pt.z - z) * (pt.z - z));
        public bool IsEqualTo(MxDrawPoint pt, double tol = 1e-6) => pt != null && DistanceTo(pt) <= tol;
        public void TransformBy(MxDrawMatrix3d mat) { var p = ((MxDrawMatrix3dClass)mat).Apply(x, y, z); x = p[0]; y = p[1]; z = p[2]; }
        public MxDrawPoint Add(MxDrawVector3d vec) => new MxDrawPointClass(x + vec.x, y + vec.y, z + vec.z);
        public MxDrawPoint Sum(MxDrawVector3d vec) => Add(vec);
        public MxDrawVector3d SumVector(MxDrawPoint pt) => new MxDrawVector3dClass(x - pt.x, y - pt.y, z - pt.z);
        public MxDrawVector3d Sub(MxDrawPoint pt) => SumVector(pt);
        public override string ToString() => G.Num(x) + "," + G.Num(y) + "," + G.Num(z);
    }

    public partial class MxDrawVector3dClass
    {
        public MxDrawVector3dClass() { }
        internal MxDrawVector3dClass(double x, double y, double z = 0) { this.x = x; this.y = y; this.z = z; }
        public double x { get; set; }
        public double y { get; set; }
        public double z { get; set; }
        public double Length() => Math.Sqrt(x * x + y * y + z * z);
        public void Mult(double d) { x *= d; y *= d; z *= d; }
        public void Normalize() { var l = Length(); if (l > 0) { x /= l; y /= l; z /= l; } }
        public bool IsZeroLength() => Length() < 1e-10;
        public void RotateBy(double angle, MxDrawVector3d axis = null)
        {
            double c = Math.Cos(angle), s = Math.Sin(angle), nx = x * c - y * s, ny = x * s + y * c;
            if (axis != null && axis.z < 0) { ny = -x * s + y * c; nx = x * c + y * s; }
            x = nx; y = ny;
        }
        public double Angle() { var a = Math.Atan2(y, x); return a < 0 ? a + 2 * Math.PI : a; }
        public double AngleTo(MxDrawVector3d v) => Math.Acos(Math.Max(-1, Math.Min(1, (x * v.x + y * v.y + z * v.z) / (Length() * ((MxDrawVector3dClass)v).Length()))));
        public MxDrawVector3d Negate() => new MxDrawVector3dClass(-x, -y, -z);
        public double DotProduct(MxDrawVector3d v) => x * v.x + y * v.y + z * v.z;
        public MxDrawVector3d CrossProduct(MxDrawVector3d v) => new MxDrawVector3dClass(y * v.z - z * v.y, z * v.x - x * v.z, x * v.y - y * v.x);
        public MxDrawVector3d PerpVector() => new MxDrawVector3dClass(-y, x, z);
        public MxDrawVector3d Copy() => new MxDrawVector3dClass(x, y, z);
        public void MakeXAxis() { x = 1; y = 0; z = 0; }
        public void MakeYAxis() { x = 0; y = 1; z = 0; }
        public void MakeZAxis() { x = 0; y = 0; z = 1; }
        public void TransformBy(MxDrawMatrix3d mat) { var m = (MxDrawMatrix3dClass)mat; var p = m.Apply(x, y, z); var o = m.Apply(0, 0, 0); x = p[0] - o[0]; y = p[1] - o[1]; z = p[2] - o[2]; }
    }

    public partial class MxDrawScale3dClass
    {
        public double sx { get; set; } = 1;
        public double sy { get; set; } = 1;
        public double sz { get; set; } = 1;
    }

    public partial class MxDrawMatrix3dClass
    {
        internal double[,] M = { { 1, 0, 0, 0 }, { 0, 1, 0, 0 }, { 0, 0, 1, 0 }, { 0, 0, 0, 1 } };
        internal double[] Apply(double x, double y, double z) => new[] {
            M[0, 0] * x + M[0, 1] * y + M[0, 2] * z + M[0, 3], M[1, 0] * x + M[1, 1] * y + M[1, 2] * z + M[1, 3], M[2, 0] * x + M[2, 1] * y + M[2, 2] * z + M[2, 3] };
        internal double Scale => Math.Sqrt(Math.Abs(M[0, 0] * M[1, 1] - M[0, 1] * M[1, 0]));
        internal bool Mirrors => M[0, 0] * M[1, 1] - M[0, 1] * M[1, 0] < 0;
        public void SetToIdentity() { for (int i = 0; i < 4; i++) for (int j = 0; j < 4; j++) M[i, j] = i == j ? 1 : 0; }
        public void Set(int row, int col, double val) => M[row, col] = val;
        public double Get(int row, int col) => M[row, col];
        public void Translation(MxDrawVector3d vec) { SetToIdentity(); M[0, 3] = vec.x; M[1, 3] = vec.y; M[2, 3] = vec.z; }
        public void Rotation(double angle, MxDrawVector3d axis, MxDrawPoint center)
        {
            SetToIdentity(); if (axis != null && axis.z < 0) angle = -angle;
            double c = Math.Cos(angle), s = Math.Sin(angle), cx = center?.x ?? 0, cy = center?.y ?? 0;
            M[0, 0] = c; M[0, 1] = -s; M[1, 0] = s; M[1, 1] = c; M[0, 3] = cx - c * cx + s * cy; M[1, 3] = cy - s * cx - c * cy;
        }
        public void Mirroring(MxDrawPoint pt1, MxDrawPoint pt2)
        {
            SetToIdentity(); double dx = pt2.x - pt1.x, dy = pt2.y - pt1.y, l2 = dx * dx + dy * dy; if (l2 == 0) return;
            double a = (dx * dx - dy * dy) / l2, b = 2 * dx * dy / l2;
            M[0, 0] = a; M[0, 1] = b; M[1, 0] = b; M[1, 1] = -a; M[0, 3] = pt1.x - a * pt1.x - b * pt1.y; M[1, 3] = pt1.y - b * pt1.x + a * pt1.y;
        }
        public void Scaling(double scale, MxDrawPoint center)
        {
            SetToIdentity(); M[0, 0] = M[1, 1] = M[2, 2] = scale;
            M[0, 3] = center.x * (1 - scale); M[1, 3] = center.y * (1 - scale); M[2, 3] = center.z * (1 - scale);
        }
        public void PreMultBy(MxDrawMatrix3d left) { M = Mul(((MxDrawMatrix3dClass)left).M, M); }
        public void PostMultBy(MxDrawMatrix3d right) { M = Mul(M, ((MxDrawMatrix3dClass)right).M); }
        public void Invert()
        {
            double a = M[0, 0], b = M[0, 1], c = M[1, 0], d = M[1, 1], det = a * d - b * c, tx = M[0, 3], ty = M[1, 3];
            SetToIdentity(); if (det == 0) return;
            M[0, 0] = d / det; M[0, 1] = -b / det; M[1, 0] = -c / det; M[1, 1] = a / det;
            M[0, 3] = -(M[0, 0] * tx + M[0, 1] * ty); M[1, 3] = -(M[1, 0] * tx + M[1, 1] * ty);
        }
        public void SetCoordSystem(MxDrawPoint origin, MxDrawVector3d xAxis, MxDrawVector3d yAxis, MxDrawVector3d zAxis)
        {
            SetToIdentity(); M[0, 0] = xAxis.x; M[1, 0] = xAxis.y; M[2, 0] = xAxis.z; M[0, 1] = yAxis.x; M[1, 1] = yAxis.y; M[2, 1] = yAxis.z;
            M[0, 2] = zAxis.x; M[1, 2] = zAxis.y; M[2, 2] = zAxis.z; M[0, 3] = origin.x; M[1, 3] = origin.y; M[2, 3] = origin.z;
        }
        public void GetCoordSystem(ref MxDrawPoint origin, ref MxDrawVector3d xAxis, ref MxDrawVector3d yAxis, ref MxDrawVector3d zAxis)
        {
            origin = new MxDrawPointClass(M[0, 3], M[1, 3], M[2, 3]);
            xAxis = new MxDrawVector3dClass(M[0, 0], M[1, 0], M[2, 0]);
            yAxis = new MxDrawVector3dClass(M[0, 1], M[1, 1], M[2, 1]);
            zAxis = new MxDrawVector3dClass(M[0, 2], M[1, 2], M[2, 2]);
        }
        public MxDrawMatrix3d Copy() { var r = new MxDrawMatrix3dClass(); r.M = (double[,])M.Clone(); return r; }
        static double[,] Mul(double[,] a, double[,] b)
        {
            var r = new double[4, 4];
            for (int i = 0; i < 4; i++) for (int j = 0; j < 4; j++) for (int k = 0; k < 4; k++) r[i, j] += a[i, k] * b[k, j];
            return r;
        }
    }

    public partial class MxDrawPointsClass
    {
        internal readonly List<MxDrawPoint> L = new List<MxDrawPoint>();
        public int Count => L.Count;
        public MxDrawPoint Item(int index) => L[index];
        [System.Runtime.CompilerServices.IndexerName("ItemAt")]
        public MxDrawPoint this[int index] => L[index];
        public void Add(double x, double y, double z = 0) => L.Add(new MxDrawPointClass(x, y, z));
        public void Add2(MxDrawPoint pt) => L.Add(pt);
        public void Remove(int index) => L.RemoveAt(index);
        public void RemoveAll() => L.Clear();
        public void Insert(int index, MxDrawPoint pt) => L.Insert(index, pt);
    }

    public partial class MxDrawMcCmColorClass
    {
        public MxDrawMcCmColorClass() { }
        internal MxDrawMcCmColorClass(int index) { colorIndex = index; }
        int _index = 256; int _r, _g, _b; bool _rgb;
        public int colorIndex { get => _index; set { _index = value; _rgb = false; } }
        public void SetRGB(int red, int green, int blue) { _r = red; _g = green; _b = blue; _rgb = true; _index = -1; }
        public int GetRed() => _rgb ? _r : G.AciRgb(_index)[0];
        public int GetGreen() => _rgb ? _g : G.AciRgb(_index)[1];
        public int GetBlue() => _rgb ? _b : G.AciRgb(_index)[2];
        public bool IsByLayer() => !_rgb && _index == 256;
        public int EntityColor => _rgb ? (_r | (_g << 8) | (_b << 16)) : _index;
        internal string Code => _rgb ? "rgb:" + _r + ":" + _g + ":" + _b : _index.ToString();
        internal static MxDrawMcCmColorClass Parse(string s)
        {
            var c = new MxDrawMcCmColorClass(); var p = s.Split(':');
            if (p[0] == "rgb") c.SetRGB(int.Parse(p[1]), int.Parse(p[2]), int.Parse(p[3])); else c.colorIndex = int.Parse(s);
            return c;
        }
    }

    // A list of typed values, each with a DXF group code (kept as in the control).
    public partial class MxDrawResbufClass
    {
        internal readonly List<KeyValuePair<int, object>> L = new List<KeyValuePair<int, object>>();
        internal void Put(object v, int code) => L.Add(new KeyValuePair<int, object>(code, v));
        public int Count => L.Count;
        public int ItemDataType(int index) => L[index].Key;
        public void AddString(string val, int code = 1) => Put(val, code);
        public void AddStringEx(string val, int code) => Put(val, code);
        public void AddDouble(double val, int code = 40) => Put(val, code);
        public void AddDoubleEx(double val, int code) => Put(val, code);
        public void AddLong(int val, int code = 90) => Put(val, code);
        public void AddLongEx(int val, int code) => Put(val, code);
        public void AddPoint(MxDrawPoint pt, int code = 10) => Put(new MxDrawPointClass(pt.x, pt.y, pt.z), code);
        public void AddObjectId(long id, int code = 330) => Put(id, code);
        public void AddObject(object obj, int code = 5003) => Put(obj, code);
        public void AddAppName(string name) => Put(name, 1001);
        public void Add(object val, int code = 0) => Put(val, code);
        public string AtString(int index) => Convert.ToString(L[index].Value, System.Globalization.CultureInfo.InvariantCulture);
        public double AtDouble(int index) => Convert.ToDouble(L[index].Value);
        public int AtLong(int index) => Convert.ToInt32(L[index].Value);
        public MxDrawPoint AtPoint(int index) => L[index].Value as MxDrawPoint;
        public long AtObjectId(int index) => L[index].Value is MxDrawMcDbObject o ? o.ObjectID : Convert.ToInt64(L[index].Value);
        public object AtObject(int index) => L[index].Value;
        public void Remove(int index) => L.RemoveAt(index);
        public void RemoveAll() => L.Clear();
        public MxDrawResbuf Copy() { var r = new MxDrawResbufClass(); r.L.AddRange(L); return r; }
    }
}
