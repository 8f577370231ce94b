' Holds an arc of the ellipse inscribed in the bounding rectangle DblMbr, and derives its
' endpoints, midpoint, length, span, areas and point tests from it. Read with a file number and
' object id fetches a Double array through CoreObj.GetObj and passes it to the array overload,
' which fills the angles, DblMbr, PenCode and PatternCode. The geometry methods read only
' StartAng, EndAng and DblMbr, so they need a prior Read. Several methods repeat the same span
' rule, wrapping through 360.
Imports System
Imports System.Drawing

''' <summary>
''' 円弧を管理するクラス
''' </summary>
Public NotInheritable Class ArcBlock
	Inherits GraphicsBlock

	''' <summary>
	''' Degrees; after Read it never exceeds EndAng but may be negative, e.g. 300 to 30 is stored as
	''' -60 to 30.
	''' </summary>
	Public StartAng As Double
	Public EndAng As Double

    '-----------------------------------------------------------------------------
    '機能：コンストラクタの代わり
    '機能：メンバ変数の初期化
    '返り：Ｔｒｕｅ
    '備考：
    '履歴：00/08/11
    '-----------------------------------------------------------------------------
    Public Sub New()
        MyBase.New()
        ' ObjCode is passed to GetObj in Read.
        ObjCode = GraphyType.MultiArc
    End Sub
    '-----------------------------------------------------------------------------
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
        ' No record leaves ObjData Nothing and gives False; otherwise the array overload decodes
        ' it and True is returned regardless of that overload's result.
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
        ' Layout: 0 start angle, 1 end angle, 2..5 two corners in file coordinates, 6 pen, 7
        ' pattern.
        StartAng = CDbl(param(0))
        EndAng = CDbl(param(1))
		If StartAng > EndAng Then
			StartAng -= 360
		End If
		CoreObj.FileToReal(CInt(param(2)), CInt(param(3)), DblMbr.XMin, DblMbr.YMin)    'オブジェクト外接矩形属性セット
		CoreObj.FileToReal(CInt(param(4)), CInt(param(5)), DblMbr.XMax, DblMbr.YMax)
		' Called only after both corners are stored in DblMbr.
		DblMbr.GetMaxMin()
        PenCode = CInt(param(6))
        PatternCode = CInt(param(7))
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
        ' Pen and pattern are omitted, and StartAng is the possibly shifted value, so it may
        ' differ from param(0).
        Return New Double() {StartAng, EndAng, DblMbr.XMin, DblMbr.YMin, DblMbr.XMax, DblMbr.YMax}
    End Function

    ''' <summary>
    ''' Each overload maps both angles onto the ellipse inscribed in DblMbr; they differ only in the
    ''' point type produced.
    ''' </summary>
    Public Overrides Sub GetBegEndPoint(ByRef BegPT As Point, ByRef EndPT As Point)
        BegPT = MathClass.GetEllipseAnglePT(DblMbr, StartAng)
        EndPT = MathClass.GetEllipseAnglePT(DblMbr, EndAng)
    End Sub
    Public Overrides Sub GetBegEndPoint(ByRef BegPT As PointF, ByRef EndPT As PointF)
        BegPT = MathClass.GetEllipseAnglePTDbl(DblMbr, StartAng).GetPointF()
        EndPT = MathClass.GetEllipseAnglePTDbl(DblMbr, EndAng).GetPointF()
    End Sub
    Public Overrides Sub GetBegEndPoint(ByRef BegPT As PointDouble, ByRef EndPT As PointDouble)
        BegPT = MathClass.GetEllipseAnglePTDbl(DblMbr, StartAng)
        EndPT = MathClass.GetEllipseAnglePTDbl(DblMbr, EndAng)
    End Sub
    '---------------------------------------------------------------------
    '機能：円弧の中点を求める
    '返値：Point
    '備考：
    '履歴：05/01/29
    '----------------------------------------------------------------------
	Public Function GetMediaPoint() As System.Drawing.Point
		Dim AngleWk As Double

		' Span wraps through 360 when EndAng is smaller: 350 to 30 gives 360 - 350 + 30 = 40.
		If (EndAng >= StartAng) Then
			AngleWk = EndAng - StartAng
		Else
			AngleWk = 360 - StartAng + EndAng
		End If
		' Start plus half the span, folded below 360: 350 + 20 = 370 becomes 10; negative results
		' are not folded.
		AngleWk = StartAng + AngleWk / 2
        If AngleWk >= 360 Then AngleWk -= 360
		Return MathClass.GetEllipseAnglePT(DblMbr, AngleWk)
	End Function

	Public Overrides Function CalcLen() As Double
		Dim dAng As Double
		If (EndAng >= StartAng) Then
			' Fraction of a circle whose diameter is the rectangle width; height is ignored. Width
			' 100, span 90 gives 100 × π × 90 / 360, about 78.54.
			dAng = (DblMbr.XMax - DblMbr.XMin) * System.Math.PI * (EndAng - StartAng) / 360
		Else
			dAng = (DblMbr.XMax - DblMbr.XMin) * System.Math.PI * (360 - StartAng + EndAng) / 360
		End If
		Return MathClass.CTDbl(dAng)
	End Function

    '-----------------------------------------------------------------------------
    '機能：円弧の角度を求める
    '-----------------------------------------------------------------------------
    Public Function GetAngleVal() As Double
        ' Same wrap rule; 300 to 30 gives 90.
        If EndAng >= StartAng Then
            Return EndAng - StartAng
        Else
            Return 360 - StartAng + EndAng
        End If
    End Function

    '-----------------------------------------------------------------------------
    '機能：扇形の面積を求める
    '引数：
    '返値：面積値
    '備考：開始角と終了角で構成する扇形の面積
    '履歴：00/08/16
    '-----------------------------------------------------------------------------
    Public Function CalcFullArea() As Double
        Dim d, dAng As Double
        Dim r As Double
        '開始角と終了角で構成する領域の面積を求める
        If (EndAng >= StartAng) Then
            dAng = EndAng - StartAng
        Else
            dAng = 360 - StartAng + EndAng
        End If
        ' Sector area with radius half the width; radius 10, span 90 gives about 78.54, not passed
        ' through CTDbl.
        r = (DblMbr.XMax - DblMbr.XMin) / 2
        d = r * r * Math.PI * dAng / 360
        Return d
    End Function

    '-----------------------------------------------------------------------------
    '機能：円弧の面積を求める
    '引数：
    '返値：面積値
    '備考：開始角と終了角を結んで出来る面積
    '履歴：00/08/16
    '-----------------------------------------------------------------------------
    Public Overrides Function CalcArea() As Double
        Dim dAng As Double
        Dim d As Double
        Dim r As Double
        '開始角と終了角で構成する領域の面積を求める
        If (EndAng >= StartAng) Then
            ' A span under 0.001 degree counts as a full circle; only this branch has that check.
            If (EndAng - StartAng) < 0.001 Then
                dAng = 360
            Else
                dAng = EndAng - StartAng
            End If
        Else
            dAng = 360 - StartAng + EndAng
        End If
        r = (DblMbr.XMax - DblMbr.XMin) / 2
        d = r * r * Math.PI * dAng / 360
        ' Chord segment: beyond 180 the centre-to-chord triangle is added, below 180 it is
        ' subtracted. Radius 10, span 90: 78.54 - 50 = 28.54; span 270: 235.62 + 50 = 285.62.
        If dAng > 180 Then                          '大円弧の時
            dAng -= 180
            d = d + 0.5 * r * r * Math.Sin(dAng * Math.PI / 180)
        ElseIf dAng < 180 Then                      '小円弧の時
            d = d - 0.5 * r * r * Math.Sin(dAng * Math.PI / 180)
        End If

        Return MathClass.CTDbl(d)
    End Function

	'-----------------------------------------------------------------------------
	'機能:指定された点が開始角と終了角の間にあるか調べる
	'返値:True:開始、終了角の間にある False:開始、終了角の間にない
	'２００２－０5-２５追加
	'-----------------------------------------------------------------------------
	Public Function IsBetweenAngle(ByVal x As Integer, ByVal y As Integer) As Boolean
		' Integer angle of the point seen from the rectangle centre, whose coordinates are rounded
		' to integers.
		Dim Angle As Integer = MathClass.GetLineAngle(x, y, CInt((DblMbr.XMin + DblMbr.XMax) / 2), CInt((DblMbr.YMin + DblMbr.YMax) / 2))
		If Me.StartAng < Me.EndAng Then
			' Subtracting 360 lets a point angle of 350 match a shifted range such as -60 to 30.
			If (Angle >= Me.StartAng AndAlso Angle <= Me.EndAng) OrElse (Angle - 360 >= Me.StartAng AndAlso Angle - 360 <= Me.EndAng) Then
				Return True
			End If
		Else
			' Wrapping range; equal start and end angles accept every point.
			If Angle <= Me.EndAng OrElse Angle >= Me.StartAng Then
				Return True
			End If
		End If
		Return False
	End Function
	Public Overrides Function IsOnLeftSide(ByVal pt As System.Drawing.Point) As Boolean
		' Inscribed-ellipse equation, negative strictly inside: for rectangle 0..20 by 0..10,
		' point (10,5) gives -1 and True, point (20,5) gives 0 and False.
		Dim a As Double = (pt.X - (Me.DblMbr.XMin + Me.DblMbr.XMax) / 2) ^ 2 / ((Me.DblMbr.XMin - Me.DblMbr.XMax) / 2) ^ 2 + (pt.Y - (Me.DblMbr.YMin + Me.DblMbr.YMax) / 2) ^ 2 / ((Me.DblMbr.YMin - Me.DblMbr.YMax) / 2) ^ 2 - 1
		If a < 0 Then
			Return True
		Else
			Return False
		End If
	End Function
	Public Overrides Function IsOnLeftSide(ByVal pt As PointDouble) As Boolean
		Dim a As Double = (pt.X - (Me.DblMbr.XMin + Me.DblMbr.XMax) / 2) ^ 2 / ((Me.DblMbr.XMin - Me.DblMbr.XMax) / 2) ^ 2 + (pt.Y - (Me.DblMbr.YMin + Me.DblMbr.YMax) / 2) ^ 2 / ((Me.DblMbr.YMin - Me.DblMbr.YMax) / 2) ^ 2 - 1
		If a < 0 Then
			Return True
		Else
			Return False
		End If
	End Function
End Class
