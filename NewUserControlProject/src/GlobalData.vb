Imports Autodesk.Revit.UI

''' <summary>
''' State shared by the add-in: set up by InitClass.Init and read by the rest of the add-in.
''' </summary>
Public Module GlobalData
    ''' <summary>System folder handed to InitClass.Init.</summary>
    Public SysPath As String = ""
    ''' <summary>Handler of the data-refresh external event.</summary>
    Public m_Userselect As RefreshDatas
    ''' <summary>External event that runs m_Userselect inside the Revit API context.</summary>
    Public m_UserEx1Event As ExternalEvent
    ''' <summary>BuiltInCategory values read from collabPbAndCons.pbcnf.</summary>
    Public JZElem As New List(Of Integer)
    ''' <summary>BuiltInCategory values read from batchRefElement.pbcnf.</summary>
    Public TJElem As New List(Of Integer)
    ''' <summary>Data types the add-in loads, with the class of their items.</summary>
    Public m_LoadDataList As New List(Of LoadDataList)
End Module
