Imports System.Xml
Imports System.Xml.Serialization
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
<Serializable()> _
Public Class Command
    Implements ICloneable

    'Variables
    Private _name As String
    Private _protocolVersion As String
    Private _commandType As CommandTypes
    Private _commandMode As CommandModes
    Private _byteDefinitions As ByteDefinitionCollection
    Private _length As Integer
    Private _arguments As ArgumentCollection
    Private _commandResponses As CommandResponseCollection
    Private _sendat As Double
    Private _delayAfterSend As Double = 0.0
    Private _showUnfriendly As Boolean = False
    Private _showUnfAsDec As Boolean = False
    Private _helpText As String
    Private _promptArgs As Boolean = False
    Private expressionArgs As NamedValueCollection

#Region "Constructors"

    Public Sub New()

        ' The collections are created here because ArgumentCount, IsFullyQualified and
        ' CmdToByteArray use them without a Nothing check. Their setters must not be given
        ' Nothing.
        _arguments = New ArgumentCollection
        _byteDefinitions = New ByteDefinitionCollection
        _commandResponses = New CommandResponseCollection
        expressionArgs = New NamedValueCollection
        _sendat = 0

    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Property Name
    ''' </summary>
    Public Property Name() As String
        Get
            Return _name
        End Get
        Set(ByVal Value As String)
            _name = Value
        End Set

    End Property

    ''' <summary>
    ''' Property Protocol Version
    ''' </summary>
    Public Property ProtocolVersion() As String
        Get
            Return _protocolVersion
        End Get
        Set(ByVal Value As String)
            _protocolVersion = Value
        End Set

    End Property

    ''' <summary>
    ''' Enumeration for CommandType
    ''' </summary>
    Public Enum CommandTypes
        Protocol
        Meta
    End Enum

    ''' <summary>
    ''' Enumeration for CommandMode
    ''' </summary>
    Public Enum CommandModes
        Send
        Receive
        Generic
    End Enum

    ''' <summary>
    ''' Property Command Type
    ''' </summary>
    <XmlElement(ElementName:="CommandType", Type:=GetType(Command.CommandTypes))> _
    Public Property CommandType() As CommandTypes
        Get
            Return _commandType
        End Get
        Set(ByVal Value As CommandTypes)
            _commandType = Value
        End Set

    End Property

    ''' <summary>
    ''' Property Command Mode
    ''' </summary>
    <XmlElement(ElementName:="CommandModes", Type:=GetType(Command.CommandModes))> _
    Public Property CommandMode() As CommandModes
        Get
            Return _commandMode
        End Get
        Set(ByVal Value As CommandModes)
            _commandMode = Value
        End Set

    End Property

    ''' <summary>
    ''' ArgumentCount is a property used to
    ''' show the number of Arguments in the collection.
    ''' </summary>
    Public ReadOnly Property ArgumentCount() As Integer
        Get
            Return _arguments.Count
        End Get
    End Property

    ''' <summary>
    ''' Argument collection accessor
    ''' </summary>
    Public Property Arguments() As ArgumentCollection
        Get
            Arguments = _arguments
        End Get
        Set(ByVal Value As ArgumentCollection)
            _arguments = Value
        End Set

    End Property

    ''' <summary>
    ''' Command response collection accessor
    ''' </summary>
    ''' 
    Public Property CommandReponses() As CommandResponseCollection
        Get
            Return _commandResponses
        End Get
        Set(ByVal Value As CommandResponseCollection)
            _commandResponses = Value
        End Set

    End Property
    ''' <summary>
    ''' ByteDefinintions - property allows access to _byteDefinitions collection
    ''' </summary>
    Public Property ByteDefinintions() As ByteDefinitionCollection
        Get
            Return _byteDefinitions
        End Get
        Set(ByVal Value As ByteDefinitionCollection)
            _byteDefinitions = Value
        End Set

    End Property

    ''' <summary>
    ''' Length property is a property which defines how many data bytes the command is comprised of
    ''' </summary>
    Public Property Length() As Integer
        Get
            Return _length
        End Get
        Set(ByVal Value As Integer)
            _length = Value
        End Set

    End Property


    ''' <summary>
    ''' IsFullyQualified will be used to tell
    ''' if the command has all parameters properly defined and is ready for conversion to byte array
    '''  </summary>
    Public ReadOnly Property IsFullyQualified() As Boolean
        Get

            If _arguments.Count = 0 Then
                Return True
            Else
                For Each arg As Argument In _arguments
                    ' A blank value counts as missing. Byte definitions and prompted values are
                    ' not checked. With no arguments the command always counts as ready.
                    If arg.Value Is Nothing OrElse arg.Value.ToString() = "" Then
                        Return False
                    End If

                Next
                Return True
            End If

        End Get
    End Property

    ''' <summary>
    ''' DelayAfterSend indicates how long command should wait after sending it.
    '''  </summary>
    Public Property DelayAfterSend() As Double
        Get
            Return _delayAfterSend
        End Get
        Set(ByVal Value As Double)
            _delayAfterSend = Value
        End Set

    End Property

    ''' <summary>
    ''' SendAt indicates which Character Tag the ByteArray
    ''' will be inserted into
    '''  </summary>
    Public Property SendAt() As Double
        Get
            Return _sendat
        End Get
        Set(ByVal Value As Double)
            _sendat = Value
        End Set

    End Property

    ''' <summary>
    ''' ShowUnfriendly is used to override the current display for the command
    ''' on the TreeView.  It allows the display of the byte values in the format
    ''' of a command string.  This string may be sent to a target application for
    ''' controller function.
    ''' </summary>
    Public Property AlwaysShowUnfriendly() As Boolean
        Get
            Return _showUnfriendly
        End Get
        Set(ByVal Value As Boolean)
            _showUnfriendly = Value
        End Set

    End Property

    ''' <summary>
    ''' ShowUnfriendlyAsDecimal is used to controll the showing of the unfriendly byte
    ''' actions as either decimal or Hex.  This has been provided as a work around to the
    ''' problem of DisplayCommand() in the MD2 VB UI form application.
    ''' </summary>
    Public Property ShowUnfriendlyAsDecimal() As Boolean
        Get
            Return _showUnfAsDec
        End Get
        Set(ByVal Value As Boolean)
            _showUnfAsDec = Value
        End Set

    End Property

    ''' <summary>
    ''' HelpText is a string property which may be used to supply an explanation as
    ''' to the purpose of the command and the meaning of the arguments.
    ''' </summary>
    Public Property HelpText() As String
        Get
            Return _helpText
        End Get
        Set(ByVal Value As String)
            _helpText = Value
        End Set

    End Property

    ''' <summary>
    ''' property PromptArgs indicates if a prompting dialog should be displayed when
    ''' this command is attempted to be sent to confirm or change the arguments.
    ''' </summary>
    Public Property PromptArgs() As Boolean
        Get
            Return _promptArgs
        End Get
        Set(ByVal Value As Boolean)
            _promptArgs = Value
        End Set

    End Property

#End Region

#Region "Methods"

    Private Function GetArgValues(ByVal showParen As Boolean, Optional ByVal Friendly As Boolean = True) As String

        Dim s As String = ""
        Dim numargs As Integer = Me.Arguments.Count
        Dim args As Integer = 0

        'only try to make string if there are args
        If numargs > 0 Then
            If showParen Then s = "("

            For Each arg As Argument In Me.Arguments
                ' A comma follows every value except the last. For example, values 5 and 20 give
                ' "(5,20)" with showParen. No arguments give "" even with showParen.
                If (args + 1) >= numargs Then
                    If Friendly Then
                        s += arg.Value
                    Else
                        s += arg.GetUnfriendlyValue()
                    End If
                Else
                    If Friendly Then
                        s += arg.Value + ","
                    Else
                        s += arg.GetUnfriendlyValue() + ","
                    End If
                End If

                args += 1
            Next

            If showParen Then s += ")"
        End If

        Return s

    End Function


    Public Sub RemoveExpressionPrompts()

        ' Once this is cleared, Argument and Formula bytes go back to using arg.Value.
        expressionArgs.Clear()

    End Sub


    ''' <summary>
    ''' CmdToByteArray is a method for converting the Command object into a
    ''' byte array.  It checks each byteDefinition according to its byteType
    ''' and assigns the appropriate values.  The byteArray is created according
    ''' to the command's length.
    ''' </summary>
    Public Function CmdToByteArray() As Byte()

        Dim iCalculator As New ExpressionEngine

        ' The size comes from Length, not from the definitions, so every Position must lie in 0 to
        ' Length - 1. A Length of 0 gives an empty array.
        Dim byteArray(_length - 1) As Byte

        Dim vars As New Hashtable

        Try


            'Begin inserting values into arrary.
            Dim lastSummedIndex As Integer = -1

            Dim valueText As String = Nothing

            ' Receive commands never prompt. The dialog shows only when PromptArgs is set and
            ' there is at least one argument.
            If Me.CommandMode <> CommandModes.Receive _
            AndAlso (Me.PromptArgs _
            And Me.Arguments.Count > 0) Then
                'we are going to prompt the user for values
                'to put into the arguments before we create
                'the byte array.
                Dim frmPrompt As New frmPromptValues()

                expressionArgs.Clear()
                For Each arg As Argument In Me.Arguments
                    Dim nv As New NamedValue()
                    nv.Name = arg.Name

                    ' Entries from an earlier prompt are replaced here, and RemoveExpressionPrompts
                    ' empties the list. While it holds entries, Argument and Formula bytes take
                    ' their values from it instead of arg.Value, in every mode.
                    expressionArgs.Add(nv)
                Next

                frmPrompt.Args = expressionArgs

                frmPrompt.ShowDialog()
                frmPrompt.Close()

            End If

            ' Definitions are filled in collection order, not position order, so every data byte
            ' must come before the first checksum definition. Otherwise it is still 0 when summed.
            For Each bd As ByteDefinition In _
                        Me.ByteDefinintions
                Select Case bd.ByteType
                    Case ByteDefinition.ByteTypes.Constant

                        ' A blank constant gives 0.
                        If Trim(bd.Value) = "" Then
                            byteArray(bd.Position) = 0
                        Else

                            byteArray(bd.Position) = Convert.ToByte(bd.Value)
                        End If


                    Case ByteDefinition.ByteTypes.Argument

                        For Each arg As Argument In Me.Arguments

                            ' Names match here regardless of case.
                            If UCase(bd.Value) = UCase(arg.Name) Then
                                If expressionArgs.Count > 0 Then
                                    For Each nv As NamedValue In expressionArgs
                                        If nv.Name = arg.Name Then
                                            byteArray(bd.Position) = _
                                            Convert.ToByte(nv.Value)

                                            Exit For
                                        End If
                                    Next

                                    ' With prompted values the scan goes on after a match, so the
                                    ' last argument whose name matches wins. Without them the
                                    ' first match is used. If no argument matches, the byte stays
                                    ' 0.
                                    Continue For
                                Else
                                    byteArray(bd.Position) = Convert.ToByte(arg.Value)
                                    Exit For
                                End If

                            End If

                        Next


                    Case ByteDefinition.ByteTypes.Formula

                        'Now need to handle the values so that their names are
                        'added as well.
                        If expressionArgs.Count > 0 Then
                            For Each nv As NamedValue In expressionArgs
                                ' Hashtable.Add throws on a repeated name, which reaches the
                                ' caller as ApplicationException.
                                vars.Add(nv.Name, nv.Value)
                            Next
                        Else
                            For Each arg As Argument In Me.Arguments
                                vars.Add(arg.Name, arg.Value)
                            Next
                        End If

                        If Trim(bd.Value) = "" Then
                            valueText = "0"
                        Else
                            valueText = bd.Value
                        End If

                        ' A blank formula is evaluated as "0". Results outside 0 to 255 raise
                        ' OverflowException.
                        byteArray(bd.Position) = _
                        Convert.ToByte(iCalculator.Evaluate(valueText, vars))
                        ' vars is rebuilt for each formula byte and must be empty again before the
                        ' next one or the Receive step below.
                        vars.Clear()


                    Case ByteDefinition.ByteTypes.Ignore
                        ' Ignore bytes are sent as the fixed value in the definition, and blank
                        ' means 0.
                        If Trim(bd.Value) = "" Then
                            valueText = "0"
                        Else
                            valueText = bd.Value
                        End If
                        byteArray(bd.Position) = Convert.ToByte(valueText)


                    Case ByteDefinition.ByteTypes.ReceiveValue
                        ' When sending, a ReceiveValue byte carries its stored value. In Receive
                        ' mode the same value feeds the Byte variables below.
                        If Trim(bd.Value) = "" Then
                            valueText = "0"
                        Else
                            valueText = bd.Value
                        End If
                        byteArray(bd.Position) = Convert.ToByte(valueText)


                    Case ByteDefinition.ByteTypes.CheckSumV1Low
                        ' Only the first checksum byte sets the range, and every later checksum
                        ' byte reuses it. For example, with Low at position 6 and High at 7, both
                        ' sum bytes 0 to 5.
                        If lastSummedIndex < 0 Then lastSummedIndex = bd.Position - 1
                        byteArray(bd.Position) = ChecksumV1Low(byteArray, lastSummedIndex)

                    Case ByteDefinition.ByteTypes.CheckSumV1High
                        If lastSummedIndex < 0 Then lastSummedIndex = bd.Position - 1
                        byteArray(bd.Position) = ChecksumV1High(byteArray, lastSummedIndex)

                    Case ByteDefinition.ByteTypes.CheckSumFletcherLow
                        If lastSummedIndex < 0 Then lastSummedIndex = bd.Position - 1
                        byteArray(bd.Position) = ChecksumFletcherLow(byteArray, lastSummedIndex)

                    Case ByteDefinition.ByteTypes.CheckSumFletcherHigh
                        If lastSummedIndex < 0 Then lastSummedIndex = bd.Position - 1
                        byteArray(bd.Position) = ChecksumFletcherHigh(byteArray, lastSummedIndex)

                End Select
            Next

            'After complete we will create a Values hashtable for the command
            'we use a clone to avoid changing the original
            'and update the command's arguments values with the evaluation
            If Me.CommandMode = CommandModes.Receive Then
                ' Only the clone's byte definitions are read. Argument values are written back to
                ' this command's own Arguments.
                Dim c As Command = CType(Me.Clone(), Command)

                For Each bd As ByteDefinition In c.ByteDefinintions
                    If bd.ByteType = ByteDefinition.ByteTypes.ReceiveValue Then
                        ' Each ReceiveValue byte becomes a variable named Byte plus its position,
                        ' and a blank value means 0. For example, position 3 with value 17 gives
                        ' Byte3 = 17 for the argument formulas.
                        vars.Add("Byte" & bd.Position, IIf(Trim(bd.Value) = "", 0, bd.Value))
                    End If
                Next

                For Each arg As Argument In Me.Arguments
                    If Trim(arg.Formula) <> "" Then
                        arg.Value = iCalculator.Evaluate(arg.Formula, vars).ToString()
                    End If
                Next

                vars.Clear()

            End If

            'Return the byte array
            Return byteArray


        Catch ex As OverflowException
            ' Convert.ToByte throws OverflowException for values outside 0 to 255. It passes
            ' through unwrapped so ToString can still show the command. Any other failure, such as
            ' a non-numeric value or a Position beyond Length - 1, becomes ApplicationException
            ' carrying only the message.
            Throw ex
        Catch ex As Exception
            Throw New ApplicationException(ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Function UnfriendlyString() provides a string of the values of the command in
    ''' bytes separated by commas.  Returns a string which is sendable to a controller
    ''' </summary>
    Public Function UnfriendlyString() As String

        ' Meta commands have no bytes, so CmdToByteArray is never called for them.
        If Me.CommandType = CommandTypes.Meta Then
            Return ""
        End If

        Try

            ' Building the bytes may open the prompt dialog, and for Receive commands it rewrites
            ' argument values from their formulas. Displaying a command therefore changes state.
            Dim byteArray() As Byte = Me.CmdToByteArray()
            Dim str As String = ""
            If Me._showUnfAsDec Then
                For i As Integer = 0 To _length - 1
                    If i = _length - 1 Then
                        str = str & byteArray(i).ToString()
                    Else
                        str = str & byteArray(i).ToString() & ","
                    End If
                Next
            Else
                For i As Integer = 0 To _length - 1
                    If i = _length - 1 Then
                        ' X2 gives two upper-case hex digits per byte. For example, bytes 1 and
                        ' 255 show as 01,FF here, or as 1,255 in decimal mode.
                        str = str & byteArray(i).ToString("X2")
                    Else
                        str = str & byteArray(i).ToString("X2") & ","
                    End If
                Next
            End If


            Return str

        Catch ex As OverflowException
            Throw ex
        Catch ex As Exception
            Throw New ApplicationException(ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Function FriendlyString provides a string of the command name
    ''' followed by the values of its arguments within parentheses.
    ''' Returns a non-sendable string.
    ''' </summary>
    Public Function FriendlyString() As String

        Return Me.Name + GetArgValues(True, True)

    End Function

    ''' <summary>
    ''' ToString returns a string used to display the command
    ''' </summary>
    Public Overrides Function ToString() As String


        Try
            Dim str As String
            If _showUnfriendly = True Then

                If Me.CommandType = CommandTypes.Meta Then
                    str = Me.FriendlyString()
                Else
                    ' For example, "Vol(5),01,05" is the friendly part and then the byte list,
                    ' joined by a comma.
                    str = Me.FriendlyString() & "," & Me.UnfriendlyString
                End If


            Else
                ' Without AlwaysShowUnfriendly only the name is shown, and no bytes are built.
                str = Me.Name
            End If
            Return str

        Catch ex As OverflowException
            ' Overflow in any byte turns into this marker instead of an exception, so the display
            ' still gets a label.
            Return Me.FriendlyString + "  -  ~~ERROR~~"

        Catch ex As Exception
            Throw New ApplicationException(ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' ChecksumV1Low and ChecksumV1High are the standard methods for 
    ''' calculating 1 and 2 byte checksums
    ''' </summary>
    Public Function ChecksumV1Low(ByVal message() As Byte, ByVal lastIndex As Integer) As Byte
        Dim retChecksum As Integer = 0
        Dim i As Int16

        ' Convert.ToInt16 throws OverflowException when lastIndex is above 32767.
        For i = 0 To Convert.ToInt16(lastIndex)
            retChecksum = retChecksum + message(i)
        Next i
        ' lastIndex is the last index included, not a count, so message must hold lastIndex + 1
        ' bytes. A lastIndex of -1 sums nothing and gives 0. For example, bytes 16,32,240 sum to
        ' 288, giving 32 here and 1 from ChecksumV1High.
        Return Convert.ToByte(retChecksum Mod 256)
    End Function

    Public Function ChecksumV1High(ByVal message() As Byte, ByVal lastIndex As Integer) As Byte
        Dim retChecksum As Integer = 0
        Dim i As Int16

        For i = 0 To Convert.ToInt16(lastIndex)
            retChecksum = retChecksum + message(i)
        Next i
        ' Convert.ToByte throws OverflowException once the sum reaches 65536, which needs at least
        ' 258 bytes. ToString shows that case as an error marker.
        Return Convert.ToByte(Int(retChecksum / 256))
    End Function

    ''' <summary>
    ''' ChecksumFletcherLow and ChecksumFletcherHigh are the standard methods
    ''' for calculating a Fletcher's Checksum; ChecksumFletcherHigh returns
    ''' the checksum as high byte followed by the low byte which is a standard
    ''' expected for Sharp TV's.
    ''' </summary>
    Public Function ChecksumFletcherLow(ByVal message() As Byte, ByVal lastIndex As Integer) As Byte

        Dim sum1 As Integer = 0
        Dim sum2 As Integer = 0
        Dim i As Int16
        Dim chksum As Byte

        For i = 0 To Convert.ToInt16(lastIndex)
            ' Reducing Mod 255 on every step keeps both sums below 255, so long messages cannot
            ' overflow the Integer.
            sum1 = (sum1 + message(i)) Mod 255
            sum2 = (sum1 + sum2) Mod 255
        Next

        ' The result is 1 to 255, never 0. For example, bytes 1,2 leave sum1 = 3 and sum2 = 4, so
        ' this returns 255 - 7 = 248.
        chksum = Convert.ToByte(255 - ((sum1 + sum2) Mod 255))

        Return chksum

    End Function

    Public Function ChecksumFletcherHigh(ByVal message() As Byte, ByVal lastIndex As Integer) As Byte

        Dim sum1 As Integer = 0
        Dim sum2 As Integer = 0
        Dim i As Int16
        Dim tempchk As Byte
        Dim chksum As Byte

        For i = 0 To Convert.ToInt16(lastIndex)
            sum1 = (sum1 + message(i)) Mod 255
            sum2 = (sum1 + sum2) Mod 255
        Next

        tempchk = Convert.ToByte(255 - ((sum1 + sum2) Mod 255))

        ' With the same bytes 1,2 this gives 255 - ((3 + 248) Mod 255) = 4. Appending 248 and then
        ' 4 to the data brings both running sums to 0 Mod 255.
        chksum = Convert.ToByte(255 - ((sum1 + (Convert.ToInt16(tempchk))) Mod 255))

        Return chksum

    End Function

    ''' <summary>
    ''' Clone method is used to create a new command object
    ''' which will be before command to send to controller
    ''' with user edited argument values from prompts for sending.
    ''' </summary>
    Public Function Clone() As Object Implements System.ICloneable.Clone

        Dim mstream As New MemoryStream()
        Dim formatter As New BinaryFormatter()

        ' BinaryFormatter copies the whole object graph, so every type reachable from the fields
        ' must be marked Serializable. The copy shares no collections with this command, including
        ' expressionArgs.
        formatter.Serialize(mstream, Me)
        mstream.Seek(0, SeekOrigin.Begin)

        Dim newC As Command = CType(formatter.Deserialize(mstream), Command)

        mstream.Close()

        Return newC

    End Function

