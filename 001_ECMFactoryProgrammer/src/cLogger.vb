Imports System.IO
Imports System.Text

''' <summary>
''' The programming log: one tab-separated line per event (time, event category, error category,
''' serial number, model, group, notes) in ProgrammingLog.txt under SyvaRa.Globals.DocumentPath.
''' The first line of the file is a header; a file whose first line differs is taken as corrupted.
''' </summary>
Public Class cLogger

    Public Enum EventCategory
        ErrorEntry
        SystemEntry
        GeneralEntry
    End Enum

    Public Enum ErrorCategory
        FileError
        SystemError
        NoError
        UserError
        MotorError
        TIBVersionError
    End Enum

    Private Const LogFileName As String = "ProgrammingLog.txt"
    Private Const Header As String = "Time" & vbTab & "Event" & vbTab & "Error" & vbTab & "Serial" & vbTab & "Model" & vbTab & "Group" & vbTab & "Notes"

    Private ReadOnly m_fileName As String

    Public Sub New()
        m_fileName = Path.Combine(SyvaRa.Globals.DocumentPath, LogFileName)
    End Sub

    Public ReadOnly Property FullLogFilename() As String
        Get
            Return Path.GetFullPath(m_fileName)
        End Get
    End Property

    ''' <summary>
    ''' True when the log file (or, before it exists, its folder) can be written.
    ''' </summary>
    Public Function IsDBWritable() As Boolean
        Try
            If File.Exists(m_fileName) Then
                If (File.GetAttributes(m_fileName) And FileAttributes.ReadOnly) = FileAttributes.ReadOnly Then Return False
                Using fs As New FileStream(m_fileName, FileMode.Append, FileAccess.Write, FileShare.ReadWrite)
                End Using
            Else
                Dim folder As String = Path.GetDirectoryName(Path.GetFullPath(m_fileName))
                Directory.CreateDirectory(folder)
                Dim probe As String = Path.Combine(folder, Path.GetRandomFileName())
                File.WriteAllText(probe, "")
                File.Delete(probe)
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes the start-up entry. False when the existing file is not a programming log or cannot
    ''' be written.
    ''' </summary>
    Public Function LogStartupEvent(ByVal notes As String) As Boolean
        Try
            If File.Exists(m_fileName) AndAlso New FileInfo(m_fileName).Length > 0 Then
                Using reader As New StreamReader(m_fileName)
                    If reader.ReadLine() <> Header Then Return False
                End Using
            End If
            Return WriteEntry(EventCategory.SystemEntry, ErrorCategory.NoError, "", "", "", notes)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Replaces the log by a new, empty one. The old file is kept beside it with the extension .old.
    ''' </summary>
    Public Sub StartNewLog()
        Try
            If File.Exists(m_fileName) Then
                File.Copy(m_fileName, Path.ChangeExtension(m_fileName, ".old"), True)
                File.Delete(m_fileName)
            End If
            WriteEntry(EventCategory.SystemEntry, ErrorCategory.NoError, "", "", "", "New log started")
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' serialNumber, model and group fill the Serial, Model and Group columns.
    ''' </summary>
    Public Function LogEvent(ByVal LogEventCategory As EventCategory, ByVal LogErrorCategory As ErrorCategory,
                             Optional ByVal serialNumber As String = "", Optional ByVal model As String = "",
                             Optional ByVal group As String = "", Optional ByVal notes As String = "") As Boolean
        Try
            Return WriteEntry(LogEventCategory, LogErrorCategory, serialNumber, model, group, notes)
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Function WriteEntry(ByVal evt As EventCategory, ByVal err As ErrorCategory, ByVal serialNumber As String, ByVal model As String, ByVal group As String, ByVal notes As String) As Boolean
        Dim line As New StringBuilder
        line.Append(Now.ToString("yyyy-MM-dd HH:mm:ss")).Append(vbTab)
        line.Append(evt.ToString()).Append(vbTab).Append(err.ToString()).Append(vbTab)
        line.Append(Clean(serialNumber)).Append(vbTab).Append(Clean(model)).Append(vbTab).Append(Clean(group)).Append(vbTab)
        line.Append(Clean(notes))
        SyncLock GetType(cLogger)
            Dim isNew As Boolean = Not File.Exists(m_fileName) OrElse New FileInfo(m_fileName).Length = 0
            Using writer As New StreamWriter(m_fileName, True, Encoding.UTF8)
                If isNew Then writer.WriteLine(Header)
                writer.WriteLine(line.ToString())
            End Using
        End SyncLock
        Return True
    End Function

    ''' <summary>
    ''' Keeps each entry on one line.
    ''' </summary>
    Private Shared Function Clean(ByVal value As String) As String
        If value Is Nothing Then Return ""
        Return value.Replace(vbCr, " ").Replace(vbLf, " ").Replace(vbTab, " ")
    End Function

End Class
