''' <summary>
''' Builds a two-operator vision scheme from generated images, runs it through Camera and checks the
''' results of single triggers, continuous triggers and the manual-positioning dialog. The
''' constructor writes the images and the scheme file before constructing and running the camera,
''' and Dispose closes it. Dispose also resets the shared language and disposes every open form, so
''' that no test leaves state behind for the next. The tests run one at a time because they share
''' the scheme files and the shared callbacks of VisionOperate.
''' </summary>
Public Class CameraTests
    Implements IDisposable

    Private ReadOnly Cam As Camera

    ''' <summary>
    ''' Scheme 方案1: op0 sees a 3 × 3 black spot centred on pixel (21, 11), with origin (5, 4) and
    ''' scale 0.5; op1 sees a blank image.
    ''' </summary>
    Public Sub New()
        Dim dir = AppDomain.CurrentDomain.BaseDirectory
        ' Both images come from one bitmap, so blank.png is saved before the fill. The 3 × 3 fill
        ' at (20, 10) covers columns 20–22 and rows 10–12, which puts its centroid at (21, 11).
        Using im As New Bitmap(40, 30), g = Graphics.FromImage(im)
            g.Clear(Color.White)
            im.Save(Path.Combine(dir, "blank.png"))
            g.FillRectangle(Brushes.Black, 20, 10, 3, 3)
            im.Save(Path.Combine(dir, "spot.png"))
        End Using
        ' Each scheme line is name, image file, origin X, origin Y and scale.
        File.WriteAllLines(Path.Combine(dir, "方案1.txt"), {"op0, spot.png, 5, 4, 0.5", "op1, blank.png, 0, 0, 1"})
        Cam = New Camera(programnum.方案1)
        Cam.Run()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Cam.Close()
        SysLanguage = Language.LanguageEnum.中文
        ' ToList takes a snapshot first, because disposing a form removes it from OpenForms while
        ' the loop is still running.
        For Each f In Application.OpenForms.Cast(Of Form).ToList()
            f.Dispose()
        Next
    End Sub

    <Fact>
    Public Sub RunTakesEachOperatorsOriginAndScale()
        Assert.Equal({5, 4, 0.5, 0}, {Cam(0), Cam.OrgY(0), Cam.Ratio(0), Cam.OrgX(1)})
        Assert.Equal(RunState.Idle, Cam.State(0))
        ' These are the library's calibration callbacks, called here directly. The new origin and
        ' scale have to reach the camera's per-operator values.
        VisionOperate.ImageOriginX(0, 7)
        VisionOperate.ImageOriginY(0, 8)
        VisionOperate.ImageScale(0, 2)
        Assert.Equal({7, 8, 2.0}, {Cam.OrgX(0), Cam.OrgY(0), Cam.Ratio(0)})
    End Sub

    <Fact>
    Public Sub SetTriggerFindsTheDarkSpot()
        Dim completed As New List(Of String)
        AddHandler Cam.TriggerComplete, Sub(i, im) completed.Add(i & ":" & im.Width)
        ' A stale result goes in first, so that Assert.Single below shows the trigger leaves only
        ' its own result.
        Cam.CCD_Result(0).Add(New CommonResult)
        Assert.True(Cam.SetTrigger(0, 3))
        ' The event has already fired when SetTrigger returns, with no message pumping. The 40 is
        ' the bitmap's width.
        Assert.Equal({"0:40"}, completed)
        Dim r = Assert.Single(Cam.CCD_Result(0))
        ' The values are worked out from the centroid and calibration: (21 − 5) × 0.5 = 8 and (11
        ' − 4) × 0.5 = 3.5.
        Assert.Equal({8, 3.5}, {r.Q_COL, r.Q_ROW})
        Assert.Equal(3, Cam.Jobnumber(0))
        Assert.False(Cam.Busy(0))
    End Sub

    <Fact>
    Public Sub SetTriggerOnABlankImageFails()
        Dim raised = False
        AddHandler Cam.TriggerComplete, Sub(i, im) raised = True
        ' op1's image has no pixel darker than half grey. The run therefore reports Failed and
        ' adds no result.
        Assert.False(Cam.SetTrigger(1, 1))
        Assert.Equal(RunState.Failed, Cam.State(1))
        Assert.False(raised)
        Assert.Empty(Cam.CCD_Result(1))
    End Sub

    ''' <summary>Starts a continuous trigger on op0, waits for three results, stops it with stopCycle.</summary>
    Private Sub RunCycleUntil(stopCycle As Action)
        Dim count = 0
        ' The cycle raises the event from its background thread, so the count is incremented with
        ' Interlocked.
        AddHandler Cam.TriggerComplete, Sub(i, im) Threading.Interlocked.Increment(count)
        Assert.True(Cam.SetHighTrigger(0, 2))
        Assert.True(Pump(Function() count >= 3))
        stopCycle()
        Dim stopped = count
        ' 300 ms spans several 50 ms cycle pauses, so an unchanged count shows the cycle really
        ' stopped.
        Threading.Thread.Sleep(300)
        Assert.Equal(stopped, count)
    End Sub

    <Fact>
    Public Sub CloseHighTriggerStopsTheCycleAndClearsResults()
        RunCycleUntil(Sub() Assert.True(Cam.CloseHighTrigger(0)))
        Assert.Empty(Cam.CCD_Result(0))
    End Sub

    <Fact>
    Public Sub CloseStopsARunningCycle()
        RunCycleUntil(AddressOf Cam.Close)
    End Sub

    <Fact>
    Public Sub GetImageCapturesTheOperatorsImage()
        Assert.Equal(New Size(40, 30), Cam.GetImage(0).Size)
        Cam.UpdateImage(0)
    End Sub

    ''' <summary>Opens manual mode on op0 from a host form, lets act work the dialog, returns its caption.</summary>
    Private Function Manual(open As Action, act As Action(Of CCDForm)) As String
        Dim caption = ""
        Using host As New Form
            host.Show()
            Using WhenShown(Of CCDForm)(Sub(f)
                                            caption = f.Text
                                            act(f)
                                        End Sub)
                open()
                ' Waits until the dialog has been worked and the camera has left manual mode.
                Assert.True(Pump(Function() caption <> "" AndAlso Not Cam.Man(0)))
            End Using
        End Using
        Return caption
    End Function

    ''' <summary>Picks pixel (25, 14), 20 columns and 10 rows from op0's origin, at 45 degrees.</summary>
    Private Shared Sub PickAndConfirm(f As CCDForm)
        Press(Find(Of PictureBox)(f), MouseButtons.Left, New Point(25, 14))
        Find(Of NumericUpDown)(f).Value = 45
        f.AcceptButton.PerformClick()
    End Sub

    <Fact>
    Public Sub ManualModeTakesThePickedPoint()
        ' The expected 10 and 5 are the picked offset (20, 10) multiplied by op0's scale of 0.5.
        Assert.Equal("op0手动模式", Manual(Sub() Cam.Man(0) = True, AddressOf PickAndConfirm))
        Dim r = Assert.Single(Cam.CCD_Result(0))
        Assert.Equal({10, 5, 45, -1, 100}, {r.Q_COL, r.Q_ROW, r.Q_Angle, r.ModelNum, r.Q_Socre})
        Assert.Equal(ToolType.Positioning, r.Tooltype)

        SysLanguage = Language.LanguageEnum.英文
        Assert.Equal("op0ManualMode", Manual(Sub() Cam.Man(0) = True, Sub(f) f.CancelButton.PerformClick()))
        ' A cancelled session leaves no result, not even the one confirmed above.
        Assert.Empty(Cam.CCD_Result(0))
    End Sub

    <Fact>
    Public Sub ManualModeLaysThePointOntoTheChosenAxes()
        ' X from the row, negated; Y from the column.
        Assert.Equal("op0手动_X模式", Manual(Sub() Cam.Man(0, True, 1, 0, True, False, "X") = True, AddressOf PickAndConfirm))
        Dim r = Assert.Single(Cam.CCD_Result(0))
        ' Traced through Pos: AxisX = 1 takes the row offset 10 and negates it, AxisY = 0 takes
        ' the column offset 20. Scaling by 0.5 gives −5 and 10.
        Assert.Equal({-5, 10}, {r.Q_COL, r.Q_ROW})
    End Sub
End Class
