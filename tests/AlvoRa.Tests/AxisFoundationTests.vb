Imports System.Windows.Forms
Imports AlvoRa

' The axis grid of floor 1 recognised from the main window, as a user picks its samples in the
' axis window.
Public Class AxisFoundationTests

    ''' <summary>Runs click while a timer answers each message box it opens with its default button; returns their texts.</summary>
    Private Shared Function AnswerMessages(click As Action) As List(Of String)
        Dim texts As New List(Of String)
        Dim answered As New HashSet(Of Form)
        Using timer As New Timer With {.Interval = 100}
            AddHandler timer.Tick,
                Sub()
                    For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Modal AndAlso answered.Add(x)).ToList()
                        Dim text = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                        texts.Add(If(text Is Nothing, f.Text, CStr(text.GetValue(f))))
                        f.BeginInvoke(New Action(AddressOf CType(f.AcceptButton, Button).PerformClick))
                    Next
                End Sub
            timer.Start()
            click()
        End Using
        Return texts
    End Function

    Private Shared Function FindButton(f As Form, name As String) As Button
        Return CType(f.Controls.Find(name, True).Single(), Button)
    End Function

    <Fact>
    Public Sub AxisButton_PickByLayer_RecognisesTheGridFromItsSamples()
        Dim frm = MainWindowTests.OpenMainWindow()
        Try
            MainWindowTests.AddRegion("轴网")
            ' A 3 x 3 grid 6000 apart, its axes circled and labelled 1-3 on top and A-C on the left.
            Dim cad = m_App.CptCadObj
            For i = 0 To 2
                cad.LayerName = "AXIS"
                cad.DrawLine(i * 6000, -1000, i * 6000, 13000)
                cad.DrawLine(-1000, i * 6000, 13000, i * 6000)
                cad.LayerName = "AXIS_TEXT"
                cad.DrawCircle(i * 6000, 13400, 400)
                cad.DrawText(i * 6000 - 80, 13250, CStr(i + 1), 300, 0, 0, 0)
                cad.DrawCircle(-1400, i * 6000, 400)
                cad.DrawText(-1480, i * 6000 - 150, ChrW(AscW("A"c) + i), 300, 0, 0, 0)
            Next
            m_App.DbM.RefreshLayerManage()

            frm.BtnSupplementDrawAxis.PerformClick()
            Dim axisForm = Application.OpenForms.OfType(Of CxFmLib.PickAxisForm)().Single()
            ' Pick by layer: one label bubble, then one axis line; Enter ends each pick.
            cad.SendStringToExecute("0,13800" & vbLf & vbLf)
            FindButton(axisForm, "SpbPick1").PerformClick()
            cad.SendStringToExecute("3000,0" & vbLf & vbLf)
            FindButton(axisForm, "SpbPick2").PerformClick()
            Dim messages = AnswerMessages(AddressOf FindButton(axisForm, "SpbRecoAll").PerformClick)

            Assert.Equal({"是否覆盖相同轴网？"}, messages)
            Dim axes = RenraRio.AxisManager.CreateAxisManager(cad).GetListAxisInstance()
            Dim drawn = axes.Select(Function(a) a.DisPlayName & ":" & Line(a.GetEntity())).OrderBy(Function(s) s)
            Assert.Equal({"1:0,-1000-0,13400", "2:6000,-1000-6000,13400", "3:12000,-1000-12000,13400",
                          "A:-1400,0-13000,0", "B:-1400,6000-13000,6000", "C:-1400,12000-13000,12000"}, drawn)
        Finally
            frm.Dispose()
        End Try
    End Sub

    ''' <summary>The axis entity's two points as DrawXInstance.DrawAxis writes them, "x1,y1-x2,y2".</summary>
    Private Shared Function Line(e As MxDrawXLib.MxDrawEntity) As String
        Dim c = CType(e, MxDrawXLib.MxDrawCustomEntity)
        Dim p1 = c.GetPoint("ptVertex1")
        Dim p2 = c.GetPoint("ptVertex2")
        Return String.Format("{0:0},{1:0}-{2:0},{3:0}", p1.x, p1.y, p2.x, p2.y)
    End Function

End Class
