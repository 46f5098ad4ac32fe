' A dialog for writing and testing an expression. The caller sets Args, which binds its named
' values to the grid, and sets Expression, which fills the text box; Load fills the operator and
' function lists. Double-clicking an operator, a function or a grid cell in column 1 inserts that
' text at the caret. Verify evaluates the current text against the Args values with
' ExpressionEngine. Save copies the text back into Expression and returns OK, while Close returns
' Cancel and leaves Expression as it was.
Option Explicit On 

Imports System.Windows.Forms

Public Class frmExpressionBuilder
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Verify enumerates this outside its Try block, so Args must be set before Verify is clicked.
    ''' </summary>
    Dim _args As NamedValueCollection
    Dim _expression As String

    Public Property Expression() As String
        Get
            Return _expression
        End Get
        Set(ByVal Value As String)
            _expression = Value
            ' Keeps the text box in step, so the dialog opens showing the expression it was given;
            ' Save's own assignment rewrites the same text.
            txtExpression.Text = Value
        End Set
    End Property

    Public Property Args() As NamedValueCollection
        Get
            Return _args
        End Get
        Set(ByVal Value As NamedValueCollection)
            _args = Value
            ' Every assignment rebinds the grid, so replacing the collection refreshes the visible
            ' rows.
            BindGridArgs()
        End Set
    End Property

    'Creates and populates a row (set of subitems) for an already existing listview item
    Public Sub ListViewMakeRow(ByVal lvw As System.Windows.Forms.ListView, ByVal item_title As String, ByVal imageIndex As Integer, ByVal ParamArray subitem_titles() As String)
        Dim item As ListViewItem

        'add new item 
        item = lvw.Items.Add(item_title)

        'for each subitem
        Dim sub_title As String
        ' Each subitem becomes a column after the title, and the double-click handlers read
        ' SubItems(1), the first of these, so callers must pass at least one.
        For Each sub_title In subitem_titles
            'add the subitem to the new item
            If imageIndex > -1 Then
                item.ImageIndex = imageIndex
                item.SubItems.Add(sub_title)
            Else
                item.SubItems.Add(sub_title)
            End If
        Next
    End Sub

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

#End Region

    Private Sub frmExpressionBuilder_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.FillOperators()
        Me.FillFunctions()
    End Sub

    Private Sub BindGridArgs()
        dgArgs.DataSource = Nothing
        Dim col As C1.Win.C1FlexGrid.Column

        'Set all columns invisible
        For Each col In dgArgs.Cols
            col.Visible = False
        Next

        ' The grid stays disabled while it is rebound and its columns are rearranged, and is
        ' enabled again afterwards.
        dgArgs.Enabled = False
        dgArgs.DataSource = Args

        ' Binding regenerates the columns from Args, so visibility is applied again; only "name"
        ' (read-only) and "value" (editable), matched case-insensitively, stay visible.
        For Each col In dgArgs.Cols
            col.Visible = False
            If col.Name.ToLower = "name" Then
                col.Visible = True
                col.Width = 80
                col.AllowEditing = False
            ElseIf col.Name.ToLower = "value" Then
                col.Caption = "Value (Dec)"
                col.Visible = True
                col.Width = 70
            End If
        Next
        dgArgs.Enabled = True
        dgArgs.Refresh()
    End Sub

    ''' <summary>
    ''' The title is the label the user sees, and the subitem is the text inserted into the
    ''' expression.
    ''' </summary>
    Private Sub FillOperators()
        ListViewMakeRow(listOperators, "Add (x + y)", 2, "+")
        ListViewMakeRow(listOperators, "Divide (x / y)", 2, "/")
        ListViewMakeRow(listOperators, "Exponentiate (x ^ y)", 2, "^")
        ListViewMakeRow(listOperators, "Multiply (x * y)", 2, "*")
        ListViewMakeRow(listOperators, "Subtract (x - y)", 2, "-")
        ListViewMakeRow(listOperators, "Binary AND (x AND y)", 2, "AND")
        ListViewMakeRow(listOperators, "Binary OR (x OR y)", 2, "OR")
        ListViewMakeRow(listOperators, "Binary XOR (x XOR y)", 2, "XOR")
        ListViewMakeRow(listOperators, "Equal (x = y)", 2, "=")
        ListViewMakeRow(listOperators, "Greater Than (x > y)", 2, ">")
        ListViewMakeRow(listOperators, "Greater Than or Equal (x >= y)", 2, ">=")
        ListViewMakeRow(listOperators, "Less Than (x < y)", 2, "<")
        ListViewMakeRow(listOperators, "Less Than or Equal (x <= y)", 2, "<=")

    End Sub

    Private Sub FillFunctions()
        ListViewMakeRow(listFunctions, "LN(number)", 0, "LN(number)")
        ListViewMakeRow(listFunctions, "LOG(number)", 0, "LOG(number)")
        ListViewMakeRow(listFunctions, "EXP(number)", 0, "EXP(number)")
        ListViewMakeRow(listFunctions, "POW(number,power)", 0, "POW(number,power)")
        ListViewMakeRow(listFunctions, "IIF(contition,truepart,falsepart)", 0, "IIF(contition,truepart,falsepart)")
        ListViewMakeRow(listFunctions, "BYTE(number,position)", 0, "BYTE(number,position)")
        ListViewMakeRow(listFunctions, "BYTEL(number)", 0, "BYTEL(number)")
        ListViewMakeRow(listFunctions, "BYTEH(number)", 0, "BYTEH(number)")
        ListViewMakeRow(listFunctions, "SHIFTL (number,bits)", 0, "SHIFTL(number,bits)")
        ListViewMakeRow(listFunctions, "SHIFTR (number,bits)", 0, "SHIFTR(number,bits)")

    End Sub

    Private Sub listOperators_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles listOperators.DoubleClick
        If listOperators.SelectedItems.Count > 0 Then
            ' SelectedText replaces any highlighted text, or inserts at the caret when nothing is
            ' selected.
            txtExpression.SelectedText = listOperators.SelectedItems(0).SubItems(1).Text
        End If
    End Sub
    Private Sub listFunctions_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles listFunctions.DoubleClick
        If listFunctions.SelectedItems.Count > 0 Then
            txtExpression.SelectedText = listFunctions.SelectedItems(0).SubItems(1).Text
        End If
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Hide()
        Me.DialogResult = DialogResult.Cancel
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Expression = txtExpression.Text
        Me.Hide()
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub btnVerify_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnVerify.Click
        Dim exEngine As New ExpressionEngine
        Dim hTbl As New Hashtable
        Dim value As Double
        Dim hexStr As String

        ' Hashtable.Add throws on a repeated key, so names in Args must be unique.
        For Each arg As NamedValue In Me.Args
            hTbl.Add(arg.Name, arg.Value)
        Next

        Try
            value = exEngine.Evaluate(txtExpression.Text, hTbl)
            Try
                ' CInt rounds and throws when the value is outside Int32 range, which gives "N/A";
                ' for example, 255.6 becomes 256 and shows "&H100", and -1 shows "&HFFFFFFFF".
                hexStr = "&H" & Hex(CInt(value))
            Catch ex As Exception
                hexStr = "N/A"
            End Try
            MsgBox("Result (Dec) = " & value & vbCrLf & vbCrLf & "Result (Hex) = " & hexStr, MsgBoxStyle.Information)
        Catch ex As Exception
            ' Errors raised while evaluating, such as a bad expression, are shown as a warning
            ' instead of a result.
            MsgBox(ex.Message.ToString, MsgBoxStyle.Exclamation)
        End Try
    End Sub

    Private Sub frmExpressionBuilder_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Dim onePercent As Double
        With ClientSize
            ' The three panes take 32%, 35% and 32% of the client width; at a width of 800,
            ' onePercent is 8, giving 256, 280 and 256 pixels.
            onePercent = .Width / 100
            dgArgs.Width = Convert.ToInt32(onePercent * 32)
            listFunctions.Width = Convert.ToInt32(onePercent * 35)
            listOperators.Width = Convert.ToInt32(onePercent * 32)
        End With

    End Sub

    Private Sub dgArgs_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgArgs.DoubleClick
        ' Text is inserted only when a row is selected and the current column is 1.
        If dgArgs.RowSel > -1 AndAlso dgArgs.Col = 1 Then
            txtExpression.SelectedText = dgArgs(dgArgs.RowSel, 1).ToString
        End If
    End Sub

    Private Sub dgArgs_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgArgs.Click

    End Sub
End Class
