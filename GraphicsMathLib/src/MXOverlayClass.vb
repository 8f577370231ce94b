''' <summary>
''' Computes the shared region of two area shapes and returns it as an array of union blocks.
''' Ellipses are first rebuilt as two half-circle arcs, so every later step works on line and arc
''' outlines. Each outline is tested against the other's GraphicsPath to collect its line and arc
''' pieces. If neither side yields any pieces, the result depends on whether one shape fully
''' contains the other. Otherwise the pieces are drawn into an MXGirderBreakClass drawing,
''' MXCloseClass finds the closed loops in it, and each loop becomes one union block.
''' </summary>
Public Class MXOverlayClass

	Public Sub New()

	End Sub
	Public Shared Sub GetMXOverGraphy(ByVal CadObj As CadLib.CadCore, ByVal Obj1 As CadLib.GraphicsBlock, ByVal Obj2 As CadLib.GraphicsBlock, ByRef UnionObjs() As CadLib.UnionBlock)
		' Cleared first, so every early exit leaves the caller with Nothing.
		UnionObjs = Nothing
		If (Obj1 Is Nothing = True Or Obj2 Is Nothing = True) Then Exit Sub

		' The centre and radius come from the bounding rectangle, so the rebuilt outline is a
		' circle split into 0–180 and 180–360 degree arcs.
		If TypeOf Obj1 Is CadLib.EllipseBlock Then
			Dim OriginPt As CadLib.PointDouble = ComponentMath.GetOriginPtByMbr(Obj1.DblMbr)
			Dim rr As Double = ComponentMath.GetRadiusByMbr(Obj1.DblMbr)
			Dim arcs(1) As CadLib.ArcBlock
			arcs(0) = LayerObjectClass.ConstructGraphy(OriginPt, rr, 0, 180)
			arcs(1) = LayerObjectClass.ConstructGraphy(OriginPt, rr, 180, 360)
			Obj1 = LayerObjectClass.ConstructGraphy(Nothing, arcs)
		End If

		If TypeOf Obj2 Is CadLib.EllipseBlock Then
			Dim OriginPt As CadLib.PointDouble = ComponentMath.GetOriginPtByMbr(Obj2.DblMbr)
			Dim rr As Double = ComponentMath.GetRadiusByMbr(Obj2.DblMbr)
			Dim arcs(1) As CadLib.ArcBlock
			arcs(0) = LayerObjectClass.ConstructGraphy(OriginPt, rr, 0, 180)
			arcs(1) = LayerObjectClass.ConstructGraphy(OriginPt, rr, 180, 360)
			Obj2 = LayerObjectClass.ConstructGraphy(Nothing, arcs)
		End If

		' If either shape cannot be turned into a path, the method exits; path1 is disposed when
		' only path2 fails.
		Dim path1 As System.Drawing.Drawing2D.GraphicsPath = Nothing
		LayerObjectClass.GraphyTransPath(Obj1, path1)
		If path1 Is Nothing Then Exit Sub
		Dim path2 As System.Drawing.Drawing2D.GraphicsPath = Nothing
		LayerObjectClass.GraphyTransPath(Obj2, path2)
		If path2 Is Nothing Then path1.Dispose() : Exit Sub

		Dim LineSegs1() As CadLib.PolyLineBlock = Nothing
		Dim LineSegs2() As CadLib.PolyLineBlock = Nothing
		Dim ArcSegs1() As CadLib.ArcBlock = Nothing
		Dim ArcSegs2() As CadLib.ArcBlock = Nothing
		Dim Objs1 As Collection = Nothing
		' Each shape's bounding rectangle and component collection are fed to both GetOverLineArc
		' calls below.
		Dim mbr1 As CadLib.MBRDoubleVar = OverlayClass.GetMbrByAreaObj(Obj1, Objs1)
		Dim Objs2 As Collection = Nothing
		Dim mbr2 As CadLib.MBRDoubleVar = OverlayClass.GetMbrByAreaObj(Obj2, Objs2)

		' The two calls are mirror images with the roles swapped, so pieces come from both
		' outlines, each tested against the other shape's path.
		Call OverlayClass.GetOverLineArc(Obj1, mbr1, Objs1, Obj2, mbr2, Objs2, path2, LineSegs1, ArcSegs1, True)
		Call OverlayClass.GetOverLineArc(Obj2, mbr2, Objs2, Obj1, mbr1, Objs1, path1, LineSegs2, ArcSegs2, True)

		' The paths are only needed by GetOverLineArc, so they are released here.
		path1.Dispose() : path1 = Nothing
		path2.Dispose() : path2 = Nothing
		' No pieces from either outline means the two outlines do not cross, so the shapes are
		' either nested or apart.
		If LineSegs1 Is Nothing = True And LineSegs2 Is Nothing = True And ArcSegs1 Is Nothing = True And ArcSegs2 Is Nothing = True Then
			' The cheap bounding-rectangle test runs before the exact IsFullContain check; when
			' Obj1 lies inside Obj2, Obj1 itself is the result.
			If mbr2.FullContain(mbr1) = True Then
				If LayerObjectClass.IsFullContain(Obj2, Obj1) = True Then
					If TypeOf Obj1 Is CadLib.UnionBlock Then
						ReDim UnionObjs(0)
						UnionObjs(0) = Obj1
					ElseIf TypeOf Obj1 Is CadLib.EllipseBlock Then
						Dim OriginPt As CadLib.PointDouble = ComponentMath.GetOriginPtByMbr(Obj1.DblMbr)
						Dim rr As Double = ComponentMath.GetRadiusByMbr(Obj1.DblMbr)
						Dim arc1 As CadLib.ArcBlock = LayerObjectClass.ConstructGraphy(OriginPt, rr, 0, 180)
						Dim arc2 As CadLib.ArcBlock = LayerObjectClass.ConstructGraphy(OriginPt, rr, 180, 360)
						Dim arcs(1) As CadLib.ArcBlock
						arcs(0) = arc1
						arcs(1) = arc2
						Dim Uni As CadLib.UnionBlock = LayerObjectClass.ConstructGraphy(Nothing, arcs)
						ReDim UnionObjs(0)
						UnionObjs(0) = Uni
					Else
						' A polyline of n points gives n-1 two-point segments; for example, 4
						' points fill Lines(0) to Lines(2).
						Dim Lines(CType(Obj1, CadLib.PolyLineBlock).ps.Length - 2) As CadLib.PolyLineBlock
						For i As Integer = 0 To CType(Obj1, CadLib.PolyLineBlock).ps.Length - 2
							Lines(i) = LayerObjectClass.ConstructGraphy(CType(Obj1, CadLib.PolyLineBlock).ps(i), CType(Obj1, CadLib.PolyLineBlock).ps(i + 1))
						Next i
						Dim Uni As CadLib.UnionBlock = LayerObjectClass.ConstructGraphy(Lines, Nothing)
						' If no union can be built from the segments, UnionObjs stays Nothing.
						If Uni Is Nothing = True Then Exit Sub
						ReDim UnionObjs(0)
						UnionObjs(0) = Uni
					End If
				End If
			ElseIf mbr1.FullContain(mbr2) = True Then
				' This is the same handling as above, with Obj2 as the inner shape.
				If LayerObjectClass.IsFullContain(Obj1, Obj2) = True Then
					If TypeOf Obj2 Is CadLib.UnionBlock Then
						ReDim UnionObjs(0)
						UnionObjs(0) = Obj2
					ElseIf TypeOf Obj2 Is CadLib.EllipseBlock Then
						Dim OriginPt As CadLib.PointDouble = ComponentMath.GetOriginPtByMbr(Obj1.DblMbr)
						Dim rr As Double = ComponentMath.GetRadiusByMbr(Obj1.DblMbr)
						Dim arc1 As CadLib.ArcBlock = LayerObjectClass.ConstructGraphy(OriginPt, rr, 0, 180)
						Dim arc2 As CadLib.ArcBlock = LayerObjectClass.ConstructGraphy(OriginPt, rr, 180, 360)
						Dim arcs(1) As CadLib.ArcBlock
						arcs(0) = arc1
						arcs(1) = arc2
						Dim Uni As CadLib.UnionBlock = LayerObjectClass.ConstructGraphy(Nothing, arcs)
						ReDim UnionObjs(0)
						UnionObjs(0) = Uni
					Else
						Dim Lines(CType(Obj2, CadLib.PolyLineBlock).ps.Length - 2) As CadLib.PolyLineBlock
						For i As Integer = 0 To CType(Obj2, CadLib.PolyLineBlock).ps.Length - 2
							Lines(i) = LayerObjectClass.ConstructGraphy(CType(Obj2, CadLib.PolyLineBlock).ps(i), CType(Obj2, CadLib.PolyLineBlock).ps(i + 1))
						Next i
						Dim Uni As CadLib.UnionBlock = LayerObjectClass.ConstructGraphy(Lines, Nothing)
						If Uni Is Nothing = True Then Exit Sub
						ReDim UnionObjs(0)
						UnionObjs(0) = LayerObjectClass.ConstructGraphy(Lines, Nothing)
					End If
				End If
			End If
			' Shapes that are neither crossing nor nested end here with UnionObjs still Nothing.
			Exit Sub
		End If
		Dim MxGirder As MXGirderBreakClass = New MXGirderBreakClass()
		' DrawObj has to run first, because MXCloseClass reads the drawing that MxGirder fills.
		MxGirder.DrawObj(LineSegs1, ArcSegs1, LineSegs2, ArcSegs2)
		Dim Close As MXCloseClass = New MXCloseClass(MxGirder.MxCadObj)
		Dim Objs() As Collection = Nothing
		' CalParamNotCheck is called before GetAllClose, which then returns one collection per
		' closed loop.
		Call Close.CalParamNotCheck()
		Call Close.GetAllClose(Objs)
		If Objs Is Nothing = False Then
			' Each loop is converted and appended, so the array grows by one element per loop.
			For i As Integer = 0 To Objs.Length - 1
				Dim Union As CadLib.UnionBlock = Nothing
				Call LayerObjectClass.PsTransToUnion(MxGirder.MxCadObj, Objs(i), Union)
				If UnionObjs Is Nothing = True Then
					ReDim UnionObjs(0)
				Else
					ReDim Preserve UnionObjs(UnionObjs.Length)
				End If
				UnionObjs(UnionObjs.Length - 1) = Union
			Next i
		End If
		Close = Nothing
		MxGirder = Nothing
	End Sub

End Class
