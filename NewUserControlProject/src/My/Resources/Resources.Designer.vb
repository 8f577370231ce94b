Option Strict On
Option Explicit On

Imports System

Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "16.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Partial Public Module Resources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("NewUserControlProject.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        Public ReadOnly Property Image1() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("1", resourceCulture)
                Return CType(obj, Global.System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property Image1Small() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("1_s", resourceCulture)
                Return CType(obj, Global.System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property Image101() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("101", resourceCulture)
                Return CType(obj, Global.System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property Image101Small() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("101_s", resourceCulture)
                Return CType(obj, Global.System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property Image102() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("102", resourceCulture)
                Return CType(obj, Global.System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property Image102Small() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("102_s", resourceCulture)
                Return CType(obj, Global.System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property Image103() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("103", resourceCulture)
                Return CType(obj, Global.System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property Image103Small() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("103_s", resourceCulture)
                Return CType(obj, Global.System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property Image104() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("104", resourceCulture)
                Return CType(obj, Global.System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property Image104Small() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("104_s", resourceCulture)
                Return CType(obj, Global.System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property Image105() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("105", resourceCulture)
                Return CType(obj, Global.System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property Image105Small() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("105_s", resourceCulture)
                Return CType(obj, Global.System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property Image106() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("106", resourceCulture)
                Return CType(obj, Global.System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property Image106Small() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("106_s", resourceCulture)
                Return CType(obj, Global.System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property Image107() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("107", resourceCulture)
                Return CType(obj, Global.System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property Image107Small() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("107_s", resourceCulture)
                Return CType(obj, Global.System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property Image108() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("108", resourceCulture)
                Return CType(obj, Global.System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property Image108Small() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("108_s", resourceCulture)
                Return CType(obj, Global.System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property Image109() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("109", resourceCulture)
                Return CType(obj, Global.System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property Image109Small() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("109_s", resourceCulture)
                Return CType(obj, Global.System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property _10钢筋流程() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("10钢筋流程", resourceCulture)
                Return CType(obj, Global.System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property Image11() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("11", resourceCulture)
                Return CType(obj, Global.System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property Image11Small() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("11_s", resourceCulture)
                Return CType(obj, Global.System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property Image110() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("110", resourceCulture)
                Return CType(obj, Global.System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property Image110Small() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("110_s", resourceCulture)
                Return CType(obj, Global.System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property Image111() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("111", resourceCulture)
                Return CType(obj, Global.System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property Image111Small() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("111_s", resourceCulture)
                Return CType(obj, Global.System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property Image112() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("112", resourceCulture)
                Return CType(obj, Global.System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property Image112Small() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("112_s", resourceCulture)
                Return CType(obj, Global.System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property Image113() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("113", resourceCulture)
                Return CType(obj, Global.System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property Image113Small() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("113_s", resourceCulture)
                Return CType(obj, Global.System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property Image114() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("114", resourceCulture)
                Return CType(obj, Global.System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property Image114Small() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("114_s", resourceCulture)
                Return CType(obj, Global.System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property Image115() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("115", resourceCulture)
                Return CType(obj, Global.System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property Image115Small() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("115_s", resourceCulture)
                Return CType(obj, Global.System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property Image116() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("116", resourceCulture)
                Return CType(obj, Global.System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property Image116Small() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("116_s", resourceCulture)
                Return CType(obj, Global.System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property Image117() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("117", resourceCulture)
                Return CType(obj, Global.System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property Image117Small() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("117_s", resourceCulture)
                Return CType(obj, Global.System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property Image118() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("118", resourceCulture)
                Return CType(obj, Global.System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property Image118Small() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("118_s", resourceCulture)
                Return CType(obj, Global.System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property Image119() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("119", resourceCulture)
                Return CType(obj, Global.System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property Image119Small() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("119_s", resourceCulture)
                Return CType(obj, Global.System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property _11钢筋流程() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("11钢筋流程", resourceCulture)
                Return CType(obj, Global.System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property Image12() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("12", resourceCulture)
                Return CType(obj, Global.System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property Image12Small() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("12_s", resourceCulture)
                Return CType(obj, Global.System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property Image120() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("120", resourceCulture)
                Return CType(obj, Global.System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property Image120Small() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("120_s", resourceCulture)
                Return CType(obj, Global.System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property Image121() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("121", resourceCulture)
                Return CType(obj, Global.System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property Image121Small() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("121_s", resourceCulture)
                Return CType(obj, Global.System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property Image122() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("122", resourceCulture)
                Return CType(obj, Global.System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property Image122Small() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("122_s", resourceCulture)
                Return CType(obj, Global.System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property Image123() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("123", resourceCulture)
                Return CType(obj, Global.System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property Image123Small() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("123_s", resourceCulture)
                Return CType(obj, Global.System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property Image124() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("124", resourceCulture)
                Return CType(obj, Global.System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property Image124Small() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("124_s", resourceCulture)
                Return CType(obj, Global.System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property Image125() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("125", resourceCulture)
                Return CType(obj, Global.System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property Image125Small() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("125_s", resourceCulture)
                Return CType(obj, Global.System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property Image126() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("126", resourceCulture)
                Return CType(obj, Global.System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property Image126Small() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("126_s", resourceCulture)
                Return CType(obj, Global.System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property Image127() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("127", resourceCulture)
                Return CType(obj, Global.System.Drawing.Bitmap)
            End Get
        End Property
        
    End Module
End Namespace
