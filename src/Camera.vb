' Drives up to twenty vision operations of the base class by index (0 to 19), keeping each index's
' origin, ratio, error limits, run state and manual-mode flag in fixed arrays. Call Run after
' construction: it copies each operation's origin and scale into the arrays, sets every index
' Idle, and installs callbacks on VisionOperate so later origin, scale and state changes flow back
' into the arrays. SetTrigger and SetHighTrigger mark an index Busy and clear its results, and a
' Succese state report is passed on through TriggerComplete. Setting Man to True opens a dialog on
' the UI thread that can replace the index's results with a hand-picked position.
Imports System.Drawing
Imports System.Windows.Forms
Imports Kintai.QuintinVision
Imports QuintinAvision

Namespace PLCAP
Public Class Camera
    Inherits QuintinAvision.C_KTvision
    ''' <summary>
    ''' One dialog per index, created on the first manual request for that index and reused after
    ''' that.
    ''' </summary>
    Private ReadOnly Form(19) As CCDForm

    ''' <summary>
    ''' Raised only from StatesChanged, and only when the reported state is Succese.
    ''' </summary>
    Public Event TriggerComplete(Index As Integer, im As Bitmap)

    Private Sub OnTriggerComplete(Index As Integer, im As Bitmap)
        RaiseEvent TriggerComplete(Index, im)
    End Sub

    Public Shared Property StartNum As Integer = 0

    Private ReadOnly MyOrgX(19) As Integer
    ''' <summary>
    ''' Default property, so camera(i) reads the X origin. Run and OriginXChanged fill it, and the
    ''' manual dialog receives it as org_x.
    ''' </summary>
    Default Public Property OrgX(Index As Integer) As Integer
        Get
            Return MyOrgX(Index)
        End Get
        Set(value As Integer)
            MyOrgX(Index) = value
        End Set
    End Property

    Private ReadOnly MyOrgY(19) As Integer
    Public Property OrgY(Index As Integer) As Integer
        Get
            Return MyOrgY(Index)
        End Get
        Set(value As Integer)
            MyOrgY(Index) = value
        End Set
    End Property

    ''' <summary>
    ''' Scales the dialog's picked pixel position into result coordinates, e.g. Pos.X 200 with Ratio
    ''' 0.05 gives Q_COL 10.
    ''' </summary>
    Private ReadOnly MyRatio(19) As Double
    Public Property Ratio(Index As Integer) As Double
        Get
            Return MyRatio(Index)
        End Get
        Set(value As Double)
            MyRatio(Index) = value
        End Set
    End Property

    Private ReadOnly MyDistanceErr(19) As Double
    Public Property DistanceErr(Index As Integer) As Double
        Get
            Return MyDistanceErr(Index)
        End Get
        Set(value As Double)
            MyDistanceErr(Index) = value
        End Set
    End Property

    Private ReadOnly MyAngleErr(19) As Double
    Public Property AngleErr(Index As Integer) As Double
        Get
            Return MyAngleErr(Index)
        End Get
        Set(value As Double)
            MyAngleErr(Index) = value
        End Set
    End Property


    ''' <summary>
    ''' Set to Idle by Run, to Busy by the trigger methods, and otherwise by the StatesChanged
    ''' callback.
    ''' </summary>
    Private ReadOnly MyState(19) As RunState
    Public Property State(Index As Integer) As RunState
        Get
            Return MyState(Index)
        End Get
        Set(value As RunState)
            MyState(Index) = value
        End Set
    End Property

    Private ReadOnly MyMan(19) As Boolean
    ''' <summary>
    ''' The getter reports whether a manual dialog is pending or open for the index. The optional
    ''' arguments are only used by the setter, to configure the dialog.
    ''' </summary>
    Public Property Man(Index As Integer, Optional GetImage As Boolean = True, Optional AxisX As Short = -1, Optional AxisY As Short = -1, Optional AxisX_Negate As Boolean = False, Optional AxisY_Negate As Boolean = False, Optional DisplayStr As String = "") As Boolean
        Get
            Return MyMan(Index)
        End Get
        Set(value As Boolean)
            ' Only a False-to-True change goes on. A second True while a dialog is pending is
            ' ignored, so two dialogs cannot open for one index, and writing False cannot cancel
            ' one.
            If MyMan(Index) = True OrElse value = False Then
                Exit Property
            End If
            ' Cleared before the dialog, so cancelling or a failed capture leaves the index with
            ' no results.
            cloneobject.visionOperates(Index).MoudelResults.Clear()
            MyMan(Index) = value
            Try
                ' BeginInvoke runs the dialog on the thread of the first open form and returns at
                ' once. The setter therefore returns before the dialog closes, and callers poll
                ' Man to see that it is done.
                Dim Frm As Form = Application.OpenForms(0)
                Frm?.BeginInvoke(Sub()
                                     Try
                                         If Form(Index) Is Nothing Then
                                             Form(Index) = New CCDForm
                                         End If
                                         ' With no DisplayStr, the title suffix follows
                                         ' SysLanguage. Otherwise DisplayStr is embedded in the
                                         ' title.
                                         If DisplayStr = "" Then
                                             Select Case SysLanguage
                                                 Case Language.LanguageEnum.英文
                                                     Form(Index).Str = cloneobject.visionOperates(Index).Operatename & "ManualMode"
                                                 Case Else
                                                     Form(Index).Str = cloneobject.visionOperates(Index).Operatename & "手动模式"
                                             End Select
                                         Else
                                             Form(Index).Str = cloneobject.visionOperates(Index).Operatename & "手动_" & DisplayStr & "模式"
                                         End If
                                         Dim im As Bitmap = Nothing
                                         cloneobject.visionOperates(Index).CaptureImage(im)
                                         ' If SetImage rejects the capture, no dialog is shown and
                                         ' Finally frees the index.
                                         If Form(Index).SetImage(im) Then
                                             Form(Index).org_x = OrgX(Index)
                                             Form(Index).org_y = OrgY(Index)
                                             Form(Index).AxisX = AxisX
                                             Form(Index).AxisY = AxisY
                                             Form(Index).AxisX_Negate = AxisX_Negate
                                             Form(Index).AxisY_Negate = AxisY_Negate
                                             If Form(Index).ShowDialog() = DialogResult.OK Then
                                                 ' A manual result is marked with ModelNum -1, score
                                                 ' 100 and scale 1. The angle is copied unscaled,
                                                 ' while X and Y are multiplied by Ratio.
                                                 Dim r As New CommonResult With {
                                                     .ModelNum = -1,
                                                     .Tooltype = ToolType.Positioning,
                                                     .Q_COL = Form(Index).Pos.X * Ratio(Index),
                                                     .Q_ROW = Form(Index).Pos.Y * Ratio(Index),
                                                     .Q_Angle = Form(Index).Pos.C,
                                                     .Radius = 0,
                                                     .Diameter = 0,
                                                     .Circular = 0,
                                                     .Q_Pscale = 1,
                                                     .Q_Socre = 100,
                                                     .str = ""
                                                 }
                                                 ' Cleared again so the list holds exactly this one
                                                 ' result, even if results were added while the
                                                 ' dialog was open.
                                                 cloneobject.visionOperates(Index).MoudelResults.Clear()
                                                 cloneobject.visionOperates(Index).MoudelResults.Add(r)
                                             End If
                                         End If
                                     Catch ex As Exception
                                         MsgBox(ex.ToString)
                                     Finally
                                         ' Frees the index on OK, cancel, rejected image or
                                         ' exception alike.
                                         MyMan(Index) = False
                                     End Try
                                 End Sub)
            Catch
                ' No open form, or no handle yet: the dialog will not open, so the index is free again.
                MyMan(Index) = False
                ' Rethrown so the caller sees why the request failed.
                Throw
            End Try
        End Set
    End Property

    Public Sub UpdateImage(Index As Integer)
        ' Captures without returning the image.
        cloneobject.visionOperates(Index).CaptureImage()
    End Sub

    Public Function GetImage(Index As Integer) As Bitmap
        Dim im As Bitmap = Nothing
        cloneobject.visionOperates(Index).CaptureImage(im)
        Return im
    End Function
    ''' <summary>
    ''' True only for RunState.Busy. Every other state, including failures, reads as not busy.
    ''' </summary>
    Public ReadOnly Property Busy(Index As Integer) As Boolean
        Get
            If State(Index) = RunState.Busy Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public Sub New(Optional ByVal program As programnum = programnum.方案1)
        MyBase.New(program)
        AddHandler QuintinAvision.C_KTvision.Openfrm, AddressOf OpenFrmEx
    End Sub

    Public Shared Sub OpenFrmEx(ByVal Frm As Form)
    End Sub
    Public ReadOnly Property CCD_Result(Index As Integer) As List(Of CommonResult)
        Get
            Return cloneobject.visionOperates(Index).MoudelResults
        End Get
    End Property

    Public ReadOnly Property Jobnumber(Index As Integer) As Integer
        Get
            Return cloneobject.visionOperates(Index).Jobnumber
        End Get
    End Property


    ''' <summary>
    ''' The state stays Busy until a StatesChanged callback reports a new state. The return value is
    ''' RunOnce's own.
    ''' </summary>
    Public Function SetTrigger(Index As Integer, Num As Short) As Boolean
        State(Index) = RunState.Busy
        cloneobject.visionOperates(Index).MoudelResults.Clear()
        Return cloneobject.visionOperates(Index).RunOnce(Num)
    End Function

    ''' <summary>
    ''' Starts continuous running with RunCycle. CloseHighTrigger stops it.
    ''' </summary>
    Public Function SetHighTrigger(Index As Integer, Num As Short) As Boolean
        State(Index) = RunState.Busy
        cloneobject.visionOperates(Index).MoudelResults.Clear()
        Return cloneobject.visionOperates(Index).RunCycle(Num)
    End Function

    ''' <summary>
    ''' Does not change State and returns True regardless of how RunStop went.
    ''' </summary>
    Public Function CloseHighTrigger(Index As Integer) As Boolean
        cloneobject.visionOperates(Index).RunStop()
        cloneobject.visionOperates(Index).MoudelResults.Clear()
        Return True
    End Function

    ''' <summary>
    ''' Reached only through the delegates installed by Run.
    ''' </summary>
    Private Sub OriginXChanged(camerid As Integer, origin As Integer)
        OrgX(camerid) = origin
    End Sub

    Private Sub OriginYChanged(camerid As Integer, origin As Integer)
        OrgY(camerid) = origin
    End Sub
    Private Sub RatioChanged(camerid As Integer, scale As Double)
        Ratio(camerid) = scale
    End Sub

    ''' <summary>
    ''' Any reported state is stored, but only Succese raises TriggerComplete, along with the image
    ''' passed in.
    ''' </summary>
    Private Sub StatesChanged(operaid As Integer, runState As RunState, im As Bitmap)
        State(operaid) = runState
        If runState = RunState.Succese Then
            OnTriggerComplete(operaid, im)
        End If
    End Sub
    Public Sub Run()
        ' With no operations, Run returns early and the callbacks are not installed.
        Dim n As Integer = cloneobject.visionOperates.Count
        If n = 0 Then Exit Sub
        For i As Integer = 0 To n - 1
            OrgX(i) = cloneobject.visionOperates(i).GetoX
            OrgY(i) = cloneobject.visionOperates(i).GetoY
            Ratio(i) = cloneobject.visionOperates(i).GetScale
            State(i) = RunState.Idle
        Next
        ' Each shared callback is replaced rather than combined, so the instance that last called
        ' Run receives the updates.
        VisionOperate.ImageOriginX = AddressOf OriginXChanged
        VisionOperate.ImageOriginY = AddressOf OriginYChanged
        VisionOperate.ImageScale = AddressOf RatioChanged
        VisionOperate.States = AddressOf StatesChanged
    End Sub

    Public Sub Close()
        ' Shutdown is left entirely to the base class's FromClose.
        MyBase.FromClose()
    End Sub
End Class

End Namespace
