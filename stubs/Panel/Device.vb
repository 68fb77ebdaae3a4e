' Stand-in for the alarm panel device: panel state, state file and the answer to every command.
Imports System.Globalization

Module Device
    Public Passcode As String = "123456", Product As String = "21", Dst As Boolean
    Public Account As String = "123456", Phone As String = "5551234", StateFile As String
    Public Blocks(20)() As Byte, Stamps(20) As Date, Offset As TimeSpan
    Public HasUtc As Boolean, Utc As Integer, Arm As Integer, Goodbyes As Integer, RefuseArm As Boolean
    Public Events As New List(Of KeyValuePair(Of Integer, Date))
    Private Challenge(3) As Byte, Rand As New Random()
    Private ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture
    Private ReadOnly Names As String() = {"Get Challenge", "Establish Connection", "Passcode Verification", "Get Version Information",
        "RPS Authenticated", "DST Status", "GetPanelMinUTC", "PutPanelMinUTC", "Request Panel Date", "Change Panel Date",
        "Request Total CRC", "GetChecksumsTimeStamps", "Get Wireless Data", "Request cBlock", "Write cBlock", "Arm",
        "Request History", "Request Status", "Test Comm Path Integrity", "Wait", "Null", "Notify", "Panel Goodbye"}

    Sub Say(line As String)
        SyncLock Names
            Console.WriteLine(line)
            Console.Out.Flush()
        End SyncLock
    End Sub

    Function Clock() As Date
        Return Now + Offset
    End Function

    Sub Init()
        For i = 0 To 20
            Blocks(i) = New Byte(63) {}
            For j = 0 To 63
                Blocks(i)(j) = (i * 16 + j) And &HFF
            Next
            Stamps(i) = New Date(2020, 1, 1)
        Next
        If StateFile Is Nothing Then Return
        If File.Exists(StateFile) Then
            For Each line In File.ReadAllLines(StateFile)
                Dim p = line.IndexOf("="c)
                If p < 0 Then Continue For
                Dim key = line.Substring(0, p), v = line.Substring(p + 1)
                If key = "clock" Then
                    Offset = Date.ParseExact(v, "yyyy-MM-dd HH:mm:ss", Inv) - Now
                ElseIf key = "utc" Then
                    HasUtc = v <> "none" : If HasUtc Then Utc = CInt(v)
                ElseIf key = "arm" Then
                    Arm = CInt(v)
                ElseIf key = "goodbye" Then
                    Goodbyes = CInt(v)
                ElseIf key.StartsWith("blockts") Then
                    Dim t = Enumerable.Range(0, 6).Select(Function(x) Convert.ToInt32(v.Substring(x * 2, 2), 16)).ToArray()
                    Stamps(CInt(key.Substring(7))) = New Date(2000 + t(0), t(1), t(2), t(3), t(4), t(5))
                ElseIf key.StartsWith("block") Then
                    Dim b = Blocks(CInt(key.Substring(5)))
                    For j = 0 To 63
                        b(j) = Convert.ToByte(v.Substring(j * 2, 2), 16)
                    Next
                ElseIf key = "event" Then
                    Dim c = v.IndexOf(","c)
                    Events.Add(New KeyValuePair(Of Integer, Date)(CInt(v.Substring(0, c)), Date.ParseExact(v.Substring(c + 1), "yyyy-MM-dd HH:mm", Inv)))
                End If
            Next
        End If
        Save()
    End Sub

    Sub Save()
        If StateFile Is Nothing Then Return
        Dim sb As New StringBuilder()
        sb.Append("clock=" & Clock().ToString("yyyy-MM-dd HH:mm:ss", Inv) & vbLf)
        sb.Append("utc=" & If(HasUtc, CStr(Utc), "none") & vbLf)
        sb.Append("arm=" & Arm & vbLf & "goodbye=" & Goodbyes & vbLf)
        For i = 0 To 20
            sb.Append("block" & i & "=" & BitConverter.ToString(Blocks(i)).Replace("-", "") & vbLf)
            sb.Append("blockts" & i & "=" & BitConverter.ToString(StampBytes(Stamps(i))).Replace("-", "") & vbLf)
        Next
        For Each e In Events
            sb.Append("event=" & e.Key & "," & e.Value.ToString("yyyy-MM-dd HH:mm", Inv) & vbLf)
        Next
        ' Written aside and moved in place, so a reader never sees half a file.
        File.WriteAllText(StateFile & ".new", sb.ToString())
        If File.Exists(StateFile) Then File.Replace(StateFile & ".new", StateFile, Nothing) Else File.Move(StateFile & ".new", StateFile)
    End Sub

    Function StampBytes(d As Date) As Byte()
        Return New Byte() {d.Year - 2000, d.Month, d.Day, d.Hour, d.Minute, d.Second}
    End Function

    Sub LogEvent(code As Integer)
        Events.Add(New KeyValuePair(Of Integer, Date)(code, Clock()))
    End Sub

    Function AllBlocks() As Byte()
        Return Blocks.SelectMany(Function(b) b).ToArray()
    End Function

    ' Notify reply / EZ call-home details: b22 = 0, b23..b25 account BCD, b26..b41 phone BCD.
    Function Details() As Byte()
        Return New Byte() {0}.Concat(Bcd(Account, 3, False)).Concat(Bcd(Phone, 16, True)).ToArray()
    End Function

    ' Answers a whole D frame w (CRC already checked); Nothing = no reply.
    Function Answer(w As Byte(), serial As Boolean) As Byte()
        Dim f = CType(w.Clone(), Byte())
        Dim tx = f(13)
        Dim k = If(serial, 0, f(18) Xor HashAlgo(f(2), tx, 1))
        XorBody(f, k)
        Dim cmd As Integer = f(14), n = f.Length
        Dim ack = Function(p As Byte()) BuildFrame(&H41, tx, p, k)
        Dim nak = Function(reason As Integer) BuildFrame(&H4E, tx, New Byte() {}, k, 0, reason)
        Dim none As Byte() = {}
        Say("RX " & If(cmd >= &H10 AndAlso cmd <= &H26, Names(cmd - &H10), "Unknown &H" & Hex(cmd)))
        If f(18) <> HashAlgo(f(2), tx, 1) OrElse f(19) <> HashAlgo(f(2), tx, 2) Then Return nak(&H26)
        Select Case cmd
            Case &H10
                Rand.NextBytes(Challenge)
                Return ack(Challenge)
            Case &H11
                For i = 0 To 3
                    If f(22 + i) <> (Challenge(3 - i) Xor &HA5) Then Return nak(&H20)
                Next
                Return ack(none)
            Case &H12
                If Encoding.ASCII.GetString(f, 22, n - 24) <> Passcode Then Return BuildFrame(&H4E, tx, none, k, 36, &H24)
                Return ack(none)
            Case &H13
                Dim p(22) As Byte
                p(0) = 5 : p(1) = 3 : p(2) = 1 : p(3) = 2
                For i = 0 To 3
                    p(4 + i * 4) = 10
                Next
                p(22) = Convert.ToByte(Product, 16)
                Return ack(p)
            Case &H15
                Return ack(New Byte() {If(Dst, 255, 0)})
            Case &H16
                If Not HasUtc Then Return ack(New Byte() {&H77, &H77})
                Return ack(New Byte() {(Utc >> 8) And &HFF, Utc And &HFF})
            Case &H17
                Utc = CInt(f(22)) * 256 + f(23) : If Utc >= 32768 Then Utc -= 65536
                HasUtc = True : Save()
                Return ack(none)
            Case &H18
                Dim c = Clock()
                Return ack(New Byte() {c.Day, c.Month, c.Year >> 8, c.Year And &HFF, c.Hour, c.Minute})
            Case &H19
                Offset = New Date(CInt(f(24)) * 256 + f(25), f(23), f(22), f(26), f(27), f(28)) - Now
                LogEvent(4)
                Say("CLOCK " & Clock().ToString("yyyy-MM-dd HH:mm:ss", Inv))
                Save()
                Return ack(none)
            Case &H1A
                Dim crc = Calc_crc16(AllBlocks(), 0, 21 * 64)
                Return ack(New Byte() {crc >> 8, crc And &HFF})
            Case &H1B
                Dim p(168) As Byte
                For i = 0 To 20
                    Dim crc = Calc_crc16(Blocks(i), 0, 64)
                    p(2 * i) = crc And &HFF : p(2 * i + 1) = crc >> 8
                    Array.Copy(StampBytes(Stamps(i)), 0, p, 42 + 6 * i, 6)
                Next
                Return ack(p)
            Case &H1C
                Return ack(New Byte(196) {})
            Case &H1D, &H1E
                Dim b As Integer = f(22)
                If b > 20 Then Return nak(&H27)
                If cmd = &H1D Then Return ack(Blocks(b))
                Array.Copy(f, 23, Blocks(b), 0, 64)
                Stamps(b) = Clock()
                Say("BLOCK WRITE " & b)
                Save()
                Return ack(none)
            Case &H1F
                If RefuseArm Then Return nak(0)
                Arm = If(f(22) = 3, 0, f(22))
                LogEvent(f(22))
                Say("ARM " & Arm)
                Save()
                Return ack(none)
            Case &H20
                Dim from = 0
                If f(22) = 1 Then from = Math.Max(0, Events.FindLastIndex(Function(e) e.Key = 1 OrElse e.Key = 2))
                Dim sel = Events.Skip(from).ToList()
                If sel.Count > 255 Then sel = sel.Skip(sel.Count - 255).ToList()
                Dim p As New List(Of Byte) From {sel.Count}
                For Each e In sel
                    p.AddRange(New Byte() {e.Key, e.Value.Year - 2000, e.Value.Month, e.Value.Day, e.Value.Hour, e.Value.Minute, 0, 0})
                Next
                Return ack(p.ToArray())
            Case &H21
                Dim p(15) As Byte
                p(0) = Arm : p(1) = 1 : p(2) = 1 : p(3) = 1 : p(5) = 8
                Return ack(p)
            Case &H22
                Return ack(Enumerable.Range(0, 214).Select(Function(x) CByte(x)).ToArray())
            Case &H14, &H23, &H24
                Return ack(none)
            Case &H25
                Return ack(Details())
            Case &H26
                Goodbyes += 1
                Save()
                Say("GOODBYE")
                Return Nothing
        End Select
        Return nak(&H25)
    End Function
End Module
