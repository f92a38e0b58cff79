' Backs the tuning window. Three buttons write a test command ending in a carriage return to
' Current_Port, opening the port first if it is closed. The gain control turns the number in
' tbGain into two settings: a coarse row index in Mod_AttenuationC and a remainder in tenths in
' Mod_AttenuationF. That conversion reads the 40-row Attenuation table, which LoadAttenuation must
' fill first. Closing only hides the window, and each activation enables the gain control only
' when iVersion is 9 or more.
Option Compare Text
Imports System.ComponentModel
Imports System.IO.Ports
Imports System.Windows
Imports System.Windows.Input

Partial Public Class Tune
    Dim TXstring As String = ""
    ''' <summary>
    ''' Rows 0 to 39 with two columns. Column 0 holds a level as text, ascending from -6.0 in steps
    ''' of 0.5 to -2.5, 1.0 to 1.5, 2.0 to 41.5 and 4.0 to 73.5. Column 1 holds the row index as
    ''' text.
    ''' </summary>
    Private ReadOnly Attenuation(,) As String = New String(39, 1) {}

    ''' <summary>
    ''' The three rate buttons differ only in the rate; each leaves the port open after writing.
    ''' </summary>
    Private Sub B512_Click(sender As Object, e As RoutedEventArgs)
        If Global_Variables.Current_Port IsNot Nothing Then
            TXstring = "TEST512" & Chr(13)
            If Global_Variables.Current_Port.IsOpen = False Then Global_Variables.Current_Port.Open()
            Global_Variables.Current_Port.Write(TXstring)
        Else
            MsgBox("No COM Port Detected")
        End If
    End Sub

    Private Sub B1200_Click(sender As Object, e As RoutedEventArgs)
        If Global_Variables.Current_Port IsNot Nothing Then
            TXstring = "TEST1200" & Chr(13)
            If Global_Variables.Current_Port.IsOpen = False Then Global_Variables.Current_Port.Open()
            Global_Variables.Current_Port.Write(TXstring)
        Else
            MsgBox("No COM Port Detected")
        End If
    End Sub

    Private Sub B2400_Click(sender As Object, e As RoutedEventArgs)
        If Global_Variables.Current_Port IsNot Nothing Then
            TXstring = "TEST2400" & Chr(13)
            If Global_Variables.Current_Port.IsOpen = False Then Global_Variables.Current_Port.Open()
            Global_Variables.Current_Port.Write(TXstring)
        Else
            MsgBox("No COM Port Detected")
        End If
    End Sub

    Sub LoadAttenuation()
        ' Each call adds this window to WindowList again.
        Global_Variables.WindowList.Add(Me)

        For i = 0 To 39

            Select Case i
                Case 0
                    Attenuation(i, 0) = CStr(CDec("-6.0"))
                Case 1
                    Attenuation(i, 0) = CStr(CDec("-5.5"))
                Case 2
                    Attenuation(i, 0) = CStr(CDec("-5.0"))
                Case 3
                    Attenuation(i, 0) = CStr(CDec("-4.5"))
                Case 4
                    Attenuation(i, 0) = CStr(CDec("-4.0"))
                Case 5
                    Attenuation(i, 0) = CStr(CDec("-3.5"))
                Case 6
                    Attenuation(i, 0) = CStr(CDec("-3.0"))
                Case 7
                    Attenuation(i, 0) = CStr(CDec("-2.5"))
                Case 8
                    Attenuation(i, 0) = CStr(CDec("-1.5"))
                Case 9
                    Attenuation(i, 0) = CStr(CDec("-0.5"))
                Case 10
                    Attenuation(i, 0) = CStr(CDec("0.5"))
                Case 11
                    Attenuation(i, 0) = CStr(CDec("1.5"))
                Case 12
                    Attenuation(i, 0) = CStr(CDec("3.5"))
                Case 13
                    Attenuation(i, 0) = CStr(CDec("5.5"))
                Case 14
                    Attenuation(i, 0) = CStr(CDec("7.5"))
                Case 15
                    Attenuation(i, 0) = CStr(CDec("9.5"))
                Case 16
                    Attenuation(i, 0) = CStr(CDec("11.5"))
                Case 17
                    Attenuation(i, 0) = CStr(CDec("13.5"))
                Case 18
                    Attenuation(i, 0) = CStr(CDec("15.5"))
                Case 19
                    Attenuation(i, 0) = CStr(CDec("17.5"))
                Case 20
                    Attenuation(i, 0) = CStr(CDec("19.5"))
                Case 21
                    Attenuation(i, 0) = CStr(CDec("21.5"))
                Case 22
                    Attenuation(i, 0) = CStr(CDec("23.5"))
                Case 23
                    Attenuation(i, 0) = CStr(CDec("25.5"))
                Case 24
                    Attenuation(i, 0) = CStr(CDec("27.5"))
                Case 25
                    Attenuation(i, 0) = CStr(CDec("29.5"))
                Case 26
                    Attenuation(i, 0) = CStr(CDec("31.5"))
                Case 27
                    Attenuation(i, 0) = CStr(CDec("33.5"))
                Case 28
                    Attenuation(i, 0) = CStr(CDec("35.5"))
                Case 29
                    Attenuation(i, 0) = CStr(CDec("37.5"))
                Case 30
                    Attenuation(i, 0) = CStr(CDec("39.5"))
                Case 31
                    Attenuation(i, 0) = CStr(CDec("41.5"))
                Case 32
                    Attenuation(i, 0) = CStr(CDec("45.5"))
                Case 33
                    Attenuation(i, 0) = CStr(CDec("49.5"))
                Case 34
                    Attenuation(i, 0) = CStr(CDec("53.5"))
                Case 35
                    Attenuation(i, 0) = CStr(CDec("57.5"))
                Case 36
                    Attenuation(i, 0) = CStr(CDec("61.5"))
                Case 37
                    Attenuation(i, 0) = CStr(CDec("65.5"))
                Case 38
                    Attenuation(i, 0) = CStr(CDec("69.5"))
                Case 39
                    Attenuation(i, 0) = CStr(CDec("73.5"))
            End Select

            Attenuation(i, 1) = CStr(i)

        Next

    End Sub

    Private Sub SGain_KeyUp(sender As Object, e As KeyEventArgs)
        Dim AttOld As String = ""
        Dim AttCloser As String = ""
        Dim AttFinal As String = ""
        Dim GainText As String
        Dim i As Integer

        ' Runs on the Key values from PageUp through Down, which cover paging, Home, End and the
        ' arrows, and on mouse release, which passes Nothing. tbGain must hold a number, or CDbl
        ' throws.
        If e Is Nothing OrElse (e.Key >= Key.PageUp And e.Key <= Key.Down) Then

            GainText = Format(CDbl(tbGain.Text), "#.#")

            ' Pads the bare forms Format can return, e.g. "" for zero to "0.0", "-.5" to "-0.5", ".5"
            ' to "0.5" and "3." to "3.0".
            If GainText = "." Or GainText = "" Then
                GainText = "0.0"
            ElseIf Strings.Left(GainText, 2) = "-." Then
                GainText = Mid(GainText, 2, Len(GainText) - 1)
                GainText = "-0" & GainText
            ElseIf Strings.Left(GainText, 1) = "." Then
                GainText = "0" & GainText
            ElseIf Right(GainText, 1) = "." Then
                GainText = GainText & "0"
            End If

            ' Walks the ascending levels to the last one not above the negated gain; AttFinal
            ' takes that row's index and AttCloser its level. For gain -10 the negated gain is 10,
            ' and row 15 (9.5) is the last such row because row 16 is 11.5, so AttFinal is 15.
            For i = 0 To 39

                If CDec(Attenuation(i, 0)) > CDec(-CDbl(GainText)) Then

                    AttFinal = AttOld

                    Exit For

                End If

                AttOld = Attenuation(i, 1)
                AttCloser = Attenuation(i, 0)

            Next

            ' When no level exceeds the negated gain, the loop runs to the end, so row 39 is used
            ' with AttCloser 73.5.
            If AttFinal = "" Then AttFinal = "39"

            ' The remainder past the chosen level, in tenths. For gain -10 and level 9.5, -(-10 +
            ' 9.5) × 10 = 5; for gain -80 and the top row, -(-80 + 73.5) × 10 = 65.
            Dim AttCalc As Decimal = Math.Round(-(CDec(GainText) + CDec(AttCloser)) * 10, 0)

            My.Settings.Mod_AttenuationF = CStr(AttCalc)
            My.Settings.Mod_AttenuationC = AttFinal

        End If
    End Sub

    Private Sub Window_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs)
        ' Hiding instead of closing keeps the instance alive, so MainWindow's Show_Window shows
        ' the same window again.
        e.Cancel = True
        Me.Hide()
    End Sub

    Private Sub SGain_PreviewMouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs)
        ' Passing Nothing skips the key filter in SGain_KeyUp, so a mouse release always
        ' recomputes.
        SGain_KeyUp(sender, Nothing)
    End Sub

    Private Sub Window_Activated(sender As Object, e As EventArgs)
        ' Rechecked on every activation, so the enabled state follows iVersion each time the
        ' window gains focus.
        If Global_Variables.iVersion < 9 Then
            sGain.IsEnabled = False
        Else
            sGain.IsEnabled = True
        End If
    End Sub
End Class
