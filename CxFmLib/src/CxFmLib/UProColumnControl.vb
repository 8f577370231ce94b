' Provides a property panel for column symbols. Four buttons each preview the column outline,
' rotated by the angle in their Tag and optionally mirrored, scaled to fit the button. RefreshData
' sets mSy and mIsSymble, which painting and the click handlers read. When mIsSymble is true,
' clicks and angle edits store rotation and mirror in m_UiM.DrawParam. Otherwise they transform
' the entities currently selected in the drawing.
Imports RenraRio
Imports RenraRio.CxDbDefine
Imports RenraRio.CxEvent
Imports RenraRio.XComponentParam
Imports RenraRio.XDbSymble
Imports CxFmLib.PubModule
Imports RaldaZa.MxBase.MxMath
Imports MxDrawXLib
Namespace CxFmLib
Public Class UProColumnControl
    Implements QuickUpdata.IUpdataProperty
#Region "字段"
    Private mSy As XSymbleColunm
    Private mIsSymble As Boolean
#End Region
#Region "方法"
    ''' <summary>
    ''' Works on a clone of the symbol's geometry. The optional mirror uses the line from the
    ''' bounding-box center to a point 1000 units out at angle π/2. The rotation takes degrees and
    ''' converts them to radians.
    ''' </summary>
    Private Function GetTranform(ByVal ratetion As Double) As MxDrawPolyline
        '复制
        Dim pl1 As MxDrawPolyline = mSy.GetGeometry
        Dim pl2 As MxDrawPolyline = pl1.Clone
        '确认中心点
        Dim minPx, maxPx As MxDrawPoint
        minPx = New MxDrawPointClass
        maxPx = New MxDrawPointClass
        pl2.GetBoundingBox(minPx, maxPx)
        Dim cx = GetCenterPoint(minPx, maxPx)

        If Me.ceditIsMirror.Checked Then
            Dim tmp = GetExtendPoint(cx, Math.PI / 2, 1000)
            pl2.Mirror(cx, tmp)
        End If

        ' A zero angle skips rotation, so the 0° button shows the unrotated or mirrored shape.
        If ratetion <> 0 Then
            pl2.Rotate(cx, AngleToRadian(ratetion))
        End If
        Return pl2
    End Function

    ''' <summary>
    ''' Mutates inPl in place. It uses the larger bounding-box side and scales by (height - 10) /
    ''' side. For example, a side of 500 and a button height of 58 give a scale of 48/500 = 0.096,
    ''' which leaves about 5 pixels of margin.
    ''' </summary>
    Private Function GetDrawPoints(ByVal inPl As MxDrawPolyline, ByVal width As Double, ByVal height As Double) As Point()
        Dim minPx, maxPx As MxDrawPoint
        minPx = New MxDrawPointClass
        maxPx = New MxDrawPointClass
        inPl.GetBoundingBox(minPx, maxPx)
        Dim own_height = maxPx.y - minPx.y
        Dim own_width = maxPx.x - minPx.x
        If own_height < own_width Then own_height = own_width

        '正则缩放
        own_height = (height - 10) / own_height
        Dim minPoint = GetCenterPoint(minPx, maxPx)
        Dim maxPoint As MxDrawPoint = GetExtendPoint(minPoint, 0, 1000)
        ' Mirrors across a horizontal line through the center, which flips y so the shape is not
        ' drawn upside down in screen coordinates, where y grows downward.
        inPl.Mirror(minPoint, maxPoint)
        inPl.ScaleEntity(minPoint, own_height)

        Dim refPt As MxDrawPoint = New MxDrawPointClass
        refPt.x = width / 2
        refPt.y = height / 2
        inPl.Move(minPoint, refPt)

        ' The array holds NumVerts + 1 points so the last can repeat the first and close the
        ' outline. The Double coordinates are converted to integers.
        Dim ret(inPl.NumVerts) As Point
        For i = 0 To inPl.NumVerts - 1
            Dim tmpPt As MxDrawPoint = inPl.GetPointAt(i)
            ret(i) = New Point(tmpPt.x, tmpPt.y)
        Next
        ret(inPl.NumVerts) = ret(0)
        Return ret
    End Function


#End Region