#End Region

End Class

'''****************************************************************************************************  
'''<summary>CommandCollection</summary>  
''' 
'''CommandCollection contains a collection of Command Objects.  The CommandCollection class is used
'''in both the Bank object's collection of Commands and ReceiveCommands as well as in the Module's 
'''Command collection.
<Serializable()> _
Public Class CommandCollection
    Inherits CollectionBase

#Region "Constructors"

    ''' <summary>
    ''' Empty default constructor used for serialization/deserialization
    ''' </summary>
    Public Sub New()

    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' add takes a Command Object as an argument and adds it to the Commands Collection
    ''' </summary>
    Public Function Add(ByVal oCommand As Command) As Integer
        Return Me.InnerList.Add(oCommand)
    End Function

    ''' <summary>
    ''' remove takes a Command Object as an argument and removes it from the Collection.
    ''' </summary>
    Public Sub Remove(ByVal oCommand As Command)
        ' DataChanged is raised before the removal, so handlers still see the old contents. Add
        ' raises nothing.
        RaiseEvent DataChanged()
        Me.InnerList.Remove(oCommand)
    End Sub

    ''' <summary>
    ''' access to specific command by index
    ''' </summary>
    <XmlElement("Command")> _
    Default Public Property Item(ByVal index As Integer) As Command

        Get
            Return CType(Me.InnerList(index), Command)
        End Get

        Set(ByVal Value As Command)
            ' The event is raised before the replacement, as in Remove.
            RaiseEvent DataChanged()
            Me.InnerList(index) = Value
        End Set

    End Property

