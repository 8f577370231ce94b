Option Strict On
Option Explicit On

Imports System

Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    Partial Public Module Resources
        
        Public ReadOnly Property 帮助() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("帮助", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property 平法表格new() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("平法表格new", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property 平法输入1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("平法输入1", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property 平法输入new() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("平法输入new", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property 平齐工具() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("平齐工具", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property 序列1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("序列1", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property 序列10() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("序列10", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property 序列11() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("序列11", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property 序列12() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("序列12", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property 序列2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("序列2", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property 序列3() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("序列3", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property 序列4() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("序列4", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property 序列5() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("序列5", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property 序列6() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("序列6", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property 序列7() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("序列7", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property 序列8() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("序列8", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property 序列9() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("序列9", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property 应用同名称板() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("应用同名称板", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property 应用同名称板_t() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("应用同名称板_t", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property 底平板() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("底平板", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property 底板防水() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("底板防水", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property 底筋() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("底筋", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property 底筋_s() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("底筋_s", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property 底筋_t() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("底筋_t", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property 异形洞口形式一() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("异形洞口形式一", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property 异形洞口形式一s() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("异形洞口形式一_s", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property 异形洞口形式二() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("异形洞口形式二", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property 异形洞口形式二s() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("异形洞口形式二_s", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property 手动设置单梁() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("手动设置单梁", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property 手动避让1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("手动避让1", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property 批量加后缀名() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("批量加后缀名", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property 批量加后缀名_s() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("批量加后缀名_s", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property 批量工具() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("批量工具", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property 批量工具_s() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("批量工具_s", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property 批量改名() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("批量改名", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property 批量改名_s() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("批量改名_s", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property 授权() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("授权", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property 授权_s() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("授权_s", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property 放射筋() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("放射筋", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property 放射筋_s() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("放射筋_s", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property 放射筋_t() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("放射筋_t", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property 新增行() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("新增行", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property 新手指引() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("新手指引", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property 显示吊筋() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("显示吊筋", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property 显示吊筋_s() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("显示吊筋_s", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property 晨曦科技首页() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("晨曦科技首页", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property 智能布置() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("智能布置", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property 智能开洞1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("智能开洞1", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property 智能翻模() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("智能翻模", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property 智能避让1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("智能避让1", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property 更新数据() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("更新数据", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property 更新数据_s() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("更新数据_s", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property 板分割() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("板分割", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property 板分离() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("板分离", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property 板带布置() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("板带布置", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property 板带布置_s() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("板带布置_s", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property 板洞补强筋() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("板洞补强筋", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property 板洞补强筋_s() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("板洞补强筋_s", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property 板洞补强筋1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("板洞补强筋1", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property 板筋布置() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("板筋布置", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property 板筋布置_s() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("板筋布置_s", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Public ReadOnly Property 板筋布置1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("板筋布置1", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
