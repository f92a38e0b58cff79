''' <summary>
''' The COM activity log: a text file in a folder under the user's Documents named after the
''' application.
''' </summary>
Module COM_Log

    Function Log_Folder() As String
        Return IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), MainWindow.ApplicationName)
    End Function

    ''' <summary>
    ''' Appends one line, the date and time then the entry, creating the folder when it is missing.
    ''' </summary>
    Public Sub Add_COM_Log_Entry(ByVal Entry As String)
        IO.Directory.CreateDirectory(Log_Folder)
        IO.File.AppendAllText(IO.Path.Combine(Log_Folder, "COM_Log.txt"), Now.ToString & " " & Entry & vbCrLf)
    End Sub

    Public Sub Open_Log_Folder()
        IO.Directory.CreateDirectory(Log_Folder)
        Process.Start(Log_Folder)
    End Sub
End Module
