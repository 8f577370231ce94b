''' <summary>Property names the closed-area code reads from entities drawn by MXCadDrawClass.</summary>
Friend NotInheritable Class MXCADDRAWCONST
    ''' <summary>The width MXCadDrawClass.DrawLine/DrawArc store with a piece.</summary>
    Public Const MXDRAW_DEV_WIDTH As String = MXCadDrawClass.enumProperty.LineWidth
End Class

Namespace ALLARIA
    Friend NotInheritable Class OpenFlag
        Friend NotInheritable Class XdataKeyValue
            ''' <summary>The width by which a piece's outline is pushed out (the stored line width).</summary>
            Public Const kLineWithToExt As String = MXCadDrawClass.enumProperty.LineWidth
        End Class
    End Class
End Namespace

''' <summary>Field numbers of a CadCore object record (GetFidsByField).</summary>
Friend Enum FieldCode
    Type = 2
End Enum
