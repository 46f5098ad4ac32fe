' Builds a one-row DataTable of values for a printed label and holds the label's report definition
' in plain and encoded form. The constructor picks one of two column layouts, the distributor
' layout having no PictureFromFile columns, and loads a default definition from DefRpt.xml when
' that file exists. Each read of a CalcValuesTable property refreshes row 0. The values come from
' a key=value text file or from the arguments, go through a shared hashtable that keeps entries
' between reads, and are stamped with the current time and a serial number. The definition
' properties treat the default design as empty, so only a custom design is stored.
Imports C1.C1Report

Public Class LabelInfo

#Region "Members"

#Region "Data Members"

    ''' <summary>
    ''' Encoded copy of m_line, updated in the same setter branch; both are empty when no custom
    ''' design is set.
    ''' </summary>
    Private m_encline As String
    Private m_line As String
    ''' <summary>
    ''' Definition loaded from DefRpt.xml in the constructor; it stays empty when that file is
    ''' missing.
    ''' </summary>
    Private m_defline As String = String.Empty
    ''' <summary>
    ''' Holds exactly one row, created in InitTable or InitDistTable; UpdateTable only overwrites
    ''' Rows(0) and never adds rows.
    ''' </summary>
    Private m_tbl As DataTable
    Private m_usermem As UserMemory
    Private m_LabelInfoFilePath As String = ""
    ''' <summary>
    ''' Keys are upper-cased names such as TEXTFROMFILE1. Entries are added or replaced but never
    ''' removed, so a value from an earlier file read or overload call is copied again on later
    ''' refreshes when the new source lacks that key.
    ''' </summary>
    Private m_LabelInfoHashTable As New Hashtable

    Private Const DefaultLabelInfoFileName As String = "LabelInfo.txt"
    Private id As String = Guid.NewGuid.ToString()

#End Region

#Region "Constructors"
    ''' <summary>
    ''' DistributorLabel selects the column layout. The file folder defaults to the application base
    ''' directory and can be changed before the table is read, because the path is combined again on
    ''' every file read.
    ''' </summary>
    Public Sub New(Optional ByVal DistributorLabel As Boolean = False)
        ' Initialize data members
        m_encline = ""
        m_line = ""
        LabelInfoFilePath = AppDomain.CurrentDomain.BaseDirectory
        LabelInfoFileName = DefaultLabelInfoFileName

        If (Not DistributorLabel) Then
            InitTable()
        Else
            InitDistTable()
        End If

        Dim default_report As String = System.IO.Path.Combine(System.AppDomain.CurrentDomain.BaseDirectory, "DefRpt.xml")
        Dim DefFile As New System.IO.FileInfo(default_report)
        Dim rpt As C1.C1Report.C1Report

        ' Without the file, m_defline stays empty, and ReportDefinition returns "" until a custom
        ' design is assigned.
        If (DefFile.Exists) Then
            rpt = New C1.C1Report.C1Report
            ' Loads the report named DefaultLabelDesign from the XML file; only its definition
            ' string is kept, so the report object is disposed at once.
            rpt.Load(default_report, "DefaultLabelDesign")
            m_defline = rpt.ReportDefinition
            rpt.Dispose()
            rpt = Nothing
        End If
    End Sub

#End Region

#End Region

