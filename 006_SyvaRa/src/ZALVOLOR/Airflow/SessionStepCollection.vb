Imports System.Xml.Serialization

Namespace ZALVOLOR.Airflow
''' <summary>
''' Allows you to manage multiple comfort settings
''' </summary>
<Serializable()> _
Public Class SessionStepCollection
    Inherits CollectionBase
    Implements ICloneable


    Public Sub New()
        MyBase.New()
    End Sub


    ''' <summary>
    ''' Clones every step, so the new collection shares no step objects with SessionSteps. Passing
    ''' Nothing throws.
    ''' </summary>
    Public Sub New(ByVal SessionSteps As SessionStepCollection)
        MyBase.New()

        For Each step1 As SessionStep In SessionSteps
            Me.Add(CType(step1.Clone, SessionStep))
        Next
    End Sub

    Public Overridable Function Clone() As Object Implements ICloneable.Clone
        Dim ms As New System.IO.MemoryStream
        Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter 'work around .net 3.5 issue with SOAPFormatter
        'serialize the object
        bf.Serialize(ms, Me)
        'move the stream pointer to the beginning
        ms.Seek(0, IO.SeekOrigin.Begin)
        'deserialize the object and return the result
        Dim obj As SessionStepCollection
        obj = DirectCast(bf.Deserialize(ms), SessionStepCollection)
        'close the memory stream
        ms.Close()
        Return obj
    End Function

    Public Function Add(ByVal sessionStep As SessionStep) As Integer
        Return InnerList.Add(sessionStep)
    End Function

    ''' <summary>
    ''' Matches by reference, so removing a clone leaves the original in place. A step not in the
    ''' list is ignored.
    ''' </summary>
    Public Sub Remove(ByVal sessionStep As SessionStep)
        InnerList.Remove(sessionStep)
    End Sub

    <XmlElement("SessionStep")> _
    Default Public Property Item(ByVal index As Integer) As SessionStep
        Get
            Return CType(InnerList(index), SessionStep)
        End Get
        Set(ByVal value As SessionStep)
            InnerList(index) = value
        End Set
    End Property
End Class
End Namespace
