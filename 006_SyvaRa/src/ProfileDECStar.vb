' Builds a profile whose base receives a blank name and the heat-pump mode, then applies the
' caller's name and mode, and fills a private table with a fresh run setting for each of pre-run,
' short run and off delay.
Imports SyvaRa.Profile

Public Class ProfileDECStar
    Inherits Profile5P0

    Private _runDictionary As New Dictionary(Of Profile_Run, ProfileRun5P0)


    Public Sub New(Optional ByVal name As String = "", Optional ByVal mode As Profile_Mode = Profile_Mode.Cool_Heat_Pump)
        MyBase.New("", Profile_Mode.Cool_Heat_Pump)
        Me.Name = name
        Me.Mode = mode
        Me.InitializeRunSettings()
    End Sub


    Private Sub InitializeRunSettings()
        Me._runDictionary.Clear()
        Me._runDictionary.Add(Profile_Run.PreRun, New ProfileRun5P0())
        Me._runDictionary.Add(Profile_Run.ShortRun, New ProfileRun5P0())
        Me._runDictionary.Add(Profile_Run.OffDelay, New ProfileRun5P0())
    End Sub


End Class
