<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Test rig: a thread with a message loop for the forms (their default instances belong to it),
''' a working folder with the shipped data files, and socat linking COM4 there to the test's own
''' end, CTRL, where the test plays the controller; or to the controller stand-in.
''' </summary>
Public NotInheritable Class Rig
    Implements IDisposable

    Private Shared ui As Control

    Public Shared Function OnUi(Of T)(f As Func(Of T)) As T
        If ui Is Nothing Then
            Dim ready As New ManualResetEvent(False)
            Dim loopThread As New Thread(
                Sub()
                    ui = New Control()
                    ui.CreateControl()
                    ready.Set()
                    Application.Run()
                End Sub)
            loopThread.IsBackground = True
            loopThread.Start()
            ready.WaitOne()
        End If
        Return CType(ui.Invoke(f), T)
    End Function

    Public Shared Sub OnUi(a As Action)
        OnUi(Function()
                 a()
                 Return True
             End Function)
    End Sub

    ''' <summary>
    ''' Polls the condition on the forms' thread for up to the given seconds.
    ''' </summary>
    Public Shared Function WaitFor(condition As Func(Of Boolean), Optional seconds As Integer = 5) As Boolean
        Dim limit = Now.AddSeconds(seconds)
        Do Until OnUi(condition)
            If Now > limit Then Return False
            Thread.Sleep(20)
        Loop
        Return True
    End Function

    ''' <summary>
    ''' Runs a call that opens a modal dialog, and answers the dialog with the given action once
    ''' it shows. Returns the dialog's form, or Nothing when none opened.
    ''' </summary>
    Public Shared Function AnswerDialog(opener As Action, answer As Action(Of Form)) As Form
        Dim dialog As Form = Nothing
        OnUi(Sub()
                 Dim known = Application.OpenForms.Cast(Of Form).ToList()
                 Dim poll As New Windows.Forms.Timer With {.Interval = 50}
                 AddHandler poll.Tick,
                     Sub()
                         dialog = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) Not known.Contains(f))
                         If dialog Is Nothing Then Exit Sub
                         poll.Stop()
                         answer(dialog)
                     End Sub
                 poll.Start()
                 opener()
                 poll.Stop()
             End Sub)
        Return dialog
    End Function

    ''' <summary>
    ''' Train t's nine bytes in a frame: header, speed, current, previous, next, next-next, block
    ''' change, point, aux.
    ''' </summary>
    Public Shared Function Block(frame As Byte(), t As Integer) As Integer()
        Return frame.Skip(2 + 9 * t).Take(9).Select(Function(b) CInt(b)).ToArray()
    End Function

    ''' <summary>
    ''' A point's six positions: forward in, next, out, then reverse in, next, out.
    ''' </summary>
    Public Shared Function Positions(p As Form1.pnt) As Integer()
        Return {p.正In位置, p.正Next位置, p.正Out位置, p.逆In位置, p.逆Next位置, p.逆Out位置}
    End Function

    ''' <summary>
    ''' The colour that the screen shows at a point of a form's client area.
    ''' </summary>
    Public Shared Function ColorAt(form As Form, x As Integer, y As Integer) As Integer
        Return OnUi(Function()
                        Using shot As New Bitmap(1, 1), g = Graphics.FromImage(shot)
                            g.CopyFromScreen(form.PointToScreen(New Point(x, y)), Point.Empty, New Size(1, 1))
                            Return shot.GetPixel(0, 0).ToArgb()
                        End Using
                    End Function)
    End Function

    Private ReadOnly link As Process
    Private ctrlIn, ctrlOut As FileStream
    Private ReadOnly frames As New List(Of Byte())

    ''' <summary>
    ''' With a controller, COM4 leads to the controller stand-in; else to CTRL.
    ''' </summary>
    Public Sub New(Optional controller As Boolean = False)
        Dim folder = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(folder)
        For Each name In {"設定.csv", "data.ini", "kukan.csv"}
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, name), Path.Combine(folder, name))
        Next
        Directory.SetCurrentDirectory(folder)
        Dim peer = If(controller,
                      """EXEC:mono " & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "controller.exe") & """",
                      "pty,raw,echo=0,link=CTRL")
        link = Process.Start(New ProcessStartInfo("socat", "pty,raw,echo=0,link=COM4 " & peer) With {.UseShellExecute = False, .RedirectStandardError = controller})
        If controller Then
            ' As the README's start: Form1's first frame waits until the stand-in says it reads.
            Dim ready As New ManualResetEvent(False)
            AddHandler link.ErrorDataReceived, Sub(sender, e) If e.Data = "ready" Then ready.Set()
            link.BeginErrorReadLine()
            ready.WaitOne()
            Exit Sub
        End If
        Do Until File.Exists("COM4") AndAlso File.Exists("CTRL")
            Thread.Sleep(20)
        Loop
        ctrlOut = New FileStream("CTRL", FileMode.Open, FileAccess.Write, FileShare.ReadWrite)
        ctrlIn = New FileStream("CTRL", FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
        Dim reader As New Thread(AddressOf ReadFrames) With {.IsBackground = True}
        reader.Start()
    End Sub

    Public ReadOnly Property Form1 As Form1
        Get
            Return OnUi(Function() Global.amrc1.My.MyProject.Forms.Form1)
        End Get
    End Property

    Public Shared ReadOnly Property Table As Form2
        Get
            Return OnUi(Function() Global.amrc1.My.MyProject.Forms.Form2)
        End Get
    End Property

    Public Shared ReadOnly Property Map As Form3
        Get
            Return OnUi(Function() Global.amrc1.My.MyProject.Forms.Form3)
        End Get
    End Property

    ''' <summary>
    ''' Shows Form1 as the program starts it, running Form1_Load.
    ''' </summary>
    Public Function Start() As Form1
        OnUi(Sub() Form1.Show())
        Return Form1
    End Function

    Private Sub ReadFrames()
        Dim buf As New List(Of Byte)
        Dim chunk(4095) As Byte
        Try
            Do
                Dim n = ctrlIn.Read(chunk, 0, chunk.Length)
                If n = 0 Then Exit Do
                buf.AddRange(chunk.Take(n))
                Do While buf.Count >= 102
                    If buf(0) = 85 AndAlso buf(1) = 170 Then
                        SyncLock frames
                            frames.Add(buf.Take(102).ToArray())
                        End SyncLock
                        buf.RemoveRange(0, 102)
                    Else
                        buf.RemoveAt(0)
                    End If
                Loop
            Loop
        Catch ex As IOException
        End Try
    End Sub

    ''' <summary>
    ''' The first frame written from now on that meets the condition, or Nothing after five
    ''' seconds.
    ''' </summary>
    Public Function NextFrame(Optional condition As Func(Of Byte(), Boolean) = Nothing) As Byte()
        Dim seen As Integer
        SyncLock frames
            seen = frames.Count
        End SyncLock
        Dim limit = Now.AddSeconds(5)
        Do While Now < limit
            SyncLock frames
                Do While seen < frames.Count
                    seen += 1
                    If condition Is Nothing OrElse condition(frames(seen - 1)) Then Return frames(seen - 1)
                Loop
            End SyncLock
            Thread.Sleep(20)
        Loop
        Return Nothing
    End Function

    ''' <summary>
    ''' A report that gives each train its set positions, as the controller reports them after
    ''' a full transfer.
    ''' </summary>
    Public Function Echo() As Byte()
        Dim r(99) As Byte
        OnUi(Sub()
                 For i = 0 To 5
                     r(10 * i + 4) = Form1.列車(i).現位置set
                     r(10 * i + 5) = Form1.列車(i).前位置set
                     r(10 * i + 6) = Form1.列車(i).次位置set
                     r(10 * i + 7) = Form1.列車(i).次々位置set
                 Next
             End Sub)
        Return r
    End Function

    ''' <summary>
    ''' Sends a report, byte 99 set to the sum of bytes 0 to 98 unless a wrong one is asked for,
    ''' after the given bytes, and waits until the receive_data that Form1's DataReceived handler
    ''' queued has run.
    ''' </summary>
    Public Sub Report(r As Byte(), Optional badSum As Boolean = False, Optional before As Byte() = Nothing)
        r(99) = (r.Take(99).Sum(Function(b) CInt(b)) + If(badSum, 1, 0)) Mod 256
        Dim taken As New ManualResetEvent(False)
        Dim handler As Ports.SerialDataReceivedEventHandler = Sub(s, e) taken.Set()
        Dim port = Form1.SerialPort1
        AddHandler port.DataReceived, handler
        Dim bytes = If(before, {}).Concat(r).ToArray()
        ctrlOut.Write(bytes, 0, bytes.Length)
        ctrlOut.Flush()
        Assert.True(taken.WaitOne(5000))
        RemoveHandler port.DataReceived, handler
        OnUi(Function() True)
    End Sub

    ''' <summary>
    ''' Starts Form1, ends its start-up phase by echoing train 0's set positions, and reports
    ''' the trains once more, as a running controller does.
    ''' </summary>
    Public Function Running() As Form1
        Start()
        Report(Echo())
        Report(Echo())
        Return Form1
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        OnUi(Sub()
                 For Each f In Application.OpenForms.Cast(Of Form).Where(Function(x) Not TypeOf x Is Form3).ToList()
                     f.Close()
                 Next
             End Sub)
        link.Kill()
        link.WaitForExit()
    End Sub

End Class