#End Region

#Region "Events"

    Event DataChanged()
#End Region


End Class


'''****************************************************************************************************  
'''<summary>CommandResponse</summary>  
''' 
'''CommandResponse
<Serializable()> _
Public Class CommandResponse

#Region "Variables"

    Private _name As String

#End Region

#Region "Constructors"

    Public Sub New()

    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Property Name
    ''' </summary>
    Public Property Name() As String
        Get
            Return _name
        End Get
        Set(ByVal Value As String)
            _name = Value
        End Set

    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' ToString returns a string used to display the CommandResponse 
    ''' </summary>
    Public Overrides Function ToString() As String

        Return Name

    End Function

#End Region

End Class

'''****************************************************************************************************  
'''<summary>CommandResponseCollection</summary>  
''' 
'''CommandResponseCollection contains a collection of CommandResponse Objects.
<Serializable()> _
Public Class CommandResponseCollection
    Inherits CollectionBase

#Region "Methods"

    ''' <summary>
    ''' add takes a CommandResponse Object as an argument and adds it to the Collection
    ''' </summary>
    Public Function Add(ByVal oCommandResponse As CommandResponse) As Integer
        Return Me.InnerList.Add(oCommandResponse)
    End Function

    ''' <summary>
    ''' remove takes a CommandResponse Object as an argument and removes it from the Collection.
    ''' </summary>
    Public Sub Remove(ByVal oCommandResponse As CommandResponse)
        Me.InnerList.Remove(oCommandResponse)
    End Sub

    ''' <summary>
    ''' access to specific CommandResponse by index
    ''' </summary>
    <XmlElement("CommandResponse")> _
    Default Public Property Item(ByVal index As Integer) As CommandResponse

        Get
            Return CType(Me.InnerList(index), CommandResponse)
        End Get

        Set(ByVal Value As CommandResponse)
            Me.InnerList(index) = Value
        End Set

    End Property

#End Region

End Class
