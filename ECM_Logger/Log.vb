''' <summary>
''' Trace log: each category is a text file "&lt;category&gt;.log" under LogFolder, one line per
''' entry (time stamp, tab, message). ECM_ComPort_IO_Lib.SerialPort traces its traffic under
''' "Serial".
''' </summary>
Public Class Log

    ''' <summary>
    ''' Folder of the log files; by default "Logs" beside the program.
    ''' </summary>
    Public Shared LogFolder As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Logs")

    Private Shared ReadOnly lockObj As New Object

    ''' <summary>
    ''' Appends one line to the category's log file.
    ''' </summary>
    Public Shared Sub Trace(ByVal message As String, ByVal category As String)
        SyncLock lockObj
            Directory.CreateDirectory(LogFolder)
            File.AppendAllText(Path.Combine(LogFolder, category & ".log"), _
                               Date.Now.ToString("yyyy-MM-dd HH:mm:ss.fff") & ControlChars.Tab & message & Environment.NewLine)
        End SyncLock
    End Sub

End Class
