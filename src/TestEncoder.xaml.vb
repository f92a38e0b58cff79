' Sends single test pages out the connected serial port and shows the results in an on-screen log.
' Each activation reads the active port's protocol and ID-as-capcode flag from Actual_Database,
' then resets the ID field and enables or disables the rate and function option groups to suit.
' Sending first validates the ID, either against the enabled Families and Groups rows or against
' the legal capcode range. It then passes the ID and text to the protocol's Out routine and logs
' what that routine returns. Saved messages are kept both in My.Settings.Test_Saved_Msgs and in
' the list box, in the same order by index. Option Compare Text makes the protocol and radio label
' checks case-insensitive.
Option Compare Text
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Partial Public Class TestEncoder

    ''' <summary>
    ''' Function code and data rate default to D and 512 and change only through Radio_Button_Click.
    ''' Only the SCOPE sender receives the function code, and only WW and SCOPE receive the rate.
    ''' </summary>
    Public Test_Function_Code As Char = "D"
    Public Test_Data_Rate As Integer = 512
    ReadOnly Log_Path As String = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
    Dim Log_Activity As Boolean = False
    Public CProtocol As String
    Public CIDasCap As Boolean
    ''' <summary>
    ''' Created on first use and reused on later openings instead of being rebuilt.
    ''' </summary>
    Public WithEvents WRangeTest As RangeTest

    Private Sub MIExit_Click(sender As Object, e As RoutedEventArgs)
        Me.Hide()
    End Sub

    Private Sub MIRangeTest_Click(sender As Object, e As RoutedEventArgs)
        If WRangeTest Is Nothing Then
            WRangeTest = New RangeTest With {
                .Owner = Me
            }
            WindowList.Add(WRangeTest)
        End If
        WRangeTest.ShowDialog()
    End Sub

    Private Sub Window_Activated(sender As Object, e As EventArgs)
        ' This runs on every activation, so a protocol change made elsewhere is picked up the next
        ' time this window gets focus. The ID is 7 digits for WW and SCOPE capcodes and 4 for
        ' other protocols.
        If ConnectedPort = 2 Then
            lConnected_Port.Content = "Port 2 is:"
            CProtocol = Actual_Database.SERIAL2_PROTOCOL
            CIDasCap = Actual_Database.SERIAL2_IDASCAP
        Else
            lConnected_Port.Content = "Port 1 is:"
            CProtocol = Actual_Database.SERIAL1_PROTOCOL
            CIDasCap = Actual_Database.SERIAL1_IDASCAP
        End If
        If CProtocol = "WW" Then
            lCapID.Content = "Capcode:"
            tbPager_ID.MaxLength = 7
            DataRates.IsEnabled = True
            FunctionCodes.IsEnabled = False
        ElseIf CProtocol = "SCOPE" Then
            lCapID.Content = "Capcode:"
            tbPager_ID.MaxLength = 7
            DataRates.IsEnabled = True
            FunctionCodes.IsEnabled = True
        Else
            lCapID.Content = "Pager ID:"
            tbPager_ID.MaxLength = 4
            FunctionCodes.IsEnabled = False
            DataRates.IsEnabled = False
        End If
        ' Because this comes after the protocol branch, it overrides that branch's label and
        ' length, so a port flagged ID-as-capcode takes 7-digit capcodes whatever its protocol.
        If CIDasCap = True Then
            lCapID.Content = "Capcode:"
            tbPager_ID.MaxLength = 7
            lPort_Status.Content = "ON"
        End If
        ' The ID is cleared on each activation, so an ID left over from another port's rules is
        ' never sent.
        tbPager_ID.Text = ""
        tbPager_ID.Focus()
        Mouse.OverrideCursor = Cursors.Arrow
    End Sub

    Private Sub Radio_Button_Click(sender As Object, e As RoutedEventArgs)

        ' One handler serves both option groups and tells them apart by the button's label. A
        ' label outside these seven shows a message and changes nothing.
        Select Case sender.Content
            Case "A"
                Test_Function_Code = "A"
            Case "B"
                Test_Function_Code = "B"
            Case "C"
                Test_Function_Code = "C"
            Case "D"
                Test_Function_Code = "D"
            Case "512"
                Test_Data_Rate = 512
            Case "1200"
                Test_Data_Rate = 1200
            Case "2400"
                Test_Data_Rate = 2400
            Case Else
                MsgBox("Improper Response")
        End Select
    End Sub

    Private Sub TbPager_Message_TextChanged(sender As Object, e As TextChangedEventArgs)
        lMesgLength.Content = tbPager_Message.Text.Length.ToString
    End Sub

    Private Sub Window_Closing(sender As Object, e As CancelEventArgs)
        My.Settings.Save()
        My.Settings.Reload()
        ' Cancelling the close and hiding the window keeps this instance for reuse. Settings are
        ' saved first so that saved messages persist.
        Dim ClosingWindow = DirectCast(sender, Window)
        e.Cancel = True
        ClosingWindow.Visibility = Visibility.Hidden
    End Sub

    Private Sub CheckBox_Checked(sender As Object, e As RoutedEventArgs)
        Add_COM_Log_Entry("Log Activated")
        lbPort_Log.Items.Add("Log Activated")
        Log_Activity = True
    End Sub

    Private Sub CbCOM_Log_Unchecked(sender As Object, e As RoutedEventArgs)
        Add_COM_Log_Entry("Log Deactivated")
        lbPort_Log.Items.Add("Log Deactivated")
        Log_Activity = False
    End Sub

    Private Sub BAdd_Mesg_Click(sender As Object, e As RoutedEventArgs)
        If Not tbPager_Message.Text = "" Then
            ' The settings collection and the list box get the same append, which keeps their
            ' indices aligned. Delete and replace rely on that alignment.
            My.Settings.Test_Saved_Msgs.Add(tbPager_Message.Text)
            lbSaved_Messages.Items.Add(tbPager_Message.Text)
            tbPager_Message.Text = ""
            tbPager_Message.Focus()
        End If
    End Sub

    Private Sub BDelete_Mesg_Click(sender As Object, e As RoutedEventArgs)
        If lbSaved_Messages.SelectedIndex = -1 Then
            Exit Sub
        End If
        Dim Index_Deleted As Integer = lbSaved_Messages.SelectedIndex
        My.Settings.Test_Saved_Msgs.RemoveAt(Index_Deleted)
        lbSaved_Messages.Items.RemoveAt(Index_Deleted)
        ' Selection moves to the item that slid into the removed slot, or to the new last item if
        ' the last one was deleted. With three items, deleting index 2 leaves a count of 2, so
        ' index 1 is selected.
        If lbSaved_Messages.Items.Count > 0 Then
            If Index_Deleted = lbSaved_Messages.Items.Count Then
                lbSaved_Messages.SelectedIndex = Index_Deleted - 1
            Else
                lbSaved_Messages.SelectedIndex = Index_Deleted
            End If
        End If
        lbSaved_Messages.Focus()
    End Sub

    Private Sub BReplace_Mesg_Click(sender As Object, e As RoutedEventArgs)
        If tbPager_Message.Text = "" Or lbSaved_Messages.SelectedIndex = -1 Then
            Exit Sub
        End If
        Dim Index_Replaced As Integer = lbSaved_Messages.SelectedIndex
        ' The same index is written in both stores so they stay aligned.
        My.Settings.Test_Saved_Msgs(Index_Replaced) = tbPager_Message.Text
        lbSaved_Messages.Items(Index_Replaced) = tbPager_Message.Text
        tbPager_Message.Text = ""
        lbSaved_Messages.SelectedIndex = Index_Replaced
        lbSaved_Messages.Focus()
    End Sub

    Private Sub BSend_Message_Click(sender As Object, e As RoutedEventArgs)
        Try
            If Not ValidatePIN() Then
                Exit Sub
            End If
            ' Each protocol's sender returns a log line, and an unrecognised protocol sends
            ' nothing. TAP and PET entries go to the top of the log, the others to the bottom.
            If CProtocol = "TAP" Or CProtocol = "PET" Then
                lbPort_Log.Items.Insert(0, OutTAP(tbPager_ID.Text, tbPager_Message.Text))
            ElseIf CProtocol = "COMP1" Then
                lbPort_Log.Items.Add(OutCOMP1(tbPager_Message.Text))
            ElseIf CProtocol = "COMP2" Then
                lbPort_Log.Items.Add(OutCOMP2(tbPager_ID.Text, tbPager_Message.Text))
            ElseIf CProtocol = "WW" Then
                lbPort_Log.Items.Add(OutWW(tbPager_ID.Text, tbPager_Message.Text, Test_Data_Rate))
            ElseIf CProtocol = "SCOPE" Then
                lbPort_Log.Items.Add(OutSCOPE(tbPager_ID.Text, tbPager_Message.Text, Test_Function_Code, Test_Data_Rate))
            ElseIf CProtocol = "SNPP" Then
                lbPort_Log.Items.Add(OutSNPP(tbPager_ID.Text, tbPager_Message.Text))
            End If
            ' The newest entry is scrolled into view: the first for TAP and PET, else the last.
            If lbPort_Log.Items.Count > 0 Then lbPort_Log.ScrollIntoView(lbPort_Log.Items(If(CProtocol = "TAP" Or CProtocol = "PET", 0, lbPort_Log.Items.Count - 1)))
        Catch ex As TimeoutException
            ' Only timeouts are caught here; any other exception from validation or sending
            ' propagates.
            MsgBox("The serial connection has timed out." & vbCrLf & "Check your connection and try again.")
        End Try
    End Sub

    ''' <summary>
    ''' Returns False and writes the reason to the log when the ID fails. A True result lets
    ''' BSend_Message_Click go on to send.
    ''' </summary>
    Private Function ValidatePIN()
        Dim Temp_ID As String = tbPager_ID.Text
        Dim PIN_Length As Integer = 3
        If CIDasCap Or CProtocol = "WW" Or CProtocol = "SCOPE" Then
            PIN_Length = 7
        End If
        ' Left-pads with zeros to the required length, so an empty box becomes 000 or 0000000,
        ' while longer input is left as is. For example, 42 becomes 042 and 12345 becomes 0012345.
        Do While Temp_ID.Length < PIN_Length
            Temp_ID = "0" & Temp_ID
        Loop
        For Each ch As Char In Temp_ID
            If Not Char.IsDigit(ch) Then
                lbPort_Log.Items.Add("ERROR: ID has non-Numeric characters")
                Return False
            End If
        Next
        If PIN_Length = 3 Then
            ' Each enabled family row covers a block of consecutive IDs, with the start in column
            ' 6 and the count in column 5. A start of 100 with a count of 20 accepts IDs 100
            ' through 119.
            For i = 0 To 49
                If Families(i, 9) = "YES" Then
                    Dim iCapcodes As Integer = Families(i, 5)
                    Dim iStart As Integer = Families(i, 6)
                    Dim iEnd As Integer = iStart + iCapcodes - 1
                    For j = iStart To iEnd
                        If j = CInt(Temp_ID) Then
                            Return True
                        End If
                    Next
                End If
            Next
            ' An enabled group row matches only when its column 0 equals the ID exactly.
            For i = 0 To 9
                If Groups(i, 28) = "YES" Then
                    If CInt(Groups(i, 0)) = CInt(Temp_ID) Then
                        Return True
                    End If
                End If
            Next
            lbPort_Log.Items.Add("ERROR: Could not find pager ID in database.")
            Return False
        Else
            Dim Capcode As Long = CLng(Temp_ID)
            ' Accepts 9 through 2097143 except for the two eight-value blocks listed. For example,
            ' 0000008 is rejected as below 9, and 2007670 falls inside the first excluded block.
            If Capcode < 9 Or Capcode > 2097143 Or (Capcode >= 2007664 And Capcode <= 2007671) Or (Capcode >= 2045056 And Capcode <= 2045063) Then
                lbPort_Log.Items.Add("ERROR: Capcodes cannot be the following illegal Capcodes: 0 through 8," & vbCrLf &
                                     " 2007664 through 2007671, 2045056 through 2045063, or greater than 2097143")
                Return False
            Else
                Return True
            End If
        End If
    End Function

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        ' Saved messages load in stored order, so each list index matches its settings index.
        For Each Message As String In My.Settings.Test_Saved_Msgs
            lbSaved_Messages.Items.Add(Message)
        Next
        WindowList.Add(Me)
    End Sub

    Private Sub LbSaved_Messages_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        ' Selecting a saved message copies it into the edit box, ready to send or to replace.
        tbPager_Message.Text = lbSaved_Messages.SelectedItem
    End Sub
End Class
