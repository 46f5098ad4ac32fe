''' <summary>
''' A dialog that lists a NamedValueCollection in a grid for the user to edit each entry's value,
''' then returns OK or Cancel. Assigning Args rebinds the grid, showing only the name and value
''' columns, with name read-only. Pressing Enter while editing a cell acts like OK.
''' </summary>
Public Class frmPromptValues
    Private _args As NamedValueCollection
    Public Property Args() As NamedValueCollection
        Get
            Return _args
        End Get
        Set(ByVal value As NamedValueCollection)
            _args = value
            ' Each assignment rebinds, so the grid always reflects the latest collection.
            BindGridArgs()
        End Set
    End Property

    Private Sub BindGridArgs()
        dgArgs.DataSource = Nothing
        For Each col As C1.Win.C1FlexGrid.Column In dgArgs.Cols
            col.Visible = False
        Next
        dgArgs.Enabled = False
        dgArgs.DataSource = Args
        ' Every bound column starts hidden. Only columns named "name" or "value", matched
        ' regardless of case, are shown again, so other fields of the entries stay out of view.
        For Each col As C1.Win.C1FlexGrid.Column In dgArgs.Cols
            col.Visible = False
            If col.Name.ToLower = "name" Then
                col.Visible = True
                col.Width = 80
                col.AllowEditing = False
            ElseIf col.Name.ToLower = "value" Then
                col.Visible = True
                col.Width = 70
            End If
        Next
        dgArgs.Enabled = True
        dgArgs.Refresh()
    End Sub


    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Setting DialogResult on a modal form ends ShowDialog with that result.
        Hide()
        DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Hide()
        DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub dgArgs_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgArgs.Click

    End Sub

    Private Sub dgArgs_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles dgArgs.KeyDown
    End Sub

    Private Sub dgArgs_KeyDownEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.KeyEditEventArgs) Handles dgArgs.KeyDownEdit
        ' Enter goes through the OK handler, so the dialog returns OK without a click.
        If e.KeyCode = Keys.Enter Then
            btnOk_Click(sender, e)
        End If
    End Sub
End Class
