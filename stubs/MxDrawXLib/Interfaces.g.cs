// Stand-in for the MxDraw CAD control's COM library (MxDrawXLib): interfaces, written by gen_interfaces.py.
using System;
using System.Runtime.InteropServices;
namespace MxDrawXLib
{
    public partial interface IMxDrawApplication
    {
        void ZoomWindow(double minX, double minY, double maxX, double maxY);
    }
    [ComImport, Guid("e498749f-3c42-246d-50b1-5c81c101d988"), CoClass(typeof(MxDrawApplicationClass))]
    public partial interface MxDrawApplication : IMxDrawApplication { }
    public partial class MxDrawApplicationClass : MxDrawApplication { }
    public partial interface IMxDrawArc : IMxDrawCurve
    {
        MxDrawPoint Center { get; set; }
        double Radius { get; set; }
        double StartAngle { get; set; }
        double EndAngle { get; set; }
        bool computeArc(double x1, double y1, double x2, double y2, double x3, double y3);
    }
    [ComImport, Guid("2b73f916-8361-1c48-9560-a1d163e37902"), CoClass(typeof(MxDrawArcClass))]
    public partial interface MxDrawArc : IMxDrawArc, MxDrawCurve { }
    public partial class MxDrawArcClass : MxDrawCurveClass, MxDrawArc { }
    public partial interface IMxDrawAttribute : IMxDrawText
    {
        string Tag { get; set; }
        bool IsInvisible { get; set; }
    }
    [ComImport, Guid("f2bbdf9f-72c0-85ad-c4d0-404e370f0f4c"), CoClass(typeof(MxDrawAttributeClass))]
    public partial interface MxDrawAttribute : IMxDrawAttribute, MxDrawText { }
    public partial class MxDrawAttributeClass : MxDrawTextClass, MxDrawAttribute { }
    public partial interface IMxDrawAttributeDefinition : IMxDrawText
    {
        string Tag { get; set; }
        string Prompt { get; set; }
    }
    [ComImport, Guid("41c56968-e980-ad1c-f33b-5aec6a6acef0"), CoClass(typeof(MxDrawAttributeDefinitionClass))]
    public partial interface MxDrawAttributeDefinition : IMxDrawAttributeDefinition, MxDrawText { }
    public partial class MxDrawAttributeDefinitionClass : MxDrawTextClass, MxDrawAttributeDefinition { }
    public partial interface IMxDrawBlockReference : IMxDrawEntity
    {
        MxDrawPoint Position { get; set; }
        double Rotation { get; set; }
        MxDrawScale3d ScaleFactors { get; set; }
        string GetBlockName();
        MxDrawBlockTableRecord BlockTableRecord { get; }
        int AttributeCount { get; }
        MxDrawAttribute AttributeItem(int index);
        MxDrawAttribute AppendAttribute();
    }
    [ComImport, Guid("ab871a8f-a693-c95c-9920-6146d90cdfb5"), CoClass(typeof(MxDrawBlockReferenceClass))]
    public partial interface MxDrawBlockReference : IMxDrawBlockReference, MxDrawEntity { }
    public partial class MxDrawBlockReferenceClass : MxDrawEntityClass, MxDrawBlockReference { }
    public partial interface IMxDrawBlockTable : IMxDrawSymbolTable
    {
        MxDrawBlockTableRecord GetAt(string name, bool openErased = false);
        MxDrawBlockTableRecord Add(string name);
        MxDrawBlockTableIterator NewIterator();
    }
    [ComImport, Guid("cf1bbd4a-a873-7363-783b-fc6ebfaf5cb3"), CoClass(typeof(MxDrawBlockTableClass))]
    public partial interface MxDrawBlockTable : IMxDrawBlockTable, MxDrawSymbolTable { }
    public partial class MxDrawBlockTableClass : MxDrawSymbolTableClass, MxDrawBlockTable { }
    public partial interface IMxDrawBlockTableIterator : IMxDrawSymbolTableIterator
    {
        MxDrawBlockTableRecord GetRecord();
    }
    [ComImport, Guid("6640e2ea-5fba-9d8e-f9df-13df981965d8"), CoClass(typeof(MxDrawBlockTableIteratorClass))]
    public partial interface MxDrawBlockTableIterator : IMxDrawBlockTableIterator, MxDrawSymbolTableIterator { }
    public partial class MxDrawBlockTableIteratorClass : MxDrawSymbolTableIteratorClass, MxDrawBlockTableIterator { }
    public partial interface IMxDrawBlockTableRecord : IMxDrawSymbolTableRecord
    {
        MxDrawPoint Origin { get; set; }
        MxDrawBlockTableRecordIterator NewIterator();
        long AddEntity(MxDrawEntity ent);
        long AddEntityEx(MxDrawEntity ent);
        MxDrawLine AddLine(double x1, double y1, double x2, double y2);
        MxDrawArc AddArc(double cx, double cy, double radius, double startAngle, double endAngle);
        long AddCircle(double cx, double cy, double radius);
        long AddEllipse(double cx, double cy, double majorX, double majorY, double radiusRatio);
        MxDrawBlockReference InsertBlock(double x, double y, string blockName, double scale, double angle);
    }
    [ComImport, Guid("b5c20c5b-ec08-40c1-e9a7-0dacbb7403ec"), CoClass(typeof(MxDrawBlockTableRecordClass))]
    public partial interface MxDrawBlockTableRecord : IMxDrawBlockTableRecord, MxDrawSymbolTableRecord { }
    public partial class MxDrawBlockTableRecordClass : MxDrawSymbolTableRecordClass, MxDrawBlockTableRecord { }
    public partial interface IMxDrawBlockTableRecordIterator : IMxDrawSymbolTableIterator
    {
        MxDrawEntity GetEntity();
    }
    [ComImport, Guid("8b53014b-7267-2f91-1d0b-b5ab5f3f6ae1"), CoClass(typeof(MxDrawBlockTableRecordIteratorClass))]
    public partial interface MxDrawBlockTableRecordIterator : IMxDrawBlockTableRecordIterator, MxDrawSymbolTableIterator { }
    public partial class MxDrawBlockTableRecordIteratorClass : MxDrawSymbolTableIteratorClass, MxDrawBlockTableRecordIterator { }
    public partial interface IMxDrawCircle : IMxDrawCurve
    {
        MxDrawPoint Center { get; set; }
        double Radius { get; set; }
    }
    [ComImport, Guid("30954d90-085f-6eaa-f581-7917fc5fecb3"), CoClass(typeof(MxDrawCircleClass))]
    public partial interface MxDrawCircle : IMxDrawCircle, MxDrawCurve { }
    public partial class MxDrawCircleClass : MxDrawCurveClass, MxDrawCircle { }
    public partial interface IMxDrawCurve : IMxDrawEntity
    {
        MxDrawResbuf OffsetCurves2(double dist, MxDrawPoint sidePt);
        MxDrawResbuf SplitCurves2(MxDrawResbuf points);
        MxDrawPoint GetStartPoint();
        MxDrawPoint GetEndPoint();
        double GetLength2();
        double Length2 { get; }
        MxDrawPoint GetPointAtDist2(double dist);
        double GetDistAtPoint2(MxDrawPoint pt);
        MxDrawPoint GetClosestPointTo2(MxDrawPoint pt, bool extend = false);
        double GetArea2();
        double GetStartParam();
        double StartParam { get; }
        double GetEndParam();
        MxDrawVector3d GetFirstDerivEx(MxDrawPoint pt);
        bool GetFirstDeriv(double param, ref MxDrawVector3d vec);
        MxDrawPoints GetSamplePoints(int count);
    }
    [ComImport, Guid("2cb4d4a3-f8da-cd62-3fa0-45a44febd476"), CoClass(typeof(MxDrawCurveClass))]
    public partial interface MxDrawCurve : IMxDrawCurve, MxDrawEntity { }
    public partial class MxDrawCurveClass : MxDrawEntityClass, MxDrawCurve { }
    public partial interface IMxDrawCustomEntity : IMxDrawEntity
    {
        string Guid { get; set; }
        void BeginSetValue();
        void EntSetValue();
        void SetLongPtr(string name, long val);
        long GetLongPtr(string name);
        void SetDouble(string name, double val);
        void SetString(string name, string val);
        void SetPoint(string name, MxDrawPoint val);
        double GetDouble(string name);
        string GetString(string name);
        bool IsHave(string name);
    }
    [ComImport, Guid("a7513ea4-809a-fccd-7302-b71c22b93cc2"), CoClass(typeof(MxDrawCustomEntityClass))]
    public partial interface MxDrawCustomEntity : IMxDrawCustomEntity, MxDrawEntity { }
    public partial class MxDrawCustomEntityClass : MxDrawEntityClass, MxDrawCustomEntity { }
    public partial interface IMxDrawDatabase
    {
        string CurrentlyLayerName { get; set; }
        string CurrentlyLineTypeName { get; set; }
        string CurrentlyTextStyle { get; set; }
        double LinetypeScale { get; set; }
        MxDrawLayerTable GetLayerTable();
        MxDrawBlockTable GetBlockTable();
        MxDrawLinetypeTable GetLinetypeTable();
        MxDrawTextStyleTable GetTextStyleTable();
        MxDrawDimStyleTable GetDimStyleTable();
        MxDrawDictionary GetNamedObjectsDictionary();
        MxDrawBlockTableRecord CurrentSpace();
        MxDrawMcDbObject ObjectIdToObject(long id);
        MxDrawMcDbObject HandleToObject(string handle);
        MxDrawResbuf GetProp(string name);
        void SetProp(string name, MxDrawResbuf val);
        bool ReadDwgFile(string path, string password = "");
        bool SaveAs(string path = null, int version = 0);
        long Insert(MxDrawDatabase source, string blockName = "", MxDrawPoint basePt = null);
        MxDrawDatabase Wblock(MxDrawResbuf ids, MxDrawPoint basePt);
        long InteriorPoint { get; }
    }
    [ComImport, Guid("e307db07-b397-5fef-922a-80d07455ee5e"), CoClass(typeof(MxDrawDatabaseClass))]
    public partial interface MxDrawDatabase : IMxDrawDatabase { }
    public partial class MxDrawDatabaseClass : MxDrawDatabase { }
    public partial interface IMxDrawDictionary : IMxDrawObject
    {
        MxDrawMcDbObject GetAt(string name, bool openErased = false);
        MxDrawXRecord AddXRecord(string name);
        MxDrawDictionary AddDictionary(string name);
        bool Remove(string name);
        int Count { get; }
        MxDrawDictionaryIterator NewIterator();
    }
    [ComImport, Guid("3beb75d1-563e-bc22-2533-41be4ce57f44"), CoClass(typeof(MxDrawDictionaryClass))]
    public partial interface MxDrawDictionary : IMxDrawDictionary, MxDrawMcDbObject { }
    public partial class MxDrawDictionaryClass : MxDrawMcDbObjectClass, MxDrawDictionary { }
    public partial interface IMxDrawDictionaryIterator
    {
        bool Done();
        bool Step();
        string Name { get; }
        MxDrawMcDbObject GetObject();
        long ObjectId { get; }
    }
    [ComImport, Guid("0ca14505-d4dd-1119-79a0-3f2c8bdc11da"), CoClass(typeof(MxDrawDictionaryIteratorClass))]
    public partial interface MxDrawDictionaryIterator : IMxDrawDictionaryIterator { }
    public partial class MxDrawDictionaryIteratorClass : MxDrawDictionaryIterator { }
    public partial interface IMxDrawDimAligned : IMxDrawDimension
    {
    }
    [ComImport, Guid("ba48af1d-70ac-e597-2805-3429ea354278"), CoClass(typeof(MxDrawDimAlignedClass))]
    public partial interface MxDrawDimAligned : IMxDrawDimAligned, MxDrawDimension { }
    public partial class MxDrawDimAlignedClass : MxDrawDimensionClass, MxDrawDimAligned { }
    public partial interface IMxDrawDimRotated : IMxDrawDimension
    {
        double Rotation { get; set; }
    }
    [ComImport, Guid("8d542cdb-bdfc-a0d5-ddab-8fd9874b4b48"), CoClass(typeof(MxDrawDimRotatedClass))]
    public partial interface MxDrawDimRotated : IMxDrawDimRotated, MxDrawDimension { }
    public partial class MxDrawDimRotatedClass : MxDrawDimensionClass, MxDrawDimRotated { }
    public partial interface IMxDrawDimStyleTable : IMxDrawSymbolTable
    {
        MxDrawDimStyleTableRecord GetAt(string name, bool openErased = false);
        MxDrawDimStyleTableRecord Add(string name);
    }
    [ComImport, Guid("f71b1f75-dcd7-d4b1-a018-fa5585c3449d"), CoClass(typeof(MxDrawDimStyleTableClass))]
    public partial interface MxDrawDimStyleTable : IMxDrawDimStyleTable, MxDrawSymbolTable { }
    public partial class MxDrawDimStyleTableClass : MxDrawSymbolTableClass, MxDrawDimStyleTable { }
    public partial interface IMxDrawDimStyleTableRecord : IMxDrawSymbolTableRecord
    {
        void SetDimVarDouble(int code, double val);
        void SetDimVarInt(int code, int val);
        double GetDimVarDouble(int code);
        int GetDimVarInt(int code);
    }
    [ComImport, Guid("fa243a3f-9d40-9e09-9e13-9c173481b4ca"), CoClass(typeof(MxDrawDimStyleTableRecordClass))]
    public partial interface MxDrawDimStyleTableRecord : IMxDrawDimStyleTableRecord, MxDrawSymbolTableRecord { }
    public partial class MxDrawDimStyleTableRecordClass : MxDrawSymbolTableRecordClass, MxDrawDimStyleTableRecord { }
    public partial interface IMxDrawDimension : IMxDrawEntity
    {
        MxDrawPoint XLine1Point { get; set; }
        MxDrawPoint XLine2Point { get; set; }
        MxDrawPoint DimLinePoint { get; set; }
        string DimensionStyle { get; set; }
        string DimensionText { get; set; }
        void SetDimVarDouble(int code, double val);
        void SetDimVarInt(int code, int val);
        double GetDimVarDouble(int code);
        void RecomputeDimBlock(bool isForce = true);
        double Measurement();
    }
    [ComImport, Guid("9e0e3124-6b7b-0784-0396-9b265870b3f4"), CoClass(typeof(MxDrawDimensionClass))]
    public partial interface MxDrawDimension : IMxDrawDimension, MxDrawEntity { }
    public partial class MxDrawDimensionClass : MxDrawEntityClass, MxDrawDimension { }
    public partial interface IMxDrawEllipse : IMxDrawCurve
    {
        MxDrawPoint Center { get; set; }
        MxDrawVector3d MajorAxis { get; set; }
        double RadiusRatio { get; set; }
    }
    [ComImport, Guid("119518c2-134c-4610-8179-369f0ce81fa2"), CoClass(typeof(MxDrawEllipseClass))]
    public partial interface MxDrawEllipse : IMxDrawEllipse, MxDrawCurve { }
    public partial class MxDrawEllipseClass : MxDrawCurveClass, MxDrawEllipse { }
    public partial interface IMxDrawEntity : IMxDrawObject
    {
        string Layer { get; set; }
        int colorIndex { get; set; }
        MxDrawMcCmColor TrueColor { get; set; }
        MCAD_LWEIGHT Lineweight { get; set; }
        string LineType { get; set; }
        double LinetypeScale { get; set; }
        bool Visible { get; set; }
        string Dxf0 { get; }
        void Highlight(bool isHighlight);
        MxDrawPoint GetPoint(string name);
        MxDrawPoints IntersectWith(MxDrawEntity other, MCAD_McExtendOption option = MCAD_McExtendOption.mcExtendNone);
        bool SetxDataString(string app, int index, string val);
        bool SetxDataLong(string app, int index, int val);
        bool SetxDataDouble(string app, int index, double val);
        bool SetxDataPoint(string app, int index, MxDrawPoint val);
        bool GetxDataString(string app, int index, ref string val);
        bool GetxDataLong(string app, int index, ref int val);
        bool GetxDataDouble(string app, int index, ref double val);
        string GetxDataString2(string app, int index);
        int GetxDataLong2(string app, int index);
        double GetxDataDouble2(string app, int index);
        MxDrawPoint GetxDataPoint2(string app, int index);
        MxDrawResbuf GetAllAppName();
        void DeleteXData(string app);
        MxDrawResbuf GetXData(string app);
        void SetXData(MxDrawResbuf data);
        void TransformBy(MxDrawMatrix3d mat);
        void Move(MxDrawPoint fromPt, MxDrawPoint toPt);
        void Rotate(MxDrawPoint basePt, double angle);
        void Mirror(MxDrawPoint pt1, MxDrawPoint pt2);
        void ScaleEntity(MxDrawPoint basePt, double scale);
        bool GetBoundingBox(ref MxDrawPoint minPt, ref MxDrawPoint maxPt);
        MxDrawPoints GetBoundingBox2();
        MxDrawResbuf Explode();
        MxDrawEntity Copy();
    }
    [ComImport, Guid("1a434bef-ae3f-49ae-0934-7ded52032f6f"), CoClass(typeof(MxDrawEntityClass))]
    public partial interface MxDrawEntity : IMxDrawEntity, MxDrawMcDbObject { }
    public partial class MxDrawEntityClass : MxDrawMcDbObjectClass, MxDrawEntity { }
    public partial interface IMxDrawHatch : IMxDrawEntity
    {
        string PatternName { get; set; }
        int HatchStyle { get; set; }
        double PatternScale { get; set; }
        double PatternAngle { get; set; }
        bool AppendLoop(int loopType, MxDrawResbuf loop);
        int NumLoops { get; }
        MxDrawResbuf GetPolylines();
    }
    [ComImport, Guid("1ca570bb-9070-94b2-921e-a489c73f1c3d"), CoClass(typeof(MxDrawHatchClass))]
    public partial interface MxDrawHatch : IMxDrawHatch, MxDrawEntity { }
    public partial class MxDrawHatchClass : MxDrawEntityClass, MxDrawHatch { }
    public partial interface IMxDrawLayerTable : IMxDrawSymbolTable
    {
        MxDrawLayerTableRecord GetAt(string name, bool openErased = false);
        MxDrawLayerTableRecord Add(string name);
        MxDrawLayerTableIterator NewIterator();
    }
    [ComImport, Guid("d3b5bd91-67ae-2b77-1ef6-1a950c1cca96"), CoClass(typeof(MxDrawLayerTableClass))]
    public partial interface MxDrawLayerTable : IMxDrawLayerTable, MxDrawSymbolTable { }
    public partial class MxDrawLayerTableClass : MxDrawSymbolTableClass, MxDrawLayerTable { }
    public partial interface IMxDrawLayerTableIterator : IMxDrawSymbolTableIterator
    {
        MxDrawLayerTableRecord GetRecord();
    }
    [ComImport, Guid("5ffd92ea-b47b-7ca6-0d02-0b391a3d6c69"), CoClass(typeof(MxDrawLayerTableIteratorClass))]
    public partial interface MxDrawLayerTableIterator : IMxDrawLayerTableIterator, MxDrawSymbolTableIterator { }
    public partial class MxDrawLayerTableIteratorClass : MxDrawSymbolTableIteratorClass, MxDrawLayerTableIterator { }
    public partial interface IMxDrawLayerTableRecord : IMxDrawSymbolTableRecord
    {
        bool IsOff { get; set; }
        bool IsFrozen { get; set; }
        bool IsLocked { get; set; }
        MxDrawMcCmColor Color { get; set; }
        MCAD_LWEIGHT Lineweight { get; set; }
        string LinetypeName { get; set; }
    }
    [ComImport, Guid("157cf588-ac1f-e1f1-9ae9-81da8835ff49"), CoClass(typeof(MxDrawLayerTableRecordClass))]
    public partial interface MxDrawLayerTableRecord : IMxDrawLayerTableRecord, MxDrawSymbolTableRecord { }
    public partial class MxDrawLayerTableRecordClass : MxDrawSymbolTableRecordClass, MxDrawLayerTableRecord { }
    public partial interface IMxDrawLine : IMxDrawCurve
    {
        MxDrawPoint StartPoint { get; set; }
        MxDrawPoint EndPoint { get; set; }
    }
    [ComImport, Guid("4803e6b9-e63d-abf0-4de9-80788d6a13c4"), CoClass(typeof(MxDrawLineClass))]
    public partial interface MxDrawLine : IMxDrawLine, MxDrawCurve { }
    public partial class MxDrawLineClass : MxDrawCurveClass, MxDrawLine { }
    public partial interface IMxDrawLinetypeTable : IMxDrawSymbolTable
    {
        MxDrawLinetypeTableRecord GetAt(string name, bool openErased = false);
        MxDrawLinetypeTableRecord Add(string name);
    }
    [ComImport, Guid("b476312f-c85b-b452-823b-5a0ca204f49d"), CoClass(typeof(MxDrawLinetypeTableClass))]
    public partial interface MxDrawLinetypeTable : IMxDrawLinetypeTable, MxDrawSymbolTable { }
    public partial class MxDrawLinetypeTableClass : MxDrawSymbolTableClass, MxDrawLinetypeTable { }
    public partial interface IMxDrawLinetypeTableRecord : IMxDrawSymbolTableRecord
    {
        string Comments { get; set; }
    }
    [ComImport, Guid("2ac0bd89-2f6f-6174-c82d-024e383a0d5d"), CoClass(typeof(MxDrawLinetypeTableRecordClass))]
    public partial interface MxDrawLinetypeTableRecord : IMxDrawLinetypeTableRecord, MxDrawSymbolTableRecord { }
    public partial class MxDrawLinetypeTableRecordClass : MxDrawSymbolTableRecordClass, MxDrawLinetypeTableRecord { }
    public partial interface IMxDrawMText : IMxDrawEntity
    {
        string Contents { get; set; }
        MxDrawPoint Location { get; set; }
        double TextHeight { get; set; }
        double Rotation { get; set; }
        double Width { get; set; }
    }
    [ComImport, Guid("2eb1b372-1872-a468-9785-75e3f0fc6dfb"), CoClass(typeof(MxDrawMTextClass))]
    public partial interface MxDrawMText : IMxDrawMText, MxDrawEntity { }
    public partial class MxDrawMTextClass : MxDrawEntityClass, MxDrawMText { }
    public partial interface IMxDrawMatrix3d
    {
        void SetToIdentity();
        void Set(int row, int col, double val);
        double Get(int row, int col);
        void Translation(MxDrawVector3d vec);
        void Rotation(double angle, MxDrawVector3d axis, MxDrawPoint center);
        void Mirroring(MxDrawPoint pt1, MxDrawPoint pt2);
        void Scaling(double scale, MxDrawPoint center);
        void PreMultBy(MxDrawMatrix3d left);
        void PostMultBy(MxDrawMatrix3d right);
        void Invert();
        void SetCoordSystem(MxDrawPoint origin, MxDrawVector3d xAxis, MxDrawVector3d yAxis, MxDrawVector3d zAxis);
        void GetCoordSystem(ref MxDrawPoint origin, ref MxDrawVector3d xAxis, ref MxDrawVector3d yAxis, ref MxDrawVector3d zAxis);
        MxDrawMatrix3d Copy();
    }
    [ComImport, Guid("97bf2339-aa80-9ae5-c0a5-28b8cc2a1408"), CoClass(typeof(MxDrawMatrix3dClass))]
    public partial interface MxDrawMatrix3d : IMxDrawMatrix3d { }
    public partial class MxDrawMatrix3dClass : MxDrawMatrix3d { }
    public partial interface IMxDrawMcCmColor
    {
        int colorIndex { get; set; }
        void SetRGB(int red, int green, int blue);
        int GetRed();
        int GetGreen();
        int GetBlue();
        bool IsByLayer();
        int EntityColor { get; }
    }
    [ComImport, Guid("cdc7f3e3-702a-d2d6-504a-214c7106d847"), CoClass(typeof(MxDrawMcCmColorClass))]
    public partial interface MxDrawMcCmColor : IMxDrawMcCmColor { }
    public partial class MxDrawMcCmColorClass : MxDrawMcCmColor { }
    public partial interface IMxDrawObject
    {
        long ObjectID { get; }
        string handle { get; }
        MxDrawDatabase Database { get; }
        bool IsErased();
        string ObjectName { get; }
        void AssertWriteEnabled();
        void Erase();
        MxDrawResbuf GetProp(string name);
        void SetLong(string name, int val);
        int GetLong(string name);
        void SetProp(string name, MxDrawResbuf val);
        MxDrawMcDbObject Clone();
    }
    [ComImport, Guid("b51077de-cc7e-d200-c8a7-a20d26c8be9c"), CoClass(typeof(MxDrawMcDbObjectClass))]
    public partial interface MxDrawMcDbObject : IMxDrawObject { }
    public partial class MxDrawMcDbObjectClass : MxDrawMcDbObject { }
    public partial interface IMxDrawPoint
    {
        double x { get; set; }
        double y { get; set; }
        double z { get; set; }
        double DistanceTo(MxDrawPoint pt);
        bool IsEqualTo(MxDrawPoint pt, double tol = 1e-6);
        void TransformBy(MxDrawMatrix3d mat);
        MxDrawPoint Add(MxDrawVector3d vec);
        MxDrawPoint Sum(MxDrawVector3d vec);
        MxDrawVector3d SumVector(MxDrawPoint pt);
        MxDrawVector3d Sub(MxDrawPoint pt);
    }
    [ComImport, Guid("2a3cd594-6cfd-317e-b99c-3d32e35e2d4c"), CoClass(typeof(MxDrawPointClass))]
    public partial interface MxDrawPoint : IMxDrawPoint { }
    public partial class MxDrawPointClass : MxDrawPoint { }
    public partial interface IMxDrawPointEntity : IMxDrawEntity
    {
        MxDrawPoint Position { get; set; }
    }
    [ComImport, Guid("2665c233-b6dc-1428-0be4-a72efaf4b422"), CoClass(typeof(MxDrawPointEntityClass))]
    public partial interface MxDrawPointEntity : IMxDrawPointEntity, MxDrawEntity { }
    public partial class MxDrawPointEntityClass : MxDrawEntityClass, MxDrawPointEntity { }
    public partial interface IMxDrawPoints
    {
        int Count { get; }
        MxDrawPoint Item(int index);
        [System.Runtime.CompilerServices.IndexerName("ItemAt")] MxDrawPoint this[int index] { get; }
        void Add(double x, double y, double z = 0);
        void Add2(MxDrawPoint pt);
        void Remove(int index);
        void RemoveAll();
        void Insert(int index, MxDrawPoint pt);
    }
    [ComImport, Guid("75dd5f11-60a3-f02b-6fae-89c54361a1b3"), CoClass(typeof(MxDrawPointsClass))]
    public partial interface MxDrawPoints : IMxDrawPoints { }
    public partial class MxDrawPointsClass : MxDrawPoints { }
    public partial interface IMxDrawPolyline : IMxDrawCurve
    {
        int NumVerts { get; }
        bool IsClosedStatus { get; set; }
        bool IsClosed();
        bool PointInPolygon(double x, double y);
        double ConstantWidth { get; set; }
        void AddVertexAt(MxDrawPoint pt, double bulge = 0, double startWidth = -1, double endWidth = -1);
        void InsertVertexAt(int index, MxDrawPoint pt, double bulge = 0, double startWidth = 0, double endWidth = 0);
        void RemoveVertexAt(int index);
        MxDrawPoint GetPointAt(int index);
        void SetPointAt(int index, MxDrawPoint pt);
        double GetBulgeAt(int index);
        void SetBulgeAt(int index, double bulge);
        void SetWidthsAt(int index, double startWidth, double endWidth);
        void GetWidthsAt(int index, ref double startWidth, ref double endWidth);
    }
    [ComImport, Guid("f8fb02b8-4176-d0b0-f000-7abfd9264fb9"), CoClass(typeof(MxDrawPolylineClass))]
    public partial interface MxDrawPolyline : IMxDrawPolyline, MxDrawCurve { }
    public partial class MxDrawPolylineClass : MxDrawCurveClass, MxDrawPolyline { }
    public partial interface IMxDrawResbuf
    {
        int Count { get; }
        int ItemDataType(int index);
        void AddString(string val, int code = 1);
        void AddStringEx(string val, int code);
        void AddDouble(double val, int code = 40);
        void AddDoubleEx(double val, int code);
        void AddLong(int val, int code = 90);
        void AddLongEx(int val, int code);
        void AddPoint(MxDrawPoint pt, int code = 10);
        void AddObjectId(long id, int code = 330);
        void AddObject(object obj, int code = 5003);
        void AddAppName(string name);
        void Add(object val, int code = 0);
        string AtString(int index);
        double AtDouble(int index);
        int AtLong(int index);
        MxDrawPoint AtPoint(int index);
        long AtObjectId(int index);
        object AtObject(int index);
        void Remove(int index);
        void RemoveAll();
        MxDrawResbuf Copy();
    }
    [ComImport, Guid("1eef984b-8dee-0d8d-c1bf-2b00e86f6036"), CoClass(typeof(MxDrawResbufClass))]
    public partial interface MxDrawResbuf : IMxDrawResbuf { }
    public partial class MxDrawResbufClass : MxDrawResbuf { }
    public partial interface IMxDrawScale3d
    {
        double sx { get; set; }
        double sy { get; set; }
        double sz { get; set; }
    }
    [ComImport, Guid("252768a1-1c67-165c-d6cf-882e958d890b"), CoClass(typeof(MxDrawScale3dClass))]
    public partial interface MxDrawScale3d : IMxDrawScale3d { }
    public partial class MxDrawScale3dClass : MxDrawScale3d { }
    public partial interface IMxDrawSelectionSet
    {
        int Count { get; }
        MxDrawEntity Item(int index);
        void Clear();
        void Free();
        void AllSelect(MxDrawResbuf filter = null);
        void Select(MCAD_McSelect mode = MCAD_McSelect.mcSelectionSetUserSelect, MxDrawPoint pt1 = null, MxDrawPoint pt2 = null, MxDrawResbuf filter = null);
        void SelectByPolygon(MCAD_McSelect mode, MxDrawPoints points, MxDrawResbuf filter = null);
        void SelectAtPoint(MxDrawPoint pt, MxDrawResbuf filter = null);
        void CurrentSelect(MxDrawResbuf filter = null);
    }
    [ComImport, Guid("1b7fd406-cac9-499e-1fb7-685700dd5e46"), CoClass(typeof(MxDrawSelectionSetClass))]
    public partial interface MxDrawSelectionSet : IMxDrawSelectionSet { }
    public partial class MxDrawSelectionSetClass : MxDrawSelectionSet { }
    public partial interface IMxDrawService
    {
        bool Open(string path, string password = "");
        MxDrawDatabase GetDatabase();
        void MakeCurrent();
    }
    [ComImport, Guid("c2ba7e78-5c49-050f-48da-9aacc45c2b85"), CoClass(typeof(MxDrawServiceClass))]
    public partial interface MxDrawService : IMxDrawService { }
    public partial class MxDrawServiceClass : MxDrawService { }
    public partial interface IMxDrawSolid : IMxDrawEntity
    {
        MxDrawPoint GetPointAt(int index);
        void SetPointAt(int index, MxDrawPoint pt);
    }
    [ComImport, Guid("e41480b6-bbfb-f740-7974-a88d3d34f4fa"), CoClass(typeof(MxDrawSolidClass))]
    public partial interface MxDrawSolid : IMxDrawSolid, MxDrawEntity { }
    public partial class MxDrawSolidClass : MxDrawEntityClass, MxDrawSolid { }
    public partial interface IMxDrawSymbolTable : IMxDrawObject
    {
        bool Has(string name);
        int Count { get; }
    }
    [ComImport, Guid("92929e57-f7ad-cd6c-ccb2-8eb6caaedb37"), CoClass(typeof(MxDrawSymbolTableClass))]
    public partial interface MxDrawSymbolTable : IMxDrawSymbolTable, MxDrawMcDbObject { }
    public partial class MxDrawSymbolTableClass : MxDrawMcDbObjectClass, MxDrawSymbolTable { }
    public partial interface IMxDrawSymbolTableIterator
    {
        void Start(bool forward = true, bool skipErased = true);
        bool Done();
        void Step(bool forward = true, bool skipErased = true);
    }
    [ComImport, Guid("bac8c5d8-9b8c-f954-5d6a-cb2e5a1b0fb9"), CoClass(typeof(MxDrawSymbolTableIteratorClass))]
    public partial interface MxDrawSymbolTableIterator : IMxDrawSymbolTableIterator { }
    public partial class MxDrawSymbolTableIteratorClass : MxDrawSymbolTableIterator { }
    public partial interface IMxDrawSymbolTableRecord : IMxDrawObject
    {
        string Name { get; set; }
    }
    [ComImport, Guid("7069c39f-c389-0879-7679-3444b2792c00"), CoClass(typeof(MxDrawSymbolTableRecordClass))]
    public partial interface MxDrawSymbolTableRecord : IMxDrawSymbolTableRecord, MxDrawMcDbObject { }
    public partial class MxDrawSymbolTableRecordClass : MxDrawMcDbObjectClass, MxDrawSymbolTableRecord { }
    public partial interface IMxDrawText : IMxDrawEntity
    {
        string TextString { get; set; }
        MxDrawPoint Position { get; set; }
        MxDrawPoint AlignmentPoint { get; set; }
        double Height { get; set; }
        double Rotation { get; set; }
        double WidthFactor { get; set; }
        string TextStyle { get; set; }
        MCAD_McHorizontalAlignment HorizontalMode { get; set; }
        MCAD_McVerticalAlignment VerticalMode { get; set; }
    }
    [ComImport, Guid("9dffbf69-ffba-8bc3-8bc4-e01abf4b1675"), CoClass(typeof(MxDrawTextClass))]
    public partial interface MxDrawText : IMxDrawText, MxDrawEntity { }
    public partial class MxDrawTextClass : MxDrawEntityClass, MxDrawText { }
    public partial interface IMxDrawTextStyleTable : IMxDrawSymbolTable
    {
        MxDrawTextStyleTableRecord GetAt(string name, bool openErased = false);
        MxDrawTextStyleTableRecord Add(string name);
    }
    [ComImport, Guid("fb57ce64-8948-6ed4-2f6b-ff783064a7c1"), CoClass(typeof(MxDrawTextStyleTableClass))]
    public partial interface MxDrawTextStyleTable : IMxDrawTextStyleTable, MxDrawSymbolTable { }
    public partial class MxDrawTextStyleTableClass : MxDrawSymbolTableClass, MxDrawTextStyleTable { }
    public partial interface IMxDrawTextStyleTableRecord : IMxDrawSymbolTableRecord
    {
        string FileName { get; set; }
        double TextSize { get; set; }
        double XScale { get; set; }
    }
    [ComImport, Guid("c66e1e05-e1d9-ac40-7832-2776545c5204"), CoClass(typeof(MxDrawTextStyleTableRecordClass))]
    public partial interface MxDrawTextStyleTableRecord : IMxDrawTextStyleTableRecord, MxDrawSymbolTableRecord { }
    public partial class MxDrawTextStyleTableRecordClass : MxDrawSymbolTableRecordClass, MxDrawTextStyleTableRecord { }
    public partial interface IMxDrawUiPrAngle
    {
        string message { get; set; }
        bool isAllowNone { get; set; }
        MCAD_DynamicInputType DynamicInputType { get; set; }
        MxDrawPoint BasePoint { get; set; }
        string keyWordPicked();
        bool isKeyWordPicked([MarshalAs(UnmanagedType.BStr), In] string matchKeyWord);
        MxDrawCustomEntity InitUserDraw([MarshalAs(UnmanagedType.BStr), In] string sGuid);
        void setExData([MarshalAs(UnmanagedType.Interface), In] MxDrawResbuf pVal);
        MxDrawResbuf getExData();
        MCAD_McUiPrStatus go();
        double value();
        void setDefault([In] double def, [In, MarshalAs(UnmanagedType.BStr)] string pszDefAngPrompt);
    }
    [ComImport, Guid("6ed0ca81-da00-0d45-7c15-5a6a0fa13318"), CoClass(typeof(MxDrawUiPrAngleClass))]
    public partial interface MxDrawUiPrAngle : IMxDrawUiPrAngle { }
    public partial interface IMxDrawUiPrBase
    {
        string message { get; set; }
        bool isAllowNone { get; set; }
        MCAD_DynamicInputType DynamicInputType { get; set; }
        MxDrawPoint BasePoint { get; set; }
        string keyWordPicked();
        bool isKeyWordPicked([MarshalAs(UnmanagedType.BStr), In] string matchKeyWord);
        MxDrawCustomEntity InitUserDraw([MarshalAs(UnmanagedType.BStr), In] string sGuid);
        void setExData([MarshalAs(UnmanagedType.Interface), In] MxDrawResbuf pVal);
        MxDrawResbuf getExData();
        MCAD_McUiPrStatus go();
    }
    [ComImport, Guid("3c5063f8-90ad-65bb-7a7d-8e40f4abbd8b"), CoClass(typeof(MxDrawUiPrBaseClass))]
    public partial interface MxDrawUiPrBase : IMxDrawUiPrBase { }
    public partial interface IMxDrawUiPrDist
    {
        string message { get; set; }
        bool isAllowNone { get; set; }
        MCAD_DynamicInputType DynamicInputType { get; set; }
        MxDrawPoint BasePoint { get; set; }
        string keyWordPicked();
        bool isKeyWordPicked([MarshalAs(UnmanagedType.BStr), In] string matchKeyWord);
        MxDrawCustomEntity InitUserDraw([MarshalAs(UnmanagedType.BStr), In] string sGuid);
        void setExData([MarshalAs(UnmanagedType.Interface), In] MxDrawResbuf pVal);
        MxDrawResbuf getExData();
        MCAD_McUiPrStatus go();
        void setDefault([In] double def);
        double value();
        void setRange([In] double dMin, [In] double dMax);
    }
    [ComImport, Guid("d9e8b101-0cfa-1dad-51ff-3ad89509b901"), CoClass(typeof(MxDrawUiPrDistClass))]
    public partial interface MxDrawUiPrDist : IMxDrawUiPrDist { }
    public partial interface IMxDrawUiPrDouble
    {
        string message { get; set; }
        bool isAllowNone { get; set; }
        MCAD_DynamicInputType DynamicInputType { get; set; }
        MxDrawPoint BasePoint { get; set; }
        string keyWordPicked();
        bool isKeyWordPicked([MarshalAs(UnmanagedType.BStr), In] string matchKeyWord);
        MxDrawCustomEntity InitUserDraw([MarshalAs(UnmanagedType.BStr), In] string sGuid);
        void setExData([MarshalAs(UnmanagedType.Interface), In] MxDrawResbuf pVal);
        MxDrawResbuf getExData();
        MCAD_McUiPrStatus go();
        void setDefault([In] double def);
        void setRange([In] double dMin, [In] double dMax);
        double value();
    }
    [ComImport, Guid("215f3055-919c-320f-174c-26b00cbcf6d5"), CoClass(typeof(MxDrawUiPrDoubleClass))]
    public partial interface MxDrawUiPrDouble : IMxDrawUiPrDouble { }
    public partial interface IMxDrawUiPrEntity
    {
        string message { get; set; }
        bool isAllowNone { get; set; }
        MCAD_DynamicInputType DynamicInputType { get; set; }
        MxDrawPoint BasePoint { get; set; }
        string keyWordPicked();
        bool isKeyWordPicked([MarshalAs(UnmanagedType.BStr), In] string matchKeyWord);
        MxDrawCustomEntity InitUserDraw([In, MarshalAs(UnmanagedType.BStr)] string sGuid);
        void setExData([MarshalAs(UnmanagedType.Interface), In] MxDrawResbuf pVal);
        MxDrawResbuf getExData();
        MCAD_McUiPrStatus go();
        MxDrawPoint pickPoint();
        void setFilter([MarshalAs(UnmanagedType.Interface), In] MxDrawResbuf pFilter);
        MxDrawEntity Entity();
    }
    [ComImport, Guid("537905fb-aec0-8a0a-6d92-2dfba7a5142a"), CoClass(typeof(MxDrawUiPrEntityClass))]
    public partial interface MxDrawUiPrEntity : IMxDrawUiPrEntity { }
    public partial interface IMxDrawUiPrInt
    {
        string message { get; set; }
        bool isAllowNone { get; set; }
        MCAD_DynamicInputType DynamicInputType { get; set; }
        MxDrawPoint BasePoint { get; set; }
        string keyWordPicked();
        bool isKeyWordPicked([In, MarshalAs(UnmanagedType.BStr)] string matchKeyWord);
        MxDrawCustomEntity InitUserDraw([MarshalAs(UnmanagedType.BStr), In] string sGuid);
        void setExData([MarshalAs(UnmanagedType.Interface), In] MxDrawResbuf pVal);
        MxDrawResbuf getExData();
        MCAD_McUiPrStatus go();
        int value();
        void setRange([In] int lMin, [In] int lMax);
        void setDefault([In] int def);
    }
    [ComImport, Guid("0df7f16a-9756-3cea-1d48-a28fa1a6013e"), CoClass(typeof(MxDrawUiPrIntClass))]
    public partial interface MxDrawUiPrInt : IMxDrawUiPrInt { }
    public partial interface IMxDrawUiPrKeyWord
    {
        string message { get; set; }
        bool isAllowNone { get; set; }
        MCAD_DynamicInputType DynamicInputType { get; set; }
        MxDrawPoint BasePoint { get; set; }
        string keyWordPicked();
        bool isKeyWordPicked([In, MarshalAs(UnmanagedType.BStr)] string matchKeyWord);
        MxDrawCustomEntity InitUserDraw([In, MarshalAs(UnmanagedType.BStr)] string sGuid);
        void setExData([MarshalAs(UnmanagedType.Interface), In] MxDrawResbuf pVal);
        MxDrawResbuf getExData();
        MCAD_McUiPrStatus go();
        string value();
        void setDefault([MarshalAs(UnmanagedType.BStr), In] string def, [MarshalAs(UnmanagedType.BStr), In] string pszDefKeyPrompt);
    }
    [ComImport, Guid("cc742693-62cf-9381-3d1f-4ce9aaefd1e9"), CoClass(typeof(MxDrawUiPrKeyWordClass))]
    public partial interface MxDrawUiPrKeyWord : IMxDrawUiPrKeyWord { }
    public partial interface IMxDrawUiPrPoint
    {
        string message { get; set; }
        bool isAllowNone { get; set; }
        MCAD_DynamicInputType DynamicInputType { get; set; }
        MxDrawPoint BasePoint { get; set; }
        string keyWordPicked();
        bool isKeyWordPicked([MarshalAs(UnmanagedType.BStr), In] string matchKeyWord);
        MxDrawCustomEntity InitUserDraw([In, MarshalAs(UnmanagedType.BStr)] string sGuid);
        void setExData([MarshalAs(UnmanagedType.Interface), In] MxDrawResbuf pVal);
        MxDrawResbuf getExData();
        MCAD_McUiPrStatus go();
        MxDrawPoint value();
        void setUseBasePt([In] bool isUse);
    }
    [ComImport, Guid("8e092194-ddf8-bfb5-596a-c47b6cb0da11"), CoClass(typeof(MxDrawUiPrPointClass))]
    public partial interface MxDrawUiPrPoint : IMxDrawUiPrPoint { }
    public partial interface IMxDrawUiPrString
    {
        string message { get; set; }
        bool isAllowNone { get; set; }
        MCAD_DynamicInputType DynamicInputType { get; set; }
        MxDrawPoint BasePoint { get; set; }
        string keyWordPicked();
        bool isKeyWordPicked([In, MarshalAs(UnmanagedType.BStr)] string matchKeyWord);
        MxDrawCustomEntity InitUserDraw([MarshalAs(UnmanagedType.BStr), In] string sGuid);
        void setExData([MarshalAs(UnmanagedType.Interface), In] MxDrawResbuf pVal);
        MxDrawResbuf getExData();
        MCAD_McUiPrStatus go();
        string value();
    }
    [ComImport, Guid("822ce647-7f48-bd35-167c-2321880b7bdc"), CoClass(typeof(MxDrawUiPrStringClass))]
    public partial interface MxDrawUiPrString : IMxDrawUiPrString { }
    public partial interface IMxDrawUtility
    {
        MxDrawPoint GetPoint(MxDrawPoint basePt = null, string message = "");
        MxDrawEntity GetEntity(ref MxDrawPoint pickPoint, string message = "");
        string GetString(bool allowSpaces = true, string message = "");
    }
    [ComImport, Guid("94df2a69-72ca-1fa7-9411-645fe9b42339"), CoClass(typeof(MxDrawUtilityClass))]
    public partial interface MxDrawUtility : IMxDrawUtility { }
    public partial class MxDrawUtilityClass : MxDrawUtility { }
    public partial interface IMxDrawVector3d
    {
        double x { get; set; }
        double y { get; set; }
        double z { get; set; }
        double Length();
        void Mult(double d);
        void Normalize();
        bool IsZeroLength();
        void RotateBy(double angle, MxDrawVector3d axis = null);
        double Angle();
        double AngleTo(MxDrawVector3d v);
        MxDrawVector3d Negate();
        double DotProduct(MxDrawVector3d v);
        MxDrawVector3d CrossProduct(MxDrawVector3d v);
        MxDrawVector3d PerpVector();
        MxDrawVector3d Copy();
        void MakeXAxis();
        void MakeYAxis();
        void MakeZAxis();
        void TransformBy(MxDrawMatrix3d mat);
    }
    [ComImport, Guid("bd18c437-8a1b-42df-9061-eb5bd43755c9"), CoClass(typeof(MxDrawVector3dClass))]
    public partial interface MxDrawVector3d : IMxDrawVector3d { }
    public partial class MxDrawVector3dClass : MxDrawVector3d { }
    public partial interface IMxDrawWorldDraw
    {
        int Color { get; set; }
        string Layer { get; set; }
        double LineWidth { get; set; }
        string LineType { get; set; }
        string TextStyle { get; set; }
        int Draworder { get; set; }
        void SetColorIndex(int index);
        void DrawEntity(MxDrawEntity ent);
        void DrawLine(double x1, double y1, double x2, double y2);
        void DrawCircle(double cx, double cy, double radius);
        void DrawArc2(double x1, double y1, double x2, double y2, double x3, double y3);
        void DrawArc3(double x1, double y1, double x2, double y2, double bulge);
        void DrawPoint(double x, double y);
        void DrawText(double x, double y, string text, double height, double rotation, int horizontalMode, int verticalMode);
        void DrawPolyline(MxDrawPoints points, object widths = null, object startWidths = null, object endWidths = null);
    }
    [ComImport, Guid("04ac7154-dc01-c3b6-f90e-04252fac105e"), CoClass(typeof(MxDrawWorldDrawClass))]
    public partial interface MxDrawWorldDraw : IMxDrawWorldDraw { }
    public partial class MxDrawWorldDrawClass : MxDrawWorldDraw { }
    public partial interface IMxDrawXRecord : IMxDrawObject
    {
        void SetXRecordData(MxDrawResbuf data);
        MxDrawResbuf GetXRecordData();
    }
    [ComImport, Guid("059b9c89-f1ca-122d-cb76-8f0994cef612"), CoClass(typeof(MxDrawXRecordClass))]
    public partial interface MxDrawXRecord : IMxDrawXRecord, MxDrawMcDbObject { }
    public partial class MxDrawXRecordClass : MxDrawMcDbObjectClass, MxDrawXRecord { }
}