#Region "Properties"

    ''' <summary>
    ''' Gets or sets the Report Definition.
    ''' </summary>
    Public Property ReportDefinition() As String
        Get
            ' An unset custom design falls back to the default.
            If m_line = "" Then
                Return m_defline
            End If
            Return m_line
        End Get
        Set(ByVal Value As String)
            ' In VB a Nothing string equals "", so null, empty and the default design all clear
            ' both fields. ReportDefinitionExists then reports False.
            If Value = "" OrElse Value Is Nothing OrElse Value = m_defline Then
                ' Force empty if equals Default
                m_encline = ""
                m_line = ""
            Else
                ' Keeps the encoded copy in step with m_line so EncodedReportDefinition needs no
                ' work on read.
                m_encline = SyvaRa.UserMemory.Encode(Value)
                m_line = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the Report Definition in its encoded form.
    ''' </summary>
    Public Property EncodedReportDefinition() As String
        Get
            ' Reports "" when the stored design matches the default, so callers save nothing for a
            ' default design.
            If m_line = m_defline Then
                Return ""
            End If
            Return m_encline
        End Get
        Set(ByVal Value As String)
            ' Compares against the encoded default, so an encoded copy of the default also clears
            ' storage; any other value is decoded once to keep m_line in step.
            If Value = "" OrElse Value Is Nothing OrElse Value = SyvaRa.UserMemory.Encode(m_defline) Then
                ' Force empty if equals Default
                m_encline = ""
                m_line = ""
            Else
                m_encline = Value
                m_line = SyvaRa.UserMemory.Decode(Value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' True only for a non-empty design that differs from the default. For example, assigning the
    ''' default through ReportDefinition empties m_line, and this returns False.
    ''' </summary>
    Public ReadOnly Property ReportDefinitionExists() As Boolean
        Get
            If m_line Is Nothing Then
                Return False
            ElseIf m_line = "" Then
                Return False
            ElseIf m_line = m_defline Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property

    ''' <summary>
    ''' Each read re-reads the label file and restamps the time, so the property is not a cheap
    ''' getter.
    ''' </summary>
    Public ReadOnly Property CalcValuesTable() As DataTable
        Get
            UpdateTable()
            Return m_tbl
        End Get
    End Property

    ''' <summary>
    ''' Arguments replace the six text entries and TransactionInfo. Picture entries loaded by an
    ''' earlier file read stay in the hashtable and are copied again.
    ''' </summary>
    Public ReadOnly Property CalcValuesTable(ByVal Lbl1 As String, ByVal Lbl2 As String, ByVal Lbl3 As String, ByVal Lbl4 As String, ByVal Lbl5 As String, ByVal Lbl6 As String, ByVal TransactionInfo As String) As DataTable
        Get
            UpdateTable(Lbl1, Lbl2, Lbl3, Lbl4, Lbl5, Lbl6, TransactionInfo)
            Return m_tbl
        End Get
    End Property

    Public Property UserMemory() As UserMemory
        Get
            Return m_usermem
        End Get
        Set(ByVal Value As UserMemory)
            m_usermem = Value
        End Set
    End Property

    Public Property LabelInfoFilePath() As String
        Get
            Return m_LabelInfoFilePath
        End Get
        Set(ByVal value As String)
            m_LabelInfoFilePath = value
        End Set
    End Property

    ''' <summary>
    ''' Combined with LabelInfoFilePath on every file read; the constructor sets it to
    ''' LabelInfo.txt.
    ''' </summary>
    Public Property LabelInfoFileName() As String

#End Region

#Region "Methods"

    ''' <summary>
    ''' Reads the file line by line and splits each line at its first "="; lines without "=" are
    ''' skipped. For example, "textFromFile1=Lot=42" stores key TEXTFROMFILE1 with value "Lot=42". A
    ''' key repeated later in the file overwrites the earlier value. A missing file leaves the
    ''' hashtable unchanged.
    ''' </summary>
    Private Sub LoadHashTable()
        If System.IO.File.Exists(System.IO.Path.Combine(LabelInfoFilePath, LabelInfoFileName)) = True Then
            Dim fileReader As System.IO.StreamReader
            fileReader = New System.IO.StreamReader(System.IO.Path.Combine(LabelInfoFilePath, LabelInfoFileName))
            Dim line As String
            line = fileReader.ReadLine

            Do While Not IsNothing(line)
                Dim pos As Integer = line.IndexOf("=")
                If Not (pos = -1) Then
                    Dim key As String = line.Substring(0, pos).ToUpper
                    ' Takes Length - 1 - pos characters, everything after the first "=". A line
                    ' ending in "=" gives an empty value.
                    Dim value As String = line.Substring(pos + 1, line.Length - 1 - pos)
                    If Not m_LabelInfoHashTable.Contains(key) Then
                        m_LabelInfoHashTable.Add(key, value)
                    Else
                        m_LabelInfoHashTable.Item(key) = value
                    End If

                End If

                line = fileReader.ReadLine
            Loop
            fileReader.Close()
        End If
    End Sub

    ''' <summary>
    ''' Writes the seven fixed keys upper-cased, so they match keys read from the file and replace
    ''' them.
    ''' </summary>
    Private Sub LoadHashTable(ByVal Lbl1 As String, ByVal Lbl2 As String, ByVal Lbl3 As String, ByVal Lbl4 As String, ByVal Lbl5 As String, ByVal Lbl6 As String, ByVal TransactionInfo As String)
        If Not m_LabelInfoHashTable.Contains("TextFromFile1".ToUpper) Then
            m_LabelInfoHashTable.Add("TextFromFile1".ToUpper, Lbl1)
        Else
            m_LabelInfoHashTable.Item("TextFromFile1".ToUpper) = Lbl1
        End If
        If Not m_LabelInfoHashTable.Contains("TextFromFile2".ToUpper) Then
            m_LabelInfoHashTable.Add("TextFromFile2".ToUpper, Lbl2)
        Else
            m_LabelInfoHashTable.Item("TextFromFile2".ToUpper) = Lbl2
        End If
        If Not m_LabelInfoHashTable.Contains("TextFromFile3".ToUpper) Then
            m_LabelInfoHashTable.Add("TextFromFile3".ToUpper, Lbl3)
        Else
            m_LabelInfoHashTable.Item("TextFromFile3".ToUpper) = Lbl3
        End If
        If Not m_LabelInfoHashTable.Contains("TextFromFile4".ToUpper) Then
            m_LabelInfoHashTable.Add("TextFromFile4".ToUpper, Lbl4)
        Else
            m_LabelInfoHashTable.Item("TextFromFile4".ToUpper) = Lbl4
        End If
        If Not m_LabelInfoHashTable.Contains("TextFromFile5".ToUpper) Then
            m_LabelInfoHashTable.Add("TextFromFile5".ToUpper, Lbl5)
        Else
            m_LabelInfoHashTable.Item("TextFromFile5".ToUpper) = Lbl5
        End If
        If Not m_LabelInfoHashTable.Contains("TextFromFile6".ToUpper) Then
            m_LabelInfoHashTable.Add("TextFromFile6".ToUpper, Lbl6)
        Else
            m_LabelInfoHashTable.Item("TextFromFile6".ToUpper) = Lbl6
        End If
        If Not m_LabelInfoHashTable.Contains("TransactionInfo".ToUpper) Then
            m_LabelInfoHashTable.Add("TransactionInfo".ToUpper, TransactionInfo)
        Else
            m_LabelInfoHashTable.Item("TransactionInfo".ToUpper) = TransactionInfo

        End If
    End Sub

    ''' <summary>
    ''' Full layout with four picture columns. The blank row is added here because both UpdateTable
    ''' overloads write into Rows(0).
    ''' </summary>
    Private Sub InitTable()
        m_tbl = New DataTable("CalcValuesTable")

        m_tbl.Columns.Add(New DataColumn("CurrentDateTime", GetType(Date)))
        m_tbl.Columns.Add(New DataColumn("SerialNumber", GetType(String)))
        m_tbl.Columns.Add(New DataColumn("TextFromFile1", GetType(String)))
        m_tbl.Columns.Add(New DataColumn("TextFromFile2", GetType(String)))
        m_tbl.Columns.Add(New DataColumn("TextFromFile3", GetType(String)))
        m_tbl.Columns.Add(New DataColumn("TextFromFile4", GetType(String)))
        m_tbl.Columns.Add(New DataColumn("TextFromFile5", GetType(String)))
        m_tbl.Columns.Add(New DataColumn("TextFromFile6", GetType(String)))
        m_tbl.Columns.Add(New DataColumn("PictureFromFile1", GetType(String)))
        m_tbl.Columns.Add(New DataColumn("PictureFromFile2", GetType(String)))
        m_tbl.Columns.Add(New DataColumn("PictureFromFile3", GetType(String)))
        m_tbl.Columns.Add(New DataColumn("PictureFromFile4", GetType(String)))
        m_tbl.Columns.Add(New DataColumn("TransactionInfo", GetType(String)))

        Dim row As DataRow = m_tbl.NewRow()
        m_tbl.Rows.Add(row)
    End Sub

    ''' <summary>
    ''' Same layout without the PictureFromFile columns; the picture loops check Columns.Contains,
    ''' so both layouts refresh.
    ''' </summary>
    Private Sub InitDistTable()
        m_tbl = New DataTable("CalcValuesTable")

        m_tbl.Columns.Add(New DataColumn("CurrentDateTime", GetType(Date)))
        m_tbl.Columns.Add(New DataColumn("SerialNumber", GetType(String)))
        m_tbl.Columns.Add(New DataColumn("TextFromFile1", GetType(String)))
        m_tbl.Columns.Add(New DataColumn("TextFromFile2", GetType(String)))
        m_tbl.Columns.Add(New DataColumn("TextFromFile3", GetType(String)))
        m_tbl.Columns.Add(New DataColumn("TextFromFile4", GetType(String)))
        m_tbl.Columns.Add(New DataColumn("TextFromFile5", GetType(String)))
        m_tbl.Columns.Add(New DataColumn("TextFromFile6", GetType(String)))
        m_tbl.Columns.Add(New DataColumn("TransactionInfo", GetType(String)))

        Dim row As DataRow = m_tbl.NewRow()
        m_tbl.Rows.Add(row)
    End Sub

    Private Sub UpdateTable()
        LoadHashTable()
        ' Restamped on every refresh, so two reads of CalcValuesTable give different times.
        m_tbl.Rows(0).Item("CurrentDateTime") = Now
        If (Not m_usermem Is Nothing) Then
            ' Serial is taken from the assigned UserMemory in base 36; without one, a fixed
            ' placeholder text is written.
            m_tbl.Rows(0).Item("SerialNumber") = m_usermem.SerialNumberAsBase36
        Else
            m_tbl.Rows(0).Item("SerialNumber") = "ABC123"
        End If
        If m_LabelInfoHashTable.Contains("TRANSACTIONINFO") Then
            ' DataTable column lookup ignores case when names differ only by case, so
            ' "TRANSACTIONINFO" resolves to the TransactionInfo column.
            m_tbl.Rows(0).Item("TRANSACTIONINFO") = m_LabelInfoHashTable.Item("TRANSACTIONINFO")
        End If
        Dim i As Short = 1
        Dim field As String
        ' Builds TextFromFile1 through TextFromFile6, for example i = 3 gives "TextFromFile3". A
        ' missing key leaves the cell's previous value in place.
        Do While i <= 6
            field = "TextFromFile" & i
            With m_LabelInfoHashTable
                If .Contains(field.ToUpper) Then
                    m_tbl.Rows(0).Item(field) = .Item(field.ToUpper)
                End If
            End With
            i += 1
        Loop
        'Label Images

        i = 1
        Do While i <= 4
            field = "PictureFromFile" & i
            With m_LabelInfoHashTable
                ' The column check is needed for the distributor layout; writing a column that
                ' does not exist throws.
                If .Contains(field.ToUpper) AndAlso m_tbl.Columns.Contains(field) Then
                    m_tbl.Rows(0).Item(field) = .Item(field.ToUpper)
                End If
            End With
            i += 1
        Loop
    End Sub

    ''' <summary>
    ''' Same steps as UpdateTable(), with the hashtable first filled from the arguments instead of
    ''' the file.
    ''' </summary>
    Private Sub UpdateTable(ByVal Lbl1 As String, ByVal Lbl2 As String, ByVal Lbl3 As String, ByVal Lbl4 As String, ByVal Lbl5 As String, ByVal Lbl6 As String, ByVal TransactionInfo As String)
        LoadHashTable(Lbl1, Lbl2, Lbl3, Lbl4, Lbl5, Lbl6, TransactionInfo)
        m_tbl.Rows(0).Item("CurrentDateTime") = Now
        If (Not m_usermem Is Nothing) Then
            m_tbl.Rows(0).Item("SerialNumber") = m_usermem.SerialNumberAsBase36
        Else
            m_tbl.Rows(0).Item("SerialNumber") = "ABC123"
        End If
        If m_LabelInfoHashTable.Contains("TRANSACTIONINFO") Then
            m_tbl.Rows(0).Item("TRANSACTIONINFO") = m_LabelInfoHashTable.Item("TRANSACTIONINFO")
        End If
        Dim i As Short = 1
        Dim field As String
        Do While i <= 6
            field = "TextFromFile" & i
            With m_LabelInfoHashTable
                If .Contains(field.ToUpper) Then
                    m_tbl.Rows(0).Item(field) = .Item(field.ToUpper)
                End If
            End With
            i += 1
        Loop
        'Label Images

        i = 1
        Do While i <= 4
            field = "PictureFromFile" & i
            With m_LabelInfoHashTable
                If .Contains(field.ToUpper) AndAlso m_tbl.Columns.Contains(field) Then
                    m_tbl.Rows(0).Item(field) = .Item(field.ToUpper)
                End If
            End With
            i += 1
        Loop
    End Sub

#End Region

End Class
