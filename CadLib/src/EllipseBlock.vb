''' <summary>
''' 楕円の情報を管理するクラス
''' </summary>
Public NotInheritable Class EllipseBlock
	Inherits GraphicsBlock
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
        ObjCode = GraphyType.Circle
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

        ' Layout: 0..3 two corners in file coordinates converted into DblMbr, 4 pen, 5 pattern;
        ' the corners are stored as given, with no GetMaxMin call.
        CoreObj.FileToReal(CInt(param(0)), CInt(param(1)), DblMbr.XMin, DblMbr.YMin)    'オブジェクト外接矩形属性セット
        CoreObj.FileToReal(CInt(param(2)), CInt(param(3)), DblMbr.XMax, DblMbr.YMax)    '画像表示両用
        PenCode = CInt(param(4))
        PatternCode = CInt(param(5))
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
        ' Rectangle only; pen and pattern are omitted.
        Return New Double() {DblMbr.XMin, DblMbr.YMin, DblMbr.XMax, DblMbr.YMax}
    End Function
	Public Overrides Function CalcLen() As Double
		' Circumference of a circle whose diameter is the rectangle width; height is ignored and
		' Abs makes corner order irrelevant. Width 20 gives about 62.83.
		Return Math.PI * Math.Abs(DblMbr.XMax - DblMbr.XMin)
	End Function
    '-----------------------------------------------------------------------------
    '機能：図形の面積を求める
    '引数：
    '返値：面積値
    '備考：B49の面積は445.64113m2になる。B46の面積は5.278992m2となる
    '履歴：00/08/16
    '-----------------------------------------------------------------------------
    Public Overrides Function CalcArea() As Double
        Dim d As Double
        ' π times height times width over four, that is π times both semi-axes, with the left and
        ' bottom edges measured by CalcDistance after each coordinate is cast to Integer, so
        ' fractions are lost. A 20 by 10 rectangle gives about 157.08.
        d = MathClass.CTDbl((Math.PI * MathClass.CalcDistance(CInt(DblMbr.XMin), CInt(DblMbr.YMin), CInt(DblMbr.XMin), CInt(DblMbr.YMax)) * MathClass.CalcDistance(CInt(DblMbr.XMin), CInt(DblMbr.YMin), CInt(DblMbr.XMax), CInt(DblMbr.YMin))) / 4)
        Return d
    End Function
End Class
