' Reads error-message records from an XML data file into a DataSet, shows one record through
' properties, and writes edits back to the file. Each record has a number, a category, an icon,
' two titles with their descriptions, and up to ten causes and ten steps. The constructors call
' LoadErrorInfoFromDataset. It loads the file into ds and dtErrorMessages on first use, then
' copies one matching row into the properties. SaveMessage updates or appends that row in memory,
' then SaveXMLFile rewrites the whole file. Next, Previous and Last find rows by table position
' and build new instances, and each new instance reads the file again. The restore and update
' methods read a master file into dsMaster or ds.
Imports System.IO
Imports System.Xml


Public Class MELVAVELErrorMessage

    ''' <summary>
    ''' This field must stay declared above the file-name fields. VB runs field initializers in
    ''' declaration order, and those fields call GetString on it, so declared lower it would still
    ''' be Nothing when they run.
    ''' </summary>
    Private resManagerObjects As Resources.ResourceManager = New _
          Resources.ResourceManager("SyvaRa.strObjects", GetType(MELVAVELErrorMessage).Assembly)

    ''' <summary>
    ''' Zero also means "no error number". LoadErrorInfoFromDataset then applies no filter, takes
    ''' the first row of the table, and replaces this zero with that row's number.
    ''' </summary>
    Private _mErrorNumber As Integer = 0
    ''' <summary>
    ''' This is the category until a row is loaded. Communications is the enum's first member, value
    ''' 0.
    ''' </summary>
    Private _mErrorCategory As ErrorMessageCategory = ErrorMessageCategory.Communications
    ''' <summary>
    ''' With no initializer this starts at 0, which is NoIcon.
    ''' </summary>
    Private _mErrorIcon As ErrorMessageIcon
    Private _mManualModeTitle As String
    Private _mManualModeDescription As String
    Private _mLinkModeTitle As String
    Private _mLinkModeDescription As String
    ''' <summary>
    ''' The ten cause slots and ten step slots stay Nothing until a row is loaded. Causes and Steps
    ''' skip a Nothing slot just like an empty one, because VB string comparison treats Nothing and
    ''' "" as equal.
    ''' </summary>
    Private _mErrorCause1 As String
    Private _mErrorCause2 As String
    Private _mErrorCause3 As String
    Private _mErrorCause4 As String
    Private _mErrorCause5 As String
    Private _mErrorCause6 As String
    Private _mErrorCause7 As String
    Private _mErrorCause8 As String
    Private _mErrorCause9 As String
    Private _mErrorCause10 As String
    Private _mErrorStep1 As String
    Private _mErrorStep2 As String
    Private _mErrorStep3 As String
    Private _mErrorStep4 As String
    Private _mErrorStep5 As String
    Private _mErrorStep6 As String
    Private _mErrorStep7 As String
    Private _mErrorStep8 As String
    Private _mErrorStep9 As String
    Private _mErrorStep10 As String
    ''' <summary>
    ''' These bounds drive the Causes and Steps loops and must match the highest Case in GetACause
    ''' and GetAStep. A larger bound only adds vbNullString results, which are skipped; a smaller
    ''' one hides the upper slots.
    ''' </summary>
    Private _mMaxNumberOfCauses As Short = 10
    Private _mMaxNumberOfSteps As Short = 10

    ''' <summary>
    ''' Working copy of the error data file. dtErrorMessages points at its error table, and every
    ''' lookup, navigation step and save uses that table.
    ''' </summary>
    Private ds As System.Data.DataSet
    ''' <summary>
    ''' Master copy, rebuilt from the master file on each RestoreAMessage or UpdateErrorData call.
    ''' It is only read from and is never written to disk.
    ''' </summary>
    Private dsMaster As System.Data.DataSet
    Private dtErrorMessages As System.Data.DataTable
    Private dtErrorMessagesMaster As System.Data.DataTable
    ''' <summary>
    ''' Lets the lazy loaders skip reading the file again within this instance. Only a successful
    ''' Initialize sets it True. RestoreErrorData and UpdateErrorData replace ds without changing
    ''' it.
    ''' </summary>
    Private dsInitialized As Boolean = False
    ''' <summary>
    ''' Result of the last UpdateErrorData: True when the merge and the write both finished, False
    ''' when an exception was caught.
    ''' </summary>
    Private ErrorDataFileUpdated As Boolean = False
    ''' <summary>
    ''' Bare file names, joined to a folder with Path.Combine. The data file and its table are the
    ''' ones the editor's "create dataset" writes (ECMErrorData.xml, table ECMErrorMessage).
    ''' </summary>
    Private ErrorDataFileNameMaster As String = resManagerObjects.GetString("strMELVAVELErrorDataMaster")
    ''' <summary>
    ''' Name of the working file. Initialize and SaveXMLFile join it to the path they are given,
    ''' while UpdateErrorData joins it to the parent folder of its path.
    ''' </summary>
    Private ErrorDataFileName As String = resManagerObjects.GetString("strMELVAVELErrorData")
    ''' <summary>
    ''' Name given to every DataSet built here; WriteXml uses the DataSet name as the root element
    ''' of the file it writes.
    ''' </summary>
    Private Const ErrorDataSetName As String = "ECMErrorData"
    ''' <summary>
    ''' The error table is looked up by this name after each load. If the file's schema has no such
    ''' table, Tables returns Nothing and the next row access fails.
    ''' </summary>
    Private Const ErrorTableName As String = "ECMErrorMessage"
    ''' <summary>
    ''' Folder used by the lazy loads in ErrorLocationInDataTable, ErrorNumberOfDataTableRow and
    ''' GetErrorNumbers. The constructors and the navigation methods overwrite it.
    ''' </summary>
    Private ErrorDataFilePath As String

    ''' <summary>
    ''' ErrorNumber is still 0 when the load runs, so this instance takes the first row of the file.
    ''' If the file cannot be read, Initialize swallows the error and the properties keep their
    ''' defaults. A readable file with an empty table throws from the row lookup instead.
    ''' </summary>
    Public Sub New(ByVal FilePath As String)
        MyBase.New()
        ErrorDataFilePath = FilePath
        LoadErrorInfoFromDataset(FilePath, Me)
    End Sub

    ''' <summary>
    ''' The number is set before the load so that the filter picks that row. A number missing from
    ''' the table makes Select return an empty array, and indexing it throws
    ''' IndexOutOfRangeException.
    ''' </summary>
    Public Sub New(ByVal FilePath As String, _
    ByVal ErrorNumber As Integer, _
    ByVal ErrorCategory As ErrorMessageCategory)
        MyBase.New()
        Me.ErrorNumber = ErrorNumber
        ErrorDataFilePath = FilePath
        LoadErrorInfoFromDataset(FilePath, Me)
    End Sub

    ''' <summary>
    ''' Chaining to New(FilePath) first loads the first row and marks the data as loaded, so the
    ''' second load below reuses the same table. Example: DataRowLocation 3 reads the errNumber of
    ''' the fourth row, say 205, then loads again with the filter errNumber = '205'. Each instance
    ''' reads the file afresh, so edits held only in another instance's memory are not seen here.
    ''' </summary>
    Private Sub New(ByVal FilePath As String, ByVal DataRowLocation As Integer)
        Me.New(FilePath)
        ErrorNumber = ErrorNumberOfDataTableRow(DataRowLocation)
        ErrorDataFilePath = FilePath
        LoadErrorInfoFromDataset(FilePath, Me)
    End Sub

    Private ReadOnly Property MaxNumberOfCauses() As Short
        Get
            Return _mMaxNumberOfCauses
        End Get
    End Property

    Private ReadOnly Property MaxNumberOfSteps() As Short
        Get
            Return _mMaxNumberOfSteps
        End Get
    End Property

    ''' <summary>
    ''' Numbers outside 1 to 10 return vbNullString instead of throwing, which lets Causes loop over
    ''' a fixed range and skip the gaps.
    ''' </summary>
    Private Function GetACause(ByVal CauseNumber As Short) As String

        Select Case CauseNumber
            Case 1
                GetACause = Cause1
            Case 2
                GetACause = Cause2
            Case 3
                GetACause = Cause3
            Case 4
                GetACause = Cause4
            Case 5
                GetACause = Cause5
            Case 6
                GetACause = Cause6
            Case 7
                GetACause = Cause7
            Case 8
                GetACause = Cause8
            Case 9
                GetACause = Cause9
            Case 10
                GetACause = Cause10
            Case Else
                GetACause = vbNullString
        End Select

    End Function

    ''' <summary>
    ''' Same mapping as GetACause, over Step1 to Step10; any other number gives vbNullString.
    ''' </summary>
    Private Function GetAStep(ByVal StepNumber As Short) As String

        Select Case StepNumber
            Case 1
                GetAStep = Step1
            Case 2
                GetAStep = Step2
            Case 3
                GetAStep = Step3
            Case 4
                GetAStep = Step4
            Case 5
                GetAStep = Step5
            Case 6
                GetAStep = Step6
            Case 7
                GetAStep = Step7
            Case 8
                GetAStep = Step8
            Case 9
                GetAStep = Step9
            Case 10
                GetAStep = Step10
            Case Else
                GetAStep = vbNullString
        End Select

    End Function

    ''' <summary>
    ''' Copies one row of the working table into MELVAVELError's properties; every caller passes Me.
    ''' The lookup filters on ErrorNumber, or applies no filter when it is 0, and takes the first
    ''' matching row, so duplicate numbers resolve to the earliest one. When the file could not be
    ''' loaded, nothing changes.
    ''' </summary>
    Private Sub LoadErrorInfoFromDataset(ByVal FilePath As String, ByRef MELVAVELError As MELVAVELErrorMessage)

        Dim sFilterExpression As String
        Dim dRow As System.Data.DataRow

        sFilterExpression = ""

        If (MELVAVELError.ErrorNumber <> 0) Then
            ' Example: ErrorNumber 42 gives the filter errNumber = '42'. A DataTable expression
            ' converts the quoted literal to the column's type before comparing.
            sFilterExpression &= "errNumber = '" & CStr(MELVAVELError.ErrorNumber) & "'"
        End If

        If dsInitialized = False Then
            Initialize(FilePath, True)
        End If

        If (dsInitialized = True) Then

            ' With an empty filter, Select returns every row in table order. With no match it
            ' returns an empty array, and the (0) index throws.
            dRow = dtErrorMessages.Select(sFilterExpression)(0)

            MELVAVELError.ErrorNumber = CInt(dRow.Item("errNumber"))
            ' errCategory is the only column read without a DBNull check, so a row with no
            ' category throws InvalidCastException here. The integer goes into the enum unchecked,
            ' so values past 6 are kept as read.
            MELVAVELError.Category = CInt(dRow.Item("errCategory"))      ' CATEGORY
            ' A null icon falls back to NoIcon, and each text column below falls back to an empty
            ' string. After a successful load, none of the text properties is Nothing.
            If Not IsDBNull(dRow.Item("errIcon")) Then
                MELVAVELError.Icon = CInt(dRow.Item("errIcon"))
            Else
                MELVAVELError.Icon = MELVAVELErrorMessage.ErrorMessageIcon.NoIcon
            End If
            If Not IsDBNull(dRow.Item("errManualModeTitle")) Then
                MELVAVELError.ManualModeTitle = dRow.Item("errManualModeTitle").ToString
            Else
                MELVAVELError.ManualModeTitle = ""
            End If
            If Not IsDBNull(dRow.Item("errManualModeDescription")) Then
                MELVAVELError.ManualModeDescription = dRow.Item("errManualModeDescription").ToString
            Else
                MELVAVELError.ManualModeDescription = ""
            End If
            If Not IsDBNull(dRow.Item("errLinkModeTitle")) Then
                MELVAVELError.LinkModeTitle = dRow.Item("errLinkModeTitle").ToString
            Else
                MELVAVELError.LinkModeTitle = ""
            End If
            If Not IsDBNull(dRow.Item("errLinkModeDescription")) Then
                MELVAVELError.LinkModeDescription = dRow.Item("errLinkModeDescription").ToString
            Else
                MELVAVELError.LinkModeDescription = ""
            End If
            If Not IsDBNull(dRow.Item("errCause1")) Then
                MELVAVELError.Cause1 = dRow.Item("errCause1").ToString
            Else
                MELVAVELError.Cause1 = ""
            End If
            If Not IsDBNull(dRow.Item("errCause2")) Then
                MELVAVELError.Cause2 = dRow.Item("errCause2").ToString
            Else
                MELVAVELError.Cause2 = ""
            End If
            If Not IsDBNull(dRow.Item("errCause3")) Then
                MELVAVELError.Cause3 = dRow.Item("errCause3").ToString
            Else
                MELVAVELError.Cause3 = ""
            End If
            If Not IsDBNull(dRow.Item("errCause4")) Then
                MELVAVELError.Cause4 = dRow.Item("errCause4").ToString
            Else
                MELVAVELError.Cause4 = ""
            End If
            If Not IsDBNull(dRow.Item("errCause5")) Then
                MELVAVELError.Cause5 = dRow.Item("errCause5").ToString
            Else
                MELVAVELError.Cause5 = ""
            End If
            If Not IsDBNull(dRow.Item("errCause6")) Then
                MELVAVELError.Cause6 = dRow.Item("errCause6").ToString
            Else
                MELVAVELError.Cause6 = ""
            End If
            If Not IsDBNull(dRow.Item("errCause7")) Then
                MELVAVELError.Cause7 = dRow.Item("errCause7").ToString
            Else
                MELVAVELError.Cause7 = ""
            End If
            If Not IsDBNull(dRow.Item("errCause8")) Then
                MELVAVELError.Cause8 = dRow.Item("errCause8").ToString
            Else
                MELVAVELError.Cause8 = ""
            End If
            If Not IsDBNull(dRow.Item("errCause9")) Then
                MELVAVELError.Cause9 = dRow.Item("errCause9").ToString
            Else
                MELVAVELError.Cause9 = ""
            End If

            If Not IsDBNull(dRow.Item("errCause10")) Then
                MELVAVELError.Cause10 = dRow.Item("errCause10").ToString
            Else
                MELVAVELError.Cause10 = ""
            End If

            If Not IsDBNull(dRow.Item("errStep1")) Then
                MELVAVELError.Step1 = dRow.Item("errStep1").ToString
            Else
                MELVAVELError.Step1 = ""
            End If
            If Not IsDBNull(dRow.Item("errStep2")) Then
                MELVAVELError.Step2 = dRow.Item("errStep2").ToString
            Else
                MELVAVELError.Step2 = ""
            End If
            If Not IsDBNull(dRow.Item("errStep3")) Then
                MELVAVELError.Step3 = dRow.Item("errStep3").ToString
            Else
                MELVAVELError.Step3 = ""
            End If
            If Not IsDBNull(dRow.Item("errStep4")) Then
                MELVAVELError.Step4 = dRow.Item("errStep4").ToString
            Else
                MELVAVELError.Step4 = ""
            End If
            If Not IsDBNull(dRow.Item("errStep5")) Then
                MELVAVELError.Step5 = dRow.Item("errStep5").ToString
            Else
                MELVAVELError.Step5 = ""
            End If
            If Not IsDBNull(dRow.Item("errStep6")) Then
                MELVAVELError.Step6 = dRow.Item("errStep6").ToString
            Else
                MELVAVELError.Step6 = ""
            End If
            If Not IsDBNull(dRow.Item("errStep7")) Then
                MELVAVELError.Step7 = dRow.Item("errStep7").ToString
            Else
                MELVAVELError.Step7 = ""
            End If
            If Not IsDBNull(dRow.Item("errStep8")) Then
                MELVAVELError.Step8 = dRow.Item("errStep8").ToString
            Else
                MELVAVELError.Step8 = ""
            End If
            If Not IsDBNull(dRow.Item("errStep9")) Then
                MELVAVELError.Step9 = dRow.Item("errStep9").ToString
            Else
                MELVAVELError.Step9 = ""
            End If
            If Not IsDBNull(dRow.Item("errStep10")) Then
                MELVAVELError.Step10 = dRow.Item("errStep10").ToString
            Else
                MELVAVELError.Step10 = ""
            End If

            dRow = Nothing

        End If

    End Sub

    ''' <summary>
    ''' Writes the message into the in-memory table only; the file changes later, when SaveXMLFile
    ''' runs. It matches on column 0 and writes by ordinal, assuming this layout: 0 number, 1
    ''' category, 2 icon, 3 to 6 the titles and descriptions, 7 to 16 causes, 17 to 26 steps. It
    ''' does no lazy load of its own, so the table must already be loaded.
    ''' </summary>
    Private Sub SaveErrorInfoToDataset(ByVal MELVAVELError As MELVAVELErrorMessage)

        Dim dRow As System.Data.DataRow
        Dim newRow As Boolean = True

        For Each dRow In dtErrorMessages.Rows
            ' Exit For means only the first row with this number is updated. CLng throws if column
            ' 0 holds DBNull.
            If CLng(dRow(0)) = MELVAVELError.ErrorNumber Then
                newRow = False

                ' BeginEdit and EndEdit group the assignments, so the row's changes are committed
                ' and checked once, at EndEdit, rather than after each column.
                dRow.BeginEdit()
                With MELVAVELError
                    dRow(1) = .Category
                    dRow(2) = .Icon
                    dRow(3) = .ManualModeTitle
                    dRow(4) = .ManualModeDescription
                    dRow(5) = .LinkModeTitle
                    dRow(6) = .LinkModeDescription
                    dRow(7) = .Cause1
                    dRow(8) = .Cause2
                    dRow(9) = .Cause3
                    dRow(10) = .Cause4
                    dRow(11) = .Cause5
                    dRow(12) = .Cause6
                    dRow(13) = .Cause7
                    dRow(14) = .Cause8
                    dRow(15) = .Cause9
                    dRow(16) = .Cause10
                    dRow(17) = .Step1
                    dRow(18) = .Step2
                    dRow(19) = .Step3
                    dRow(20) = .Step4
                    dRow(21) = .Step5
                    dRow(22) = .Step6
                    dRow(23) = .Step7
                    dRow(24) = .Step8
                    dRow(25) = .Step9
                    dRow(26) = .Step10
                End With
                dRow.EndEdit()
                Exit For
            End If

        Next dRow

        ' A number not found above gets a new row after the last one, so position-based navigation
        ' reaches it last.
        If newRow = True Then

            dRow = dtErrorMessages.NewRow
            With MELVAVELError
                dRow(0) = .ErrorNumber
                dRow(1) = .Category
                dRow(2) = .Icon
                dRow(3) = .ManualModeTitle
                dRow(4) = .ManualModeDescription
                dRow(5) = .LinkModeTitle
                dRow(6) = .LinkModeDescription
                dRow(7) = .Cause1
                dRow(8) = .Cause2
                dRow(9) = .Cause3
                dRow(10) = .Cause4
                dRow(11) = .Cause5
                dRow(12) = .Cause6
                dRow(13) = .Cause7
                dRow(14) = .Cause8
                dRow(15) = .Cause9
                dRow(16) = .Cause10
                dRow(17) = .Step1
                dRow(18) = .Step2
                dRow(19) = .Step3
                dRow(20) = .Step4
                dRow(21) = .Step5
                dRow(22) = .Step6
                dRow(23) = .Step7
                dRow(24) = .Step8
                dRow(25) = .Step9
                dRow(26) = .Step10
            End With
            dtErrorMessages.Rows.Add(dRow)
        End If

    End Sub

    ''' <summary>
    ''' A number not in the table returns Rows.Count, one past the last index. Example: with five
    ''' rows and an unknown number it returns 5. NextErrorMessage then tests 5 &lt; 4, which fails,
    ''' and hands back the same message. PreviousErrorMessage tests 5 &gt; 0 and moves to index 4,
    ''' the last row.
    ''' </summary>
    Private Function ErrorLocationInDataTable(ByVal ErrorNumber As Integer) As Integer
        ' return the ROW number of the error data table associated with the error number
        ' passed into the function.  Initially, an error number located at row 10 of the
        ' table would be in row 9.
        Dim returnValue As Integer

        If dsInitialized = False Then
            Initialize(ErrorDataFilePath, True)
        End If

        Dim dRow As System.Data.DataRow
        Dim I As Integer = 0
        For Each dRow In dtErrorMessages.Rows
            If CLng(dRow(0)) = ErrorNumber Then
                Return I
            End If
            I = I + 1
        Next

        returnValue = I

        Return returnValue
    End Function

    ''' <summary>
    ''' The index is zero-based in the table's current order. An index outside 0 to Rows.Count - 1
    ''' throws from Rows.Item.
    ''' </summary>
    Private Function ErrorNumberOfDataTableRow(ByVal DataRowIndex As Integer) As Integer
        ' return the error number of the error data table at the ROW DataRowIndex.

        If dsInitialized = False Then
            Initialize(ErrorDataFilePath, True)
        End If

        Return CInt(Me.dtErrorMessages.Rows.Item(DataRowIndex).Item("errNumber"))

    End Function

    ''' <summary>
    ''' Reads the master file from the parent folder of FilePath into dsMaster on every call, then
    ''' copies the master row with the same ErrorNumber into MELVAVELError. Unlike
    ''' LoadErrorInfoFromDataset, it always applies the filter, even for 0. No match leaves
    ''' MELVAVELError untouched instead of throwing. Only the object changes; the caller updates the
    ''' working table and file.
    ''' </summary>
    Private Sub RestoreAMessage(ByVal FilePath As String, ByRef MELVAVELError As MELVAVELErrorMessage)
        ' Restores the Data for an Error Message to the information in the Master Error Messages file

        Dim sSourceFileToken As String = Path.Combine(Path.GetDirectoryName(FilePath), ErrorDataFileNameMaster)
        Dim fstream As System.Xml.XmlTextReader
        Dim sFilterExpression As String
        Dim drRow() As System.Data.DataRow

        ' Read the error data from XML file
        dsMaster = New Data.DataSet(ErrorDataSetName)

        ' Read the XML file into a stream
        fstream = New XmlTextReader(sSourceFileToken)

        ' Populate the Schema from the file
        dsMaster.ReadXmlSchema(fstream)

        ' Begin Loading the data into the tables
        ' If this is not issued, there is a GREAT EXPENSE in terms of performance, regarding the loading of data.
        Dim dt As System.Data.DataTable
        For Each dt In dsMaster.Tables
            dt.BeginLoadData()
        Next

        ' Read the data into the data set
        dsMaster.ReadXml(sSourceFileToken)

        ' End Loading the data into the tables; flags the tables that the load is
        ' complete.
        For Each dt In dsMaster.Tables
            ' EndLoadData turns constraint checking back on, so rows in the file that break a
            ' schema constraint raise ConstraintException here.
            dt.EndLoadData()
        Next

        dtErrorMessagesMaster = dsMaster.Tables(ErrorTableName)

        ' This closes only the schema reader. ReadXml opened the file by its path and closed it on
        ' its own.
        fstream.Close()

        ' Built the same way as in LoadErrorInfoFromDataset, so 42 becomes errNumber = '42'.
        sFilterExpression = "errNumber = '" & CStr(MELVAVELError.ErrorNumber) & "'"

        ' locate the row(s) using the filter
        drRow = dtErrorMessagesMaster.Select(sFilterExpression)

        If drRow.Length > 0 Then

            With drRow(0)
                MELVAVELError.ErrorNumber = CInt(.Item("errNumber"))
                MELVAVELError.Category = CInt(.Item("errCategory")) ' CATEGORY
                If Not IsDBNull(.Item("errIcon")) Then
                    MELVAVELError.Icon = CInt(.Item("errIcon"))
                Else
                    MELVAVELError.Icon = MELVAVELErrorMessage.ErrorMessageIcon.NoIcon
                End If
                If Not IsDBNull(.Item("errManualModeTitle")) Then
                    MELVAVELError.ManualModeTitle = .Item("errManualModeTitle").ToString
                Else
                    MELVAVELError.ManualModeTitle = ""
                End If
                If Not IsDBNull(.Item("errManualModeDescription")) Then
                    MELVAVELError.ManualModeDescription = .Item("errManualModeDescription").ToString
                Else
                    MELVAVELError.ManualModeDescription = ""
                End If

                If Not IsDBNull(.Item("errLinkModeTitle")) Then
                    MELVAVELError.LinkModeTitle = .Item("errLinkModeTitle").ToString
                Else
                    MELVAVELError.LinkModeTitle = ""
                End If
                If Not IsDBNull(.Item("errLinkModeDescription")) Then
                    MELVAVELError.LinkModeDescription = .Item("errLinkModeDescription").ToString
                Else
                    MELVAVELError.LinkModeDescription = ""
                End If

                If Not IsDBNull(.Item("errCause1")) Then
                    MELVAVELError.Cause1 = .Item("errCause1").ToString
                Else
                    MELVAVELError.Cause1 = ""
                End If
                If Not IsDBNull(.Item("errCause2")) Then
                    MELVAVELError.Cause2 = .Item("errCause2").ToString
                Else
                    MELVAVELError.Cause2 = ""
                End If
                If Not IsDBNull(.Item("errCause3")) Then
                    MELVAVELError.Cause3 = .Item("errCause3").ToString
                Else
                    MELVAVELError.Cause3 = ""
                End If
                If Not IsDBNull(.Item("errCause4")) Then
                    MELVAVELError.Cause4 = .Item("errCause4").ToString
                Else
                    MELVAVELError.Cause4 = ""
                End If
                If Not IsDBNull(.Item("errCause5")) Then
                    MELVAVELError.Cause5 = .Item("errCause5").ToString
                Else
                    MELVAVELError.Cause5 = ""
                End If
                If Not IsDBNull(.Item("errCause6")) Then
                    MELVAVELError.Cause6 = .Item("errCause6").ToString
                Else
                    MELVAVELError.Cause6 = ""
                End If
                If Not IsDBNull(.Item("errCause7")) Then
                    MELVAVELError.Cause7 = .Item("errCause7").ToString
                Else
                    MELVAVELError.Cause7 = ""
                End If
                If Not IsDBNull(.Item("errCause8")) Then
                    MELVAVELError.Cause8 = .Item("errCause8").ToString
                Else
                    MELVAVELError.Cause8 = ""
                End If
                If Not IsDBNull(.Item("errCause9")) Then
                    MELVAVELError.Cause9 = .Item("errCause9").ToString
                Else
                    MELVAVELError.Cause9 = ""
                End If

                If Not IsDBNull(.Item("errCause10")) Then
                    MELVAVELError.Cause10 = .Item("errCause10").ToString
                Else
                    MELVAVELError.Cause10 = ""
                End If

                If Not IsDBNull(.Item("errStep1")) Then
                    MELVAVELError.Step1 = .Item("errStep1").ToString
                Else
                    MELVAVELError.Step1 = ""
                End If
                If Not IsDBNull(.Item("errStep2")) Then
                    MELVAVELError.Step2 = .Item("errStep2").ToString
                Else
                    MELVAVELError.Step2 = ""
                End If
                If Not IsDBNull(.Item("errStep3")) Then
                    MELVAVELError.Step3 = .Item("errStep3").ToString
                Else
                    MELVAVELError.Step3 = ""
                End If
                If Not IsDBNull(.Item("errStep4")) Then
                    MELVAVELError.Step4 = .Item("errStep4").ToString
                Else
                    MELVAVELError.Step4 = ""
                End If
                If Not IsDBNull(.Item("errStep5")) Then
                    MELVAVELError.Step5 = .Item("errStep5").ToString
                Else
                    MELVAVELError.Step5 = ""
                End If
                If Not IsDBNull(.Item("errStep6")) Then
                    MELVAVELError.Step6 = .Item("errStep6").ToString
                Else
                    MELVAVELError.Step6 = ""
                End If
                If Not IsDBNull(.Item("errStep7")) Then
                    MELVAVELError.Step7 = .Item("errStep7").ToString
                Else
                    MELVAVELError.Step7 = ""
                End If
                If Not IsDBNull(.Item("errStep8")) Then
                    MELVAVELError.Step8 = .Item("errStep8").ToString
                Else
                    MELVAVELError.Step8 = ""
                End If
                If Not IsDBNull(.Item("errStep9")) Then
                    MELVAVELError.Step9 = .Item("errStep9").ToString
                Else
                    MELVAVELError.Step9 = ""
                End If
                If Not IsDBNull(.Item("errStep10")) Then
                    MELVAVELError.Step10 = .Item("errStep10").ToString
                Else
                    MELVAVELError.Step10 = ""
                End If

            End With

        End If

    End Sub

    ''' <summary>
    ''' Stored in the file as its integer, Communications 0 through YellowTriangle 6, so reordering or
    ''' inserting members changes what existing files mean.
    ''' </summary>
    Public Enum ErrorMessageCategory
        Communications
        Motor
        Data
        General
        None
        RedX
        YellowTriangle
    End Enum

    ''' <summary>
    ''' The non-zero values equal MsgBoxStyle Critical, Question, Exclamation and Information, so a
    ''' cast gives the matching message-box icon. The loaders put any integer from the file into
    ''' this enum without checking, so other values survive as read.
    ''' </summary>
    Public Enum ErrorMessageIcon
        NoIcon = 0
        ErrorIcon = 16
        QuestionIcon = 32
        WarningIcon = 48
        InformationIcon = 64
    End Enum

    Public Property ErrorNumber() As Integer
        Get

            Return _mErrorNumber

        End Get
        Set(ByVal value As Integer)

            _mErrorNumber = value

        End Set
    End Property
    Public Property Category() As ErrorMessageCategory
        Get

            Return _mErrorCategory

        End Get
        Set(ByVal Value As ErrorMessageCategory)

            _mErrorCategory = Value

        End Set
    End Property
    Public Property Icon() As ErrorMessageIcon
        Get

            Return _mErrorIcon

        End Get
        Set(ByVal Value As ErrorMessageIcon)

            _mErrorIcon = Value

        End Set
    End Property
    Public Property ManualModeTitle() As String
        Get

            Return _mManualModeTitle

        End Get
        Set(ByVal Value As String)

            _mManualModeTitle = Value

        End Set
    End Property
    Public Property ManualModeDescription() As String
        Get

            Return _mManualModeDescription

        End Get
        Set(ByVal Value As String)

            _mManualModeDescription = Value

        End Set
    End Property
    Public Property LinkModeTitle() As String
        Get

            Return _mLinkModeTitle

        End Get
        Set(ByVal Value As String)

            _mLinkModeTitle = Value

        End Set
    End Property
    Public Property LinkModeDescription() As String
        Get

            Return _mLinkModeDescription

        End Get
        Set(ByVal Value As String)

            _mLinkModeDescription = Value

        End Set
    End Property

    Public Property Cause1() As String
        Get

            Return _mErrorCause1

        End Get
        Set(ByVal Value As String)

            _mErrorCause1 = Value

        End Set
    End Property

    Public Property Cause2() As String
        Get

            Return _mErrorCause2

        End Get
        Set(ByVal Value As String)

            _mErrorCause2 = Value

        End Set
    End Property

    Public Property Cause3() As String
        Get

            Return _mErrorCause3

        End Get
        Set(ByVal Value As String)

            _mErrorCause3 = Value

        End Set
    End Property

    Public Property Cause4() As String
        Get

            Return _mErrorCause4

        End Get
        Set(ByVal Value As String)

            _mErrorCause4 = Value

        End Set
    End Property

    Public Property Cause5() As String
        Get

            Return _mErrorCause5

        End Get
        Set(ByVal Value As String)

            _mErrorCause5 = Value

        End Set
    End Property

    Public Property Cause6() As String
        Get

            Return _mErrorCause6

        End Get
        Set(ByVal Value As String)

            _mErrorCause6 = Value

        End Set
    End Property

    Public Property Cause7() As String
        Get

            Return _mErrorCause7

        End Get
        Set(ByVal Value As String)

            _mErrorCause7 = Value

        End Set
    End Property

    Public Property Cause8() As String
        Get

            Return _mErrorCause8

        End Get
        Set(ByVal Value As String)

            _mErrorCause8 = Value

        End Set
    End Property

    Public Property Cause9() As String
        Get

            Return _mErrorCause9

        End Get
        Set(ByVal Value As String)

            _mErrorCause9 = Value

        End Set
    End Property

    Public Property Cause10() As String
        Get

            Return _mErrorCause10

        End Get
        Set(ByVal Value As String)

            _mErrorCause10 = Value

        End Set
    End Property

    ''' <summary>
    ''' Builds a numbered list of the non-empty causes, one per line, each keeping its own slot
    ''' number. Example: Cause1 "A", Cause2 empty and Cause3 "B" give "1 - A", a newline, "3 - B", a
    ''' newline. Every entry, the last included, ends with vbNewLine. With no causes the result is
    ''' an empty string.
    ''' </summary>
    Public ReadOnly Property Causes() As String
        Get
            Dim causeList As String = ""

            Dim sTemp As String = ""
            For I As Short = 1 To MaxNumberOfCauses
                sTemp = GetACause(I)
                If sTemp <> "" Then
                    causeList &= CStr(I) & " - " & sTemp
                    causeList &= vbNewLine
                End If
            Next I
            Return causeList
        End Get
    End Property

    Public Property Step1() As String
        Get

            Return _mErrorStep1

        End Get
        Set(ByVal Value As String)

            _mErrorStep1 = Value

        End Set
    End Property

    Public Property Step2() As String
        Get

            Return _mErrorStep2

        End Get
        Set(ByVal Value As String)

            _mErrorStep2 = Value

        End Set
    End Property

    Public Property Step3() As String
        Get

            Return _mErrorStep3

        End Get
        Set(ByVal Value As String)

            _mErrorStep3 = Value

        End Set
    End Property

    Public Property Step4() As String
        Get

            Return _mErrorStep4

        End Get
        Set(ByVal Value As String)

            _mErrorStep4 = Value

        End Set
    End Property

    Public Property Step5() As String
        Get

            Return _mErrorStep5

        End Get
        Set(ByVal Value As String)

            _mErrorStep5 = Value

        End Set
    End Property

    Public Property Step6() As String
        Get

            Return _mErrorStep6

        End Get
        Set(ByVal Value As String)

            _mErrorStep6 = Value

        End Set
    End Property

    Public Property Step7() As String
        Get

            Return _mErrorStep7

        End Get
        Set(ByVal Value As String)

            _mErrorStep7 = Value

        End Set
    End Property

    Public Property Step8() As String
        Get

            Return _mErrorStep8

        End Get
        Set(ByVal Value As String)

            _mErrorStep8 = Value

        End Set
    End Property

    Public Property Step9() As String
        Get

            Return _mErrorStep9

        End Get
        Set(ByVal Value As String)

            _mErrorStep9 = Value

        End Set
    End Property

    Public Property Step10() As String
        Get

            Return _mErrorStep10

        End Get
        Set(ByVal Value As String)

            _mErrorStep10 = Value

        End Set
    End Property

    ''' <summary>
    ''' Same format as Causes, over Step1 to Step10. Example: only Step2 set to "C" gives "2 - C"
    ''' followed by a newline.
    ''' </summary>
    Public ReadOnly Property Steps() As String
        Get
            Dim stepList As String = ""

            Dim sTemp As String = ""
            For I As Short = 1 To MaxNumberOfSteps
                sTemp = GetAStep(I)
                If sTemp <> "" Then
                    stepList &= CStr(I) & " - " & sTemp
                    stepList &= vbNewLine
                End If
            Next I
            Return stepList
        End Get
    End Property

    ''' <summary>
    ''' Writes the whole dataset to the data file inside FilePath, with the schema inline
    ''' because every loader here reads the schema from the same file before the data.
    ''' FileMode.Create empties an existing file before WriteXml runs, so a failed write leaves it
    ''' truncated.
    ''' </summary>
    Public Sub SaveXMLFile(ByVal FilePath As String, Optional ByVal ForceInitialize As Boolean = True)

        ' FilePath here is the folder that holds the working file, not the file itself; the file
        ' name comes from the resource string.
        Dim FileWriter As Stream

        ' it is OK to re-initialize the dataset here.  Initializing the table
        ' and thus clearing it will prevent the addition of duplicate data if
        ' the tables are merged.
        If ForceInitialize AndAlso Not dsInitialized Then
            ' The file is read only when nothing is loaded yet, so an already loaded table, with
            ' its in-memory edits, is what gets written. RestoreErrorData and UpdateErrorData pass
            ' False because they have just filled ds themselves, and a read here would replace
            ' that data with the old working file.
            Initialize(FilePath, True)
        End If

        ' Choose a stream to write to
        FileWriter = New FileStream( _
                Path.Combine(FilePath, ErrorDataFileName), _
                FileMode.Create)

        ' Write the xml file contents
        ds.WriteXml(FileWriter, XmlWriteMode.WriteSchema)

        ' Flush should write the buffer through
        FileWriter.Flush()

        ' Close stream to release file resources
        FileWriter.Close()


    End Sub

    ''' <summary>
    ''' Does nothing unless ReadFromFile is True; every call in this class passes True. On success,
    ''' ds, dtErrorMessages and dsInitialized reflect the file. Any exception is swallowed and
    ''' leaves dsInitialized False. By then ds may already be a new, partly filled set, and
    ''' dtErrorMessages may still point at the previous table.
    ''' </summary>
    Public Sub Initialize(ByVal FP As String, Optional ByVal ReadFromFile As Boolean = False)
        ' Routine initializes the error data set from the error data file

        Dim sSourceFileToken As String
        Dim fstream As System.Xml.XmlTextReader

        If ReadFromFile = True Then

            ' Set an error handler for bad loads
            Try
                ' Read the error data from XML file
                sSourceFileToken = Path.Combine(FP, ErrorDataFileName)

                ' A fresh set is built on each read, so a reload never mixes with rows from an
                ' earlier one.
                ds = New Data.DataSet(ErrorDataSetName)


                ' Read the XML file into a stream
                fstream = New XmlTextReader(sSourceFileToken)

                ' Populate the Schema from the file
                ds.ReadXmlSchema(fstream)

                ' Begin Loading the data into the tables
                ' If this is not issued, there is a GREAT EXPENSE in terms of performance, regarding the loading of data.
                Dim dt As System.Data.DataTable
                For Each dt In ds.Tables
                    dt.BeginLoadData()
                Next

                ' Read the data into the data set
                ds.ReadXml(sSourceFileToken)

                ' End Loading the data into the tables; flags the tables that the load is
                ' complete.
                For Each dt In ds.Tables
                    dt.EndLoadData()
                Next

                dtErrorMessages = ds.Tables(ErrorTableName)

                ' Set only after every step above has succeeded, so after a failed read a later
                ' lazy load tries again.
                dsInitialized = True
                fstream.Close()
            Catch ex As Exception
                dsInitialized = False
            End Try

        End If

    End Sub

    ''' <summary>
    ''' Saves this instance's own fields into its own table and rewrites the file in the folder
    ''' FilePath.
    ''' </summary>
    Public Sub SaveMessage(ByVal FilePath As String)
        SaveMessage(FilePath, Me)
    End Sub
    ''' <summary>
    ''' The message goes into this instance's table, not into the table held by ErrorMessage, and
    ''' then this whole table is rewritten to the folder FilePath.
    ''' </summary>
    Public Sub SaveMessage(ByVal FilePath As String, ByVal ErrorMessage As MELVAVELErrorMessage)
        SaveErrorInfoToDataset(ErrorMessage)
        SaveXMLFile(FilePath)
    End Sub

    ''' <summary>
    ''' Returns a new instance built from the last row in table order; twelve rows give index 11. An
    ''' empty table gives -1, and the chained constructor throws while loading its first row.
    ''' </summary>
    Public Function LastErrorMessage(ByVal DataFilePath As String, ByVal ErrorMessage As MELVAVELErrorMessage) As MELVAVELErrorMessage

        ErrorDataFilePath = DataFilePath

        If dsInitialized = False Then
            Initialize(ErrorDataFilePath, True)
        End If

        Return New MELVAVELErrorMessage(ErrorDataFilePath, dtErrorMessages.Rows.Count - 1)
    End Function

    ''' <summary>
    ''' Moves one row forward by table position, not by number order. Example: for the message at
    ''' index 2 of five rows, it returns a new instance for index 3. At index 4 it returns the same
    ''' object it was given, not a copy.
    ''' </summary>
    Public Function NextErrorMessage(ByVal DataFilePath As String, ByVal ErrorMessage As MELVAVELErrorMessage) As MELVAVELErrorMessage
        ' Obtain continuation conditions
        ErrorDataFilePath = DataFilePath

        If dsInitialized = False Then
            Initialize(ErrorDataFilePath, True)
        End If

        Dim intErrorDataTableLocation As Integer = _
            ErrorLocationInDataTable(ErrorMessage.ErrorNumber)

        If intErrorDataTableLocation < dtErrorMessages.Rows.Count - 1 Then
            Return New MELVAVELErrorMessage( _
                    ErrorDataFilePath, _
                    intErrorDataTableLocation + 1)
        Else
            Return ErrorMessage
        End If

    End Function

    ''' <summary>
    ''' The mirror of NextErrorMessage: index 3 yields a new instance for index 2, and index 0
    ''' returns the object passed in. A number missing from the table moves to the last row, as
    ''' traced in ErrorLocationInDataTable.
    ''' </summary>
    Public Function PreviousErrorMessage(ByVal DataFilePath As String, ByVal ErrorMessage As MELVAVELErrorMessage) As MELVAVELErrorMessage
        ' Obtain continuation conditions
        ErrorDataFilePath = DataFilePath

        If dsInitialized = False Then
            Initialize(ErrorDataFilePath, True)
        End If

        Dim intErrorDataTableLocation As Integer = _
            ErrorLocationInDataTable(ErrorMessage.ErrorNumber)

        If intErrorDataTableLocation > 0 Then
            Return New MELVAVELErrorMessage( _
                        ErrorDataFilePath, _
                        intErrorDataTableLocation - 1)
        Else
            Return ErrorMessage
        End If

    End Function

    ''' <summary>
    ''' Joins every errNumber in table order, each followed by "|". Example: rows 101 and 205 give
    ''' "101|205|", and splitting that on "|" leaves a trailing empty element. An empty table gives
    ''' "".
    ''' </summary>
    Public Function GetErrorNumbers() As String
        ' Initialize could cause the existing data to be
        ' lost if called after the dataset is loaded.
        If dsInitialized = False Then
            Initialize(ErrorDataFilePath, True)
        End If

        Dim intIndex As Integer = 0
        Dim strErrorNumbers As String = ""
        Dim dRow As System.Data.DataRow

        For Each dRow In dtErrorMessages.Rows
            strErrorNumbers = strErrorNumbers & Convert.ToString(ErrorNumberOfDataTableRow( _
                    intIndex)) & "|"

            intIndex = intIndex + 1

        Next

        Return strErrorNumbers
    End Function

    ''' <summary>
    ''' Replaces the working data set with the master file's contents and writes it out, dropping
    ''' every edit made to the working data. The master is read from the parent folder of FilePath,
    ''' but SaveXMLFile writes into FilePath itself. Example: for FilePath root\data, the master
    ''' comes from root and the working file lands in root\data. No exception is caught, and
    ''' dsInitialized keeps its earlier value.
    ''' </summary>
    Public Sub RestoreErrorData(ByVal FilePath As String)
        ' Restores the Data for Error Messages to the information in the Master Error Messages file

        ' Read the error data from XML file

        Dim sSourceFileToken As String = Path.Combine(Path.GetDirectoryName(FilePath), ErrorDataFileNameMaster)
        ds = New Data.DataSet(ErrorDataSetName)

        ' Read the XML file into a stream
        Dim fstream As New XmlTextReader(sSourceFileToken)

        ' Populate the Schema from the file
        ds.ReadXmlSchema(fstream)

        ' Begin Loading the data into the tables
        ' If this is not issued, there is a GREAT EXPENSE in terms of performance, regarding the loading of data.
        Dim dt As System.Data.DataTable
        For Each dt In ds.Tables
            dt.BeginLoadData()
        Next

        ' Read the data into the data set
        ds.ReadXml(sSourceFileToken)

        ' End Loading the data into the tables; flags the tables that the load is
        ' complete.
        For Each dt In ds.Tables
            dt.EndLoadData()
        Next

        ' Declare Data Table
        dtErrorMessages = ds.Tables(ErrorTableName)

        fstream.Close()
        ' False stops SaveXMLFile from loading the old working file over the master data just read
        ' into ds.
        SaveXMLFile(FilePath, False)

    End Sub

    ''' <summary>
    ''' Restores this instance from the master and saves it.
    ''' </summary>
    Public Sub RestoreErrorMessage(ByVal FilePath As String)
        RestoreErrorMessage(FilePath, Me)
    End Sub
    ''' <summary>
    ''' Resets ErrorMessage from the master row with its number, then saves it into this instance's
    ''' table and rewrites the file. With no master match, the current values are saved unchanged.
    ''' The master is read from the parent of FilePath, while the save writes into FilePath itself.
    ''' </summary>
    Public Sub RestoreErrorMessage(ByVal FilePath As String, ByVal ErrorMessage As MELVAVELErrorMessage)
        RestoreAMessage(FilePath, ErrorMessage)
        SaveMessage(FilePath, ErrorMessage)
    End Sub

    ''' <summary>
    ''' Adds to the working file every master row whose number it lacks, then writes the result.
    ''' Rows present in both files keep their working values, and working rows absent from the
    ''' master stay. Both files are read from the parent folder of fp, and the write goes back to
    ''' that same folder. Any exception is reported only through ErrorDataFileUpdated, and ds and
    ''' dsMaster may already have been replaced.
    ''' </summary>
    Public Sub UpdateErrorData(ByVal fp As String)
        ' UpdateErrorData gets the master error data, reads it, 
        ' reads the current error data, merges the two, and writes back the 
        ' new error data with any changes brought in.  A deployed system should
        ' never need to run this command because the updated error data is written
        ' to the deployment definition files for deployment of any MELVAVEL software
        ' system.
        Try
            ' Update the MELVAVELErrorMessages table with the XML data
            '
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ' First, load to master message structure dsMaster, dtErrorMessagesMaster
            Dim sSourceFileTokenMaster As String = Path.Combine(Path.GetDirectoryName(fp), ErrorDataFileNameMaster)
            Dim sSourceFileToken As String = Path.Combine(Path.GetDirectoryName(fp), ErrorDataFileName)

            dsMaster = New Data.DataSet(ErrorDataSetName)

            ' Read the XML file into a stream
            Dim fstream As New XmlTextReader(sSourceFileTokenMaster)

            ' Populate the Schema from the file
            dsMaster.ReadXmlSchema(fstream)

            ' Begin Loading the data into the tables
            ' If this is not issued, there is a GREAT EXPENSE in terms of performance, regarding the loading of data.
            Dim dt As System.Data.DataTable
            For Each dt In dsMaster.Tables
                dt.BeginLoadData()
            Next

            ' Read the data into the data set
            dsMaster.ReadXml(sSourceFileTokenMaster)

            ' End Loading the data into the tables; flags the tables that the load is
            ' complete.
            For Each dt In dsMaster.Tables
                dt.EndLoadData()
            Next

            ' Declare Data Table
            dtErrorMessagesMaster = dsMaster.Tables(ErrorTableName)
            fstream.Close()

            ' Next, load to existing data structure ds, dtErrorMessages
            ' Initialize the structures 
            ds = New Data.DataSet(ErrorDataSetName)

            ' Read the XML file into a stream
            Dim fstreamErrors As New XmlTextReader(sSourceFileToken)

            ' Populate the Schema from the file
            ds.ReadXmlSchema(fstreamErrors)

            ' Begin Loading the data into the tables
            ' If this is not issued, there is a GREAT EXPENSE in terms of performance, regarding the loading of data.
            For Each dt In ds.Tables
                dt.BeginLoadData()
            Next

            ' Read the data into the data set
            ds.ReadXml(sSourceFileToken)

            ' End Loading the data into the tables; flags the tables that the load is
            ' complete.
            For Each dt In ds.Tables
                dt.EndLoadData()
            Next

            ' Declare Data Table
            dtErrorMessages = ds.Tables(ErrorTableName)

            fstreamErrors.Close()

            ' Now determine which errors must be added to the current error file.
            ' This are those which are present in the master and not the current error file.
            Dim ErrorDataRowMaster As System.Data.DataRow
            Dim RowCount As Integer = 0
            Dim ErrorDataRow As System.Data.DataRow

            For Each ErrorDataRowMaster In dtErrorMessagesMaster.Rows
                ' Rows.Contains searches the table's primary key, so the working file's schema
                ' must define a single-column key holding the error number. Without a key it
                ' throws MissingPrimaryKeyException, and the Catch abandons the whole update
                ' before anything is written.
                If Not dtErrorMessages.Rows.Contains(ErrorDataRowMaster(0)) Then
                    ' The current table does not contain this master error
                    ErrorDataRow = dtErrorMessages.NewRow
                    With ErrorDataRowMaster
                        ' Columns are copied by ordinal, so the master and working schemas must
                        ' list the same 27 columns in the same order.
                        ErrorDataRow(0) = .Item(0)
                        ErrorDataRow(1) = .Item(1)
                        ErrorDataRow(2) = .Item(2)
                        ErrorDataRow(3) = .Item(3)
                        ErrorDataRow(4) = .Item(4)
                        ErrorDataRow(5) = .Item(5)
                        ErrorDataRow(6) = .Item(6)
                        ErrorDataRow(7) = .Item(7)
                        ErrorDataRow(8) = .Item(8)
                        ErrorDataRow(9) = .Item(9)
                        ErrorDataRow(10) = .Item(10)
                        ErrorDataRow(11) = .Item(11)
                        ErrorDataRow(12) = .Item(12)
                        ErrorDataRow(13) = .Item(13)
                        ErrorDataRow(14) = .Item(14)
                        ErrorDataRow(15) = .Item(15)
                        ErrorDataRow(16) = .Item(16)
                        ErrorDataRow(17) = .Item(17)
                        ErrorDataRow(18) = .Item(18)
                        ErrorDataRow(19) = .Item(19)
                        ErrorDataRow(20) = .Item(20)
                        ErrorDataRow(21) = .Item(21)
                        ErrorDataRow(22) = .Item(22)
                        ErrorDataRow(23) = .Item(23)
                        ErrorDataRow(24) = .Item(24)
                        ErrorDataRow(25) = .Item(25)
                        ErrorDataRow(26) = .Item(26)
                    End With
                    ' RowCount is the master row's position, so each missing row is inserted at
                    ' its master position. Example: for master 1, 2, 3 and working 1, 3, number 2
                    ' goes in at index 1, giving 1, 2, 3. Extra working rows shift later
                    ' positions, and an index past the end appends.
                    dtErrorMessages.Rows.InsertAt(ErrorDataRow, RowCount)
                End If
                RowCount = RowCount + 1
            Next


            ' Save the new data
            SaveXMLFile(Path.GetDirectoryName(sSourceFileToken), False)
            ' Set only after the write succeeds; the Catch sets False, so a failure at any earlier
            ' step leaves False.
            ErrorDataFileUpdated = True

        Catch Exp As Exception

            ErrorDataFileUpdated = False
        End Try

    End Sub

End Class
