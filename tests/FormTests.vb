' Runs the real Form1 as the program does, against the device stand-in. All tests sit in this one
' class, so that xunit runs them one at a time: there is one device link.
Public Class FormTests

    ''' <summary>
    ''' Closes each message box that comes up, as a person clicking OK, and keeps its text.
    ''' </summary>
    Private Class BoxCloser
        Implements IDisposable

        ''' <summary>
        ''' Texts of the closed boxes, in the order they were closed; tests compare it with the
        ''' exact list of boxes they expect.
        ''' </summary>
        Public ReadOnly Texts As New List(Of String)
        ''' <summary>
        ''' A Windows Forms timer ticks on the thread that pumps messages, so it also fires inside a
        ''' modal box's own loop or during WaitFor's DoEvents.
        ''' </summary>
        Private WithEvents Ticker As New Timer With {.Interval = 100}

        Public Sub New()
            Ticker.Start()
        End Sub

        Private Sub Ticker_Tick(sender As Object, e As EventArgs) Handles Ticker.Tick
            For Each f As Form In Application.OpenForms
                ' The box type is not public, so it is found by its type name and its text is read
                ' from the private msgbox_text field through reflection.
                If f.GetType().Name = "MessageBoxForm" Then
                    Texts.Add(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f))
                    f.Close()
                    ' At most one box is closed per tick, because closing it changes
                    ' Application.OpenForms while the loop walks it.
                    Exit For
                End If
            Next
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Stopping the timer ends the closing of boxes once the test's Using block is done.
            Ticker.Dispose()
        End Sub
    End Class

    ''' <summary>
    ''' The device stand-in as a process, linked at /dev/ttyUSB0; Lines holds what it prints.
    ''' </summary>
    Private Class Unit
        Implements IDisposable

        Private ReadOnly Proc As Process
        Private ReadOnly Lines As New List(Of String)

        Public Sub New()
            Dim info As New ProcessStartInfo("mono", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BvcmDevice.exe"))
            info.UseShellExecute = False
            info.RedirectStandardInput = True
            info.RedirectStandardOutput = True
            Proc = Process.Start(info)
            ' Output lines arrive on another thread, so Lines is locked both where lines are added
            ' and where they are read; the Nothing that ends the stream is skipped.
            AddHandler Proc.OutputDataReceived, Sub(sender, e)
                                                    SyncLock Lines
                                                        If e.Data IsNot Nothing Then Lines.Add(e.Data)
                                                    End SyncLock
                                                End Sub
            Proc.BeginOutputReadLine()
            ' Reply lines start with "-> " and have no leading space, so only the "port -> slave"
            ' line printed after the link is made matches; once it appears, the port exists for
            ' Form1.
            Assert.True(WaitFor(Function() Commands(" -> ").Count = 1), "the stand-in did not start")
        End Sub

        Public Sub Send(line As String)
            Proc.StandardInput.WriteLine(line)
        End Sub

        ''' <summary>
        ''' The first field of each printed line that starts with prefix.
        ''' </summary>
        Public Function Commands(Optional prefix As String = "<- ") As List(Of String)
            SyncLock Lines
                ' With the default prefix each received frame "<- Name,fields,sum" gives Name, so
                ' tests can compare the order of commands the form sent.
                Return Lines.Where(Function(l) l.Contains(prefix)).Select(Function(l) l.Replace(prefix, "").Split(","c)(0)).ToList()
            End SyncLock
        End Function

        ''' <summary>
        ''' Each frame that the stand-in got, whole.
        ''' </summary>
        Public Function Frames() As List(Of String)
            SyncLock Lines
                ' Whole frames keep their fields and checksum, so a resent frame can be checked
                ' against the first send.
                Return Lines.Where(Function(l) l.StartsWith("<- ")).ToList()
            End SyncLock
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            Proc.Kill()
            Proc.WaitForExit()
            ' The link is deleted so that a later test without a Unit finds no device at the port.
            File.Delete("/dev/ttyUSB0")
        End Sub
    End Class

    ''' <summary>
    ''' Lets the form's events and Timer1 run until cond holds; False after the time is up.
    ''' </summary>
    Private Shared Function WaitFor(cond As Func(Of Boolean), Optional seconds As Double = 3) As Boolean
        Dim sw As Stopwatch = Stopwatch.StartNew()

        ' DoEvents lets Timer1, the form's events and BoxCloser's timer run on this thread between
        ' checks; the sleep keeps the loop from spinning.
        Do Until cond()
            If sw.Elapsed.TotalSeconds > seconds Then
                Return False
            End If
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
        Return True
    End Function

    <Fact>
    Public Sub NoDeviceSaysNotConnectedAndCloses()
        ' With no Unit nothing is linked at the port, so Show itself brings up the box, which
        ' BoxCloser closes from within its loop.
        Using boxes As New BoxCloser, form As New Form1
            form.Show()

            Assert.Equal({"BVCM-MIF-02_Easy: 接続されていません"}, boxes.Texts)
            Assert.True(form.IsDisposed)
        End Using
    End Sub

    <Fact>
    Public Sub ConnectShowsPricesAndChangeState()
        Using unit As New Unit, boxes As New BoxCloser, form As New Form1
            unit.Send("change 0")
            form.Show()

            Assert.Equal({"\1000", "\3000", "\2500"}, {form.Label1.Text, form.Label2.Text, form.Label3.Text})
            Assert.Equal("01 (hex)", form.Label9.Text)
            Assert.True(WaitFor(Function() unit.Commands().Count = 3))
            Assert.Equal({"GetVersion", "Standby", "GetStatus"}, unit.Commands())
            Assert.Empty(boxes.Texts)
        End Using
    End Sub

    <Fact>
    Public Sub NotReadyAtStartSendsLineResetThenStandby()
        Using unit As New Unit, boxes As New BoxCloser, form As New Form1
            unit.Send("notready")
            form.Show()

            Assert.Equal("\1000", form.Label1.Text)
            Assert.True(WaitFor(Function() unit.Commands().Count = 5))
            Assert.Equal({"GetVersion", "Standby", "LineReset", "Standby", "GetStatus"}, unit.Commands())
            Assert.Empty(boxes.Texts)
        End Using
    End Sub

    <Fact>
    Public Sub SellShowsMoneyThenPaidForFiveSeconds()
        Using unit As New Unit, boxes As New BoxCloser, form As New Form1
            form.Show()
            form.Button2.PerformClick()

            Assert.Equal("3000", form.TextBox1.Text)
            Assert.True(form.Label6.Visible)
            Assert.Equal("お金を入れてください", form.Label6.Text)
            Assert.True(WaitFor(Function() unit.Commands().Contains("SetAmount")))

            unit.Send("1000")
            Assert.True(WaitFor(Function() form.TextBox2.Text = "1000"))
            unit.Send("2000")
            ' 1000 then 2000 reach the price 3000, so due = 0, Result is 1 and Amount is set to
            ' 3000.
            Assert.True(WaitFor(Function() form.Label6.Text = "決済完了　　3000円"))
            Dim shown As Stopwatch = Stopwatch.StartNew()
            Assert.True(WaitFor(Function() Not form.Timer1.Enabled, 8))
            ' The range allows for the 10 ms polling and timer slack around the five seconds.
            Assert.InRange(shown.Elapsed.TotalSeconds, 4.5, 6.5)

            Assert.Equal("0", form.TextBox1.Text)
            Assert.False(form.Label6.Visible)
            Assert.Empty(boxes.Texts)
        End Using
    End Sub

    <Fact>
    Public Sub CancelOnlyDuringASaleAndHandsMoneyBack()
        Using unit As New Unit, boxes As New BoxCloser, form As New Form1
            form.Show()
            ' Pressed outside a sale, Button4 sends nothing: the command list checked below holds
            ' exactly one Cancel.
            form.Button4.PerformClick()
            form.Button1.PerformClick()
            unit.Send("500")
            Assert.True(WaitFor(Function() form.TextBox2.Text = "500"))

            form.Button4.PerformClick()

            Assert.Equal("0", form.TextBox1.Text)
            Assert.False(form.Label6.Visible)
            Assert.True(WaitFor(Function() Not form.Timer1.Enabled))
            Assert.Equal("0", form.TextBox2.Text)
            ' GetStatus frames are left out because how many are sent depends on timing.
            Assert.Equal({"GetVersion", "Standby", "SetAmount", "Cancel"}, unit.Commands().Where(Function(c) c <> "GetStatus"))
            Assert.Empty(boxes.Texts)
        End Using
    End Sub

    <Fact>
    Public Sub ChangeNotPaidBackShowsInRedThenEnds()
        Using unit As New Unit, boxes As New BoxCloser, form As New Form1
            unit.Send("change 500")
            form.Show()
            form.Button1.PerformClick()
            unit.Send("5000")

            Assert.True(WaitFor(Function() form.Label6.Text = "返金不能金額　　3500円"))
            Assert.Equal(Color.Red, form.Label6.ForeColor)
            Assert.Equal("01 (hex)", form.Label9.Text)
            Assert.True(WaitFor(Function() Not form.Timer1.Enabled, 8))
            Assert.Equal("0", form.TextBox1.Text)
            Assert.False(form.Label6.Visible)
            Assert.Empty(boxes.Texts)
        End Using
    End Sub

    <Fact>
    Public Sub CommunicationFailureSaysSoAndCloses()
        Using unit As New Unit, boxes As New BoxCloser, form As New Form1
            form.Show()
            ' A frame that the unit did not answer is sent again as it was.
            unit.Send("drop")
            Threading.Thread.Sleep(200)
            form.Button1.PerformClick()
            ' The check follows the click with no wait, so the unanswered frame and its identical
            ' resend both happen within the click.
            Assert.Equal({"<- SetAmount,1000,0,15", "<- SetAmount,1000,0,15"}, unit.Frames().Where(Function(f) f.StartsWith("<- SetAmount")))
            unit.Send("off")

            Assert.True(WaitFor(Function() boxes.Texts.Count > 0, 5))
            Assert.True(WaitFor(Function() form.IsDisposed, 3))
            Assert.Equal({"BVCM-MIF-02_Easy: 通信異常"}, boxes.Texts)
        End Using
    End Sub

    <Fact>
    Public Sub CommunicationFailureOnAPickDuringASaleShowsOneBox()
        Using unit As New Unit, boxes As New BoxCloser, form As New Form1
            form.Show()
            form.Button1.PerformClick()
            unit.Send("off")
            Threading.Thread.Sleep(200)
            form.Button2.PerformClick()

            Assert.True(form.IsDisposed)
            Assert.Equal({"BVCM-MIF-02_Easy: 通信異常"}, boxes.Texts)
        End Using
    End Sub

End Class
