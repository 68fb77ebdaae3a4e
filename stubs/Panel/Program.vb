' Stand-in for the alarm panel device: command line, UDP serving, call-home and the modem on a pty.
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Module Program
    Private Udp As UdpClient, Home As IPEndPoint
    Private Wr As FileStream, Ringing As Boolean, NoModemOk As Boolean, ErrorText As Boolean

    Sub Main(args As String())
        Dim opt As New Dictionary(Of String, String)
        For i = 0 To args.Length - 1
            If {"--dst", "--no-modem-ok", "--error-text", "--refuse-arm"}.Contains(args(i)) Then
                opt(args(i)) = ""
            ElseIf i + 1 < args.Length Then
                opt(args(i)) = args(i + 1) : i += 1
            End If
        Next
        If opt.ContainsKey("--passcode") Then Passcode = opt("--passcode")
        If opt.ContainsKey("--product") Then Product = opt("--product")
        If opt.ContainsKey("--account") Then Account = opt("--account")
        If opt.ContainsKey("--phone") Then Phone = opt("--phone")
        If opt.ContainsKey("--state") Then StateFile = opt("--state")
        Dst = opt.ContainsKey("--dst")
        NoModemOk = opt.ContainsKey("--no-modem-ok")
        ErrorText = opt.ContainsKey("--error-text")
        RefuseArm = opt.ContainsKey("--refuse-arm")
        Init()
        If opt.ContainsKey("--serial") Then
            RunSerial(opt("--serial"))
        ElseIf opt.ContainsKey("--udp") OrElse opt.ContainsKey("--callhome") Then
            RunUdp(If(opt.ContainsKey("--udp"), CInt(opt("--udp")), 0), If(opt.ContainsKey("--callhome"), opt("--callhome"), Nothing), If(opt.ContainsKey("--type"), CInt(opt("--type")), 59))
        Else
            Console.Error.WriteLine("usage: Panel.exe (--udp PORT | --callhome HOST:PORT --type T | --serial PATH) [--passcode P] [--product N] [--dst] [--account A] [--phone P] [--state FILE] [--no-modem-ok [--error-text]] [--refuse-arm]")
        End If
    End Sub

    Sub RunUdp(port As Integer, callhome As String, type As Integer)
        Udp = New UdpClient(New IPEndPoint(IPAddress.Loopback, port))
        port = CType(Udp.Client.LocalEndPoint, IPEndPoint).Port
        Say("READY " & port)
        Dim gv = False
        If callhome IsNot Nothing Then
            Dim hp = callhome.Split(":"c)
            Home = New IPEndPoint(Dns.GetHostAddresses(hp(0)).First(Function(a) a.AddressFamily = AddressFamily.InterNetwork), CInt(hp(1)))
            Dim d = CallHomeDatagram(type, port)
            gv = type <> 59
            Udp.Send(d, d.Length, Home)
            If gv Then
                Dim t As New Thread(Sub()
                                        Thread.Sleep(1000)
                                        Dim p = Encoding.ASCII.GetBytes("PANEL DATA 1")
                                        Udp.Send(p, p.Length, Home)
                                    End Sub)
                t.IsBackground = True : t.Start()
            End If
        End If
        Do
            Try
                Dim ep As New IPEndPoint(IPAddress.Any, 0)
                Dim d = Udp.Receive(ep)
                If IsFrame(d) Then
                    Dim r = Answer(d, False)
                    If r IsNot Nothing Then Udp.Send(r, r.Length, ep)
                ElseIf gv AndAlso Encoding.ASCII.GetString(d) = "LOCAL_CONN" Then
                    Dim r(10) As Byte
                    r(0) = AscW("O"c) : r(1) = AscW("K"c) : r(7) = 6
                    Udp.Send(r, r.Length, ep)
                ElseIf gv Then
                    Say("HOST DATA " & BitConverter.ToString(d).Replace("-", ""))
                End If
            Catch ex As Exception
                Say("ERROR " & ex.Message)
            End Try
        Loop
    End Sub

    ' The call-home datagram; the panel's own address is 127.0.0.1:port.
    Function CallHomeDatagram(type As Integer, port As Integer) As Byte()
        Dim d(If(type = 59, 59, 54)) As Byte
        d(0) = 68 : d(2) = d.Length : d(15) = &H3C : d(14) = &HCC Xor &H3C
        If type = 59 Then
            Array.Copy(Details(), 0, d, 22, 20)
            d(42) = &H2F ' the EZ marker, XOR-ed with the rest
            XorBody(d, &H3C)
            d(14) = &HCC Xor &H3C : d(15) = &H3C
        Else
            Dim codes = New Dictionary(Of Integer, Integer) From {{66, &H82}, {67, &H77}, {68, &HA2}, {69, &H83}, {70, &H78}, {71, &HA3},
                {72, &H84}, {73, &H79}, {75, &HA0}, {74, &HA4}, {76, &HA8}, {77, &HA7}, {78, &HA6}, {82, &HA9}}
            Dim code = codes(type)
            d(42) = code
            Array.Copy(Bcd(Account, 5, False), 0, d, 23, 5)
            Array.Copy(Bcd(Phone, 12, True), 0, d, 28, 12)
            If {&H82, &H77, &HA2, &H83, &H78, &HA3}.Contains(code) Then
                d(43) = 127 : d(46) = 1 : d(47) = port >> 8 : d(48) = port And &HFF
            Else
                Dim ip = "127001".PadLeft(8, "0"c)
                For i = 0 To 7
                    d(43 + i) = AscW(ip(i)) - 48
                Next
                Dim crc = Calc_crc16(d, 43, 8)
                d(40) = crc >> 8 : d(41) = crc And &HFF
                d(51) = port >> 8 : d(52) = port And &HFF
            End If
        End If
        Dim c = Calc_crc16(d, 0, d.Length - 2)
        d(d.Length - 2) = c >> 8 : d(d.Length - 1) = c And &HFF
        Return d
    End Function

    Sub Send(s As String)
        SyncLock Wr
            Dim b = Encoding.ASCII.GetBytes(s)
            Wr.Write(b, 0, b.Length) : Wr.Flush()
        End SyncLock
    End Sub

    Sub RunSerial(path As String)
        Dim rd As New FileStream(path, FileMode.Open, FileAccess.Read, FileShare.ReadWrite, 1)
        Wr = New FileStream(path, FileMode.Open, FileAccess.Write, FileShare.ReadWrite, 1)
        Say("READY " & path)
        Dim read = Function(count As Integer) As Byte()
                       Dim b(count - 1) As Byte, got = 0
                       Do While got < count
                           Dim n = rd.Read(b, got, count - got)
                           If n = 0 Then Thread.Sleep(50)
                           got += n
                       Loop
                       Return b
                   End Function
        Dim frameMode = False, atCount = 0, pluses = 0, line As New StringBuilder()
        Do
            Dim c = read(1)(0)
            If frameMode Then
                If c = 68 Then
                    Dim h = read(2)
                    Dim f = New Byte() {c, h(0), h(1)}.Concat(read(CInt(h(0)) * 256 + h(1) - 3)).ToArray()
                    If IsFrame(f) Then
                        Dim r = Answer(f, True)
                        If r IsNot Nothing Then SyncLock Wr : Wr.Write(r, 0, r.Length) : Wr.Flush() : End SyncLock
                    End If
                End If
                pluses = If(c = AscW("+"c), pluses + 1, 0)
                If pluses = 3 Then
                    pluses = 0 : frameMode = False
                    If Not NoModemOk Then Send("OK" & vbCrLf)
                End If
            ElseIf c = 13 Then
                Dim cmd = line.ToString().Trim().TrimStart("+"c).ToUpperInvariant()
                line.Clear()
                If Not cmd.StartsWith("AT") Then Continue Do
                If NoModemOk Then
                    Send(If(ErrorText, "ERROR" & vbCrLf, "4" & vbCr)) ' in words, or the numeric result code
                    Continue Do
                End If
                If cmd.StartsWith("ATA") Then
                    SyncLock Wr
                        Ringing = False
                        Send("CONNECT" & vbCrLf)
                    End SyncLock
                    frameMode = True : pluses = 0
                    Continue Do
                End If
                Send("OK" & vbCrLf)
                If cmd.StartsWith("ATH") Then Continue Do
                atCount += 1
                If atCount = 2 Then
                    Ringing = True
                    Dim t As New Thread(Sub()
                                            Thread.Sleep(1000)
                                            Do
                                                SyncLock Wr
                                                    If Not Ringing Then Exit Do
                                                    Send("RING" & vbCrLf)
                                                End SyncLock
                                                Thread.Sleep(3000)
                                            Loop
                                        End Sub)
                    t.IsBackground = True : t.Start()
                End If
            ElseIf c <> 10 Then
                line.Append(ChrW(c))
            End If
        Loop
    End Sub
End Module
