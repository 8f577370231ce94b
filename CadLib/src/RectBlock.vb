''' <summary>
''' 四角形の情報を管理するクラス
''' </summary>
Public NotInheritable Class RectBlock
	Inherits GraphicsBlock
    '-----------------------------------------------------------------------------
    '機能：コンストラクタの代わり
    '機能：メンバ変数の初期化
    '返り：Ｔｒｕｅ
    '備考：
    '履歴：00/08/11
    '-----------------------------------------------------------------------------
    Public Sub New()
        ' ObjCode is the record kind passed to GetObj in Read. Changing it changes which records
        ' this block accepts.
        MyBase.New()
        ObjCode = GraphyType.Rect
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
        ' Returns False only when the engine gives no data. After that, True is returned whatever
        ' the parse does.
        Dim param() As Double = Nothing
        Dim ObjData As Object = Nothing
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

        ' Layout: 0-1 and 2-3 are opposite corners, 4 is the pen code, 5 is the pattern code.
        ' Corners are stored as given, without GetMaxMin as TextObjectBlock does, so their order
        ' follows the file.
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
        ' Same corner order as read.
        Return New Double() {DblMbr.XMin, DblMbr.YMin, DblMbr.XMax, DblMbr.YMax}
    End Function
End Class
