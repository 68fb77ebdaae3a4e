' Stand-in for the Network UDP control in the socket control namespace that clsNetwork imports: a UdpClient whose waiting datagrams
' are announced by OnReceive on the UI thread (polled by a WinForms timer).
Imports System.Net
Imports System.Net.Sockets

Namespace BoschPanel

    Public Class Network
        Private Const MaxEventsPerTick As Integer = 16

        Private m_Client As UdpClient
        Private WithEvents m_Timer As System.Windows.Forms.Timer

        Public Event OnReceive()

        ' Address and port of the sender of the last datagram received.
        Public Property LocalIP As String = ""
        Public Property RemotePort As Integer

        Public ReadOnly Property LocalPort As Integer
            Get
                If m_Client Is Nothing Then Return 0
                Return DirectCast(m_Client.Client.LocalEndPoint, IPEndPoint).Port
            End Get
        End Property

        ' Binds to the port ("" = any free port); Timeout (ms) bounds a Receive with nothing waiting.
        Public Sub Open(ByVal sLocalPort As String, ByVal Timeout As Integer)
            Close()
            Dim iPort As Integer = 0
            If sLocalPort <> "" Then iPort = CInt(sLocalPort)
            m_Client = New UdpClient(New IPEndPoint(IPAddress.Any, iPort))
            m_Client.Client.ReceiveTimeout = Timeout
            m_Timer = New System.Windows.Forms.Timer()
            m_Timer.Interval = 20
            m_Timer.Start()
        End Sub

        Private Sub m_Timer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_Timer.Tick
            Dim n As Integer = 0
            Do While m_Client IsNot Nothing AndAlso n < MaxEventsPerTick
                If m_Client.Available <= 0 Then Exit Do
                n += 1
                RaiseEvent OnReceive()
            Loop
        End Sub

        ' Reads one datagram: Buffer gets exactly its bytes, IP the sender's address.
        Public Sub Receive(ByRef Buffer() As Byte, ByRef IP As Object)
            Dim ep As New IPEndPoint(IPAddress.Any, 0)
            Buffer = m_Client.Receive(ep)
            LocalIP = ep.Address.ToString()
            RemotePort = ep.Port
            IP = LocalIP
        End Sub

        Public Sub Send(ByVal Data As Object, ByVal Host As String, ByVal Port As String, ByVal Flags As Integer, ByVal Flag As Boolean)
            Dim b() As Byte = DirectCast(Data, Byte())
            m_Client.Send(b, b.Length, Host, CInt(Port))
        End Sub

        Public Sub Close()
            If m_Timer IsNot Nothing Then
                m_Timer.Stop()
                m_Timer.Dispose()
                m_Timer = Nothing
            End If
            If m_Client IsNot Nothing Then
                m_Client.Close()
                m_Client = Nothing
            End If
        End Sub
    End Class

End Namespace
