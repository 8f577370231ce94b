''' <summary>
'''直線の情報を管理するクラス
''' </summary>
Public NotInheritable Class LineBlock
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
        ObjCode = GraphyType.Line
    End Sub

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

        ' Layout: 0..1 and 2..3 the two endpoints in file coordinates, 4 pen; no pattern. The
        ' endpoints go into DblMbr without reordering, so XMin/YMin hold the first point, not
        ' necessarily the minimum.
        CoreObj.FileToReal(CInt(param(0)), CInt(param(1)), DblMbr.XMin, DblMbr.YMin)
		'オブジェクト外接矩形属性セット
        CoreObj.FileToReal(CInt(param(2)), CInt(param(3)), DblMbr.XMax, DblMbr.YMax)
		'画像表示両用
		PenCode = CInt(param(4))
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
        ' Returns the two endpoints in real coordinates.
        Return New Double() {DblMbr.XMin, DblMbr.YMin, DblMbr.XMax, DblMbr.YMax}
    End Function

End Class
