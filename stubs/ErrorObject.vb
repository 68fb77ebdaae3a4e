' Stand-in for the NET_ErrorObject library: the error object behind gErrObj. It keeps the last
' error added, appends it to a log file and can show it in a message box.
Imports System.IO

Namespace NET_ErrorObject

    Public Class clsErrorObject
        Public Shared Property LogFile As String = "errors.log"

        Public Property AddlText As String = ""

        Private m_Number As String = ""
        Private m_Module As String = ""
        Private m_Procedure As String = ""
        Private m_Time As Date

        Public Sub Add(ByVal ErrNumber As Object,
                       Optional ByVal Source As String = "",
                       Optional ByVal Description As String = "",
                       Optional ByVal HelpContext As Integer = 0,
                       Optional ByVal ErrDate As Object = Nothing,
                       Optional ByVal ErrTime As Object = Nothing,
                       Optional ByVal Line As Integer = -1,
                       Optional ByVal ModuleName As String = "",
                       Optional ByVal ProcName As String = "",
                       Optional ByVal Extra1 As String = "",
                       Optional ByVal Extra2 As Integer = 0,
                       Optional ByVal Extra3 As String = "",
                       Optional ByVal Extra4 As String = "",
                       Optional ByVal WarningLevel As Object = Nothing,
                       Optional ByVal Extra5 As String = "")
            m_Number = CStr(ErrNumber)
            m_Module = ModuleName
            m_Procedure = ProcName
            m_Time = Now
        End Sub

        Public Sub LogError()
            Dim sLine As String = m_Time.ToString("yyyy-MM-dd HH:mm:ss") & vbTab & m_Number & vbTab &
                m_Module & vbTab & m_Procedure & vbTab & AddlText
            File.AppendAllText(LogFile, sLine & Environment.NewLine)
        End Sub

        Public Sub Clear()
            m_Number = ""
            m_Module = ""
            m_Procedure = ""
            AddlText = ""
        End Sub

        Public Sub MsgBox_Renamed()
            MsgBox("Error " & m_Number & " in " & m_Module & "." & m_Procedure & vbNewLine & AddlText,
                   MsgBoxStyle.Exclamation)
        End Sub
    End Class

End Namespace
