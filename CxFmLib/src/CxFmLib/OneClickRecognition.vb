' Command that gathers the recognizable component types and the floor numbers from m_DbM, packs
' them into a RecoSord and runs RecoComponentUtil.RecoAllCpt over them in one step.
Imports AxMxDrawXLib
Imports BelneVia.Command
Imports RenraRio
Imports DorroVio

Namespace CxFmLib
''' <summary>
''' 一键化图
''' </summary>
''' <remarks></remarks>
Public Class OneClickRecognition
    Inherits ExcuteSingleFuctionBase

    ''' <summary>
    ''' Ignores pCadObj and inargs; everything comes from m_DbM.
    ''' </summary>
    Protected Overrides Function Executing(pCadObj As AxMxDrawX, ParamArray inargs() As Object) As Boolean
        '构件类型
        Dim lcomV = m_DbM.SystemDb.ComponentType.GetListTypeByReco
        '楼层
        Dim lflanNum = m_DbM.FloorManager.GetListFloorNum(True)
        Dim recoParam As RecoSord = New RecoSord(m_DbM, lcomV, lflanNum)
        RecoComponentUtil.RecoAllCpt(recoParam)
        Return True
    End Function

    Public Overrides Function GetName() As String
        Return "一键化图"
    End Function
End Class
End Namespace
