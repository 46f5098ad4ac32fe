''' <summary>
''' Dialog that asks for a group and a serial number: pressing OK copies both text boxes into the
''' Group and SerialNumber properties, sets the result to OK and hides the form, so the caller reads
''' the properties after the dialog returns.
''' </summary>
Public Class dlgEnterGroupAndSerialNumber
    ''' <summary>
    ''' Holds Nothing until OK is pressed or the caller assigns it, and assigning it does not fill
    ''' the text box.
    ''' </summary>
    Private _Group As String
    Private _SerialNumber As String

    ' ****************************************************************************************************************************
    ' ****************************************************************************************************************************
    Public Property Group() As String
        Get
            Return _Group
        End Get
        Set(ByVal value As String)
            _Group = value
        End Set
    End Property

    ' ****************************************************************************************************************************
    ' ****************************************************************************************************************************
    Public Property SerialNumber() As String
        Get
            Return _SerialNumber
        End Get
        Set(ByVal value As String)
            _SerialNumber = value
        End Set
    End Property

    ' ****************************************************************************************************************************
    ' ****************************************************************************************************************************
    Private Sub cmdOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        ' Text is copied exactly as typed, with no trimming or checks, so an empty box gives an
        ' empty string.
        Group = txtGroup.Text
        SerialNumber = txtSerialNumber.Text

        Me.DialogResult = DialogResult.OK
        Me.Hide()
    End Sub

    ' ****************************************************************************************************************************
    ' ****************************************************************************************************************************
    Private Sub dlgEnterGroupAndSerialNumber_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Puts the cursor in the group box so typing starts there.
        txtGroup.Focus()
    End Sub
End Class
