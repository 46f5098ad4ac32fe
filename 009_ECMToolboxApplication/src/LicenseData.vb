''' <summary>
''' The usage record of one licence file: its file name and the uses it has left.
''' </summary>
Public Class LicenseData

    Public Property FileName As String = String.Empty
    Public Property UsesRemaining As Integer

End Class
