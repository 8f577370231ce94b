Public Enum EComponentGraphyCategory
    ''' <summary>
    ''' 点图元 如：文字标注
    ''' </summary>
    Point = 1
    ''' <summary>
    ''' 曲线图元 如：墙、板
    ''' </summary>
    Curve = 2
    ''' <summary>
    ''' 面图元 如：内间净距
    ''' </summary>
    Face = 3
    Point_Component = Point
    Curve_Component = Curve
    Face_Component = Face
    ' Block components are placed at a point (columns, foundations), hatches fill a face.
    Block = Point
    Hatch = Face
    ''' <summary>
    ''' None is declared last but, being zero, is the default value.
    ''' </summary>
    None = 0
End Enum

''' <summary>
''' Zero is BaseGraphyEntity, so an unset value means deleting only the base entity.
''' </summary>
Public Enum EDeleteGraphyCategory
    ''' <summary>
    ''' 仅删除基本实体
    ''' </summary>
    ''' <remarks></remarks>
    BaseGraphyEntity = 0
    ''' <summary>
    ''' 删除共享该实体的所有图元
    ''' </summary>
    ''' <remarks></remarks>
    EntityAndInstance = 1
    ''' <summary>
    ''' 仅删除该实例图元
    ''' </summary>
    ''' <remarks></remarks>
    Instance = 2
    ''' <summary>基本实体与实例图元都删除</summary>
    Both = EntityAndInstance
    ''' <summary>仅删除基本实体</summary>
    BaseGraphy = BaseGraphyEntity
    ''' <summary>都不删除</summary>
    None = -1
End Enum
