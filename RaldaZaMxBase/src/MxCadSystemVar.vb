Imports AxMxDrawXLib

''' <summary>
''' On/off system variables of the drawing control, read and written through the control's
''' integer system variables (0 off, any other value on). OSMODE keeps its snap bits: "off"
''' sets the 16384 flag and "on" clears it.
''' </summary>
Public NotInheritable Class MxCadSystemVar

    Private Const OsmodeOffFlag As Integer = 16384

    ''' <summary>Names of the variables; the member name is the variable's name in the control.</summary>
    Public Enum MxblnSysVarName
        OSMODE
        ORTHOMODE
        DYNTRACE
        UCSICON
        BACKZOOM
        IsModified
        IsUIVisible
        TanentMode
        interFaceTemp
        mxcShowText
        mxcShowPoint
        mxcCmdDynShow
        mxOsnapOn
        mxEnableTooltips
        mxEditMode
        MXSYSVAR_ShowAllLinePoint
        FilterNoCommand
    End Enum

    Private Sub New()
    End Sub

    Public Shared Function GetBlnSysVar(cadObj As AxMxDrawX, name As MxblnSysVarName) As Boolean
        Dim value As Integer = cadObj.GetSysVarLong(name.ToString())
        If name = MxblnSysVarName.OSMODE Then Return value <> 0 AndAlso (value And OsmodeOffFlag) = 0
        Return value <> 0
    End Function

    Public Shared Sub SetBlnSysVar(cadObj As AxMxDrawX, name As MxblnSysVarName, value As Boolean)
        If name = MxblnSysVarName.OSMODE Then
            Dim mode As Integer = GetOSMODEValue(cadObj)
            SetOSMODEValue(cadObj, If(value, mode And Not OsmodeOffFlag, mode Or OsmodeOffFlag))
            Return
        End If
        cadObj.SetSysVarLong(name.ToString(), If(value, 1, 0))
    End Sub

    ''' <summary>The OSMODE bit set: one bit per snap kind, plus 16384 while snapping is off.</summary>
    Public Shared Function GetOSMODEValue(cadObj As AxMxDrawX) As Integer
        Return cadObj.GetSysVarLong("OSMODE")
    End Function

    Public Shared Sub SetOSMODEValue(cadObj As AxMxDrawX, value As Integer)
        cadObj.SetSysVarLong("OSMODE", value)
    End Sub

End Class
