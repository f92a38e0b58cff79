''' <summary>
''' A UdpClient bound to one local end point, with broadcast enabled so that Discover can send to
''' 255.255.255.255 through it.
''' </summary>
Public Class MyUdpClient
    Inherits Net.Sockets.UdpClient

    Public Sub New(ByVal localEP As Net.IPEndPoint)
        MyBase.New(localEP)
        EnableBroadcast = True
    End Sub
End Class
