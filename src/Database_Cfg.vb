''' <summary>
''' Holds a flat set of configuration values as auto-properties, with no methods, defaults or
''' validation. Unset properties stay Nothing, and Booleans stay False. Many numeric-looking values,
''' such as baud rates, ports, data bits and the batch size, are typed as String, so callers must
''' parse and check them before use. The settings fall into two serial groups and one network group
''' by prefix. NET_NETSTAT is a one-dimensional string array, while Pgr_Families and Pgr_Groups are
''' two-dimensional string arrays whose sizes are set by whoever fills them.
''' </summary>
Public Class Database_Cfg
    Property SID As String
    Property MAXBATCH As String
    Property DUTYCYCLE As String
    Property IGNORERFCD As Boolean
    Property INVERTRFCD As Boolean
    Property INVERTDATA As Boolean
    Property CAPBY8 As Boolean
    Property SERIAL1_FLOW As String
    Property SERIAL1_PPHRESET As Boolean
    Property SERIAL1_PROTOCOL As String
    Property SERIAL1_VERBOSE As Boolean
    Property SERIAL1_DATABITS As String
    Property SERIAL1_BAUD As String
    Property MODATTENC As String
    Property MODATTENF As String
    Property NET_STATICIP As String
    Property NET_GATEWAYIP As String
    Property NET_PRIDNSIP As String
    Property NET_SECDNSIP As String
    Property NET_MAC As String
    Property NET_MASK As String
    Property NET_DHCP As Boolean
    Property NET_HOSTNAME As String
    Property NET_PPHRESET As Boolean
    Property NET_1_PROTOCOL As String
    Property NET_2_PROTOCOL As String
    Property NET_1_PORT As String
    Property NET_2_PORT As String
    Property NET_1_IDASCAP As Boolean
    Property NET_2_IDASCAP As Boolean
    Property NET_1_VERBOSE As Boolean
    Property NET_2_VERBOSE As Boolean
    Property NET_NETSTAT As String()
    Property SERIAL2_FLOW As String
    Property SERIAL2_PPHRESET As Boolean
    Property SERIAL2_PROTOCOL As String
    Property SERIAL2_VERBOSE As Boolean
    Property SERIAL2_DATABITS As String
    Property SERIAL2_BAUD As String
    Property SERIAL1_C1DLF As Boolean
    Property SERIAL1_C1DEM As Boolean
    Property SERIAL2_C1DLF As Boolean
    Property SERIAL2_C1DEM As Boolean
    Property SERIAL1_IDASCAP As Boolean
    Property SERIAL2_IDASCAP As Boolean
    Property Notes As String
    Property Pgr_Families As String(,)
    Property Pgr_Groups As String(,)
End Class
