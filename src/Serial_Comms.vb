' Builds outbound paging messages in several framings (a checksummed TAP block, bare lines,
' capcode-framed records and a PAGE/MESS/SEND exchange), writes them to Current_Port and turns the
' device's reply into a status sentence for the caller. Each send stores the text it wrote in
' TXstring and the raw reply in RXstring, so those fields reflect only the latest exchange.
' Replies are read synchronously, so a call blocks until the expected terminator arrives or the
' port's read settings end the read. GetVersion and GetPort parse identification text passed to
' them, and GetVersion also sets iVersion and bCOMP1Enh. Option Compare Text makes =, <>, Select
' Case and Right comparisons here case-insensitive.
Option Compare Text

Imports System.IO.Ports
Imports System.Threading
Imports System.Windows

Module Serial_Comms

    ''' <summary>
    ''' Frames PIN and Msg between STX and ETX with CRs, then appends a three-character checksum and
    ''' a CR; the result is a String despite the Object return type.
    ''' </summary>
    Public Function CreateTapMsg(ByVal PIN As String, ByVal Msg As String) As Object
        Dim TapMsg As String
        Dim LRC As Integer = 0
        Dim TmpInt As Integer
        Dim LRCLo As Integer
        Dim LRCMid As Integer
        Dim LRCHi As Integer
        Dim LRCSt As String

        TapMsg = Chr(2) + PIN + Chr(13) + Msg + Chr(13) + Chr(3)
        ' Sums the character codes of the whole frame, including STX, both CRs and ETX.
        For TmpByte As Integer = 1 To Len(TapMsg)
            TmpInt = Asc(Mid(TapMsg, TmpByte, 1))
            LRC = LRC + TmpInt
        Next
        ' Each step takes the lowest 4 bits of the sum and adds 48, giving a character from "0" to
        ' "?"; only the lower 12 bits of the sum are used. Example: sum 419 gives Lo 51 "3", then
        ' 26 gives Mid 58 ":", then 1 gives Hi 49 "1", so "1:3" is appended.
        LRCLo = 48 + LRC - Int(LRC / 16) * 16
        LRC = Int(LRC / 16)
        LRCMid = 48 + LRC - Int(LRC / 16) * 16
        LRC = Int(LRC / 16)
        LRCHi = 48 + LRC - Int(LRC / 16) * 16

        LRCSt = Chr(LRCHi) & Chr(LRCMid) & Chr(LRCLo)
        TapMsg = TapMsg + LRCSt + Chr(13)
        Return TapMsg
    End Function

    ''' <summary>
    ''' Because of Option Compare Text, "n81" also matches; any unlisted setting falls back to no
    ''' parity.
    ''' </summary>
    Function Check_COM_Parity(cParity As String) As Parity
        Select Case cParity
            Case "N81"
                Return Parity.None
            Case "O71"
                Return Parity.Odd
            Case "E71"
                Return Parity.Even
            Case Else
                Return Parity.None
        End Select
    End Function

    ''' <summary>
    ''' Does nothing on a closed port. After the fixed 500 ms wait it keeps whatever arrived in
    ''' RXstring, then drops anything still buffered so it cannot reach the next read.
    ''' </summary>
    Public Sub TX_Prgm()
        If Current_Port.IsOpen = True Then
            TXstring = "#PrgmMode#"
            RXstring = ""
            Current_Port.Write(TXstring)
            Thread.Sleep(500)
            RXstring = Current_Port.ReadExisting
            Current_Port.DiscardInBuffer()
        End If
    End Sub
    ''' <summary>
    ''' Expects exactly two reply lines; each ReadLine waits for the port's newline or its read
    ''' timeout.
    ''' </summary>
    Public Sub TX_ATI()
        TXstring = "ATI" & Chr(13) + Chr(13)
        Current_Port.Write(TXstring)
        RXstring = Current_Port.ReadLine
        RXstring += Current_Port.ReadLine
    End Sub
    ''' <summary>
    ''' The parameter shadows the module's RXstring, so only the passed text is parsed. Example:
    ''' "Encoder v9.20E" followed by CR yields "9.20E" and iVersion 9.2.
    ''' </summary>
    Public Function GetVersion(ByVal RXString) As String
        Dim iLast As Integer = 0
        Dim iFirst As Integer = 0
        Dim sVersion As String = ""
        iFirst = InStr(1, RXString, "Encoder", vbTextCompare)
        ' Starts 7 characters past "Encoder" so the search for "v" begins after that word.
        iFirst = InStr(iFirst + 7, RXString, "v", vbTextCompare)
        iLast = InStr(iFirst, RXString, vbCr, vbTextCompare)
        sVersion = Mid(RXString, iFirst + 1, iLast - iFirst - 1)
        ' Cuts the version at its first space, leaving only the number and any suffix letter.
        iLast = InStr(sVersion, " ", vbTextCompare)
        If iLast > 0 Then
            sVersion = Mid(sVersion, 1, iLast - 1)
        End If
        ' A trailing E, S or j (any case) is dropped before conversion, because CDbl cannot parse
        ' it.
        If InStr(sVersion, "E", vbTextCompare) > 0 Or InStr(sVersion, "S", vbTextCompare) > 0 Or InStr(sVersion, "j", vbTextCompare) > 0 Then
            iVersion = CDbl(sVersion.Substring(0, sVersion.Length - 1))
        Else
            iVersion = CDbl(sVersion)
        End If
        ' With an "E" suffix bCOMP1Enh keeps its previous value. Example: "9.14S" converts to 9.14
        ' and sets it True, while "9.13" sets it False.
        If Right(sVersion, 1) <> "E" Then
            If iVersion >= 9.14 Then
                bCOMP1Enh = True
            Else
                bCOMP1Enh = False
            End If
        End If
        GetVersion = sVersion
    End Function

    Public Function GetPort(ByVal RXString) As Integer
        Dim iFirst As Integer = 0
        Dim sSrvPort As String = ""
        ' Reads the single character five places after the start of "Port", as in "Port 2"; a
        ' missing or non-digit character yields 1.
        iFirst = InStr(1, RXString, "Port", vbTextCompare)
        sSrvPort = Mid(RXString, iFirst + 5, 1)
        If IsNumeric(sSrvPort) Then
            GetPort = CInt(sSrvPort)
        Else
            GetPort = 1
        End If
    End Function

    ''' <summary>
    ''' Reads up to three CR-terminated replies looking for ACK (delivered), RS (PIN rejected) or
    ''' NAK (checksum rejected), checked in that order, and returns the matching sentence.
    ''' </summary>
    Public Function OutTAP(ByVal ID As String, ByVal Msg As String)
        TXstring = CreateTapMsg(ID, Msg)
        Current_Port.Write(TXstring)
        RXstring = Current_Port.ReadTo(Chr(13))
        If (RXstring.Contains(Chr(6)) Or RXstring.Contains(Chr(30)) Or RXstring.Contains(Chr(21))) Then
            If RXstring.Contains(Chr(6)) Then
                OutTAP = "TAP message: " & Chr(34) & Msg & Chr(34) & " delivered & transmitted to: " + ID
            ElseIf RXstring.Contains(Chr(30)) Then
                OutTAP = "ERROR - PIN " + ID + " rejected by paging system: msg discarded."
            ElseIf RXstring.Contains(Chr(21)) Then
                OutTAP = "ERROR - Checksum rejected by paging system: discarding msg."
            Else
                OutTAP = "Edge Case: " + RXstring
            End If
        Else
            ' No status in the first reply, so a second CR-terminated reply is appended and
            ' checked the same way.
            RXstring = RXstring + Current_Port.ReadTo(Chr(13))
            If RXstring.Contains(Chr(6)) Then
                OutTAP = "TAP message: " & Chr(34) & Msg & Chr(34) & " delivered & transmitted to: " + ID
            ElseIf RXstring.Contains(Chr(30)) Then
                OutTAP = "ERROR - PIN " + ID + " rejected by paging system: msg discarded."
            ElseIf RXstring.Contains(Chr(21)) Then
                OutTAP = "ERROR - Checksum rejected by paging system: discarding msg."
            Else
                ' An "ID=" prompt causes the whole block to be sent again, and the resend's
                ' outcome is returned.
                If RXstring.Contains("ID=") Then
                    Return OutTAP(ID, Msg)
                ElseIf RXstring = "" Then
                    ' An empty reply gets one more read; if that also lacks a status byte, control
                    ' falls through to the bare "Edge Case" result.
                    RXstring = RXstring + Current_Port.ReadTo(Chr(13))
                    If RXstring.Contains(Chr(6)) Then
                        OutTAP = "TAP message: " & Chr(34) & Msg & Chr(34) & " delivered & transmitted to: " + ID
                        Exit Function
                    ElseIf RXstring.Contains(Chr(30)) Then
                        OutTAP = "ERROR - PIN " + ID + " rejected by paging system: msg discarded."
                        Exit Function
                    ElseIf RXstring.Contains(Chr(21)) Then
                        OutTAP = "ERROR - Checksum rejected by paging system: discarding msg."
                        Exit Function
                    End If
                Else
                    OutTAP = "Edge Case: " + RXstring
                    Exit Function
                End If
                OutTAP = "Edge Case"
            End If
        End If
    End Function


    ''' <summary>
    ''' Writes the message and a CR without reading any reply, so the returned sentence only
    ''' confirms the write.
    ''' </summary>
    Function OutCOMP1(ByVal OutMsg As String)
        Current_Port.Write(OutMsg + Chr(13))
        OutCOMP1 = "COMP1 message: " & Chr(34) & OutMsg & Chr(34) & " sent."
    End Function

    ''' <summary>
    ''' Consumes three reply lines; only an RS anywhere in them counts as rejection, and every other
    ''' reply is reported as delivered.
    ''' </summary>
    Public Function OutCOMP2(ByVal OutID As String, ByVal OutMsg As String)
        TXstring = OutID + Chr(13) & OutMsg & Chr(13)
        Current_Port.Write(TXstring)
        RXstring = Current_Port.ReadLine
        RXstring += Current_Port.ReadLine
        RXstring += Current_Port.ReadLine
        If RXstring.Contains(Chr(30)) Then
            OutCOMP2 = "ERROR - PIN " + OutID + " rejected by paging system: msg discarded."
        Else
            OutCOMP2 = "COMP2 message: " & Chr(34) & OutMsg & Chr(34) & " delivered and transmitted to: " + OutID
        End If
    End Function

    Public Function OutSCOPE(ByVal OutCC As String, ByVal OutMsg As String, ByVal OutFunc As Char, ByVal OutRate As Integer)
        Dim OutSt As Char
        ' Accepts the rate in baud or as its shorthand 5, 1 or 2 and maps it to the letter N, F or
        ' S.
        If OutRate = 512 Or OutRate = 5 Then
            OutSt = "N"
        ElseIf OutRate = 1200 Or OutRate = 1 Then
            OutSt = "F"
        ElseIf OutRate = 2400 Or OutRate = 2 Then
            OutSt = "S"
        End If
        ' Record layout is "A", rate letter, capcode, function character, text, CR.
        TXstring = "A" & OutSt & OutCC & OutFunc & OutMsg & Chr(13)
        Current_Port.Write(TXstring)
        RXstring = Current_Port.ReadTo(Chr(13) & Chr(10))
        ' String.Contains is case-sensitive regardless of Option Compare Text, so only "Error" is
        ' detected; the device's own reply, trimmed, is returned.
        If RXstring.Contains("Error") Then
            OutSCOPE = RXstring.TrimEnd
        Else
            OutSCOPE = "SCOPE message: " & Chr(34) & OutMsg & Chr(34) & " delivered and transmitted to: " + OutCC
        End If
    End Function

    ''' <summary>
    ''' Unlike OutSCOPE, only 512, 1200 and 2400 are mapped here, to the digits 5, 1 and 2.
    ''' </summary>
    Public Function OutWW(ByVal OutCC As String, ByVal OutMsg As String, ByVal OutRate As Integer)
        Dim OutSt As Char
        If OutRate = 512 Then
            OutSt = "5"
        ElseIf OutRate = 1200 Then
            OutSt = "1"
        ElseIf OutRate = 2400 Then
            OutSt = "2"
        End If
        ' Frame is SOH, "A", rate digit, capcode, STX, text, ETX, EOT, CRLF.
        TXstring = Chr(1) & "A" & OutSt & OutCC & Chr(2) & OutMsg & Chr(3) & Chr(4) & Chr(13) & Chr(10)
        Current_Port.Write(TXstring)
        RXstring = Current_Port.ReadLine
        ' A NAK followed by a two-digit code from 01 to 08 selects a specific message; any other
        ' NAK is reported as unknown.
        If RXstring.Contains(Chr(21)) Then
            If RXstring.Contains(Chr(21) & "01") Then
                OutWW = "ERROR: unknown message type - message discarded"
            ElseIf RXstring.Contains(Chr(21) & "02") Then
                OutWW = "ERROR: invalid data rate - message discarded"
            ElseIf RXstring.Contains(Chr(21) & "03") Then
                OutWW = "ERROR: invalid capcode " + OutCC + " - message discarded"
            ElseIf RXstring.Contains(Chr(21) & "04") Then
                OutWW = "ERROR: input buffer overflow - message discarded"
            ElseIf RXstring.Contains(Chr(21) & "05") Then
                OutWW = "ERROR: paging buffer overflow - message discarded"
            ElseIf RXstring.Contains(Chr(21) & "06") Then
                OutWW = "ERROR: invalid status/setup command. - message discarded"
            ElseIf RXstring.Contains(Chr(21) & "07") Then
                OutWW = "ERROR: EEPROM write error - message discarded"
            ElseIf RXstring.Contains(Chr(21) & "08") Then
                OutWW = "ERROR: invalid command format - message discarded"
            Else
                OutWW = "UNKNOWN ERROR - message discarded"
            End If
        Else
            OutWW = "WW message: " & Chr(34) & OutMsg & Chr(34) & " delivered and transmitted to: " + OutCC
        End If
    End Function

    ''' <summary>
    ''' Runs PAGE, MESS and SEND in order, and each step proceeds only when its reply line contains
    ''' "250".
    ''' </summary>
    Public Function OutSNPP(ByVal OutID As String, ByVal OutMsg As String)
        TXstring = "PAGE " + OutID & Chr(13) & Chr(10)
        Current_Port.Write(TXstring)
        RXstring = Current_Port.ReadLine()
        If RXstring.Contains("250") Then
            TXstring = "MESS " + OutMsg & Chr(13) & Chr(10)
            Current_Port.Write(TXstring)
            RXstring = Current_Port.ReadLine
            If RXstring.Contains("250") Then
                TXstring = "SEND" & Chr(13) & Chr(10)
                Current_Port.Write(TXstring)
                RXstring = Current_Port.ReadLine
                If RXstring.Contains("250") Then
                    OutSNPP = "SNPP message: " & Chr(34) & OutMsg & Chr(34) & " delivered and transmitted to: " + OutID
                Else
                    OutSNPP = "UNKNOWN ERROR - message discarded"
                End If
            Else
                OutSNPP = "UNKNOWN ERROR - message discarded"
            End If
        ElseIf RXstring.Contains("Error, Inv") Then
            OutSNPP = "ERROR - pager ID " + OutID + " rejected by paging system - message discarded"
        ElseIf RXstring.Contains("04") Or RXstring.Contains("05") Then
            OutSNPP = "ERROR - paging system buffer overflow detected- message discarded"
        ElseIf RXstring.Contains("08") Then
            OutSNPP = "ERROR - message formatting error, discarding message"
        Else
            OutSNPP = "UNKNOWN ERROR - message discarded"
        End If
    End Function


    Private Beta As Integer
    Private Omega As Integer
    ''' <summary>
    ''' TXstring and RXstring hold the last text written and read; each exchange overwrites them.
    ''' </summary>
    Public TXstring As String
    Public RXstring As String
    Public Property Ret As MessageBoxResult
    Private SubStr As List(Of String) = Nothing
    Public RowCount As Double = 0
    Private Alpha As Integer = 0
    Private Gamma As Integer = 0
    Private Delta As Integer = 0

End Module
