Imports SyvaRa.Profile

''' <summary>
''' The rest of ProfileCollection5P0 (Profile.2.vb): reading back the heatPumpRunMode element that
''' GetXML writes.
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

End Class
