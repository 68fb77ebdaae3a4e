' Stand-in for the DateConversions COM class (ProgId "DateConversions.CDate") that formats the
' panel's date and time for display.
Namespace DateConversions

    Public Class [CDate]
        Public Function BuildDate(ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer) As String
            Return New Date(iYear, iMonth, iDay).ToShortDateString()
        End Function

        Public Function BuildTimeString(ByVal iHour As Integer, ByVal iMinute As Integer, ByVal iSecond As Integer) As String
            Return New Date(2000, 1, 1, iHour, iMinute, iSecond).ToString("HH:mm")
        End Function
    End Class

End Namespace
