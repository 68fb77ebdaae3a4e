' Stand-in for the NET_MultiString string-table library: texts by id, read from strings.txt
' (lines "<id><TAB><text>") beside Stubs.dll.
Imports System.Collections.Generic
Imports System.IO

Namespace NET_MultiString

    Public Class MultiString
        Private Shared s_Table As Dictionary(Of Integer, String)
        Private Shared ReadOnly s_Lock As New Object

        Public Function GetMultiString(ByVal lStringId As Integer) As String
            SyncLock s_Lock
                If s_Table Is Nothing Then s_Table = LoadTable()
            End SyncLock
            Dim s As String = Nothing
            If s_Table.TryGetValue(lStringId, s) Then Return s
            Return ""
        End Function

        Private Shared Function LoadTable() As Dictionary(Of Integer, String)
            Dim t As New Dictionary(Of Integer, String)
            Dim sPath As String = Path.Combine(Path.GetDirectoryName(GetType(MultiString).Assembly.Location), "strings.txt")
            For Each sLine As String In File.ReadAllLines(sPath)
                Dim i As Integer = sLine.IndexOf(ControlChars.Tab)
                If i > 0 Then t(CInt(sLine.Substring(0, i))) = sLine.Substring(i + 1)
            Next
            Return t
        End Function
    End Class

End Namespace
