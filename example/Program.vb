''' <summary>
''' A short host for the library. It does the machine program's part: logs in as Admin, runs the
''' vision scheme 方案1 (beside the program: operator CCD1 on spot.png) and owns the main form, which
''' holds the input of register DT 255 and operator 0's jobs.
''' </summary>
Module Program
    Sub Main()
        PLC.User = User_Level.Admin
        Dim cam As New Camera(programnum.方案1)
        cam.Run()

        Dim main As New Form With {.Text = "PLCAP", .ClientSize = New Size(640, 480)}
        Dim bar As New FlowLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True}
        Dim view As New PictureBox With {.Dock = DockStyle.Fill, .SizeMode = PictureBoxSizeMode.Zoom}
        Dim status As New Label With {.Dock = DockStyle.Bottom, .Height = 60}
        bar.Controls.Add(New PLCNumInput1 With {.Type = Data_Type.DT, .Addr = 255})
        Dim add = Sub(text As String, click As Action)
                      Dim b As New Button With {.Text = text, .AutoSize = True}
                      AddHandler b.Click, Sub() click()
                      bar.Controls.Add(b)
                  End Sub
        add("SetTrigger", Sub() cam.SetTrigger(0, 1))
        add("SetHighTrigger", Sub() cam.SetHighTrigger(0, 1))
        add("CloseHighTrigger", Sub() cam.CloseHighTrigger(0))
        add("Man", Sub() cam.Man(0) = True)
        main.Controls.AddRange({view, status, bar})

        ' A continuous trigger reports from its own thread.
        AddHandler cam.TriggerComplete, Sub(i, im) view.BeginInvoke(Sub() view.Image = im)
        Dim clock As New Timer With {.Interval = 200, .Enabled = True}
        AddHandler clock.Tick, Sub() status.Text = "State(0): " & cam.State(0).ToString() & vbCrLf &
            String.Join(vbCrLf, cam.CCD_Result(0).ToArray().Select(Function(r) $"X {r.Q_COL:0.##}  Y {r.Q_ROW:0.##}  C {r.Q_Angle:0.##}"))
        AddHandler main.FormClosed, Sub() cam.Close()
        Application.Run(main)
    End Sub
End Module
