' Runs a payment form that finds a device on a serial port by sending GetVersion to each port in
' turn, then drives it with text commands. Each command goes through CommandShell, then
' ExecCommand (which adds a comma, a two-digit hex checksum and CR), then GetResponse (which reads
' up to CR and checks the reply's checksum). The checked reply is left in the shared
' ResponseBuffer, and ParseResponse splits it into the Respons* fields. Because each exchange
' overwrites ResponseBuffer, ParseResponse must run right after the CommandShell whose reply it
' reads. The item buttons send SetAmount and start Timer1, which polls GetStatus and updates the
' labels.
Imports System.IO.Ports
Imports System.Diagnostics
Imports System.Threading

Public Class Form1

    ''' <summary>
    ''' Used both as the port's read and write timeout and as GetChar's wait per byte, so a whole
    ''' reply may take longer than 500 ms as long as each byte arrives within 500 ms.
    ''' </summary>
    Private Const SERIAL_TIMEOUT As Integer = 500
    ''' <summary>
    ''' Caps a reply, including its CR; a reply that reaches this length without a CR is treated as
    ''' a failure.
    ''' </summary>
    Private Const BUFFER_SIZE As Integer = 256

    Dim Total As Integer
    Dim Cache As Integer

    Dim serialPortBVCM As New SerialPort
    Dim ListBox1 As New ListBox

    Dim PortBVCM As String
    Dim CommandBuffer As String
    Dim ResponseBuffer As String
    Dim DisplayFlag As Boolean = False

    ''' <summary>
    ''' Filled by ParseResponse from the fields of the last reply and kept until a later reply
    ''' overwrites them; a non-OK reply clears most of them but not ResponsSettledResult.
    ''' </summary>
    Dim ResponsStatus As Boolean
    Dim ResponsBvcmStatus As Byte
    Dim ResponsCancelStatus As Boolean
    Dim ResponsChangeStatus As Byte
    Dim ResponsErrorStatus As Byte
    Dim ResponsSettledResult As Integer
    Dim ResponsTotalAmount As Integer

    Private Const ITEM1_PRICE As Integer = 1000 ' Item-1 price
    Private Const ITEM2_PRICE As Integer = 3000 ' Item-2 price
    Private Const ITEM3_PRICE As Integer = 2500 ' Item-3 price

    ''' <summary>
    ''' Any exception while configuring or opening the port returns False, so callers only learn
    ''' success or failure.
    ''' </summary>
    Public Function Serial_Open(comportNo As String) As Boolean
        Try
            If serialPortBVCM.IsOpen = True Then
                serialPortBVCM.Close()
            End If

            serialPortBVCM.BaudRate = 38400
            serialPortBVCM.DataBits = 8
            serialPortBVCM.StopBits = StopBits.One
            serialPortBVCM.Parity = Parity.None
            serialPortBVCM.PortName = comportNo
            ' WriteLine then ends every command with CR, the same byte GetResponse waits for to
            ' end a reply.
            serialPortBVCM.NewLine = vbCr
            serialPortBVCM.RtsEnable = True
            serialPortBVCM.DtrEnable = True
            serialPortBVCM.ReadTimeout = SERIAL_TIMEOUT
            serialPortBVCM.WriteTimeout = SERIAL_TIMEOUT

            serialPortBVCM.Open()
        Catch ex As Exception
            Return False
        End Try

        Return True
    End Function

    Private Sub GetSerialPortNames()
        For Each sp As String In My.Computer.Ports.SerialPortNames
            ListBox1.Items.Add(sp)
        Next
    End Sub

    ''' <summary>
    ''' The first port that gives a checksum-valid reply to GetVersion wins and stays open; PortBVCM
    ''' stays empty when no port answers.
    ''' </summary>
    Private Sub ScanSerialPort()
        Dim index As Integer
        Dim item As String
        Dim bret As Boolean

        PortBVCM = ""

        For index = 1 To ListBox1.Items.Count
            ListBox1.ClearSelected()
            ' The ListBox is 0-based while the loop counts from 1, hence index - 1.
            ListBox1.SetSelected(index - 1, True)
            item = ListBox1.SelectedItem

            bret = CheckBvcmPort(item)

            If bret = True Then
                PortBVCM = item
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Only the framing and checksum of the reply are checked here; its content is never parsed.
    ''' </summary>
    Private Function CheckBvcmPort(portname As String) As Boolean
        Dim ret As Boolean

        ret = Serial_Open(portname)

        If ret = True Then
            CommandBuffer = "GetVersion"
            ret = ExecCommand(CommandBuffer, ResponseBuffer)
        Else
            serialPortBVCM.Close()
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Total is replaced rather than added to, so pressing Button1 and then Button2 sends
    ''' SetAmount,3000,0.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Total = ITEM1_PRICE
        TextBox1.Text = Total
        Me.Label6.Visible = True
        CommandShell("SetAmount," & Total.ToString & ",0")
        Me.Timer1.Enabled = True
        Me.ActiveControl = Nothing
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Total = ITEM2_PRICE
        TextBox1.Text = Total
        Me.Label6.Visible = True
        CommandShell("SetAmount," & Total.ToString & ",0")
        Me.Timer1.Enabled = True
        Me.ActiveControl = Nothing
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        Total = ITEM3_PRICE
        TextBox1.Text = Total
        Me.Label6.Visible = True
        CommandShell("SetAmount," & Total.ToString & ",0")
        Me.Timer1.Enabled = True
        Me.ActiveControl = Nothing
    End Sub

    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        ' Cancel is sent only when an amount is pending, so a second press does nothing but clear
        ' focus.
        If Total > 0 Then
            Total = 0
            TextBox1.Text = Total
            Me.Label6.Visible = False
            CommandShell("Cancel")
        End If
        Me.ActiveControl = Nothing
    End Sub

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ListBox1.SelectionMode = SelectionMode.One
        GetSerialPortNames()

        ScanSerialPort()

        If PortBVCM = "" Then
            MessageBox.Show("BVCM-MIF-02_Easy: 接続されていません")
            Me.Close()
            Exit Sub
        End If

        ' BVCM状況を取得する
        CommandShell("Standby")
        ' When the first Standby is not OK, LineReset is sent once and Standby is retried every
        ' second on the UI thread, until a reply is OK or the form is disposed.
        If ParseResponse() = False Then
            CommandShell("LineReset")
            Do Until Me.IsDisposed
                CommandShell("Standby")
                If ParseResponse() = True Then
                    Exit Do
                End If
                Threading.Thread.Sleep(1000)
            Loop
        End If

        Me.Label1.Text = "\" & ITEM1_PRICE
        Me.Label2.Text = "\" & ITEM2_PRICE
        Me.Label3.Text = "\" & ITEM3_PRICE

        ' This first GetStatus only fills Label9 before any polling starts.
        CommandShell("GetStatus")
        ParseResponse()

        ' X2 shows the byte as two hex digits, so 10 appears as 0A (hex).
        Me.Label9.Text = ResponsChangeStatus.ToString("X2") & " (hex)"
    End Sub

    ''' <summary>
    ''' Tries up to three times. If all fail, an error is shown and the form is closed. Once the form
    ''' is closed, nothing more is sent.
    ''' </summary>
    Private Sub CommandShell(cmnd As String)
        Dim bret As Boolean
        Dim retry As Integer

        If Me.IsDisposed Then
            Exit Sub
        End If

        For retry = 1 To 3
            ' CommandBuffer is reset on each try because ExecCommand adds the comma and checksum
            ' to it ByRef; without this, a retry would send the suffix twice.
            CommandBuffer = cmnd
            bret = ExecCommand(CommandBuffer, ResponseBuffer)
            If bret = True Then
                Exit For
            End If
        Next

        If bret = False Then
            ' The timer stops before the modal box, so no poll runs while the error is showing.
            Me.Timer1.Enabled = False
            MessageBox.Show("BVCM-MIF-02_Easy: 通信異常")
            Me.Close()
        End If

    End Sub

    Private Function ExecCommand(ByRef cmnd As String, ByRef rsps As String) As Boolean
        Dim bret As Boolean
        Dim cs As Byte

        ' The checksum covers the command plus this comma; for Standby, the bytes of "Standby,"
        ' sum to 769, 769 Mod 256 = 1, and the frame sent is "Standby,01" plus CR.
        cmnd = cmnd & ","

        cs = CalcSum(cmnd)

        cmnd = cmnd & cs.ToString("X2")

        ' Clears leftover bytes, such as the tail of an earlier timed-out reply, so they are not
        ' read as this reply.
        serialPortBVCM.DiscardInBuffer()
        serialPortBVCM.DiscardOutBuffer()

        serialPortBVCM.WriteLine(cmnd)

        bret = GetResponse(rsps)

        Return bret
    End Function

    Private Function CalcSum(ByRef txt As String) As Byte
        Dim index As Integer
        Dim oneChar As Char
        Dim sum As Integer

        sum = 0

        For index = 1 To txt.Length
            oneChar = Mid(txt, index, 1)
            sum = sum + Asc(oneChar)
        Next

        ' Mod &H100 keeps the sum in Byte range; the sum uses Asc, which matches the byte value
        ' for ASCII text.
        CalcSum = sum Mod &H100

    End Function

    ''' <summary>
    ''' Busy-polls BytesToRead with no sleep; on timeout or exception it returns False and leaves
    ''' chr unchanged.
    ''' </summary>
    Private Function GetChar(ByRef chr As Byte) As Boolean
        Dim sw As Stopwatch
        sw = New Stopwatch()
        Dim ret As Boolean = False

        Try
            ' 時間計測 (タイムアウト処理)
            sw.Start()

            Do While True
                If sw.ElapsedMilliseconds >= SERIAL_TIMEOUT Then
                    Exit Do
                End If

                If serialPortBVCM.BytesToRead > 0 Then
                    chr = serialPortBVCM.ReadByte()
                    ret = True
                    Exit Do
                End If

            Loop

            sw.Stop()

            Return ret
        Catch ex As Exception
            Return ret
        End Try
    End Function

    ''' <summary>
    ''' A reply must be a body, then two hex checksum digits, then CR, with the checksum taken over
    ''' the body: "OK,C6" plus CR passes because O, K and comma sum to 198, which is C6.
    ''' </summary>
    Private Function GetResponse(ByRef rsps As String) As Boolean
        Dim bret As Boolean
        Dim rcvByte As Byte

        Try
            ' 応答受信
            rsps = ""
            Do While True
                bret = GetChar(rcvByte)
                If bret = False Then
                    Exit Do
                End If

                rsps = rsps & Chr(rcvByte)

                If rcvByte = 13 Then
                    Exit Do
                End If

                If rsps.Length >= BUFFER_SIZE Then
                    bret = False
                    Exit Do
                End If
            Loop

            ' 応答チェック
            If bret = True Then
                Dim sum As Byte
                Dim csStr As String
                Dim cs As Byte

                ' A reply too short for these cuts, or with a non-hex checksum, throws, and the
                ' Catch turns that into False.
                rsps = Microsoft.VisualBasic.Left(rsps, rsps.Length - 1)
                csStr = Mid(rsps, rsps.Length - 1, 2)
                cs = Convert.ToByte(csStr, 16)
                rsps = Microsoft.VisualBasic.Left(rsps, rsps.Length - 2)
                sum = CalcSum(rsps)

                If sum <> cs Then
                    rsps = ""
                    bret = False
                End If
            Else
                rsps = ""
            End If

            Return bret

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Walks at most seven comma-separated fields of ResponseBuffer in order: the OK status, three
    ''' hex bytes (device state, cancel flag, change status), an error byte, then the settled result
    ''' and the total as decimal numbers. Returns True only when the first field is OK.
    ''' </summary>
    Private Function ParseResponse() As Boolean
        Dim sp1 As Integer
        Dim sp2 As Integer
        Dim index As Integer
        Dim endloop As Boolean
        Dim item As String
        Dim ret As Boolean

        ret = False
        sp1 = 1
        index = 1

        Do While index <= 7
            endloop = False

            sp2 = sp1

            ' 項目の切り出し
            Do While True
                ' Mid returns an empty string past the end, so the scan stops at the next comma or
                ' at the end of the text.
                If Mid(ResponseBuffer, sp2, 1) = "," Or sp2 > Len(ResponseBuffer) Then
                    Exit Do
                Else
                    sp2 = sp2 + 1
                End If
            Loop

            If sp2 = sp1 Then
                item = ""
            Else
                item = Mid(ResponseBuffer, sp1, sp2 - sp1)
            End If

            ' Moves past the comma so the next field starts on its first character.
            sp1 = sp2 + 1

            Select Case index

                Case 1
                    If item = "OK" Then
                        ResponsStatus = True
                        ret = True
                    Else
                        ResponsStatus = False
                        ResponsBvcmStatus = 0
                        ResponsCancelStatus = False
                        ResponsChangeStatus = 0
                        ResponsErrorStatus = 0
                        ResponsTotalAmount = 0
                        ' A non-OK status ends the parse at once, so the later fields are never
                        ' read.
                        endloop = True
                    End If

                Case 2
                    ResponsBvcmStatus = Convert.ToByte(item, 16)

                Case 3
                    If Convert.ToByte(item, 16) = 0 Then
                        ResponsCancelStatus = False
                    Else
                        ResponsCancelStatus = True
                    End If

                Case 4
                    ResponsChangeStatus = Convert.ToByte(item, 16)

                Case 5
                    ResponsErrorStatus = Convert.ToByte(item, 16)

                Case 6
                    ResponsSettledResult = Convert.ToInt32(item)

                Case 7
                    ResponsTotalAmount = Convert.ToInt32(item)
                    ' TextBox2 keeps the raw total text, which Timer1_Tick compares with 0.
                    TextBox2.Text = item

            End Select

            If endloop = True Then
                Exit Do
            End If

            index = index + 1
        Loop

        Return ret

    End Function

    ''' <summary>
    ''' Polls the device on each tick: 300 ms normally, 5000 ms while a result message is showing.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Dim ret As Boolean

        ' Set when a result message goes up; the next tick, about 5 s later, hides it, restores
        ' the green prompt and returns to 300 ms polling.
        If DisplayFlag = True Then
            DisplayFlag = False
            Me.Label6.ForeColor = Color.Green
            Me.Label6.Text = "お金を入れてください"
            Me.Label6.Visible = False
            Me.Timer1.Interval = 300
        End If

        CommandShell("GetStatus")
        ret = ParseResponse()
        Me.Label9.Text = ResponsChangeStatus.ToString("X2") & " (hex)"

        ' State 1 with a zero total stops polling and clears the amount; the next item button
        ' starts polling again.
        If ResponsBvcmStatus = 1 And TextBox2.Text = 0 Then
            Total = 0
            TextBox1.Text = Total
            Me.Label6.Visible = False
            Me.Timer1.Enabled = False
            Return
        End If

        ' In state 5, result 1 shows the settled amount; result 2 with a positive total shows the
        ' amount in red, which stays red until DisplayFlag resets the colour.
        If ResponsBvcmStatus = 5 Then
            If ResponsSettledResult = 1 Then
                Me.Label6.Visible = True
                Me.Label6.Text = "決済完了　　"
                Me.Label6.Text &= ResponsTotalAmount
                Me.Label6.Text &= "円"
                Me.Timer1.Interval = 5000
                DisplayFlag = True
            End If

            If ResponsSettledResult = 2 And ResponsTotalAmount > 0 Then
                Me.Label6.ForeColor = Color.Red
                Me.Label6.Visible = True
                Me.Label6.Text = "返金不能金額　　"
                Me.Label6.Text &= ResponsTotalAmount
                Me.Label6.Text &= "円"
                Me.Timer1.Interval = 5000
                DisplayFlag = True
            End If

            Exit Sub
        End If


    End Sub
End Class
