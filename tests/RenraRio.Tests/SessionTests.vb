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

    ' A beam or board outline is its location line offset by half the width to both sides.
    <Fact>
    Public Sub OffsetProfile_OfAStraightLine_LiesOnBothSidesOfIt()
        Dim line As New MxDrawXLib.MxDrawPolylineClass()
        Dim p1 As New MxDrawXLib.MxDrawPointClass()
        Dim p2 As New MxDrawXLib.MxDrawPointClass()
        p2.x = 6000
        line.AddVertexAt(p1, 0, -1, -1)
        line.AddVertexAt(p2, 0, -1, -1)

        Dim profile = RenraRio.XComponentParam.GetOffsetProfile(line, 150)

        Assert.NotNull(profile)
        Dim box = profile.GetBoundingBox2()
        Assert.Equal(-150.0, box.Item(0).y, 6)
        Assert.Equal(150.0, box.Item(1).y, 6)
        Assert.Equal(6000.0, box.Item(1).x - box.Item(0).x, 6)
    End Sub

    ' The property grid sets a value picked or typed in a dropdown through the property's converter.
    <Fact>
    Public Sub BeamStructureType_TakesTheValuePickedInItsDropdown()
        Dim prop = ComponentModel.TypeDescriptor.GetProperties(GetType(RenraRio.XDbSymble.XSymbleBeam))("StructureType")
        Assert.Equal("次梁", prop.Converter.ConvertFromString("次梁"))
    End Sub

    <Fact>
    Public Sub BeamConcreteGrade_TakesTheGradePickedInItsDropdown()
        Dim prop = ComponentModel.TypeDescriptor.GetProperties(GetType(RenraRio.XDbSymble.XSymbleBeam))("ConcreteStrengthGrade")
        Assert.Equal("C30", prop.Converter.ConvertFromString("C30"))
    End Sub

    ' Two mezzanines of one storey lie on its Level, so a border over both orders them by their
    ' display names "1-1" and "1-2".
    <Fact>
    Public Sub BorderOverTwoMezzanines_HasTheFirstAsItsLowestFloor()
        Dim projDir As String = Nothing
        Dim sysDir = NewFolders(projDir)
        Dim db = OpenSession(sysDir, projDir, "P3")
        db.FloorManager.AddInterFloor(1)
        db.FloorManager.AddInterFloor(1)

        Dim list As New DrawingList("图纸")
        db.ProjectDb.Add(list)
        list.Add3("一层平面")
        Dim border = list.GetDrawing("一层平面").Add3("框1")
        border.FloorNums.Add(10002)
        border.FloorNums.Add(10001)

        Assert.Equal("1-1", border.GetMinFloor().NumDisplay)
        db.CloseAll()
    End Sub

    <Fact>
    Public Sub FloorParityFilter_KeepsEvenFloorsForEvenAndOddFloorsForOdd()
        Dim sys As New AiFmSysDataConfig()
        Assert.Equal("2,4", sys.DeleZeroAndSamefloor("1,2,3,4", 2, False))
        Assert.Equal("1,3", sys.DeleZeroAndSamefloor("1,2,3,4", 1, False))
    End Sub

    ' A drawing's imported layers are named "CxDwgDrawing_" plus its id and "#" plus the layer.
    <Fact>
    Public Sub ShowingDrawingById_ShowsItsLayersAndNotThoseOfLongerIds()
        Using cad As New AxMxDrawXLib.AxMxDrawX()
            For Each name In {"CxDwgDrawing_4#0", "CxDwgDrawing_4#WALL", "CxDwgDrawing_42#0", "CxDwgDrawing_40#WALL"}
                cad.AddLayer(name)
            Next
            RenraRio.LayerManager.SetLayerVisibleById(cad, 4)

            Dim layers = cad.GetDatabase().GetLayerTable()
            Assert.False(layers.GetAt("CxDwgDrawing_4#0").IsOff)
            Assert.False(layers.GetAt("CxDwgDrawing_4#WALL").IsOff)
            Assert.True(layers.GetAt("CxDwgDrawing_42#0").IsOff)
            Assert.True(layers.GetAt("CxDwgDrawing_40#WALL").IsOff)
        End Using
    End Sub

    ' The stair and ramp layer is a component layer of floor 0.
    <Fact>
    Public Sub CurrentFloorVisibleLayers_HoldTheStairLayerOnlyWhileItIsOn()
        Dim projDir As String = Nothing
        Dim sysDir = NewFolders(projDir)
        Dim db = OpenSession(sysDir, projDir, "P4")
        db.ProjectDb.ActivityFloor = 0
        db.CptCadObj.AddLayer("0层_楼梯坡道")
        db.RefreshLayerManage()

        Assert.Equal({"0层_楼梯坡道"}, db.LayerManage.GetCurrentFloorVisibleLayer().ToArray())
        db.CptCadObj.GetDatabase().GetLayerTable().GetAt("0层_楼梯坡道").IsOff = True
        Assert.Empty(db.LayerManage.GetCurrentFloorVisibleLayer())
        db.CloseAll()
    End Sub

    <Fact>
    Public Sub TemplatePath_GivesACopyOfTheCacheTemplate()
        Dim projDir As String = Nothing
        Dim sysDir = NewFolders(projDir)
        Dim db = OpenSession(sysDir, projDir, "P5")

        Dim copy = db.GetTemplatePath()
        Assert.Equal(File.ReadAllBytes(Path.Combine(sysDir, "CacheFiles", "Template.mxg")), File.ReadAllBytes(copy))
        db.CloseAll()
    End Sub

    ' The grid reads a drop-down's entries through the context of the property it is open on.
    Private Class GridContext : Implements ComponentModel.ITypeDescriptorContext
        Public Sub New(prop As ComponentModel.PropertyDescriptor)
            PropertyDescriptor = prop
        End Sub
        Public ReadOnly Property PropertyDescriptor As ComponentModel.PropertyDescriptor Implements ComponentModel.ITypeDescriptorContext.PropertyDescriptor
        Public ReadOnly Property Container As ComponentModel.IContainer Implements ComponentModel.ITypeDescriptorContext.Container
        Public ReadOnly Property Instance As Object Implements ComponentModel.ITypeDescriptorContext.Instance
        Public Sub OnComponentChanged() Implements ComponentModel.ITypeDescriptorContext.OnComponentChanged
        End Sub
        Public Function OnComponentChanging() As Boolean Implements ComponentModel.ITypeDescriptorContext.OnComponentChanging
            Return True
        End Function
        Public Function GetService(serviceType As Type) As Object Implements IServiceProvider.GetService
            Return Nothing
        End Function
    End Class

    ' The type drop-down of a slab top bar offers the bottom bar and turns it into one, and the other way round.
    <Fact>
    Public Sub SlabBarTypeConversion_OffersTheOtherSlabBarKind_AndConvertsToIt()
        Dim projDir As String = Nothing
        Dim sysDir = NewFolders(projDir)
        Dim db = OpenSession(sysDir, projDir, "P6")
        db.NewMxDrawEx(db.CptCadObj)
        db.RefreshLayerManage()
        For Each kind In {"LJMJ", "LJDJ"}
            Dim ins = RenraRio.DrawXInstance.DrawBoardRebar(db.MxDraw.CreateXSymbleBoardRebar(1, "B" & kind, kind, "C8@200", Nothing))
            Dim prop = ComponentModel.TypeDescriptor.GetProperties(ins)("ChangeMeType")
            Dim other = prop.Converter.GetStandardValues(New GridContext(prop)).Cast(Of String)().First(Function(v) v <> kind)
            prop.SetValue(ins, other)
            Assert.Equal(other, ins.ComponentType)
        Next
        db.CloseAll()
    End Sub
End Class
