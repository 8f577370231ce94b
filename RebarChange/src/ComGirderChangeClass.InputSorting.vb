Imports System.Text.RegularExpressions
Imports CadLib
Imports PublicClass

Partial Public Class ComGirderChangeClass
    Private Shared ReadOnly regexSpans As New Regex("[\(（](\d+)[AB]?[\)）]")
    Private Shared ReadOnly regexOffset As New Regex("^[\(（]?[\-\+]?\d+\.\d+[\)）]?$")
    Private Shared ReadOnly regexDefaultName As New Regex("^[A-Za-z]*L\d+", RegexOptions.IgnoreCase)

    ''' <summary>
    ''' Sorts one beam label text. Name and size ("KL1(2) 300x600") go to lbztextList, a name alone
    ''' to LbzNameList, a size alone to posSizeBZList, a level offset ("(-0.100)") to offsetList;
    ''' any other text to otherBzList. The name's class comes from the name keys given to Init
    ''' (class → prefixes); without keys any name like KL1 or L2 counts, under cptclass_name.
    ''' </summary>
    Private Sub NameIsTrue(textinfo As ComText)
        Dim str As String = If(textinfo.str, "").Trim()
        Dim lbz As New Lbz
        lbz.comtext = textinfo
        lbz.LineList = New List(Of GraphicsBlock)
        lbz.minlen = Double.MaxValue
        If regexOffset.IsMatch(str) Then
            lbz.offsetValue = str.Trim("("c, ")"c, "（"c, "）"c)
            offsetList.Add(lbz)
            Return
        End If
        Dim className As String = Nothing
        Dim name As String = Nothing
        Dim compact As String = str.Replace(" ", "")
        If nameKeyDic IsNot Nothing AndAlso nameKeyDic.Count > 0 Then
            For Each kv In nameKeyDic
                For Each prefix In kv.Value
                    If String.IsNullOrEmpty(prefix) Then Continue For
                    Dim m = Regex.Match(compact, "^" & Regex.Escape(prefix) & "\d+[a-zA-Z]?")
                    If m.Success AndAlso (name Is Nothing OrElse m.Value.Length > name.Length) Then
                        name = m.Value : className = kv.Key
                    End If
                Next
            Next
        Else
            Dim m = regexDefaultName.Match(compact)
            If m.Success Then name = m.Value : className = cptclass_name
        End If
        Dim sizes As New List(Of Integer)
        For Each m As Match In regexSize.Matches(compact)
            sizes.Add(CInt(m.Value))
        Next
        If sizes.Count >= 2 Then
            lbz.width = sizes(0)
            lbz.higth = sizes(1)
        End If
        Dim spans = regexSpans.Match(compact)
        If spans.Success Then lbz.SpansStr = spans.Groups(1).Value
        If name IsNot Nothing Then
            lbz.name = name
            lbz.classname = className
            If sizes.Count >= 2 Then
                lbztextList.Add(lbz)
            Else
                lbz.isOnlyName = True
                LbzNameList.Add(lbz)
            End If
        ElseIf sizes.Count >= 2 Then
            lbz.NonName = True
            posSizeBZList.Add(lbz)
        Else
            otherBzList.Add(textinfo.textObj)
        End If
    End Sub

    ''' <summary>
    ''' Takes one beam outline graphic: straight lines join the group of lines of the same angle in
    ''' lineShapeList, arcs go to arcShapes, and unions are taken apart.
    ''' </summary>
    Private Sub GraphicsAdd(graphy As GraphicsBlock)
        If TypeOf graphy Is UnionBlock Then
            For g As Integer = 1 To CType(graphy, UnionBlock).data.Count
                GraphicsAdd(CType(graphy, UnionBlock).data(g))
            Next
        ElseIf TypeOf graphy Is PolyLineBlock Then
            Dim pl = CType(graphy, PolyLineBlock)
            If pl.ps.Length > 2 Then
                For i = 0 To pl.ps.Length - 2
                    GraphicsAdd(GraphicsMathLib.LayerObjectClass.ConstructGraphy(pl.ps(i), pl.ps(i + 1)))
                Next
                Return
            End If
            Dim shape = GetGirderLineShape(graphy)
            For Each ls In lineShapeList
                If CADComponentMath.IsSameAngle(shape.Angle, ls(0).Angle, 2) Then
                    ls.Add(shape)
                    Return
                End If
            Next
            lineShapeList.Add(New List(Of GirderLineShape) From {shape})
        ElseIf TypeOf graphy Is ArcBlock Then
            Dim arcshp As New GirderArcShape
            arcshp.OriginPt = GraphicsMathLib.ComponentMath.GetOriginPtByMbr(graphy.DblMbr)
            arcshp.Radius = GraphicsMathLib.ComponentMath.GetRadiusByMbr(graphy.DblMbr)
            arcshp.StartAngle = 360 - CType(graphy, ArcBlock).EndAng
            arcshp.EndAngle = 360 - CType(graphy, ArcBlock).StartAng
            arcshp.arcobj = graphy
            arcShapes.Add(arcshp)
        End If
    End Sub
End Class
