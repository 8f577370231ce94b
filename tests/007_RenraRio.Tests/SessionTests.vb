Imports RenraRio.DB

' The project session and the component model of 007, run on the CAD control's stand-in.
Public Class SessionTests

    Private Shared ReadOnly RunTimeFiles As String() = {"SysData.pre", "DefaultProjectDefault.pre", "config.cxbase", "config.cxlib", "config.cdb", "db.xml", "DbData\Rebar.xml", "CacheFiles\Template.mxg", "Template\共享参数.xml"}

    ' A program folder of its own (the session writes SysData.pre and CacheFiles into it) and a
    ' project folder, both ending in a separator as the session joins paths by concatenation.
    Private Shared Function NewFolders(ByRef projDir As String) As String
        Dim root = Path.Combine(Path.GetTempPath(), "t007_" & Guid.NewGuid().ToString("N"))
        Dim sysDir = Path.Combine(root, "sys") & Path.DirectorySeparatorChar
        projDir = Path.Combine(root, "proj") & Path.DirectorySeparatorChar
        Directory.CreateDirectory(projDir)
        Dim here = Path.GetDirectoryName(GetType(SessionTests).Assembly.Location)
        For Each f In RunTimeFiles
            Dim rel = f.Replace("\"c, Path.DirectorySeparatorChar)
            Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(sysDir, rel)))
            File.Copy(Path.Combine(here, rel), Path.Combine(sysDir, rel))
        Next
        Return sysDir
    End Function

    Private Shared Function OpenSession(sysDir As String, projDir As String, name As String) As RenraRio.DbManager
        Dim db = RenraRio.Init.GetDbMangeDb(sysDir, projDir, name)
        Assert.NotNull(db)
        db.CptCadObj = New AxMxDrawXLib.AxMxDrawX()
        db.DrawingCadObj = New AxMxDrawXLib.AxMxDrawX()
        db.ActivityCadObj = db.CptCadObj
        db.FloorManager = New RenraRio.FloorManager(New List(Of RenraRio.FloorLevel))
        Return db
    End Function

    <Fact>
    Public Sub NewProject_SavedClosedAndOpened_KeepsItsDrawingAndFloor()
        Dim projDir As String = Nothing
        Dim sysDir = NewFolders(projDir)
        Dim db = OpenSession(sysDir, projDir, "P1")
        Assert.True(File.Exists(projDir & "P1.pro"))

        Dim list As New DrawingList("图纸")
        db.ProjectDb.Add(list)
        list.Add3("一层平面")
        Dim border = list.GetDrawing("一层平面").Add3("框1")
        border.FloorNums.Add(2)
        Assert.True(db.SaveProject())
        db.CloseAll()

        Dim again = OpenSession(sysDir, projDir, "P1")
        Dim drawing = again.ProjectDb.DrawingDrawingList.Single().GetDrawing("一层平面")
        Assert.NotNull(drawing)
        Assert.Equal({2}, drawing.GetBorder("框1").FloorNums.ToArray())
        again.CloseAll()
    End Sub

    <Fact>
    Public Sub DefaultsFile_GivesParametersOfEachKind_AndTheKeywordRules()
        Dim here = Path.GetDirectoryName(GetType(SessionTests).Assembly.Location)
        Dim pd = ProjectDefaultDb.DeSerialize(Path.Combine(here, "DefaultProjectDefault.pre"))
        Assert.Equal("KZ", pd.Parameter(BuildParameter.Column_DefualtName).AsString())
        Assert.Equal(10000.0, pd.Parameter(BuildParameter.Column_MinArea).AsDouble())
        Assert.Equal(4, pd.Parameter(BuildParameter.Column_Eage_MinPointNum).AsInteger())
        Assert.True(pd.Parameter(BuildParameter.Column_IsRecoNoName).AsBoolean())

        Dim beams = RenraRio.FilterClassUtil.GetTypeFilterBySpecifiedDb(pd, RenraRio.TypeKey.CptTypeBeam)
        Assert.Equal("KL", beams.GetClassType("KL1(2) 300x600"))
        Assert.Equal("L", beams.GetClassType("XX1"))
    End Sub

    <Fact>
    Public Sub ColumnSymbolAndInstance_LieOnTheirFloorLayer_AndAreFoundAgain()
        Dim projDir As String = Nothing
        Dim sysDir = NewFolders(projDir)
        Dim db = OpenSession(sysDir, projDir, "P2")
        db.NewMxDrawEx(db.CptCadObj)

        Dim sy = db.MxDraw.CreateXSymbleRectColunm("KZ1", 3, 400, 500)
        Assert.Equal("KZ", sy.StructureType)
        Dim pt As New MxDrawXLib.MxDrawPointClass()
        pt.x = 1000 : pt.y = 2000
        Dim ins = RenraRio.DrawXInstance.DrawColunm(sy, pt, 0)

        Assert.Equal("MxCAD_Instance_3" & sy.ComponentType, ins.GetEntity().Layer)
        Assert.Contains(sy, db.MxDraw.GetXSymbleOfType(sy.ComponentType, 3))
        Assert.Single(db.MxDraw.GetXInstace(sy.ComponentType, 3))
        Assert.Empty(db.MxDraw.GetXInstace(sy.ComponentType, 4))
        db.CloseAll()
    End Sub

    ' The undo command and the event that reports the objects it touched are hidden strings
    ' (dbclassxxxx), so no step can be taken back here; what the model view does with the reported
    ' objects is tested: only wire entities stay in the step.
    <Fact>
    Public Sub UndoStep_InTheModelView_KeepsOnlyTheWireEntities()
        Dim wire As New MxDrawXLib.MxDrawCustomEntityClass()
        wire.Guid = GetType(RenraRio.Undo.WireEntity).GUID.ToString()
        Dim other As New MxDrawXLib.MxDrawCustomEntityClass()
        other.Guid = "CxSymbleRebar"
        Dim line As New MxDrawXLib.MxDrawLineClass()
        Dim data = New List(Of RenraRio.Undo.UndoData) From {
            New RenraRio.Undo.UndoData With {.Id = 1, .Entity = line},
            New RenraRio.Undo.UndoData With {.Id = 2, .Entity = other},
            New RenraRio.Undo.UndoData With {.Id = 3, .Entity = wire}}

        Dim handler As New RenraRio.Undo.ModelingManagerUndo()
        handler.InitData(Nothing, data)

        Assert.Equal({3L}, data.Select(Function(d) d.Id).ToArray())
    End Sub
End Class
