' Defines the base for per-component CAD drawing handlers and the small data types they pass
' around. CreateHandle picks a concrete handler from a component type name. A handler keeps a
' loose collection of objects and carries a DrawComponentInfo, whose floor number and type give
' the layer name that DrawAimCadData and MirrorData act on. DrawAimCadData makes that layer
' visible and clears it before drawing, and MirrorData mirrors its entities when a mirror line
' exists. RecoResult gathers recognised instances and reports the distinct error levels found on
' them.
Imports BelneVia

Imports RenraRio
Imports RenraRio.XDbInstance
Imports RenraRio.DB
Imports RaldaZa.MxBase
Imports RaldaZa.MxBase.Layer
Imports CxFmFunctionLibraryDM
Imports CydeTro
Imports CxFmCommon.Log
Imports MxDrawXLib


Namespace CxFmLib
''' <summary>
''' 绘制处理
''' </summary>
Public MustInherit Class CxDrawHandle
    Implements Box.IADUS(Of Object)


#Region "绘制处理属性"

    ''' <summary>
    ''' Backing store for the Box.IADUS members; it is a VB Collection, so Item and Remove use
    ''' 1-based positions.
    ''' </summary>
    Protected mObjCol As New Collection

    Public Property ComponentType As String
    Public Property DrawComponentInfo As DrawComponentInfo
    Public Property RecoResult As RecoResult = New RecoResult
#End Region

    ''' <summary>
    ''' A Nothing argument is ignored, so mObjCol is never left unset.
    ''' </summary>
    Public Sub SetObjCol(ByVal objCol As Collection)
        If objCol Is Nothing Then
            Exit Sub
        End If
        mObjCol = objCol
    End Sub

    Public Function Item(ByVal index As Integer) As Object Implements Box.IADUS(Of Object).Item
        Return mObjCol.Item(index)
    End Function

    Public Sub Add(ByVal arg As Object) Implements Box.IADUS(Of Object).Add
        mObjCol.Add(arg)
    End Sub

    Public Sub Remove(ByVal index As Integer) Implements Box.IADUS(Of Object).Remove
        mObjCol.Remove(index)
    End Sub

    Public ReadOnly Property Count() As Integer Implements Box.IADUS(Of Object).Count
        Get
            Return mObjCol.Count
        End Get
    End Property

