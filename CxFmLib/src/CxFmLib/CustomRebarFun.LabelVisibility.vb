' Toggles the display of labels for several component kinds, then redraws the affected text on the
' active floor. SetBeamNameVisible writes the visibility flags into the shared system database and
' then calls RefreshCus. RefreshCus builds a type filter for the same label kinds, fetches the
' matching entities and keeps only multiline text. It then marks each one for writing and triggers
' one display update.
Imports RaldaZa.MxBase.MxGraphic
Imports MxDrawXLib

Namespace CxFmLib
Partial Public Class CustomRebarFun

    ''' <summary>
    ''' One flag drives every listed label kind, not just beams. The three beam bar total labels get
    ''' only the full-name setting, while the other kinds get both the name and the size settings.
    ''' </summary>
    Public Shared Sub SetBeamNameVisible(isVisible As Boolean)
        PubModule.m_DbM.SystemDb.ComponentType.SetIsDisplayName(CxEnumCptType.BeamName, isVisible)
        PubModule.m_DbM.SystemDb.ComponentType.SetIsDisplaySize(CxEnumCptType.BeamName, isVisible)
        PubModule.m_DbM.SystemDb.ComponentType.SetIsDisplayName(CxEnumCptType.ColumnName, isVisible)
        PubModule.m_DbM.SystemDb.ComponentType.SetIsDisplaySize(CxEnumCptType.ColumnName, isVisible)
        PubModule.m_DbM.SystemDb.ComponentType.SetIsDisplayName(CxEnumCptType.SlabName, isVisible)
        PubModule.m_DbM.SystemDb.ComponentType.SetIsDisplaySize(CxEnumCptType.SlabName, isVisible)
        PubModule.m_DbM.SystemDb.ComponentType.SetIsDisplayName(CxEnumCptType.WallName, isVisible)
        PubModule.m_DbM.SystemDb.ComponentType.SetIsDisplaySize(CxEnumCptType.WallName, isVisible)
        PubModule.m_DbM.SystemDb.ComponentType.SetIsDisplayName(CxEnumCptType.CasingColumnName, isVisible)
        PubModule.m_DbM.SystemDb.ComponentType.SetIsDisplaySize(CxEnumCptType.CasingColumnName, isVisible)
        PubModule.m_DbM.SystemDb.ComponentType.SetIsDisplayFullName(CxEnumCptType.BeamBasicBarTotalName, isVisible)
        PubModule.m_DbM.SystemDb.ComponentType.SetIsDisplayFullName(CxEnumCptType.BeamStirrupTotalName, isVisible)
        PubModule.m_DbM.SystemDb.ComponentType.SetIsDisplayFullName(CxEnumCptType.BeamSupportBarTotalName, isVisible)
        RefreshCus()
    End Sub

    Public Shared Sub RefreshCus()
        ' Each filter entry is "0," followed by the active floor and then the type value, with no
        ' separator between floor and type. Entries are joined by commas.
        Dim typeFiter = ""
        typeFiter &= "0," & PubModule.m_UiM.ActivityFloor & CxEnumCptType.BeamName
        typeFiter &= ",0," & PubModule.m_UiM.ActivityFloor & CxEnumCptType.ColumnName
        typeFiter &= ",0," & PubModule.m_UiM.ActivityFloor & CxEnumCptType.SlabName
        typeFiter &= ",0," & PubModule.m_UiM.ActivityFloor & CxEnumCptType.WallName
        typeFiter &= ",0," & PubModule.m_UiM.ActivityFloor & CxEnumCptType.CasingColumnName
        typeFiter &= ",0," & PubModule.m_UiM.ActivityFloor & CxEnumCptType.BeamBasicBarTotalName
        typeFiter &= ",0," & PubModule.m_UiM.ActivityFloor & CxEnumCptType.BeamStirrupTotalName
        typeFiter &= ",0," & PubModule.m_UiM.ActivityFloor & CxEnumCptType.BeamSupportBarTotalName
        Dim ents = GraphicFilter.GetAllEntity1(typeFiter, "0", Nothing)
        ' Only multiline text entities are kept, so other matching entities are not marked for
        ' writing here.
        ents = ents.Where(Function(p) TypeOf p Is IMxDrawMText).Select(Function(p) p).ToList
        For Each ent In ents
            ent.AssertWriteEnabled()
        Next
        ' Runs once, after every kept text has been marked for writing.
        PubModule.m_DbM.CptCadObj.UpdateDisplay()
    End Sub

End Class
End Namespace
