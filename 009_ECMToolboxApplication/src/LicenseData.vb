''' <summary>
''' The usage record of one licence file: its file name and the uses it has left.
''' </summary>
Public Class LicenseData

    Private _fileName As String = String.Empty
    Private _usesRemaining As Integer

    Public Property FileName() As String
        Get
            Return _fileName
        End Get
        Set(ByVal value As String)
            _fileName = value
        End Set
    End Property

    Public Property UsesRemaining() As Integer
        Get
            Return _usesRemaining
        End Get
        Set(ByVal value As Integer)
            _usesRemaining = value
        End Set
    End Property

End Class