#Region "绘制虚函数"
    ''' <summary>
    ''' 清除绘制内容，返回该层是否可以被修改和绘制
    ''' </summary>
    ''' <param name="mxCadObj"></param>
    ''' <param name="pDrawData"></param>
    Public Overridable Sub Draw(ByVal mxCadObj As AxMxDrawXLib.AxMxDrawX, ByVal pDrawData As DrawComponentInfo)

    End Sub

    ''' <summary>
    ''' Empty by default; subclasses that copy entities between floors override it and read the
    ''' entities, target floor and flag from the CopyInfoParam.
    ''' </summary>
    Public Overridable Sub CopyEntityToFloorNum(ByVal mxCadObj As AxMxDrawXLib.AxMxDrawX, ByVal param As CopyInfoParam)


    End Sub
#End Region

    ''' <summary>
    ''' 镜像并返回绘制数据
    ''' </summary>
    ''' <param name="drawingId"></param>
    ''' <param name="listMirrorEnt"></param>
    ''' <returns></returns>
    Protected Function MirrorData(ByVal drawingId As Integer, Optional ByRef listMirrorEnt As List(Of MxDrawEntity) = Nothing) As Boolean
        '查找镜像轴
        If Not m_DbM.ProjectDb.ProjectParameter.ContainsDrawingMirrorId(drawingId) Then
            ' No mirror id is recorded for this drawing, so there is nothing to mirror and
            ' listMirrorEnt is left as passed.
            Return False
        End If
        Dim pAxisManager As AxisManager = AxisManager.CreateAxisManager(m_DbM.CptCadObj)
        If Not pAxisManager.MirrorLine Is Nothing Then
            ' The layer comes from the handler's DrawComponentInfo, not from drawingId, which is
            ' used only for the check above.
            Dim strLayer As String = DrawComponentInfo.GetComponetLayer
            LayerOperate.SetLayerVisible(m_DbM.CptCadObj, strLayer, True)
            m_DbM.CptCadObj.UpdateDisplay()
            '镜像
            listMirrorEnt = EntityTransform.MirrorByAxis(DrawComponentInfo.FloorNum, DrawComponentInfo.ComponentType, pAxisManager.MirrorLine.ToMxDrawLine)
            Return True
        End If
        ' A mirror id is recorded but the axis manager has no mirror line, so this also reports
        ' False.
        Return False
    End Function

    ''' <summary>
    ''' 用于绘制前数据处理---打开目标层，删除目标层原有图形
    ''' </summary>
    ''' <param name="mxCadObj"></param>
    ''' <param name="pDrawData"></param>
    Protected Sub DrawAimCadData(ByVal mxCadObj As AxMxDrawXLib.AxMxDrawX, ByVal pDrawData As DrawComponentInfo)
        ' The layer is made visible first, so the deletion and any later drawing act on a shown
        ' layer.
        LayerOperate.SetLayerVisible(mxCadObj, pDrawData.GetComponetLayer, True)
        ' IsDeleteCpt defaults to True, so existing content is cleared unless a caller turns that
        ' off.
        If pDrawData.IsDeleteCpt Then
            MxDbOperation.DeleteEntitys(mxCadObj, pDrawData.GetComponetLayer, False)
        End If
        mxCadObj.UpdateDisplay()
    End Sub

    ''' <summary>
    ''' 按块名分组构件
    ''' </summary>
    ''' <param name="mxCadObj"></param>
    ''' <param name="listEntity"></param>
    ''' <returns></returns>
    Protected Function GetGroupByBlockName(ByVal mxCadObj As AxMxDrawXLib.AxMxDrawX, ByVal listEntity As List(Of MxDrawXLib.MxDrawEntity)) As Collection
        ' Keyed by block name, and each item is the list of entities for that block. For example,
        ' entities whose blocks are A, B and A give two groups, with A holding two entities. VB
        ' Collection keys ignore case, so "a" and "A" share one group.
        Dim colGroup As New Collection
        For Each ent As MxDrawXLib.MxDrawEntity In listEntity
            Dim strBlkName As String = XComponentParam.GetBlockName(mxCadObj, ent.ObjectID)
            If colGroup.Contains(strBlkName) Then
                Dim tmpEntitys As List(Of MxDrawXLib.MxDrawEntity) = colGroup.Item(strBlkName)
                tmpEntitys.Add(ent)
            Else
                Dim tmpEntitys As New List(Of MxDrawXLib.MxDrawEntity)
                tmpEntitys.Add(ent)
                colGroup.Add(tmpEntitys, strBlkName)
            End If
        Next
        Return colGroup
    End Function

    ''' <summary>
    ''' Returns Nothing when the type matches none of the cases, so callers must check the result.
    ''' </summary>
    Public Shared Function CreateHandle(ByVal type As String) As CxDrawHandle
        Dim pHandle As CxDrawHandle = Nothing
        Select Case type
            Case CptNames.ColumnName
                pHandle = New PoleHandle()
            Case CptNames.BeamName
                pHandle = New BeamHandle()
            Case CptNames.ArchName
                pHandle = New JCLHandle()
            Case CptNames.DLJC
                pHandle = New DLJCHandle
            Case CptNames.BoardName
                pHandle = New BoardHandle
            Case CptNames.BrickName
                pHandle = New BrickWallHandle
            Case CptNames.CoreWallName
                pHandle = New CoreWallHandle
            Case CptNames.DorAndWinHoleName
                pHandle = New DoorWindowHoleHandle
        End Select
        Return pHandle
    End Function
End Class

Public Class DrawComponentInfo
    ''' <summary>
    ''' Read by DrawAimCadData to decide whether the target layer is emptied before drawing.
    ''' </summary>
    Public Property IsDeleteCpt As Boolean = True
    Public Property FloorNum As Integer
    Public Property DrawingId As Integer
    Public Property ComponentType As String

    Public Function SetFloorNum(ByVal flooNum As Integer) As DrawComponentInfo
        Me.FloorNum = flooNum
        Return Me
    End Function

    Public Function SetComponentType(ByVal type As String) As DrawComponentInfo
        Me.ComponentType = type
        Return Me
    End Function

    Public Function GetComponetLayer() As String
        ' Layer name is "T" followed by the floor number and the type, so floor 3 with type "Col"
        ' gives "T3Col".
        Return "T" + CStr(Me.FloorNum) + Me.ComponentType
    End Function
End Class

''' <summary>
''' 复制到不同层参数信息
''' </summary>
Public Class CopyInfoParam
    ''' <summary>
    ''' 数据
    ''' </summary>
    Public Datas As List(Of MxDrawEntity)
    ''' <summary>
    ''' 目标层
    ''' </summary>
    Public FloorId As Integer

    Public DelXSymble As Boolean

    Public Sub New(ByVal pData As List(Of MxDrawEntity), ByVal pFloorId As Integer, ByVal delXsy As Boolean)
        Me.Datas = pData
        Me.FloorId = pFloorId
        Me.DelXSymble = delXsy
    End Sub
End Class

Public Class RecoResult
    Private mXIns As New List(Of XInstance)()

    Public Sub AddIns(ByVal ins As XInstance)
        Me.mXIns.Add(ins)
    End Sub

    Public Sub Remove(ByVal ins As Long)
        ' Only the first instance whose Id matches is removed. The loop exits right after the
        ' removal, so the enumeration does not continue over the changed list.
        For Each i In mXIns
            If i.Id = ins Then
                mXIns.Remove(i)
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Collects each distinct error level across all instances, in the order first met. With no
    ''' instances or no errors, the result is an empty list.
    ''' </summary>
    Public Function GetErrorLevle() As List(Of Integer)
        Dim result As List(Of Integer) = New List(Of Integer)()
        For Each i In mXIns
            Dim errs = i.GetErrors()
            If errs.Count = 0 Then
                Continue For
            End If
            For Each pErr In errs
                Dim level = m_DbM.ProjectDefaultDb.DefaultErrorType.GetRecod(pErr).ErrorLevel
                If Not result.Contains(CInt(level)) Then
                    result.Add(CInt(level))
                End If
            Next
        Next
        Return result
    End Function

    Public Sub CopyTo(ByRef pRecoResult As RecoResult)
        ' Appends this result's instances to the target's list without clearing what the target
        ' already holds.
        pRecoResult.mXIns.AddRange(Me.mXIns)
    End Sub
End Class
End Namespace
