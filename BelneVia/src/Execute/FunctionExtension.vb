' Runs command and tool types from other assemblies, found by reflection from assembly and type
' names stored in My.Resources. The isDm flag selects the drawing-manager assembly when True and
' the model-manager assembly when False. The resolved Type and its argument then go to
' ExcuteCmdManager.Excute together with the CAD control. ChangeGjShape works differently: it
' creates a tool object and calls one of its methods directly.
Imports BelneVia.Box
Imports BelneVia.Command
Imports BelneVia.Execute
Imports MxDrawXLib

Namespace Execute
    Public Class FunctionExtension
        ''' <summary>
        ''' 跟新图纸叠图
        ''' </summary>
        ''' <param name="cadObj"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Public Shared Sub ExecuteDrawingOverlay(ByVal cadObj As AxMxDrawXLib.AxMxDrawX, ByVal e As DrawingOverlayParam, ByVal isDm As Boolean)
            ' Four cases. isDm True with IsAllOverlay True loads FMAllDrawingOverlayCmd from
            ' DrawingManagerDll. isDm False with IsAllOverlay False loads DMDrawingOverlayCmd from
            ' ModelManagerDll. The other two cases combine these the same way. Assembly.Load
            ' throws if the named assembly cannot be found.
            If isDm Then
                If e.IsAllOverlay Then
                    Dim fmDrawtype As Type = System.Reflection.Assembly.Load(My.Resources.DrawingManagerDll).GetType(My.Resources.FMAllDrawingOverlayCmd)
                    ExcuteCmdManager.Excute(cadObj, fmDrawtype, e)
                Else
                    Dim fmDrawtype As Type = System.Reflection.Assembly.Load(My.Resources.DrawingManagerDll).GetType(My.Resources.DMDrawingOverlayCmd)
                    ExcuteCmdManager.Excute(cadObj, fmDrawtype, e)
                End If
            Else
                If e.IsAllOverlay Then
                    Dim fmDrawtype As Type = System.Reflection.Assembly.Load(My.Resources.ModelManagerDll).GetType(My.Resources.FMAllDrawingOverlayCmd)
                    ExcuteCmdManager.Excute(cadObj, fmDrawtype, e)
                Else
                    Dim fmDrawtype As Type = System.Reflection.Assembly.Load(My.Resources.ModelManagerDll).GetType(My.Resources.DMDrawingOverlayCmd)
                    ExcuteCmdManager.Excute(cadObj, fmDrawtype, e)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Uses the same assembly choice as ExecuteDrawingOverlay, but always loads the
        ''' FMRevitFloorFormCmd type and passes ilist through unchanged.
        ''' </summary>
        Public Shared Sub OpenRevitFloorForm(ByVal cadObj As AxMxDrawXLib.AxMxDrawX, ByVal ilist As IList, ByVal isDm As Boolean)

            If isDm Then
                Dim fmDrawtype As Type = System.Reflection.Assembly.Load(My.Resources.DrawingManagerDll).GetType(My.Resources.FMRevitFloorFormCmd)
                ExcuteCmdManager.Excute(cadObj, fmDrawtype, ilist)
            Else
                Dim fmDrawtype As Type = System.Reflection.Assembly.Load(My.Resources.ModelManagerDll).GetType(My.Resources.FMRevitFloorFormCmd)
                ExcuteCmdManager.Excute(cadObj, fmDrawtype, ilist)
            End If
        End Sub

        Public Shared Function ChangeGjShape(ByVal listPoint As List(Of MxDrawPoint)) As List(Of MxDrawEntity)

            Dim cadType As Type = System.Reflection.Assembly.Load(My.Resources.DmCommandModul).GetType(My.Resources.GjShapeTool)
            ' Activator.CreateInstance needs a public parameterless constructor on the tool type.
            Dim shapeTool = Activator.CreateInstance(cadType)
            Dim methods = cadType.GetMethods()
            ' GetMethod by name alone needs exactly one public method with that name. The point
            ' list is passed as its single argument.
            Dim obj = cadType.GetMethod(My.Resources.GetGjMxDrawEntitys).Invoke(shapeTool, New Object() {listPoint})
            ' A Nothing result becomes an empty list, so callers never receive Nothing from this
            ' path.
            If (obj Is Nothing) Then
                Return New List(Of MxDrawEntity)
            End If
            Return CType(obj, List(Of MxDrawEntity))
        End Function

    End Class
End Namespace
