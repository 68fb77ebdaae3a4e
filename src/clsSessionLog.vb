Option Strict Off
Option Explicit On

''' <summary>
''' The session log: a plain text file, one timestamped line per entry, with the bytes of a
''' frame in hex.
''' </summary>
Friend Class clsSessionLog

	Private mWriter As System.IO.StreamWriter

	Public Sub OpenLog(ByVal sFileName As String)
		If sFileName = "" Then sFileName = "session.log"
		CloseLog()
		mWriter = New System.IO.StreamWriter(System.IO.Path.Combine(gRPSInstalledPath, sFileName), True)
		mWriter.AutoFlush = True
	End Sub

	Public Sub CloseLog()
		If Not mWriter Is Nothing Then mWriter.Close()
		mWriter = Nothing
	End Sub

	Public Sub LogEntry(ByVal sText As String, Optional ByVal Data As Object = Nothing)
		If mWriter Is Nothing Then Exit Sub
		If TypeOf Data Is Byte() Then sText = sText & " " & DebugConvert(Data, -1, -1, False) Else If Not IsNothing(Data) Then sText = sText & " " & CStr(Data)
		mWriter.WriteLine(Format(Now, "yyyy-MM-dd HH:mm:ss") & " " & sText)
	End Sub

End Class