#Region "事件处理"

    Private Sub SimpleButton2_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles btnRotate0.Paint, btnRotate180.Paint, btnRotate270.Paint, btnRotate90.Paint
        Dim btn As DevExpress.XtraEditors.SimpleButton = CType(sender, DevExpress.XtraEditors.SimpleButton)
        ' Each Tag holds a rotation in degrees, which AngleEdit_EditValueChanged updates.
        Dim index As Double = CInt(btn.Tag)
        Dim tmpPl = GetTranform(index)
        Dim pts = GetDrawPoints(tmpPl, btn.Width, btn.Height)
        ' Circular columns ignore the computed points and draw a fixed 48×48 ellipse at (5,5).
        If TypeOf mSy Is XSymbleColunmCircle Then
            e.Graphics.DrawEllipse(System.Drawing.Pens.Black, 5, 5, 48, 48)
        Else
            e.Graphics.DrawPolygon(System.Drawing.Pens.Black, pts)
        End If

    End Sub

    Private Sub CheckEdit1_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ceditIsMirror.CheckedChanged
        ' Repaints all four previews so they reflect the new mirror state.
        btnRotate90.Refresh()
        btnRotate270.Refresh()
        btnRotate0.Refresh()
        btnRotate180.Refresh()
        m_UiM.DrawParam.SetPointCptIsMirror(ceditIsMirror.Checked)
    End Sub

    Private Sub btnRotate0_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRotate0.Click, btnRotate180.Click, btnRotate270.Click, btnRotate90.Click
        Dim ang As Integer = CType(CType(sender, DevExpress.XtraEditors.SimpleButton).Tag, Integer)
        ' Outside symbol mode, the chosen angle goes to the selected entities instead of the draw
        ' parameters.
        If mIsSymble = False Then
            SetEntityTransfrom(ang)
            Exit Sub
        End If
        m_UiM.DrawParam.SetPointCptRotateAngle(ang)
    End Sub

    ''' <summary>
    ''' Does nothing on an empty selection. Each entity gets the angle and mirror flag, then is
    ''' re-added to the selection. If any repair reported True, UpdataErrorEnd is raised once, using
    ''' the symbol of the first selected entity.
    ''' </summary>
    Private Sub SetEntityTransfrom(ByVal ang As Double)
        Dim tmpSet As New MxDrawSelectionSetClass
        tmpSet.CurrentSelect(Nothing)
        If tmpSet.Count = 0 Then Exit Sub
        '由于自定义图元会触发图像变动事件，所以全部取消选择
        m_DbM.ClearAllSelect()
        Dim repairFlag As Boolean = False
        For i = 0 To tmpSet.Count - 1
            Dim tmpEntity As MxDrawCustomEntity = CType(tmpSet.Item(i), MxDrawCustomEntity)
            XComponentParam.SetPointComponentParam(tmpEntity, ang, ceditIsMirror.Checked)
            If UpdataPropertyControl.SetRepairError(tmpEntity) = True Then
                repairFlag = True
            End If
            '设置涉及到的对象为选中状态
            m_DbM.AddCurrentSelect(tmpEntity.ObjectID)
        Next
        If repairFlag = True Then
            Dim tmpE = CType(tmpSet.Item(0), MxDrawCustomEntity)
            Dim arg = New CxEvent.UpdataErrorEndArgs(m_DbM.MxDraw.GetXSymbleByInsId(tmpE.ObjectID))
            m_DbM.RaiseUpdataErrorEnd(Me, arg)
        End If
        m_DbM.CptCadObj.UpdateDisplay()
    End Sub

    Private Sub TextEdit2_EditValueChanging(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ChangingEventArgs) Handles AngleEdit.EditValueChanging
        If IsNumeric(e.NewValue) = False Then
            e.Cancel = True
            Exit Sub
        End If
        ' The integer conversion rounds, so "45.6" becomes 46. The accepted range is 0 to 360
        ' inclusive.
        Dim num As Integer = CType(e.NewValue, Integer)
        If num < 0 OrElse num > 360 Then
            MsgBox("输入角度范围不符合（0-360）", , "错误")
            e.Cancel = True
        End If
        ' Writes the rounded integer back even when the change was cancelled.
        e.NewValue = num
    End Sub

    Private Sub AngleEdit_EditValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles AngleEdit.EditValueChanged
        ' Each button's Tag becomes its base angle combined with the entered value through
        ' AddAngle, and Me.Refresh repaints the previews with the new tags.
        Dim num As Double = CType(AngleEdit.Text, Integer)
        btnRotate0.Tag = AddAngle(0, num)
        btnRotate90.Tag = AddAngle(90, num)
        btnRotate180.Tag = AddAngle(180, num)
        btnRotate270.Tag = AddAngle(270, num)
        Me.Refresh()
        If mIsSymble = False Then
            Exit Sub
        End If
        m_UiM.DrawParam.SetPointCptRotateAngle(num)
    End Sub


#End Region

#Region "属性及实现"

    Public Function GetComponentType() As String Implements QuickUpdata.IUpdataProperty.GetComponentType
        Return "柱"
    End Function

    ''' <summary>
    ''' The cast throws InvalidCastException for any symbol that is not an XSymbleColunm.
    ''' </summary>
    Public Sub RefreshData(sy As XDbSymble.XSymble, isXSymble As Boolean) Implements QuickUpdata.IUpdataProperty.RefreshData
        mSy = CType(sy, XDbSymble.XSymbleColunm)
        mIsSymble = isXSymble
        Me.Refresh()
    End Sub

#End Region
End Class
End Namespace
