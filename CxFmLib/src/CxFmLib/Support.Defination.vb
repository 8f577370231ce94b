' Holds a set of supports keyed by Id, one of which is current, plus an optional filter of support
' type names. AddSupport fills the set. The type checks and the handle lookup read the current
' support. IsSameSupport compares two sets and can move both current ids onto a shared key. The
' filter changes what IsNothing and IsSameSupport see, and Clear keeps the filter.
Imports MxDrawXLib
Imports CxFmToolDM
Imports CxFmLib.BeamInfo
Imports RaldaZa.MxBase.MxMath

Namespace CxFmLib
    Public Class Support
        Dim ListAngle As New List(Of Double)
        ''' <summary>
        ''' Keyed by SupportBase.Id. For SupportBeam that is the girder span's Id, so two sets that
        ''' hold the same span share a key.
        ''' </summary>
        Private mDicSupportBase As New Dictionary(Of Long, SupportBase)
        ''' <summary>
        ''' Key of the current support. The type checks index the dictionary with it, so it has to
        ''' be a key whenever the set is not empty.
        ''' </summary>
        Private mCurrentSupportId As Long
        Private mFilterType As New HashSet(Of String)
        Public Sub AddSupport(pSupport As SupportBase)
            ' A repeated Id is ignored, so the first instance added for an Id is the one kept.
            If mDicSupportBase.ContainsKey(pSupport.Id) Then Return
            mDicSupportBase.Add(pSupport.Id, pSupport)
            ' Only a support added while no current id is set becomes current; later additions
            ' leave it unchanged.
            If mCurrentSupportId = 0 Then
                mCurrentSupportId = pSupport.Id
            End If
        End Sub
        Public Sub AddSupport(iAgs As IEnumerable(Of SupportBase))
            For Each v In iAgs
                AddSupport(v)
            Next
        End Sub
        ''' <summary>
        ''' 设置支座过滤条件
        ''' </summary>
        ''' <param name="arrSupportType"></param>
        Public Sub SetFilterSuport(ParamArray arrSupportType() As Type)
            ' Only an explicit Nothing clears the filter. A call with no arguments passes an empty
            ' array and changes nothing, and otherwise names accumulate across calls.
            If arrSupportType Is Nothing Then
                mFilterType.Clear()
            Else
                For Each type In arrSupportType
                    mFilterType.Add(type.FullName)
                Next
            End If
        End Sub
        ''' <summary>
        ''' 
        ''' 当不为空时，判断countid是否相同，增不看支座类型，了类型则类型相同才比较countid
        ''' </summary>
        ''' <param name="pSupport"></param>
        ''' <returns></returns>
        Public Function IsSameSupport(pSupport As Support, Optional ByRef isSetCurId As Boolean = False) As Boolean
            If pSupport.IsNothing OrElse IsNothing Then
                Return False
            End If
            ' With a filter, only this set's supports of a filtered type are tried, each looked up
            ' by key in the other set; the other set's filter is not used.
            If mFilterType.Count <> 0 Then
                For Each kv In mDicSupportBase
                    If Not mFilterType.Contains(kv.Value.GetType.FullName) Then
                        Continue For
                    End If
                    If pSupport.mDicSupportBase.ContainsKey(kv.Key) Then
                        If isSetCurId Then
                            Me.mCurrentSupportId = kv.Key
                            pSupport.mCurrentSupportId = kv.Key
                        End If
                        Return True
                    End If
                Next
            Else
                ' Equal current ids match at once with neither changed. Otherwise any shared key
                ' matches: keys {5, 9} against {9, 12} match on 9, and with isSetCurId both
                ' current ids become 9.
                If mCurrentSupportId = pSupport.mCurrentSupportId Then Return True
                For Each kv In mDicSupportBase
                    If pSupport.mDicSupportBase.ContainsKey(kv.Key) Then
                        If isSetCurId Then
                            Me.mCurrentSupportId = kv.Key
                            pSupport.mCurrentSupportId = kv.Key
                        End If
                        Return True
                    End If
                Next
            End If
            Return False
        End Function
        Public ReadOnly Property IsNothing() As Boolean
            Get
                ' With a filter, the set counts as empty unless some support's type is in the
                ' filter.
                If mFilterType.Count = 0 Then
                    Return mDicSupportBase.Count = 0
                End If
                For Each v In mDicSupportBase.Values
                    If mFilterType.Contains(v.GetType.FullName) Then
                        Return False
                    End If
                Next
                Return True
            End Get
        End Property
        ''' <returns>如果为nothing，则为空</returns>
        Public Function GetCrossInstanceHandle() As String
            If mDicSupportBase.ContainsKey(mCurrentSupportId) Then
                Return mDicSupportBase.Item(mCurrentSupportId).InstanceHandle
            End If
            Return Nothing
        End Function
        Public Function GetBeamSupport() As SupportBeam
            If Me.IsNothing Then
                Return Nothing
            End If
            ' This tests the current support, not a filtered one, so the filter does not decide
            ' which support is checked.
            Dim pSupport = mDicSupportBase.Item(mCurrentSupportId)
            If TypeOf (pSupport) Is SupportBeam Then
                Return DirectCast(pSupport, SupportBeam)
            End If
            Return Nothing
        End Function
        ''' <summary>
        ''' 交叉支座集合
        ''' </summary>
        ''' <returns></returns>
        Public Function GetCrossId() As Long
            Return mCurrentSupportId
        End Function
        ''' <summary>
        ''' 是否是承台梁
        ''' </summary>
        ''' <param name="width"></param>
        ''' <param name="height"></param>
        ''' <returns></returns>
        Public Function IsBeamSupport(width As Integer, height As Integer) As Boolean
            Dim pBeamSupport = GetBeamSupport()
            If pBeamSupport Is Nothing Then
                Return False
            End If
            Dim pDim = pBeamSupport.GriderSpan.BeamDim
            '小于承台梁的支座不算做承台梁支座 20211214
            '是梁的时候，梁要单边判断 20211216
            If pDim.Width > width OrElse pDim.Height > height Then
                Return True
            End If
            Return False
        End Function
        ''' <summary>
        ''' 是否是柱支座
        ''' </summary>
        ''' <returns></returns>
        Public Function IsColumnSupport() As Boolean
            If Me.IsNothing Then Return False
            Dim pSupport = mDicSupportBase.Item(mCurrentSupportId)
            If TypeOf (pSupport) Is SupportColumn Then
                Return True
            End If
            Return False
        End Function
        ''' <summary>
        ''' 是否是剪力墙支座
        ''' </summary>
        ''' <returns></returns>
        Public Function IsCoreWallSupport() As Boolean
            If Me.IsNothing Then Return False
            Dim pSupport = mDicSupportBase.Item(mCurrentSupportId)
            If TypeOf (pSupport) Is SupportCoreWall Then
                Return True
            End If
            Return False
        End Function
        Public Sub Clear()
            ' mFilterType is left untouched, so an earlier filter still applies after Clear.
            mDicSupportBase.Clear()
            mCurrentSupportId = 0
        End Sub
        Public Sub AddAngle(pang As Double)
            ListAngle.Add(pang)
        End Sub
    End Class
End Namespace
