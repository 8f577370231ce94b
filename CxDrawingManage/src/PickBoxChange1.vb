''' <summary>
''' A callback that receives a Collection, a list of polyline handle strings and the Integer selNum.
''' </summary>
Interface PickBoxChange1
    Sub PickBoxChange(ByVal pickBox As Collection, ByVal listPolylineHandle As List(Of String), ByVal selNum As Integer)

End Interface
