''' <summary>
''' Pairs a memory address with the kind of data stored there; a new instance holds address -1 and
''' byte_data until the two-argument constructor sets both.
''' </summary>
Public Class MemoryChangeInfo
    Public EE_Address As Short = -1
    Public EE_Mem_Type As mem_type = mem_type.byte_data
    Public Enum mem_type As Integer
        byte_data
        word_data
        longword_data
        ascii_data
    End Enum

    Public Sub New()
    End Sub

    Public Sub New(ByVal m_addr As Short, ByVal m_type As mem_type)
        EE_Address = m_addr
        EE_Mem_Type = m_type
    End Sub

End Class
