''' <summary>
''' Declares the form whose AxUdpComm control DartSockWrapper hands out.
''' </summary>
Friend Class frmDartSock

End Class
