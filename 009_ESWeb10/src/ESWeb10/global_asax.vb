Namespace ASP
''' <summary>
''' 应用程序类在编译时的名称（页面的设计器代码引用它）；运行时由 Global.asax 生成同名类
''' </summary>
Public Class global_asax
    Inherits ESWeb10.Global
End Class
End Namespace
