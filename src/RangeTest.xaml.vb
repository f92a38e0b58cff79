' Sends a numbered test page to one PIN again and again at a fixed interval, using the owner's
' protocol setting. BStart_Click sends the first page and starts a one-second timer.
' Second_Elapsed counts Time_Buffer down on the UI thread and, at zero, advances Msg_Buffer and
' calls SendMsg. SendMsg sends over the serial link or Current_Socket and logs the outcome in the
' owner's lbPort_Log. Cancel, a timeout or a socket error stops the timer and resets numbering to
' 1, and closing only hides the window.
Option Compare Text

Imports System
Imports System.ComponentModel
Imports System.Windows
Imports System.Text
Imports System.Timers

Partial Public Class RangeTest
    ''' <summary>
    ''' Ticks every second once started; AutoReset keeps it firing until BCancel_Click or a caught
    ''' send error stops it.
    ''' </summary>
    Private WithEvents Second_Interval As New System.Timers.Timer With {
        .Interval = 1 * 1000,
        .AutoReset = True,
        .Enabled = False
    }
    ''' <summary>
    ''' Seconds left before the next page, reloaded from tbTime_Interval.
    ''' </summary>
    Dim Time_Buffer As Int32
    ''' <summary>
    ''' Number of the page last sent; the title always shows the one after it.
    ''' </summary>
    Dim Msg_Buffer As Int32 = 1

    ''' <summary>
    ''' The owner, MainWindow or TestEncoder, late bound: pages go by its CProtocol and are logged
    ''' to its lbPort_Log.
    ''' </summary>
    Dim TestWindow As Object

    Private Sub Window_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs)
        tbRange_PIN.Focus()
        WindowList.Add(Me)
    End Sub

    Private Sub Window_Activated(ByVal sender As Object, ByVal e As EventArgs)
        If TestWindow Is Nothing Then
            ' The owner is captured once, on first activation, and reused by BStart_Click and
            ' SendMsg.
            TestWindow = Me.Owner
        End If
    End Sub

    Private Sub Window_Closing(ByVal sender As Object, ByVal e As CancelEventArgs)
        ' Settings are saved and then reloaded on every close attempt. The close itself is
        ' cancelled and the window hidden, and the counters and timer are left as they are.
        My.Settings.Save()
        My.Settings.Reload()

        Dim w As Window = sender

        e.Cancel = True
        w.Visibility = Visibility.Hidden
    End Sub

    Private Sub Second_Elapsed(sender As Object, e As ElapsedEventArgs) Handles Second_Interval.Elapsed
        ' Elapsed is raised on a thread-pool thread, so the work is marshalled to the window's
        ' dispatcher before touching Title and the text boxes. Example with interval 3: Start
        ' sends page 1 and shows "3 sec. ... (2)". The next ticks show 2, 1 and 0, and the fourth
        ' tick reloads 3, advances to 2 and sends page 2, so pages are interval + 1 seconds apart.
        Dispatcher.Invoke(New Action(Sub()
                                         If Time_Buffer > 0 Then
                                             Time_Buffer -= 1

                                             Me.Title =
                                             Time_Buffer.ToString _
                                             & " sec. before next message (" _
                                             & (Msg_Buffer + 1).ToString _
                                             & ")"
                                         Else
                                             ' tbTime_Interval must hold an integer, since CInt
                                             ' converts its text on each reload.
                                             Time_Buffer = CInt(tbTime_Interval.Text)

                                             ' Advanced before the title and the send, so each
                                             ' tick's page gets a new number.
                                             Msg_Buffer += 1

                                             Me.Title =
                                                 Time_Buffer.ToString _
                                                 & " sec. before next message (" _
                                                 & (Msg_Buffer + 1).ToString _
                                                 & ")"

                                             SendMsg(Msg_Buffer)
                                         End If
                                     End Sub))
    End Sub

    Private Sub BStart_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ' An empty PIN stops the run before anything is sent; otherwise page Msg_Buffer goes out
        ' at once and the countdown starts.
        If tbRange_PIN.Text <> "" Then
            SendMsg(Msg_Buffer)

            Time_Buffer = CInt(tbTime_Interval.Text)
            Second_Interval.Start()

            Me.Title =
                Time_Buffer.ToString _
                & " sec. before next message (" _
                & (Msg_Buffer + 1).ToString _
                & ")"
        Else
            TestWindow.lbPort_Log.Items.Add("ERROR - PIN rejected: msg discarded.")
        End If
    End Sub

    Private Sub BCancel_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ' Numbering restarts at 1 for the next run.
        Msg_Buffer = 1

        Me.Title = "Range Test"

        If Second_Interval.Enabled Then
            Second_Interval.Stop()
        End If

        Me.Hide()
    End Sub

    Private Sub SendMsg(ByVal MsgNum As Integer)
        Dim CSMSG As String
        Dim RX_Msg As String
        Dim EncodingType As Encoding = Encoding.ASCII
        ' Declared with upper bound 1024, so it holds 1025 bytes, the most one Receive can fill.
        Dim SockMSG(1024) As Byte
        Dim TXMsg As String

        Try
            ' Only the TAP protocol sends anything; for any other CProtocol the method only
            ' scrolls the log.
            If TestWindow.CProtocol = "TAP" Then
                If bCOM_Selected Then
                    ' Serial path: OutTAP is given the PIN and the message with its number
                    ' appended, such as "Test(3)", and its return value is logged.
                    TXMsg = OutTAP(tbRange_PIN.Text, tbBase_Message.Text & "(" & MsgNum & ")")
                Else
                    CSMSG = CreateTapMsg(tbRange_PIN.Text, tbBase_Message.Text & "(" & MsgNum & ")")

                    Dim bSockMsg() As Byte = EncodingType.GetBytes(CSMSG)
                    ' Network path: the TAP text is sent as ASCII, then Receive blocks until a
                    ' reply arrives.
                    Current_Socket.Send(bSockMsg)

                    Current_Socket.Receive(SockMSG)

                    ' The whole buffer is decoded, unused zero bytes included. The first listed
                    ' control character found decides the log line: ACK (6) means delivered, RS
                    ' (30) a rejected PIN and NAK (21) a rejected checksum. Anything else is
                    ' logged raw.
                    RX_Msg = Encoding.ASCII.GetString(SockMSG)

                    If RX_Msg.Contains(Chr(6)) Then
                        TXMsg =
                            "TAP message: """ & tbBase_Message.Text _
                            & "(" & MsgNum & ")"" " & "delivered & transmitted to: " _
                            & tbRange_PIN.Text
                    ElseIf RX_Msg.Contains(Chr(30)) Then
                        TXMsg = "ERROR - PIN " + tbRange_PIN.Text + " rejected by paging system: msg discarded."
                    ElseIf RX_Msg.Contains(Chr(21)) Then
                        TXMsg = "ERROR - Checksum rejected by paging system: discarding msg."
                    Else
                        TXMsg = "Edge Case: " + RX_Msg
                    End If
                End If

                ' Entries go in at index 0, so the newest is first, and the scroll below brings it
                ' into view.
                TestWindow.lbPort_Log.Items.Insert(0, TXMsg)

                If Log_Activity Then
                    Add_COM_Log_Entry(TXMsg)
                End If
            End If

            If TestWindow.lbPort_Log.Items.Count > 0 Then TestWindow.lbPort_Log.ScrollIntoView(TestWindow.lbPort_Log.Items.Item(0))
        Catch ex As Exception When TypeOf ex Is TimeoutException Or TypeOf ex Is Net.Sockets.SocketException
            ' The network path's timeout is a SocketException.
            MsgBox("The serial connection has timed out." & vbCrLf & "Check your connection and try again.")

            ' Only timeout and socket errors are caught; the run is reset as in BCancel_Click, but
            ' the window stays open, and other exceptions reach the caller.
            Msg_Buffer = 1
            Me.Title = "Range Test"

            If Second_Interval.Enabled Then
                Second_Interval.Stop()
            End If
        End Try
    End Sub
End Class
