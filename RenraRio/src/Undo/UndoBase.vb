' Handlers that apply undo and redo steps for each CAD view. UndoBase.InitData stores the record
' list and the database manager, then calls the OnInitData hook so a subclass can prune the list
' before Undo or Redo runs. The drawing-manager handler does nothing. The modeling handler keeps
' only wire entities and refreshes symbols when any remain.
Option Strict On
Option Explicit On
Imports MxDrawXLib
Namespace Undo
''' <summary>
''' 与图纸管理器相关的部分
''' 请以【DrawingManagerUndo】命名
''' </summary>
Public Class DrawingManagerUndo
    Inherits UndoBase
    Protected Overrides Sub OnInitData(mListUndoData As List(Of UndoData))

    End Sub
    Friend Overrides Sub Redo()

    End Sub
    Friend Overrides Sub Undo()

    End Sub
End Class
''' <summary>
''' 与模型管理器相关的部分
''' 请以【ModelingManagerUndo】命名
''' </summary>
Public Class ModelingManagerUndo
    Inherits UndoBase
    ''' <summary>
    ''' Filters the list in place; it is the caller's list, not a copy. index advances only when an
    ''' item is kept, because RemoveAt shifts the next item into the same slot. Example: [plain
    ''' entity, WireEntity, KeyColumnXSymbo] keeps only the WireEntity, and the KeyColumnXSymbo also
    ''' causes one UpdateDisplay after the loop.
    ''' </summary>
    Protected Overrides Sub OnInitData(mListUndoData As List(Of UndoData))
        Dim index = 0
        Dim bIsUpdataDisplay As Boolean = False
        While index < mListUndoData.Count
            Dim item = mListUndoData(index)
            Dim xEntity = TryCast(item.Entity, MxDrawCustomEntity)
            If xEntity Is Nothing Then
                mListUndoData.RemoveAt(index)
                Continue While
            End If
            ' Entity kinds are matched by comparing the entity's Guid string with the class GUID
            ' rendered by ToString.
            If xEntity.Guid = GetType(KeyColumnXSymbo).GUID.ToString() Then
                xEntity.AssertWriteEnabled()
                bIsUpdataDisplay = True
            End If
            If xEntity.Guid <> GetType(WireEntity).GUID.ToString() Then
                mListUndoData.RemoveAt(index)
            Else
                index += 1
            End If
        End While
        If bIsUpdataDisplay Then
            mDb.ActivityCadObj.UpdateDisplay()
        End If
    End Sub
    Friend Overrides Sub Redo()
        ' The refresh runs only when at least one wire record survived OnInitData.
        If mListUndoData.Count = 0 Then Return
        m_DbM.MxDraw.RefreshXSymble()
    End Sub
    Friend Overrides Sub Undo()
        If mListUndoData.Count = 0 Then Return
        m_DbM.MxDraw.RefreshXSymble()

    End Sub
End Class
Public MustInherit Class UndoBase
    Protected mListUndoData As List(Of UndoData)
    Protected mDb As DbManager
    Friend MustOverride Sub Undo()
    Friend MustOverride Sub Redo()
    Protected Sub New()

    End Sub
    ''' <summary>
    ''' Stores the list and manager before the hook runs, so OnInitData and the later Undo or Redo
    ''' see the same list.
    ''' </summary>
    Sub InitData(db As DbManager, ArrData As List(Of UndoData))
        mListUndoData = ArrData
        mDb = db
        OnInitData(mListUndoData)
    End Sub
    Protected Overridable Sub OnInitData(mListUndoData As List(Of UndoData))
    End Sub
End Class
End Namespace
