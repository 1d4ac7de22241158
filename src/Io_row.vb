Imports System.ComponentModel.DataAnnotations

Namespace PLCAP
    ''' <summary>
    ''' One controller IO point record. Addr starts at 0 because Nothing on a Double means zero,
    ''' while the labels start null.
    ''' </summary>
    Public Class Io_row
        Inherits Garretor.Entities.Entity

        '地址
        Public Property Addr As Double = Nothing
        '地址类型
        Public Property Type As String = Nothing
        '针脚中文注释(，输出 Y 点)
        Public Property R_CN As String = Nothing
        '针脚英文注释(，输出 Y 点)
        Public Property R_EN As String = Nothing
        '针脚中文注释(，输出 Y 点)
        Public Property E_CN As String = Nothing
        '针脚英文注释(，输出 Y 点)
        Public Property E_EN As String = Nothing

    End Class



End Namespace
