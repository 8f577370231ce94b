Namespace DB
''' <summary>
''' 柱平法识图参数
''' </summary>
<System.Xml.Serialization.XmlRoot("PoleSymbol")>
Public Class PoleSymbol
    ''' <summary>
    ''' 是否为圆柱
    ''' </summary>
    ''' <returns></returns>
    <System.Xml.Serialization.XmlAttribute("IsCirclePole")>
    <System.ComponentModel.DisplayName("是否为圆柱")>
    Public Property IsCirclePole As Boolean
    ''' <summary>
    ''' 名称
    ''' </summary>
    ''' <returns></returns>
    <System.Xml.Serialization.XmlAttribute("Name")>
    <System.ComponentModel.DisplayName("名称")>
    Public Property Name As String
    ''' <summary>
    ''' 楼层号
    ''' </summary>
    ''' <returns></returns>
    <System.Xml.Serialization.XmlAttribute("FloorNum")>
    <System.ComponentModel.DisplayName("楼层号")>
    Public Property FloorNum As String
    ''' <summary>
    ''' 截面尺寸
    ''' </summary>
    ''' <returns></returns>
    <System.Xml.Serialization.XmlAttribute("SectionSize")>
    <System.ComponentModel.DisplayName("截面尺寸")>
    Public Property SectionSize As String
    ''' <summary>
    ''' 宽度
    ''' </summary>
    ''' <returns></returns>
    <System.Xml.Serialization.XmlAttribute("Width")>
    <System.ComponentModel.DisplayName("截面宽")>
    Public Property Width As Integer
    ''' <summary>
    ''' 高度
    ''' </summary>
    ''' <returns></returns>
    <System.Xml.Serialization.XmlAttribute("Height")>
    <System.ComponentModel.DisplayName("截面高")>
    Public Property Height As Integer
    ''' <summary>
    ''' 全部纵筋
    ''' </summary>
    ''' <returns></returns>
    <System.Xml.Serialization.XmlAttribute("Alllbars")>
    <System.ComponentModel.DisplayName("全部纵筋")>
    Public Property Alllbars As String
    ''' <summary>
    ''' 角筋
    ''' </summary>
    ''' <returns></returns>
    <System.Xml.Serialization.XmlAttribute("Cornerbar")>
    <System.ComponentModel.DisplayName("角筋")>
    Public Property Cornerbar As String
    ''' <summary>
    ''' B边纵筋
    ''' </summary>
    ''' <returns></returns>
    <System.Xml.Serialization.XmlAttribute("Blbars")>
    <System.ComponentModel.DisplayName("B边纵筋")>
    Public Property Blbars As String
    ''' <summary>
    ''' H边纵筋
    ''' </summary>
    ''' <returns></returns>
    <System.Xml.Serialization.XmlAttribute("Hlbars")>
    <System.ComponentModel.DisplayName("H边纵筋")>
    Public Property Hlbars As String
    ''' <summary>
    ''' 箍筋
    ''' </summary>
    ''' <returns></returns>
    <System.Xml.Serialization.XmlAttribute("Stirrup")>
    <System.ComponentModel.DisplayName("箍筋")>
    Public Property Stirrup As String
    ''' <summary>
    ''' 箍筋类型
    ''' </summary>
    ''' <returns></returns>
    <System.Xml.Serialization.XmlAttribute("StirrupType")>
    <System.ComponentModel.DisplayName("箍筋类型")>
    Public Property StirrupType As String
    ''' <summary>
    ''' 加密区
    ''' </summary>
    ''' <returns></returns>
    <System.Xml.Serialization.XmlAttribute("EncryptionArea")>
    <System.ComponentModel.DisplayName("核心区箍筋")>
    Public Property EncryptionArea As String
End Class
''' <summary>
''' 梁平法识图参数
''' </summary>
<System.Xml.Serialization.XmlRoot("BeamSymbol")>
Public Class BeamSymbol
    ''' <summary>
    ''' 名称
    ''' </summary>
    ''' <returns></returns>
    <System.Xml.Serialization.XmlAttribute("Name")>
    <System.ComponentModel.DisplayName("名称")>
    Public Property Name As String
    ''' <summary>
    ''' 楼层号
    ''' </summary>
    ''' <returns></returns>
    <System.Xml.Serialization.XmlAttribute("FloorNum")>
    <System.ComponentModel.DisplayName("楼层号")>
    Public Property FloorNum As String
    ''' <summary>
    ''' 相对标高
    ''' </summary>
    ''' <returns></returns>
    <System.Xml.Serialization.XmlAttribute("RelativeElevation")>
    <System.ComponentModel.DisplayName("梁顶相对标高(m)")>
    Public Property RelativeElevation As String
    ''' <summary>
    ''' 截面尺寸
    ''' </summary>
    ''' <returns></returns>
    <System.Xml.Serialization.XmlAttribute("SectionSize")>
    <System.ComponentModel.DisplayName("截面尺寸")>
    Public Property SectionSize As String
    ''' <summary>
    ''' 宽度
    ''' </summary>
    ''' <returns></returns>
    <System.Xml.Serialization.XmlAttribute("Width")>
    <System.ComponentModel.DisplayName("截面宽")>
    Public Property Width As Integer
    ''' <summary>
    ''' 高度
    ''' </summary>
    ''' <returns></returns>
    <System.Xml.Serialization.XmlAttribute("Height")>
    <System.ComponentModel.DisplayName("截面高")>
    Public Property Height As Integer
    ''' <summary>
    ''' 上部通长筋
    ''' </summary>
    ''' <returns></returns>
    <System.Xml.Serialization.XmlAttribute("JzUp")>
    <System.ComponentModel.DisplayName("上部通长筋")>
    Public Property JzUp As String
    ''' <summary>
    ''' 下部通长筋
    ''' </summary>
    ''' <returns></returns>
    <System.Xml.Serialization.XmlAttribute("JzDown")>
    <System.ComponentModel.DisplayName("下部通长筋")>
    Public Property JzDown As String
    ''' <summary>
    ''' 箍筋
    ''' </summary>
    ''' <returns></returns>
    <System.Xml.Serialization.XmlAttribute("Hooppj")>
    <System.ComponentModel.DisplayName("箍筋")>
    Public Property Hooppj As String
    ''' <summary>
    ''' 腰筋
    ''' </summary>
    ''' <returns></returns>
    <System.Xml.Serialization.XmlAttribute("Sidesteel")>
    <System.ComponentModel.DisplayName("腰筋")>
    Public Property Sidesteel As String
    ''' <summary>
    ''' 拉筋
    ''' </summary>
    ''' <returns></returns>
    <System.Xml.Serialization.XmlAttribute("Brace")>
    <System.ComponentModel.DisplayName("拉筋")>
    Public Property Brace As String
