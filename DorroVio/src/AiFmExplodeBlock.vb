' Two strategies decide, for a block reference handed to them, whether to explode it into loose
' entities or keep it as a block, rewriting layers as they go. Both are set up through InitData,
' which stores the axis parameters and the id set. Blocks that are kept have their ObjectID added
' to that set, so a caller reads the set afterwards to learn which blocks stayed whole. Whenever a
' block is exploded, pieces on layer "0" are moved to a chosen layer with ByLayer colour, and the
' original reference is erased. AiFmExplodeBlock first tries text-bearing and attributed blocks
' before a shared entity-count rule, while AZFmExplodeBlock applies the count rule alone.
Imports MxDrawXLib
Imports RaldaZa.MxBase
Imports RaldaZa.MxBase.MxGraphic
Imports BelneVia
''' <summary>
''' InitData must run before IsExplodeBlockReferce, because BlockIsMCD reads mAxisParam.CadObj and
''' the keep branch adds to mIdSet, and both are Nothing until then.
''' </summary>
Public Class AiFmExplodeBlock
    Implements IExplodeBlockReferce

    Private mAxisParam As AxisParam
    Private mIdSet As BelneVia.CXObjIdSet

    Sub New()

    End Sub

    Public Sub InitData(pAxisParam As AxisParam, ByRef idSet As CXObjIdSet) Implements IExplodeBlockReferce.InitData
        mAxisParam = pAxisParam  '轴号参数
        mIdSet = idSet
    End Sub

    ''' <summary>
    ''' Always reports isBlock = True and returns False, whatever happens to the block. When
    ''' BlockIsMCD returns True, the reference has already been erased, so the count rule is
    ''' skipped. When it returns False, the drawing is untouched and IsExplodeBblock decides.
    ''' </summary>
    Public Function IsExplodeBlockReferce(blockObj As MxDrawBlockReference, ByRef isBlock As Boolean) As Boolean Implements IExplodeBlockReferce.IsExplodeBlockReferce
        If BlockIsMCD(blockObj) = False Then
            Call IsExplodeBblock(blockObj, mIdSet)
        End If
        isBlock = True
        Return False
    End Function

    ''' <summary>
    ''' Returns True when the reference was exploded and erased, and False when it is kept and
    ''' recorded in idSet. The checks run in order: any visible attribute first, then each
    ''' definition entity, then the entity count.
    ''' </summary>
    Private Function IsExplodeBblock(blockObj As MxDrawBlockReference, ByRef idSet As CXObjIdSet) As Boolean
        If IsBlockAttributeAxis(blockObj, idSet) = True Then
            Return True
        End If
        Dim kBlockIterator As MxDrawBlockTableRecordIterator = blockObj.BlockTableRecord.NewIterator()
        kBlockIterator.Start(True, True)
        Dim tmpLayers As HashSet(Of String) = New HashSet(Of String)
        ' orgLayer is the layer of the first entity in the definition, falling back to the
        ' reference's own layer when the definition is empty; exploded pieces on layer "0" are
        ' moved to it.
        Dim orgLayer As String = If(kBlockIterator.Done, blockObj.Layer, kBlockIterator.GetEntity().Layer)
        Dim Count = 0
        While kBlockIterator.Done = False
            Dim kEntity As MxDrawEntity = kBlockIterator.GetEntity()
            Count = Count + 1
            ' A nested block reference anywhere in the definition forces a full explode as soon as
            ' the first one is met.
            If TypeOf kEntity Is MxDrawBlockReference Then
                Dim kResBuf = blockObj.Explode()
                For I = 0 To kResBuf.Count - 1
                    Dim kExpEntity As MxDrawEntity = kResBuf.AtObject(I)
                    If kExpEntity.Layer = "0" Then
                        kExpEntity.Layer = orgLayer
                        kExpEntity.colorIndex = MCAD_COLOR.McBYLayer
                    End If
                Next
                blockObj.Erase()
                Return True
            End If

            ' Mixed layers explode here, before counting finishes; for example, a first entity on
            ' "A" and a later one on "B".
            If orgLayer <> kEntity.Layer Then
                Dim kResBuf = blockObj.Explode()
                For I = 0 To kResBuf.Count - 1
                    Dim kExpEntity As MxDrawEntity = kResBuf.AtObject(I)
                    If kExpEntity.Layer = "0" Then
                        kExpEntity.Layer = orgLayer
                        kExpEntity.colorIndex = MCAD_COLOR.McBYLayer
                    End If
                Next
                blockObj.Erase()
                Return True
            End If
            kBlockIterator.Step(True, True)
        End While

        ' Reached only when every entity shares orgLayer and none is a block reference. Exactly 1
        ' entity, or more than 20, explodes; 0 or 2 to 20 fall to the keep branch, so a definition
        ' of 5 lines all on "A" is kept.
        If Count = 1 Then
            Dim kResBuf = blockObj.Explode()
            For I = 0 To kResBuf.Count - 1
                Dim kExpEntity As MxDrawEntity = kResBuf.AtObject(I)
                If kExpEntity.Layer = "0" Then
                    kExpEntity.Layer = orgLayer
                    kExpEntity.colorIndex = MCAD_COLOR.McBYLayer
                End If
            Next
            blockObj.Erase()
            Return True
        ElseIf Count > 20 Then
            Dim kResBuf = blockObj.Explode()
            For I = 0 To kResBuf.Count - 1
                Dim kExpEntity As MxDrawEntity = kResBuf.AtObject(I)
                If kExpEntity.Layer = "0" Then
                    kExpEntity.Layer = orgLayer
                    kExpEntity.colorIndex = MCAD_COLOR.McBYLayer
                End If
            Next
            blockObj.Erase()
            Return True
        Else
            ' For a kept block, its definition entities are moved to the reference's layer, and
            ' its id goes into the shared set.
            SetEntityLayer(blockObj)
            idSet.Add(blockObj.ObjectID)
            Return False
        End If
    End Function

    ''' <summary>
    ''' Writes to the block table record, so every reference sharing this definition is affected,
    ''' not only blockObj.
    ''' </summary>
    Private Sub SetEntityLayer(blockObj As MxDrawBlockReference)
        Dim kBlockIterator As MxDrawBlockTableRecordIterator = blockObj.BlockTableRecord.NewIterator()
        kBlockIterator.Start(True, True)
        While kBlockIterator.Done = False
            Dim kEntity = kBlockIterator.GetEntity()
            kEntity.Layer = blockObj.Layer
            kEntity.colorIndex = MCAD_COLOR.McBYLayer
            kBlockIterator.Step(True, True)
        End While
    End Sub

    ''' <summary>
    ''' One visible attribute is enough: the block is exploded and erased at the first such
    ''' attribute, with layer-"0" pieces moved to the reference's own layer. Blocks with no
    ''' attributes, or only invisible ones, return False untouched.
    ''' </summary>
    Private Function IsBlockAttributeAxis(blockObj As MxDrawBlockReference, ByRef idSet As CXObjIdSet) As Boolean
        If blockObj.AttributeCount = 0 Then
            Return False
        End If
        For I = 0 To blockObj.AttributeCount - 1
            Dim kAttr = blockObj.AttributeItem(I)
            If kAttr.IsInvisible Then
                Continue For
            End If
            Dim kResBuf As MxDrawResbuf = blockObj.Explode()
            For J = 0 To kResBuf.Count - 1
                Dim kExpEntity As MxDrawEntity = kResBuf.AtObject(J)
                If kExpEntity.Layer = "0" Then
                    kExpEntity.Layer = blockObj.Layer
                    kExpEntity.colorIndex = MCAD_COLOR.McBYLayer
                End If
            Next
            blockObj.Erase()
            Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Text means a visible attribute with a non-empty Tag, or else an MxDrawText in the
    ''' definition. Without text, returns False and changes nothing; with text, always erases
    ''' blockObj and returns True.
    ''' </summary>
    Private Function BlockIsMCD(blockObj As MxDrawBlockReference) As Boolean
        Dim bHasText As Boolean = False
        For I = 0 To blockObj.AttributeCount - 1
            Dim kAttr = blockObj.AttributeItem(I)
            If kAttr.IsInvisible Then
                Continue For
            End If
            '非MCS引出的属性
            If kAttr.Tag = "" Then
                Continue For
            End If
            bHasText = True
            Exit For
        Next

        Dim kBlockIterator = blockObj.BlockTableRecord.NewIterator()
        ' The definition is scanned for text only when no qualifying attribute was found.
        If bHasText = False Then
            kBlockIterator.Start(True, True)
            While kBlockIterator.Done = False
                Dim kEntity As MxDrawEntity = kBlockIterator.GetEntity()
                If TypeOf kEntity Is MxDrawXLib.MxDrawText Then
                    bHasText = True
                    Exit While
                End If
                kBlockIterator.Step(True, True)
            End While
        End If
        '有单独的一个属性行也是文本标注和单位标注规则的前提
        If bHasText = False Then
            Return False
        End If

        Dim orgLayer As String = blockObj.Layer
        Dim entities As New List(Of MxDrawEntity)
        Dim kResBuf As MxDrawResbuf = blockObj.Explode()
        Dim tmpLayers As HashSet(Of String) = New HashSet(Of String)
        Dim strTextString As String = ""
        ' Non-text pieces are collected in entities; every piece has layer "0" replaced by the
        ' reference's layer before its layer is recorded.
        For I = 0 To kResBuf.Count - 1
            Dim kEntity As MxDrawEntity = kResBuf.AtObject(I)
            If TypeOf kEntity Is MxDrawXLib.MxDrawText = False Then
                entities.Add(kEntity)
            Else
                strTextString = CType(kEntity, MxDrawXLib.MxDrawText).TextString
                Dim curIndex = 0
            End If
            If kEntity.Layer = "0" Then
                kEntity.Layer = orgLayer
                kEntity.colorIndex = MCAD_COLOR.McBYLayer
            End If
            If tmpLayers.Contains(kEntity.Layer) = False Then
                tmpLayers.Add(kEntity.Layer)
            End If
        Next
        ' More than 50 pieces, or more than one layer, leaves all exploded pieces loose. For
        ' example, 3 lines and a text all on "0" under a reference on "DIM" give one layer, "DIM",
        ' and 4 pieces, so they are rebuilt below.
        If kResBuf.Count > 50 OrElse tmpLayers.Count > 1 Then
            blockObj.Erase()
            Return True
        End If
        ' Builds a new block at the original position from the non-text pieces only; the text
        ' pieces are never erased and stay as loose entities beside it.
        Dim newBlockObj = RaldaZa.MxBase.MxGraphic.GraphicConstruct.ConstructBlockReference(mAxisParam.CadObj, entities.ToArray, blockObj.Position, "", True, False)
        newBlockObj.Layer = orgLayer
        ' The pieces used for the new block are erased, leaving only the new reference and the
        ' loose text.
        For Each entity In entities
            entity.Erase()
        Next
        blockObj.Erase()
        Return True
    End Function
