''' <summary>
''' トゥルータイプフォントの１文字を管理するクラス
''' </summary>
Public NotInheritable Class TrueTypePointBlock
	Inherits GraphicsBlock
	''' <summary>
	''' No code in this class assigns these fields, so they keep their defaults unless set from
	''' outside.
	''' </summary>
	Public SymbolNumber, Size, Angle As Integer
	Public X, Y As Double
    '-----------------------------------------------------------------------------
    '機能：コンストラクタの代わり
    '機能：メンバ変数の初期化
    '返り：Ｔｒｕｅ
    '備考：
    '履歴：00/08/11
    '-----------------------------------------------------------------------------
    Public Sub New()
        MyBase.New()
        ObjCode = GraphyType.TTFPoint
    End Sub

	Public Overrides Function Read(ByRef CoreObj As MapFileCoreLib.MIGraphy, ByVal fno As Integer, ByVal fid As Integer, ByRef rec As GraphyRec) As Boolean
		' Always fails without calling GetObj, so nothing is loaded.
		Return False
	End Function
    '-----------------------------------------------------------------------------
    '機能：構造体の値を出力する
    '機能：
    '返り：
    '備考：
    '履歴：
    '-----------------------------------------------------------------------------
    Public Overrides Function GetValues() As Double()
        ' Only the position; symbol number, size and angle are omitted.
        Return New Double() {X, Y}
    End Function
End Class
