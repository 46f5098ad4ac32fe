' Describes one archive field: the page it is on, its label, what kind of value it holds, a byte
' start and size, a key, and a fixed array of string values. Page number, start and size are kept
' as strings and converted with Convert.ToInt16 each time they are read. The full constructor sets
' every field at once, while the empty one leaves the defaults.
Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Windows.Forms

Public Class ECM_Archive_Field

    Public Version As String = "1.0"

    ''' <summary>
    ''' The explicit numbers fix each member's integer value, independent of declaration order.
    ''' </summary>
    Public Enum ArchiveFieldValueTypes
        DateValue = 0
        FileValue = 1
        FixedValue = 2
        MotorSerialNumberValue = 3
    End Enum


    ''' <summary>
    ''' Starts as Nothing, and Convert.ToInt16 turns Nothing into 0, so PageNumber reads 0 until it
    ''' is set; text that is not numeric would throw on read.
    ''' </summary>
    Private m_PageNbr As String
    Public Property PageNumber() As Short
        Get
            Return Convert.ToInt16(m_PageNbr)
        End Get
        Set(ByVal Value As Short)
            m_PageNbr = Value.ToString
        End Set
    End Property

    Private m_FieldLabel As String
    Public Property Label() As String
        Get
            Return m_FieldLabel
        End Get
        Set(ByVal Value As String)
            m_FieldLabel = Value
        End Set
    End Property

    Private m_ValueType As ArchiveFieldValueTypes
    Public Property ValueType() As ArchiveFieldValueTypes
        Get
            Return m_ValueType
        End Get
        Set(ByVal Value As ArchiveFieldValueTypes)
            m_ValueType = Value
        End Set
    End Property

    Private m_StartingLocation As String = "0"
    Public Property StartingLocation() As Short
        Get
            Return Convert.ToInt16(m_StartingLocation)
        End Get
        Set(ByVal Value As Short)
            m_StartingLocation = Value.ToString
        End Set
    End Property


    Private m_Size As String = "16"
    Public Property Size() As Short
        Get
            Return Convert.ToInt16(m_Size)
        End Get
        Set(ByVal Value As Short)
            m_Size = Value.ToString
        End Set
    End Property

    ''' <summary>
    ''' Sixteen empty slots by default; the indexer throws IndexOutOfRangeException for indexes
    ''' outside the current array.
    ''' </summary>
    Private m_Value() As String = {"", "", "", "", "", "", "", "", "", "", "", "", "", "", "", ""}
    Default Public Property Value(ByVal Index As Short) As String
        Get
            Return m_Value(Index)
        End Get
        Set(ByVal Value As String)
            m_Value(Index) = Value
        End Set
    End Property

    ''' <summary>
    ''' Follows the length of whatever array Values currently holds, so it changes when Values is
    ''' replaced.
    ''' </summary>
    Public ReadOnly Property ValueCount() As Short
        Get
            Return CShort(Values.Length)
        End Get
    End Property

    ''' <summary>
    ''' Returns and replaces the live array itself, so changes made through it show up in the
    ''' indexer too.
    ''' </summary>
    Public Property Values() As String()
        Get
            Return m_Value
        End Get
        Set(ByVal Value As String())
            m_Value = Value
        End Set
    End Property

    Private m_Key As String = ""
    Public Property Key() As String
        Get
            Return m_Key
        End Get
        Set(ByVal Value As String)
            m_Key = Value
        End Set
    End Property

    Public Sub New()

    End Sub


    ''' <summary>
    ''' Archive Field object
    ''' </summary>
    ''' <param name="PageNumber">Page number label value is stored on</param>
    ''' <param name="Label">Label for field usually stored in page index</param>
    ''' <param name="ValueType">Type of value, File, Fixed, Date</param>
    ''' <param name="StartingLocation">Byte offset starting location for string</param>
    ''' <param name="Size">Length or number of bytes in the string</param>
    ''' <param name="Key">Special description of data such as ","CM=5,AF=21"</param>
    ''' <remarks>UMPage object uses this object to build its collection.</remarks>
    Public Sub New(ByVal PageNumber As Short, ByVal Label As String, ByVal ValueType As ArchiveFieldValueTypes, Optional ByVal StartingLocation As Short = 0, Optional ByVal Size As Short = 16, Optional ByVal Key As String = "")
        ' Runs the empty constructor before overwriting every field, so the 16-slot value array
        ' and the Key default still come from the field initializers.
        Me.New()
        m_PageNbr = PageNumber.ToString
        m_FieldLabel = Label
        m_ValueType = ValueType
        m_StartingLocation = StartingLocation.ToString
        m_Size = Size.ToString
        m_Key = Key
    End Sub

End Class
