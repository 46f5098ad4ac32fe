''' <summary>
''' The serial traffic log window: a read-only text box that shows each logged entry on its own
''' line, coloured by its class (sent, received, error). CommManager (SetLogWindow) and
''' ECMApplication (LogControl) write to it. While LogPaused is set, entries are not shown.
''' </summary>
Public Class ComPortLogControl
    Inherits RichTextBox

    Public Enum LogClass
        Log
        Msg
        Debug
        Send
        Receive
        transmission
        Outbound
        Inbound
        Command
        Response
        Exception
        Error_
        Failure_High
        Success_Low
    End Enum

    Public Enum CommandType
        None
        Other
        nonMacro
        TIB_A
        TIB_c
        TIB_f
        TIB_G
        TIB_H
        TIB_J
        TIB_N
        TIB_P
        TIB_R
        TIB_t
        TIB_W
        TIB_X
        tib_PWD
        tib_set_freq_duty_cycle
        tib_set_opto_groups
        tib_turn_on_24v
    End Enum

    Public Sub New()
        MyBase.New()
        Me.ReadOnly = True
        Me.WordWrap = False
    End Sub

    Public Property LogPaused As Boolean

    Public Sub Log(ByVal lgClass As LogClass, ByVal msg As String, Optional ByVal lgType As CommandType = CommandType.None)
        ' CommManager may log from a worker thread; the text box is written on its own thread.
        If Me.InvokeRequired Then
            Me.BeginInvoke(New Action(Of LogClass, String, CommandType)(AddressOf Log), lgClass, msg, lgType)
            Return
        End If
        If LogPaused Then Return

        If msg Is Nothing Then msg = ""
        If Not msg.EndsWith(vbLf) Then msg &= vbCrLf
        Me.SelectionStart = Me.TextLength
        Me.SelectionLength = 0
        Me.SelectionColor = ClassColor(lgClass)
        Me.AppendText(msg)
        Me.SelectionColor = Me.ForeColor
        Me.ScrollToCaret()
    End Sub

    Private Function ClassColor(ByVal lgClass As LogClass) As Color
        Select Case lgClass
            Case LogClass.Send, LogClass.transmission, LogClass.Outbound, LogClass.Command
                Return Color.Blue
            Case LogClass.Receive, LogClass.Inbound, LogClass.Response, LogClass.Success_Low
                Return Color.DarkGreen
            Case LogClass.Exception, LogClass.Error_, LogClass.Failure_High
                Return Color.Red
            Case Else
                Return Me.ForeColor
        End Select
    End Function

End Class
