' Command classes, one per recognition step named by GetName, that each take the RecoSord passed
' as inargs(0) and forward it to RecoComponentUtil.RecoAllCpt; pCadObj is not used. The classes
' differ only in their name and, for the column command, the result they report. Callers must put
' the RecoSord first in the argument list.
Imports AxMxDrawXLib
Imports BelneVia.Command
Imports RenraRio
Imports DorroVio

Namespace CxFmLib
''' <summary>
''' 柱子化图
''' </summary>
''' <remarks></remarks>
Public Class ExcuteFunRecoColumn
    Inherits ExcuteSingleFuctionBase

    ''' <summary>
    ''' Unlike the other commands here, reports False after forwarding.
    ''' </summary>
    Protected Overrides Function Executing(pCadObj As AxMxDrawX, ParamArray inargs() As Object) As Boolean
        ' The Object is converted implicitly: no arguments raises IndexOutOfRangeException, and a
        ' value of another type raises InvalidCastException.
        Dim recoParam As RecoSord = inargs(0)
        RecoComponentUtil.RecoAllCpt(recoParam)
        Return False
    End Function

    Public Overrides Function GetName() As String
        Return "柱子化图"
    End Function
End Class
''' <summary>
''' 剪力墙暗柱化图
''' </summary>
''' <remarks></remarks>
Public Class ExcuteFunRecoIF
    Inherits ExcuteSingleFuctionBase
    Public Overrides Function GetName() As String
        Return "剪力墙暗柱化图"
    End Function

    Protected Overrides Function Executing(pCadObj As AxMxDrawX, ParamArray inargs() As Object) As Boolean
        ' Same forwarding as the column command, but reports True.
        Dim recoParam As RecoSord = inargs(0)
        RecoComponentUtil.RecoAllCpt(recoParam)
        Return True
    End Function
End Class
''' <summary>
''' 砌体墙化图
''' </summary>
''' <remarks></remarks>
Public Class ExcuteFunRecoBrickWall
    Inherits ExcuteSingleFuctionBase

    Public Overrides Function GetName() As String
        Return "砌体墙化图"
    End Function

    Protected Overrides Function Executing(pCadObj As AxMxDrawX, ParamArray inargs() As Object) As Boolean
        ' The RecoSord is not checked before forwarding, so a Nothing value reaches RecoAllCpt as
        ' is.
        Dim recoParam As RecoSord = inargs(0)
        RecoComponentUtil.RecoAllCpt(recoParam)
        Return True
    End Function
End Class
''' <summary>
''' 核心筒化图
''' </summary>
''' <remarks></remarks>
Public Class ExcuteFunRecoCoreWall
    Inherits ExcuteSingleFuctionBase

    Public Overrides Function GetName() As String
        Return "核心筒化图"
    End Function

    Protected Overrides Function Executing(pCadObj As AxMxDrawX, ParamArray inargs() As Object) As Boolean
        Dim recoParam As RecoSord = inargs(0)
        RecoComponentUtil.RecoAllCpt(recoParam)
        Return True
    End Function
End Class
''' <summary>
''' This beam command and the foundation-beam one below follow the same pattern and report True.
''' </summary>
Public Class ExcuteFunRecoBeam
    Inherits ExcuteSingleFuctionBase

    Public Overrides Function GetName() As String
        Return "框架梁布置墙体"
    End Function

    Protected Overrides Function Executing(pCadObj As AxMxDrawX, ParamArray inargs() As Object) As Boolean
        Dim recoParam As RecoSord = inargs(0)
        RecoComponentUtil.RecoAllCpt(recoParam)
        Return True
    End Function
End Class
Public Class ExcuteFunRecoFoundationBeam
    Inherits ExcuteSingleFuctionBase

    Public Overrides Function GetName() As String
        Return "地圈梁化图"
    End Function

    Protected Overrides Function Executing(pCadObj As AxMxDrawX, ParamArray inargs() As Object) As Boolean
        Dim recoParam As RecoSord = inargs(0)
        RecoComponentUtil.RecoAllCpt(recoParam)
        Return True
    End Function
End Class
''' <summary>
''' Door, window and opening step; same pattern, reports True.
''' </summary>
Public Class ExcuteFunRecoDoorWindowHole
    Inherits ExcuteSingleFuctionBase

    Public Overrides Function GetName() As String
        Return "门窗洞化图"
    End Function

    Protected Overrides Function Executing(pCadObj As AxMxDrawX, ParamArray inargs() As Object) As Boolean
        Dim recoParam As RecoSord = inargs(0)
        RecoComponentUtil.RecoAllCpt(recoParam)
        Return True
    End Function
End Class
End Namespace
