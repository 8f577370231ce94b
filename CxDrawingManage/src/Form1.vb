Imports AxMxDrawXLib

''' <summary>
''' The outside screen the drawing export works through: a CAD control of its own, off the main
''' one. SetDwg takes a drawing file just written for one frame, with the frame's corners, opens
''' it, sets its view to the frame and saves it again, so the file opens showing its frame.
''' Close ends it; it is never shown.
''' </summary>
Public Class Form1
    Inherits Form

    Private ReadOnly mCadObj As New AxMxDrawX

    Public Sub New()
        Me.Text = "外分屏"
        Me.ShowInTaskbar = False
        mCadObj.Dock = DockStyle.Fill
        Me.Controls.Add(mCadObj)
    End Sub

    ''' <summary>
    ''' dwg: the frame's lower-left x and y, upper-right x and y, and the path of its file. A file
    ''' that is missing or can't be read is left as it is.
    ''' </summary>
    Public Sub SetDwg(dwg As Tuple(Of Double, Double, Double, Double, String))
        If dwg Is Nothing OrElse Not IO.File.Exists(dwg.Item5) Then Return
        If Not mCadObj.OpenDwgFile(dwg.Item5) Then Return
        mCadObj.ZoomWindow(dwg.Item1, dwg.Item2, dwg.Item3, dwg.Item4)
        mCadObj.SaveDwgFile(dwg.Item5)
    End Sub
End Class