End Class

''' <summary>
''' Applies the same count rule as AiFmExplodeBlock, without the attribute, text, nesting or layer
''' checks. InitData must still run first, because the keep branch adds to mIdSet.
''' </summary>
Public Class AZFmExplodeBlock
    Implements IExplodeBlockReferce

    Private mAxisParam As AxisParam
    Private mIdSet As BelneVia.CXObjIdSet

    Sub New()

    End Sub

    Public Sub InitData(pAxisParam As AxisParam, ByRef idSet As CXObjIdSet) Implements IExplodeBlockReferce.InitData
        mAxisParam = pAxisParam  '轴号参数
        mIdSet = idSet
    End Sub

    ''' <summary>
    ''' Unlike the other class, returns the count rule's result: True when the block was exploded
    ''' and erased, False when it was kept.
    ''' </summary>
    Public Function IsExplodeBlockReferce(blockObj As MxDrawBlockReference, ByRef isBlock As Boolean) As Boolean Implements IExplodeBlockReferce.IsExplodeBlockReferce
        isBlock = True
        Return IsExplodeBblock(blockObj, mIdSet)
    End Function

    Private Function IsExplodeBblock(blockObj As MxDrawBlockReference, ByRef idSet As CXObjIdSet) As Boolean
        Dim kBlockIterator As MxDrawBlockTableRecordIterator = blockObj.BlockTableRecord.NewIterator()
        kBlockIterator.Start(True, True)
        Dim tmpLayers As HashSet(Of String) = New HashSet(Of String)
        ' orgLayer is the first definition entity's layer, or the reference's own layer when the
        ' definition is empty.
        Dim orgLayer As String = If(kBlockIterator.Done, blockObj.Layer, kBlockIterator.GetEntity().Layer)
        Dim Count = 0
        While kBlockIterator.Done = False
            Count = Count + 1
            kBlockIterator.Step(True, True)
        End While

        ' Only the count decides: 1 entity, or more than 20, explodes; 0 or 2 to 20 keeps the
        ' block. So a 25-entity definition explodes even if all its entities share one layer.
        If Count = 1 Then
            Dim kResBuf = blockObj.Explode()
            For I = 0 To kResBuf.Count - 1
                Dim kExpEntity As MxDrawEntity = kResBuf.AtObject(I)
                If kExpEntity.Layer = "0" Then
                    kExpEntity.Layer = orgLayer
                    kExpEntity.colorIndex = MCAD_COLOR.McBYLayer
                End If
            Next
            blockObj.Erase()
            Return True
        ElseIf Count > 20 Then
            Dim kResBuf = blockObj.Explode()
            For I = 0 To kResBuf.Count - 1
                Dim kExpEntity As MxDrawEntity = kResBuf.AtObject(I)
                If kExpEntity.Layer = "0" Then
                    kExpEntity.Layer = orgLayer
                    kExpEntity.colorIndex = MCAD_COLOR.McBYLayer
                End If
            Next
            blockObj.Erase()
            Return True
        Else
            SetEntityLayer(blockObj)
            idSet.Add(blockObj.ObjectID)
            Return False
        End If
    End Function

    ''' <summary>
    ''' Changes the shared definition, so other references to it change too.
    ''' </summary>
    Private Sub SetEntityLayer(blockObj As MxDrawBlockReference)
        Dim kBlockIterator As MxDrawBlockTableRecordIterator = blockObj.BlockTableRecord.NewIterator()
        kBlockIterator.Start(True, True)
        While kBlockIterator.Done = False
            Dim kEntity = kBlockIterator.GetEntity()
            kEntity.Layer = blockObj.Layer
            kEntity.colorIndex = MCAD_COLOR.McBYLayer
            kBlockIterator.Step(True, True)
        End While
    End Sub

End Class
