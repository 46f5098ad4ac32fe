Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Windows.Forms.Design

''' <summary>
''' A property grid editor that drops down a list to pick a value from. A subclass fills DataList
''' in RetrieveDataList and turns the picked ListBox item into the value in GetDataObjectSelected.
''' </summary>
Public Class GridComboBox
    Inherits UITypeEditor

    Protected ListBox As New ListBox
    Protected DataList As List(Of String) = New List(Of String)
    Private _EditorService As IWindowsFormsEditorService

    Public Sub New()
        ListBox.BorderStyle = BorderStyle.None
        AddHandler ListBox.Click, AddressOf ListBox_Click
    End Sub

    Public Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As UITypeEditorEditStyle
        Return UITypeEditorEditStyle.DropDown
    End Function

    Public Overrides Function EditValue(ByVal context As ITypeDescriptorContext, ByVal provider As IServiceProvider, ByVal value As Object) As Object
        If provider Is Nothing Then Return value
        _EditorService = CType(provider.GetService(GetType(IWindowsFormsEditorService)), IWindowsFormsEditorService)
        If _EditorService Is Nothing Then Return value

        RetrieveDataList(context)
        ListBox.Items.Clear()
        ListBox.Items.AddRange(DataList.ToArray())
        ListBox.SelectedItem = If(value Is Nothing, Nothing, value.ToString())
        ListBox.Height = ListBox.ItemHeight * Math.Min(Math.Max(DataList.Count, 1), 12) + 4

        _EditorService.DropDownControl(ListBox)
        If ListBox.SelectedItem Is Nothing Then Return value
        Return GetDataObjectSelected(context)
    End Function

    Private Sub ListBox_Click(ByVal sender As Object, ByVal e As EventArgs)
        If _EditorService IsNot Nothing Then _EditorService.CloseDropDown()
    End Sub

    ''' <summary>
    ''' The value for the item picked in ListBox.
    ''' </summary>
    Protected Overridable Function GetDataObjectSelected(ByVal context As ITypeDescriptorContext) As Object
        Return ListBox.SelectedItem
    End Function

    ''' <summary>
    ''' Fills DataList with the items to offer.
    ''' </summary>
    Protected Overridable Sub RetrieveDataList(ByVal context As ITypeDescriptorContext)
    End Sub

End Class
