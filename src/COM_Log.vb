''' <summary>
''' The COM activity log: a text file in a folder under the user's Documents named after the
''' application.
''' </summary>
Module COM_Log

    ''' <summary>
    ''' Returns the log folder, creating it when it is missing.
    ''' </summary>
    Function Log_Folder() As String
        Return IO.Directory.CreateDirectory(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), MainWindow.ApplicationName)).FullName
    End Function

    ''' <summary>
    ''' Appends one line, the date and time then the entry.
    ''' </summary>
    Public Sub Add_COM_Log_Entry(ByVal Entry As String)
        IO.File.AppendAllText(IO.Path.Combine(Log_Folder, "COM_Log.txt"), Now.ToString & " " & Entry & vbCrLf)
    End Sub

    Public Sub Open_Log_Folder()
        Process.Start(Log_Folder)
    End Sub
End Module
