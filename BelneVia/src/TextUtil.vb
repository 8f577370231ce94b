Imports RaldaZa.MxBase.MxGraphic
Public Class TextUtil
    ''' <summary>
    ''' Example: ("KL1", 300.4, 600, "2") gives "KL12跨梁.(300x600)".
    ''' </summary>
    Public Shared Function CreateBeamName(name As String, width As Double, height As Double, Optional spanStr As String = "1") As String
        Dim fmt As String = "{0}{1}跨梁.({2}x{3})"
        Dim str As String = String.Format(fmt, name, spanStr, CInt(width), CInt(height))
        Return str
    End Function
    ''' <summary>
    ''' thick is not rounded, so 120.5 appears as 120.5, formatted under the current culture.
    ''' </summary>
    Public Shared Function CreateBoardName(name As String, thick As Double) As String
        Dim fmt As String = "{0}.板厚{1}"
        Dim str As String = String.Format(fmt, name, thick)
        Return str
    End Function
    ''' <summary>
    ''' Uses the same template as CreateBoardName, but fills it with the bjBz text.
    ''' </summary>
    Public Shared Function CreateBoardRebarName(name As String, bjBz As String) As String
        Dim fmt As String = "{0}.板厚{1}"
        Dim str As String = String.Format(fmt, name, bjBz)
        Return str
    End Function
    Public Shared Function CreateRectPoleName(name As String, width As Double, height As Double) As String
        Dim fmt As String = "{0}.({1}x{2})"
        Dim str As String = String.Format(fmt, name, CInt(width), CInt(height))
        Return str
    End Function
    ''' <summary>
    ''' The three-size overload. The two-size overload below uses the same pattern as
    ''' CreateRectPoleName.
    ''' </summary>
    Public Shared Function CreateRectBaseName(name As String, a1#, b1#, h1#) As String
        Dim fmt As String = "{0}.({1}x{2}x{3})"
        Dim str As String = String.Format(fmt, name, CInt(a1), CInt(b1), CInt(h1))
        Return str
    End Function
    Public Shared Function CreateRectBaseName(name As String, width As Double, Height As Double) As String
        Dim fmt As String = "{0}.({1}x{2})"
        Dim str As String = String.Format(fmt, name, CInt(width), CInt(Height))
        Return str
    End Function
    ''' <summary>
    ''' Example: r = 250.6 gives "name.251".
    ''' </summary>
    Public Shared Function CreateCirlePoleName(name As String, r As Double) As String
        Dim fmt As String = "{0}.{1}"
        Dim str As String = String.Format(fmt, name, CInt(r))
        Return str
    End Function
    Public Shared Function CreateSpecialPoleName(name As String) As String
        Dim fmt As String = "{0}"
        Dim str As String = String.Format(fmt, name)
        Return str
    End Function
    ''' <summary>
    ''' Shares the board template, but unlike CreateBoardName it rounds width.
    ''' </summary>
    Public Shared Function CreateWallName(name As String, width As Double) As String
        Dim fmt As String = "{0}.板厚{1}"
        Dim str As String = String.Format(fmt, name, CInt(width))
        Return str
    End Function
    Public Shared Function CreateMCDName(name As String, width As Double, Height As Double) As String
        Dim fmt As String = "{0}.({1}x{2})"
        Dim str As String = String.Format(fmt, name, CInt(width), CInt(Height))
        Return str
    End Function

    Public Shared Function GetExtensionSign(fullName As String, name As String) As String
        ' Returns what is left of fullName once name is taken out of it.
        ' An empty name leaves fullName as it is, because String.Replace rejects an empty search string.
        If String.IsNullOrEmpty(name) Then Return fullName
        ' Replace removes every occurrence, not only a leading one: "KL1.(300x600)" with name
        ' "KL1" gives ".(300x600)".
        Return fullName.Replace(name, String.Empty)
    End Function


End Class
