' Collects feature names as string constants, grouped under short comment headings. Each value
' repeats its identifier's text except in three cases, and no two constants share a value. Because
' they are Const, their values are copied at compile time into the code that uses them, so
' changing one requires rebuilding that code.
Namespace Command
    Public Class ExcuteFunctionName
        ''' <summary>
        ''' A command whose GetName returns one of these strings is matched by ExcuteCmdManager's
        ''' same-name running check through exact string equality.
        ''' </summary>
        Public Const 当前层柱识别 As String = "当前层柱识别"
        Public Const 选楼层识别 As String = "选楼层识别"
        Public Const 图元标记 As String = "图元标记"
        Public Const 楼层设置 As String = "楼层设置"
        Public Const 复制 As String = "复制"
        Public Const 图纸定位 As String = "图纸定位"
        Public Const 保存 As String = "保存"
        Public Const 测距 As String = "测距"
        Public Const 图层前置 As String = "图层前置"
        Public Const 图层后置 As String = "图层后置"
        Public Const 回退 As String = "回退"
        Public Const 重做 As String = "重做"
        Public Const 导入图纸 As String = "导入图纸"
        Public Const 自动分割 As String = "自动分割"
        Public Const 手动分割 As String = "手动分割"
        '表格工程量
        Public Const 楼层表 As String = "楼层表"
        Public Const 基础表 As String = "基础表"
        Public Const 柱表 As String = "柱表"
        Public Const 梁表 As String = "梁表"
        Public Const 砼墙表 As String = "砼墙表"
        Public Const 门窗表 As String = "门窗表"
        '视图
        Public Const 轴网参数 As String = "轴网参数"
        Public Const 一键叠加 As String = "一键叠加"
        Public Const 选图叠加 As String = "选图叠加"
        Public Const 导航树 As String = "导航树"
        Public Const 图纸管理 As String = "图纸管理"
        Public Const 构件列表 As String = "构件列表"
        Public Const 属性查看 As String = "属性查看"
        Public Const 画图工具 As String = "画图工具"
        Public Const 命令栏 As String = "命令栏"
        Public Const 核查列表 As String = "核查列表"
        Public Const 显示设置 As String = "显示设置"
        Public Const 恢复默认 As String = "恢复默认"
        '识别
        Public Const 补充识别 As String = "补充识别"

        '修改
        Public Const 移动 As String = "移动"
        Public Const 旋转 As String = "旋转"
        Public Const 删除 As String = "删除"
        Public Const 镜像 As String = "镜像"
        Public Const 偏移 As String = "偏移"
        Public Const 对齐 As String = "对齐"
        Public Const 多重对齐 As String = "多重对齐"
        Public Const 打断 As String = "打断"
        Public Const 合并 As String = "合并"
        Public Const 切割板 As String = "切割板"
        Public Const 编辑板 As String = "编辑板"
        Public Const 绘制板 As String = "绘制板"
        Public Const 绘制板筋范围 As String = "绘制板筋范围"
        Public Const 板受力筋绘制 As String = "板受力筋绘制"
        Public Const 板负筋绘制 As String = "板负筋绘制"

        '构件节点复制
        Public Const 整层复制 As String = "整层复制"
        Public Const 选构件复制 As String = "选构件复制"
        ''' <summary>
        ''' The Latin letters are part of the exact value, and ordinary string equality compares
        ''' them case-sensitively.
        ''' </summary>
        Public Const 导出DWG As String = "导出DWG"
        Public Const DWG导入Revit As String = "DWG导入Revit"
        Public Const 分割图纸导入Revit As String = "分割图纸导入Revit"
        '独立基础
        Public Const 板参数 As String = "板参数"
        '钢笔工程量
        Public Const 柱大样识别 As String = "柱大样识别"
        Public Const 柱钢筋编辑 As String = "柱钢筋编辑"
        Public Const 钢筋定义 As String = "钢筋定义"


        '平法
        Public Const 文本查找 As String = "文本查找"
        Public Const 炸块工具 As String = "炸块工具"
        Public Const 识别选项 As String = "识别选项"

        Public Const 一键识别 As String = "一键识别"
        Public Const 识别当层 As String = "识别当层"
        ''' <summary>
        ''' The value contains a slash that the identifier cannot hold, so any text compared against
        ''' it must include the slash.
        ''' </summary>
        Public Const 延伸修剪单个图元 As String = "延伸/修剪单个图元"
        ''' <summary>
        ''' Uses the same slash form as the constant above.
        ''' </summary>
        Public Const 延伸修剪多个图元 As String = "延伸/修剪多个图元"
        Public Const 梁钢筋编辑 As String = "梁钢筋编辑"
        Public Const 平法表格 As String = "平法表格"

        Public Const 生成板 As String = "生成板"
        Public Const 板筋识别 As String = "板筋识别"
        Public Const 板钢筋编辑 As String = "板钢筋编辑"
        Public Const 板筋导入Rrvit As String = "板筋导入Rrvit"

        Public Const 重叠核查 As String = "重叠核查"
        Public Const 构件替换 As String = "构件替换"
        ''' <summary>
        ''' 查看图纸 and 图纸查看 below use the same characters in a different order and are separate
        ''' values.
        ''' </summary>
        Public Const 查看图纸 As String = "查看图纸"
        Public Const 选类型复制 As String = "选类型复制"
        Public Const 一键生成 As String = "一键生成"
        Public Const 选楼层生成 As String = "选楼层生成"
        Public Const 选构件生成 As String = "选构件生成"
        Public Const 校核报告 As String = "校核报告"

        Public Const 点绘制 As String = "点绘制"
        Public Const 直线绘制 As String = "直线绘制"
        Public Const 弧线绘制 As String = "弧线绘制"
        Public Const 圆形绘制 As String = "圆形绘制"
        Public Const 矩形绘制 As String = "矩形绘制"
        Public Const 轴网补充绘制 As String = "轴网补充绘制"
        Public Const 图层隐藏 As String = "图层隐藏"
        Public Const 图元隐藏 As String = "图元隐藏"
        Public Const 图纸查看 As String = "图纸查看"

        ''' <summary>
        ''' These values share the 当前层 prefix and differ only in the element part, so each must be
        ''' matched as a whole string.
        ''' </summary>
        Public Const 当前层独立基础识别 As String = "当前层独立基础识别"
        Public Const 当前层砌体墙识别 As String = "当前层砌体墙识别"
        Public Const 当前层砼墙识别 As String = "当前层砼墙识别"
        Public Const 当前层基础梁识别 As String = "当前层基础梁识别"
        Public Const 当前层梁识别 As String = "当前层梁识别"
        Public Const 当前层门窗洞识别 As String = "当前层门窗洞识别"
        Public Const 生成底板 As String = "生成底板"

        Public Const 三点变斜 As String = "三点变斜"
        Public Const 坡度箭头 As String = "坡度箭头"
        Public Const 自定义三点 As String = "自定义三点"
        Public Const 取消斜板 As String = "取消斜板"

        Public Const 模型核查 As String = "模型核查"
        ''' <summary>
        ''' The value holds only the first four characters of the identifier, so looking it up by
        ''' the identifier's text does not match.
        ''' </summary>
        Public Const 智能补充识别柱 As String = "智能补充"

        ''' <summary>
        ''' 轴网识别
        ''' </summary>
        Public Const 轴网识别 As String = "轴网识别"

        ''' <summary>
        ''' 点选生成板
        ''' </summary>
        Public Const 点选生成板 As String = "点选生成板"

        ''' <summary>
        ''' 梁支座设置
        ''' </summary>
        Public Const 梁支座设置 As String = "梁支座设置"

        ''' <summary>
        ''' 点
        ''' </summary>
        Public Const 点 As String = "点"

        ''' <summary>
        ''' These bare shape names are separate values from the matching 绘制 entries above, such as
        ''' 直线 versus 直线绘制.
        ''' </summary>
        Public Const 直线 As String = "直线"
        Public Const 弧线 As String = "弧线"
        Public Const 矩形 As String = "矩形"
        Public Const 圆形 As String = "圆形"

        ''' <summary>
        ''' 图层管理
        ''' </summary>
        Public Const 图层管理 As String = "图层管理"
        Public Const 异形绘制 As String = "异形绘制"
        ''' <summary>
        ''' 分割图纸目录
        ''' </summary>
        Public Const 分割图纸目录 As String = "分割图纸目录"
        Public Const 表格提取 As String = "表格提取"

        ''' <summary>
        ''' Each of these begins with the value of 构件列表 but is a distinct full string, so prefix
        ''' matching would merge them with that entry.
        ''' </summary>
        Public Const 构件列表复制 As String = "构件列表复制"
        Public Const 构件列表节点删除 As String = "构件列表节点删除"
        Public Const 构件列表清除未使用构件类型 As String = "构件列表清除未使用构件类型"
        Public Const 构件列表选楼层删除构件 As String = "构件列表选楼层删除构件"
        Public Const 构件列表删除全部楼层构件类型 As String = "构件列表删除全部楼层构件类型"
        Public Const 构件列表新建构件类型 As String = "构件列表新建构件类型"
    End Class
End Namespace
