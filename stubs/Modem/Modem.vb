' Stand-in for the ZALDEDOR GSM module (a device), so that ObroLix can be tried and tested here.
' Run under Mono in the folder the program runs in, it registers its ports in Mono's registry as
' the Windows drivers would (COM3 serial, COM4 USB), links ./COM3 and ./COM4 to pseudo-terminals,
' and answers the AT commands the program sends while the program's line settings match its own
' +IPR and +ICF. Carrier detect reaches the program through stubs/ptyline.c.
' Options: --gpio LLLL (levels of GPIO 19-22, default 0101), --no-sim, --busy N[,N],
' --no-answer N[,N], --dial-ms MS (default 1500).
Imports System.Runtime.InteropServices
Imports System.Text
Imports Microsoft.Win32

''' <summary>
''' Each Port opens a pseudo-terminal, keeps its slave open in raw mode at 115200, writes its
''' carrier state as 0 or 1 to a .cd file in MODEM_STUB_STATE or /tmp, and links the port name to
''' the slave. Main reads the options, registers the ports, then loops forever, polling both masters
''' for input with a 20 ms timeout. Bytes read go to Receive, which drops them unless LineMatches
''' finds the program's speed and frame equal to the port's +IPR and +ICF; otherwise it echoes,
''' edits and collects command lines for Execute. Tick runs on every port each pass, finishing a
''' pending dial once its time is up and leaving data mode after the escape.
''' </summary>
Public Module Modem
    <DllImport("libc", SetLastError:=True)> Private Function posix_openpt(ByVal flags As Integer) As Integer
    End Function
    <DllImport("libc")> Private Function grantpt(ByVal fd As Integer) As Integer
    End Function
    <DllImport("libc")> Private Function unlockpt(ByVal fd As Integer) As Integer
    End Function
    <DllImport("libc")> Private Function ptsname(ByVal fd As Integer) As IntPtr
    End Function
    <DllImport("libc", EntryPoint:="open")> Private Function open_(ByVal path As String, ByVal flags As Integer) As Integer
    End Function
    <DllImport("libc")> Private Function read(ByVal fd As Integer, ByVal buf As Byte(), ByVal count As IntPtr) As IntPtr
    End Function
    <DllImport("libc")> Private Function write(ByVal fd As Integer, ByVal buf As Byte(), ByVal count As IntPtr) As IntPtr
    End Function
    <DllImport("libc")> Private Function tcgetattr(ByVal fd As Integer, ByVal termios As Byte()) As Integer
    End Function
    <DllImport("libc")> Private Function tcsetattr(ByVal fd As Integer, ByVal action As Integer, ByVal termios As Byte()) As Integer
    End Function
    <DllImport("libc")> Private Sub cfmakeraw(ByVal termios As Byte())
    End Sub
    <DllImport("libc")> Private Function cfsetspeed(ByVal termios As Byte(), ByVal speed As UInteger) As Integer
    End Function
    <DllImport("libc")> Private Function symlink(ByVal target As String, ByVal link As String) As Integer
    End Function
    <DllImport("libc")> Private Function poll(<[In], Out> ByVal fds As PollFd(), ByVal nfds As UInteger, ByVal timeout As Integer) As Integer
    End Function

    <StructLayout(LayoutKind.Sequential)>
    Private Structure PollFd
        Public fd As Integer
        Public events As Short
        Public revents As Short
    End Structure

    ' termios c_cflag bits and speed codes of Linux.
    Private Const CSIZE As UInteger = &O60, CS7 As UInteger = &O40, CSTOPB As UInteger = &O100
    Private Const PARENB As UInteger = &O400, PARODD As UInteger = &O1000, CBAUD As UInteger = &O10017
    Private ReadOnly Speeds As New Dictionary(Of UInteger, Integer) From {
        {7, 300}, {8, 600}, {9, 1200}, {11, 2400}, {12, 4800}, {13, 9600}, {14, 19200}, {15, 38400},
        {&O10001, 57600}, {&O10002, 115200}}
    ' +ICF formats 1 to 6 of V.25ter: data bits, parity (P) or none (N), stop bits.
    Private ReadOnly Formats() As String = {"", "8N2", "8P1", "8N1", "7N2", "7P1", "7N1"}
    Private ReadOnly Guard As TimeSpan = TimeSpan.FromSeconds(1)

    Private Gpio As String = "0101"
    Private HasSim As Boolean = True
    Private Busy As New List(Of String)
    Private NoAnswer As New List(Of String)
    Private DialTime As Integer = 1500
    Private StateDir As String

    Public Sub Main(ByVal args() As String)
        For i = 0 To args.Length - 1
            Select Case args(i)
                Case "--gpio" : i += 1 : Gpio = args(i)
                Case "--no-sim" : HasSim = False
                Case "--busy" : i += 1 : Busy.AddRange(args(i).Split(","c))
                Case "--no-answer" : i += 1 : NoAnswer.AddRange(args(i).Split(","c))
                Case "--dial-ms" : i += 1 : DialTime = Integer.Parse(args(i))
            End Select
        Next
        StateDir = If(Environment.GetEnvironmentVariable("MODEM_STUB_STATE"), "/tmp")
        Dim ports() As Port = {New Port("COM3"), New Port("COM4")}
        Register()
        Console.WriteLine("modem ready: COM3 " & ports(0).Slave & ", COM4 " & ports(1).Slave)

        Dim fds(ports.Length - 1) As PollFd
        Dim buf(255) As Byte
        Do
            For i = 0 To ports.Length - 1
                fds(i).fd = ports(i).Master
                fds(i).events = 1
                fds(i).revents = 0
            Next
            poll(fds, CUInt(fds.Length), 20)
            For i = 0 To ports.Length - 1
                If (fds(i).revents And 1) <> 0 Then
                    Dim n = read(ports(i).Master, buf, New IntPtr(buf.Length)).ToInt32()
                    If n > 0 Then ports(i).Receive(buf, n)
                End If
                ports(i).Tick()
            Next
        Loop
    End Sub

    ''' <summary>What the Windows serial and USB drivers would list for the two ports.</summary>
    Private Sub Register()
        Using k = Registry.LocalMachine.CreateSubKey("HARDWARE\DEVICEMAP\SERIALCOMM")
            k.SetValue("\Device\Serial0", "COM3")
            k.SetValue("\Device\USBSER000", "COM4")
        End Using
        Using k = Registry.LocalMachine.CreateSubKey("SYSTEM\CurrentControlSet\Enum\USB\Vid_114f&Pid_1234\5&1a2b3c&0&1")
            k.SetValue("Mfg", "ZALDEDOR")
            Using p = k.CreateSubKey("Device Parameters")
                p.SetValue("PortName", "COM4")
            End Using
        End Using
    End Sub

    ''' <summary>One port of the module: a pseudo-terminal and the module's state behind it.</summary>
    Private Class Port
        Public ReadOnly Master As Integer
        Public ReadOnly Slave As String
        Private ReadOnly slaveFd As Integer
        Private ReadOnly carrierFile As String
        Private ReadOnly frameFile As String
        Private echo As Boolean = True
        Private ipr As Integer = 115200
        Private icf() As Integer = {3, 3}
        Private ifc() As Integer = {0, 0}
        Private ReadOnly line As New StringBuilder
        Private call_ As String = ""
        Private dataMode As Boolean
        Private dialing As String
        Private dialEnd As Date
        Private lastRx As Date = Date.MinValue
        Private pluses As Integer
        Private plusAt As Date

        Public Sub New(ByVal name As String)
            Master = posix_openpt(&H102)
            grantpt(Master)
            unlockpt(Master)
            Slave = Marshal.PtrToStringAnsi(ptsname(Master))
            ' Held open so the line settings last while the program closes and opens the port.
            slaveFd = open_(Slave, &H102)
            Dim t(59) As Byte
            tcgetattr(slaveFd, t)
            cfmakeraw(t)
            cfsetspeed(t, &O10002)
            tcsetattr(slaveFd, 0, t)
            carrierFile = IO.Path.Combine(StateDir, "pts" & Slave.Substring(9) & ".cd")
            SetCarrier(False)
            frameFile = IO.Path.ChangeExtension(carrierFile, ".cflag")
            IO.File.Delete(frameFile)
            IO.File.Delete(name)
            symlink(Slave, name)
        End Sub

        Private Sub SetCarrier(ByVal isOn As Boolean)
            IO.File.WriteAllText(carrierFile, If(isOn, "1", "0"))
        End Sub

        ''' <summary>True while the program's speed and frame are the module's own.</summary>
        Private Function LineMatches() As Boolean
            Dim t(59) As Byte
            tcgetattr(slaveFd, t)
            ' A pty keeps 8 data bits and no parity itself; stubs/ptyline.c keeps the program's frame.
            Dim cflag = If(IO.File.Exists(frameFile), UInteger.Parse(IO.File.ReadAllText(frameFile)), BitConverter.ToUInt32(t, 8))
            Dim speed As Integer = 0
            Speeds.TryGetValue(cflag And CBAUD, speed)
            Dim frame = If((cflag And CSIZE) = CS7, "7", "8") & If((cflag And PARENB) <> 0, "P", "N") & If((cflag And CSTOPB) <> 0, "2", "1")
            If (ipr <> 0 AndAlso speed <> ipr) OrElse frame <> Formats(icf(0)) Then Return False
            Return (cflag And PARENB) = 0 OrElse icf(1) = If((cflag And PARODD) <> 0, 0, 1)
        End Function

        Public Sub Receive(ByVal buf() As Byte, ByVal n As Integer)
            If Not LineMatches() Then Return
            For i = 0 To n - 1
                Dim c = ChrW(buf(i))
                If dialing IsNot Nothing Then
                    dialing = Nothing
                    Reply("NO CARRIER")
                End If
                ' In data mode the bytes are only counted toward the escape and then dropped,
                ' since no far end exists to pass them to; on a real call they would be carried to
                ' the other side.
                If dataMode Then
                    ' The escape: "+++" after a guard time of silence, then silence again (Tick).
                    pluses = If(c = "+"c AndAlso (pluses > 0 OrElse Date.Now - lastRx >= Guard), pluses + 1, 0)
                    plusAt = Date.Now
                ElseIf c = vbCr Then
                    If echo Then Send(vbCr)
                    Execute(line.ToString())
                    line.Clear()
                ElseIf c = vbBack Then
                    If line.Length > 0 Then line.Length -= 1
                ElseIf c <> vbLf Then
                    If echo Then Send(c)
                    line.Append(c)
                End If
                lastRx = Date.Now
            Next
        End Sub

        Public Sub Tick()
            If dataMode AndAlso pluses = 3 AndAlso Date.Now - plusAt >= Guard Then
                dataMode = False
                pluses = 0
                Reply("OK")
            End If
            If dialing IsNot Nothing AndAlso Date.Now >= dialEnd Then
                Dim number = dialing
                dialing = Nothing
                If Busy.Contains(number) Then
                    Reply("BUSY")
                ElseIf NoAnswer.Contains(number) Then
                    Reply("NO ANSWER")
                Else
                    call_ = number
                    dataMode = True
                    SetCarrier(True)
                    Reply("CONNECT 9600")
                End If
            End If
        End Sub

        Private Sub Send(ByVal text As String)
            Dim b = Encoding.ASCII.GetBytes(text)
            write(Master, b, New IntPtr(b.Length))
        End Sub

        Private Sub Reply(ByVal ParamArray texts() As String)
            For Each t In texts
                Send(vbCrLf & t & vbCrLf)
            Next
        End Sub

        ''' <summary>A command line; what stands before "AT" is ignored, as a module does.</summary>
        Private Sub Execute(ByVal text As String)
            Dim at = text.ToUpperInvariant().IndexOf("AT")
            If at = -1 Then Return
            Dim cmd = text.Substring(at + 2).ToUpperInvariant().Trim()
            Console.WriteLine(Slave & " << AT" & cmd)
            Dim arg = If(cmd.Contains("="), cmd.Substring(cmd.IndexOf("=") + 1), "")
            Dim values() As Integer = Nothing
            If cmd = "" OrElse cmd.StartsWith("&D") OrElse cmd.StartsWith("+WIND=") Then
                Reply("OK")
            ElseIf cmd = "E0" OrElse cmd = "E" OrElse cmd = "E1" Then
                echo = cmd = "E1"
                Reply("OK")
            ElseIf cmd.StartsWith("+WIOR=""GPIO") Then
                Dim gpioNumber As Integer
                If Integer.TryParse(cmd.Substring(11).Trim(""""c), gpioNumber) AndAlso gpioNumber >= 19 AndAlso gpioNumber <= 22 Then
                    Reply("+WIOR: " & Gpio(gpioNumber - 19), "OK")
                Else
                    Reply("ERROR")
                End If
            ElseIf cmd = "+CPIN?" Then
                If HasSim Then Reply("+CPIN: READY", "OK") Else Reply("+CME ERROR: 10")
            ElseIf cmd.StartsWith("D") AndAlso call_ = "" Then
                dialing = cmd.Substring(1).TrimStart("T"c, "P"c).TrimEnd(";"c)
                dialEnd = Date.Now.AddMilliseconds(DialTime)
            ElseIf cmd = "O" OrElse cmd = "O0" Then
                dataMode = call_ <> ""
                Reply(If(dataMode, "CONNECT 9600", "NO CARRIER"))
            ElseIf cmd = "H" OrElse cmd = "H0" Then
                call_ = ""
                SetCarrier(False)
                Reply("OK")
            ElseIf cmd = "+CLCC" Then
                If call_ <> "" Then Reply("+CLCC: 1,0,0,1,0,""" & call_ & """,129")
                Reply("OK")
            ElseIf cmd = "+IPR?" Then
                Reply("+IPR: " & ipr, "OK")
            ElseIf cmd = "+ICF?" Then
                Reply("+ICF: " & icf(0) & "," & icf(1), "OK")
            ElseIf cmd = "+IFC?" Then
                Reply("+IFC: " & ifc(0) & "," & ifc(1), "OK")
            ElseIf cmd.StartsWith("+IPR=") AndAlso Numbers(arg, values) AndAlso values.Length = 1 AndAlso (values(0) = 0 OrElse Speeds.ContainsValue(values(0))) Then
                Reply("OK")
                ipr = values(0)
            ElseIf cmd.StartsWith("+ICF=") AndAlso Numbers(arg, values) AndAlso values(0) >= 1 AndAlso values(0) <= 6 AndAlso (values.Length = 1 OrElse values(1) <= 3) Then
                Reply("OK")
                icf = {values(0), If(values.Length > 1, values(1), icf(1))}
            ElseIf cmd.StartsWith("+IFC=") AndAlso Numbers(arg, values) AndAlso values.Length = 2 AndAlso values.Max() <= 2 Then
                Reply("OK")
                ifc = values
            Else
                Reply("ERROR")
            End If
        End Sub

        Private Shared Function Numbers(ByVal text As String, ByRef values() As Integer) As Boolean
            Dim parts = text.Split(","c)
            values = New Integer(parts.Length - 1) {}
            For i = 0 To parts.Length - 1
                If Not Integer.TryParse(parts(i), values(i)) OrElse values(i) < 0 Then Return False
            Next
            Return True
        End Function
    End Class
End Module
