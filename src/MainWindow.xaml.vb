' Runs the main window of a tool that sends messages to pager IDs over either a serial port or a
' TCP socket, chosen by the bCOM_Selected flag, and opens the other windows from its menu. Opening
' a serial port starts BW to query the device. Closing either link goes through Serial_Reboot,
' which disables TheStuff and starts stoptime until Stoppingtime restores the UI. Update_COM_Port
' builds a missing Current_Port or Current_Socket and redraws the button, status bar and LEDs from
' their state. Option Compare Text makes every string comparison here case-insensitive, including
' menu names, captions and CProtocol.
Option Compare Text

Imports System.ComponentModel
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Net.Sockets
Imports System.Threading
Imports System.Timers
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports Microsoft.VisualBasic.DateAndTime

Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Falls back to the assembly name when the title is empty or only whitespace.
    ''' </summary>
    Public Shared ReadOnly Property ApplicationName As String
        Get
            Dim title = My.Application.Info.Title
            If String.IsNullOrWhiteSpace(My.Application.Info.Title) Then
                title = My.Application.Info.AssemblyName
            End If
            Return title
        End Get
    End Property

    ''' <summary>
    ''' Child windows are held in WithEvents fields and created on first use; Show_Window takes the
    ''' field ByRef so the new instance is stored back here.
    ''' </summary>
    Private WithEvents WProperties As Properties
    Private WithEvents TEncoder As TestEncoder
    Private WithEvents GPaging As GroupPaging
    Private WithEvents WTune As Tune
    Private WithEvents WDiscover As Discover
    Private WithEvents Splash As About
    Dim Current_File() As String
    Dim Current_OMNI_File() As String
    Dim Current_Path As String = ""
    Dim Current_OMNI_Path As String = ""
    Dim UI_Change As Boolean = True
    ''' <summary>
    ''' DoWork is attached in Window_Loaded, not here, so RunWorkerAsync in OpenPort_Click relies on
    ''' the window having loaded first.
    ''' </summary>
    Private ReadOnly BW As New BackgroundWorker With {.WorkerReportsProgress = True, .WorkerSupportsCancellation = True}
    Private UseFunction As Integer = 0
    ''' <summary>
    ''' Serial_Reboot starts this timer and Stoppingtime stops it after 50 ticks, so the UI stays
    ''' disabled for about 50 × 32 = 1600 ms after a close. Elapsed fires on a thread-pool thread,
    ''' not the UI thread.
    ''' </summary>
    Public stoptime As New Timers.Timer With {.Interval = 32, .AutoReset = True, .Enabled = False}
    ''' <summary>
    ''' Counts ticks since the last Serial_Reboot. It is reset to 0 only when it has reached 50.
    ''' </summary>
    Private barcheck As Integer = 0
    ''' <summary>
    ''' Default function code and data rate; Radio_Button_Click overwrites them from the clicked
    ''' button's caption.
    ''' </summary>
    Public Test_Function_Code As Char = "D"
    Public Test_Data_Rate As Integer = 512
    Public WithEvents WRangeTest As RangeTest
    ''' <summary>
    ''' BSend_Message_Click sends only when this is TAP or PET; any other value makes the send
    ''' button do nothing.
    ''' </summary>
    Public CProtocol As String = "TAP"
    Public CIDasCap As Boolean
    Dim TAP_Msg As String
    Dim TAP_Msg_Bytes As Byte()
    ''' <summary>
    ''' Encodes outgoing socket messages; characters outside ASCII become '?' when encoded.
    ''' </summary>
    Dim ascii As System.Text.Encoding = System.Text.Encoding.ASCII

    ''' <summary>
    ''' New Byte(1024) gives 1025 bytes because VB takes the upper bound; the single Receive in
    ''' BSend_Message_Click reads at most that many.
    ''' </summary>
    Dim recvBuffer As Byte() = New Byte(1024) {}
    Public Event ReceiveMessage(ByVal message As String)

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        Config_Commands()
        StatusBar_Panel_2.Text = ""
        ' Runs before the status text below is written, so in serial mode Current_Port may already
        ' have been built from settings by the time it is tested.
        Update_COM_Port()
        'Add Elapsed event handler for Stoptime    
        AddHandler stoptime.Elapsed, AddressOf Stoppingtime
        AddHandler BW.DoWork, AddressOf BW_DoWork
        ' Overwrites the button and status text that Update_COM_Port just set, based only on
        ' whether a serial port object exists.
        If Current_Port IsNot Nothing Then
            StatusBar_Panel_2.Text = Current_Port.PortName & " Closed"
            COM_Port_Button.Content = " Open " & Current_Port.PortName & " "
        Else
            StatusBar_Panel_2.Text = "No COM Port Selected"
            COM_Port_Button.Content = " No Port Found "
        End If

        StatusBar_Panel_1.Text = ""

        ' Defaults are reloaded on every start and converted into Actual_Database after both are
        ' set.
        Families = Default_Families()
        Groups = Default_Groups()
        Actual_Database = Convert_To_Database()

        'Populate Paging Tab ListBoxes
        For Each Tmp_Msg In My.Settings.Test_Saved_Msgs
            ' Rows are added in settings order, so list index i and Test_Saved_Msgs index i name
            ' the same message; the add, delete and replace handlers keep that pairing.
            lbSaved_Messages.Items.Add(Tmp_Msg)
        Next

    End Sub

    ''' <summary>
    ''' Asks the encoder on the newly opened serial port for its version and port.
    ''' </summary>
    Private Sub BW_DoWork(sender As Object, e As DoWorkEventArgs)
        ' TX_ATI runs first so that RXstring holds the reply both parsers read; this whole method
        ' runs on the worker thread.
        TX_ATI()
        SVersion = GetVersion(RXstring)
        ConnectedPort = GetPort(RXstring)
    End Sub

    Private Sub MIRangeTest_Click(sender As Object, e As RoutedEventArgs)
        ' The range test window is built once and added to WindowList only then, so later clicks
        ' reopen the same instance as a modal dialog.
        If WRangeTest Is Nothing Then
            WRangeTest = New RangeTest
            WRangeTest.Owner = Me

            WindowList.Add(WRangeTest)
        End If

        WRangeTest.ShowDialog()
    End Sub

    Private Sub Window_Closing(sender As Object, e As CancelEventArgs)
        ' Settings are saved before the prompt, so they persist even when the user cancels the
        ' exit.
        My.Settings.Save()

        'Close Current_Port if open, clean up serial port
        Dim result As MessageBoxResult = MessageBox.Show("Are you sure you want to exit?", "Exit TAP Demo", MessageBoxButton.OKCancel)

        Select Case result
            Case MessageBoxResult.OK
                ' When a serial port object is open, Serial_Reboot runs before exit; its stoptime
                ' restore never completes, because the timer is stopped and the process ended
                ' below.
                If Current_Port IsNot Nothing Then
                    If Current_Port.IsOpen Then
                        Serial_Reboot()
                        Current_Port = Nothing
                    End If
                End If

            Case Else
                ' Cancel keeps the window open, and Exit Sub leaves the timer and worker
                ' untouched.
                e.Cancel = True
                Exit Sub

        End Select

        'Remove Elapsed event handler for Stoptime
        RemoveHandler stoptime.Elapsed, AddressOf Stoppingtime
        stoptime.Close()
        stoptime.Dispose()
        BW.Dispose()
        ' Ends the process outright, which also takes down child windows such as Tune that cancel
        ' their own Closing and only hide.
        Environment.Exit(0)
    End Sub
    ''' <summary>
    ''' Both template parts are looked up by name; if the toolbar's template lacks one, TryCast
    ''' yields Nothing and that step is skipped.
    ''' </summary>
    Private Sub ToolBar_Loaded(sender As Object, e As RoutedEventArgs)
        Dim toolBar As ToolBar = TryCast(sender, ToolBar)

        'Remove "Extra space" at end of toolbar
        Dim overflowGrid As FrameworkElement = TryCast(toolBar.Template.FindName("OverflowGrid", toolBar), FrameworkElement)
        If overflowGrid IsNot Nothing Then
            overflowGrid.Visibility = Visibility.Collapsed
        End If

        'Remove colored border/background on toolbar MainPanel
        Dim mainPanelBorder As FrameworkElement = TryCast(toolBar.Template.FindName("MainPanelBorder", toolBar), FrameworkElement)
        If mainPanelBorder IsNot Nothing Then
            mainPanelBorder.Margin = New Thickness()
        End If
    End Sub

    ''' <summary>
    ''' The send button is enabled only when both the message and the ID are non-empty. Each
    ''' TextChanged handler checks the other box, so the button follows whichever box changed last.
    ''' </summary>
    Private Sub TbPager_Message_TextChanged(sender As Object, e As TextChangedEventArgs)
        lMesgLength.Content = tbPager_Message.Text.Length.ToString

        If tbPager_Message.Text.Length = 0 Then
            bSend_Message.IsEnabled = False
        Else
            If tbPager_ID.Text.Length > 0 Then
                bSend_Message.IsEnabled = True
            End If
        End If
    End Sub

    Private Sub TbPager_ID_TextChanged(sender As Object, e As TextChangedEventArgs)
        If tbPager_ID.Text.Length = 0 Then
            bSend_Message.IsEnabled = False
        Else
            If tbPager_Message.Text.Length > 0 Then
                bSend_Message.IsEnabled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Empty text is ignored and duplicates are allowed. The message is appended to the settings
    ''' collection and the list at the same index, then the box is cleared for the next entry.
    ''' </summary>
    Private Sub BAdd_Mesg_Click(sender As Object, e As RoutedEventArgs)
        If tbPager_Message.Text <> "" Then
            My.Settings.Test_Saved_Msgs.Add(tbPager_Message.Text)
            lbSaved_Messages.Items.Add(tbPager_Message.Text)
            tbPager_Message.Text = ""
            tbPager_Message.Focus()
        End If
    End Sub

    Private Sub BDelete_Mesg_Click(sender As Object, e As RoutedEventArgs)
        If lbSaved_Messages.SelectedIndex <> -1 Then
            Dim Mesg_Pos As Integer = lbSaved_Messages.SelectedIndex
            ' The same index is removed from settings and list so the two stay paired.
            My.Settings.Test_Saved_Msgs.RemoveAt(Mesg_Pos)
            lbSaved_Messages.Items.RemoveAt(Mesg_Pos)

            ' Selection moves to the item that slid into the removed slot, or back one when the
            ' last item was removed. With 3 items, deleting index 2 leaves a count of 2, so index
            ' 1 is selected. Selecting copies that message into tbPager_Message through
            ' LbSaved_Messages_SelectionChanged.
            If lbSaved_Messages.Items.Count > 0 Then
                If Mesg_Pos = lbSaved_Messages.Items.Count Then
                    lbSaved_Messages.SelectedIndex = Mesg_Pos - 1
                Else
                    lbSaved_Messages.SelectedIndex = Mesg_Pos
                End If
            End If

            lbSaved_Messages.Focus()
        End If
    End Sub

    Private Sub BReplace_Mesg_Click(sender As Object, e As RoutedEventArgs)
        ' Needs both non-empty text and a selected row. The row is overwritten in settings and
        ' list at the same index, then reselected.
        If tbPager_Message.Text <> "" And lbSaved_Messages.SelectedIndex <> -1 Then
            Dim Msg_Pos As Integer = lbSaved_Messages.SelectedIndex
            My.Settings.Test_Saved_Msgs.Item(Msg_Pos) = tbPager_Message.Text
            lbSaved_Messages.Items.Item(Msg_Pos) = tbPager_Message.Text
            tbPager_Message.Text = ""
            lbSaved_Messages.SelectedIndex = Msg_Pos

            lbSaved_Messages.Focus()
        End If
    End Sub

    Private Sub Logs_Click(sender As Object, e As RoutedEventArgs)
        Open_Log_Folder()
    End Sub

    Private Sub Discover_Click(sender As Object, e As RoutedEventArgs) Handles bDiscover.Click
        If WDiscover Is Nothing Then
            WDiscover = New Discover
            WDiscover.Owner = Me
            WDiscover.Show()
        ElseIf Not WDiscover.IsActive Then
            WDiscover.Show()
        ElseIf WDiscover.Visibility = Visibility.Collapsed Or WDiscover.Visibility = Visibility.Hidden Then
            WDiscover.Visibility = Visibility.Visible
        End If
    End Sub

    Private Sub BLogout_Click(sender As Object, e As RoutedEventArgs)
        'Logout of Server
    End Sub

    ''' <summary>
    ''' Returns a boxed Boolean. The ID is left-padded with zeros to three characters only for the
    ''' check, so "7" becomes "007". Padding adds only digits, so the result depends solely on
    ''' whether every character of the ID is a digit. Char.IsDigit also accepts other Unicode
    ''' decimal digits. A failure is logged at the top of lbPort_Log.
    ''' </summary>
    Private Function ValidatePIN()
        Dim str As String = tbPager_ID.Text
        Do While str.Length < 3
            str = "0" & str
        Loop

        Dim nu As Char
        For Each nu In str
            If Char.IsDigit(nu) = False Then
                lbPort_Log.Items.Insert(0, "ERROR: ID has non-Numeric characters")
                Return False
            End If
        Next
        Return True
    End Function

    Private Sub Radio_Button_Click(sender As Object, e As RoutedEventArgs)
        ' One handler serves both radio groups: a caption of A to D sets the function code, and
        ' 512, 1200 or 2400 sets the data rate. The caption is read late-bound from
        ' sender.Content.
        Dim B As String = sender.Content.ToString

        If B = "A" Then
            Test_Function_Code = "A"
        ElseIf B = "B" Then
            Test_Function_Code = "B"
        ElseIf B = "C" Then
            Test_Function_Code = "C"
        ElseIf B = "D" Then
            Test_Function_Code = "D"
        ElseIf B = "512" Then
            Test_Data_Rate = 512
        ElseIf B = "1200" Then
            Test_Data_Rate = 1200
        ElseIf B = "2400" Then
            Test_Data_Rate = 2400
        Else
            MsgBox("Improper Response")
        End If
    End Sub

    Private Sub MenuItem_Click(sender As Object, e As RoutedEventArgs)
        ' Dispatches on the MenuItem's Name, so renaming a menu item in XAML needs the matching
        ' change here.
        Dim M As String = CType(sender, MenuItem).Name

        If M = "File_Exit" Then
            Me.Close()
        ElseIf M = "mnuPort_Open_Close" Then
            ' The menu entry reuses the toolbar toggle; OpenPort_Click ignores its arguments.
            OpenPort_Click(sender, e)
        ElseIf M = "mnuPort_Properties" Then
            If WProperties Is Nothing Then
                WProperties = New Properties
                WProperties.Owner = Me
            End If

            ' ShowDialog blocks until Properties closes; checkExit is cleared only after it
            ' returns.
            WProperties.ShowDialog()
            checkExit = False

        ElseIf M = "miTestEncoder" Then
            Show_Window(TEncoder)
        ElseIf M = "miGroupPaging" Then
            Show_Window(GPaging)
        ElseIf M = "miTune" Then
            Show_Window(WTune)
        ElseIf M = "miAbout" Then
            Show_Window(Splash)
        Else
            MsgBox("Improper Response")
        End If
    End Sub

    ''' <summary>
    ''' Creates the window on first use, owned by this one, and shows the same instance after that;
    ''' each window hides itself when closed.
    ''' </summary>
    Private Sub Show_Window(Of T As {Window, New})(ByRef Win As T)
        ' Setting Owner keeps the child above this window and lets WPF close it when this window
        ' closes.
        If Win Is Nothing Then Win = New T With {.Owner = Me}
        Win.Show()
    End Sub

    ''' <summary>
    ''' Toggles the link for the selected mode. In serial mode, a closed port is opened, the display
    ''' refreshed and BW started to query the device, while an open port goes through Serial_Reboot.
    ''' In network mode, a connected socket is torn down by Serial_Reboot; otherwise a blocking
    ''' Connect is tried on the UI thread and the menu header is set from the outcome.
    ''' </summary>
    Private Sub OpenPort_Click(sender As Object, e As RoutedEventArgs)
        ' Check if bCOM_Selected = True then Open Current_Port
        ' If bCOM_Selected = False open Current_Socket

        ' Check if COM_Port Selected, open or close port, change button to match
        If bCOM_Selected Then
            Try
                Me.Cursor = Cursors.Wait
                If Current_Port IsNot Nothing Then
                    If Current_Port.IsOpen = False Then
                        ' SerialPort.Open throws IOException when the port cannot be reached and
                        ' UnauthorizedAccessException when it is already in use. Both are caught
                        ' below, and the cleanup after End If still runs.
                        Current_Port.Open()
                        Update_COM_Port()
                        mnuPort_Open_Close.Header = "Close Port"
                        ' Started only after Open succeeds, so the worker's query is sent over an
                        ' open port.
                        BW.RunWorkerAsync() 'Start background worker
                        miRangeTest.IsEnabled = True
                    Else
                        Me.Cursor = Cursors.Wait
                        Serial_Reboot()
                        miRangeTest.IsEnabled = False
                    End If
                Else
                    MsgBox("No Serial Connection Detected.
Please select a port under:
COM Port > Properties.", MsgBoxStyle.Critical)
                End If

            Catch ex As IO.IOException
                MsgBox("Could not detect your connection at " & Current_Port.PortName & vbNewLine &
                       "Please check your connection and settings. Exception: " & ex.Message)
            Catch ex As UnauthorizedAccessException
                MsgBox("COM port already in use.
Please try a different port", vbOKOnly + vbCritical, "COM Port in Use")
            End Try
        Else
            If Current_Port IsNot Nothing AndAlso Current_Port.IsOpen Then
                Me.Cursor = Cursors.Wait
                Serial_Reboot()
            End If

            ' In network mode Update_COM_Port has already built a socket; without one, only the
            ' header is reset.
            If Current_Socket IsNot Nothing Then
                If Current_Socket.Connected Then
                    'Disconnect Current_Socket
                    Serial_Reboot()
                Else
                    Me.Cursor = Cursors.Wait

                    Try
                        ' Connect blocks the UI thread until it succeeds or fails. A
                        ' SocketException shows the message, and the Connected check below sets
                        ' the header either way.
                        Current_Socket.Connect(Current_IP, Current_IP_Port)
                    Catch ex As ObjectDisposedException
                        'Socket Disposed Exception if Edge Case
                        'Socket object was disposed by Serial_Reboot() before operation could complete.
                    Catch ex As System.Net.Sockets.SocketException
                        MsgBox("Could not connect at " & Current_IP & ":" & Current_IP_Port & ". Please check your settings and try again")
                    End Try

                    If Current_Socket.Connected Then
                        mnuPort_Open_Close.Header = "Close Port"
                        miRangeTest.IsEnabled = True
                    Else
                        mnuPort_Open_Close.Header = "Open Port"
                        miRangeTest.IsEnabled = False
                    End If
                End If
            Else
                mnuPort_Open_Close.Header = "Open Port"
            End If
        End If

        ' Runs after every branch, including caught exceptions, so the display and cursor are
        ' restored from the link's actual state.
        tbPager_ID.Focus()
        Update_COM_Port()
        Me.Cursor = Cursors.Arrow
    End Sub

    Private Sub Com_Method_Click(sender As Object, e As RoutedEventArgs)
        ' Get radio button cliked and update "bCOM_Selected"
        Dim btn As RadioButton = TryCast(sender, RadioButton)

        ' Any radio button other than COM_Port_Radio_Button selects network mode.
        If btn.Name = "COM_Port_Radio_Button" Then
            bCOM_Selected = True
        Else
            bCOM_Selected = False
        End If

        Update_COM_Port()
    End Sub

    ''' <summary>
    ''' Redraws the connection button, status text and LEDs for the current mode, first building
    ''' Current_Port or Current_Socket when it is missing. Called on load, after each open or close,
    ''' on a mode change and when stoptime's restore fires.
    ''' </summary>
    Sub Update_COM_Port()
        If bCOM_Selected Then
            If Current_Port IsNot Nothing Then
                'Check COM Parity
                If Current_Port.Parity.ToString = "None" Then
                ElseIf Current_Port.Parity.ToString = "Odd" Then
                ElseIf Current_Port.Parity.ToString = "Even" Then
                End If

                'Check if Port is open
                If Current_Port.IsOpen = True Then
                    COM_Port_Button.Content = " Close " & Current_Port.PortName & " "
                    StatusBar_Panel_2.Text = Current_Port.PortName & " Open"
                    Open_Port_LED.Visibility = Visibility.Visible
                    Close_Port_LED.Visibility = Visibility.Hidden
                Else
                    COM_Port_Button.Content = " Open " & Current_Port.PortName & " "
                    StatusBar_Panel_2.Text = Current_Port.PortName & " Closed"
                    Open_Port_LED.Visibility = Visibility.Hidden
                    Close_Port_LED.Visibility = Visibility.Visible
                End If
            Else
                'No Current_Port object, query serial ports and populate with sorted serial port list
                Dim ports As String()
                ' Port names are sorted as strings, so COM10 sorts before COM2. COM3, COM10, COM2
                ' become COM10, COM2, COM3, and ports(0) is COM10 when the saved port is absent.
                ports = IO.Ports.SerialPort.GetPortNames()
                Array.Sort(Of String)(ports)

                If ports.Length > 0 Then
                    Dim Selected_COM As String = ""
                    ' The saved port wins when present; otherwise the first sorted name is used.
                    If ports.Contains(My.Settings.COM_Port) Then
                        Selected_COM = My.Settings.COM_Port
                    Else
                        Selected_COM = ports(0)
                    End If

                    ' The COM_Parity setting feeds both Check_COM_Parity and DataBits. Its second
                    ' character is parsed as the data-bit count, so it must be at least two
                    ' characters long with a digit in second place, or Chars or Integer.Parse
                    ' throws. Reads and writes time out after 10000 ms.
                    Current_Port = New IO.Ports.SerialPort With
                    {
                        .PortName = Selected_COM,
                        .BaudRate = My.Settings.COM_Baud,
                        .Parity = Check_COM_Parity(My.Settings.COM_Parity),
                        .DataBits = Integer.Parse(My.Settings.COM_Parity.Chars(1)),
                        .ReadTimeout = 10000,
                        .StopBits = IO.Ports.StopBits.One,
                        .WriteTimeout = 10000
                     }

                    COM_Port_Button.Content = " Open " & Current_Port.PortName & " "
                    StatusBar_Panel_2.Text = Current_Port.PortName & " Closed"

                Else
                    ' With no ports, Current_Port stays Nothing, so the next call enumerates the
                    ' ports again.
                    COM_Port_Button.Content = " No Port Found "
                    StatusBar_Panel_2.Text = " Closed "
                End If

                Open_Port_LED.Visibility = Visibility.Hidden
                Close_Port_LED.Visibility = Visibility.Visible
            End If
        Else
            If Current_Port IsNot Nothing AndAlso Current_Port.IsOpen Then
                ' Serial_Reboot closes only the socket in network mode, so the port is closed here.
                Current_Port.Close()
                Serial_Reboot()
                StatusBar_Panel_2.Text = Current_Port.PortName & " Closed"
            End If

            ' In network mode the button and status start as closed and are switched to open below
            ' only if the socket is connected.
            COM_Port_Button.Content = " Open " & Current_IP & ":" & Current_IP_Port
            StatusBar_Panel_2.Text = Current_IP & ":" & Current_IP_Port & " Closed"

            ' The socket is built once and reused until Serial_Reboot replaces it; its options
            ' match those Serial_Reboot applies, so keep both sets in step. The 500 ms send and
            ' receive timeouts make the blocking calls in BSend_Message_Click give up with a
            ' SocketException.
            If Current_Socket Is Nothing Then
                Current_Socket = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
                Current_Socket.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.DontLinger, False)
                Current_Socket.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
                Current_Socket.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReceiveTimeout, 500)
                Current_Socket.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.SendTimeout, 500)

                Open_Port_LED.Visibility = Visibility.Hidden
                Close_Port_LED.Visibility = Visibility.Visible
            End If

            If Current_Socket.Connected Then
                Open_Port_LED.Visibility = Visibility.Visible
                Close_Port_LED.Visibility = Visibility.Hidden

                COM_Port_Button.Content = " Close " & Current_IP & ":" & Current_IP_Port
                StatusBar_Panel_2.Text = Current_IP & ":" & Current_IP_Port & " Open"
            Else
                Open_Port_LED.Visibility = Visibility.Hidden
                Close_Port_LED.Visibility = Visibility.Visible
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs on a thread-pool thread every 32 ms while stoptime is enabled. The counter is bumped
    ''' off the UI thread, and the rest is marshalled through Dispatcher.Invoke, which blocks this
    ''' tick until the UI has run it.
    ''' </summary>
    Private Sub Stoppingtime(ByVal sender As Object, ByVal e As ElapsedEventArgs)
        barcheck += 1

        ' Use current thread or UI freeze
        ' Since timer is run in a different thread, it cannot find the XAML item
        Me.Dispatcher.Invoke(New Action(Sub()
                                            'Timer runs in its own thread. A dispatcher was needed to send commands to view.
                                            ' All StatusBar changes need to be placed here.
                                            Me.Cursor = Cursors.Wait
                                            ' On the 50th tick, about 1600 ms after Serial_Reboot,
                                            ' the controls are re-enabled, the display refreshed,
                                            ' the counter cleared and the timer stopped; earlier
                                            ' ticks only keep the wait cursor.
                                            If barcheck >= 50 Then
                                                mnuPort_Open_Close.Header = "Open Port"
                                                Update_COM_Port()
                                                TheStuff.IsEnabled = True
                                                StatusBar_Panel_1.Text = ""
                                                barcheck = 0
                                                stoptime.Stop()
                                                Me.Cursor = Cursors.Arrow
                                                miRangeTest.IsEnabled = False
                                            End If
                                        End Sub))
    End Sub

    ''' <summary>
    ''' Closes the link for the selected mode and locks TheStuff; only Stoppingtime lifts the lock,
    ''' once stoptime has ticked 50 times. Serial mode touches Current_Port directly, so it must not
    ''' be Nothing.
    ''' </summary>
    Sub Serial_Reboot()
        Me.Cursor = Cursors.Wait
        TheStuff.IsEnabled = False

        StatusBar_Panel_1.Text = "Closing the Connection..."

        ' Check if bCOM_Selected = True then Close Current_Port
        ' If bCOM_Selected = False close Current_Socket
        If bCOM_Selected = True Then
            If Current_Port.IsOpen Then Current_Port.Close() ' If port is open, close it.
        Else
            If Current_Socket IsNot Nothing Then
                Try
                    Current_Socket.Shutdown(SocketShutdown.Both)
                Catch ex As ObjectDisposedException
                    'Socket Disposed Exception if Edge Case
                    'Socket object was disposed by Serial_Reboot() before operation could complete.
                Finally
                    Current_Socket.Close()
                    Current_Socket.Dispose()
                End Try

                ' A socket that has been closed cannot connect again, so a fresh one with the same
                ' options replaces it, ready for the next Connect in OpenPort_Click.
                Current_Socket = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
                Current_Socket.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.DontLinger, False)
                Current_Socket.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
                Current_Socket.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReceiveTimeout, 500)
                Current_Socket.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.SendTimeout, 500)
            End If
        End If

        ' Started in both modes, so every close leaves the UI disabled for the timer's full run.
        stoptime.Start()
    End Sub

    Private Sub LbSaved_Messages_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        ' Copying the saved message into the edit box fires TbPager_Message_TextChanged, which
        ' updates the length label and the send button.
        If lbSaved_Messages.SelectedItem IsNot Nothing Then
            tbPager_Message.Text = lbSaved_Messages.SelectedItem.ToString
        End If
    End Sub

    Private Sub CheckBox_Checked(sender As Object, e As RoutedEventArgs)
        Add_COM_Log_Entry("Log Activated")
        ' lbPort_Log shows the newest entry first, since every entry is inserted at index 0.
        lbPort_Log.Items.Insert(0, "Log Activated")
        Log_Activity = True
    End Sub

    Private Sub CbCOM_Log_Unchecked(sender As Object, e As RoutedEventArgs)
        Add_COM_Log_Entry("Log Deactivated")
        lbPort_Log.Items.Insert(0, "Log Deactivated")
        Log_Activity = False
    End Sub

    ''' <summary>
    ''' Sends only when both boxes are filled, ValidatePIN passes and CProtocol is TAP or PET;
    ''' otherwise nothing is sent. The serial path hands both fields to OutTAP and logs the line it
    ''' returns. The network path builds the message with CreateTapMsg and does one send and one
    ''' receive on the UI thread.
    ''' </summary>
    Private Sub BSend_Message_Click(sender As Object, e As RoutedEventArgs)
        ' Sends whatever is in the tbPager_Message text box.
        If tbPager_Message.Text.Length > 0 And tbPager_ID.Text.Length > 0 Then ' The function will not run if that data does not exist 
            Try
                If ValidatePIN() Then
                    If CProtocol = "TAP" Or CProtocol = "PET" Then
                        If bCOM_Selected Then
                            ' A closed or missing serial port makes the click do nothing, with no
                            ' message.
                            If Current_Port IsNot Nothing AndAlso Current_Port.IsOpen Then
                                Me.Cursor = Cursors.Wait
                                Dim printString As String = OutTAP(tbPager_ID.Text, tbPager_Message.Text)
                                Me.Cursor = Cursors.Arrow
                                lbPort_Log.Items.Insert(0, printString)
                                If Log_Activity Then Add_COM_Log_Entry(printString)
                            End If
                        Else
                            ' Check if Current Socket is connected
                            If Current_Socket IsNot Nothing And Current_Socket.Connected Then

                                TAP_Msg = CreateTapMsg(tbPager_ID.Text, tbPager_Message.Text)
                                TAP_Msg_Bytes = ascii.GetBytes(TAP_Msg)
                                Current_Socket.Send(TAP_Msg_Bytes)
                                ' Receive waits up to the socket's 500 ms timeout and reads only
                                ' what arrives in that one call. A result of 0 bytes yields an
                                ' empty Response, which is logged as Edge Case with nothing after
                                ' it.
                                Dim Received As Integer = Current_Socket.Receive(recvBuffer)
                                Dim Response As String = System.Text.Encoding.ASCII.GetString(recvBuffer, 0, Received)

                                Dim printString As String
                                ' The bytes just received are searched for ASCII ACK (6), RS (30)
                                ' and NAK (21), in that order. A reply holding both ACK and NAK is
                                ' reported as delivered.
                                If Response.Contains(Chr(6)) Then
                                    printString = "TAP message: " + Chr(34) + tbPager_Message.Text + Chr(34) +
                                        " delivered & transmitted to: " + tbPager_ID.Text
                                ElseIf Response.Contains(Chr(30)) Then
                                    printString = "ERROR - PIN " + tbPager_ID.Text + " rejected by paging system: msg discarded."
                                ElseIf Response.Contains(Chr(21)) Then
                                    printString = "ERROR - Checksum rejected by paging system: discarding msg."
                                Else
                                    printString = "Edge Case: " + Response
                                End If

                                lbPort_Log.Items.Insert(0, printString)
                                If Log_Activity Then Add_COM_Log_Entry(printString)
                            End If
                        End If
                    End If
                End If

            Catch ex As Exception When TypeOf ex Is TimeoutException Or TypeOf ex Is SocketException
                ' The cursor is reset here because the serial path skips its own reset when the
                ' write or read times out. The network path's timeout is a SocketException.
                MsgBox("The connection has timed out." & vbNewLine &
                       "Check your connection and try again.")
                Me.Cursor = Cursors.Arrow
            End Try
        End If
    End Sub
End Class
