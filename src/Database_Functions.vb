''' <summary>
''' Builds the encoder's configuration database from the saved settings, and the default pager
''' families and groups.
''' </summary>
Module Database_Functions

    ''' <summary>
    ''' Family 0 is on and complete for pager IDs 1 to 999. The other 49 families are off.
    ''' </summary>
    Public Function Default_Families() As String(,)
        ' Both bounds are upper bounds, so this holds 50 families by 10 fields. Every element is
        ' Nothing until the loops below fill it.
        Dim Fams(49, 9) As String
        For family As Integer = 0 To 49
            For field As Integer = 0 To 8
                Fams(family, field) = "0"
            Next
            ' Field 9 takes "NO" rather than numeric text like fields 0 to 8, so every family
            ' starts off until the lines below switch family 0.
            Fams(family, 9) = "NO"
        Next
        ' Only fields 0, 5, 6 and 9 of family 0 are overridden. Its other six fields keep the "0"
        ' written by the loop.
        Fams(0, 0) = "1"
        Fams(0, 5) = "999"
        Fams(0, 6) = "1"
        Fams(0, 9) = "YES"
        Return Fams
    End Function

    ''' <summary>
    ''' Every group holds what GroupPaging.ClearCol_Click writes when it clears a column, so each
    ''' group starts off.
    ''' </summary>
    Public Function Default_Groups() As String(,)
        ' The upper bounds 9 and 29 give 10 groups of 30 fields each.
        Dim Grps(9, 29) As String
        For group As Integer = 0 To 9
            For field As Integer = 0 To 29
                ' Each field's text is chosen by its index. Fields 1, 2, 4 and 6 get one digit,
                ' and 3, 5 and 7 get two. Field 28 gets "NO" and field 29 is left as empty text.
                ' The other 21 fields (0 and 8 to 27) get "0000".
                Select Case field
                    Case 1, 2, 4, 6
                        Grps(group, field) = "0"
                    Case 3, 5, 7
                        Grps(group, field) = "00"
                    Case 28
                        Grps(group, field) = "NO"
                    Case 29
                        Grps(group, field) = ""
                    Case Else
                        Grps(group, field) = "0000"
                End Select
            Next
        Next
        ' A new array is built on each call, so a caller that edits the result does not change the
        ' next call's defaults.
        Return Grps
    End Function

    ''' <summary>
    ''' NET_NETSTAT stays Nothing.
    ''' </summary>
    Public Function Convert_To_Database() As Database_Cfg
        ' My.Settings is read once into Saved, so every property below comes from the settings as
        ' they stand at this call.
        Dim Saved As My.MySettings = My.Settings
        ' Pgr_Families and Pgr_Groups take whatever the module-level Families and Groups hold when
        ' this runs, not anything from My.Settings.
        Return New Database_Cfg With {
            .SID = Saved.Call_Sign, .MAXBATCH = Saved.Max_Messages, .DUTYCYCLE = Saved.Duty_Cycle,
            .IGNORERFCD = Saved.Carrier_Ignore_Signal, .INVERTRFCD = Saved.Carrier_Polarity, .INVERTDATA = Saved.Data_Polarity,
            .CAPBY8 = Saved.Increment_Capcodes,
            .SERIAL1_FLOW = Saved.S1_Flow_Control, .SERIAL1_PPHRESET = Saved.S1_Port_Reset, .SERIAL1_PROTOCOL = Saved.S1_Protocol,
            .SERIAL1_VERBOSE = Saved.S1_Verbose, .SERIAL1_DATABITS = Saved.S1_Data_Bits, .SERIAL1_BAUD = Saved.S1_Baud_Rate,
            .SERIAL1_C1DLF = Saved.S1_Discard_Chars, .SERIAL1_C1DEM = Saved.S1_Discard_Msgs, .SERIAL1_IDASCAP = Saved.S1_IDasCap,
            .SERIAL2_FLOW = Saved.S2_Flow_Control, .SERIAL2_PPHRESET = Saved.S2_Port_Reset, .SERIAL2_PROTOCOL = Saved.S2_Protocol,
            .SERIAL2_VERBOSE = Saved.S2_Verbose, .SERIAL2_DATABITS = Saved.S2_Data_Bits, .SERIAL2_BAUD = Saved.S2_Baud_Rate,
            .SERIAL2_C1DLF = Saved.S2_Discard_Chars, .SERIAL2_C1DEM = Saved.S2_Discard_Msgs, .SERIAL2_IDASCAP = Saved.S2_IDasCap,
            .MODATTENC = Saved.Mod_AttenuationC, .MODATTENF = Saved.Mod_AttenuationF,
            .NET_STATICIP = Saved.IP_Address, .NET_GATEWAYIP = Saved.Default_Gateway, .NET_PRIDNSIP = Saved.Primary_DNS,
            .NET_SECDNSIP = Saved.Secondary_DNS, .NET_MAC = Saved.MAC, .NET_MASK = Saved.Subnet_Mask, .NET_DHCP = Saved.Uses_DHCP,
            .NET_HOSTNAME = Saved.Host_Name, .NET_PPHRESET = Saved.IP_Paging_Reset,
            .NET_1_PROTOCOL = Saved.IP1_Protocol, .NET_1_PORT = Saved.IP1_Port, .NET_1_IDASCAP = Saved.IP1_IDasCap, .NET_1_VERBOSE = Saved.IP1_Verbose,
            .NET_2_PROTOCOL = Saved.IP2_Protocol, .NET_2_PORT = Saved.IP2_Port, .NET_2_IDASCAP = Saved.IP2_IDasCap, .NET_2_VERBOSE = Saved.IP2_Verbose,
            .Notes = Saved.Config_Notes, .Pgr_Families = Families, .Pgr_Groups = Groups
        }
    End Function

    ''' <summary>
    ''' The encoder's settable configuration keywords: the Database_Cfg properties in their declared
    ''' order, less the read-only NET_MAC and NET_NETSTAT and the Notes and pager tables.
    ''' </summary>
    Public Sub Config_Commands()
        ' Replaces CfgCommands with 43 keywords. Each property set in Convert_To_Database appears
        ' exactly once, except NET_MAC, Notes and the two pager tables. The order differs from the
        ' initializer above: NET_1 and NET_2 keywords alternate, and SERIAL2 with the discard and
        ' IDASCAP keywords come last.
        CfgCommands = {"SID", "MAXBATCH", "DUTYCYCLE", "IGNORERFCD", "INVERTRFCD", "INVERTDATA", "CAPBY8",
            "SERIAL1_FLOW", "SERIAL1_PPHRESET", "SERIAL1_PROTOCOL", "SERIAL1_VERBOSE", "SERIAL1_DATABITS", "SERIAL1_BAUD",
            "MODATTENC", "MODATTENF", "NET_STATICIP", "NET_GATEWAYIP", "NET_PRIDNSIP", "NET_SECDNSIP", "NET_MASK",
            "NET_DHCP", "NET_HOSTNAME", "NET_PPHRESET", "NET_1_PROTOCOL", "NET_2_PROTOCOL", "NET_1_PORT", "NET_2_PORT",
            "NET_1_IDASCAP", "NET_2_IDASCAP", "NET_1_VERBOSE", "NET_2_VERBOSE",
            "SERIAL2_FLOW", "SERIAL2_PPHRESET", "SERIAL2_PROTOCOL", "SERIAL2_VERBOSE", "SERIAL2_DATABITS", "SERIAL2_BAUD",
            "SERIAL1_C1DLF", "SERIAL1_C1DEM", "SERIAL2_C1DLF", "SERIAL2_C1DEM", "SERIAL1_IDASCAP", "SERIAL2_IDASCAP"}
    End Sub
End Module
