' Lets the user pick the serial port, baud rate, parity and Ethernet address, and applies them to
' the shared Current_Port, Current_IP and Current_IP_Port. Window_Activated refreshes the port
' list each time the window is shown. Window_Loaded picks the initial selections from My.Settings.
' BOK_Click writes the choices back and rebuilds or removes the serial port only when needed,
' telling the owning MainWindow through Serial_Reboot and Update_COM_Port. Closing is cancelled
' and the window only hidden, so one instance keeps its combo items and owner between uses.
Option Compare Text

Imports System
Imports System.Windows
Imports System.Windows.Controls
Imports System.IO.Ports
Imports System.ComponentModel

Partial Public Class Properties
    ''' <summary>
    ''' Holds the system's port names; Window_Activated sorts it and merges it into cbCOM_Port.
    ''' </summary>
    Private COM_PORTS As String()
    Dim wOwner As MainWindow

    Private Sub Window_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ' The owner is taken as the MainWindow whose Serial_Reboot, Update_COM_Port and status bar
        ' BOK_Click uses.
        wOwner = Owner
        WindowList.Add(Me)

        COM_PORTS = System.IO.Ports.SerialPort.GetPortNames()
        cbCOM_Parity.SelectedValue = My.Settings.COM_Parity
        cbCOM_Baud_Rate.SelectedValue = My.Settings.COM_Baud

        ' The saved port is reselected only when the live Current_Port already uses it; otherwise
        ' the first listed port is chosen. With no ports present nothing is selected, which
        ' BOK_Click treats as removing the serial port.
        If COM_PORTS.Length > 0 Then
            If (Current_Port IsNot Nothing) AndAlso (Current_Port.PortName = My.Settings.COM_Port) Then
                cbCOM_Port.SelectedValue = My.Settings.COM_Port
            Else
                cbCOM_Port.SelectedIndex = 0
            End If
        Else
            cbCOM_Port.SelectedIndex = -1
        End If

        If Current_IP IsNot Nothing Then
            tbEthernet_Address.Text = Current_IP
        End If

        If Current_IP_Port IsNot Nothing Then
            tbEthernet_Port.Text = Current_IP_Port
        End If
    End Sub

    ''' <summary>
    ''' Assumes a baud and a parity entry are selected. COM_Parity is a parity letter followed by a
    ''' data-bit digit and a stop-bit digit, for example "E71".
    ''' </summary>
    Private Sub BOK_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        My.Settings.COM_Baud = cbCOM_Baud_Rate.Items.Item(cbCOM_Baud_Rate.SelectedIndex).Content
        My.Settings.COM_Parity = cbCOM_Parity.Items.Item(cbCOM_Parity.SelectedIndex).Tag
        Current_IP = tbEthernet_Address.Text
        Current_IP_Port = tbEthernet_Port.Text

        ' With no port selected, an open port goes through the owner's Serial_Reboot first, then
        ' is disposed and Current_Port becomes Nothing.
        If cbCOM_Port.SelectedIndex = -1 Then
            If Current_Port IsNot Nothing Then
                If Current_Port.IsOpen = True Then
                    wOwner.Serial_Reboot()
                End If
                Current_Port.Dispose()
                Current_Port = Nothing
            End If
        Else
            Dim tCOM_Port As String

            If Current_Port IsNot Nothing Then
                tCOM_Port = cbCOM_Port.Items.Item(cbCOM_Port.SelectedIndex).Content
                ' Rebuilds only if name, baud, parity or data bits differ. Character 1 of
                ' COM_Parity is the data bits, so "N81" gives 8.
                If _
                tCOM_Port <> Current_Port.PortName _
                OrElse My.Settings.COM_Baud <> Current_Port.BaudRate _
                OrElse Check_COM_Parity(My.Settings.COM_Parity) _
                    <> Current_Port.Parity _
                OrElse CInt(CStr(My.Settings.COM_Parity(1))) <> Current_Port.DataBits Then
                    ' The saved port name changes only when the port is rebuilt. Stop bits are
                    ' fixed at One, so the stop-bit digit of COM_Parity is not used here.
                    My.Settings.COM_Port = tCOM_Port

                    wOwner.StatusBar_Panel_1.Text = "Modified COM Port Assignment"

                    If Current_Port.IsOpen = True Then
                        wOwner.Serial_Reboot()
                    End If

                    Current_Port.Dispose()

                    ' The replacement gets 10-second read and write timeouts; with "E71" its data
                    ' bits are 7, and its parity is whatever Check_COM_Parity returns for that
                    ' value.
                    Current_Port = New System.IO.Ports.SerialPort With {
                        .PortName = tCOM_Port, .BaudRate = My.Settings.COM_Baud,
                        .Parity = Check_COM_Parity(My.Settings.COM_Parity), .DataBits = CInt(CStr(My.Settings.COM_Parity(1))),
                        .ReadTimeout = 10000, .StopBits = System.IO.Ports.StopBits.One,
                        .WriteTimeout = 10000
                }

                End If
            Else
                tCOM_Port = cbCOM_Port.Items.Item(cbCOM_Port.SelectedIndex).Content
                My.Settings.COM_Port = tCOM_Port

                ' With no existing port, one is built from the selection without any comparison,
                ' after the name is saved.
                Current_Port = New System.IO.Ports.SerialPort With {
                    .PortName = tCOM_Port, .BaudRate = My.Settings.COM_Baud,
                    .Parity = Check_COM_Parity(My.Settings.COM_Parity), .DataBits = CInt(CStr(My.Settings.COM_Parity(1))),
                    .ReadTimeout = 10000, .StopBits = System.IO.Ports.StopBits.One,
                    .WriteTimeout = 10000
                }
            End If
        End If

        ' Runs on every OK, whether or not the port changed.
        wOwner.Update_COM_Port()
        Me.Hide()
    End Sub

    Private Sub Window_Closing(ByVal sender As Object, ByVal e As CancelEventArgs)
        ' Cancelling the close keeps this instance and its combo items for the next time it is
        ' shown.
        e.Cancel = True
        Me.Hide()
    End Sub

    Private Sub BCancel_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Me.Hide()
    End Sub

    Private Sub Window_Activated(ByVal sender As Object, ByVal e As EventArgs)
        ' Merges the current port names into cbCOM_Port. Names not yet listed are added in sorted
        ' order, and listed ports that have vanished stay unless no ports exist at all, when the
        ' list is emptied. Example: items COM1 and COM3 with ports COM3 and COM4 leave COM1, COM3
        ' and COM4.
        COM_PORTS = System.IO.Ports.SerialPort.GetPortNames()
        Array.Sort(COM_PORTS)

        Dim FoundIt As Boolean = False
        Dim ThisCOMItem As ComboBoxItem

        For Each PName As String In COM_PORTS
            ThisCOMItem = New ComboBoxItem
            ThisCOMItem.Content = PName

            For Each COMItem As ComboBoxItem In cbCOM_Port.Items
                ' Under Option Compare Text this match ignores case.
                If COMItem.Content = ThisCOMItem.Content Then
                    FoundIt = True
                    Exit For
                End If
            Next

            If FoundIt = False Then
                cbCOM_Port.Items.Add(ThisCOMItem)
            Else
                ' The flag is cleared for the next port name only when a match set it.
                FoundIt = False
            End If
        Next

        If COM_PORTS.Length = 0 Then
            cbCOM_Port.Items.Clear()
        End If
    End Sub
End Class
