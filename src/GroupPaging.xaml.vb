' Runs a WPF window whose grid holds ten paging-group columns, each with a reference, an Active
' toggle, a Group ID, fifteen Pager IDs, a Timer toggle and a timer-message picker. The shared
' Groups table holds the data. Column c of the grid maps to Groups(c - 1, ...), and each grid row
' maps to a fixed field: row 3 to field 0, rows 4 to 18 to fields 8 to 22, the Active toggle to
' field 1, the timer to field 6, the message number to field 7 and the reference to field 29.
' Window_Loaded builds every cell in code, and UpdatePagerGroups then copies the stored groups
' into the cells. Mouse, focus and text handlers write edits back into Groups, using the
' suppressTextBoxTextChanged flag around changes the code makes itself. CheckPagerGroupsDB checks
' the completed groups against the Families table before the window may hide.
Option Compare Text

Imports TAPDemo.Global_Variables
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Public Class GroupPaging
    ''' <summary>
    ''' Set to True just before the code changes a cell itself, so that CommonTextChangedHandler
    ''' does not store the change and TextBox_GotFocus keeps its highlight. Grid_MouseDown_Border,
    ''' the end of Grid_MouseDown_Active and Grid_MouseDown set it back to False.
    ''' </summary>
    Dim suppressTextBoxTextChanged As Boolean = False
    ''' <summary>
    ''' Set to True by the mouse handlers and by every edit that CommonTextChangedHandler stores.
    ''' The shown code never sets it back to False.
    ''' </summary>
    Dim bGrpEdited As Boolean = False
    ''' <summary>
    ''' Grid column of the cell most recently clicked or focused; 0 is the label column.
    ''' ClearCol_Click reads it to decide which column to reset, so a click or focus must come
    ''' before a clear.
    ''' </summary>
    Dim cCol As Integer = 0

    ''' <summary>
    ''' Handles a left click on a cell's Border. It makes the cell's input control visible and
    ''' enabled and gives it focus, but only in a group column whose Active flag is "1". The row and
    ''' column come from the attached Grid properties that Window_Loaded set on the Border.
    ''' </summary>
    Private Sub Grid_MouseDown_Border(sender As Object, e As MouseButtonEventArgs)
        Dim Row As Integer = Grid.GetRow(sender)
        Dim Col As Integer = Grid.GetColumn(sender)
        cCol = Col
        ' Column 0 holds only the row labels, so there is nothing to edit there.
        If Col = 0 Then Exit Sub
        ' Groups(Col - 1, 1) holds "1" only while the column is switched ON. An inactive column
        ' stays locked.
        If Groups(Col - 1, 1) <> "1" Then
            Exit Sub
        End If
        ' The timer-message picker in row 20 opens only while the Timer Active text in row 19 of
        ' the same column reads " ON ". With the timer OFF, the click is not marked handled.
        If Row = 20 Then
            Dim TimerMsg = CType(LogicalTreeHelper.FindLogicalNode(Grid, "CRow" & (Row - 1).ToString & "Col" & Col.ToString), TextBlock)
            If TimerMsg.Text = " ON " Then
                Dim cb = CType(LogicalTreeHelper.FindLogicalNode(Grid, "CRow" & Row.ToString & "Col" & Col.ToString), ComboBox)
                cb.IsEnabled = True
                cb.Visibility = Windows.Visibility.Visible
                cb.Focus()
                e.Handled = True
            End If
        Else
            ' Every other row, namely 1 and 3 to 18, holds a TextBox named "CRow<row>Col<col>".
            ' Rows 2 and 19 carry Grid_MouseDown_Active instead, so they never reach this branch.
            Dim txt = CType(LogicalTreeHelper.FindLogicalNode(Grid, "CRow" & Row.ToString & "Col" & Col.ToString), TextBox)
            txt.IsEnabled = True
            txt.Visibility = Windows.Visibility.Visible
            txt.Focus()
            e.Handled = True
            ' A click by the user ends any suppression, so the typing that follows is stored into
            ' Groups again.
            suppressTextBoxTextChanged = False
        End If
    End Sub

    ''' <summary>
    ''' Handles clicks on the two toggle rows, which are wired only to this method: row 2 switches
    ''' the whole column between ON and OFF, and row 19 switches the timer. It looks up every cell
    ''' of the clicked column by its generated name, flips the toggle text, background colours and
    ''' enabled state, and writes the matching flag into Groups.
    ''' </summary>
    Private Sub Grid_MouseDown_Active(sender As Object, e As MouseButtonEventArgs)
        ' The sender is the cell Border, so its parent is the grid that holds every cell. All the
        ' name lookups below search that grid.
        Dim grd As Grid = CType(sender.Parent, Grid)
        Dim Col As Integer = Grid.GetColumn(sender)
        cCol = Col
        Dim Row As Integer = Grid.GetRow(sender)
        Dim txt1 As TextBox = CType(LogicalTreeHelper.FindLogicalNode(grd, "CRow1Col" & Col.ToString),
                                    TextBox)      'Reference
        Dim b1 As Border = CType(LogicalTreeHelper.FindLogicalNode(grd, "Row1Col" & Col.ToString), Windows.Controls.Border)
        Dim b2 As Border = CType(LogicalTreeHelper.FindLogicalNode(grd, "Row2Col" & Col.ToString), Windows.Controls.Border)
        Dim txt2 As TextBlock = CType(LogicalTreeHelper.FindLogicalNode(grd, "CRow2Col" & Col.ToString), TextBlock)     'Active
        Dim txt3 As TextBox = CType(LogicalTreeHelper.FindLogicalNode(grd, "CRow3Col" & Col.ToString), TextBox)     'Group ID
        Dim b3 As Border = CType(LogicalTreeHelper.FindLogicalNode(grd, "Row3Col" & Col.ToString), Windows.Controls.Border)
        Dim txt4 As TextBox = CType(LogicalTreeHelper.FindLogicalNode(grd, "CRow4Col" & Col.ToString), TextBox)     'Pager ID 1
        Dim b4 As Border = CType(LogicalTreeHelper.FindLogicalNode(grd, "Row4Col" & Col.ToString), Windows.Controls.Border)
        Dim txt5 As TextBox = CType(LogicalTreeHelper.FindLogicalNode(grd, "CRow5Col" & Col.ToString), TextBox)     'Pager ID 2
        Dim b5 As Border = CType(LogicalTreeHelper.FindLogicalNode(grd, "Row5Col" & Col.ToString), Windows.Controls.Border)
        Dim txt6 As TextBox = CType(LogicalTreeHelper.FindLogicalNode(grd, "CRow6Col" & Col.ToString), TextBox)     'Pager ID 3
        Dim b6 As Border = CType(LogicalTreeHelper.FindLogicalNode(grd, "Row6Col" & Col.ToString), Windows.Controls.Border)
        Dim txt7 As TextBox = CType(LogicalTreeHelper.FindLogicalNode(grd, "CRow7Col" & Col.ToString), TextBox)     'Pager ID 4
        Dim b7 As Border = CType(LogicalTreeHelper.FindLogicalNode(grd, "Row7Col" & Col.ToString), Windows.Controls.Border)
        Dim txt8 As TextBox = CType(LogicalTreeHelper.FindLogicalNode(grd, "CRow8Col" & Col.ToString), TextBox)     'Pager ID 5
        Dim b8 As Border = CType(LogicalTreeHelper.FindLogicalNode(grd, "Row8Col" & Col.ToString), Windows.Controls.Border)
        Dim txt9 As TextBox = CType(LogicalTreeHelper.FindLogicalNode(grd, "CRow9Col" & Col.ToString), TextBox)     'Pager ID 6
        Dim b9 As Border = CType(LogicalTreeHelper.FindLogicalNode(grd, "Row9Col" & Col.ToString), Windows.Controls.Border)
        Dim txt10 As TextBox = CType(LogicalTreeHelper.FindLogicalNode(grd, "CRow10Col" & Col.ToString),
                                     TextBox)      'Pager ID 7
        Dim b10 As Border = CType(LogicalTreeHelper.FindLogicalNode(grd, "Row10Col" & Col.ToString),
                                  Windows.Controls.Border)
        Dim txt11 As TextBox = CType(LogicalTreeHelper.FindLogicalNode(grd, "CRow11Col" & Col.ToString),
                                     TextBox)      'Pager ID 8
        Dim b11 As Border = CType(LogicalTreeHelper.FindLogicalNode(grd, "Row11Col" & Col.ToString),
                                  Windows.Controls.Border)
        Dim txt12 As TextBox = CType(LogicalTreeHelper.FindLogicalNode(grd, "CRow12Col" & Col.ToString),
                                     TextBox)      'Pager ID 9
        Dim b12 As Border = CType(LogicalTreeHelper.FindLogicalNode(grd, "Row12Col" & Col.ToString),
                                  Windows.Controls.Border)
        Dim txt13 As TextBox = CType(LogicalTreeHelper.FindLogicalNode(grd, "CRow13Col" & Col.ToString),
                                     TextBox)      'Pager ID 10
        Dim b13 As Border = CType(LogicalTreeHelper.FindLogicalNode(grd, "Row13Col" & Col.ToString),
                                  Windows.Controls.Border)
        Dim txt14 As TextBox = CType(LogicalTreeHelper.FindLogicalNode(grd, "CRow14Col" & Col.ToString),
                                     TextBox)      'Pager ID 11
        Dim b14 As Border = CType(LogicalTreeHelper.FindLogicalNode(grd, "Row14Col" & Col.ToString),
                                  Windows.Controls.Border)
        Dim txt15 As TextBox = CType(LogicalTreeHelper.FindLogicalNode(grd, "CRow15Col" & Col.ToString),
                                     TextBox)      'Pager ID 12
        Dim b15 As Border = CType(LogicalTreeHelper.FindLogicalNode(grd, "Row15Col" & Col.ToString),
                                  Windows.Controls.Border)
        Dim txt16 As TextBox = CType(LogicalTreeHelper.FindLogicalNode(grd, "CRow16Col" & Col.ToString),
                                     TextBox)      'Pager ID 13
        Dim b16 As Border = CType(LogicalTreeHelper.FindLogicalNode(grd, "Row16Col" & Col.ToString),
                                  Windows.Controls.Border)
        Dim txt17 As TextBox = CType(LogicalTreeHelper.FindLogicalNode(grd, "CRow17Col" & Col.ToString),
                                     TextBox)      'Pager ID 14
        Dim b17 As Border = CType(LogicalTreeHelper.FindLogicalNode(grd, "Row17Col" & Col.ToString),
                                  Windows.Controls.Border)
        Dim txt18 As TextBox = CType(LogicalTreeHelper.FindLogicalNode(grd, "CRow18Col" & Col.ToString),
                                     TextBox)      'Pager ID 15
        Dim b18 As Border = CType(LogicalTreeHelper.FindLogicalNode(grd, "Row18Col" & Col.ToString),
                                  Windows.Controls.Border)
        Dim txt19 As TextBlock = CType(LogicalTreeHelper.FindLogicalNode(grd, "CRow19Col" & Col.ToString),
                                       TextBlock)    'Timer Active
        Dim b19 As Border = CType(LogicalTreeHelper.FindLogicalNode(grd, "Row19Col" & Col.ToString),
                                  Windows.Controls.Border)
        Dim combo20 As ComboBox = CType(LogicalTreeHelper.FindLogicalNode(grd, "CRow20Col" & Col.ToString), ComboBox)
        ' Any click on a toggle counts as an edit, even when the user cancels the dialog later.
        bGrpEdited = True
        ' Row 2 is the Active toggle. Any other row reaching this method is the Timer toggle in
        ' row 19, handled in the ElseIf below.
        If Row = 2 Then
            If txt2.Text = " ON " Then
                ' A column with neither a Group ID nor a first Pager ID cannot be left
                ' half-filled. Switching it OFF offers to reset it, and Cancel leaves it ON and
                ' unchanged.
                If txt4.Text = "" And txt3.Text = "" Then
                    Dim msgResult = MessageBox.Show("The current Column is incomplete." & vbCr & _
                                                    "Deactivating the Column will reset it." & vbCr & _
                                                    "Do you want to reset the Column?",
                        "Column incomplete", MessageBoxButton.OKCancel, MessageBoxImage.Warning)
                    If msgResult = Windows.MessageBoxResult.Cancel Then Exit Sub
                    ' ClearCol_Click resets the column held in cCol, which was set to this column
                    ' above. It blanks the cells and rewrites every Groups field of the column,
                    ' including field 1, so no OFF styling is needed after it.
                    ClearCol_Click(sender, e)
                    Exit Sub
                End If
                ' The two required fields are greyed first. The per-row blocks below grey them
                ' again in whichever form fits.
                b4.Background = System.Windows.Media.Brushes.DarkGray     'Greyout input fields
                b3.Background = System.Windows.Media.Brushes.DarkGray
                ' Field 1 = "0" marks the column inactive. Grid_MouseDown_Border and
                ' CommonTextChangedHandler both check this flag, so after this the column ignores
                ' edits.
                Groups(Col - 1, 1) = "0"
                ' The changes below are made by code, not typed, so the suppression flag keeps
                ' them out of Groups until the end of this method clears it.
                suppressTextBoxTextChanged = True
                txt2.Text = " OFF "
                txt2.Foreground = System.Windows.Media.Brushes.White
                b2.Background = System.Windows.Media.Brushes.Red       'Red Active field
                txt1.Background = System.Windows.Media.Brushes.White       'Background of top textbox
                b1.Background = System.Windows.Media.Brushes.DarkGray
                ' Every cell from Reference down to Pager ID 15 gets the same treatment. A filled
                ' box stays visible but greyed and disabled, so its value can still be read. An
                ' empty box is hidden and only its grey Border shows.
                If txt1.Text <> "" Then
                    txt1.Background = System.Windows.Media.Brushes.DarkGray
                    txt1.IsEnabled = False
                Else
                    txt1.Visibility = Windows.Visibility.Hidden
                    b1.Background = System.Windows.Media.Brushes.DarkGray
                End If
                If txt3.Text <> "" Then
                    txt3.Background = System.Windows.Media.Brushes.DarkGray
                    txt3.IsEnabled = False
                Else
                    txt3.Visibility = Windows.Visibility.Hidden
                    b3.Background = System.Windows.Media.Brushes.DarkGray
                End If
                If txt4.Text <> "" Then
                    txt4.Background = System.Windows.Media.Brushes.DarkGray
                    txt4.IsEnabled = False
                Else
                    txt4.Visibility = Windows.Visibility.Hidden
                    b4.Background = System.Windows.Media.Brushes.DarkGray
                End If
                If txt5.Text <> "" Then
                    txt5.Background = System.Windows.Media.Brushes.DarkGray
                    txt5.IsEnabled = False
                Else
                    txt5.Visibility = Windows.Visibility.Hidden
                    b5.Background = System.Windows.Media.Brushes.DarkGray
                End If
                If txt6.Text <> "" Then
                    txt6.Background = System.Windows.Media.Brushes.DarkGray
                    txt6.IsEnabled = False
                Else
                    txt6.Visibility = Windows.Visibility.Hidden
                    b6.Background = System.Windows.Media.Brushes.DarkGray
                End If
                If txt7.Text <> "" Then
                    txt7.Background = System.Windows.Media.Brushes.DarkGray
                    txt7.IsEnabled = False
                Else
                    txt7.Visibility = Windows.Visibility.Hidden
                    b7.Background = System.Windows.Media.Brushes.DarkGray
                End If
                If txt8.Text <> "" Then
                    txt8.Background = System.Windows.Media.Brushes.DarkGray
                    txt8.IsEnabled = False
                Else
                    txt8.Visibility = Windows.Visibility.Hidden
                    b8.Background = System.Windows.Media.Brushes.DarkGray
                End If
                If txt9.Text <> "" Then
                    txt9.Background = System.Windows.Media.Brushes.DarkGray
                    txt9.IsEnabled = False
                Else
                    txt9.Visibility = Windows.Visibility.Hidden
                    b9.Background = System.Windows.Media.Brushes.DarkGray
                End If
                If txt10.Text <> "" Then
                    txt10.Background = System.Windows.Media.Brushes.DarkGray
                    txt10.IsEnabled = False
                Else
                    txt10.Visibility = Windows.Visibility.Hidden
                    b10.Background = System.Windows.Media.Brushes.DarkGray
                End If
                If txt11.Text <> "" Then
                    txt11.Background = System.Windows.Media.Brushes.DarkGray
                    txt11.IsEnabled = False
                Else
                    txt11.Visibility = Windows.Visibility.Hidden
                    b11.Background = System.Windows.Media.Brushes.DarkGray
                End If
                If txt12.Text <> "" Then
                    txt12.Background = System.Windows.Media.Brushes.DarkGray
                    txt12.IsEnabled = False
                Else
                    txt12.Visibility = Windows.Visibility.Hidden
                    b12.Background = System.Windows.Media.Brushes.DarkGray
                End If
                If txt13.Text <> "" Then
                    txt13.Background = System.Windows.Media.Brushes.DarkGray
                    txt13.IsEnabled = False
                Else
                    txt13.Visibility = Windows.Visibility.Hidden
                    b13.Background = System.Windows.Media.Brushes.DarkGray
                End If
                If txt14.Text <> "" Then
                    txt14.Background = System.Windows.Media.Brushes.DarkGray
                    txt14.IsEnabled = False
                Else
                    txt14.Visibility = Windows.Visibility.Hidden
                    b14.Background = System.Windows.Media.Brushes.DarkGray
                End If
                If txt15.Text <> "" Then
                    txt15.Background = System.Windows.Media.Brushes.DarkGray
                    txt15.IsEnabled = False
                Else
                    txt15.Visibility = Windows.Visibility.Hidden
                    b15.Background = System.Windows.Media.Brushes.DarkGray
                End If
                If txt16.Text <> "" Then
                    txt16.Background = System.Windows.Media.Brushes.DarkGray
                    txt16.IsEnabled = False
                Else
                    txt16.Visibility = Windows.Visibility.Hidden
                    b16.Background = System.Windows.Media.Brushes.DarkGray
                End If
                If txt17.Text <> "" Then
                    txt17.Background = System.Windows.Media.Brushes.DarkGray
                    txt17.IsEnabled = False
                Else
                    txt17.Visibility = Windows.Visibility.Hidden
                    b17.Background = System.Windows.Media.Brushes.DarkGray
                End If
                If txt18.Text <> "" Then
                    txt18.Background = System.Windows.Media.Brushes.DarkGray
                    txt18.IsEnabled = False
                Else
                    txt18.Visibility = Windows.Visibility.Hidden
                    b18.Background = System.Windows.Media.Brushes.DarkGray
                End If
                ' In an inactive column the timer toggle and its picker stay locked whatever their
                ' state. The shade of grey still shows whether the timer was left ON (light grey)
                ' or OFF (grey).
                txt19.IsEnabled = False
                combo20.IsEnabled = False
                If txt19.Text = " OFF " Then
                    b19.Background = System.Windows.Media.Brushes.Gray
                Else
                    b19.Background = System.Windows.Media.Brushes.LightGray
                End If
            ElseIf txt2.Text = " OFF " Then
                ' Turning the column back ON. Field 1 = "1" opens the column to edits and to the
                ' checks in UpdatePagerGroups and CheckPagerGroupsDB.
                Groups(Col - 1, 1) = "1"
                suppressTextBoxTextChanged = True
                txt2.Text = " ON "
                txt2.Foreground = System.Windows.Media.Brushes.Black
                b2.Background = System.Windows.Media.Brushes.LightGreen   'Set Back to Active Color
                txt1.Background = System.Windows.Media.Brushes.White
                txt1.IsEnabled = True
                txt1.Visibility = Windows.Visibility.Visible
                ' Group ID and Pager ID 1 are both needed for a complete column. If one is empty,
                ' its Border turns magenta as a prompt, and TextBox_GotFocus turns a magenta box
                ' white again once it is focused.
                If txt3.Text <> "" Then
                    txt3.Background = System.Windows.Media.Brushes.White
                    txt3.IsEnabled = True
                Else
                    b3.Background = System.Windows.Media.Brushes.Magenta
                End If
                If txt4.Text <> "" Then
                    txt4.Background = System.Windows.Media.Brushes.White
                    txt4.IsEnabled = True
                Else
                    b4.Background = System.Windows.Media.Brushes.Magenta
                End If
                ' Pager IDs 2 to 15 are optional, so they are all enabled and shown whether or not
                ' they hold a value. Hidden empty boxes from the OFF state come back here.
                txt5.Background = System.Windows.Media.Brushes.White
                txt5.IsEnabled = True
                txt6.Background = System.Windows.Media.Brushes.White
                txt6.IsEnabled = True
                txt7.Background = System.Windows.Media.Brushes.White
                txt7.IsEnabled = True
                txt8.Background = System.Windows.Media.Brushes.White
                txt8.IsEnabled = True
                txt9.Background = System.Windows.Media.Brushes.White
                txt9.IsEnabled = True
                txt10.Background = System.Windows.Media.Brushes.White
                txt10.IsEnabled = True
                txt11.Background = System.Windows.Media.Brushes.White
                txt11.IsEnabled = True
                txt12.Background = System.Windows.Media.Brushes.White
                txt12.IsEnabled = True
                txt13.Background = System.Windows.Media.Brushes.White
                txt13.IsEnabled = True
                txt14.Background = System.Windows.Media.Brushes.White
                txt14.IsEnabled = True
                txt15.Background = System.Windows.Media.Brushes.White
                txt15.IsEnabled = True
                txt16.Background = System.Windows.Media.Brushes.White
                txt16.IsEnabled = True
                txt17.Background = System.Windows.Media.Brushes.White
                txt17.IsEnabled = True
                txt18.Background = System.Windows.Media.Brushes.White
                txt18.IsEnabled = True
                txt5.Visibility = Windows.Visibility.Visible
                txt6.Visibility = Windows.Visibility.Visible
                txt7.Visibility = Windows.Visibility.Visible
                txt8.Visibility = Windows.Visibility.Visible
                txt9.Visibility = Windows.Visibility.Visible
                txt10.Visibility = Windows.Visibility.Visible
                txt11.Visibility = Windows.Visibility.Visible
                txt12.Visibility = Windows.Visibility.Visible
                txt13.Visibility = Windows.Visibility.Visible
                txt14.Visibility = Windows.Visibility.Visible
                txt15.Visibility = Windows.Visibility.Visible
                txt16.Visibility = Windows.Visibility.Visible
                txt17.Visibility = Windows.Visibility.Visible
                txt18.Visibility = Windows.Visibility.Visible
                ' The timer picker in row 20 is shown again only if the timer was left ON.
                If txt19.Text = " OFF " Then
                    txt19.Foreground = System.Windows.Media.Brushes.White
                    b19.Background = System.Windows.Media.Brushes.Red
                    combo20.Visibility = Windows.Visibility.Hidden
                Else
                    txt19.Foreground = System.Windows.Media.Brushes.Black
                    b19.Background = System.Windows.Media.Brushes.LightGreen  'Set Back to Active Color
                    combo20.Visibility = Windows.Visibility.Visible
                    combo20.IsEnabled = True
                End If
            End If
        ElseIf txt2.Text = " ON " Then
            txt19.IsEnabled = True
            combo20.IsEnabled = True
            ' Field 6 holds the timer flag, "1" for ON and "0" for OFF. Turning the timer OFF
            ' needs no confirmation and also hides the message picker.
            If txt19.Text = " ON " Then
                Groups(Col - 1, 6) = "0"
                suppressTextBoxTextChanged = True
                txt19.Text = " OFF "             'Turn Timer OFF
                txt19.Foreground = System.Windows.Media.Brushes.White
                b19.Background = System.Windows.Media.Brushes.Red 'Make Background Red
                combo20.Visibility = Windows.Visibility.Hidden
            ElseIf txt19.Text = " OFF " Then
                ' Turning the timer ON needs confirmation. Only OK writes field 6 = "1" and shows
                ' the picker. The value already in field 7 is kept.
                Dim msgResult = MessageBox.Show("Timer Function Causes Automatic Paging Every 2 Minutes" & vbCrLf & _
                                              "Unless Host System Periodically Issues Timer Reset Command" & vbCrLf & vbCrLf & _
                                              "Are You Sure You Want to Enable Timer Mode?",
                                              "Periodic Paging Warming", _
                                              MessageBoxButton.OKCancel, MessageBoxImage.Warning)
                Select Case msgResult
                    Case Windows.MessageBoxResult.OK
                        Groups(Col - 1, 6) = "1"
                        suppressTextBoxTextChanged = True
                        txt19.Text = " ON "             'Turn Timer ON
                        txt19.Foreground = System.Windows.Media.Brushes.Black
                        b19.Background = System.Windows.Media.Brushes.LightGreen  'Set Back to Active Color
                        combo20.Visibility = Windows.Visibility.Visible
                    ' Cancel leaves the timer OFF and Groups unchanged.
                    Case Windows.MessageBoxResult.Cancel
                End Select
            End If
        End If
        ' Marking the click handled keeps it from bubbling up to Grid_MouseDown. The suppression
        ' is lifted here because all of the code's own changes are done.
        e.Handled = True
        suppressTextBoxTextChanged = False
    End Sub

    ''' <summary>
    ''' Records the column of the focused box in cCol for ClearCol_Click. It also turns a Cyan or
    ''' Magenta background (set by CheckPagerGroupsDB or by the reactivation prompt) back to White
    ''' once the user starts working in that cell.
    ''' </summary>
    Private Sub TextBox_GotFocus(sender As Object, e As EventArgs)
        Dim txt As TextBox = CType(sender, TextBox)
        Dim br As Brush = txt.Background
        Dim Col As Integer = Grid.GetColumn(txt.Parent)
        cCol = Col
        If suppressTextBoxTextChanged = False Then
            ' The comparison is by reference against the shared brushes. It matches only because
            ' both brushes were assigned from Brushes.Cyan and Brushes.Magenta.
            If br Is Brushes.Cyan Or br Is Brushes.Magenta Then
                txt.Background = Brushes.White
            End If
        End If
    End Sub

    ''' <summary>
    ''' Marks the grid as edited when the pointer enters the element this handler is attached to.
    ''' The label it creates is placed in grid column 1 but is never added to any panel.
    ''' </summary>
    Private Sub Grid_MouseEnter_Active_Border(sender As Object, e As MouseEventArgs)
        Dim SmallLabel As Label = New Label()
        SmallLabel.Content = "Newdynamiclabel"
        bGrpEdited = True
        Grid.SetColumn(SmallLabel, 1)      'Add newdynamiclabel to Grid
    End Sub

    ''' <summary>
    ''' Builds the whole cell grid in code and then fills it from Groups. It needs the window
    ''' Content to be a StackPanel whose first child is the target Grid, because the cast on the
    ''' next lines depends on that layout.
    ''' </summary>
    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        WindowList.Add(Me)

        ' The window sizes itself to the grid, which exists only after the loop below adds the
        ' cells.
        Me.SizeToContent = Windows.SizeToContent.WidthAndHeight
        Dim ThisGrid As Grid = CType(VisualTreeHelper.GetChild(CType(CType(sender, GroupPaging).Content, StackPanel), 0), Grid)
        ' Makes 20 rows by 11 columns. Row 0 is not used here. Column 0 holds the labels and
        ' columns 1 to 10 are the ten groups.
        For Row As Integer = 1 To 20
            For Col As Integer = 0 To 10
                ' The Border is named "Row<r>Col<c>" and its child "CRow<r>Col<c>". The other
                ' handlers rebuild these names to find cells, so both patterns must stay in step
                ' with every FindLogicalNode call in this class.
                Dim NewBorder As Border = New Border With {.Name = "Row" & Row.ToString & _
                                                          "Col" & Col.ToString}

                Dim newTextBox As TextBox = New TextBox With {.HorizontalAlignment = Windows.HorizontalAlignment.Stretch, _
                                      .VerticalAlignment = Windows.VerticalAlignment.Center, _
                                      .Name = "CRow" & Row.ToString & "Col" & Col.ToString, _
                                      .Text = "", .Visibility = Windows.Visibility.Visible, .Height = 23, _
                                      .VerticalContentAlignment = Windows.VerticalAlignment.Center}

                Dim newTextBlock As TextBlock = New TextBlock With {.HorizontalAlignment = Windows.HorizontalAlignment.Center, _
                                        .VerticalAlignment = Windows.VerticalAlignment.Center, _
                                        .Name = "CRow" & Row.ToString & "Col" & Col.ToString}

                ' A TextBox, a TextBlock and a ComboBox are made for every cell with the same
                ' name, but only one becomes the Border's child. Only the attached one is in the
                ' logical tree, so the name lookups find only that one.
                Dim combo_box As ComboBox = New ComboBox With {.VerticalAlignment = Windows.VerticalAlignment.Center, _
                                               .Visibility = Windows.Visibility.Visible, _
                                               .Name = "CRow" & Row.ToString & "Col" & Col.ToString}
                combo_box.Items.Add("None")
                combo_box.Items.Add("1")
                combo_box.Items.Add("2")
                combo_box.Items.Add("3")
                combo_box.Items.Add("4")
                combo_box.Items.Add("5")
                combo_box.Items.Add("6")
                combo_box.Items.Add("7")
                combo_box.Items.Add("8")
                combo_box.Items.Add("9")
                combo_box.Items.Add("10")
                combo_box.Items.Add("11")
                combo_box.Items.Add("12")
                combo_box.Items.Add("13")
                combo_box.Items.Add("14")
                combo_box.Items.Add("15")
                ' "None" is selected before the SelectionChanged handler is attached, so this
                ' first selection does not write field 7 of Groups.
                combo_box.SelectedItem = "None"
                AddHandler combo_box.SelectionChanged, AddressOf CommonSelectionChangedHandler

                ' Label column. Clicks here reach Grid_MouseDown_Border, which exits at once for
                ' column 0.
                If Col = 0 Then 'Border
                    NewBorder.Background = System.Windows.Media.Brushes.LightGray
                    Select Case Row
                        Case 1
                            newTextBlock.Text = " Reference "
                        Case 2
                            newTextBlock.Text = " Active "
                        Case 3
                            newTextBlock.Text = " Group ID "
                        Case 4
                            newTextBlock.Text = " Pager ID 1 "
                        Case 5
                            newTextBlock.Text = " Pager ID 2 "
                        Case 6
                            newTextBlock.Text = " Pager ID 3 "
                        Case 7
                            newTextBlock.Text = " Pager ID 4 "
                        Case 8
                            newTextBlock.Text = " Pager ID 5 "
                        Case 9
                            newTextBlock.Text = " Pager ID 6 "
                        Case 10
                            newTextBlock.Text = " Pager ID 7 "
                        Case 11
                            newTextBlock.Text = " Pager ID 8 "
                        Case 12
                            newTextBlock.Text = " Pager ID 9 "
                        Case 13
                            newTextBlock.Text = " Pager ID 10 "
                        Case 14
                            newTextBlock.Text = " Pager ID 11 "
                        Case 15
                            newTextBlock.Text = " Pager ID 12 "
                        Case 16
                            newTextBlock.Text = " Pager ID 13 "
                        Case 17
                            newTextBlock.Text = " Pager ID 14 "
                        Case 18
                            newTextBlock.Text = " Pager ID 15 "
                        Case 19
                            newTextBlock.Text = " Timer Active "
                        Case 20
                            newTextBlock.Text = " Timer Msg # "
                    End Select
                    ' The handler is attached to the Border, so a click anywhere in the cell, not
                    ' just on the text, is caught.
                    AddHandler NewBorder.MouseLeftButtonDown, AddressOf Grid_MouseDown_Border
                    NewBorder.Child = newTextBlock
                ElseIf Col >= 1 And Col <= 10 Then 'Groups
                    Select Case Row
                        Case 1
                            newTextBox.Text = ""
                            newTextBox.Visibility = Windows.Visibility.Visible
                            ' The Reference box accepts up to 20 characters. The ID boxes have no
                            ' MaxLength here, because CommonTextChangedHandler cuts their text to
                            ' four digits.
                            newTextBox.MaxLength = 20
                            NewBorder.Background = System.Windows.Media.Brushes.DarkGray
                            NewBorder.Child = newTextBox
                            AddHandler NewBorder.MouseLeftButtonDown, _
                                                 AddressOf Grid_MouseDown_Border
                            AddHandler newTextBox.GotFocus, AddressOf TextBox_GotFocus
                        Case 2    'Active
                            newTextBlock.Text = " OFF "
                            newTextBlock.Foreground = System.Windows.Media.Brushes.White
                            newTextBlock.Visibility = Windows.Visibility.Visible
                            NewBorder.Background = System.Windows.Media.Brushes.Red
                            NewBorder.Child = newTextBlock
                            AddHandler NewBorder.MouseLeftButtonDown, _
                                                AddressOf Grid_MouseDown_Active
                        ' Group ID (row 3) and Pager IDs 1 to 15 (rows 4 to 18) start empty on a
                        ' grey Border. UpdatePagerGroups fills them afterwards for stored groups.
                        Case 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 14, 15, 16, 17, 18
                            newTextBox.Text = ""
                            newTextBox.Visibility = Windows.Visibility.Visible
                            NewBorder.Background = System.Windows.Media.Brushes.DarkGray
                            NewBorder.Child = newTextBox
                            AddHandler NewBorder.MouseLeftButtonDown, _
                                                 AddressOf Grid_MouseDown_Border
                            AddHandler newTextBox.GotFocus, AddressOf TextBox_GotFocus
                        ' The timer toggle starts OFF on plain Gray, which sets it apart from the
                        ' red Active toggle above it.
                        Case 19 'Timer Active
                            newTextBlock.Text = " OFF "
                            newTextBlock.Foreground = System.Windows.Media.Brushes.White
                            newTextBlock.Visibility = Windows.Visibility.Visible
                            NewBorder.Background = System.Windows.Media.Brushes.Gray
                            NewBorder.Child = newTextBlock
                            AddHandler NewBorder.MouseLeftButtonDown, _
                                                AddressOf Grid_MouseDown_Active
                        ' The timer-message picker; its handler stores the choice in field 7.
                        Case 20 'Combobox with Timer Message Number
                            combo_box.Visibility = Windows.Visibility.Visible
                            NewBorder.Background = System.Windows.Media.Brushes.DarkGray
                            NewBorder.Child = combo_box
                            AddHandler NewBorder.MouseLeftButtonDown, _
                                                AddressOf Grid_MouseDown_Border
                    End Select
                End If
                ' The attached Row and Column properties set here are what the mouse handlers read
                ' back with Grid.GetRow and Grid.GetColumn.
                Grid.SetColumn(NewBorder, Col)
                Grid.SetRow(NewBorder, Row)
                ThisGrid.Children.Add(NewBorder)
            Next
        Next
        ' Runs only after every cell exists, because it looks the cells up by name.
        UpdatePagerGroups()
        Mouse.OverrideCursor = Cursors.Arrow
    End Sub

    ''' <summary>
    ''' Stores the chosen timer-message item ("None" or "1" to "15") as text in field 7 of the group
    ''' whose column number ends the ComboBox name.
    ''' </summary>
    Private Sub CommonSelectionChangedHandler(ByVal sender As Object, ByVal e As SelectionChangedEventArgs)
        Dim source As FrameworkElement = TryCast(e.Source, FrameworkElement)
        Dim cb As ComboBox = CType(source, ComboBox)
        ' Find out which element was sender based on its name.
        Dim elementName As String = source.Name
        ' Example: "CRow12Col3" gives column "3", which maps to group index 2 through the implicit
        ' string-to-number conversion in Groups(colsubstring - 1, ...).
        Dim colsubstring As String
        colsubstring = elementName.Substring(elementName.IndexOf("Col") + 3)    'Col number
        ' The item is stored as it appears in the list, so UpdatePagerGroups can select it again
        ' by the same string.
        Groups(colsubstring - 1, 7) = CStr(cb.SelectedItem)
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Writes a typed value into Groups. It finds the row and column from the source TextBox name,
    ''' keeps the ID fields to at most four digits, and marks the group complete (field 28 = "YES")
    ''' once it has both a Group ID and a Pager ID. It uses e.Source because the sender is the
    ''' container the event bubbled to, which SuppressTextBoxUpdate needs.
    ''' </summary>
    Private Sub CommonTextChangedHandler(ByVal sender As Object, ByVal e As TextChangedEventArgs)
        Dim source As FrameworkElement = TryCast(e.Source, FrameworkElement)
        Dim txt As TextBox = CType(source, TextBox)
        ' Find out which element was sender based on its name.
        Dim elementName As String = source.Name
        Dim namesubstring As String
        ' For "CRow12Col3", IndexOf("Col") is 6, so Substring(4, 2) gives row "12", and
        ' Substring(9) on the next line gives column "3".
        namesubstring = elementName.Substring(4, elementName.IndexOf("Col") - 4)      'Row number
        Dim colsubstring As String
        colsubstring = elementName.Substring(elementName.IndexOf("Col") + 3)    'Col number
        Dim bGrpIdComplete = False, bPgrIdComplete = False
        ' Edits count only in an active column. The background resets to White even while
        ' suppression is on.
        If Groups(colsubstring - 1, 1) = "1" Then
            txt.Background = System.Windows.Media.Brushes.White
            ' When the code itself changed the text, nothing is stored.
            If suppressTextBoxTextChanged = False Then
                bGrpEdited = True
                ' Outside the Reference row, numeric text longer than four characters and any
                ' non-numeric text are rewritten by SuppressTextBoxUpdate to at most four digits.
                If IsNumeric(txt.Text) = True Then
                    If Len(txt.Text) > 4 And namesubstring <> "1" Then
                        SuppressTextBoxUpdate(namesubstring, colsubstring, sender)
                    Else
                        ' Numeric text of at most four characters, or any numeric Reference, is
                        ' stored in the field for that row.
                        Select Case namesubstring
                            Case "1" ' Reference
                                Groups(colsubstring - 1, 29) = txt.Text
                            Case "3" ' Group ID
                                Groups(colsubstring - 1, 0) = txt.Text
                                bGrpIdComplete = True
                                ' The Group ID is complete by itself. A Pager ID is counted only
                                ' if the Pager ID 1 box in the next row already has text.
                                If CType(LogicalTreeHelper.FindLogicalNode(Grid, "CRow" + (Int(namesubstring) + 1).ToString & _
                                             "Col" + colsubstring), TextBox).Text <> "" Then
                                    bPgrIdComplete = True
                                End If
                            Case "4" ' Pager ID 1
                                Groups(colsubstring - 1, 8) = txt.Text
                                bPgrIdComplete = True
                                ' Each pager row checks the Group ID box in row 3 to decide whether
                                ' bGrpIdComplete is set.
                                If CType(LogicalTreeHelper.FindLogicalNode(Grid, "CRow" + (Int(namesubstring) - 1).ToString & _
                                             "Col" + colsubstring), TextBox).Text <> "" Then
                                    bGrpIdComplete = True
                                End If
                            Case "5" ' Pager ID 2
                                Groups(colsubstring - 1, 9) = txt.Text
                                bPgrIdComplete = True
                                If CType(LogicalTreeHelper.FindLogicalNode(Grid, "CRow3" & _
                                             "Col" + colsubstring), TextBox).Text <> "" Then
                                    bGrpIdComplete = True
                                End If
                            Case "6" ' Pager ID 3
                                Groups(colsubstring - 1, 10) = txt.Text
                                bPgrIdComplete = True
                                If CType(LogicalTreeHelper.FindLogicalNode(Grid, "CRow3" & _
                                             "Col" + colsubstring), TextBox).Text <> "" Then
                                    bGrpIdComplete = True
                                End If
                            Case "7" ' Pager ID 4
                                Groups(colsubstring - 1, 11) = txt.Text
                                bPgrIdComplete = True
                                If CType(LogicalTreeHelper.FindLogicalNode(Grid, "CRow3" & _
                                             "Col" + colsubstring), TextBox).Text <> "" Then
                                    bGrpIdComplete = True
                                End If
                            Case "8" ' Pager ID 5
                                Groups(colsubstring - 1, 12) = txt.Text
                                bPgrIdComplete = True
                                If CType(LogicalTreeHelper.FindLogicalNode(Grid, "CRow3" & _
                                             "Col" + colsubstring), TextBox).Text <> "" Then
                                    bGrpIdComplete = True
                                End If
                            Case "9" ' Pager ID 6
                                Groups(colsubstring - 1, 13) = txt.Text
                                bPgrIdComplete = True
                                If CType(LogicalTreeHelper.FindLogicalNode(Grid, "CRow3" & _
                                             "Col" + colsubstring), TextBox).Text <> "" Then
                                    bGrpIdComplete = True
                                End If
                            Case "10" ' Pager ID 7
                                Groups(colsubstring - 1, 14) = txt.Text
                                bPgrIdComplete = True
                                If CType(LogicalTreeHelper.FindLogicalNode(Grid, "CRow3" & _
                                             "Col" + colsubstring), TextBox).Text <> "" Then
                                    bGrpIdComplete = True
                                End If
                            Case "11" ' Pager ID 8
                                Groups(colsubstring - 1, 15) = txt.Text
                                bPgrIdComplete = True
                                If CType(LogicalTreeHelper.FindLogicalNode(Grid, "CRow3" & _
                                             "Col" + colsubstring), TextBox).Text <> "" Then
                                    bGrpIdComplete = True
                                End If
                            Case "12" ' Pager ID 9
                                Groups(colsubstring - 1, 16) = txt.Text
                                bPgrIdComplete = True
                                If CType(LogicalTreeHelper.FindLogicalNode(Grid, "CRow3" & _
                                             "Col" + colsubstring), TextBox).Text <> "" Then
                                    bGrpIdComplete = True
                                End If
                            Case "13" ' Pager ID 10
                                Groups(colsubstring - 1, 17) = txt.Text
                                bPgrIdComplete = True
                                If CType(LogicalTreeHelper.FindLogicalNode(Grid, "CRow3" & _
                                             "Col" + colsubstring), TextBox).Text <> "" Then
                                    bGrpIdComplete = True
                                End If
                            Case "14" ' Pager ID 11
                                Groups(colsubstring - 1, 18) = txt.Text
                                bPgrIdComplete = True
                                If CType(LogicalTreeHelper.FindLogicalNode(Grid, "CRow3" & _
                                             "Col" + colsubstring), TextBox).Text <> "" Then
                                    bGrpIdComplete = True
                                End If
                            Case "15" ' Pager ID 12
                                Groups(colsubstring - 1, 19) = txt.Text
                                bPgrIdComplete = True
                                If CType(LogicalTreeHelper.FindLogicalNode(Grid, "CRow3" & _
                                             "Col" + colsubstring), TextBox).Text <> "" Then
                                    bGrpIdComplete = True
                                End If
                            Case "16" ' Pager ID 13
                                Groups(colsubstring - 1, 20) = txt.Text
                                bPgrIdComplete = True
                                If CType(LogicalTreeHelper.FindLogicalNode(Grid, "CRow3" & _
                                             "Col" + colsubstring), TextBox).Text <> "" Then
                                    bGrpIdComplete = True
                                End If
                            Case "17" ' Pager ID 14
                                Groups(colsubstring - 1, 21) = txt.Text
                                bPgrIdComplete = True
                                If CType(LogicalTreeHelper.FindLogicalNode(Grid, "CRow3" & _
                                             "Col" + colsubstring), TextBox).Text <> "" Then
                                    bGrpIdComplete = True
                                End If
                            Case "18" ' Pager ID 15
                                Groups(colsubstring - 1, 22) = txt.Text
                                bPgrIdComplete = True
                                If CType(LogicalTreeHelper.FindLogicalNode(Grid, "CRow3" & _
                                             "Col" + colsubstring), TextBox).Text <> "" Then
                                    bGrpIdComplete = True
                                End If
                        End Select
                    End If
                ElseIf txt.Text = "" And namesubstring <> "1" Then
                    ' An emptied Group ID or Pager ID stores the "0000" empty marker. Rows 4 to 18
                    ' hold fields 8 to 22.
                    Groups(colsubstring - 1, If(namesubstring = "3", 0, CInt(namesubstring) + 4)) = "0000"
                ElseIf namesubstring <> "1" Then
                    SuppressTextBoxUpdate(namesubstring, colsubstring, sender)
                Else
                    Groups(colsubstring - 1, 29) = txt.Text
                End If
                If bGrpIdComplete And bPgrIdComplete Then   'Must have both Group ID and a corresponding Pager ID
                    Groups(colsubstring - 1, 28) = "YES"    'To enable the Column for the Paging Loop
                End If
            End If
        End If
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Rewrites the TextBox at the given row and column so that it keeps only its first four ASCII
    ''' digits (codes 48 to 57), in order. For example, "12a345" becomes "1234" and "abc" becomes
    ''' "".
    ''' </summary>
    Private Sub SuppressTextBoxUpdate(ByVal Row As String, ByVal Col As String, ByVal sender As Object)
        ' The sender must be the Grid that holds the cells, since it is cast to Grid and then
        ' searched for the named box.
        Dim grd As Grid = CType(sender, Grid)
        Dim txt As TextBox = CType(LogicalTreeHelper.FindLogicalNode(grd, "CRow" & Row & "Col" & Col), TextBox)
        Dim Result As String = ""
        Dim MaxLen As Integer = 4
        bGrpEdited = True
        For Each c As Char In txt.Text
            If Asc(c) >= 48 And Asc(c) <= 57 And Len(Result) < MaxLen Then
                Result += c.ToString
            End If
        Next
        ' Setting Text raises TextChanged again. The digit-only result is then numeric and at most
        ' four characters long, or empty, so CommonTextChangedHandler stores it on that second
        ' pass.
        txt.Text = Result
        If Len(txt.Text) > 0 Then
            txt.Select(Len(txt.Text - 1), 0)
        End If
    End Sub

    ''' <summary>
    ''' A click that reaches the grid itself ends any suppression of text storage and is not passed
    ''' further up.
    ''' </summary>
    Private Sub Grid_MouseDown(sender As Object, e As MouseButtonEventArgs)
        If suppressTextBoxTextChanged = True Then suppressTextBoxTextChanged = False
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Closing is always cancelled, so the window lives on to be shown again. If CheckPagerGroupsDB
    ''' finds a problem, the window stays open with the bad box highlighted; otherwise it is hidden.
    ''' </summary>
    Private Sub Window_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs)
        If CheckPagerGroupsDB() Then
            e.Cancel = True
        Else
            Dim win As Window = CType(sender, Window)
            ' Hiding instead of closing keeps this instance, with its built grid, usable for later
            ' showing.
            e.Cancel = True         'Cancel Closing the Window and Hiding the Window
            win.Visibility = Windows.Visibility.Hidden
            Me.Cursor = Cursors.Arrow
        End If
    End Sub

    ''' <summary>
    ''' The Return button hides the window only when every complete, active group passes the checks
    ''' in CheckPagerGroupsDB.
    ''' </summary>
    Private Sub Return_Click(sender As Object, e As RoutedEventArgs)
        If Not CheckPagerGroupsDB() Then Me.Hide()
    End Sub

    ''' <summary>
    ''' Copies the stored data of every group that is both complete (field 28 = "YES") and active
    ''' (field 1 = "1") into its grid column. Groups that fail either test keep the default cells
    ''' from Window_Loaded. The cursor shows Wait while it works.
    ''' </summary>
    Public Sub UpdatePagerGroups()
        Dim i, j As Integer
        Mouse.OverrideCursor = Cursors.Wait
        For i = 0 To 9
            If Groups(i, 28) = "YES" And Groups(i, 1) = "1" Then 'Group is complete and active
                ' "0000" is the empty marker, so an empty Group ID leaves its box blank instead of
                ' showing zeros.
                If Groups(i, 0) <> "0000" Then
                    Dim txt3 As TextBox = CType(LogicalTreeHelper.FindLogicalNode(Grid, "CRow3Col" & (i + 1).ToString), TextBox)
                    txt3.Text = Groups(i, 0)
                    txt3.Visibility = Windows.Visibility.Visible
                End If

                ' Fields 8 to 22 map to rows 4 to 18 as row = field - 4; for example, field 8 is
                ' Pager ID 1 in row 4.
                For j = 8 To 22
                    Dim txt As TextBox = CType(LogicalTreeHelper.FindLogicalNode(Grid, "CRow" & (j - 4).ToString & "Col" & (i + 1).ToString), TextBox)
                    txt.Visibility = Windows.Visibility.Visible
                    ' Empty Pager IDs are shown as blank boxes, but they are still made visible so
                    ' they can be typed into.
                    If Groups(i, j) <> "0000" Then
                        txt.Text = Groups(i, j)
                    End If
                Next j
                'Finally the Active, Timer, Timer #, and Reference Number.
                Dim txt1 As TextBox = CType(LogicalTreeHelper.FindLogicalNode(Grid, "CRow1Col" & (i + 1).ToString), TextBox)    'Reference
                Dim txt2 As TextBlock = CType(LogicalTreeHelper.FindLogicalNode(Grid, "CRow2Col" & (i + 1).ToString), TextBlock) 'Active
                Dim b2 As Border = CType(LogicalTreeHelper.FindLogicalNode(Grid, "Row2Col" & (i + 1).ToString), Windows.Controls.Border)
                Dim txt19 As TextBlock = CType(LogicalTreeHelper.FindLogicalNode(Grid, "CRow19Col" & (i + 1).ToString), TextBlock)   'Timer Active
                Dim b19 As Border = CType(LogicalTreeHelper.FindLogicalNode(Grid, "Row19Col" & (i + 1).ToString), Windows.Controls.Border)
                Dim combo20 As ComboBox = CType(LogicalTreeHelper.FindLogicalNode(Grid, "CRow20Col" & (i + 1).ToString), ComboBox)
                Dim b20 As Border = CType(LogicalTreeHelper.FindLogicalNode(Grid, "Row20Col" & (i + 1).ToString), Windows.Controls.Border)
                ' The Reference is copied only when field 29 has been set; Nothing leaves the box
                ' as built.
                If Not Groups(i, 29) Is Nothing Then
                    txt1.Text = Groups(i, 29)
                    txt1.Visibility = Windows.Visibility.Visible
                End If
                txt2.Text = " ON "
                txt2.Foreground = System.Windows.Media.Brushes.Black
                b2.Background = System.Windows.Media.Brushes.LightGreen
                ' Field 6 = "1" means the timer is ON. The stored message number is then selected
                ' in the picker, which fires CommonSelectionChangedHandler and writes the same
                ' value back to field 7.
                If Groups(i, 6) = "1" Then
                    txt19.Text = " ON "
                    txt19.Foreground = System.Windows.Media.Brushes.Black
                    b19.Background = System.Windows.Media.Brushes.LightGreen
                    combo20.IsEnabled = True
                    combo20.SelectedItem = Groups(i, 7)
                Else
                    txt19.Foreground = System.Windows.Media.Brushes.White
                    b19.Background = System.Windows.Media.Brushes.Red
                    b20.Background = System.Windows.Media.Brushes.DarkGray
                End If
            End If
        Next i
        ' Window_Loaded also restores the Arrow cursor after calling this method.
        Mouse.OverrideCursor = Cursors.Arrow
    End Sub

    ''' <summary>
    ''' Checks each complete, active group and returns True at the first problem, after a message
    ''' box and a Cyan highlight on the box at fault. It returns False when all groups pass. Only
    ''' families with field 9 = "YES" and field 0 = "1" count, and each covers IDs from field 6
    ''' upward, with field 5 giving how many.
    ''' </summary>
    Function CheckPagerGroupsDB()
        Dim index As Integer
        For index = 0 To 9
            If Groups(index, 28) = "YES" And Groups(index, 1) = "1" Then 'Group complete and Active
                ' IDs are compared as numbers, so "0110" and "110" are the same ID.
                Dim PagerGroup As Integer = CInt(Groups(index, 0))
                Dim isMatch As Boolean
                Dim famIndex As Integer
                For famIndex = 0 To 49
                    If Families(famIndex, 9) = "YES" And Families(famIndex, 0) = "1" Then   'Check if in a Pager Group
                        ' For example, a family starting at 100 with a count of 20 covers 100 to
                        ' 119, so a Group ID of 110 is rejected because it collides with that
                        ' family.
                        Dim SmallestId As Integer = CInt(Families(famIndex, 6))
                        Dim LargestId As Integer = SmallestId + CInt(Families(famIndex, 5)) - 1
                        If PagerGroup >= SmallestId And PagerGroup <= LargestId Then
                            '
                            ' Pager Group matches group ID
                            '
                            MsgBox("The Group ID: " + Groups(index, 0) + " is used by a Pager Family." + vbCrLf + _
                                   "Please select a different Group ID.", vbExclamation + vbOKOnly, "Bad Group ID")
                            ' The Cyan highlight stays until the user focuses the box, when
                            ' TextBox_GotFocus turns it White again.
                            CType(LogicalTreeHelper.FindLogicalNode(Grid, "CRow3Col" & (index + 1).ToString), TextBox).Background = Brushes.Cyan
                            Return True
                        End If
                    End If
                Next
                ' In the loop below, isMatch = True means the Pager ID was found in none of the
                ' counted families.
                isMatch = False
                Dim fieldIndex As Integer
                For fieldIndex = 8 To 22
                    ' A stored "0000" converts to 0, so empty Pager ID slots are skipped.
                    Dim PagerItem As Integer = CInt(Groups(index, fieldIndex))
                    If PagerItem <> 0 Then
                        '
                        ' Check if matches Group ID
                        '
                        If PagerItem = PagerGroup Then
                            MsgBox("The Group ID: " + Groups(index, 0) + " is used by a Pager ID" + vbCrLf + _
                                   "Please select a different Group ID.", vbExclamation + vbOKOnly, "Bad Group ID")
                            CType(LogicalTreeHelper.FindLogicalNode(Grid, "CRow3Col" & (index + 1).ToString), TextBox).Background = Brushes.Cyan
                            Return True
                        End If

                        '
                        ' Check if matches a Pager ID
                        '
                        For famIndex = 0 To 49
                            ' With families 100 to 119 and 200 to 204, Pager ID 205 is outside
                            ' both ranges, so isMatch ends True and the ID is rejected. Pager ID
                            ' 201 is inside the second range, so the loop exits with isMatch
                            ' False.
                            If Families(famIndex, 9) = "YES" And Families(famIndex, 0) = "1" Then   'Check if in a Pager Group
                                Dim SmallestId As Integer = CInt(Families(famIndex, 6))
                                Dim LargestId As Integer = SmallestId + CInt(Families(famIndex, 5)) - 1
                                If PagerItem >= SmallestId And PagerItem <= LargestId Then
                                    isMatch = False
                                    Exit For
                                Else
                                    isMatch = True
                                End If
                            End If
                        Next famIndex
                        ' The Pager ID lies outside every counted family's range, so its box (row
                        ' fieldIndex - 4) is highlighted and the check stops.
                        If isMatch = True Then
                            CType(LogicalTreeHelper.FindLogicalNode(Grid, "CRow" + (fieldIndex - 4).ToString() + "Col" + (index + 1).ToString), TextBox).Background = Brushes.Cyan
                            MsgBox("The Pager ID: " + Groups(index, fieldIndex) + " doesn't match any ID under Pager Families." + vbCrLf + _
                                   "Please select a different Pager ID.", vbExclamation + vbOKOnly, "Bad Pager ID")
                            Return True
                        End If
                    End If
                Next fieldIndex
            End If
        Next index
        ' Every complete, active group passed, so the caller may hide the window.
        Return False
    End Function

    ''' <summary>
    ''' Resets the column held in cCol: it empties and hides its boxes, sets both toggles back to
    ''' OFF, hides the picker at index 0 ("None"), and then rewrites every Groups field 0 to 29 for
    ''' that group. Grid_MouseDown_Active also calls it when the user agrees to reset an incomplete
    ''' column.
    ''' </summary>
    Private Sub ClearCol_Click(sender As Object, e As RoutedEventArgs)
        ' Column 0 is the label column, and 0 also means no group column has been clicked or
        ' focused yet.
        If cCol = 0 Then Exit Sub
        ' Counting goes to 29 so that the second Select can cover every Groups field. The first
        ' Select touches only the cells in rows 1 to 20.
        For row As Integer = 0 To 29
            Select Case row
                ' The text rows are hidden, not just emptied, and their Borders go back to the
                ' grey of Window_Loaded.
                Case 1, 3 To 18
                    Dim txt As TextBox = CType(LogicalTreeHelper.FindLogicalNode(Grid, "CRow" & row & "Col" & cCol), TextBox)
                    txt.Text = ""
                    txt.Visibility = Windows.Visibility.Hidden
                    CType(txt.Parent, Windows.Controls.Border).Background = Brushes.DarkGray
                Case 20
                    Dim cmb As ComboBox = CType(LogicalTreeHelper.FindLogicalNode(Grid, "CRow" & row & "Col" & cCol), ComboBox)
                    ' Index 0 is "None". The SelectionChanged handler this fires writes "None" to
                    ' field 7, but the second Select below then overwrites it with "0000".
                    cmb.SelectedIndex = 0
                    cmb.Visibility = Windows.Visibility.Hidden
                Case 2, 19
                    Dim txt As TextBlock = CType(LogicalTreeHelper.FindLogicalNode(Grid, "CRow" & row & "Col" & cCol), TextBlock)
                    Dim bdr As Windows.Controls.Border = CType(LogicalTreeHelper.FindLogicalNode(Grid, "Row" & row & "Col" & cCol), Windows.Controls.Border)
                    If row = 2 Then
                        bdr.Background = Brushes.Red
                    Else
                        bdr.Background = Brushes.Gray
                    End If
                    txt.Foreground = Brushes.White
                    txt.Text = " OFF "
                Case Else
            End Select
            ' The row number is used directly as the Groups field index here. Field 1 = "0" leaves
            ' the column inactive and field 28 = "NO" marks it incomplete, so UpdatePagerGroups
            ' and CheckPagerGroupsDB skip it.
            Select Case row
                Case 1
                    Groups(cCol - 1, row) = "0" ' Reference
                Case 2
                    Groups(cCol - 1, row) = "0" ' Active
                Case 3
                    Groups(cCol - 1, row) = "00" ' Group id
                Case 4
                    Groups(cCol - 1, row) = "0" ' Pager id 1
                Case 5
                    Groups(cCol - 1, row) = "00" ' Pager id 2
                Case 6
                    Groups(cCol - 1, row) = "0" ' Pager id 3
                Case 7
                    Groups(cCol - 1, row) = "00" ' Pager id 4
                Case 28
                    Groups(cCol - 1, row) = "NO" ' Pager group enable
                Case 29
                    Groups(cCol - 1, row) = "" ' Reference Number
                ' All remaining fields, including field 0 and fields 8 to 22, get the "0000" empty
                ' marker that UpdatePagerGroups and CheckPagerGroupsDB treat as blank.
                Case Else
                    Groups(cCol - 1, row) = "0000" ' Pager id 5 - 15, Timer msg number, group timer active
            End Select
        Next

    End Sub 'ClearCol_Click
End Class
