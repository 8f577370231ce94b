' Holds a polyline as vertices in real coordinates together with a bounding rectangle DblMbr grown
' to cover them. Read with a file number and object id fetches a Double array through
' CoreObj.GetObj and passes it to the array overload, which takes pen and pattern from the front
' and converts each following coordinate pair with FileToReal. Conversion to PointF, value export,
' endpoints, length, area and the side test all work from ps alone.
Imports System
Imports System.Drawing
''' <summary>
''' ポリラインの情報を管理するクラス
''' </summary>
Public NotInheritable Class PolyLineBlock
	Inherits GraphicsBlock
	''' <summary>
	''' Vertices in real coordinates; Nothing until Read, so members indexing it throw before then.
	''' </summary>
	Public ps As PointDouble()

    '-----------------------------------------------------------------------------
    '機能：コンストラクタの代わり
    '機能：メンバ変数の初期化
    '返り：Ｔｒｕｅ
    '備考：
    '履歴：00/08/11
    '-----------------------------------------------------------------------------
    Public Sub New()
        MyBase.New()
        ObjCode = GraphyType.MultiLine
    End Sub

    Public Function ToSingle() As PointF()
        ' Narrows each coordinate to Single, so large coordinates lose precision.
        Dim ptf(ps.Length - 1) As PointF
        Dim i As Integer
        For i = 0 To ps.Length - 1
            ptf(i).X = CType(ps(i).X, Single)
            ptf(i).Y = CType(ps(i).Y, Single)
        Next
        Return ptf
    End Function
    '	-----------------------------------------------------------------------------
    '機能：データの読み込み
    '機能：ObjCodeから該当する関数を呼び出し
    '返り：TRUE/FALSE
    '引数：CoreObj	MapFileCoreLib.MIGraphy
    '	：fno		Long			図郭番号
    '	：fid		Long			オブジェクトID
    '	：param()	Double			図面情報情報
    '	：rec		MapInfoRec		オブジェクト付帯情報
    '	  type		Long			18.地図ｏｂｊｅｃｔ
    '							42.トンネルオブジェクト
    '	  status	Long			PIOGRAPH.H参照
    '—履歴—————————————————————————
    '    98/12/10
    '-----------------------------------------------------------------------------
    Public Overrides Function Read(ByRef CoreObj As MapFileCoreLib.MIGraphy, ByVal fno As Integer, ByVal fid As Integer, ByRef rec As GraphyRec) As Boolean
        Dim param() As Double = Nothing
        Dim ObjData As Object = Nothing
        ' A missing record gives False; otherwise the array overload decodes it and True is
        ' returned regardless of that overload's result.
        CoreObj.GetObj(fno, fid, rec.caption, rec.type, rec.status, ObjCode, ObjData)
        If ObjData Is Nothing Then
            Return False
        Else
            param = CType(ObjData, Double())
            Read(CoreObj, param)
            param = Nothing
            Return True
        End If
    End Function
    '-----------------------------------------------------------------------------
    '機能：データの読み込み
    '機能：ObjCodeから該当する関数を呼び出し
    '返り：TRUE/FALSE
    '引数：CoreObj	MapFileCoreLib.MIGraphy
    '	：param()	Double			図面情報情報
    '—履歴—————————————————————————
    '	98/12/10	新規作成
    '-----------------------------------------------------------------------------
    Public Overrides Function Read(ByRef CoreObj As MapFileCoreLib.MIGraphy, ByRef param() As Double) As Boolean
        Dim lcount As Integer

        '画像表示用--------------------------------------------------------------
        PenCode = CInt(param(0))
        PatternCode = CInt(param(1))
        ' Upper bound from the count of pairs after pen and pattern: 8 values give 8 / 2 - 2 = 2,
        ' three vertices read from param(2..7). With only pen and pattern the array is empty.
        ReDim ps(CInt(param.Length / 2 - 2))
        ' Sentinel extremes so the first vertex replaces them; with no vertices DblMbr keeps them.
        DblMbr.XMin = Integer.MaxValue
        DblMbr.YMin = Integer.MaxValue
        DblMbr.XMax = Integer.MinValue
        DblMbr.YMax = Integer.MinValue
        Dim x As Double, y As Double
        For lcount = 0 To ps.Length - 1
            CoreObj.FileToReal(CInt(param(lcount * 2 + 2)), CInt(param(lcount * 2 + 3)), x, y)
            ps(lcount).X = x
            ps(lcount).Y = y
            DblMbr.XMin = Math.Min(DblMbr.XMin, x)
            DblMbr.YMin = Math.Min(DblMbr.YMin, y)
            DblMbr.XMax = Math.Max(DblMbr.XMax, x)
            DblMbr.YMax = Math.Max(DblMbr.YMax, y)
        Next
        Return True
    End Function
    '-----------------------------------------------------------------------------
    '機能：構造体の値を出力する
    '機能：
    '返り：
    '備考：
    '履歴：
    '-----------------------------------------------------------------------------
    Public Overrides Function GetValues() As Double()
        ' Interleaved X, Y of each vertex in real coordinates, without pen and pattern, so this is
        ' not the layout Read accepts.
        Dim len As Integer = ps.Length * 2 - 1
        Dim rval(len) As Double
        Dim i As Integer
        For i = 0 To ps.Length - 1
            rval(i * 2) = ps(i).X
            rval(i * 2 + 1) = ps(i).Y
        Next
        Return rval
    End Function
	''' <summary>
	''' First and last vertex; the Integer overload rounds through CType and the PointF one narrows
	''' to Single. An empty ps throws.
	''' </summary>
	Public Overrides Sub GetBegEndPoint(ByRef BegPT As PointDouble, ByRef EndPT As PointDouble)
		BegPT.X = ps(0).X
		BegPT.Y = ps(0).Y
		EndPT.X = ps(ps.Length - 1).X
		EndPT.Y = ps(ps.Length - 1).Y
	End Sub

	Public Overrides Sub GetBegEndPoint(ByRef BegPT As PointF, ByRef EndPT As PointF)
		BegPT.X = CType(ps(0).X, Single)
		BegPT.Y = CType(ps(0).Y, Single)
		EndPT.X = CType(ps(ps.Length - 1).X, Single)
		EndPT.Y = CType(ps(ps.Length - 1).Y, Single)
	End Sub
	Public Overrides Sub GetBegEndPoint(ByRef BegPT As Point, ByRef EndPT As Point)
		BegPT.X = CType(ps(0).X, Integer)
		BegPT.Y = CType(ps(0).Y, Integer)
		EndPT.X = CType(ps(ps.Length - 1).X, Integer)
		EndPT.Y = CType(ps(ps.Length - 1).Y, Integer)
	End Sub

	Public Overrides Function CalcLen() As Double
		Dim i As Integer
		Dim d As Double = 0
		' Open path length with no closing segment: (0,0),(3,4),(3,10) gives 5 + 6 = 11; a single
		' vertex adds nothing.
		For i = 0 To ps.Length - 2
			d += MathClass.CalcDistance(ps(i), ps(i + 1))
		Next
		Return MathClass.CTDbl(d)
	End Function
    '-----------------------------------------------------------------------------
    '機能：図形の面積を求める（終点と始点を結んで）
    '備考：特殊な形に対応出来ません
    '返り：面積値
    '履歴：
    '-----------------------------------------------------------------------------
    Public Overrides Function CalcArea() As Double
        Return MathClass.CalcArea(ps)
    End Function

	Public Overrides Function IsOnLeftSide(ByVal pt As System.Drawing.Point) As Boolean
		Dim ka, c As Double
		Dim sw As Double
		' Uses only the first two vertices, so ps needs at least two, and builds the line as ka·x
		' + c - sw·y; vertical, horizontal and sloped lines each get their own coefficients.
		If ps(0).X = ps(1).X Then
			ka = 1
			c = -ps(0).X
			sw = 0
		ElseIf ps(0).Y = ps(1).Y Then
			ka = 0
			sw = 1
			c = ps(0).Y
		Else
			ka = (ps(0).Y - ps(1).Y) / (ps(0).X - ps(1).X)
			sw = 1
			c = ps(0).Y - ka * ps(0).X
		End If
		' Negative means the point lies above a sloped or horizontal line (larger Y) or left of a
		' vertical one (smaller X), whatever the segment direction; points on the line give False.
		' Line (0,0)-(2,2), point (0,1): 0 + 0 - 1 < 0, True.
		If (pt.X * ka + c - sw * pt.Y) < 0 Then
			Return True
		Else
			Return False
		End If
	End Function

	Public Overrides Function IsOnLeftSide(ByVal pt As PointDouble) As Boolean
		Dim ka, c As Double
		Dim sw As Double
		' Same test for double-precision points.
		If ps(0).X = ps(1).X Then
			ka = 1
			c = -ps(0).X
			sw = 0
		ElseIf ps(0).Y = ps(1).Y Then
			ka = 0
			sw = 1
			c = ps(0).Y
		Else
			ka = (ps(0).Y - ps(1).Y) / (ps(0).X - ps(1).X)
			sw = 1
			c = ps(0).Y - ka * ps(0).X
		End If
		If (pt.X * ka + c - sw * pt.Y) < 0 Then
			Return True
		Else
			Return False
		End If
	End Function
End Class
