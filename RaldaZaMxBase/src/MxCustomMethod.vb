Imports MxDrawXLib
Imports System.Runtime.InteropServices
Public Class MxCustomMethod
	''' <summary>
	''' 添加选择结果到选择集
	''' </summary>
	''' <param name="mxCadObj"></param>
	''' <param name="entityIds"></param>
	''' <remarks></remarks>
	Public Shared Sub AddCurrentSelectEx(ByVal mxCadObj As AxMxDrawXLib.AxMxDrawX, ByVal entityIds As IEnumerable(Of Long))
		' An empty collection still makes the call, with an empty resbuf.
		Dim resbuf As New MxDrawResbuf
		For Each elem In entityIds
			resbuf.AddObjectId(elem)
		Next
		mxCadObj.CallEx("Mx_AddCurrentSelectEx", resbuf)
		' The resbuf is released right after the call rather than waiting for garbage
		' collection.
		Marshal.ReleaseComObject(resbuf)
	End Sub
	''' <summary>
	''' 添加选择结果到选择集
	''' </summary>
	''' <param name="mxCadObj"></param>
	''' <param name="entities"></param>
	''' <remarks></remarks>
	Public Shared Sub AddCurrentSelectEx(ByVal mxCadObj As AxMxDrawXLib.AxMxDrawX, ByVal entities() As MxDrawEntity)
		Dim resbuf As New MxDrawResbuf
		For Each elem In entities
			resbuf.AddObjectId(elem.ObjectID)
		Next
		mxCadObj.CallEx("Mx_AddCurrentSelectEx", resbuf)
		Marshal.ReleaseComObject(resbuf)
	End Sub
	''' <summary>
	''' 是否能重做
	''' </summary>
	''' <param name="mxCadObj"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Shared Function CanRedo(ByVal mxCadObj As AxMxDrawXLib.AxMxDrawX) As Boolean
		Dim resbuf As MxDrawResbuf = mxCadObj.Cal("Mx_CanRedo")
		' Only the exact string "Ok" means redo is available.
		If resbuf.AtString(0) = "Ok" Then
			Marshal.ReleaseComObject(resbuf)
			Return True
		End If
		Marshal.ReleaseComObject(resbuf)
		Return False
	End Function
	''' <summary>
	''' 设置是否正交
	''' </summary>
	''' <param name="mxCadObj"></param>
	''' <param name="bn"></param>
	''' <remarks></remarks>
	Public Shared Sub SetGridMode(ByVal mxCadObj As AxMxDrawXLib.AxMxDrawX, ByVal bn As Boolean)
		Dim res As New MxDrawResbuf
		' The control receives the mode as 1 for on and 0 for off.
		If bn Then
			res.AddLong(1)
		Else
			res.AddLong(0)
		End If
		mxCadObj.CallEx("Mx_SetGridMode", res)
		' The display is refreshed so the mode change shows at once.
		mxCadObj.UpdateDisplay()
	End Sub
	''' <summary>
	''' 设置极轴追踪
	''' </summary>
	''' <param name="mxCadObj"></param>
	''' <param name="bn"></param>
	''' <remarks></remarks>
	Public Shared Sub SetPoloarTracee(ByVal mxCadObj As AxMxDrawXLib.AxMxDrawX, ByVal bn As Boolean)
		If bn Then
			mxCadObj.CallLongParam1("Mx_SetPoloarTracee", 1)
		Else
			mxCadObj.CallLongParam1("Mx_SetPoloarTracee", 0)
		End If
		mxCadObj.UpdateDisplay()
	End Sub
	''' <summary>
	''' 是否能撤销
	''' </summary>
	''' <param name="mxCadObj"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Shared Function CanUndo(ByVal mxCadObj As AxMxDrawXLib.AxMxDrawX) As Boolean
		Dim resbuf As MxDrawResbuf = mxCadObj.Cal("Mx_CanUndo")
		' Only the exact string "Ok" means undo is available.
		If resbuf.AtString(0) = "Ok" Then
			Marshal.ReleaseComObject(resbuf)
			Return True
		End If
		Marshal.ReleaseComObject(resbuf)
		Return False
	End Function

	''' <summary>
	''' 获取当前位置
	''' </summary>
	''' <param name="mxCad"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Shared Function GetCursorDocPosition(ByVal mxCad As AxMxDrawXLib.AxMxDrawX) As MxDrawPoint
		' Cursor.Position is in screen coordinates, so it must be converted to client
		' coordinates before ViewToDocCoord.
		Dim point As Point = mxCad.PointToClient(Cursor.Position)
		Return mxCad.ViewToDocCoord(point.X, point.Y)
	End Function

	''' <summary>
	''' 清除所有高亮显示的图元
	''' </summary>
	''' <param name="mxCadObj"></param>
	''' <remarks></remarks>
	Public Shared Sub ClearAllHighlightEntity(ByVal mxCadObj As AxMxDrawXLib.AxMxDrawX)
		Dim res = mxCadObj.Cal("Mx_ClearAllHighlight")
		Marshal.ReleaseComObject(res)
	End Sub
	''' <summary>
	''' 初始化一个按Handle排序的选择集
	''' </summary>
	''' <param name="mxCadObj"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Shared Function CreateSortSelectionSet(ByVal mxCadObj As AxMxDrawXLib.AxMxDrawX) As MxDrawSelectionSet
		' The SortByHandle=Y option orders the new selection set by entity handle.
		Return mxCadObj.Call("Mx_NewSelectionSet", "SortByHandle=Y")
	End Function
	''' <summary>
	''' 得到上一个交互命令退出的原因
	''' </summary>
	''' <param name="mxCadObj"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Shared Function GetExitCommandState(ByVal mxCadObj As AxMxDrawXLib.AxMxDrawX) As MxExitState
		Dim resbuf As MxDrawResbuf = mxCadObj.Cal("Mx_GetMcEdJigExitStatus")
		Dim retValue As Long = resbuf.AtLong(1)
		' The flag is read from index 1, not 0. CUShort throws OverflowException when the
		' value is negative or above 65535, so only values in that range reach the enum cast.
		Return CType(CUShort(retValue), MxExitState)
	End Function
	''' <summary>
	''' 获取数据库的最大绘制顺序
	''' </summary>
	''' <param name="mxDB"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Shared Function GetMaxDrawOrder(ByVal mxDB As MxDrawDatabase) As Integer
		Dim res1 = mxDB.GetProp("getMaxDrawOrder")
		Dim retValue As Integer = res1.AtLong(0)
		Marshal.ReleaseComObject(res1)
		Return retValue
	End Function
	''' <summary>
	''' 获取最小绘制顺序
	''' </summary>
	''' <param name="mxDB"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Shared Function GetMinDrawOrder(ByVal mxDB As MxDrawDatabase) As Integer
		Dim res1 = mxDB.GetProp("getMinDrawOrder")
		Dim retValue As Integer = res1.AtLong(0)
		Marshal.ReleaseComObject(res1)
		Return retValue
	End Function
	''' <summary>
	''' 读到当前空间
	''' </summary>
	''' <param name="mxCadObj"></param>
	''' <param name="bytDrawings"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Shared Function ReadDrawingFromBytes(ByVal mxCadObj As AxMxDrawXLib.AxMxDrawX, ByVal bytDrawings() As Byte) As Boolean
		' The return value passes on the control's success flag unchanged.
		Dim bn As Boolean = mxCadObj.ReadBinStream(bytDrawings, "", 16777215)
		Return bn
	End Function
	''' <summary>
	''' 写到缓冲区
	''' </summary>
	''' <param name="mxCadObj"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Shared Function SaveDrawingToBytes(ByVal mxCadObj As AxMxDrawXLib.AxMxDrawX) As Byte()
		Dim buf(1023) As Object
		Dim varBuf As Object
		' VariantWrapper makes the buffer go to COM as a VARIANT by reference, so the control
		' can fill or replace it.
		varBuf = New VariantWrapper(buf)
		Dim bn As Boolean = mxCadObj.WriteBinStream(varBuf, "", 31)
		If bn Then
			' The Object is converted to Byte() on return. Nothing is returned only when
			' WriteBinStream reports failure.
			Return varBuf
		End If
		Return Nothing
	End Function
	''' <summary>
	''' 把实体置底
	''' </summary>
	''' <param name="entity"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Shared Function SetEntityBottomMost(ByVal entity As MxDrawEntity) As Boolean
		Dim mxDB As MxDrawDatabase = entity.Database
		If mxDB Is Nothing Then
			Return False
		End If
		' The entity goes one below the current minimum. For example, a minimum of 5 gives 4.
		' If the minimum is Integer.MinValue, the subtraction throws OverflowException.
		Dim nvalue As Integer = GetMinDrawOrder(mxDB) - 1
		Dim res As New MxDrawResbuf
		res.AddLong(nvalue)
		entity.SetProp("drawOrder", res)
		Marshal.ReleaseComObject(res)
		Return True
	End Function
	''' <summary>
	''' 把实体置顶
	''' </summary>
	''' <param name="entity"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Shared Function SetEntityTopMost(ByVal entity As MxDrawEntity) As Boolean
		Dim mxDB As MxDrawDatabase = entity.Database
		If mxDB Is Nothing Then
			Return False
		End If
		' The entity goes one above the current maximum. For example, a maximum of 12 gives
		' 13. If the maximum is Integer.MaxValue, the addition overflows.
		Dim nvalue As Integer = GetMaxDrawOrder(mxDB) + 1
		Dim res As New MxDrawResbuf
		res.AddLong(nvalue)
		entity.SetProp("drawOrder", res)
		Marshal.ReleaseComObject(res)
		Return True
	End Function
	''' <summary>
	''' 是否有命令正在运行
	''' </summary>
	''' <param name="mxCadObj"></param>
	''' <param name="commandName"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Shared Function IsCommandRunning(ByVal mxCadObj As AxMxDrawXLib.AxMxDrawX, Optional ByRef commandName As String = "") As Boolean
		Dim resbuf As MxDrawResbuf = mxCadObj.Cal("Mx_IsRuningCommand")
		' Any reply other than exactly "Ok" counts as no running command.
		If resbuf.AtString(0) = "Ok" Then
			' commandName is assigned only on this path. When False is returned, the caller's
			' value is left as it was.
			commandName = resbuf.AtString(1)
			Marshal.ReleaseComObject(resbuf)
			Return True
		End If
		Marshal.ReleaseComObject(resbuf)
		Return False
	End Function
	''' <summary>
	''' 实体是否被删除
	''' </summary>
	''' <param name="cadObj"></param>
	''' <param name="id"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Shared Function IsErased(ByVal cadObj As AxMxDrawXLib.AxMxDrawX, ByVal id As Long) As Boolean
		Dim param As New MxDrawResbuf
		param.AddObjectId(id)
		Dim result As MxDrawResbuf = cadObj.CallEx("Mx_IsErased", param)
		' Any reply other than exactly "Ok" means not erased.
		If (result.AtString(0) = "Ok") Then
			Return True
		Else
			Return False
		End If
	End Function
	''' <summary>
	''' 实体是否被删除
	''' </summary>
	''' <param name="cadObj"></param>
	''' <param name="handle"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Shared Function IsErased(ByVal cadObj As AxMxDrawXLib.AxMxDrawX, ByVal handle As String) As Boolean
		Dim entity As MxDrawEntity = TryCast(cadObj.HandleToObject(handle), MxDrawEntity)
		' A handle that does not resolve to an entity is reported as not erased, the same as a
		' live entity.
		If entity Is Nothing Then
			Return False
		Else
			Return IsErased(cadObj, entity.ObjectID)
		End If
	End Function
	''' <summary>
	''' 是否是未使用的图层
	''' </summary>
	''' <param name="cadObj"></param>
	''' <param name="layerStr"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Shared Function IsUselessLayer(ByVal cadObj As AxMxDrawXLib.AxMxDrawX, ByVal layerStr As String) As Boolean
		Dim resTmp As MxDrawResbuf = cadObj.Call("ExApp_isUselessLayer", layerStr)
		' Only a value of 1 at index 1 counts as unused. Any other value returns False.
		Return resTmp.AtLong(1) = 1
	End Function
	''' <summary>
	''' 删除未使用图层
	''' </summary>
	''' <param name="cadObj"></param>
	''' <param name="layerStr"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Shared Function DeleteUselessLayer(ByVal cadObj As AxMxDrawXLib.AxMxDrawX, ByVal layerStr As String) As Boolean
		Dim resTmp As MxDrawResbuf = cadObj.Call("ExApp_DeleteUselessLayer", layerStr)
		' Only a value of 1 at index 1 counts as deleted.
		Return resTmp.AtLong(1) = 1
	End Function
	''' <summary>
	''' 获取数据库边界
	''' </summary>
	''' <param name="cadObj"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Shared Function GetMxDbBound(ByVal cadObj As AxMxDrawXLib.AxMxDrawX) As MxDrawPoints
		Dim minPt As MxDrawPoint = New MxDrawPoint
		Dim maxPt As MxDrawPoint = New MxDrawPoint
		With cadObj
			' Passing properties to ByRef parameters makes VB copy the results back into x and
			' y after the call returns. That is how the new points get filled.
			.GetMcDbDatabaseBound(minPt.x, minPt.y, maxPt.x, maxPt.y)
		End With
		Dim pts As MxDrawPoints = New MxDrawPoints
		pts.Add2(minPt)
		pts.Add2(maxPt)
		Return pts
	End Function
	''' <summary>
	''' 获取数据库边界
	''' </summary>
	''' <param name="cadObj"></param>
	''' <param name="minPt"></param>
	''' <param name="maxPt"></param>
	''' <remarks></remarks>
	Public Shared Sub GetMxDbBound(ByVal cadObj As AxMxDrawXLib.AxMxDrawX, ByRef minPt As MxDrawPoint, ByRef maxPt As MxDrawPoint)
		' The caller's existing point objects are replaced, not written into, so they stay
		' unchanged.
		minPt = New MxDrawPoint
		maxPt = New MxDrawPoint
		With cadObj
			.GetMcDbDatabaseBound(minPt.x, minPt.y, maxPt.x, maxPt.y)
		End With
	End Sub
	''' <summary>
	''' 镜像一个实体
	''' </summary>
	''' <param name="inEntity"></param>
	''' <param name="pt1"></param>
	''' <param name="pt2"></param>
	''' <remarks></remarks>
	Public Shared Sub Mirror(ByVal inEntity As MxDrawEntity, ByVal pt1 As MxDrawPoint, ByVal pt2 As MxDrawPoint)
		If TypeOf (inEntity) Is MxDrawCustomEntity Then
			Dim ent As MxDrawCustomEntity = inEntity
			Dim bMirror As Boolean = ent.GetLong("IsMirror") <> 0
			' In VB, CInt(True) is -1, so a mirrored entity stores -1 and an unmirrored one
			' stores 0. Each call toggles the flag: calling Mirror twice on the same entity
			' leaves IsMirror where it started.
			ent.SetLong("IsMirror", CInt(bMirror <> True))
			' Both flags are written before the geometric mirror below runs.
			ent.SetLong("SettingMirror", 1)
		End If
		inEntity.Mirror(pt1, pt2)
	End Sub
	''' <summary>
	''' 判断是否被镜像
	''' </summary>
	''' <param name="inEntity"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Shared Function IsMirror(ByVal inEntity As MxDrawCustomEntity) As Boolean
		' Any non-zero value counts as mirrored, which includes the -1 that Mirror stores.
		Return inEntity.GetLong("IsMirror") <> 0
	End Function
	Public Shared Sub UndoMark(ByVal cadObj As AxMxDrawXLib.AxMxDrawX)
		cadObj.Cal("Mx_UndoMark")
	End Sub
	''' <summary>
	''' 清除上个点
	''' </summary>
	''' <param name="mxCadObj"></param>
	''' <remarks></remarks>
	Public Shared Sub ClearPreviousInputPoint(ByVal mxCadObj As AxMxDrawXLib.AxMxDrawX)
		mxCadObj.Cal("Mx_ClearPreviousInputPoint")
	End Sub
	''' <summary>
	''' 设置上一个输入的点
	''' </summary>
	''' <param name="mxCadObj"></param>
	''' <param name="pt"></param>
	''' <remarks></remarks>
	Public Shared Sub SetPreviousInputPoint(ByVal mxCadObj As AxMxDrawXLib.AxMxDrawX, ByVal pt As MxDrawPoint)
		Dim resTmp As New MxDrawResbuf
		resTmp.AddPoint(pt)
		mxCadObj.CallEx("Mx_SetPreviousInputPoint", resTmp)
	End Sub
	''' <summary>
	''' 刷新
	''' </summary>
	''' <param name="mxCadObj"></param>
	''' <remarks></remarks>
	Public Shared Sub UpdateDynWorldDraw(ByVal mxCadObj As AxMxDrawXLib.AxMxDrawX)
		mxCadObj.Cal("Mx_UpDisplayCurrentMcEdJig")
	End Sub
End Class
