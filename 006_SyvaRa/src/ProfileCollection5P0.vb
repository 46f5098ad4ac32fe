Imports SyvaRa.Profile

''' <summary>
''' The rest of ProfileCollection5P0 (Profile.5P0CollectionsCommand.vb): reading back the heatPumpRunMode element that
''' GetXML writes, and the copy that UserMemory and the models take with Clone.
''' </summary>
Partial Public Class ProfileCollection5P0

    ''' <summary>
    ''' Each child is named after a Profile_Run (PreRun, ShortRun, OffDelay) and holds the encoded
    ''' mode name. Names match ignoring case; unknown children are skipped.
    ''' </summary>
    Private Sub LoadHPRunModes(ByVal hpRunModesNode As System.Xml.XmlNode)
        For Each n As System.Xml.XmlNode In hpRunModesNode.ChildNodes
            For Each run As Profile_Run In [Enum].GetValues(GetType(Profile_Run))
                If String.Equals(n.Name, run.ToString, StringComparison.OrdinalIgnoreCase) Then
                    _hpRunModes(run) = GetHPRunMode(UserMemory.Decode(n.InnerText))
                End If
            Next run
        Next n
    End Sub

    ''' <summary>
    ''' A new collection of the same class holding the same profiles, run modes and slew rates,
    ''' taken through this collection's own XML.
    ''' </summary>
    Public Overrides Function Clone() As Object
        Dim copy As ProfileCollection5P0 = CType(Activator.CreateInstance(Me.GetType()), ProfileCollection5P0)
        Dim doc As New System.Xml.XmlDocument
        doc.LoadXml(GetXML())
        copy.LoadData(doc.DocumentElement)
        Return copy
    End Function

End Class
