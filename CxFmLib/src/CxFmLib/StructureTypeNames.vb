' Written for 008: the structure-type names CustomRebarFun (supports of a beam's rebar) reads by key,
' named as its comments name them, with the component types joined to 007's table; and the entity
' type of the components it collects (custom entities).
Imports RenraRio

Namespace CxFmLib
    Friend Module StructureTypeNames
        Public ReadOnly DicValteZaTypeStr As New Dictionary(Of String, String) From {
            {"Beam", BelneVia.ComponentNameType.BeamType}, {"FoundationBeam", BelneVia.ComponentNameType.JclType}, {"DLJC", BelneVia.ComponentNameType.DljcType},
            {"ZCT", "支承台"}, {"KJZ", "框架柱"}, {"GZ", "构造柱"}, {"AZ", "暗柱"}, {"DZ", "端柱"},
            {"JLN", "剪力墙洞口两侧"}, {"JLW", "剪力墙洞口上面"}, {"JLX", "剪力墙洞口下面"},
            {"KJL", "框架梁"}, {"CL", "次梁"}, {"LL", "连梁"}, {"LTL", "楼梯梁"},
            {"JCL", BelneVia.ComponentNameType.JclType}, {"JCLCL", "基础次梁"}, {"JCLLL", "基础连梁"}}

        Public ReadOnly DicValteZaType As New Dictionary(Of String, String) From {
            {"Beam", ConstantDef.McDbTextString定制实体隔间名字}}
    End Module
End Namespace
