''' <summary>
''' Each GetUdpComm call swaps in a new frmDartSock and returns its AxUdpComm.
''' </summary>
Friend Class DartSockWrapper

    Private Shared ObjfrmDartSock As New frmDartSock

    Public Shared Function GetUdpComm() As AxDartSock.AxUdp
        ObjfrmDartSock = New frmDartSock
        Return ObjfrmDartSock.AxUdpComm
    End Function
End Class
