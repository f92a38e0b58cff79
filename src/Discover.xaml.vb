' Finds devices on the local network by UDP broadcast and lists each responder's IPv4 address and
' device type in a grid. Window_Loaded builds one client per local IPv4 address and starts a
' one-second timer. Once the discover button starts the background reader, each timer tick
' broadcasts a query from the current client and advances to the next. The reader receives on
' whichever client is current, parses the reply and adds new addresses to the grid on the UI
' thread. Text comparison makes the device-type and address checks below case-insensitive.
Option Compare Text

Imports System.ComponentModel
Imports System.Net.Sockets
Imports System.Net
Imports System.Text
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Threading

Partial Public Class Discover
    ''' <summary>
    ''' Port 30303 is bound when the window is constructed, so a second instance in the same process
    ''' would fail to create its socket.
    ''' </summary>
    Private ReadOnly publisher As New UdpClient(30303)
    Private Broadcast_Timer As DispatcherTimer
    Private Read_Worker As BackgroundWorker
    Private ReadOnly UDP_Client_List As New ArrayList
    ''' <summary>
    ''' Shared round-robin position into UDP_Client_List, advanced by Broadcast_Tick on the UI
    ''' thread and read by Read_DoWork on the worker thread.
    ''' </summary>
    Private listindex As Integer = 0

    Private Sub Window_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs)
        ' Grid columns bind to Canned_Msg properties: Number holds the IP address and Message
        ' holds the device type.
        Me.IP.Binding = New Binding("Number")
        Me.DeviceType.Binding = New Binding("Message")

        Read_Worker = New BackgroundWorker With {
            .WorkerReportsProgress = False,
            .WorkerSupportsCancellation = True
        }
        ' The timer ticks from load onwards, but Broadcast_Tick sends nothing until the reader is
        ' running.
        Broadcast_Timer = New DispatcherTimer With {
            .Interval = New TimeSpan(0, 0, 1),
            .IsEnabled = True
        }

        For Each address As IPAddress In Dns.GetHostEntry(Environment.MachineName).AddressList
            ' Only addresses containing a dot, that is IPv4 ones, get a client; each is built with
            ' port 0 on that address.
            If InStr(address.ToString, ".", CompareMethod.Text) > 0 Then
                UDP_Client_List.Add(New MyUdpClient(New IPEndPoint(address, 0)))
            End If
        Next

        AddHandler Me.Broadcast_Timer.Tick, AddressOf Broadcast_Tick
        AddHandler Me.Read_Worker.DoWork, AddressOf Read_DoWork

        ' Registers the window in the shared WindowList.
        Global_Variables.WindowList.Add(Me)
    End Sub

    Private Sub Read_DoWork(sender As System.Object, e As System.ComponentModel.DoWorkEventArgs)
        Dim ipe As New IPEndPoint(IPAddress.Any, 0)
        Dim IP_Exists As Boolean = False
        Dim Device_Type As String
        Dim Reply_String, Output_String As String
        Dim iLen As Integer
        Dim index As Integer

        While Not Read_Worker.CancellationPending
            Try
                ' Receive waits up to a second on the current client and overwrites ipe with the
                ' sender. Any failure, including that timeout and a short reply that makes Right$
                ' throw, is swallowed and reading resumes on the client listindex names then.
                Reply_String = System.Text.Encoding.ASCII.GetString(UDP_Client_List(listindex).Receive(ipe))
                ' Each Right$ keeps the text after a computed position; for
                ' "x<CR><LF>y123<CR><LF>tail" (25 chars, first marker at 2) the first cut keeps 15
                ' chars, "123<CR><LF>tail", and the second (marker at 4) keeps 4, "tail".
                Reply_String = GetPrintString(Reply_String)
                index = InStr(Reply_String, "<CR><LF>")
                If index > 0 Then
                    iLen = Len(Reply_String)
                    index = InStr(Reply_String, "<CR><LF>")
                    Reply_String = Right$(Reply_String, iLen - (index + 8))
                    iLen = Len(Reply_String)
                    index = InStr(Reply_String, "<CR><LF>")
                    Device_Type = Right$(Reply_String, iLen - (index + 7))
                    ' Known device descriptions are shortened to labels for the grid; unmatched
                    ' text is shown unchanged.
                    If Device_Type = "SPS5V9E Paging Encoder" Then
                        Device_Type = "SPS-5 V9E"
                    ElseIf InStr(Device_Type, "STG", CompareMethod.Text) > 0 Then
                        Device_Type = "STG"
                    ElseIf InStr(Device_Type, "MARS", CompareMethod.Text) > 0 Then
                        Device_Type = "MARS"
                    ElseIf InStr(Device_Type, "OMNI", CompareMethod.Text) > 0 Then
                        Device_Type = "OMNI"
                    ElseIf InStr(Device_Type, "SNAP", CompareMethod.Text) > 0 Then
                        Device_Type = "SNAP"
                    End If
                    Output_String = ipe.Address.ToString

                    ' Invoke runs synchronously on the UI thread, because the grid may only be
                    ' touched there; IP_Exists is reset inside so the next reply starts from
                    ' False.
                    Me.Dispatcher.Invoke(Sub()
                                             For Each Item As Canned_Msg In Me.dgDiscover.Items
                                                 If Output_String = Item.Number Then
                                                     IP_Exists = True
                                                     Exit For
                                                 End If
                                             Next

                                             If IP_Exists = True Then
                                                 IP_Exists = False
                                             Else
                                                 Me.dgDiscover.Items.Add(New Canned_Msg With {
                                                        .Number = Output_String,
                                                        .Message = Device_Type
                                                    })
                                             End If
                                         End Sub)

                End If

            Catch ex As Exception

            End Try
        End While

        If Read_Worker.CancellationPending = True Then
            e.Cancel = True
        End If
    End Sub
    Private Sub Broadcast_Tick(sender As Object, e As EventArgs)
        ' IsBusy ties broadcasting to the reader, so queries stop once the reader finishes after
        ' cancellation.
        If Read_Worker.IsBusy Then
            Dim receiver As New IPEndPoint(IPAddress.Parse("255.255.255.255"), 30303)
            Dim requestData As Byte() = Encoding.ASCII.GetBytes("Discovery: Who is out there?")
            UDP_Client_List(listindex).Send(requestData, requestData.Length, receiver)

            ' Wraps the index, so with two clients it goes 0, 1, 0, and each broadcast uses a
            ' different local address in turn.
            If listindex >= UDP_Client_List.Count - 1 Then
                listindex = 0
            Else
                listindex += 1
            End If
        End If
    End Sub

    Private Sub BDiscover_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        ' A second click while the reader runs is ignored, so only one reader loop exists.
        If Read_Worker.IsBusy = False Then
            Me.Read_Worker.RunWorkerAsync()
        End If
    End Sub

    Private Sub Hyperlink_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        Dim clicked_msg As Canned_Msg

        ' The clicked TextBlock's DataContext is the grid row's Canned_Msg.
        clicked_msg = DirectCast(DirectCast(sender, System.Windows.Controls.TextBlock).DataContext, Canned_Msg)

        'Cancel the Look at Devices
        Me.Read_Worker.CancelAsync()

        ' Opens the device's address with the system handler for http links.
        System.Diagnostics.Process.Start("http://" + clicked_msg.Number)
    End Sub

    Private Sub BExit_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        'Cancel the Look at Devices
        Me.Read_Worker.CancelAsync()

        'Reset the Datagrid
        Me.dgDiscover.Items.Clear()

        'Hide this form
        Me.Hide()
    End Sub

    Private Sub Window_Closing(sender As System.Object, e As System.ComponentModel.CancelEventArgs)
        'Hide this form
        Me.Hide()

        ' Closing is cancelled and the window only hidden, so its sockets, timer and grid stay
        ' alive for reuse.
        e.Cancel = True
    End Sub
End Class
