Imports CxFmLib

' Rebar texts of a beam read by CustomRebarFun.matchRebarValue, in a session of 006 on a project
' folder the test makes, with the program's files of 007 beside it.
Public Class RebarTextTests

    Private Shared ReadOnly RunTimeFiles As String() = {"SysData.pre", "DefaultProjectDefault.pre", "config.cxbase", "config.cxlib", "config.cdb", "db.xml", "DbData\Rebar.xml", "CacheFiles\Template.mxg", "Template\共享参数.xml"}

    Public Shared Function OpenSession(name As String) As AlriDor.AIApplication
        Dim root = Path.Combine(Path.GetTempPath(), "t008_" & Guid.NewGuid().ToString("N"))
        Dim sysDir = Path.Combine(root, "sys") & Path.DirectorySeparatorChar
        Dim projDir = Path.Combine(root, "proj") & Path.DirectorySeparatorChar
        Directory.CreateDirectory(projDir)
        Dim here = Path.GetDirectoryName(GetType(RebarTextTests).Assembly.Location)
        For Each f In RunTimeFiles
            Dim rel = f.Replace("\"c, Path.DirectorySeparatorChar)
            Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(sysDir, rel)))
            File.Copy(Path.Combine(here, rel), Path.Combine(sysDir, rel))
        Next
        Return AlriDor.AIApplicationCreate.Create(sysDir, projDir, name)
    End Function

    <Fact>
    Public Sub Stirrup_MatchesTheRulesPattern_AndAWrongTextIsRefused()
        Dim app = OpenSession("P1")
        Try
            Dim result As String = Nothing
            Assert.True(CustomRebarFun.matchRebarValue("箍筋", "Φ8@100/200(2) 加密", False, result))
            Assert.Equal("Φ8@100/200(2)", result)
            Assert.False(CustomRebarFun.matchRebarValue("箍筋", "8-100", False, result))
            Assert.Equal("", result)
        Finally
            app.DbM.CloseAll()
        End Try
    End Sub

    ' A text with X that fails the pattern gets a second try with Φ put before it.
    <Fact>
    Public Sub TieBar_WithoutItsGradeSign_IsMatchedOnTheSecondTry()
        Dim app = OpenSession("P2")
        Try
            Dim result As String = Nothing
            Assert.True(CustomRebarFun.matchRebarValue("砼墙拉筋", "6@600*600", False, result))
            Assert.Equal("Φ6@600X600", result)
        Finally
            app.DbM.CloseAll()
        End Try
    End Sub
End Class
