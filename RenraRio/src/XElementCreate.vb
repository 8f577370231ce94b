' Turns custom CAD entities into typed instance objects. Most factories pick a concrete instance
' class from the symbol's runtime type or type string, then call SetData to bind it to the symbol
' and entity. CreateAttrBase and CreateXSymbleByCustom instead read the Guid attribute written by
' XElementBase.SetGuid and build the class registered for it in XElementGuidConfig by reflection.
' CreateAttrBase and CreateXInstanceAxis erase the source entity when no symbol is found, so a
' Nothing result from them may mean the entity is gone.
Imports MxDrawXLib

Imports RenraRio.XDbInstance
Imports RenraRio.XDbSymble

''' <summary>
''' 元素创建类
''' </summary>
Public Class XElementCreate


    ''' <summary>
    ''' 创建柱网梁平法钢筋标注
    ''' </summary>
    ''' <param name="pCus"></param>
    ''' <returns></returns>
    Public Shared Function CreateXInstanceColumnRebar(pCus As MxDrawXLib.MxDrawCustomEntity) As XInstanceColumnRebar
        ' Uses the shared column-rebar symbol from m_DbM and passes False to SetData. Unlike the
        ' three-argument overload, it sets no drawing id and does not add the instance to the
        ' symbol's list.
        Dim ins As New XInstanceColumnRebar
        ins.SetData(PubModule.m_DbM.mXSymbleColumnRebar, pCus, False)
        Return ins
    End Function

    ''' <summary>
    ''' 创建基础属性
    ''' </summary>
    ''' <param name="cadObj"></param>
    ''' <param name="reEntiy"></param>
    ''' <returns></returns>
    Public Shared Function CreateAttrBase(cadObj As AxMxDrawXLib.AxMxDrawX, reEntiy As MxDrawXLib.MxDrawEntity) As XDbInstance.XInstance
        ' Any failed step returns Nothing: no entity, an entity that is not custom, or a blank
        ' block name.
        If reEntiy Is Nothing Then
            Return Nothing
        End If

        Dim cus As MxDrawCustomEntity = TryCast(reEntiy, MxDrawCustomEntity)
        If cus Is Nothing Then
            Return Nothing
        End If

        Dim mBlockName As String = XComponentParam.GetBlockName(cus)
        If String.IsNullOrWhiteSpace(mBlockName) Then
            Return Nothing
        End If

        Dim xInstance As XDbInstance.XInstance = Nothing
        ' The block name is a handle resolved to an existing symbol; if there is no symbol, the
        ' entity is erased before returning.
        Dim xSymble As XDbSymble.XSymble = m_DbM.MxDraw.HandleToXSymble(mBlockName)
        If xSymble Is Nothing Then
            cadObj.Erase(reEntiy.ObjectID)
            '这里返回为“Nothing”就行了，因为在调用CreateXInstance时，这里已经构建好了一个XSymble,产生实例时可以不再创建XSymble。
            Return Nothing
        End If
        Dim guid As Integer = cus.GetLong(EComponentParamAttr.Guid)
        ' Guid values of 1 or less, and values with no registered type, give Nothing. The
        ' registered type must derive from XInstance, or the CType below throws.
        If guid > 1 Then
            Dim attrsType As Type = XElementGuidConfig.GetXElementType(CType(guid, EXElementGuid))
            If attrsType IsNot Nothing Then
                ' Passing True lets Activator use a non-public parameterless constructor.
                Dim attrs As Object = Activator.CreateInstance(attrsType, True)
                If attrs Is Nothing Then
                    Return Nothing
                End If
                xInstance = CType(attrs, XInstance)
                xInstance.SetData(xSymble, cus, False)
                Return xInstance
            End If
        End If
        Return Nothing
    End Function


    '砖墙
    Public Shared Function CreateXInstanceBrickWall(ByVal mXSymble As XSymbleBrickWall, cus As MxDrawCustomEntity) As XDbInstance.XInstanceBrickWall
        ' Direct factories like this one have a single instance class per symbol and never return
        ' Nothing.
        Dim mIns As New XDbInstance.XInstanceBrickWall
        mIns.SetData(mXSymble, cus)
        Return mIns
    End Function

    ''' <summary>
    ''' 建立门洞
    ''' </summary>
    ''' <param name="mXSymble"></param>
    ''' <param name="cus"></param>
    ''' <returns></returns>
    Public Shared Function CreateXInstanceDoorWindowHole(mXSymble As XSymbleDoorWindowHole, cus As MxDrawCustomEntity) As XInstanceDoorWindowHole
        Dim mIns As XInstanceDoorWindowHole = Nothing
        ' Only the Door and Window outer types have an instance class; any other value returns
        ' Nothing before SetData runs.
        If mXSymble.ComponentTypeOutSide = EComponentType.Door Then
            mIns = New XInstanceDoor()
        ElseIf mXSymble.ComponentTypeOutSide = EComponentType.Window Then
            mIns = New XInstanceWindow()
        End If

        If mIns Is Nothing Then
            Return Nothing
        End If
        mIns.SetData(mXSymble, cus, True)

        ' A host id of -1 after SetData means the instance is dropped, but this function does not
        ' erase the entity.
        If mIns.GetHostId = -1 Then
            '门窗没有依附砖墙，则失败
            Return Nothing
        End If
        Return mIns
    End Function

    '核心墙
    Public Shared Function CreateXInstanceCoreWall(mXSymble As XSymbleCoreWall, cus As MxDrawCustomEntity) As XInstanceCoreWall
        Dim mIns As New XDbInstance.XInstanceCoreWall
        mIns.SetData(mXSymble, cus)
        Return mIns
    End Function

    '柱子
    Public Shared Function CreateXInstanceColunm(mXSymble As XSymbleColunm, cus As MxDrawCustomEntity) As XInstanceColumn
        Dim mIns As XInstanceColumn = Nothing

        ' The symbol's runtime class picks rect, circle or special; any other XSymbleColunm
        ' subclass returns Nothing.
        If TypeOf mXSymble Is XSymbleColunmRect Then
            mIns = New XInstanceColumnRect()
        ElseIf TypeOf mXSymble Is XSymbleColunmCircle Then
            mIns = New XInstanceColumnCircle()
        ElseIf TypeOf mXSymble Is XSymbleColunmSpecial Then
            mIns = New XInstanceColumnSpecial()
        End If
        If mIns Is Nothing Then
            Return Nothing
        End If
        mIns.SetData(mXSymble, cus)

        Return mIns
    End Function

    '独立基础
    Public Shared Function CreateXInstanceIF(mXSymble As XSymbleIndependentFoundation, cus As MxDrawCustomEntity) As XDbInstance.XInstanceIndependentFoundation

        Dim mIns As XDbInstance.XInstanceIndependentFoundation = Nothing

        ' Six symbol classes map one-to-one to foundation instance classes; an unlisted subclass
        ' returns Nothing without calling SetData.
        If TypeOf mXSymble Is XSymbleIFFirst Then
            mIns = New XInsIFFirst()
        ElseIf TypeOf mXSymble Is XSymbleIFSecond Then
            mIns = New XInstanceIFSecond()
        ElseIf TypeOf mXSymble Is XSymbleIFSlope Then
            mIns = New XInstanceIFShope()
        ElseIf TypeOf mXSymble Is XSymbleIFThired Then
            mIns = New XInstanceIFThired()
        ElseIf TypeOf mXSymble Is XSymbleIFSpecial Then
            mIns = New XInstanceIFSpecial()
        ElseIf TypeOf mXSymble Is XSymbleIFInvertedPrism Then
            mIns = New XInstanceIFPrism()
        End If
        If mIns Is Nothing Then
            Return Nothing
        End If
        mIns.SetData(mXSymble, cus)

        Return mIns
    End Function

    '轴网
    ''' <summary>
    ''' 创建轴线
    ''' </summary>
    ''' <param name="cadObj"></param>
    ''' <param name="cus"></param>
    ''' <returns></returns>
    Public Shared Function CreateXInstanceAxis(cadObj As AxMxDrawXLib.AxMxDrawX, cus As MxDrawCustomEntity) As XInstanceAxis
        ' The axis entity's block name is the handle of a second custom entity that carries the
        ' symbol's data. A blank handle, or a handle to no custom entity, returns Nothing without
        ' erasing anything.
        Dim blockName As String = XComponentParam.GetBlockName(cus)
        If blockName Is Nothing OrElse blockName = "" Then
            Return Nothing
        End If

        Dim cusDir As MxDrawCustomEntity = TryCast(cadObj.HandleToObject(blockName), MxDrawXLib.MxDrawCustomEntity)
        If cusDir Is Nothing Then
            Return Nothing
        End If

        ' Unlike CreateAttrBase, which looks up an existing symbol, this builds a fresh symbol
        ' from the target entity's Guid on every call.
        Dim xSymble As XSymble = XElementCreate.CreateXSymbleByCustom(cadObj, cusDir)

        If xSymble Is Nothing Then
            '删除不要的标注
            cadObj.Erase(cus.ObjectID)
            Return Nothing
        End If

        Dim mIns As New XInstanceAxis
        mIns.SetData(xSymble, cus)

        Return mIns
    End Function

    '梁
    Public Shared Function CreateXInstanceBeam(mXSymble As XSymbleBeam, cus As MxDrawCustomEntity) As XInstanceBeam
        Dim mIns As New XInstanceBeam
        mIns.SetData(mXSymble, cus)
        Return mIns
    End Function

    '地梁
    Public Shared Function CreateXInstanceFoundationBeam(ByVal mXSymble As XSymbleFoundationBeam, ByVal cus As MxDrawCustomEntity) As XInstanceFoundationBeam
        Dim mIns As New XInstanceFoundationBeam()
        mIns.SetData(mXSymble, cus)
        Return mIns
    End Function

    '创建板
    ''' <summary>
    ''' 板实体
    ''' </summary>
    ''' <param name="mXSymble"></param>
    ''' <returns></returns>
    Public Shared Function CreateXInstanceBoard(mXSymble As XSymbleBoard, cus As MxDrawCustomEntity) As XInstanceBoard
        Dim mIns As New XInstanceBoard
        mIns.SetData(mXSymble, cus)
        Return mIns
    End Function

    '创建板钢筋
    ''' <summary>
    ''' 板钢筋
    ''' </summary>
    ''' <param name="mXSymble"></param>
    ''' <param name="cus"></param>
    ''' <returns></returns>
    Public Shared Function CreateXInstanceBoardRebar(mXSymble As XSymbleBoardRebar, cus As MxDrawCustomEntity) As XInstanceBoardRebar
        Dim mIns As XInstanceBoardRebar = Nothing
        ' Chooses by ComponentType among four rebar kinds, whereas the door/window factory uses
        ' ComponentTypeOutSide; any other kind returns Nothing.
        If mXSymble.ComponentType = XDbInstance.EComponentType.MJ Then
            mIns = New XInstanceBoardMj()
        ElseIf mXSymble.ComponentType = XDbInstance.EComponentType.DJ Then
            mIns = New XInstanceBoardDj()
        ElseIf mXSymble.ComponentType = XDbInstance.EComponentType.KBMJ Then
            mIns = New XInstanceBoardKbmj()
        ElseIf mXSymble.ComponentType = XDbInstance.EComponentType.FJ Then
            mIns = New XInstanceBoardFj()
        End If

        If mIns Is Nothing Then Return Nothing
        mIns.SetData(mXSymble, cus)

        Return mIns
    End Function

    '柱网平法图
    ''' <summary>
    ''' 柱网梁、平法钢筋标注
    ''' </summary>
    ''' <param name="mXSymble"></param>
    ''' <param name="cus"></param>
    ''' <returns></returns>
    Public Shared Function CreateXInstanceColumnRebar(mXSymble As XSymbleColumnRebar, cus As MxDrawCustomEntity, drawingId As Long) As XInstanceColumnRebar
        Dim mIns As New XInstanceColumnRebar()
        mIns.SetData(mXSymble, cus)
        ' The drawing id is set after SetData, and each call appends to the symbol's list, so
        ' calling twice for one entity registers it twice.
        mIns.mDrawingId = drawingId
        mXSymble.listXInstanceColumnRebar.Add(mIns)
        Return mIns
    End Function

    ''' <summary>
    ''' 筏板基础
    ''' </summary>
    ''' <param name="mXSymble"></param>
    ''' <param name="cus"></param>
    ''' <returns></returns>
    Public Shared Function CreateXInstanceRaftFoundationBoard(mXSymble As XSymbleRaftFoundationBoard, cus As MxDrawCustomEntity) As XInstanceRaftFoundationBoard
        Dim mIns As New XInstanceRaftFoundationBoard
        mIns.SetData(mXSymble, cus)
        Return mIns
    End Function


    ''' <summary>
    ''' 创建符号
    ''' </summary>
    Friend Shared Function CreateXSymbleByCustom(cadObj As AxMxDrawXLib.AxMxDrawX, ByVal pCus As MxDrawXLib.MxDrawCustomEntity) As XDbSymble.XSymble
        ' Uses the same Guid dispatch as CreateAttrBase, but the registered type must derive from
        ' XSymble, and SetBlockRec binds it to the CAD object and entity before return. A Guid of
        ' 1 or less, or an unregistered Guid, gives Nothing.
        Dim iGuid As Integer = pCus.GetLong(EComponentParamAttr.Guid)
        If iGuid > 1 Then
            Dim attrsType As Type = XElementGuidConfig.GetXElementType(CType(iGuid, EXElementGuid))
            If attrsType IsNot Nothing Then
                Dim attrs As Object = Activator.CreateInstance(attrsType, True)
                If attrs Is Nothing Then
                    Return Nothing
                End If
                Dim attrsBase As XDbSymble.XSymble = CType(attrs, XDbSymble.XSymble)
                attrsBase.SetBlockRec(cadObj, pCus)
                Return attrsBase
            End If

        End If

        Return Nothing
    End Function


End Class
