' A stand-in for the BVCM bill and coin unit on a serial port, for trying the program without the
' device. It opens a pseudo-terminal, links the port name to its slave, answers the frames that
' Form1 sends and prints each frame it gets and sends. Lines typed on its standard input:
'   a whole number   puts that much money in
'   change N         sets the change the unit holds (it starts with 10000)
'   notready         makes the unit not ready until LineReset
'   off              makes it stop answering, the port staying open
'   drop             makes it not answer the next frame, as if that frame were lost on the line
' Start: mono BvcmDevice.exe [port]    (port: /dev/ttyUSB0 when none is given)
Module Device

    Private Const O_RDWR As Integer = 2
    Private Const O_NOCTTY As Integer = &H100

    <DllImport("libc")> Private Function posix_openpt(flags As Integer) As Integer
    End Function
    <DllImport("libc")> Private Function grantpt(fd As Integer) As Integer
    End Function
    <DllImport("libc")> Private Function unlockpt(fd As Integer) As Integer
    End Function
    <DllImport("libc")> Private Function ptsname(fd As Integer) As IntPtr
    End Function
    <DllImport("libc")> Private Function open(path As String, flags As Integer) As Integer
    End Function
    <DllImport("libc")> Private Function symlink(target As String, linkpath As String) As Integer
    End Function
    <DllImport("libc")> Private Function read(fd As Integer, buf As Byte(), count As IntPtr) As IntPtr
    End Function
    <DllImport("libc")> Private Function write(fd As Integer, buf As Byte(), count As IntPtr) As IntPtr
    End Function

    Dim Master As Integer
    Dim Gate As New Object

    Dim Ready As Boolean = True
    Dim Answering As Boolean = True
    Dim Dropping As Boolean = False
    Dim State As Integer = 1         ' 01 idle, 02 taking money for a sale, 05 sale ended
    Dim Result As Integer            ' 0, 1 paid, 2 change that could not be paid back
    Dim Price As Integer
    Dim Amount As Integer
    Dim Change As Integer = 10000

    Sub Main(args As String())
        Dim port As String = If(args.Length > 0, args(0), "/dev/ttyUSB0")
        Dim slave As String
        Dim line As String

        Master = posix_openpt(O_RDWR Or O_NOCTTY)
        If Master < 0 OrElse grantpt(Master) <> 0 OrElse unlockpt(Master) <> 0 Then
            Throw New IOException("no pseudo-terminal")
        End If
        slave = Marshal.PtrToStringAnsi(ptsname(Master))

        ' The slave stays open here, because reading the master fails while no slave is open.
        open(slave, O_RDWR Or O_NOCTTY)

        File.Delete(port)
        If symlink(slave, port) <> 0 Then
            Throw New IOException("cannot link " & port)
        End If
        Console.WriteLine(port & " -> " & slave)

        Dim reader As New Threading.Thread(AddressOf ReadFrames)
        reader.IsBackground = True
        reader.Start()

        line = Console.ReadLine()
        Do While line IsNot Nothing
            SyncLock Gate
                TakeLine(line.Trim())
            End SyncLock
            line = Console.ReadLine()
        Loop
    End Sub

    Private Sub TakeLine(line As String)
        Dim money As Integer

        If Integer.TryParse(line, money) Then
            PutMoney(money)
        ElseIf line.StartsWith("change ") Then
            Change = CInt(line.Substring(7))
        ElseIf line = "notready" Then
            Ready = False
        ElseIf line = "off" Then
            Answering = False
        ElseIf line = "drop" Then
            Dropping = True
        End If
    End Sub

    ''' <summary>
    ''' Money counts only during a sale. Once it reaches the price, the change is paid from what
    ''' the unit holds; what it cannot pay is reported with result 2.
    ''' </summary>
    Private Sub PutMoney(money As Integer)
        Dim due As Integer

        If State <> 2 Then
            Return
        End If

        Amount = Amount + money
        If Amount >= Price Then
            due = Amount - Price
            State = 5
            If Change >= due Then
                Change = Change - due
                Result = 1
                Amount = Price
            Else
                Result = 2
                Amount = due - Change
                Change = 0
            End If
        End If
    End Sub

    Private Sub ReadFrames()
        Dim buf(0) As Byte
        Dim frame As New StringBuilder

        Do While read(Master, buf, New IntPtr(1)).ToInt32() = 1
            If buf(0) = 13 Then
                SyncLock Gate
                    TakeFrame(frame.ToString())
                End SyncLock
                frame.Clear()
            Else
                frame.Append(Chr(buf(0)))
            End If
        Loop
    End Sub

    ''' <summary>
    ''' Answers a frame whose checksum is right with one status frame:
    ''' OK,SS,CC,HH,EE,R,AMOUNT, and its checksum. Fields after the price are ignored.
    ''' </summary>
    Private Sub TakeFrame(frame As String)
        Dim body As String
        Dim fields As String()
        Dim reply As String = "OK"

        Console.WriteLine("<- " & frame)
        If Not Answering OrElse frame.Length < 2 Then
            Return
        End If
        If Dropping Then
            Dropping = False
            Return
        End If
        body = frame.Substring(0, frame.Length - 2)
        If CheckSum(body) <> frame.Substring(frame.Length - 2) Then
            Return
        End If

        fields = body.Split(","c)
        Select Case fields(0)
            Case "GetVersion", "GetStatus"
            Case "Standby"
                If Not Ready Then
                    reply = "NG"
                End If
            Case "LineReset"
                Ready = True
            Case "SetAmount"
                State = 2
                Price = CInt(fields(1))
                Amount = 0
                Result = 0
            Case "Cancel"
                ' The money put in is handed back.
                If State = 2 Then
                    State = 1
                    Amount = 0
                End If
            Case Else
                Return
        End Select

        reply = String.Format("{0},{1:X2},00,{2:X2},{3:X2},{4},{5},", reply, State,
                              If(Change > 0, 0, 1), If(Ready, 0, 1), Result, Amount)
        reply = reply & CheckSum(reply)
        Console.WriteLine("-> " & reply)
        Dim bytes As Byte() = Encoding.ASCII.GetBytes(reply & vbCr)
        write(Master, bytes, New IntPtr(bytes.Length))

        ' A sale's end is reported once; then the unit is idle again.
        If State = 5 Then
            State = 1
            Result = 0
            Amount = 0
        End If
    End Sub

    ''' <summary>
    ''' The low byte of the sum of the character codes, as two upper-case hex digits.
    ''' </summary>
    Private Function CheckSum(text As String) As String
        Dim sum As Integer = 0

        For Each c As Char In text
            sum = sum + AscW(c)
        Next

        Return (sum Mod &H100).ToString("X2")
    End Function

End Module
