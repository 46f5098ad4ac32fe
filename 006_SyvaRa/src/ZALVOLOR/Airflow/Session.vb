Namespace ZALVOLOR.Airflow
'------------------------------------------------------------------------------
'This class represents the output of the Session engine.
'
'Usage:
'Include an instance of this object in the GUI object for
'anyone who wants to display Session results.
'
'Things to know:  This object contains a number of other objects
'to hold on to the results of a session:
'    SessionStep:     holds the information for a single step in
'                     a session
'------------------------------------------------------------------------------

''' <summary>
''' This class holds on to a full set of session results.
''' WARNING - THIS CLASS MUST BE SERIALIZABLE IN ORDER TO BE BOUND
''' TO THE SOAP WEB SERVICE.
''' </summary>
''' <remarks></remarks>
<Serializable()> Public Class Session

    'This tells the client what version of the schema the
    'current version of client knows how to load.
    'If the version # returned by XML is incompatible,
    'the client will ask the user to update the client.
    Public Version As String = "1.0"

    Private _info As SessionInfo
    Private _SessionSteps As SessionStepCollection
    ''' <summary>
    ''' Despite its name, this is a zero-based index into SessionSteps; CurrentSessionStepNumber
    ''' gives the one-based form.
    ''' </summary>
    Private _CurrentSession As Integer = 0

#Region " Properties "

    ''' <summary>
    ''' Holds all information needed to create an instance
    ''' of a session.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Info() As SessionInfo
        Get
            Return _info
        End Get
        Set(ByVal Value As SessionInfo)
            _info = Value
        End Set
    End Property

    ''' <summary>
    ''' Used to get/set the session step at the current index.
    ''' </summary>
    ''' <remarks></remarks>
    <Xml.Serialization.XmlIgnore()> Public Property CurrentSessionStep() As SessionStep
        Get
            'return the session step at the currently selected index
            Dim stepValue As SessionStep = Nothing
            ' Only an empty list is guarded; when steps are present, the stored index is used
            ' unchecked.
            If Me.SessionSteps.Count > 0 Then
                stepValue = Me.SessionSteps.Item(CurrentSessionStepIndex)
            End If
            Return stepValue
        End Get
        Set(ByVal Value As SessionStep)
            Me.SessionSteps.Item(CurrentSessionStepIndex) = Value
        End Set
    End Property

    Public Property CurrentSessionStepIndex() As Integer
        Get
            Return _CurrentSession
        End Get
        Set(ByVal Value As Integer)
            ' The index is not range-checked or clamped, and it is not reset when SessionSteps is
            ' replaced.
            _CurrentSession = Value
        End Set
    End Property

    Public ReadOnly Property CurrentSessionStepNumber() As Integer
        Get
            ' One-based for display: index 0 is step 1, and index 4 is step 5.
            Return _CurrentSession + 1
        End Get
    End Property

    Public Property SessionSteps() As SessionStepCollection
        Get
            Return _SessionSteps
        End Get
        Set(ByVal Value As SessionStepCollection)
            _SessionSteps = Value
        End Set
    End Property

#End Region


    ''' <summary>
    ''' Info is stored as given and may be Nothing. The step list always starts empty, with the
    ''' index at 0.
    ''' </summary>
    Public Sub New(ByVal info As SessionInfo)
        _info = info
        _SessionSteps = New SessionStepCollection
    End Sub

    ''' <summary>
    ''' XML serialization needs a parameterless constructor. This one also makes Info and
    ''' SessionSteps non-null, which CurrentSessionStep relies on.
    ''' </summary>
    Public Sub New()
        _info = New SessionInfo
        _SessionSteps = New SessionStepCollection
    End Sub

End Class
End Namespace
