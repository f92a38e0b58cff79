''' <summary>
''' A UdpClient bound to one local end point, with broadcast enabled so that Discover can send to
''' 255.255.255.255 through it. A receive gives up after a second, so Discover's reader moves on
''' to the next client and sees a cancellation.
''' </summary>
Public Class MyUdpClient
    Inherits Net.Sockets.UdpClient

    Public Sub New(ByVal localEP As Net.IPEndPoint)
        MyBase.New(localEP)
        EnableBroadcast = True
        Client.ReceiveTimeout = 1000
    End Sub
End Class
