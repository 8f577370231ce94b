''' <summary>
''' 扩展GDI+的画笔
''' </summary>
''' <remarks></remarks>
Public Class ExtGraphics
    ''' <summary>
    ''' GDI+画笔
    ''' </summary>
    ''' <remarks></remarks>
    Public g As Graphics
    ''' <summary>
    ''' False means no bounds are recorded yet, so the next AddXY seeds MinX..MaxY from that point
    ''' instead of widening them.
    ''' </summary>
    Public HaveEdit As Boolean = False
    ''' <summary>
    ''' 最小的X
    ''' </summary>
    ''' <remarks></remarks>
    Public MinX As Integer
    ''' <summary>
    ''' 最小的Y
    ''' </summary>
    ''' <remarks></remarks>
    Public MinY As Integer
    ''' <summary>
    ''' 最大的X
    ''' </summary>
    ''' <remarks></remarks>
    Public MaxX As Integer
    ''' <summary>
    ''' 最大的Y
    ''' </summary>
    ''' <remarks></remarks>
    Public MaxY As Integer

    ''' <summary>
    ''' 重设有效范围
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ResetClip()
        ' Only clears the flag. The old bounds stay in the fields until the next draw call
        ' overwrites them, so reading them right after a reset returns the previous box.
        HaveEdit = False
    End Sub

    ''' <summary>
    ''' Grows the accumulated box to include the point. Every Draw method feeds the box through
    ''' here.
    ''' </summary>
    Private Sub AddXY(ByVal x As Integer, ByVal y As Integer)
        If HaveEdit Then
            MinX = Math.Min(MinX, x)
            MinY = Math.Min(MinY, y)
            MaxX = Math.Max(MaxX, x)
            MaxY = Math.Max(MaxY, y)
        Else
            MinX = x
            MinY = y
            MaxX = x
            MaxY = y
            HaveEdit = True
        End If
    End Sub

    Private Sub AddXY(ByVal x As Single, ByVal y As Single)
        ' Adds 1 before rounding, so float coordinates lean toward the larger side: 4.3 becomes 5
        ' and 4.6 becomes 6. PointF and all Single overloads take this path, while Point and
        ' Integer overloads record values unshifted.
        AddXY(CInt(x + 1), CInt(y + 1))
    End Sub

    ''' <summary>
    ''' 加入计算
    ''' </summary>
    ''' <param name="pt"></param>
    ''' <remarks></remarks>
    Private Sub AddXY(ByVal pt As Point)
        AddXY(pt.X, pt.Y)
    End Sub

    ''' <summary>
    ''' 加入计算
    ''' </summary>
    ''' <param name="pt"></param>
    ''' <remarks></remarks>
    Private Sub AddXY(ByVal pt As PointF)
        AddXY(pt.X, pt.Y)
    End Sub

    ''' <summary>
    ''' Every Draw method draws with g first and records bounds afterwards, so a call that throws
    ''' leaves the box unchanged. Only geometric corners or vertices are recorded; pen width is not
    ''' added.
    ''' </summary>
    Public Sub DrawLine(ByVal pen As Pen, ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer)
        g.DrawLine(pen, x1, y1, x2, y2)
        AddXY(x1, y1)
        AddXY(x2, y2)
    End Sub

    Public Sub DrawLine(ByVal pen As Pen, ByVal x1 As Single, ByVal y1 As Single, ByVal x2 As Single, ByVal y2 As Single)
        g.DrawLine(pen, x1, y1, x2, y2)
        AddXY(x1, y1)
        AddXY(x2, y2)
    End Sub

    Public Sub DrawLine(ByVal pen As Pen, ByVal pt1 As Point, ByVal pt2 As Point)
        g.DrawLine(pen, pt1, pt2)
        AddXY(pt1)
        AddXY(pt2)
    End Sub

    Public Sub DrawLine(ByVal pen As Pen, ByVal pt1 As PointF, ByVal pt2 As PointF)
        g.DrawLine(pen, pt1, pt2)
        AddXY(pt1)
        AddXY(pt2)
    End Sub

    ''' <summary>
    ''' Records the whole bounding rectangle of the ellipse, not just the swept part. The box can
    ''' therefore be larger than the drawn arc.
    ''' </summary>
    Public Sub DrawArc(ByVal pen As Pen, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer, ByVal startAngle As Integer, ByVal sweepAngle As Integer)
        g.DrawArc(pen, x, y, width, height, startAngle, sweepAngle)
        AddXY(x, y)
        AddXY(x + width, y + height)
    End Sub

    Public Sub DrawArc(ByVal pen As Pen, ByVal x As Single, ByVal y As Single, ByVal width As Single, ByVal height As Single, ByVal startAngle As Single, ByVal sweepAngle As Single)
        g.DrawArc(pen, x, y, width, height, startAngle, sweepAngle)
        AddXY(x, y)
        AddXY(x + width, y + height)
    End Sub

    ''' <summary>
    ''' Rectangle.Right and Bottom are X+Width and Y+Height, so these overloads record the same
    ''' corners as the x/y/width/height ones.
    ''' </summary>
    Public Sub DrawArc(ByVal pen As Pen, ByVal rect As Rectangle, ByVal startAngle As Single, ByVal sweepAngle As Single)
        g.DrawArc(pen, rect, startAngle, sweepAngle)
        AddXY(rect.X, rect.Y)
        AddXY(rect.Right, rect.Bottom)
    End Sub

    Public Sub DrawArc(ByVal pen As Pen, ByVal rect As RectangleF, ByVal startAngle As Single, ByVal sweepAngle As Single)
        g.DrawArc(pen, rect, startAngle, sweepAngle)
        AddXY(rect.X, rect.Y)
        AddXY(rect.Right, rect.Bottom)
    End Sub

    ''' <summary>
    ''' Because AddXY keeps mins and maxes, a negative width or height still gives a correctly
    ''' ordered box.
    ''' </summary>
    Public Sub DrawEllipse(ByVal pen As Pen, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer)
        g.DrawEllipse(pen, x, y, width, height)
        AddXY(x, y)
        AddXY(x + width, y + height)
    End Sub

    Public Sub DrawEllipse(ByVal pen As Pen, ByVal x As Single, ByVal y As Single, ByVal width As Single, ByVal height As Single)
        g.DrawEllipse(pen, x, y, width, height)
        AddXY(x, y)
        AddXY(x + width, y + height)
    End Sub

    Public Sub DrawEllipse(ByVal pen As Pen, ByVal rect As Rectangle)
        g.DrawEllipse(pen, rect)
        AddXY(rect.X, rect.Y)
        AddXY(rect.Right, rect.Bottom)
    End Sub

    Public Sub DrawEllipse(ByVal pen As Pen, ByVal rect As RectangleF)
        g.DrawEllipse(pen, rect)
        AddXY(rect.X, rect.Y)
        AddXY(rect.Right, rect.Bottom)
    End Sub

    ''' <summary>
    ''' Every vertex is added, which covers the drawn path since each segment lies between its
    ''' endpoints.
    ''' </summary>
    Public Sub DrawLines(ByVal pen As Pen, ByVal points() As Point)
        g.DrawLines(pen, points)
        For i As Integer = 0 To points.Length - 1
            AddXY(points(i))
        Next i
    End Sub

    Public Sub DrawLines(ByVal pen As Pen, ByVal points() As PointF)
        g.DrawLines(pen, points)
        For i As Integer = 0 To points.Length - 1
            AddXY(points(i))
        Next i
    End Sub

    ''' <summary>
    ''' Uses the same vertex rule as DrawLines. The closing edge needs nothing extra because its
    ''' endpoints are already recorded.
    ''' </summary>
    Public Sub DrawPolygon(ByVal pen As Pen, ByVal points() As Point)
        g.DrawPolygon(pen, points)
        For i As Integer = 0 To points.Length - 1
            AddXY(points(i))
        Next i
    End Sub

    Public Sub DrawPolygon(ByVal pen As Pen, ByVal points() As PointF)
        g.DrawPolygon(pen, points)
        For i As Integer = 0 To points.Length - 1
            AddXY(points(i))
        Next i
    End Sub

    ''' <summary>
    ''' Records the top-left corner and the corner one width and height away.
    ''' </summary>
    Public Sub DrawRectangle(ByVal pen As Pen, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer)
        g.DrawRectangle(pen, x, y, width, height)
        AddXY(x, y)
        AddXY(x + width, y + height)
    End Sub

    Public Sub DrawRectangle(ByVal pen As Pen, ByVal x As Single, ByVal y As Single, ByVal width As Single, ByVal height As Single)
        g.DrawRectangle(pen, x, y, width, height)
        AddXY(x, y)
        AddXY(x + width, y + height)
    End Sub

    Public Sub DrawRectangle(ByVal pen As Pen, ByVal rect As Rectangle)
        g.DrawRectangle(pen, rect)
        AddXY(rect.X, rect.Y)
        AddXY(rect.Right, rect.Bottom)
    End Sub

    ''' <summary>
    ''' The text box is measured with GenericDefault from the origin and anchored at (x, y). Text 40
    ''' by 12 drawn at (10, 5) records (10, 5) to (50, 17), each plus the Single rounding shift.
    ''' </summary>
    Public Sub DrawString(ByVal s As String, ByVal font As System.Drawing.Font, ByVal brush As System.Drawing.Brush, ByVal x As Single, ByVal y As Single)
        g.DrawString(s, font, brush, x, y)
        Dim size As SizeF = g.MeasureString(s, font, New PointF(0, 0), StringFormat.GenericDefault)
        AddXY(x, y)
        AddXY(x + size.Width, y + size.Height)
    End Sub

    Public Sub DrawString(ByVal s As String, ByVal font As System.Drawing.Font, ByVal brush As System.Drawing.Brush, ByVal x As Single, ByVal y As Single, ByVal format As System.Drawing.StringFormat)
        ' The measurement ignores the supplied format, so alignment that moves text away from (x,
        ' y) is not reflected in the recorded box.
        g.DrawString(s, font, brush, x, y, format)
        Dim size As SizeF = g.MeasureString(s, font, New PointF(0, 0), StringFormat.GenericDefault)
        AddXY(x, y)
        AddXY(x + size.Width, y + size.Height)
    End Sub

    Public Sub DrawString(ByVal s As String, ByVal font As System.Drawing.Font, ByVal brush As System.Drawing.Brush, ByVal pt As PointF)
        g.DrawString(s, font, brush, pt)
        Dim size As SizeF = g.MeasureString(s, font, New PointF(0, 0), StringFormat.GenericDefault)
        AddXY(pt.X, pt.Y)
        AddXY(pt.X + size.Width, pt.Y + size.Height)
    End Sub

    Public Sub DrawString(ByVal s As String, ByVal font As System.Drawing.Font, ByVal brush As System.Drawing.Brush, ByVal pt As PointF, ByVal format As System.Drawing.StringFormat)
        g.DrawString(s, font, brush, pt, format)
        Dim size As SizeF = g.MeasureString(s, font, New PointF(0, 0), StringFormat.GenericDefault)
        AddXY(pt.X, pt.Y)
        AddXY(pt.X + size.Width, pt.Y + size.Height)
    End Sub

    Public Sub DrawString(ByVal s As String, ByVal font As System.Drawing.Font, ByVal brush As System.Drawing.Brush, ByVal layoutRectangle As RectangleF)
        ' Records the whole layout rectangle, however much of it the text actually fills.
        g.DrawString(s, font, brush, layoutRectangle)
        AddXY(layoutRectangle.X, layoutRectangle.Y)
        AddXY(layoutRectangle.Right, layoutRectangle.Bottom)
    End Sub

    Public Sub DrawString(ByVal s As String, ByVal font As System.Drawing.Font, ByVal brush As System.Drawing.Brush, ByVal layoutRectangle As RectangleF, ByVal format As System.Drawing.StringFormat)
        g.DrawString(s, font, brush, layoutRectangle, format)
        AddXY(layoutRectangle.X, layoutRectangle.Y)
        AddXY(layoutRectangle.Right, layoutRectangle.Bottom)
    End Sub

End Class
