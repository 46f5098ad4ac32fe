Public Class ECM_Model_DEC_Star : Inherits ECM_Model_5P0

#Region "Public"

    ''' <summary>
    ''' The chained constructor runs first and loads MPTs with an empty path when neither flag
    ''' is set, so MapPath is used only if that load left both flags false.
    ''' </summary>
    Public Sub New(ByVal MapPath As String)
        Me.New(New UserMemoryDECStar(MapPath))
        If m_mptsLoaded = False AndAlso m_groupsLoaded = False Then
            LoadMPTsAndGroups(MapPath)
        End If

        InitFields()
    End Sub

    ''' <summary>
    ''' For working with EE.  Other than working with EE data, do
    ''' not use this constructor.
    ''' </summary>
    ''' 
    Public Sub New(ByVal EE As UserMemoryDECStar)
        'Check if MPT settings are Loaded
        If m_mptsLoaded = False AndAlso m_groupsLoaded = False Then
            LoadMPTsAndGroups("")
        End If
        m_EE = EE
        InitFields()

    End Sub

#Region "Overrides"

    Public Overrides ReadOnly Property MotorProductType() As UserMemory.ProductTypes
        Get
            Return UserMemory.ProductTypes.DEC_Star
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Returns the horse power for the given string horse power.
    ''' </summary>
    Public Overrides Function GetHorsePower(ByVal strHP As String) As Short
        'Declare a variable called HP of type Short
        Dim HP As Short = Nothing

        'Depending on the string, determine the horse power value.
        Select Case strHP.ToUpper
            ' Matching ignores case. Any other string, including an empty one, throws
            ' InvalidEnumArgumentException. A null strHP throws before the Select is reached.
            Case "ONEHALF" : HP = Convert.ToInt16(4)
            Case "THREEQUARTER" : HP = Convert.ToInt16(5)
            Case "THREEQUARTEREXTRASPECIAL" : HP = Convert.ToInt16(69)
            Case Else : Throw New ComponentModel.InvalidEnumArgumentException
        End Select

        Return HP
    End Function

#End Region

End Class
