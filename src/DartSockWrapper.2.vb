Imports AxDartSock

Friend Class DartSockWrapper

    Shared ObjfrmDartSock As New frmDartSock

    Public Shared Function GetUdpComm() As AxDartSock.AxUdp
        ' Each call builds a new form, so every caller gets a different AxUdp control.
        ObjfrmDartSock = New frmDartSock
        Return ObjfrmDartSock.AxUdpComm
    End Function

End Class
