' Stand-in for the paging encoder, a device that no machine here has, so that TAPDemo's paging
' jobs can run without one. It works out every answer from what it receives; only its identity
' is fixed. It takes TAP blocks, ATI and the TEST tones over TCP on 127.0.0.1 or over a serial
' port, and answers discovery datagrams on UDP port 30303.
'
' Start: dotnet run --project stubs/Encoder [-- TCP port (default 3101) | serial port name]
Imports System.IO
Imports System.IO.Ports
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Module Encoder
    Const STX As Char = ChrW(2), ETX As Char = ChrW(3), ACK As Char = ChrW(6), NAK As Char = ChrW(21), RS As Char = ChrW(30)
    Const Identity As String = "Stand-in Paging Encoder v9.14"
    Const Device_Type As String = "SPS5V9E Paging Encoder"
    Const MAC As String = "02-00-00-00-00-01"

    Sub Main(args As String())
        Dim Target As String = If(args.Length > 0, args(0), "3101")
        Dim Discovery As New Thread(AddressOf Answer_Discovery) With {.IsBackground = True}
        Discovery.Start()
        Dim TCP_Port As Integer
        If Integer.TryParse(Target, TCP_Port) Then
            Dim Listener As New TcpListener(IPAddress.Loopback, TCP_Port)
            Listener.Start()
            Console.WriteLine("Encoder stand-in on 127.0.0.1:" & TCP_Port)
            Do
                Using Client As TcpClient = Listener.AcceptTcpClient()
                    Try
                        Serve(Client.GetStream())
                    Catch ex As IOException
                    End Try
                End Using
            Loop
        Else
            Using Serial As New SerialPort(Target, 9600, Parity.None, 8, StopBits.One)
                Serial.Open()
                Console.WriteLine("Encoder stand-in on " & Target)
                Serve(Serial.BaseStream)
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Reads the link until it closes, answering each whole command as it arrives.
    ''' </summary>
    Sub Serve(Link As Stream)
        Dim Received As String = ""
        Dim Chunk(1023) As Byte
        Do
            Dim Count As Integer = Link.Read(Chunk, 0, Chunk.Length)
            If Count = 0 Then Exit Sub
            Received &= Encoding.Latin1.GetString(Chunk, 0, Count)
            Dim Reply As Byte() = Encoding.Latin1.GetBytes(Take_Commands(Received))
            Link.Write(Reply, 0, Reply.Length)
        Loop
    End Sub

    ''' <summary>
    ''' Takes every whole command from the front of Received and returns the replies. A TAP block
    ''' runs from STX to ETX, then three checksum characters and CR; any other command ends at CR.
    ''' </summary>
    Function Take_Commands(ByRef Received As String) As String
        Dim Reply As String = ""
        Do
            If Received.StartsWith(STX) Then
                Dim EtxAt As Integer = Received.IndexOf(ETX)
                If EtxAt < 0 OrElse Received.Length < EtxAt + 5 Then Return Reply
                Reply &= Answer_Page(Received.Substring(0, EtxAt + 1), Received.Substring(EtxAt + 1, 3))
                Received = Received.Substring(EtxAt + 5)
            Else
                Dim CrAt As Integer = Received.IndexOf(vbCr)
                If CrAt < 0 Then Return Reply
                Dim Command As String = Received.Substring(0, CrAt).Trim(ChrW(10))
                Received = Received.Substring(CrAt + 1)
                Select Case Command
                    Case "ATI"
                        Reply &= Identity & vbCrLf & "Port 1" & vbCrLf
                    Case "TEST512", "TEST1200", "TEST2400"
                        Console.WriteLine("Test transmission at " & Command.Substring(4) & " bps")
                End Select
            End If
        Loop
    End Function

    ''' <summary>
    ''' NAK when the checksum differs from the sum of the block's characters, RS when the PIN is not
    ''' all digits, else ACK and the page is sent.
    ''' </summary>
    Function Answer_Page(Block As String, Checksum As String) As String
        Dim Sum As Integer = 0
        For Each c As Char In Block
            Sum += AscW(c)
        Next
        If Checksum <> ChrW(48 + (Sum >> 8 And 15)) & ChrW(48 + (Sum >> 4 And 15)) & ChrW(48 + (Sum And 15)) Then
            Return NAK & vbCr
        End If
        Dim Fields As String() = Block.Trim(STX, ETX).Split(vbCr)
        Dim PIN As String = Fields(0)
        If PIN = "" OrElse Not PIN.All(AddressOf Char.IsDigit) Then Return RS & vbCr
        Console.WriteLine("Page to " & PIN & ": " & If(Fields.Length > 1, Fields(1), ""))
        Return ACK & vbCr
    End Function

    ''' <summary>
    ''' Answers "Discovery: Who is out there?" with the host name, the MAC address and the device
    ''' type, joined by CR LF. The port is bound with address reuse, as TAPDemo's Discover window
    ''' binds it too.
    ''' </summary>
    Sub Answer_Discovery()
        Dim Udp As New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)
        Udp.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
        Udp.Bind(New IPEndPoint(IPAddress.Any, 30303))
        Dim Datagram(1023) As Byte
        Do
            Dim Asker As EndPoint = New IPEndPoint(IPAddress.Any, 0)
            Dim Count As Integer = Udp.ReceiveFrom(Datagram, Asker)
            If Encoding.ASCII.GetString(Datagram, 0, Count) = "Discovery: Who is out there?" Then
                Udp.SendTo(Encoding.ASCII.GetBytes(Dns.GetHostName() & vbCrLf & MAC & vbCrLf & Device_Type), Asker)
            End If
        Loop
    End Sub
End Module
