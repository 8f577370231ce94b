' Holds plain settings for a recognition step. RecoLineArcParam carries switches, two corner
' points, an id set and a tag type. ResultRecoParam carries a single percentage value.
Imports MxDrawXLib
Imports BelneVia

Namespace CxFmLib
    ''' <summary>
    ''' 识别的参数。
    ''' </summary>
    Public Class RecoLineArcParam

        Public Property IsSplitCurve As Boolean
        Public Property MinPt As MxDrawPoint
        Public Property MaxPt As MxDrawPoint
        Public Property IdSet As CXObjIdSet
        ''' <summary>
        ''' IsGetClose starts False and IsGetHasLineWidth starts True; the other Boolean flags start
        ''' False.
        ''' </summary>
        Public Property IsGetClose As Boolean = False
        Public Property IsGetHasLineWidth As Boolean = True
        Public Property TaggedType As ETaggedType

        Public Property IsGetDataByColumnEage As Boolean

    End Class

    Public Class ResultRecoParam

        Public Property PoleInsectCurvePercentage As Double

    End Class

End Namespace
