''' <summary>
''' 文字列を管理するクラス
''' </summary>
Public NotInheritable Class TextObjectBlock
	Inherits GraphicsBlock
	''' <summary>
	''' Read rounds Angle and TextSize from param(0) and param(1); X, Y are the anchor converted
	''' with FileToReal. TextStr is not set by Read.
	''' </summary>
	Public Angle As Integer
	Public X, Y As Double
	Public TextStr As String
	Public TextSize As Integer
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
        ObjCode = GraphyType.Point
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
	Public Overrides Function Read(ByRef CoreObj As MapFileCoreLib.MIGraphy, ByRef param() As Double) As Boolean
		' Layout: 0 angle, 1 size, 2 pen, 3..4 anchor, 5..8 two rectangle corners, all coordinates
		' in file units; no pattern.
		Angle = CInt(param(0))
		TextSize = CInt(param(1))
        PenCode = CInt(param(2))
        CoreObj.FileToReal(CInt(param(3)), CInt(param(4)), X, Y)
        CoreObj.FileToReal(CInt(param(5)), CInt(param(6)), DblMbr.XMin, DblMbr.YMin)
		'オブジェクト外接矩形属性セット
        CoreObj.FileToReal(CInt(param(7)), CInt(param(8)), DblMbr.XMax, DblMbr.YMax)
		' Called only after both corners are stored in DblMbr.
		DblMbr.GetMaxMin()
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
        ' Angle, size and anchor only; rectangle and pen are omitted, so this is not the layout
        ' Read accepts.
        Return New Double() {Angle, TextSize, X, Y}
    End Function
End Class
