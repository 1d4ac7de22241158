' The dialogs open for real, on one thread's message loop at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Works the program's dialogs as an operator would.</summary>
Module Ui
    ''' <summary>Runs act on the dialog of type T once it shows, from the message loop.</summary>
    Function WhenShown(Of T As Form)(act As Action(Of T)) As Timer
        Dim tm As New Timer With {.Interval = 50}
        AddHandler tm.Tick, Sub()
                                Dim f = Application.OpenForms.OfType(Of T).FirstOrDefault(Function(x) x.Visible)
                                If f IsNot Nothing Then
                                    tm.Stop()
                                    act(f)
                                End If
                            End Sub
        tm.Start()
        Return tm
    End Function

    ''' <summary>Handles messages until done, False after ten seconds.</summary>
    Function Pump(done As Func(Of Boolean)) As Boolean
        Dim clock = Stopwatch.StartNew()
        Do Until done()
            If clock.ElapsedMilliseconds > 10000 Then Return False
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
        Return True
    End Function

    Function Find(Of T As Control)(parent As Control) As T
        For Each c As Control In parent.Controls
            Dim found = If(TryCast(c, T), Find(Of T)(c))
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

    ''' <summary>Raises the control's MouseDown as a click at p would.</summary>
    Sub Press(c As Control, button As MouseButtons, Optional p As Point = Nothing)
        GetType(Control).GetMethod("OnMouseDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance) _
            .Invoke(c, {New MouseEventArgs(button, 1, p.X, p.Y, 0)})
    End Sub
End Module
