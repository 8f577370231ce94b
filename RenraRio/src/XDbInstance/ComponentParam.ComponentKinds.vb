' Builds the per-kind parameter objects used when placing building components, each a subclass of
' ComponentParam. Each floor-bound constructor calls the base constructor, then Init with the
' floor number and a type string from DBString, and only after that reads levels from mCxFloor or
' defaults from PubModule.m_DbM.ProjectDefaultDb. The infill and foundation-beam kinds also read a
' level-type string. That string decides whether GetTopLevel returns the stored level unchanged or
' raises it by a thickness the caller passes in. The axis kind takes no floor and sets pType
' directly without calling Init.
Imports RenraRio.DB

Namespace XDbInstance
    Public Class InsParamColumn
        Inherits ComponentParam
        ''' <summary>
        ''' 柱顶标高
        ''' </summary>
        Public Property TopLevel As Double
        ''' <summary>
        ''' 柱底标高
        ''' </summary>
        Public Property BottonLevel As Double

        Public Sub New(pFloorNum As Integer)
            MyBase.New
            ' The levels are read from mCxFloor only after Init has received the floor number, so
            ' a new column defaults to spanning that floor from its Level up to its TopLevel.
            Init(pFloorNum, DBString.XTypeColumn)
            BottonLevel = mCxFloor.Level
            TopLevel = mCxFloor.TopLevel
        End Sub

    End Class

    Public Class InsParamBrickWall
        Inherits ComponentParam
        ''' <summary>
        ''' 柱顶标高
        ''' </summary>
        Public Property TopLevel As Double
        ''' <summary>
        ''' 柱底标高
        ''' </summary>
        Public Property BottonLevel As Double

        Public Sub New(pFloorNum As Integer)
            MyBase.New
            ' Same defaults as the column: the bottom and top follow mCxFloor, and only the type
            ' string passed to Init differs.
            Init(pFloorNum, DBString.XTypeBrickWall)
            BottonLevel = mCxFloor.Level
            TopLevel = mCxFloor.TopLevel
        End Sub

    End Class


    Public Class InsParamIF
        Inherits ComponentParam
        Public Property TopLevel As Double '内填标高
        Public Property Thick As Double '厚度
        Public Property IsTopLevel As Boolean '顶标高
        Public Sub New(pFloorNum As Integer)
            MyBase.New
            Init(pFloorNum, DBString.XTypeIF)
            ' Thick is read as an integer default and then widened to Double; GetTopLevel does not
            ' use this property and takes its own thick argument instead.
            Thick = PubModule.m_DbM.ProjectDefaultDb.Parameter(BuildParameter.IF_Thick).AsInteger
            InitData
        End Sub

        Private Sub InitData()
            TopLevel = PubModule.m_DbM.ProjectDefaultDb.Parameter(BuildParameter.IF_Levle).AsDouble()
            Dim strValue As String = PubModule.m_DbM.ProjectDefaultDb.Parameter(BuildParameter.IF_LevleType).AsString()
            ' Only the exact string 顶标高 selects top-level mode; any other value, including
            ' Nothing, leaves IsTopLevel False.
            If strValue = "顶标高" Then
                IsTopLevel = True
            Else
                IsTopLevel = False
            End If
        End Sub

        '根据顶标高，计算出实际标高
        '如果顶标高为真，直接返回内填设置标高
        '否则根据所放构件判断
        Public Function GetTopLevel(thick As Double) As Double
            ' In top-level mode the stored level is returned as is. Otherwise thick is divided by
            ' 1000 and added, so thick 200 with TopLevel 3.0 gives 3.2.
            If IsTopLevel Then
                Return TopLevel
            Else
                Return (thick / 1000) + TopLevel
            End If
        End Function
    End Class


    Public Class InsParamFoundationBeam
        Inherits ComponentParam
        Public Property TopLevel As Double '顶标高
        Public mIsTopLevel As Boolean '顶标高
        ''' <summary>
        ''' This constructor skips Init and InitData, so TopLevel stays 0 and mIsTopLevel stays
        ''' False, and GetTopLevel then returns thick / 1000.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        Public Sub New(pFloorNum As Integer)
            MyBase.New
            Init(pFloorNum, DBString.XTypeFB)
            InitData
        End Sub
        ''' <summary>
        ''' Same rule as InsParamIF.GetTopLevel, but it is keyed on the public field mIsTopLevel,
        ''' which callers can change after InitData has set it.
        ''' </summary>
        Public Function GetTopLevel(thick As Double) As Double
            If mIsTopLevel Then
                Return TopLevel
            Else
                Return (thick / 1000) + TopLevel
            End If
        End Function
        Public Property StartOffset As Double '起点偏移
        Public Property EndOffset As Double '终点偏移
        Private Sub InitData()
            TopLevel = PubModule.m_DbM.ProjectDefaultDb.Parameter(BuildParameter.FB_Level).AsDouble()
            Dim strValue As String = PubModule.m_DbM.ProjectDefaultDb.Parameter(BuildParameter.FB_LevleType).AsString()
            ' Reads FB_LevleType; as with the infill, any value other than 顶标高 selects the
            ' add-the-thickness mode.
            If strValue = "顶标高" Then
                mIsTopLevel = True
            Else
                mIsTopLevel = False
            End If
        End Sub
    End Class


    Public Class InsParamBeam
        Inherits ComponentParam
        ''' <summary>
        ''' 梁顶标高
        ''' </summary>
        Public Property TopLevel As Double

        ''' <summary>
        ''' 梁底标高
        ''' </summary>
        Public Property BottonLevel As Double

        ''' <summary>
        ''' 起点偏移
        ''' </summary>
        Public Property StartOffset As Double

        ''' <summary>
        ''' 终点偏移
        ''' </summary>
        Public Property EndOffset As Double

        Public Sub New(pFloorNum As Integer)
            MyBase.New
            Init(pFloorNum, DBString.XTypeBeam)
            BottonLevel = mCxFloor.Level
            TopLevel = mCxFloor.TopLevel
            ' Both offsets start at zero, while the levels come from the floor.
            EndOffset = 0
            StartOffset = 0
        End Sub
    End Class

    Public Class InsParamDoorWindowHole
        Inherits ComponentParam
        ''' <summary>
        ''' 窗高 
        ''' </summary>
        Public Property WindowHeight As Integer
        ''' <summary>
        ''' 门高 
        ''' </summary>
        Public Property DoorHeight As Integer

        Public Sub New(pFloorNum As Integer)
            MyBase.New
            Init(pFloorNum, DBString.XTypeDoorWindowHole)
            ' Window and door heights come from project defaults as integers, not from the floor.
            WindowHeight = PubModule.m_DbM.ProjectDefaultDb.Parameter(BuildParameter.MCD_WindowHeight).AsInteger()
            DoorHeight = PubModule.m_DbM.ProjectDefaultDb.Parameter(BuildParameter.MCD_DoorHeight).AsInteger()
        End Sub
    End Class
    Public Class InsParamCoreWall
        Inherits ComponentParam
        ''' <summary>
        ''' 柱顶标高
        ''' </summary>
        Public Property TopLevel As Double

        ''' <summary>
        ''' 柱底标高
        ''' </summary>
        Public Property BottonLevel As Double

        Public Sub New(pFloorNum As Integer)
            MyBase.New
            Init(pFloorNum, DBString.XTypeCoreWall)
            BottonLevel = mCxFloor.Level
            TopLevel = mCxFloor.TopLevel
        End Sub
    End Class

    Public Class InsParamBoard
        Inherits ComponentParam
        ''' <summary>
        ''' 顶标高
        ''' </summary>
        Public Property TopLevel As Double
        ''' <summary>
        ''' 底标高
        ''' </summary>
        Public Property BottonLevel As Double

        Public Property Thick As Double '厚度

        Public Sub New(pFloorNum As Integer)
            MyBase.New
            ' Thick is set before Init runs and is a fixed 100 here, not read from project
            ' defaults as the infill thickness is.
            Thick = 100
            Init(pFloorNum, DBString.XTypeBoard)
            BottonLevel = mCxFloor.Level
            TopLevel = mCxFloor.TopLevel
        End Sub
    End Class

    Public Class InsParamRFBoard
        Inherits ComponentParam
        Public Property TopLevel As Double
        Public Property BottonLevel As Double
        Public Property Thick As Double '厚度
        Public Sub New(pFloorNum As Integer)
            MyBase.New
            Thick = 100
            ' Uses the same XTypeBoard type string as InsParamBoard, so Init receives the two
            ' kinds identically; only the class differs.
            Init(pFloorNum, DBString.XTypeBoard)
            BottonLevel = mCxFloor.Level
            TopLevel = mCxFloor.TopLevel
        End Sub
    End Class

    Public Class InsParamAxis
        Inherits ComponentParam
        Public Sub New()
            MyBase.New
            ' No floor number is given and Init is not called; pType is assigned directly.
            pType = DBString.XTypeXLJ
        End Sub
    End Class
End Namespace
