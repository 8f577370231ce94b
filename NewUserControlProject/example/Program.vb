Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI

' Does the Revit host's part for the add-in 012, on the Revit API stand-in, and no more: starts the
' add-in on the configuration shipped beside it (InitClass.Init), runs the handler of the external
' event it made (RefreshDatas.Execute) as Revit does when the event is raised, and prints what was loaded.
Module Program

    Sub Main()
        Dim dir = IO.Path.GetDirectoryName(GetType(NewUserControlProject.InitClass).Assembly.Location)
        Call New NewUserControlProject.InitClass().Init(dir)
        NewUserControlProject.m_Userselect.Execute(New UIApplication())

        Console.WriteLine("System folder: " & NewUserControlProject.SysPath)
        Console.WriteLine("External event: " & NewUserControlProject.m_Userselect.GetName())
        Console.WriteLine("Data types (" & NewUserControlProject.m_LoadDataList.Count & "):")
        For Each item In NewUserControlProject.m_LoadDataList
            Console.WriteLine("  " & item.typeName & " -> " & item.className)
        Next
        Console.WriteLine("batchRefElement.pbcnf: " & Categories(NewUserControlProject.TJElem))
        Console.WriteLine("collabPbAndCons.pbcnf: " & Categories(NewUserControlProject.JZElem))
    End Sub

    Private Function Categories(values As List(Of Integer)) As String
        Return String.Join(", ", values.Select(Function(v) CType(v, BuiltInCategory).ToString()))
    End Function

End Module
