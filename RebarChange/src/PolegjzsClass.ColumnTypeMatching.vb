' Matches the column outline drawn on layer fno + 1 against the column type definitions in
' poleTypeObjDic, then redraws and orders that layer. CreatepubObj takes the first PenCode 3 block
' on the layer as the outline. For the revitdesign and forwarddesign change types it then searches
' the dictionary by name and shape. A match is reported through id and removed from the
' dictionary. The matched block, or the incoming poleObj when nothing matches, goes with the
' outline to GetRotateAreaGraphy, and DrawRotateObj and OrderLine then act on layer fno + 1.
Imports System.Math
Imports GraphicsMathLib
Imports CadLib.CadCore
Imports CadLib

Partial Public Class PolegjzsClass


    ''' <summary>
    ''' Returns False only when the layer holds no PenCode 3 block; every other path returns True.
    ''' poleObj is ByVal, so a match replaces it only for the rest of this call, while id, levelName
    ''' and the dictionary changes reach the caller.
    ''' </summary>
    Public Function CreatepubObj(ByVal poleObj As CadLib.GraphicsBlock, ByRef levelName As String, ByRef name As String, ByRef id As Integer,
                              ByVal entirelySameName As Boolean, ByRef poleTypeObjDic As Dictionary(Of String, CadLib.GraphicsBlock)) As Boolean
        Dim objsGraphyNoPublic() As CadLib.GraphicsBlock = Nothing
        Dim objGraph As CadLib.GraphicsBlock = Nothing
        Dim fids() As Integer = Nothing
        CadObj.GetAllObjs(fno + 1, fids)
        ' Keeps the first PenCode 3 block in the order GetAllObjs returns ids; for pen codes 1, 3,
        ' 3 the block at index 1 becomes objGraph. An empty id list leaves objGraph Nothing.
        For i = 0 To fids.Length - 1
            Dim tmpObj As CadLib.GraphicsBlock = CadObj.GetObjValue(fno + 1, fids(i))
            If tmpObj.PenCode <> 3 Then
                '非绘制块
                Continue For
            Else
                objGraph = tmpObj
                Exit For
            End If
        Next
        If objGraph Is Nothing Then
            '图纸上有可能没有剪力墙的边线，只有柱子所在的区域
            Return False
        End If
        Dim rotatedAngRadian As Double = 0
        Dim rotatedPstart As New CadLib.PointDouble
        Dim dirpolebounds As Boolean = False

        ' Only these two change types run name and shape matching; any other type goes to the
        ' final else branch.
        If GJPoleChange.changeType_enum = ChangeTypeEnum.revitdesign OrElse
                    GJPoleChange.changeType_enum = ChangeTypeEnum.forwarddesign Then
            Dim floorStr As String = ""
            ' An explicit floorNumbers string takes precedence; otherwise levelName is mapped, and
            ' when it is empty or cannot be mapped it is overwritten with GenLevel.
            If String.IsNullOrEmpty(GJPoleChange.floorNumbers) Then
                '楼层序号可能是传入楼层名称
                If Not String.IsNullOrEmpty(levelName) Then
                    Dim changeFloorObj As New CADFloorChangeClass(GJPoleChange.cadLeveDefinitionList, GJPoleChange.floorOffsetValue)
                    floorStr = changeFloorObj.ChangeStrFloor(levelName, False)
                    If String.IsNullOrEmpty(floorStr) Then
                        '无法对应
                        levelName = GJPoleChange.GenLevel
                        floorStr = changeFloorObj.ChangeStrFloor(levelName, False)
                    End If
                Else
                    levelName = GJPoleChange.GenLevel
                    Dim changeFloorObj As New CADFloorChangeClass(GJPoleChange.cadLeveDefinitionList, GJPoleChange.floorOffsetValue)
                    floorStr = changeFloorObj.ChangeStrFloor(levelName, False)
                End If
            Else
                floorStr = GJPoleChange.floorNumbers
            End If
            Dim regexFloor As New System.Text.RegularExpressions.Regex("^[\d]+")
            Dim regexSize As New System.Text.RegularExpressions.Regex("[\d]+\*+[\d]+")

            ' The name and each dictionary key are normalized the same way:
            ' RebarCommClass.regexFloor matches are removed, then any regexSize match is removed
            ' and the result trimmed, so names differing only in those parts compare equal.
            Dim newname As String = name

            newname = System.Text.RegularExpressions.Regex.Replace(newname, RebarCommClass.regexFloor, "")
            If RebarCommClass.regexSize.IsMatch(newname) Then
                newname = RebarCommClass.regexSize.Replace(newname, "").Trim
            End If

            ' entirelySameName requires identical normalized strings; otherwise IsSameName is
            ' tried in both argument orders and either direction is enough.
            If entirelySameName Then
                For Each ktmp As String In poleTypeObjDic.Keys
                    Dim newktmp As String = ktmp
                    newktmp = System.Text.RegularExpressions.Regex.Replace(newktmp, RebarCommClass.regexFloor, "")
                    If RebarCommClass.regexSize.IsMatch(newktmp) Then
                        newktmp = RebarCommClass.regexSize.Replace(newktmp, "").Trim
                    End If
                    '柱定义中的柱名称不包含：x层
                    If newktmp <> newname Then
                        Continue For
                    End If
                    Dim cadName As CadLib.GraphicsBlock = poleTypeObjDic(ktmp)

                    ' An ellipse outline matches by type alone: an EllipseBlock, or a UnionBlock
                    ' whose data(1) is an ArcBlock. Other outlines must pass
                    ' SameGraphyClass.IsSameAreaGraphy.
                    If TypeOf objGraph Is CadLib.EllipseBlock AndAlso
                            ((TypeOf cadName Is CadLib.UnionBlock AndAlso TypeOf CType(cadName, CadLib.UnionBlock).data(1) Is CadLib.ArcBlock) OrElse
                            TypeOf cadName Is CadLib.EllipseBlock) Then
                        '同名，
                        poleObj = cadName
                        id = cadName.ObjCode
                        ' Exit For follows the removal at once, so the enumerator is never
                        ' advanced after the dictionary changes; removal stops later calls with
                        ' this dictionary from matching the same definition.
                        poleTypeObjDic.Remove(ktmp)
                        Exit For
                    ElseIf Not TypeOf objGraph Is CadLib.EllipseBlock Then
                        If SameGraphyClass.IsSameAreaGraphy(cadName, objGraph) Then
                            poleObj = cadName
                            id = cadName.ObjCode
                            poleTypeObjDic.Remove(ktmp)
                            Exit For
                        End If
                    End If
                Next
            Else
                For Each ktmp As String In poleTypeObjDic.Keys
                    If Not IsSameName(ktmp, name) AndAlso Not IsSameName(name, ktmp) Then
                        Continue For
                    End If
                    Dim cadName As CadLib.GraphicsBlock = poleTypeObjDic(ktmp)
                    If TypeOf objGraph Is CadLib.EllipseBlock AndAlso
                            ((TypeOf cadName Is CadLib.UnionBlock AndAlso TypeOf CType(cadName, CadLib.UnionBlock).data(1) Is CadLib.ArcBlock) OrElse
                            TypeOf cadName Is CadLib.EllipseBlock) Then
                        '同名，并且参照识别的名称与图中定义一致
                        poleObj = cadName
                        id = cadName.ObjCode
                        poleTypeObjDic.Remove(ktmp)
                        Exit For
                    ElseIf Not TypeOf objGraph Is CadLib.EllipseBlock Then
                        If SameGraphyClass.IsSameAreaGraphy(cadName, objGraph) Then
                            '在图框中找到新名称对应的柱
                            poleObj = cadName
                            id = cadName.ObjCode
                            poleTypeObjDic.Remove(ktmp)
                            Exit For
                        End If
                    End If
                Next
            End If
            If objGraph Is Nothing Then
                '说明图中没有柱边界线，只是柱子区域
                '进行自由态处理
                DrawRotateObj(rotatedPstart, rotatedAngRadian)
                OrderLine(fno + 1, orderfidsCol, orderidCol)
                Return True
            Else
                ' An ellipse outline or ellipse definition ends here, with no rotation, redraw or
                ' ordering.
                If TypeOf objGraph Is CadLib.EllipseBlock Then
                    Return True
                End If
                If TypeOf poleObj Is CadLib.EllipseBlock Then
                    Return True
                End If

                ' The angle, start point and dirpolebounds pass through GetRotateAreaGraphy before
                ' DrawRotateObj uses them; a Nothing result ends the call without redrawing.
                Dim areaGraphy As CadLib.GraphicsBlock = GetRotateAreaGraphy(poleObj, objGraph, rotatedAngRadian, rotatedPstart, dirpolebounds)
                If areaGraphy Is Nothing Then
                    Return True
                Else
                    '需要重新选择边界
                    '例如图框中，除了柱子，还有墙边线，墙边线与柱
                    If dirpolebounds = True Then
                        DrawJXObj()
                        fids = Nothing
                        CadObj.GetAllObjs(fno + 1, fids)
                        For i = 0 To fids.Length - 1
                            Dim tmpObj As CadLib.GraphicsBlock = CadObj.GetObjValue(fno + 1, fids(i))
                            If tmpObj.PenCode <> 3 Then
                                '非绘制块
                                Continue For
                            Else
                                objGraph = tmpObj
                                Exit For
                            End If
                        Next
                        areaGraphy = GetRotateAreaGraphy(poleObj, objGraph, rotatedAngRadian, rotatedPstart, dirpolebounds)
                        ' If the second attempt yields nothing, the layer is ordered but not
                        ' redrawn.
                        If areaGraphy Is Nothing Then
                            OrderLine(fno + 1, orderfidsCol, orderidCol)
                            Return True
                        End If

                        ' This path falls through to the final Return True.
                        DrawRotateObj(rotatedPstart, rotatedAngRadian)
                        OrderLine(fno + 1, orderfidsCol, orderidCol)
                    Else
                        DrawRotateObj(rotatedPstart, rotatedAngRadian)
                        OrderLine(fno + 1, orderfidsCol, orderidCol)
                        Return True

                    End If
                End If

            End If
        Else
            ' The angle is still 0 and rotatedPstart is a newly constructed PointDouble, so
            ' drawing happens unrotated.
            DrawRotateObj(rotatedPstart, rotatedAngRadian)
            OrderLine(fno + 1, orderfidsCol, orderidCol)
            Return True
        End If

        Return True

    End Function

End Class
