Imports System.IO

''' <summary>
''' One running copy per user: a lock on a file in the user's roaming application data folder.
''' The copy holding the lock watches SignalFile and passes a message written there (see
''' NativeMethods.PostMessage) to its open forms.
''' </summary>
Friend NotInheritable Class SingleInstance

    ''' <summary>
    ''' The open lock file; while it is not Nothing this process holds the lock, and Release is the
    ''' only place that clears it.
    ''' </summary>
    Private Shared m_lock As FileStream
    Private Shared m_watcher As FileSystemWatcher

    Private Sub New()
    End Sub

    Private Shared ReadOnly Property Folder() As String
        Get
            Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "ECMFactoryProgrammer")
        End Get
    End Property

    Friend Shared ReadOnly Property SignalFile() As String
        Get
            Return Path.Combine(Folder, "show.signal")
        End Get
    End Property

    ''' <summary>
    ''' False when another copy holds the lock.
    ''' </summary>
    Public Shared Function Acquire() As Boolean
        ' A second call in the same process returns True without opening the file again.
        If m_lock IsNot Nothing Then Return True
        Dim fs As FileStream = Nothing
        Try
            Directory.CreateDirectory(Folder)
            ' FileShare.ReadWrite lets another copy open the file, so the byte lock below, not the
            ' open, decides which copy wins.
            fs = New FileStream(Path.Combine(Folder, "instance.lock"), FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.ReadWrite)
            ' Lock throws IOException when another process already locks byte 0.
            fs.Lock(0, 1)
        Catch ex As IOException
            ' Only IOException is caught; the failed copy closes its handle so it keeps nothing
            ' open.
            If fs IsNot Nothing Then fs.Dispose()
            Return False
        End Try
        m_lock = fs
        m_watcher = New FileSystemWatcher(Folder, Path.GetFileName(SignalFile))
        AddHandler m_watcher.Changed, AddressOf SignalReceived
        ' Created is handled as well as Changed, because the first write to show.signal creates
        ' the file.
        AddHandler m_watcher.Created, AddressOf SignalReceived
        m_watcher.EnableRaisingEvents = True
        Return True
    End Function

    Public Shared Sub Release()
        If m_watcher IsNot Nothing Then
            m_watcher.Dispose()
            m_watcher = Nothing
        End If
        If m_lock IsNot Nothing Then
            Try
                ' An unlock error is ignored so the stream is still disposed and the field
                ' cleared.
                m_lock.Unlock(0, 1)
            Catch ex As IOException
            End Try
            m_lock.Dispose()
            m_lock = Nothing
        End If
    End Sub

    Private Shared Sub SignalReceived(ByVal sender As Object, ByVal e As FileSystemEventArgs)
        Dim msg As Integer
        Try
            ' Text that is not a number is dropped, and so is an IOException, for example while
            ' the writer still has the file open.
            If Not Integer.TryParse(File.ReadAllText(e.FullPath).Trim(), msg) Then Exit Sub
        Catch ex As IOException
            Exit Sub
        End Try
        ' Watcher events arrive off the UI thread, so each form's BeginInvoke carries the post to
        ' that form's own thread; forms without a handle are skipped.
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
            If f.IsHandleCreated Then f.BeginInvoke(New Action(Sub() NativeMethods.PostMessage(f.Handle, msg, IntPtr.Zero, IntPtr.Zero)))
        Next
    End Sub

End Class
