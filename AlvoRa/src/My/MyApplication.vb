' Runs at application startup: shows a loading indicator, checks member login when the lock is not
' online, then builds the shared application object and main form. The login loop keeps showing
' dialogs until one succeeds, or deletes a file in the assembly's folder and leaves the handler.
' InitData fills MdlCommonDeclare.m_App and m_FrmMain for later code, and a False result or any
' exception cancels startup.
Imports System.IO
Imports DevControlEx
Imports LockClass

Namespace My

    Partial Friend Class MyApplication

        Protected Sub MyApplication_Startup(sender As Object, e As ApplicationServices.StartupEventArgs) Handles Me.Startup
            LoadingProgress.Start(Nothing)
            ' Login is checked only when IsOnLine returns False; otherwise startup goes straight
            ' to InitData.
            If Not WELSAVIOLockClass.IsOnLine() Then
                Dim loginResult As Tuple(Of Boolean, String) = MemberLoginClass.MemberLoginUnnecessary()
                If Not loginResult.Item1 Then
                    Do
                        Dim dialogResult As Tuple(Of Boolean, String)
                        If Not loginResult.Item2.Contains("") Then
                            Dim msgForm As New UserMsgFrm()
                            msgForm.ShowDialog()
                        Else
                            Try
                                ' Delete errors are swallowed so the handler still returns.
                                Dim licFile As String = Path.GetDirectoryName(Me.GetType().Assembly.Location) & ""
                                File.Delete(licFile)
                            Catch ex As Exception
                            End Try
                            Return
                        End If
                        ' loginResult is never reassigned, so each later pass tests the first
                        ' result's Item2 again.
                        dialogResult = MemberLoginClass.MemberLoginUnnecessaryDialog()
                        If dialogResult.Item1 Then
                            Exit Do
                        End If
                        If dialogResult.Item2.Contains("") Then
                            Try
                                Dim licFile As String = Path.GetDirectoryName(Me.GetType().Assembly.Location) & ""
                                File.Delete(licFile)
                            Catch ex As Exception
                            End Try
                            Return
                        End If
                    Loop
                End If
            End If
            ' Both a False result and an exception set e.Cancel, which ends the application before
            ' the main form opens.
            Try
                If Not InitData() Then
                    e.Cancel = True
                    Return
                End If
            Catch ex As Exception
                ' The indicator is closed here because the exception may come before InitData's
                ' own Close call.
                LoadingProgress.Close()
                MsgBox("", MsgBoxStyle.OkOnly, "")
                e.Cancel = True
                Return
            End Try
            LoadingProgress.Close()
        End Sub

        Private Function InitData() As Boolean
            Dim settingPath As String = Path.GetDirectoryName(Me.GetType().Assembly.Location) & ""
            Dim libPath As String = Path.GetDirectoryName(Me.GetType().Assembly.Location) & ""
            Dim appName As String = ""
            ' Create returning Nothing is the only way InitData returns False.
            MdlCommonDeclare.m_App = AlriDor.AIApplicationCreate.Create(settingPath, libPath, appName)
            If MdlCommonDeclare.m_App Is Nothing Then
                LoadingProgress.Close()
                Return False
            Else
                MdlCommonDeclare.m_App.DbM.ReadData(True)
                MdlCommonDeclare.m_FrmMain = My.Forms.frmFmMain
                MdlCommonDeclare.m_FrmMain.FrmFmMainUser = New frmFmMainUser()
                Dim floors As New List(Of RenraRio.FloorLevel)
                ' The floor manager always starts from an empty floor list.
                MdlCommonDeclare.m_App.DbM.FloorManager = New RenraRio.FloorManager(floors)
                RebarChange.InitClass.Init(MdlCommonDeclare.m_App.DbM.SystemPath, MdlCommonDeclare.m_App.DbM.ProjectPath, MdlCommonDeclare.m_App.DbM.ProjectName)
                ' Receives the same libPath that was given to Create.
                CxFmRevitLib.Init.Init(libPath)
                Return True
            End If
        End Function

    End Class

End Namespace
