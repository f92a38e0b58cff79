' Holds program-wide shared state: the active serial or socket connection and its settings,
' encoder type and version, configuration arrays, and a list of open windows.
Imports System.IO.Ports
Imports System.Net.Sockets
Imports System.Windows

Module Global_Variables
    Public ConnectedPort As Integer
    Public Actual_Database As Database_Cfg
    Public bCOMP1Enh As Boolean
    Public bSNPPEnabled As Boolean
    ''' <summary>
    ''' VB upper bounds are inclusive, so this is 50 by 10; Groups is 10 by 30 and CfgCommands has
    ''' 43 entries.
    ''' </summary>
    Public Families(49, 9) As String
    Public Groups(9, 29) As String
    Public Current_Port As SerialPort = Nothing
    Public Current_Socket As Socket = Nothing
    Public Current_IP As String = "192.168.10.58"
    Public Current_IP_Port As String = "3101"
    Public bCOM_Selected As Boolean = True
    Public EncoderType As String = ""
    Public SVersion As String = ""
    Public iVersion As Double = 0
    Public Database_Changed As Boolean = False
    Public CfgCommands(42) As String
    Public PrivateLabel As String = "PagerWorks"

    Public DataTransfer As Boolean = False
    ''' <summary>
    ''' Windows add themselves here when loaded.
    ''' </summary>
    Public WindowList As New List(Of Window)
    Public checkExit As Boolean = False

    Public Log_Activity As Boolean = False
End Module
