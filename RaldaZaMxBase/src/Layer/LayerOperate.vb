' Static helpers for the MxDraw CAD control that read and change the layer table of the control's
' database. They create, delete, lock, show and hide layers, set the current layer and linetype,
' colour layers and entities, and adjust layer brightness through the control's named Call/CallEx
' commands. The layer methods fetch the database and layer table again on each call, so no table
' state is kept between calls. Colour helpers convert between System.Drawing.Color, RGB bytes,
' packed integers and MxDrawMcCmColor. CreateLayer calls SetCurrentLayer, GetLayerColor builds on
' GetLayerMxColor, and SetLayerBrightByPrifix hands its collected names to SetLayersBright.
Imports System.Drawing
Imports RaldaZa.MxBase.MxGraphic

Namespace Layer
Public Class LayerOperate
    Private Shared cadDb


    ''' <summary>
    ''' 用RGB值构建一个马克辛色彩对象
    ''' </summary>
    ''' <param name="colorR">红色分量</param>
    ''' <param name="colorG">绿色分量</param>
    ''' <param name="colorB">蓝色分量</param>
    ''' <returns>返回马克辛颜色对象</returns>
    Public Shared Function ConstructMxColor(ByVal colorR As Byte, ByVal colorG As Byte, ByVal colorB As Byte) As MxDrawXLib.MxDrawMcCmColor
        ' Each call returns a new colour object, so callers that change one colour do not affect
        ' any other.
        Dim mxColor As New MxDrawXLib.MxDrawMcCmColor
        mxColor.SetRGB(colorR, colorG, colorB)
        Return mxColor
    End Function

    ''' <summary>
    ''' 清除指定图层中的实体
    ''' </summary>
    ''' <param name="mxCadObj">Cad控件对象</param>
    ''' <param name="layerName">待删除的图层名称</param>
    Public Shared Sub ClearLayerEntity(ByVal mxCadObj As AxMxDrawXLib.AxMxDrawX, ByVal layerName As String)
        Dim rb As MxDrawXLib.MxDrawResbuf = New MxDrawXLib.MxDrawResbuf
        Dim selectSet As MxDrawXLib.MxDrawSelectionSet = New MxDrawXLib.MxDrawSelectionSet

        ' Group code 8 is the layer-name code (see DxfCode.LayerName), so AllSelect collects only
        ' entities whose layer equals layerName.
        rb.AddStringEx(layerName, 8) '构造查寻条件:图层名称等于layerName

        Call selectSet.AllSelect(rb)

        Dim i As Integer, iC As Integer

        ' Empty selections skip the loop. Otherwise iC is the last index, so 3 matches give
        ' indices 0 to 2.
        If selectSet.Count > 0 Then
            iC = selectSet.Count - 1
            For i = 0 To iC
                Call selectSet.Item(i).Erase() '删除实体
            Next
        End If

        ' The filter buffer is a COM object created here, so it is released explicitly rather than
        ' left for garbage collection.
        System.Runtime.InteropServices.Marshal.ReleaseComObject(rb)
    End Sub

    ''' <summary>
    ''' 从.NET 中的Color对象构建Mx中的MxDrawMcCmColor对象
    ''' </summary>
    ''' <param name="color">待转换的Color对象</param>
    ''' <returns>返回马克辛颜色对象</returns>
    Public Shared Function ConvertColorToMxColor(ByVal color As Color) As MxDrawXLib.MxDrawMcCmColor
        ' Only R, G and B are copied. The alpha channel of the .NET colour is dropped.
        Dim _cadColor As New MxDrawXLib.MxDrawMcCmColor
        _cadColor.SetRGB(color.R, color.G, color.B)
        Return _cadColor
    End Function

    ''' <summary>
    ''' 从Mx中的MxDrawMcCmColor对象构建.NET 中的Color对象
    ''' </summary>
    ''' <param name="mxColor">待转换的mx颜色</param>
    ''' <returns>返回.NET颜色对象</returns>
    Public Shared Function ConvertMxColorToColor(ByVal mxColor As MxDrawXLib.IMxDrawMcCmColor) As Color
        ' The three-argument FromArgb sets alpha to 255, so a round trip through
        ' ConvertColorToMxColor always gives an opaque colour.
        Return Color.FromArgb(mxColor.GetRed(), mxColor.GetGreen(), mxColor.GetBlue())
    End Function

    ''' <summary>
    ''' 从.NET 中的Color对象的分量获取Mx中的MxDrawMcCmColor对象颜色的整数值
    ''' </summary>
    ''' <param name="color">待转换的颜色</param>
    Public Overloads Shared Function ConvertColorToInt32(ByVal color As Color) As Int32
        ' Packs red into the highest byte: R*65536 + G*256 + B. For example, R=255, G=128, B=0
        ' gives (255*256+128)*256 = 16744448.
        Return ((color.R * 256 + color.G) * 256 + color.B)
    End Function

    ''' <summary>
    ''' 从RGB的分量获取Mx中的MxDrawMcCmColor对象颜色的整数值
    ''' </summary>
    ''' <param name="r">红色分量</param>
    ''' <param name="g">绿色分量</param>
    ''' <param name="b">蓝色分量</param>
    ''' <returns>转换的整数值</returns>
    Public Overloads Shared Function ConvertColorToInt32(ByVal r As Int32, ByVal g As Int32, ByVal b As Int32) As Int32
        ' Same packing as the Color overload, with no clamping. Inputs are expected in 0..255:
        ' g=256 adds 65536, the same as raising r by 1.
        Return ((r * 256 + g) * 256 + b)
    End Function

    ''' <summary>
    ''' 创建图层
    ''' </summary>
    ''' <param name="mxCadObj">Cad控件对象</param>
    ''' <param name="layerName">图层名称</param>
    ''' <param name="color">颜色,默认为Nothing</param>
    ''' <param name="setCurrent">是否设置为当前图层默认为False</param>
    ''' <returns>是否创建成功和该图层已经存在</returns>
    Public Shared Function CreateLayer(ByVal mxCadObj As AxMxDrawXLib.AxMxDrawX, _
                                       ByVal layerName As String, _
                           Optional ByVal color As MxDrawXLib.MxDrawMcCmColor = Nothing, _
                           Optional ByVal setCurrent As Boolean = False _
                           ) As Boolean
        Dim layerPtr As MxDrawXLib.MxDrawLayerTableRecord

        ' The layer is looked up first. AddLayer runs only when the name is missing, and its
        ' returned id is turned back into a layer record.
        layerPtr = CType(mxCadObj.GetDatabase.GetLayerTable.GetAt(layerName, False), MxDrawXLib.MxDrawLayerTableRecord)
        If layerPtr Is Nothing Then
            layerPtr = CType(mxCadObj.ObjectIdToObject(mxCadObj.AddLayer(layerName)), MxDrawXLib.MxDrawLayerTableRecord)
        End If

        ' True covers both a new layer and one that already existed. False comes only when neither
        ' lookup nor creation produced a record.
        If layerPtr Is Nothing Then
            Return False
        Else
            ' A given colour overwrites the colour of an existing layer as well as a new one.
            If Not color Is Nothing Then
                layerPtr.Color = color
            End If

            If setCurrent Then
                ' SetCurrentLayer's Boolean result is not checked here.
                SetCurrentLayer(mxCadObj, layerName)
            End If
            Return True
        End If
    End Function


    ''' <summary>
    ''' 删除Cad图层
    ''' </summary>
    ''' <param name="mxCadObj">Cad控件对象</param>
    ''' <param name="layerName">图层名称</param>
    Public Shared Sub DeleteLayer(ByVal mxCadObj As AxMxDrawXLib.AxMxDrawX, ByVal layerName As String)
        Dim mxDb As MxDrawXLib.MxDrawDatabase
        mxDb = CType(mxCadObj.GetDatabase, MxDrawXLib.MxDrawDatabase)

        Dim mxLayerTable As MxDrawXLib.MxDrawLayerTable
        mxLayerTable = mxDb.GetLayerTable

        Dim mxLayerPtr As MxDrawXLib.MxDrawLayerTableRecord

        ' Missing layers end the call silently.
        mxLayerPtr = mxLayerTable.GetAt(layerName, False)
        If mxLayerPtr Is Nothing Then
            Return
        End If
        ' Steps run in a fixed order: unlock the layer, erase its entities through
        ' ClearLayerEntity, then erase the layer record itself.
        If mxLayerPtr.IsLocked Then
            mxLayerPtr.IsLocked = False
        End If

        ClearLayerEntity(mxCadObj, layerName)

        mxLayerPtr.Erase()

    End Sub

    ''' <summary>
    ''' 获取图层亮度
    ''' </summary>
    ''' <param name="mxCadObj">Cad控件对象</param>
    ''' <param name="layerName">图层名称</param>
    ''' <returns>返回亮度值，-1为获取失败</returns>
    Public Shared Function GetLayerBright(ByVal mxCadObj As AxMxDrawXLib.AxMxDrawX, ByVal layerName As String) As Double


        ' -1 is the failure value returned when the control does not answer "Ok".
        Dim rValue As Double = -1
        Dim result As MxDrawXLib.MxDrawResbuf
        result = mxCadObj.Call("Mx_GetLayerBright", layerName)

        ' The result buffer holds a status string at index 0 and the brightness at index 1. The
        ' brightness is read only when the status is "Ok".
        If result.AtString(0) = "Ok" Then
            rValue = result.AtDouble(1)
        End If
        '清理数据
        Runtime.InteropServices.Marshal.ReleaseComObject(result)
        Return rValue
    End Function

    ''' <summary>
    ''' 判断指定图层是否可见
    ''' </summary>
    ''' <param name="cadObj">Cad控件对象</param>
    ''' <param name="layerName">图层名称</param>
    ''' <returns>是否可见</returns>
    Public Shared Function IsLayerVisible(ByVal cadObj As AxMxDrawXLib.AxMxDrawX, ByVal layerName As String) As Boolean
        Dim mxDb As MxDrawXLib.MxDrawDatabase
        mxDb = CType(cadObj.GetDatabase, MxDrawXLib.MxDrawDatabase)

        Dim mxLayerTable As MxDrawXLib.MxDrawLayerTable
        mxLayerTable = mxDb.GetLayerTable

        Dim mxLayerPtr As MxDrawXLib.MxDrawLayerTableRecord

        mxLayerPtr = mxLayerTable.GetAt(layerName, False)

        ' Missing layers also give False, the same as a switched-off layer. Use IsHaveLayer to
        ' tell the two cases apart.
        If Not mxLayerPtr Is Nothing Then
            Return Not mxLayerPtr.IsOff
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' 判断当前文档是否存在指定图层
    ''' </summary>
    ''' <param name="cadObj">Cad控件对象</param>
    ''' <param name="layerName">图层名称</param>
    ''' <returns>返回是否存在</returns>
    Public Shared Function IsHaveLayer(ByVal cadObj As AxMxDrawXLib.AxMxDrawX, ByVal layerName As String) As Boolean
        Dim mxDb As MxDrawXLib.MxDrawDatabase
        mxDb = CType(cadObj.GetDatabase, MxDrawXLib.MxDrawDatabase)

        Dim mxLayerTable As MxDrawXLib.MxDrawLayerTable
        mxLayerTable = mxDb.GetLayerTable

        Dim mxLayerPtr As MxDrawXLib.MxDrawLayerTableRecord

        mxLayerPtr = mxLayerTable.GetAt(layerName, False)

        ' Tests only that a layer with this name exists, not its visibility or lock state.
        Return Not mxLayerPtr Is Nothing
    End Function

    ''' <summary>
    ''' 设置所有图层是否可见
    ''' </summary>
    ''' <param name="cadObj">Cad控件对象</param>
    ''' <param name="isVisible">是否可见</param>
    Public Shared Sub SetAllLayerVisible(ByVal cadObj As AxMxDrawXLib.AxMxDrawX, ByVal isVisible As Boolean)
        Dim db As MxDrawXLib.MxDrawDatabase
        db = CType(cadObj.GetDatabase, MxDrawXLib.MxDrawDatabase)

        Dim layerTabPtr As MxDrawXLib.MxDrawLayerTable
        layerTabPtr = db.GetLayerTable

        Dim layerIterato As MxDrawXLib.MxDrawLayerTableIterator
        layerIterato = layerTabPtr.NewIterator


        ' The two loops differ only in the IsOff value written. Each walks the iterator with Done,
        ' GetRecord and Step until the table is exhausted.
        If isVisible = True Then

            Do While layerIterato.Done = False
                layerIterato.GetRecord.IsOff = False
                layerIterato.Step(True, True)
            Loop
        Else
            Do While layerIterato.Done = False
                layerIterato.GetRecord.IsOff = True
                layerIterato.Step(True, True)
            Loop
        End If

        Runtime.InteropServices.Marshal.ReleaseComObject(layerIterato)

    End Sub

    ''' <summary>
    ''' 设置所有图层是否锁住
    ''' </summary>
    ''' <param name="cadObj">Cad控件对象</param>
    ''' <param name="isLocked">是否锁住</param>
    Public Shared Sub SetAllLayerLocked(ByVal cadObj As AxMxDrawXLib.AxMxDrawX, ByVal isLocked As Boolean)
        Dim db As MxDrawXLib.MxDrawDatabase
        db = CType(cadObj.GetDatabase, MxDrawXLib.MxDrawDatabase)

        Dim layerTabPtr As MxDrawXLib.MxDrawLayerTable
        layerTabPtr = db.GetLayerTable


        Dim layerIterato As MxDrawXLib.MxDrawLayerTableIterator
        layerIterato = layerTabPtr.NewIterator


        ' Every record the iterator visits gets the same lock state, whatever it had before.
        Do While layerIterato.Done = False
            layerIterato.GetRecord.IsLocked = isLocked
            layerIterato.Step(True, True)
        Loop


        Runtime.InteropServices.Marshal.ReleaseComObject(layerIterato)


    End Sub

    ''' <summary>
    ''' 设置当前图层
    ''' </summary>
    ''' <param name="cadObj">Cad控件对象</param>
    ''' <param name="layerName">图层名称</param>
    ''' <returns>设置成功返回True,否则False</returns>
    Public Shared Function SetCurrentLayer(ByVal cadObj As AxMxDrawXLib.AxMxDrawX, ByVal layerName As String) As Boolean

        Dim db As MxDrawXLib.MxDrawDatabase
        db = CType(cadObj.GetDatabase, MxDrawXLib.MxDrawDatabase)

        Dim layerTabPtr As MxDrawXLib.MxDrawLayerTable
        layerTabPtr = db.GetLayerTable

        ' Has guards the assignment, so an unknown name leaves the current layer unchanged and
        ' returns False.
        If layerTabPtr.Has(layerName) Then
            ' Both the database's CurrentlyLayerName and the control's LayerName are set, so the
            ' two stay in step.
            db.CurrentlyLayerName = layerName
            cadObj.LayerName = layerName
            Return True
        Else
            Return False
        End If
    End Function


    ''' <summary>
    ''' 设置当前线型
    ''' </summary>
    ''' <param name="cadObj">Cad控件对象</param>
    ''' <param name="lineTypeName">线型名称</param>
    ''' <returns>是否设置成功</returns>
    Public Shared Function SetCurrentLineType(ByVal cadObj As AxMxDrawXLib.AxMxDrawX, ByVal lineTypeName As String) As Boolean
        Dim db As MxDrawXLib.MxDrawDatabase
        db = CType(cadObj.GetDatabase, MxDrawXLib.MxDrawDatabase)

        Dim linetypeTablePtr As MxDrawXLib.MxDrawLinetypeTable
        linetypeTablePtr = db.GetLinetypeTable

        ' Only the database's current linetype changes. Unlike SetCurrentLayer, nothing is written
        ' to the control.
        If linetypeTablePtr.Has(lineTypeName) Then
            db.CurrentlyLineTypeName = lineTypeName
            Return True
        Else
            Return False
        End If
    End Function


    ''' <summary>
    ''' 设置指定实体再指定的图层所在位置
    ''' </summary>
    ''' <param name="CadObj">Cad控件对象</param>
    ''' <param name="obj">实体</param>
    ''' <param name="layerName">图层名称</param>
    ''' <param name="color">颜色,默认为Nothing</param>
    ''' <returns>是否设置成功</returns>
    Public Shared Function SetEntityLayerName(ByVal CadObj As AxMxDrawXLib.AxMxDrawX, _
                       ByVal obj As Object, _
                       ByVal layerName As String, _
                       Optional ByVal color As MxDrawXLib.MxDrawMcCmColor = Nothing) As Boolean

        ' Nothing and non-entity objects are rejected before any layer is touched, so a bad
        ' argument never creates a layer.
        If obj Is Nothing Then
            Return False
        End If

        If Not TypeOf obj Is MxDrawXLib.MxDrawEntity Then
            Return False
        End If

        Dim entity As MxDrawXLib.MxDrawEntity
        entity = CType(obj, MxDrawXLib.MxDrawEntity)

        Dim ltr As MxDrawXLib.MxDrawLayerTableRecord
        ltr = CadObj.GetDatabase.GetLayerTable.GetAt(layerName, True)
        ' Missing layers are created on demand, as in CreateLayer.
        If ltr Is Nothing Then
            Dim obj2 = CadObj.ObjectIdToObject(CadObj.AddLayer(layerName))
            ltr = CType(obj2, MxDrawXLib.MxDrawLayerTableRecord)
        End If

        If ltr Is Nothing Then
            Return False
        Else
            ' The colour is set on the layer record, not on the entity itself.
            If Not color Is Nothing Then
                ltr.Color = color
            End If
            ' The entity is moved only after its target layer is known to exist.
            entity.Layer = layerName
            Return True
        End If


    End Function

    ''' <summary>
    ''' 设置全局线型比例
    ''' </summary>
    ''' <param name="cadObj">Cad控件对象</param>
    ''' <param name="lineScale">线型比例</param>
    Public Shared Sub SetGlobalLineScale(ByVal cadObj As AxMxDrawXLib.AxMxDrawX, ByVal lineScale As Double)
        Dim db As MxDrawXLib.MxDrawDatabase
        db = CType(cadObj.GetDatabase, MxDrawXLib.MxDrawDatabase)

        ' Sets the database-wide linetype scale, not a per-entity or per-layer value.
        db.LinetypeScale = lineScale
    End Sub

    ''' <summary>
    ''' 设置图层的颜色
    ''' </summary>
    ''' <param name="cadObj">Cad控件对象</param>
    ''' <param name="layerName">图层名称</param>
    ''' <param name="colorR">红色分量</param>
    ''' <param name="colorG">绿色分量</param>
    ''' <param name="colorB">蓝色分量</param>
    ''' <returns>是否设置成功</returns>
    Public Overloads Shared Function SetLayerColor(ByVal cadObj As AxMxDrawXLib.AxMxDrawX, ByVal layerName As String, _
                                        ByVal colorR As Byte, ByVal colorG As Byte, ByVal colorB As Byte) As Boolean
        Dim db As MxDrawXLib.MxDrawDatabase
        db = CType(cadObj.GetDatabase, MxDrawXLib.MxDrawDatabase)

        Dim layerTable As MxDrawXLib.MxDrawLayerTable
        layerTable = db.GetLayerTable

        ' Missing layers give False and are not created, unlike CreateLayer and
        ' SetEntityLayerName.
        If layerTable.Has(layerName) Then
            Dim color As New MxDrawXLib.MxDrawMcCmColor
            color.SetRGB(colorR, colorG, colorB)
            Dim layerEntPtr As MxDrawXLib.MxDrawLayerTableRecord
            layerEntPtr = layerTable.GetAt(layerName, True)
            layerEntPtr.Color = color
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' 获取图层的颜色
    ''' </summary>
    ''' <param name="mxCad">Cad控件对象</param>
    ''' <param name="layerName">图层名称</param>
    ''' <returns>图层颜色</returns>
    Public Shared Function GetLayerMxColor(ByVal mxCad As AxMxDrawXLib.AxMxDrawX, ByVal layerName As String) As MxDrawXLib.MxDrawMcCmColor
        Dim db As MxDrawXLib.MxDrawDatabase
        db = CType(mxCad.GetDatabase, MxDrawXLib.MxDrawDatabase)

        Dim layerTable As MxDrawXLib.MxDrawLayerTable
        layerTable = db.GetLayerTable

        ' Missing layers give Nothing.
        If layerTable.Has(layerName) Then

            Dim layerEntPtr As MxDrawXLib.MxDrawLayerTableRecord
            layerEntPtr = layerTable.GetAt(layerName, True)
            Return layerEntPtr.Color
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' 获取图层的颜色
    ''' </summary>
    ''' <param name="mxCad">Cad控件对象</param>
    ''' <param name="layerName">图层名称</param>
    ''' <returns>图层颜色</returns>
    Public Shared Function GetLayerColor(ByVal mxCad As AxMxDrawXLib.AxMxDrawX, ByVal layerName As String) As Color
        ' Returning Nothing from a function typed Color yields Color.Empty, so callers should test
        ' IsEmpty rather than Is Nothing.
        Dim mxColor = GetLayerMxColor(mxCad, layerName)
        If mxColor Is Nothing Then
            Return Nothing
        End If
        Return Color.FromArgb(mxColor.GetRed(), mxColor.GetGreen(), mxColor.GetBlue())
    End Function
    ''' <summary>
    ''' 设置图层的颜色
    ''' </summary>
    ''' <param name="cadObj">Cad控件对象</param>
    ''' <param name="layerName">图层名称</param>
    ''' <param name="color">颜色</param>
    ''' <returns>设置成功返回True,否则False</returns>
    Public Overloads Shared Function SetLayerColor(ByVal cadObj As AxMxDrawXLib.AxMxDrawX, ByVal layerName As String, ByVal color As Color) As Boolean
        ' The colour's alpha value is ignored, because only R, G and B reach the byte overload.
        Return SetLayerColor(cadObj, layerName, color.R, color.G, color.B)
    End Function

    ''' <summary>
    ''' 设置图层亮度
    ''' </summary>
    ''' <param name="mxCadObj">Cad控件对象</param>
    ''' <param name="layerName">图层名称</param>
    ''' <param name="bright">亮度值</param>
    Public Shared Sub SetLayerBright(ByVal mxCadObj As AxMxDrawXLib.AxMxDrawX, ByVal layerName As String, ByVal bright As Double,
                                     Optional updateDisplay As Boolean = True)
        ' Mx_SetLayerBright takes its arguments in this order: layer name, brightness as a double,
        ' then a long fixed at 0 here.
        Dim rb As MxDrawXLib.MxDrawResbuf = New MxDrawXLib.MxDrawResbuf
        rb.AddString(layerName)
        rb.AddDouble(bright)
        rb.AddLong(0)

        mxCadObj.CallEx("Mx_SetLayerBright", rb)

        Runtime.InteropServices.Marshal.ReleaseComObject(rb)
        ' Skipping the refresh lets callers batch several changes and call UpdateDisplay once.
        If updateDisplay Then
            mxCadObj.UpdateDisplay()
        End If
    End Sub

    Public Shared Sub SetLayersBright(ByVal mxCadObj As AxMxDrawXLib.AxMxDrawX, ByVal layerNames As IEnumerable(Of String), ByVal bright As Double,
                                      Optional updateDisplay As Boolean = True)
        ' One buffer is reused for every layer. RemoveAll clears the previous layer's three
        ' arguments, so each CallEx sees only the current name, brightness and 0.
        Dim rb As MxDrawXLib.MxDrawResbuf = New MxDrawXLib.MxDrawResbuf
        For Each ln In layerNames
            rb.RemoveAll()
            rb.AddString(ln)
            rb.AddDouble(bright)
            rb.AddLong(0)

            mxCadObj.CallEx("Mx_SetLayerBright", rb)
        Next

        Runtime.InteropServices.Marshal.ReleaseComObject(rb)
        ' The display refreshes once after the whole list, and also when the list is empty, as
        ' long as updateDisplay is True.
        If updateDisplay Then
            mxCadObj.UpdateDisplay()
        End If
    End Sub

    ''' <summary>
    ''' Names are gathered in full before any brightness changes. Matching uses StartsWith, so only
    ''' names that begin with prifixName qualify.
    ''' </summary>
    Public Shared Sub SetLayerBrightByPrifix(ByVal mxCadObj As AxMxDrawXLib.AxMxDrawX, ByVal prifixName As String, ByVal bright As Double)
        Dim nameList As New List(Of String)
        Dim mxDb As MxDrawXLib.MxDrawDatabase
        mxDb = CType(mxCadObj.GetDatabase, MxDrawXLib.MxDrawDatabase)

        Dim mxLayerTable As MxDrawXLib.MxDrawLayerTable
        mxLayerTable = mxDb.GetLayerTable

        Dim mxLayerIterator As MxDrawXLib.MxDrawLayerTableIterator = mxLayerTable.NewIterator

        Do While mxLayerIterator.Done = False
            Dim mxLayer = mxLayerIterator.GetRecord
            If mxLayer.Name.StartsWith(prifixName) Then
                nameList.Add(mxLayer.Name)
            End If
            mxLayerIterator.Step(True, True)
        Loop
        ' updateDisplay is left at its default of True, so the view refreshes even if no layer
        ' matched.
        SetLayersBright(mxCadObj, nameList, bright)
        Runtime.InteropServices.Marshal.ReleaseComObject(mxLayerIterator)
    End Sub

    ''' <summary>
    ''' 设置图层是否可见
    ''' </summary>
    ''' <param name="mxCad">Cad控件对象</param>
    ''' <param name="layerName">图层名称</param>
    ''' <param name="isVisiable">是否可见</param>
    Public Overloads Shared Sub SetLayerVisible(ByVal mxCad As AxMxDrawXLib.AxMxDrawX, ByVal layerName As String, ByVal isVisiable As Boolean)
        Dim mxDB As MxDrawXLib.MxDrawDatabase
        mxDB = CType(mxCad.GetDatabase, MxDrawXLib.MxDrawDatabase)
        ' Delegates to the database overload, which does the lookup and the change.
        SetLayerVisible(mxDB, layerName, isVisiable)
    End Sub
    ''' <summary>
    ''' 设置图层是否可见
    ''' </summary>
    ''' <param name="mxDB">MxDB对象</param>
    ''' <param name="layerName">图层名称</param>
    ''' <param name="isVisiable">是否可见</param>
    Public Overloads Shared Sub SetLayerVisible(ByVal mxDB As MxDrawXLib.MxDrawDatabase, ByVal layerName As String, ByVal isVisiable As Boolean)
        Dim mxLayertable As MxDrawXLib.MxDrawLayerTable
        mxLayertable = mxDB.GetLayerTable

        Dim mxLayerPtr As MxDrawXLib.MxDrawLayerTableRecord
        mxLayerPtr = mxLayertable.GetAt(layerName, True)

        ' Missing layers are ignored without any result or error.
        If Not mxLayerPtr Is Nothing Then
            mxLayerPtr.IsOff = Not isVisiable
        End If
    End Sub

    ''' <summary>
    ''' 查找包含有指定前缀名称的图层
    ''' </summary>
    ''' <param name="mxCadObj">Cad控件对象</param>
    ''' <param name="prifixName">比较名称</param>
    ''' <returns>返回查询出来的图层名称，用逗号连接</returns>
    Public Shared Function GetLayersByPrifix(ByVal mxCadObj As AxMxDrawXLib.AxMxDrawX, ByVal prifixName As String) As String
        ' Matches with Contains, so the text may appear anywhere in the name. With layers "A1",
        ' "BA2" and "C" and the text "A", the result is "A1,BA2".
        Dim mxDb As MxDrawXLib.MxDrawDatabase
        mxDb = CType(mxCadObj.GetDatabase, MxDrawXLib.MxDrawDatabase)

        Dim mxLayerIterator As MxDrawXLib.MxDrawLayerTableIterator = mxDb.GetLayerTable.NewIterator
        ' rValue stays Nothing when no layer matches, so callers get Nothing rather than a string.
        Dim rValue As String = Nothing
        Do While mxLayerIterator.Done = False
            Dim mxLayer = mxLayerIterator.GetRecord
            If mxLayer.Name.Contains(prifixName) Then
                If rValue Is Nothing Then
                    rValue = mxLayer.Name
                Else
                    rValue &= "," & mxLayer.Name
                End If

            End If
            mxLayerIterator.Step(True, True)
        Loop

        Return rValue
    End Function

    ''' <summary>
    ''' 设置图层是否锁定
    ''' </summary>
    ''' <param name="cadObj">Cad控件对象</param>
    ''' <param name="layerName">图层名称</param>
    ''' <param name="isLocked">是否锁定</param>
    Public Shared Sub SetLayerLocked(ByVal cadObj As AxMxDrawXLib.AxMxDrawX, ByVal layerName As String, ByVal isLocked As Boolean)
        ' A Nothing control and an unknown layer name both end the call without any change.
        If cadObj Is Nothing Then
            Return
        End If
        Dim mxDB As MxDrawXLib.MxDrawDatabase
        mxDB = CType(cadObj.GetDatabase, MxDrawXLib.MxDrawDatabase)

        Dim ltr As MxDrawXLib.MxDrawLayerTableRecord
        ltr = mxDB.GetLayerTable.GetAt(layerName, True)
        If ltr Is Nothing Then
            Return
        End If
        ltr.IsLocked = isLocked
    End Sub

End Class
End Namespace
