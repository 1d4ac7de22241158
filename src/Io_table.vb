Imports System.Xml.Serialization

Namespace PLCAP
    ''' <summary>
    ''' The IO table: the remarks and explanations of the PLC's registers, an Io_row each, kept in
    ''' IO.xml beside the program.
    ''' </summary>
    Public Class Io_table
        Private Shared ReadOnly FileName As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "IO.xml")
        Private Shared ReadOnly Serializer As New XmlSerializer(GetType(List(Of Io_row)))
        Private ReadOnly Rows As New List(Of Io_row)

        Public Sub New()
            If File.Exists(FileName) Then
                Using s = File.OpenRead(FileName)
                    Rows = CType(Serializer.Deserialize(s), List(Of Io_row))
                End Using
            End If
        End Sub

        Private Shared Function English() As Boolean
            Return SysLanguage = Language.LanguageEnum.英文
        End Function

        Private Function Find(Type As Data_Type, Addr As Integer) As Io_row
            Return Rows.Find(Function(r) r.Type = Type.ToString() AndAlso r.Addr = Addr)
        End Function

        Public Function Remarks(Type As Data_Type, Addr As Integer) As String
            Dim r = Find(Type, Addr)
            Return If(r Is Nothing, "", If(English(), r.R_EN, r.R_CN))
        End Function

        Public Function Explain(Type As Data_Type, Addr As Integer) As String
            Dim r = Find(Type, Addr)
            Return If(r Is Nothing, "", If(English(), r.E_EN, r.E_CN))
        End Function

        ''' <summary>
        ''' Sets the register's remark and explanation in the current language, adding its row where
        ''' there is none, and writes the table to its file.
        ''' </summary>
        Public Sub Save(Type As Data_Type, Addr As Integer, Remarks As String, Explain As String)
            Dim r = Find(Type, Addr)
            If r Is Nothing Then
                r = New Io_row With {.Type = Type.ToString(), .Addr = Addr}
                Rows.Add(r)
            End If
            If English() Then
                r.R_EN = Remarks
                r.E_EN = Explain
            Else
                r.R_CN = Remarks
                r.E_CN = Explain
            End If
            Using s = File.Create(FileName)
                Serializer.Serialize(s, Rows)
            End Using
        End Sub
    End Class
End Namespace
