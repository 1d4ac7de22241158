''' <summary>
''' Checks the register input's remarks dialog. A right click from an admin opens the dialog, and
''' confirming it saves to IO.xml through PLC.IO_db and raises UpdateRemarks with the input as
''' sender. Cancelling, a left click and an operator-level user each leave the table, the file and
''' the event untouched. Each test starts with no IO.xml, an empty table and an admin user, and
''' Dispose restores the shared user and language.
''' </summary>
Public Class PLCNumInput1Tests
    Implements IDisposable

    Private ReadOnly Announced As New List(Of Object)

    Public Sub New()
        ' Io_table reads the file only when it is constructed, so the file is deleted before a new
        ' table is built.
        File.Delete(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "IO.xml"))
        PLC.IO_db = New Io_table
        PLC.User = User_Level.Admin
        AddHandler UpdateRemarks, AddressOf Announced.Add
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' A fresh AddressOf to the same method on the same list matches the handler added in the
        ' constructor, so it is removed.
        RemoveHandler UpdateRemarks, AddressOf Announced.Add
        PLC.User = User_Level.Operator
        SysLanguage = Language.LanguageEnum.中文
    End Sub

    ''' <summary>Presses the input with the button, lets act work the remarks dialog, returns its caption ("" if none opened).</summary>
    Private Shared Function Edit(input As PLCNumInput1, button As MouseButtons, act As Action(Of RemarksEditForm)) As String
        Dim caption = ""
        Using WhenShown(Of RemarksEditForm)(Sub(f)
                                                caption = f.Text
                                                act(f)
                                            End Sub)
            ' With no dialog, Press returns at once and the timer never fires, so the caption
            ' stays "".
            Press(input, button)
        End Using
        Return caption
    End Function

    Private Shared Function Typing(remarks As String, explain As String) As Action(Of RemarksEditForm)
        Return Sub(f)
                   f.Remarks = remarks
                   f.Explain = explain
                   f.AcceptButton.PerformClick()
               End Sub
    End Function

    Private Shared ReadOnly Cancel As Action(Of RemarksEditForm) = Sub(f) f.CancelButton.PerformClick()

    <Fact>
    Public Sub AdminEditsTheRemarksOfARegister()
        Dim input As New PLCNumInput1 With {.Type = Data_Type.DT, .Addr = 255}
        PLC.IO_db.Save(Data_Type.DT, 255, "old", "old text")
        Dim shown = ""
        ' The caption shows the address in hex: DT 255 appears as 00FF.
        Assert.Equal("DT - 00FF 的備註", Edit(input, MouseButtons.Right, Sub(f)
                                                                   shown = f.Remarks & "|" & f.Explain
                                                                   Typing("啟動", "啟動生產線")(f)
                                                               End Sub))
        ' The dialog opens already filled with the remark that is stored.
        Assert.Equal("old|old text", shown)
        ' A new table re-reads IO.xml, which proves that confirming the dialog wrote the file.
        Dim fresh As New Io_table
        Assert.Equal({"啟動", "啟動生產線"}, {fresh.Remarks(Data_Type.DT, 255), fresh.Explain(Data_Type.DT, 255)})
        ' Exactly one announcement, and its sender is the input that saved.
        Assert.Same(input, Assert.Single(Announced))

        ' In English the English half of the row is edited, and the Chinese half stays.
        SysLanguage = Language.LanguageEnum.英文
        Edit(input, MouseButtons.Right, Typing("Start", "Starts the line"))
        Assert.Equal({"Start", "Starts the line"}, {New Io_table().Remarks(Data_Type.DT, 255), New Io_table().Explain(Data_Type.DT, 255)})
        SysLanguage = Language.LanguageEnum.中文
        Assert.Equal("啟動", New Io_table().Remarks(Data_Type.DT, 255))
    End Sub

    <Fact>
    Public Sub CancelLeftClickOrNonAdminChangeNothing()
        Dim input As New PLCNumInput1 With {.Type = Data_Type.WX, .Addr = 4096}
        Assert.Equal("WX - 01000 的備註", Edit(input, MouseButtons.Right, Sub(f)
                                                                    f.Remarks = "x"
                                                                    Cancel(f)
                                                                End Sub))
        ' Cancelling discards the typed "x".
        Assert.Equal("", PLC.IO_db.Remarks(Data_Type.WX, 4096))
        Assert.Equal("", Edit(input, MouseButtons.Left, Cancel))
        PLC.User = User_Level.Operator
        Assert.Equal("", Edit(input, MouseButtons.Right, Cancel))
        Assert.Empty(Announced)
        ' The file is never created, because Save never runs.
        Assert.False(File.Exists(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "IO.xml")))
    End Sub
End Class
