Imports CadLib
#Region "绘制结构体"
''' <summary>
''' LC
''' </summary>
Public Structure LineType
    ''' <summary>
    ''' LineType is a value type, so an item read from a list is a copy; changed fields must be
    ''' written back to persist.
    ''' </summary>
    Dim Pt1 As PointDouble         '起点坐标
    Dim Pt2 As PointDouble         '终点坐标
    Dim Angle As Double         '线段角度
    ''' <summary>
    ''' Typed as Object so any drawn entity fits; callers must cast it back before use.
    ''' </summary>
    Dim Tag As Object        '绘制实体（MxCOM.Line）
End Structure

''' <summary>
''' ARC
''' </summary>
Public Structure ArcType
    Dim OriginPt As PointDouble      '圆弧圆心坐标
    Dim Radius As Double          '圆弧半径
    Dim StartAngle As Double      '圆弧起始角度
    Dim EndAngle As Double         '圆弧结束角度
    Dim Tag As Object       '绘制实体（MxCOM.Arc）
End Structure

''' <summary>
''' Lbz
''' </summary>
Public Structure Lbz
    Dim id As Integer         '长宽高方案编号
    Dim width As Integer                    '宽度
    Dim higth As Integer                    '高度 
    Dim name As String                      '名称
    Dim classname As String                 '名称分类（ZM,BF,CL,TD)
    Dim num As Integer                      '编号
    ''' <summary>
    ''' This list and the arrays below are references: copying an Lbz shares them, and they stay
    ''' Nothing until assigned.
    ''' </summary>
    Dim LineList As List(Of GraphicsBlock)                   '边缘线位置集合
    Dim minlen As Double                    '最小编号距边缘线距离
    Dim isOnlyName As Boolean               '是否只标注名称
    Dim NonName As Boolean                  '不标注名称
    Dim widths As Integer()                 '柱子宽度
    Dim higths As Integer()                 '柱子长度
    Dim distanceLen As Double               '文字到构件的距离
    Dim comtext As ComText                  '文本位置
    Dim SpansStr As String                  '标注跨数
    Dim offsetValue As String                  '首跨偏移
End Structure
#End Region

#Region "识别结构体"

''' <summary>
''' ZFSIGN
''' </summary>
Public Structure zfSign
    Dim zftext As zftext              '带文字符号
    Dim origpt As PointDouble         '定位点坐标
    Dim r As Double                   '定位点半径
    ''' <summary>
    ''' In a default zfSign this array is Nothing, so check it before indexing.
    ''' </summary>
    Dim lines As PointDouble()                 '三角形划线坐标
End Structure
    ''' <summary>
    ''' ZFTEXT
    ''' </summary>
Public Structure zftext
    Dim zfno As Integer                 '序列号
    Dim zfid As Integer                 '唯一标识
    Dim zfpt As PointDouble               '文字坐标
    Dim mbrzpt As PointDouble             '定位点坐标
    Dim zfstr As String               '文字内容
End Structure

    ''' <summary>
    ''' line
    ''' </summary>
Public Structure line
    Dim fno As Integer              '序列号
    Dim fid As Integer              '唯一标识
    Dim linept0 As PointDouble      '线段起点
    Dim linept1 As PointDouble      '线段终点
    ''' <summary>
    ''' count is stored apart from the array and does not follow its length by itself.
    ''' </summary>
    Dim zfsign() As zfSign          '定位点标识
    Dim count As Integer            '定位点的数量
End Structure

''' <summary>
''' Arcline
''' </summary>
Public Structure Arcline
    Dim fno As Integer          '序列号
    Dim fid As Integer          '唯一标识
    Dim OriginPt As PointDouble       '圆心坐标
    Dim Radius As Double        '半径
    Dim StartAngle As Double    '起始角度
    Dim EndAngle As Double      '终止角度
    ''' <summary>
    ''' As in line, count must be kept in step with zfsign by hand.
    ''' </summary>
    Dim zfsign() As zfSign      '定位点标识
    Dim count As Integer        '定位点的数量
End Structure
#End Region
    ''' <summary>
    ''' Members number from 0 in declaration order, so inserting or reordering changes every later
    ''' value.
    ''' </summary>
    Public Enum DataTypeEnum

        ''' <summary>
        ''' 原位标注的信息
        ''' </summary>
        InSituInformation
        ''' <summary>
        ''' 集中标注的信息
        ''' </summary>
        ConcentrateInformation
        ''' <summary>
        ''' 原位标注的引线
        ''' </summary>
        InSituLine
        ''' <summary>
        ''' 集中标注的引线
        ''' </summary>
        ConcentrateLine
        ''' <summary>
        ''' 详图中引出的实体
        ''' </summary>
        DetailGraphyLine
        ''' <summary>
        ''' 箍筋4、6、8、10、12、14、16、18、20、22、25、28、32
        ''' </summary>
        Hooping
        ''' <summary>
        ''' 拉筋4、6、8、10、12、14、16、18、20、22、25、28、32
        ''' </summary>
        Tiepiece
        ''' <summary>
        ''' W形箍筋
        ''' </summary>
        WHooping
        ''' <summary>
        ''' N形箍筋
        ''' </summary>
        NHooping
        ''' <summary>
        ''' 主筋2、4、6、8派、10、12、14、16、18、20、22、25、28、32
        ''' </summary>
        ZXSteel
        ''' <summary>
        ''' 大主筋
        ''' </summary>
        BigZXSteel
        ''' <summary>
        '''  小主筋
        ''' </summary>
        SamllZXSteel
        ''' <summary>
        ''' 中间筋1根/2根,圆圈,22
        ''' </summary>
        CentralTendon
        ''' <summary>
        ''' 复合箍筋
        ''' </summary>
        kernelHooping
    End Enum
    ''' <summary>
    ''' The same numbering rule applies here, so keep the member order fixed.
    ''' </summary>
    Public Enum ChangeTypeEnum
        ''' <summary>
        ''' 传统钢筋标注
        ''' </summary>
        tradition
        ''' <summary>
        ''' 智能钢筋标注
        ''' </summary>
        smart
        ''' <summary>
        ''' 正向钢筋标注
        ''' </summary>
        forwarddesign
        revitdesign
    End Enum
