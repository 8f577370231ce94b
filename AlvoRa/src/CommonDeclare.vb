' Declares assembly-wide shared application and main-form fields, plus a settings-saving
' interface.
#Region "库引用"


#End Region

#Region "公共函数"
Friend Module MdlCommonDeclare
    Public m_App As AlriDor.AIApplication
    Public m_FrmMain As frmFmMain

End Module


#End Region

#Region "公共接口"

''' <summary>
''' Implementers persist their own state through one parameterless Save.
''' </summary>
Friend Interface ISetting
    Sub Save()
End Interface

#End Region
