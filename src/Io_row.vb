Imports System.ComponentModel.DataAnnotations

Namespace PLCAP
    ''' <summary>
    ''' One controller IO point record.
    ''' </summary>
    Public Class Io_row
        Inherits Garretor.Entities.Entity

        '地址
        Public Property Addr As Double
        '地址类型
        Public Property Type As String
        '针脚中文注释(，输出 Y 点)
        Public Property R_CN As String
        '针脚英文注释(，输出 Y 点)
        Public Property R_EN As String
        '针脚中文注释(，输出 Y 点)
        Public Property E_CN As String
        '针脚英文注释(，输出 Y 点)
        Public Property E_EN As String

    End Class



End Namespace