End Class
''' <summary>
''' 墙平法识图参数
''' </summary>
<System.Xml.Serialization.XmlRoot("WallSymbol")>
Public Class WallSymbol
    ''' <summary>
    ''' 名称
    ''' </summary>
    ''' <returns></returns>
    <System.Xml.Serialization.XmlAttribute("Name")>
    <System.ComponentModel.DisplayName("名称")>
    Public Property Name As String
    ''' <summary>
    ''' 楼层号
    ''' </summary>
    ''' <returns></returns>
    <System.Xml.Serialization.XmlAttribute("FloorNum")>
    <System.ComponentModel.DisplayName("楼层号")>
    Public Property FloorNum As String
    ''' <summary>
    ''' 宽度
    ''' </summary>
    ''' <returns></returns>
    <System.Xml.Serialization.XmlAttribute("Width")>
    <System.ComponentModel.DisplayName("墙厚")>
    Public Property Width As Integer
    ''' <summary>
    ''' 水平钢筋
    ''' </summary>
    ''' <returns></returns>
    <System.Xml.Serialization.XmlAttribute("HGJ")>
    <System.ComponentModel.DisplayName("水平分布钢筋")>
    Public Property HGJ As String
    ''' <summary>
    ''' 垂直钢筋
    ''' </summary>
    ''' <returns></returns>
    <System.Xml.Serialization.XmlAttribute("VGJ")>
    <System.ComponentModel.DisplayName("垂直分布钢筋")>
    Public Property VGJ As String
    ''' <summary>
    ''' 拉筋
    ''' </summary>
    ''' <returns></returns>
    <System.Xml.Serialization.XmlAttribute("Brace")>
    <System.ComponentModel.DisplayName("砼墙拉筋")>
    Public Property Brace As String
End Class
''' <summary>
''' 门窗洞识图参数
''' </summary>
<System.Xml.Serialization.XmlRoot("DoorWindowHoleSymbol")>
Public Class DoorWindowHoleSymbol
    ''' <summary>
    ''' 构件类型
    ''' </summary>
    ''' <returns></returns>
    <System.Xml.Serialization.XmlAttribute("Type")>
    <System.ComponentModel.DisplayName("构件类型")>
    Public Property Type As String
    ''' <summary>
    ''' 门窗类型
    ''' </summary>
    ''' <returns></returns>
    <System.Xml.Serialization.XmlAttribute("McType")>
    <System.ComponentModel.DisplayName("门窗类型")>
    Public Property McType As String
    ''' <summary>
    ''' 门窗编号
    ''' </summary>
    ''' <returns></returns>
    <System.Xml.Serialization.XmlAttribute("Name")>
    <System.ComponentModel.DisplayName("门窗编号")>
    Public Property Name As String
    ''' <summary>
    ''' 截面尺寸
    ''' </summary>
    ''' <returns></returns>
    <System.Xml.Serialization.XmlAttribute("SectionSize")>
    <System.ComponentModel.DisplayName("截面尺寸")>
    Public Property SectionSize As String
    ''' <summary>
    ''' 宽度
    ''' </summary>
    ''' <returns></returns>
    <System.Xml.Serialization.XmlAttribute("Width")>
    <System.ComponentModel.DisplayName("截面宽")>
    Public Property Width As Integer
    ''' <summary>
    ''' 高度
    ''' </summary>
    ''' <returns></returns>
    <System.Xml.Serialization.XmlAttribute("Height")>
    <System.ComponentModel.DisplayName("截面高")>
    Public Property Height As Integer
    ''' <summary>
    ''' 窗台高
    ''' </summary>
    ''' <returns></returns>
    <System.Xml.Serialization.XmlAttribute("HeightC")>
    <System.ComponentModel.DisplayName("窗台高度")>
    Public Property HeightC As Integer
End Class

End Namespace
