Namespace PLCAP
    ''' <summary>
    ''' What the whole program shares.
    ''' </summary>
    Public Module Module1
        Public Class Language
            Public Enum LanguageEnum
                中文
                英文
            End Enum
        End Class

        Public SysLanguage As Language.LanguageEnum = Language.LanguageEnum.中文
    End Module
End Namespace
