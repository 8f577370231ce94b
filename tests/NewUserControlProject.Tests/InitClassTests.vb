Imports Autodesk.Revit.DB
Imports NewUserControlProject

' One class, so the tests that touch the config files beside the assembly never run at once.
Public Class InitClassTests
    Private Shared ReadOnly Dir As String = Path.GetDirectoryName(GetType(InitClass).Assembly.Location)

    <Fact>
    Public Sub Init_FillsLoadListAndBothCategoryLists()
        Call New InitClass().Init(Dir)

        Assert.Equal(Dir, SysPath)
        Assert.NotNull(m_UserEx1Event)
        Assert.Equal(23, m_LoadDataList.Count)
        Assert.Equal("ProjectBaseFamily", m_LoadDataList(0).typeName)
        Assert.Equal("ParentFamily", m_LoadDataList(21).className)
        Assert.Equal({CInt(BuiltInCategory.OST_StructuralColumns), CInt(BuiltInCategory.OST_StructuralFraming),
                      CInt(BuiltInCategory.OST_StructuralFoundation), CInt(BuiltInCategory.OST_Floors)}, TJElem)
        Assert.Equal({CInt(BuiltInCategory.OST_Walls), CInt(BuiltInCategory.OST_Doors),
                      CInt(BuiltInCategory.OST_Windows), CInt(BuiltInCategory.OST_Roofs)}, JZElem)
    End Sub

    <Fact>
    Public Sub ConfigWithNoEntries_LeavesItsListEmpty()
        Dim file As String = Path.Combine(Dir, "collabPbAndCons.pbcnf")
        Dim kept As String = System.IO.File.ReadAllText(file)
        Try
            System.IO.File.WriteAllText(file, "<Categories />")
            Dim init As New InitClass()
            init.ReadJzOstXml()
            init.ReadTjOstXml()
            Assert.Empty(JZElem)
            Assert.Equal(4, TJElem.Count)
        Finally
            System.IO.File.WriteAllText(file, kept)
        End Try
    End Sub

    <Fact>
    Public Sub TJSelectFilter_RejectsRebarOnly()
        Dim filter As New TJSelectFilter()
        Assert.False(filter.AllowElement(New Autodesk.Revit.DB.Structure.Rebar()))
        Assert.True(filter.AllowElement(New Element()))
    End Sub
End Class
