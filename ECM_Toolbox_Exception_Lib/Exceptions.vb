''' <summary>
''' A user memory (EEPROM image) value or address is invalid, or an image could not be made
''' or decoded (SyvaRa UserMemory family, memory maps).
''' </summary>
Public Class UserMemoryException
    Inherits Exception

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(ByVal message As String, ByVal innerException As Exception)
        MyBase.New(message, innerException)
    End Sub
End Class

''' <summary>
''' An application or model file could not be found, loaded or saved (SyvaRa model file compilers).
''' </summary>
Public Class ModelFileCompilerException
    Inherits Exception

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(ByVal message As String, ByVal innerException As Exception)
        MyBase.New(message, innerException)
    End Sub
End Class

''' <summary>
''' Communication with the programming interface module or the motor failed
''' (ECM_ComPort_IO_Lib).
''' </summary>
Public Class CommException
    Inherits Exception

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(ByVal message As String, ByVal innerException As Exception)
        MyBase.New(message, innerException)
    End Sub
End Class
