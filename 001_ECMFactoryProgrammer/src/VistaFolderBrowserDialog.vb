Namespace FolderDialogCustom

    ''' <summary>
    ''' Folder picker used by the settings dialog, on the framework's FolderBrowserDialog. A new
    ''' dialog is made for each ShowDialog, so the instance can be used again after Dispose.
    ''' ShowDialog is True when a folder was chosen (callers test it with If).
    ''' </summary>
    Public Class VistaFolderBrowserDialog
        Implements IDisposable

        Public Property SelectedPath As String = ""

        Public Function ShowDialog(Optional ByVal owner As IWin32Window = Nothing) As Boolean
            Using dlg As New FolderBrowserDialog
                dlg.SelectedPath = SelectedPath
                If dlg.ShowDialog(owner) <> DialogResult.OK Then Return False
                SelectedPath = dlg.SelectedPath
                Return True
            End Using
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

End Namespace
