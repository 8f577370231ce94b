' Written for 008: the names AiRecoIF (independent-foundation recogniser) reads unqualified. Its
' recognition parameters are the column recogniser's (AiRecoColumn reads them under 007's
' BuildParameter names); its progress texts are hidden and hold no text.
Imports RenraRio.DB

Namespace CxFmLib
    Partial Public Class AiRecoIF
        Private Const STRCLASSNAME_IF As String = ""
        Private Const STRCLASSNAME_DENGHOU As String = ""
        Private Const STRCLASSNAME_DIMTEXT As String = ""
        ''' <summary>XData application of the marking tags the foundation recogniser reads.</summary>
        Private Const LAYER_BIAOJI_X As String = "LAYER_BIAOJI_X"
        ''' <summary>The component type the recogniser makes, and the foundation kind of one without a table entry.</summary>
        Private Const STRTYPE_IF As String = BelneVia.ComponentNameType.DljcType
        Private Const STRTYPE_IF_DEF As String = BelneVia.ComponentNameType.DljcType

        Private NotInheritable Class ParameterName
            Public Shared ReadOnly Property PARAMNAME_OcrToEage As BuildParameter
                Get
                    Return BuildParameter.OcrToEage
                End Get
            End Property
            Public Shared ReadOnly Property PARAMNAME_BASEPOLE_SPLITGROUP_DIST As BuildParameter
                Get
                    Return BuildParameter.Column_SplitGroupDist
                End Get
            End Property
            Public Shared ReadOnly Property PARAMNAME_BASEPOLE_EAGE_LENGHTWIDTH_RATIO As BuildParameter
                Get
                    Return BuildParameter.Column_EageLengthWidthRatio
                End Get
            End Property
            Public Shared ReadOnly Property PARAMNAME_BASEPOLE_EAGE_MIN_POINTNUM As BuildParameter
                Get
                    Return BuildParameter.Column_EageMinPointNum
                End Get
            End Property
            Public Shared ReadOnly Property PARAMNAME_BASEPOLE_EAGE_MAX_POINTNUM As BuildParameter
                Get
                    Return BuildParameter.Column_EageMaxPointNum
                End Get
            End Property
            Public Shared ReadOnly Property PARAMNAME_BASEPOLE_EAGE_DimlineMaxDist As BuildParameter
                Get
                    Return BuildParameter.Column_DimlineMaxDist
                End Get
            End Property
            Public Shared ReadOnly Property PARAMNAME_IF_EAGE_MIN_AREA_LEN As BuildParameter
                Get
                    Return BuildParameter.Column_EageMinArea
                End Get
            End Property
            Public Shared ReadOnly Property PARAMNAME_IF_EAGE_MIN_CIRCUMFERENCE_LEN As BuildParameter
                Get
                    Return BuildParameter.Column_EageMinCircumference
                End Get
            End Property
            Public Shared ReadOnly Property PARAMNAME_BASEPOLE_TEXT_EAGE_MAXDIST As BuildParameter
                Get
                    Return BuildParameter.TEXT_TO_RECT_MAX_DIST
                End Get
            End Property
            Public Shared ReadOnly Property PARAMNAME_BASEPOLE_EAGE_MAXAREA_LEN As BuildParameter
                Get
                    Return BuildParameter.Column_EageMaxArea
                End Get
            End Property
        End Class
    End Class
End Namespace
