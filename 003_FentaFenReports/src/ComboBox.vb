Public Class BarcodeContentTypeComboBox
    Inherits GridComboBox
    Public Sub New()
        'Nada
    End Sub

    ''' <summary>
    ''' The result is a boxed Integer, not the enum value. With nothing selected it falls back
    ''' to 1.
    ''' </summary>
    Protected Overrides Function GetDataObjectSelected(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Object
        Dim value As String = CStr(ListBox.SelectedItem)
        Dim ret As Integer = 1
        If (Not String.IsNullOrEmpty(value)) Then
            ' Enum.Parse matches names case-sensitively and throws on an unknown name. The
            ' list items come from Enum.GetNames, so they match as long as the list is built
            ' by RetrieveDataList.
            ret = CInt([Enum].Parse(GetType(DrawableBarcode.BarCodeContentType), value))
        End If
        Return ret
    End Function

    ''' <summary>
    ''' The list is rebuilt from CurrentLabelType on every call, so a change of label type shows
    ''' up the next time the list is built.
    ''' </summary>
    Protected Overrides Sub RetrieveDataList(ByVal context As System.ComponentModel.ITypeDescriptorContext)

        Dim items As New List(Of String)
        Dim optionNames As String() = [Enum].GetNames(GetType(DrawableBarcode.BarCodeContentType))
        For i As Integer = 0 To optionNames.Length - 1
            'If Current Label is for Distributor
            'Then remove from underlying Datalist all options containing "FROMFILE" - harmless this time around, but throws pointless errors on incompatible label fields
            If Not ReportsShared.CurrentLabelType = Global.FentaFen.Reports.ReportDesigner.Label_Type.Distributor OrElse Not optionNames(i).ToUpper.Contains("FROMFILE") Then
                items.Add(optionNames(i))
            End If
        Next
        Me.DataList = items
    End Sub
End Class

''' <summary>
''' This is a marker attribute with no members. It can be applied only to fields and properties.
''' </summary>
<AttributeUsage(AttributeTargets.Field Or AttributeTargets.Property)> _
Public Class ListAttribute
End Class

Public Class ImageContentTypeComboBox
    Inherits GridComboBox
    Public Sub New()
        'Nada
    End Sub
    ''' <summary>
    ''' As with barcodes, the default is 1 and the result is an Integer rather than an
    ''' ImageContentType.
    ''' </summary>
    Protected Overrides Function GetDataObjectSelected(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Object
        Dim value As String = CStr(Me.ListBox.SelectedItem)
        Dim ret As Integer = 1
        If Not String.IsNullOrEmpty(value) Then
            ret = CInt([Enum].Parse(GetType(DrawableImage.ImageContentType), value))
        End If
        Return ret
    End Function

    Protected Overrides Sub RetrieveDataList(ByVal context As System.ComponentModel.ITypeDescriptorContext)

        Dim items As New List(Of String)
        Dim optNames As String() = [Enum].GetNames(GetType(DrawableImage.ImageContentType))
        For i As Integer = 0 To optNames.Length - 1
            'If Current Label is for Distributor
            'Then remove from underlying Datalist all options containing "FROMFILE," otherwise Distributor labels will throw strange, pointless errors when printing
            If Not ReportsShared.CurrentLabelType = Global.FentaFen.Reports.ReportDesigner.Label_Type.Distributor OrElse Not optNames(i).ToUpper.Contains("FROMFILE") Then
                items.Add(optNames(i))
            End If
        Next
        Me.DataList = items
    End Sub
End Class

Public Class TextContentTypeComboBox
    Inherits GridComboBox

    Public Sub New()
        'Nada
    End Sub
    Protected Overrides Function GetDataObjectSelected(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Object
        Dim value As String = CStr(Me.ListBox.SelectedItem)
        Dim ret As Integer = 1
        If Not String.IsNullOrEmpty(value) Then
            ret = CInt([Enum].Parse(GetType(DrawableText.TextContentType), value))
        End If
        Return ret
    End Function

    Protected Overrides Sub RetrieveDataList(ByVal context As System.ComponentModel.ITypeDescriptorContext)

        Dim items As New List(Of String)
        Dim optNames As String() = [Enum].GetNames(GetType(DrawableText.TextContentType))
        For i As Integer = 0 To optNames.Length - 1

            If ReportsShared.CurrentLabelType = Global.FentaFen.Reports.ReportDesigner.Label_Type.Distributor AndAlso optNames(i).ToUpper.Contains("FROMFILE") Then
                'If Current Label is for Distributor
                'Then keep options containing "FROMFILE" to allow for filename based Distributor text rendering
                items.Add(optNames(i))
            Else
                items.Add(optNames(i))
            End If

        Next
        Me.DataList = items
    End Sub
End Class
