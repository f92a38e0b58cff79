Imports System.IO.Ports
Imports System.Threading
Imports System.Windows

Partial Class Application

    ''' <summary>
    ''' Runs before StartupUri opens MainWindow. The 2.5 second sleep blocks the UI thread, which
    ''' keeps the splash screen up.
    ''' </summary>
    Private Sub Application_Startup(sender As Object, e As StartupEventArgs)
        ' Do not load your data at this point or there will be delay in window loading. Use this window to create splash screen.
        Thread.Sleep(2500)
    End Sub

    Friend ReadOnly Property Info As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
        <DebuggerHidden()>
        Get
            Return New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(System.Reflection.Assembly.GetExecutingAssembly())
        End Get
    End Property

End Class
