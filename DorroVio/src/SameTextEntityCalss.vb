Imports System.Collections.Generic
Imports MxDrawXLib
Public Class SameTextEntityCalss
	Private mDic As Dictionary(Of String, MxDrawText)
	Sub New()
		mDic = New Dictionary(Of String, MxDrawText)
	End Sub
	Public Function AddText(ByVal pText As MxDrawText) As Boolean
		' The key joins the rounded X and Y with a comma, e.g. (10.4, 20.6) gives "10,21".
		' Math.Round rounds halves to even.
		Dim key As String = CStr(Math.Round(pText.Position.x)) + "," + CStr(Math.Round(pText.Position.y))
		' Only the first text at a key is kept; a repeat returns False and leaves the dictionary
		' unchanged.
		If mDic.ContainsKey(key) Then
			Return False
		Else
			mDic.Add(key, pText)
			Return True
		End If
	End Function
	Public Function AddText(ByVal pText As MxDrawText, ByRef sameTextHandle As String) As Boolean
		Dim key As String = CStr(Math.Round(pText.Position.x)) + "," + CStr(Math.Round(pText.Position.y))
		If mDic.ContainsKey(key) Then
			' On a repeat, sameTextHandle gets the handle of the text stored first.
			sameTextHandle = mDic(key).handle
			Return False
		Else
			mDic.Add(key, pText)
			Return True
		End If
	End Function
End Class
