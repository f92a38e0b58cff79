Option Strict On
Option Explicit On


Namespace My
    
    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "17.9.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase
        
        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()),MySettings)
        
#Region "My.Settings Auto-Save Functionality"
#If _MyType = "WindowsForms" Then
    Private Shared addedHandler As Boolean

    Private Shared addedHandlerLockObject As New Object

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Shared Sub AutoSaveSettings(sender As Global.System.Object, e As Global.System.EventArgs)
        If My.Application.SaveMySettingsOnExit Then
            My.Settings.Save()
        End If
    End Sub
#End If
#End Region
        
        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                
#If _MyType = "WindowsForms" Then
               If Not addedHandler Then
                    SyncLock addedHandlerLockObject
                        If Not addedHandler Then
                            AddHandler My.Application.Shutdown, AddressOf AutoSaveSettings
                            addedHandler = True
                        End If
                    End SyncLock
                End If
#End If
                Return defaultInstance
            End Get
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("Default")>  _
        Public Property Host_Name() As String
            Get
                Return CType(Me("Host_Name"),String)
            End Get
            Set
                Me("Host_Name") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property Uses_DHCP() As Boolean
            Get
                Return CType(Me("Uses_DHCP"),Boolean)
            End Get
            Set
                Me("Uses_DHCP") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("192.168.1.2")>  _
        Public Property IP_Address() As String
            Get
                Return CType(Me("IP_Address"),String)
            End Get
            Set
                Me("IP_Address") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("255.255.255.0")>  _
        Public Property Subnet_Mask() As String
            Get
                Return CType(Me("Subnet_Mask"),String)
            End Get
            Set
                Me("Subnet_Mask") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("192.168.1.1")>  _
        Public Property Primary_DNS() As String
            Get
                Return CType(Me("Primary_DNS"),String)
            End Get
            Set
                Me("Primary_DNS") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("8.8.8.8")>  _
        Public Property Secondary_DNS() As String
            Get
                Return CType(Me("Secondary_DNS"),String)
            End Get
            Set
                Me("Secondary_DNS") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("192.168.1.1")>  _
        Public Property Default_Gateway() As String
            Get
                Return CType(Me("Default_Gateway"),String)
            End Get
            Set
                Me("Default_Gateway") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("TAP")>  _
        Public Property S1_Protocol() As String
            Get
                Return CType(Me("S1_Protocol"),String)
            End Get
            Set
                Me("S1_Protocol") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("TAP")>  _
        Public Property S2_Protocol() As String
            Get
                Return CType(Me("S2_Protocol"),String)
            End Get
            Set
                Me("S2_Protocol") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("TAP")>  _
        Public Property IP1_Protocol() As String
            Get
                Return CType(Me("IP1_Protocol"),String)
            End Get
            Set
                Me("IP1_Protocol") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("TAP")>  _
        Public Property IP2_Protocol() As String
            Get
                Return CType(Me("IP2_Protocol"),String)
            End Get
            Set
                Me("IP2_Protocol") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property S1_Verbose() As Boolean
            Get
                Return CType(Me("S1_Verbose"),Boolean)
            End Get
            Set
                Me("S1_Verbose") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property S2_Verbose() As Boolean
            Get
                Return CType(Me("S2_Verbose"),Boolean)
            End Get
            Set
                Me("S2_Verbose") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property IP1_Verbose() As Boolean
            Get
                Return CType(Me("IP1_Verbose"),Boolean)
            End Get
            Set
                Me("IP1_Verbose") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property IP2_Verbose() As Boolean
            Get
                Return CType(Me("IP2_Verbose"),Boolean)
            End Get
            Set
                Me("IP2_Verbose") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("9600")>  _
        Public Property S1_Baud_Rate() As String
            Get
                Return CType(Me("S1_Baud_Rate"),String)
            End Get
            Set
                Me("S1_Baud_Rate") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("N81")>  _
        Public Property S1_Data_Bits() As String
            Get
                Return CType(Me("S1_Data_Bits"),String)
            End Get
            Set
                Me("S1_Data_Bits") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("9600")>  _
        Public Property S2_Baud_Rate() As String
            Get
                Return CType(Me("S2_Baud_Rate"),String)
            End Get
            Set
                Me("S2_Baud_Rate") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("N81")>  _
        Public Property S2_Data_Bits() As String
            Get
                Return CType(Me("S2_Data_Bits"),String)
            End Get
            Set
                Me("S2_Data_Bits") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property IP1_IDasCap() As Boolean
            Get
                Return CType(Me("IP1_IDasCap"),Boolean)
            End Get
            Set
                Me("IP1_IDasCap") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property IP2_IDasCap() As Boolean
            Get
                Return CType(Me("IP2_IDasCap"),Boolean)
            End Get
            Set
                Me("IP2_IDasCap") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("3101")>  _
        Public Property IP1_Port() As String
            Get
                Return CType(Me("IP1_Port"),String)
            End Get
            Set
                Me("IP1_Port") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("3102")>  _
        Public Property IP2_Port() As String
            Get
                Return CType(Me("IP2_Port"),String)
            End Get
            Set
                Me("IP2_Port") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property IP_Paging_Reset() As Boolean
            Get
                Return CType(Me("IP_Paging_Reset"),Boolean)
            End Get
            Set
                Me("IP_Paging_Reset") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property Config_Notes() As String
            Get
                Return CType(Me("Config_Notes"),String)
            End Get
            Set
                Me("Config_Notes") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property Encoder_Type() As String
            Get
                Return CType(Me("Encoder_Type"),String)
            End Get
            Set
                Me("Encoder_Type") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property Carrier_Polarity() As Boolean
            Get
                Return CType(Me("Carrier_Polarity"),Boolean)
            End Get
            Set
                Me("Carrier_Polarity") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property Data_Polarity() As Boolean
            Get
                Return CType(Me("Data_Polarity"),Boolean)
            End Get
            Set
                Me("Data_Polarity") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("50")>  _
        Public Property Duty_Cycle() As String
            Get
                Return CType(Me("Duty_Cycle"),String)
            End Get
            Set
                Me("Duty_Cycle") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("10")>  _
        Public Property Max_Messages() As String
            Get
                Return CType(Me("Max_Messages"),String)
            End Get
            Set
                Me("Max_Messages") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property Call_Sign() As String
            Get
                Return CType(Me("Call_Sign"),String)
            End Get
            Set
                Me("Call_Sign") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property Carrier_Ignore_Signal() As Boolean
            Get
                Return CType(Me("Carrier_Ignore_Signal"),Boolean)
            End Get
            Set
                Me("Carrier_Ignore_Signal") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property Increment_Capcodes() As Boolean
            Get
                Return CType(Me("Increment_Capcodes"),Boolean)
            End Get
            Set
                Me("Increment_Capcodes") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property S1_Port_Reset() As Boolean
            Get
                Return CType(Me("S1_Port_Reset"),Boolean)
            End Get
            Set
                Me("S1_Port_Reset") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property S1_IDasCap() As Boolean
            Get
                Return CType(Me("S1_IDasCap"),Boolean)
            End Get
            Set
                Me("S1_IDasCap") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property S1_Discard_Chars() As Boolean
            Get
                Return CType(Me("S1_Discard_Chars"),Boolean)
            End Get
            Set
                Me("S1_Discard_Chars") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property S1_Discard_Msgs() As Boolean
            Get
                Return CType(Me("S1_Discard_Msgs"),Boolean)
            End Get
            Set
                Me("S1_Discard_Msgs") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property S2_Port_Reset() As Boolean
            Get
                Return CType(Me("S2_Port_Reset"),Boolean)
            End Get
            Set
                Me("S2_Port_Reset") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property S2_IDasCap() As Boolean
            Get
                Return CType(Me("S2_IDasCap"),Boolean)
            End Get
            Set
                Me("S2_IDasCap") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property S2_Discard_Chars() As Boolean
            Get
                Return CType(Me("S2_Discard_Chars"),Boolean)
            End Get
            Set
                Me("S2_Discard_Chars") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property S2_Discard_Msgs() As Boolean
            Get
                Return CType(Me("S2_Discard_Msgs"),Boolean)
            End Get
            Set
                Me("S2_Discard_Msgs") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("HW")>  _
        Public Property S1_Flow_Control() As String
            Get
                Return CType(Me("S1_Flow_Control"),String)
            End Get
            Set
                Me("S1_Flow_Control") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("HW")>  _
        Public Property S2_Flow_Control() As String
            Get
                Return CType(Me("S2_Flow_Control"),String)
            End Get
            Set
                Me("S2_Flow_Control") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1")>  _
        Public Property Connected_Port() As String
            Get
                Return CType(Me("Connected_Port"),String)
            End Get
            Set
                Me("Connected_Port") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("4")>  _
        Public Property Mod_AttenuationF() As String
            Get
                Return CType(Me("Mod_AttenuationF"),String)
            End Get
            Set
                Me("Mod_AttenuationF") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("7")>  _
        Public Property Mod_AttenuationC() As String
            Get
                Return CType(Me("Mod_AttenuationC"),String)
            End Get
            Set
                Me("Mod_AttenuationC") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property COM_Port() As String
            Get
                Return CType(Me("COM_Port"),String)
            End Get
            Set
                Me("COM_Port") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("9600")>  _
        Public Property COM_Baud() As Integer
            Get
                Return CType(Me("COM_Baud"),Integer)
            End Get
            Set
                Me("COM_Baud") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("N81")>  _
        Public Property COM_Parity() As String
            Get
                Return CType(Me("COM_Parity"),String)
            End Get
            Set
                Me("COM_Parity") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property MAC() As String
            Get
                Return CType(Me("MAC"),String)
            End Get
            Set
                Me("MAC") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("<?xml version="&Global.Microsoft.VisualBasic.ChrW(34)&"1.0"&Global.Microsoft.VisualBasic.ChrW(34)&" encoding="&Global.Microsoft.VisualBasic.ChrW(34)&"utf-16"&Global.Microsoft.VisualBasic.ChrW(34)&"?>"&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)&"<ArrayOfString xmlns:xs"& _ 
            "d="&Global.Microsoft.VisualBasic.ChrW(34)&"http://www.w3.org/2001/XMLSchema"&Global.Microsoft.VisualBasic.ChrW(34)&" xmlns:xsi="&Global.Microsoft.VisualBasic.ChrW(34)&"http://www.w3.org/2001/XMLSchema-instance"&Global.Microsoft.VisualBasic.ChrW(34)&">"&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)&"  <"& _ 
            "string>Test message </string>"&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)&"  <string>3 Alarm Fire: 110 Main</string>"&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)&"  <string>Warehouse</string>"&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)&"  "& _ 
            "<string>Test Ethernet </string>"&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)&"  <string>Test Serial </string>"&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)&"</ArrayOfString>")>  _
        Public Property Test_Saved_Msgs() As Global.System.Collections.Specialized.StringCollection
            Get
                Return CType(Me("Test_Saved_Msgs"),Global.System.Collections.Specialized.StringCollection)
            End Get
            Set
                Me("Test_Saved_Msgs") = value
            End Set
        End Property
    End Class
End Namespace
