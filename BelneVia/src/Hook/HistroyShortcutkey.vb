' Records the last few key presses so shortcuts can be read back as text. Each Info holds a key,
' the milliseconds since the previous press and a display name fixed at construction. The list
' resets after a pause over 1000 ms and keeps up to three entries, which the Conbine methods join
' into text such as Ctrl+5.
Imports System.Diagnostics
Imports System.Windows.Forms
Namespace Hook
Public Structure Info
        Sub New(ByVal pSeconds As Long, ByVal pKey As Keys)
            Seconds = pSeconds
            Keys = pKey
            ' Keys must already be set here, because the name is built from it.
            KeyString = getstring()
        End Sub
        Public Seconds As Long
        Public Keys As Keys
        Public ReadOnly KeyString As String
        ''' <summary>
        ''' ControlKey or LControlKey becomes Ctrl, and any Shift key becomes Shift. D0 to D9 and
        ''' NumPad0 to NumPad9 become the bare digit, so D5 or NumPad5 give 5. Other names such as
        ''' Delete keep their Keys text.
        ''' </summary>
        Private Function GetString() As String
            Dim mKeys = Keys.ToString()
            If mKeys.Contains("Control") Then
                mKeys = "Ctrl"
            End If
            If mKeys.Contains("Shift") Then
                mKeys = "Shift"
            End If

            If mKeys <> "D" AndAlso (mKeys.Contains("D") OrElse mKeys.Contains("NumPad")) Then
                For i = 0 To 9
                    If mKeys.Contains(i) Then
                        mKeys = i
                        Exit For
                    End If
                Next
            End If
            Return mKeys
        End Function
    End Structure
    Public Class HistroyShortcutkey
        Friend Stopwatch As New Stopwatch
        Private mListInfo As New List(Of Info)
        Public Function AddKeys(pInfo As Info) As Boolean
            ' Seconds holds milliseconds, and a gap over 1000 ms starts a new sequence.
            If pInfo.Seconds > 1000 Then
                mListInfo.Clear()
            End If
            If mListInfo.Count = 0 Then
                mListInfo.Add(pInfo)
                Return True
            End If

            Dim LastInfo = mListInfo(mListInfo.Count - 1)
            ' The same key again within 400 ms replaces the last entry and returns False, so a
            ' held key counts once; for example A, B, then B after 100 ms leaves A, B.
            If LastInfo.Keys = pInfo.Keys Then

                If pInfo.Seconds < 400 Then
                    mListInfo(mListInfo.Count - 1) = pInfo
                    Return False
                End If
            End If
            ' At three entries the oldest is dropped, so A, B, C followed by D gives B, C, D.
            If mListInfo.Count = 3 Then
                mListInfo.RemoveAt(0)
            End If
            mListInfo.Add(pInfo)
            Return True
        End Function
        Public Function GetLongPressConbine() As String
            ' Call only when IsNull is False. Exactly one of Ctrl, Shift or Alt must be held:
            ' combinations match no case and give Nothing, and so does the held modifier being the
            ' last key itself.
            Dim mlastkey = mListInfo(mListInfo.Count - 1).KeyString
            Dim mDownKeyBoard As String = Nothing
            Select Case Control.ModifierKeys
                Case Keys.Control
                    mDownKeyBoard = "Ctrl"
                Case Keys.Shift
                    mDownKeyBoard = "Shift"

                Case Keys.Alt
                    mDownKeyBoard = "Alt"
            End Select
            If mDownKeyBoard Is Nothing Then
                Return Nothing
            End If
            If mDownKeyBoard = mlastkey Then
                Return Nothing
            End If
            Return mDownKeyBoard + "+" + mlastkey

        End Function

        Public Function GetContinueConbine() As String
            Dim mKeys As String = Nothing
            ' Joins all entries with +, so Ctrl, K, 5 gives Ctrl+K+5; an empty history gives
            ' Nothing.
            For Each mKey In mListInfo
                Dim mKeyString = mKey.KeyString
                If mKeys Is Nothing Then
                    mKeys = If(mKeyString, "")
                Else
                    mKeys = mKeys + "+" + mKeyString
                End If
            Next

            Return mKeys

        End Function
        Public ReadOnly Property IsNull() As Boolean
            Get
                Return mListInfo.Count = 0
            End Get
        End Property

    End Class
End Namespace
