' Stand-in for the MSComm serial-port ActiveX control (AxMSCommLib.AxMSComm, MSCommLib enums).
' CommPort N is the device named by environment variable MSCOMM_COM<N> (e.g. a pty). A
' background thread reads the device into a buffer; OnComm is raised on the UI thread, with
' comEvRing when the modem's RING arrives (a pty carries no ring-indicator line).
' Runs on Mono on Linux (the pty fallback polls the device through libc).
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.IO
Imports System.IO.Ports
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Threading
Imports System.Windows.Forms

Namespace MSCommLib

    Public Enum InputModeConstants
        comInputModeText = 0
        comInputModeBinary = 1
    End Enum

    Public Enum MSCommConstants
        comEvReceive = 2
        comEvRing = 6
    End Enum

End Namespace

Namespace AxMSCommLib

    Public Class AxMSComm
        Inherits Control
        Implements ISupportInitialize

        Private Shared ReadOnly Latin1 As Encoding = Encoding.GetEncoding(28591)

        Private m_Serial As SerialPort
        Private m_In As Stream          ' read by the reader thread
        Private m_Out As Stream         ' written by Output
        Private ReadOnly m_Lock As New Object
        Private ReadOnly m_Buffer As New List(Of Byte)
        Private m_Arrived As Boolean
        Private m_Ring As Boolean
        Private WithEvents m_Timer As System.Windows.Forms.Timer

        Public Event OnComm As EventHandler

        Public Property OcxState As AxHost.State
        Public Property CommPort As Short = 1
        Public Property Settings As String = "9600,n,8,1"
        Public Property InputLen As Short
        Public Property InputMode As MSCommLib.InputModeConstants
        Public Property RThreshold As Short
        Public Property RTSEnable As Boolean
        Public Property CommEvent As Short

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        Public Property PortOpen As Boolean
            Get
                Return m_Out IsNot Nothing
            End Get
            Set(ByVal Value As Boolean)
                If Value AndAlso m_Out Is Nothing Then
                    OpenPort()
                ElseIf Not Value Then
                    ClosePort()
                End If
            End Set
        End Property

        Public Property InBufferCount As Short
            Get
                SyncLock m_Lock
                    Return CShort(Math.Min(m_Buffer.Count, Short.MaxValue))
                End SyncLock
            End Get
            Set(ByVal Value As Short)
                SyncLock m_Lock
                    m_Buffer.Clear()
                End SyncLock
            End Set
        End Property

        ' Writes are done at once, so nothing is ever waiting to go out.
        Public ReadOnly Property OutBufferCount As Short
            Get
                Return 0
            End Get
        End Property

        ' Takes up to InputLen bytes (all when 0): a String in text mode, a Byte() in binary mode.
        Public ReadOnly Property Input As Object
            Get
                Dim b() As Byte
                SyncLock m_Lock
                    Dim n As Integer = m_Buffer.Count
                    If InputLen > 0 AndAlso InputLen < n Then n = InputLen
                    b = m_Buffer.GetRange(0, n).ToArray()
                    m_Buffer.RemoveRange(0, n)
                End SyncLock
                If InputMode = MSCommLib.InputModeConstants.comInputModeBinary Then Return b
                Return Latin1.GetString(b)
            End Get
        End Property

        Public WriteOnly Property Output As Object
            Set(ByVal Value As Object)
                If m_Out Is Nothing Then Throw New InvalidOperationException("Port is not open")
                Dim b() As Byte
                If TypeOf Value Is String Then b = Latin1.GetBytes(CStr(Value)) Else b = DirectCast(Value, Byte())
                m_Out.Write(b, 0, b.Length)
                m_Out.Flush()
            End Set
        End Property

        Private Sub OpenPort()
            Dim sPath As String = Environment.GetEnvironmentVariable("MSCOMM_COM" & CommPort)
            If String.IsNullOrEmpty(sPath) Then Throw New IOException("MSCOMM_COM" & CommPort & " is not set")
            Dim p() As String = Settings.Split(","c)
            Dim sp As New SerialPort(sPath, CInt(p(0)), ParityOf(p(1)), CInt(p(2)), StopBitsOf(p(3)))
            sp.RtsEnable = RTSEnable
            sp.ReadTimeout = 200
            Try
                sp.Open()
                m_Serial = sp
                m_In = sp.BaseStream
                m_Out = sp.BaseStream
            Catch ex As IOException
                ' Mono's SerialPort cannot open a pty (setting DTR/RTS fails): use the device as a
                ' file, with one stream for each direction.
                m_Out = New FileStream(sPath, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite)
                m_In = New FileStream(sPath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            End Try
            SyncLock m_Lock
                m_Buffer.Clear()
                m_Arrived = False
            End SyncLock
            Dim t As New Thread(AddressOf ReadLoop)
            t.IsBackground = True
            t.Start(m_In)
            m_Timer = New System.Windows.Forms.Timer()
            m_Timer.Interval = 50
            m_Timer.Start()
        End Sub

        Private Sub ClosePort()
            If m_Timer IsNot Nothing Then
                m_Timer.Stop()
                m_Timer.Dispose()
                m_Timer = Nothing
            End If
            Dim sIn As Stream = m_In
            Dim sOut As Stream = m_Out
            SyncLock m_Lock
                m_In = Nothing
                m_Out = Nothing
                m_Buffer.Clear()
            End SyncLock
            If m_Serial IsNot Nothing Then
                m_Serial.Close()
                m_Serial = Nothing
            Else
                If sOut IsNot Nothing Then sOut.Close()
                If sIn IsNot Nothing Then sIn.Close()
            End If
        End Sub

        ' Reads the device into the buffer until the port closes. A file stream is polled first,
        ' so that a closed port's thread never takes bytes meant for a later opening.
        Private Sub ReadLoop(ByVal o As Object)
            Dim s As Stream = DirectCast(o, Stream)
            Dim fs As FileStream = TryCast(s, FileStream)
            Dim buf(4095) As Byte
            Do While s Is m_In
                Dim n As Integer
                Try
                    If fs IsNot Nothing AndAlso Not Readable(fs) Then Continue Do
                    n = s.Read(buf, 0, buf.Length)
                Catch ex As TimeoutException
                    Continue Do
                Catch ex As Exception
                    Exit Do
                End Try
                If n <= 0 Then Exit Do
                SyncLock m_Lock
                    If s IsNot m_In Then Exit Do
                    For i As Integer = 0 To n - 1
                        m_Buffer.Add(buf(i))
                    Next
                    m_Arrived = True
                    ' A pty has no ring-indicator line: the modem's RING result stands for it.
                    If Latin1.GetString(buf, 0, n).Contains("RING") Then m_Ring = True
                End SyncLock
            Loop
        End Sub

        <StructLayout(LayoutKind.Sequential)>
        Private Structure PollFd
            Public fd As Integer
            Public events As Short
            Public revents As Short
        End Structure

        Private Declare Function poll Lib "libc" (ByRef fds As PollFd, ByVal nfds As IntPtr, ByVal timeout As Integer) As Integer

        ' True when the file has bytes to read (or has hung up); waits at most 100 ms.
        Private Shared Function Readable(ByVal fs As FileStream) As Boolean
            Dim p As PollFd
            p.fd = fs.SafeFileHandle.DangerousGetHandle().ToInt32()
            p.events = 1 ' POLLIN
            Return poll(p, New IntPtr(1), 100) > 0
        End Function

        Private Sub m_Timer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_Timer.Tick
            Dim bRaise, bRing As Boolean
            SyncLock m_Lock
                bRaise = m_Arrived AndAlso RThreshold > 0
                bRing = m_Ring
                m_Arrived = False
                m_Ring = False
            End SyncLock
            If bRing Then
                CommEvent = MSCommLib.MSCommConstants.comEvRing
                RaiseEvent OnComm(Me, EventArgs.Empty)
            ElseIf bRaise Then
                CommEvent = MSCommLib.MSCommConstants.comEvReceive
                RaiseEvent OnComm(Me, EventArgs.Empty)
            End If
        End Sub

        Private Shared Function ParityOf(ByVal s As String) As Parity
            Select Case s.Trim().ToLowerInvariant()
                Case "e" : Return Parity.Even
                Case "o" : Return Parity.Odd
                Case "m" : Return Parity.Mark
                Case "s" : Return Parity.Space
                Case Else : Return Parity.None
            End Select
        End Function

        Private Shared Function StopBitsOf(ByVal s As String) As StopBits
            Select Case s.Trim()
                Case "2" : Return StopBits.Two
                Case "1.5" : Return StopBits.OnePointFive
                Case Else : Return StopBits.One
            End Select
        End Function

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then ClosePort()
            MyBase.Dispose(disposing)
        End Sub
    End Class

End Namespace
