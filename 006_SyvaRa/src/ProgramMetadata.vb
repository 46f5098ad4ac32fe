''' <summary>
''' Serializable holder of program metadata with no validation. Strings start as Nothing and
''' LastUpdateDate starts as the Date default.
''' </summary>
<Serializable()>
Public Class ProgramMetadata
    ''' <summary>
    ''' Because the class is marked Serializable, these private fields, not the properties, make up
    ''' the serialized form, so renaming or retyping a field changes that form. The integer ids
    ''' start at 0.
    ''' </summary>
    Private _pmid As Integer
    Private _oemid As Integer
    Private _prtnbr As String
    Private _fileName As String
    Private _pgmName As String
    Private _mptid As Integer
    ''' <summary>
    ''' HorsePower and Volts are kept as strings, so any units or formatting are stored exactly as
    ''' given.
    ''' </summary>
    Private _hp As String
    Private _volts As String
    ''' <summary>
    ''' Date is a value type, so this is Date.MinValue until assigned, never Nothing.
    ''' </summary>
    Private _lastUpdateDate As Date

    ''' <summary>
    ''' Sets nothing, so every field keeps its default until a setter runs.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Int32 and Integer are the same type in Visual Basic, so no conversion happens between
    ''' property and field.
    ''' </summary>
    Public Property PMID() As Int32
        Get
            Return Me._pmid
        End Get
        Set(ByVal value As Int32)
            Me._pmid = value
        End Set
    End Property

    Public Property OEMID() As Int32
        Get
            Return Me._oemid
        End Get
        Set(ByVal value As Int32)
            Me._oemid = value
        End Set
    End Property

    ''' <summary>
    ''' Stores the reference as given, including Nothing or an empty string, with no trimming.
    ''' </summary>
    Public Property PrtNbr() As String
        Get
            Return Me._prtnbr
        End Get
        Set(ByVal value As String)
            Me._prtnbr = value
        End Set
    End Property

    Public Property FileName() As String
        Get
            Return Me._fileName
        End Get
        Set(ByVal value As String)
            Me._fileName = value
        End Set
    End Property

    Public Property PgmName() As String
        Get
            Return Me._pgmName
        End Get
        Set(ByVal value As String)
            Me._pgmName = value
        End Set
    End Property

    Public Property MPTID() As Int32
        Get
            Return Me._mptid
        End Get
        Set(ByVal value As Int32)
            Me._mptid = value
        End Set
    End Property

    Public Property HorsePower() As String
        Get
            Return Me._hp
        End Get
        Set(ByVal value As String)
            Me._hp = value
        End Set
    End Property

    Public Property Volts() As String
        Get
            Return Me._volts
        End Get
        Set(ByVal value As String)
            Me._volts = value
        End Set
    End Property

    ''' <summary>
    ''' Stores the value unchanged, keeping its time of day and Kind, with no conversion to local or
    ''' UTC.
    ''' </summary>
    Public Property LastUpdateDate() As Date
        Get
            Return Me._lastUpdateDate
        End Get
        Set(ByVal value As Date)
            Me._lastUpdateDate = value
        End Set
    End Property

End Class
