''' <summary>
''' class to handle boilerplate XML generation
''' </summary>
''' <remarks></remarks>
Public Class XMLBuilder
    ''' <summary>
    ''' Each indent level adds four spaces.
    ''' </summary>
    Private Const XMLIndentSpaces As Int16 = 4
    Private _xmlString As New System.Text.StringBuilder
    Private _indent As Int16
    Sub New(Optional ByVal destXML As String = "", Optional ByVal indentSpaces As Int16 = 0)
        Me.New(New System.Text.StringBuilder(destXML), indentSpaces)
    End Sub
    Sub New(ByVal destXML As System.Text.StringBuilder, Optional ByVal indentSpaces As Int16 = 0)
        ' The builder is kept rather than copied, so appends show in the caller's builder too.
        _xmlString = destXML
        _indent = indentSpaces
    End Sub
    ReadOnly Property Indent() As Int16
        Get
            Return _indent
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return XMLString
    End Function
    ReadOnly Property XMLString() As String
        Get
            Return _xmlString.ToString
        End Get
    End Property
    ReadOnly Property XMLStringBuilder() As Text.StringBuilder
        Get
            Return _xmlString
        End Get
    End Property
    Public Sub AddIndentLevel()
        _indent += XMLIndentSpaces
    End Sub
    Public Sub RemoveIndentLevel()
        ' There is no lower bound, so an extra close makes _indent negative, and the next indented
        ' append throws ArgumentOutOfRangeException.
        _indent -= XMLIndentSpaces
    End Sub
    Public Sub AppendXML(ByVal newXML As String)
        _xmlString.Append(" "c, _indent) 'add a leading space for each indent
        _xmlString.AppendLine(newXML)
    End Sub
    Public Sub AppendXMLElement(ByVal name As String, ByVal value As String)
        _xmlString.Append(" "c, _indent)
        ' Only the value is escaped, so "a<b" becomes "a&lt;b"; the name goes in unchanged.
        _xmlString.AppendFormat("<{0}>{1}</{0}>", name, System.Security.SecurityElement.Escape(value))
        _xmlString.AppendLine()
    End Sub
    Public Sub AppendXMLOpenElement(ByVal name As String)
        AppendXML(String.Format("<{0}>", name))
        ' The indent rises after the open tag and falls before the close tag, so children sit one
        ' level deeper and the close tag lines up with the open one.
        addIndentLevel()
    End Sub
    Public Sub AppendXMLCloseElement(ByVal name As String)
        RemoveIndentLevel()
        AppendXML(String.Format("</{0}>", name))
    End Sub
    Public Sub AppendPlainText(ByVal text As String)
        ' Adds no indent and no line break.
        _xmlString.Append(text)
    End Sub
    Public Sub AppendLine()
        _xmlString.AppendLine()
    End Sub
End Class
