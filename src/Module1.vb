Namespace PLCAP
    ''' <summary>
    ''' What the whole program shares: its language, its PLC and the notice of changed remarks.
    ''' </summary>
    Public Module Module1
        Public Class Language
            Public Enum LanguageEnum
                中文
                英文
            End Enum
        End Class

        Public SysLanguage As Language.LanguageEnum = Language.LanguageEnum.中文

        Public Enum Data_Type
            WX
            WY
            WR
            WHR
            WS
            T_SV
            T_EV
            C_SV
            C_EV
            DT
            WL
            LW
        End Enum

        Public Enum User_Level
            [Operator]
            Admin
        End Enum

        Public Class PLCClass
            ''' <summary>The logged-in user's level.</summary>
            Public User As User_Level
            Public IO_db As New Io_table
        End Class

        Public PLC As New PLCClass

        ''' <summary>Raised after a register's remarks were saved; sender is the control that saved them.</summary>
        Public Event UpdateRemarks(sender As Object)

        Public Sub OnUpdateRemarks(sender As Object)
            RaiseEvent UpdateRemarks(sender)
        End Sub
    End Module
End Namespace
