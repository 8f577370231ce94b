' Holds an ordered, index-addressed collection of CxLine segments behind the IADUS interface,
' backed by one private List. AddExcludeSameLine is the deduplicating insert: it compares the new
' segment only with colinear items on the same layer, and uses IsSegmentCoverSegment to drop
' whichever segment lies inside the other.
Namespace CxFmLib
Public Class ArrayCxLine
    Implements BelneVia.Box.IADUS(Of BelneVia.Geometry.CxLine)

    ''' <summary>
    ''' This is the only storage, and ToList hands out this same instance.
    ''' </summary>
    Private mList As New List(Of BelneVia.Geometry.CxLine)

    Public ReadOnly Property Count As Integer Implements BelneVia.Box.IADUS(Of BelneVia.Geometry.CxLine).Count
        Get
            Return mList.Count
        End Get
    End Property

    Public Sub Add(arg As BelneVia.Geometry.CxLine) Implements BelneVia.Box.IADUS(Of BelneVia.Geometry.CxLine).Add
        mList.Add(arg)
    End Sub

    Public Sub Remove(index As Integer) Implements BelneVia.Box.IADUS(Of BelneVia.Geometry.CxLine).Remove
        mList.RemoveAt(index)
    End Sub

    Public Function Item(index As Integer) As BelneVia.Geometry.CxLine Implements BelneVia.Box.IADUS(Of BelneVia.Geometry.CxLine).Item
        Return mList(index)
    End Function

    Public Sub AddExcludeSameLine(arg As BelneVia.Geometry.CxLine)
        '注意：排除的逻辑应为：如果当前已有的钢筋被新加入的钢筋覆盖，那么就从数组中移除已有的钢筋；如果新加入的钢筋被已有的钢筋覆盖，那么就不添加进来
        Dim i As Integer = 0
        ' The index is advanced by hand because the loop may remove items while scanning.
        While i < mList.Count
            Dim item = mList(i)
            ' Colinearity within tolerance 1.0 is the first filter, so non-colinear items never
            ' block or get removed.
            If RaldaZa.MxBase.MxMath.GeometryMath.IsTwoLineColinear(item.StartPt, item.EndPt, arg.StartPt, arg.EndPt, 1.0) = False Then
                i += 1
                Continue While
            ElseIf item.Layer <> arg.Layer Then
                i += 1
                Continue While
            Else
                ' This test runs before the reverse one, so when two segments are identical the
                ' existing one is kept and the new one is discarded. For example, an existing
                ' (0,0)-(10,0) and a new (2,0)-(5,0) return here, and nothing is added.
                If IsSegmentCoverSegment(item, arg) Then '已有的线段坐标包含新加的线段，那么新加的线段应该被排除在外
                    Return
                ElseIf IsSegmentCoverSegment(arg, item) Then '新加的线段坐标包含已有的线段，那么已有的线段将被从数组中移除
                    mList.RemoveAt(i)
                    ' i is not advanced because RemoveAt shifts the next item into slot i. For
                    ' example, a new (0,0)-(20,0) removes (0,0)-(10,0) and the scan continues.
                    Continue While
                Else
                    '这种情况，其他两个属性相同但坐标没有包含关系的两条线段，理论上不可能出现
                    i += 1
                    Continue While
                End If
            End If
        End While
        ' This is reached only when no colinear item on the same layer covers arg.
        mList.Add(arg)
    End Sub
    ''' <summary>
    ''' 线段le1是否完全覆盖线段le2
    ''' </summary>
    ''' <param name="le1"></param>
    ''' <param name="le2"></param>
    ''' <returns></returns>
    Public Shared Function IsSegmentCoverSegment(le1 As BelneVia.Geometry.CxLine, le2 As BelneVia.Geometry.CxLine) As Boolean
        ' Both endpoints of le2 must lie on le1 within 0.1.
        If le1.IsPtOnCurve(le2.StartPt, False, 0.1) AndAlso le1.IsPtOnCurve(le2.EndPt, False, 0.1) Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' 线段1是否完全覆盖线段2
    ''' </summary>
    ''' <param name="linePt1"></param>
    ''' <param name="linePt2"></param>
    ''' <param name="lePt1"></param>
    ''' <param name="lePt2"></param>
    ''' <returns></returns>
    Public Shared Function IsSegmentCoverSegment(linePt1 As MxDrawXLib.MxDrawPoint, linePt2 As MxDrawXLib.MxDrawPoint, lePt1 As MxDrawXLib.MxDrawPoint, lePt2 As MxDrawXLib.MxDrawPoint, Optional isCalEndPtCover As Boolean = False) As Boolean
        ' Both endpoints must lie on segment linePt1-linePt2 within 1.0.
        If RaldaZa.MxBase.MxMath.GeometryMath.IsPointOnLine(lePt1, linePt1, linePt2, False, 1.0) = False Then
            Return False
        End If
        If RaldaZa.MxBase.MxMath.GeometryMath.IsPointOnLine(lePt2, linePt1, linePt2, False, 1.0) = False Then
            Return False
        End If

        Return True
    End Function

    Public Function ToList() As List(Of BelneVia.Geometry.CxLine)
        Return mList
    End Function

    Public Sub Clear()
        mList.Clear()
    End Sub
End Class
End Namespace
