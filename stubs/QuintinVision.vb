' Stand-in for the vendor's vision library and its cameras (a device), with only the members that
' Camera calls. A scheme is a text file beside the program, named after its programnum value, one
' operator a line: name, image file, origin X, origin Y, scale. A capture reads the operator's image
' file afresh; the positioning tool finds the centroid of the pixels darker than half grey.
Namespace Kintai.QuintinVision
    Public Enum programnum
        方案1
    End Enum

    Public Enum RunState
        Idle
        Busy
        Succese
        Failed
    End Enum

    Public Enum ToolType
        Positioning
    End Enum

    Public Class CommonResult
        Public ModelNum As Integer
        Public Tooltype As ToolType
        Public Q_COL, Q_ROW, Q_Angle, Radius, Diameter, Circular, Q_Pscale, Q_Socre As Double
        Public str As String
    End Class

    Public Class VisionOperate
        ' The library reports calibration and run states through these (operator, value).
        Public Shared ImageOriginX, ImageOriginY As Action(Of Integer, Integer)
        Public Shared ImageScale As Action(Of Integer, Double)
        Public Shared States As Action(Of Integer, RunState, Bitmap)

        Public Operatename As String
        Public GetoX, GetoY, Jobnumber As Integer
        Public GetScale As Double
        Public MoudelResults As New List(Of CommonResult)
        Friend Id As Integer
        Friend ImageFile As String
        Private Cycle As Thread
        Private Stopping As Boolean

        Public Sub CaptureImage(Optional ByRef im As Bitmap = Nothing)
            im = Nothing
            If Not File.Exists(ImageFile) Then Exit Sub
            Using b As New Bitmap(ImageFile)
                im = New Bitmap(b)
            End Using
        End Sub

        Public Function RunOnce(Num As Short) As Boolean
            Jobnumber = Num
            Dim im As Bitmap = Nothing
            CaptureImage(im)
            Dim n, sx, sy As Double
            If im IsNot Nothing Then
                For y = 0 To im.Height - 1
                    For x = 0 To im.Width - 1
                        Dim c = im.GetPixel(x, y)
                        If CInt(c.R) + c.G + c.B < 3 * 128 Then n += 1 : sx += x : sy += y
                    Next
                Next
            End If
            If n = 0 Then
                States?.Invoke(Id, RunState.Failed, im)
                Return False
            End If
            MoudelResults.Add(New CommonResult With {.Tooltype = ToolType.Positioning, .ModelNum = Num,
                .Q_COL = (sx / n - GetoX) * GetScale, .Q_ROW = (sy / n - GetoY) * GetScale, .Q_Socre = 100})
            States?.Invoke(Id, RunState.Succese, im)
            Return True
        End Function

        Public Function RunCycle(Num As Short) As Boolean
            RunStop()
            Stopping = False
            Cycle = New Thread(Sub()
                                   Do Until Stopping
                                       RunOnce(Num)
                                       Thread.Sleep(50)
                                   Loop
                               End Sub) With {.IsBackground = True}
            Cycle.Start()
            Return True
        End Function

        Public Sub RunStop()
            Stopping = True
            Cycle?.Join()
        End Sub
    End Class
End Namespace

Namespace QuintinAvision
    Public Class VisionScheme
        Public visionOperates As New List(Of VisionOperate)
    End Class

    Public Class C_KTvision
        Public cloneobject As New VisionScheme
        Public Shared Event Openfrm(Frm As Form)

        Public Sub New(program As programnum)
            Dim dir = AppDomain.CurrentDomain.BaseDirectory
            For Each line In File.ReadAllLines(Path.Combine(dir, program.ToString() & ".txt"))
                Dim f = line.Split(","c)
                cloneobject.visionOperates.Add(New VisionOperate With {.Id = cloneobject.visionOperates.Count,
                    .Operatename = f(0).Trim, .ImageFile = Path.Combine(dir, f(1).Trim),
                    .GetoX = CInt(Val(f(2))), .GetoY = CInt(Val(f(3))), .GetScale = Val(f(4))})
            Next
        End Sub

        ' Stops any running cycle.
        Public Sub FromClose()
            cloneobject.visionOperates.ForEach(Sub(o) o.RunStop())
        End Sub
    End Class
End Namespace
