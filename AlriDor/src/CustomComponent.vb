''' <summary>
''' Reads and writes the Visible and Enabled properties of any component through reflection, so
''' unrelated component types all work. Each call looks the property up by name on the component's
''' runtime type. With no component, or no such property, the getters return False and the setters
''' do nothing. The fetched value is converted to Boolean when it is returned.
''' </summary>
Public Class CustomComponent
    Private mCpt As System.ComponentModel.Component
    Public Sub New()

    End Sub
    Public Sub New(ByVal Control As System.ComponentModel.Component)
        mCpt = Control
    End Sub
    Public Function GetVisible() As Boolean
        If mCpt Is Nothing Then Return False
        Dim propertyInfo = mCpt.GetType().GetProperty("Visible")
        If propertyInfo Is Nothing Then Return False Else Return propertyInfo.GetValue(mCpt)
    End Function

    Public Sub SetVisible(ByVal value As Boolean)
        If mCpt Is Nothing Then Return
        Dim propertyInfo = mCpt.GetType().GetProperty("Visible")

        If propertyInfo Is Nothing Then Return
        propertyInfo.SetValue(mCpt, value)
    End Sub
    Public Function GetEnabled() As Boolean
        If mCpt Is Nothing Then Return False
        Dim propertyInfo = mCpt.GetType().GetProperty("Enabled")

        If propertyInfo Is Nothing Then Return False
        Return propertyInfo.GetValue(mCpt)
    End Function

    Public Sub SetEnabled(ByVal value As Boolean)
        If mCpt Is Nothing Then Return
        Dim propertyInfo = mCpt.GetType().GetProperty("Enabled")

        If propertyInfo Is Nothing Then Return
        propertyInfo.SetValue(mCpt, value)
    End Sub
End Class
