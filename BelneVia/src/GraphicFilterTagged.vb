' Reads and writes an integer tag stored at index 0 of an entity's extended data under an
' application name. The writers mark single entities or lists of object ids, and IsTagged and
' GetTaggedValue read the mark back. The two search functions pass the tag value to GraphicFilter,
' one limited to a screen window of visible entities and one across the drawing.
Imports System.Math
Imports RaldaZa.MxBase.MxGraphic
Imports MxDrawXLib
Imports AxMxDrawXLib

''' <summary>  被标记的图元过滤器 </summary>
Public Class GraphicFilterTagged
    Shared Function GetVisibleTagged(minPt As MxDrawPoint,
                                    maxPt As MxDrawPoint,
                                    xAppName As String,
                                    tagType As ETaggedType,
                                    Optional layer As String = Nothing,
                                    Optional entityType As String = Nothing) As List(Of MxDrawEntity)
        Dim tagValue As Integer
        ' ETaggedType.None leaves tagValue at 0 before it is passed to the filter.
        If tagType <> ETaggedType.None Then
            tagValue = tagType
        End If
        ' Only entities inside the minPt to maxPt window that are visible on screen are
        ' considered.
        Return GraphicFilter.GetEntityOfXData(minPt, maxPt, xAppName, tagValue, layer, entityType, RaldaZa.MxBase.MxFilterStyle.VisibleOnScreen)

    End Function


    Shared Sub SetTagged(pEnt As MxDrawEntity, xAppName As String, tagType As ETaggedType)
        ' The tag is written as a long at index 0 under xAppName, which replaces any earlier tag
        ' at that position.
        pEnt.SetxDataLong(xAppName, 0, tagType)
    End Sub

    ''' <summary> Tags under the text-recognition tag name, XDataAppName.TaggedTypeName. </summary>
    Shared Sub SetTagged(pEnt As MxDrawEntity, tagType As ETaggedType)
        SetTagged(pEnt, XDataAppName.TaggedTypeName, tagType)
    End Sub

    Public Shared Function GetTaggedValue(pEnt As MxDrawEntity, xAppName As String) As ETaggedType
        Dim tagValue = pEnt.GetxDataLong2(xAppName, 0)

        ' The stored long is converted implicitly to ETaggedType, so an unexpected number is
        ' returned as-is.
        Return tagValue
    End Function


    Public Shared Sub SetTagged(cadObj As AxMxDrawX, xAppName As String, tagType As ETaggedType, ilst As IList(Of Long))

        For Each id In ilst
            ' Ids that do not resolve to an entity are skipped silently, so a mixed list still
            ' tags the valid ones.
            Dim pEnt = TryCast(cadObj.ObjectIdToObject(id), MxDrawXLib.MxDrawEntity)
            If pEnt Is Nothing Then
                Continue For
            End If
            SetTagged(pEnt, xAppName, tagType)
        Next

    End Sub
    ''' <summary>  获取被标记的属于该应用程序的图元集合 </summary>
    ''' <param name="layer"> if not specified,anywhere will be checked </param>
    ''' <param name="entityType"> if not specified,any type of entity will be counted </param>
    Shared Function GetTaggedData(xAppName As String, tagType As ETaggedType, Optional layer As String = Nothing, Optional entityType As String = Nothing) As List(Of MxDrawEntity)
        Dim tagValue As Integer
        If tagType <> ETaggedType.None Then
            tagValue = tagType
        End If
        ' Same tag handling as GetVisibleTagged, but with no window or visibility limit.
        Return GraphicFilter.GetEntityOfXData(xAppName, tagValue, layer, entityType)

    End Function
    Public Shared Function IsTagged(pEnt As MxDrawEntity, xAppName As String, tagType As ETaggedType) As Boolean
        Dim val = pEnt.GetxDataLong2(xAppName, 0)
        ' True only when the stored value equals the requested tag exactly.
        Return CBool(val = tagType)
    End Function
End Class
