Imports System.IO
Imports System.Windows.Forms
Imports SyvaRa
Imports Xunit
Imports ZALVOLOR.MacroObjects

Public Class MacroTests

    Private Shared Function Def(ByVal type As ByteDefinition.ByteTypes, ByVal position As Integer, Optional ByVal value As String = Nothing) As ByteDefinition
        Dim bd As New ByteDefinition
        bd.ByteType = type
        bd.Position = position
        bd.Value = value
        Return bd
    End Function

    Private Shared Function Arg(ByVal name As String, ByVal value As String, Optional ByVal formula As String = Nothing) As Argument
        Dim a As New Argument
        a.Name = name
        a.Value = value
        a.Formula = formula
        Return a
    End Function

    ' A send command: header, an argument byte, the argument times 4 split by formulas, Fletcher checksum.
    Private Shared Function SetSpeed(ByVal speed As String) As Command
        Dim c As New Command
        c.Name = "SetSpeed"
        c.Length = 6
        c.Arguments.Add(Arg("Speed", speed))
        c.ByteDefinintions.Add(Def(ByteDefinition.ByteTypes.Constant, 0, "16"))
        c.ByteDefinintions.Add(Def(ByteDefinition.ByteTypes.Argument, 1, "speed"))
        c.ByteDefinintions.Add(Def(ByteDefinition.ByteTypes.Formula, 2, "BYTEH(Speed*4)"))
        c.ByteDefinintions.Add(Def(ByteDefinition.ByteTypes.Formula, 3, "BYTEL(Speed*4)"))
        c.ByteDefinintions.Add(Def(ByteDefinition.ByteTypes.CheckSumFletcherLow, 4))
        c.ByteDefinintions.Add(Def(ByteDefinition.ByteTypes.CheckSumFletcherHigh, 5))
        Return c
    End Function

    <Fact>
    Public Sub MacroFileManager_SavesAndLoadsMacrosByTypeAndProductType()
        Dim root As String = Path.Combine(Path.GetTempPath(), "macrotests-" & Guid.NewGuid().ToString("N"))
        Dim mfm As New MacroFileManager
        mfm.UserFilesPath = Path.Combine(root, "user")
        mfm.ProtocolFilesPath = Path.Combine(root, "protocol")
        Directory.CreateDirectory(mfm.UserFilesPath)
        Directory.CreateDirectory(mfm.ProtocolFilesPath)
        Try
            Dim products() As String = {CInt(UserMemory.ProductTypes.X13).ToString(), CInt(UserMemory.ProductTypes.ENDURA).ToString(), Nothing}
            Dim names() As String = {"Fan", "Pump", "Any"}
            Dim macros As New MacroCollection
            For i As Integer = 0 To 2
                Dim m As New Macro
                m.Name = names(i)
                m.MotorProductType = products(i)
                m.Commands.Add(SetSpeed("200"))
                macros.Add(m)
            Next
            mfm.SaveMacros(macros, MacroFileManager.ExtensionOptions.MacroExtension)
            Dim protocol As New Macro
            protocol.Name = "V2"
            protocol.Commands.Add(SetSpeed("1"))
            mfm.SaveMacro(protocol, MacroFileManager.ExtensionOptions.ProtocolExtension)

            Dim loaded As MacroCollection = mfm.GetMacros(MacroFileManager.MacroTypeOptions.Macro, UserMemory.ProductTypes.X13)
            Assert.Equal({"Any", "Fan"}, loaded.Cast(Of Macro)().Select(Function(m) m.Name).OrderBy(Function(n) n))
            ' The commands come back whole: the same bytes as before saving.
            Assert.Equal(SetSpeed("200").CmdToByteArray(), loaded(0).Commands(0).CmdToByteArray())

            Dim protocols As MacroCollection = mfm.GetMacros(MacroFileManager.MacroTypeOptions.Protocol)
            Assert.Equal(1, protocols.Count)
            Assert.Equal("V2", protocols(0).Commands(0).ProtocolVersion)
        Finally
            Directory.Delete(root, True)
        End Try
    End Sub

    <Fact>
    Public Sub ExpressionEngine_EvaluatesWithArguments()
        Dim engine As New ExpressionEngine
        Dim args As New Hashtable
        args.Add("Speed", 1200)
        Assert.Equal(4 + 176 * 2 + 1, engine.Evaluate("BYTEH(Speed) + BYTEL(Speed) * 2 + IIF(Speed >= 1000, 1, 0)", args))
        Assert.Equal(17.0, engine.Evaluate("(X - 1) * &h4 + 1", 5))
    End Sub

    <Theory>
    <InlineData("10 - 4 - 3", 3.0)>
    <InlineData("8 / 4 / 2", 1.0)>
    <InlineData("-A + 10", 4.0)>
    Public Sub ExpressionEngine_GroupsEqualPrecedenceFromTheLeft(ByVal expression As String, ByVal expected As Double)
        Dim args As New Hashtable
        args.Add("A", 6)
        Assert.Equal(expected, New ExpressionEngine().Evaluate(expression, args))
    End Sub

    <Theory>
    <InlineData("-5-3", -8.0)>
    <InlineData("(-5-3) * 2", -16.0)>
    Public Sub ExpressionEngine_SubtractsAfterANegativeNumber(ByVal expression As String, ByVal expected As Double)
        Assert.Equal(expected, New ExpressionEngine().Evaluate(expression, New Hashtable))
    End Sub

    <Fact>
    Public Sub ExpressionEngine_RejectsMalformedExpressions()
        Dim engine As New ExpressionEngine
        Dim args As New Hashtable
        args.Add("Speed", 1200)
        Assert.Contains("Unrecognized expression 'Sped'", Assert.ThrowsAny(Of Exception)(Sub() engine.Evaluate("Sped * 2", args)).Message)
        Assert.Contains("Mismatched parenthesis", Assert.ThrowsAny(Of Exception)(Sub() engine.Evaluate("(Speed + 1)) * 2", args)).Message)
    End Sub

    <Fact>
    Public Sub Command_BuildsBytesAndMatchesResponse()
        ' 200 * 4 = 800 = &H0320.
        Dim sent() As Byte = SetSpeed("200").CmdToByteArray()
        Assert.Equal(New Byte() {16, 200, 3, 32}, sent.Take(4).ToArray())
        ' With both Fletcher bytes appended, both running sums come to 0 modulo 255.
        Dim sum1, sum2 As Integer
        For Each b As Byte In sent
            sum1 = (sum1 + b) Mod 255
            sum2 = (sum2 + sum1) Mod 255
        Next
        Assert.Equal(0, sum1)
        Assert.Equal(0, sum2)

        ' The expected reply: header, two data bytes, V1 checksum; the argument is read from the data.
        Dim reply As New Command
        reply.Name = "SpeedReply"
        reply.CommandMode = Command.CommandModes.Receive
        reply.Length = 5
        reply.Arguments.Add(Arg("RPM", Nothing, "Byte1*256+Byte2"))
        reply.ByteDefinintions.Add(Def(ByteDefinition.ByteTypes.Constant, 0, "16"))
        reply.ByteDefinintions.Add(Def(ByteDefinition.ByteTypes.ReceiveValue, 1))
        reply.ByteDefinintions.Add(Def(ByteDefinition.ByteTypes.ReceiveValue, 2))
        reply.ByteDefinintions.Add(Def(ByteDefinition.ByteTypes.CheckSumV1Low, 3))
        reply.ByteDefinintions.Add(Def(ByteDefinition.ByteTypes.CheckSumV1High, 4))

        ' As the reader does: each definition takes the received byte, and the command rebuilt from
        ' them must be the received frame (its checksum recomputed).
        Dim received() As Byte = {16, 3, 32, 51, 0}
        For i As Integer = 0 To reply.ByteDefinintions.Count - 1
            reply.ByteDefinintions(i).Value = received(i).ToString()
        Next
        Assert.Equal(received, reply.CmdToByteArray())
        Assert.Equal("800", reply.Arguments(0).Value)

        Dim corrupted() As Byte = {16, 3, 33, 51, 0}
        For i As Integer = 0 To reply.ByteDefinintions.Count - 1
            reply.ByteDefinintions(i).Value = corrupted(i).ToString()
        Next
        Assert.NotEqual(corrupted, reply.CmdToByteArray())
    End Sub

    <Fact>
    Public Sub Command_SentTwiceWithPromptsTakesTheSecondValue()
        Dim c As Command = SetSpeed("200")
        c.PromptArgs = True
        Dim typed As Double = 50
        ' Types the speed into the prompt and confirms it, as the user does.
        Dim answer As EventHandler = Sub(sender, e)
                                         Dim f As frmPromptValues = Application.OpenForms.OfType(Of frmPromptValues)().FirstOrDefault(Function(p) p.Visible)
                                         If f Is Nothing Then Return
                                         f.Args(0).Value = typed
                                         f.DialogResult = DialogResult.OK
                                     End Sub
        AddHandler Application.Idle, answer
        Try
            Assert.Equal(New Byte() {16, 50, 0, 200}, c.CmdToByteArray().Take(4).ToArray())
            typed = 100
            Assert.Equal(New Byte() {16, 100, 1, 144}, c.CmdToByteArray().Take(4).ToArray())
        Finally
            RemoveHandler Application.Idle, answer
        End Try
    End Sub

    <Fact>
    Public Sub MacroAndGroup_NewOnesReadTheirEditStampInAnyCulture()
        Dim previous As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("fr-FR")
        Try
            Assert.InRange(New Macro().LastEdited, Now.AddMinutes(-1), Now.AddMinutes(1))
            Assert.InRange(New Group().LastEdited, Now.AddMinutes(-1), Now.AddMinutes(1))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = previous
        End Try
    End Sub

    <Fact>
    Public Sub PromptValues_ReturnsTheValuesTypedIn()
        Dim values As New NamedValueCollection
        For Each name As String In {"Speed", "Torque"}
            Dim nv As New NamedValue
            nv.Name = name
            values.Add(nv)
        Next
        Using frm As New frmPromptValues
            frm.Args = values
            frm.Show()
            Application.DoEvents()
            Dim grid As DataGridView = CType(frm.Controls("dgArgs"), DataGridView)
            Assert.True(grid.Columns("Name").ReadOnly)

            ' Type 42 into the Torque value and press Enter, which confirms like Ok.
            grid.CurrentCell = grid.Rows(1).Cells("Value")
            Assert.True(grid.BeginEdit(True))
            grid.EditingControl.Text = "42"
            Dim enter As Message = Message.Create(grid.EditingControl.Handle, &H100, New IntPtr(CInt(Keys.Enter)), IntPtr.Zero)
            grid.EditingControl.PreProcessMessage(enter)
            Application.DoEvents()

            Assert.Equal(DialogResult.OK, frm.DialogResult)
            Assert.False(frm.Visible)
        End Using
        Assert.Equal(0.0, values(0).Value)
        Assert.Equal(42.0, values(1).Value)
    End Sub

    <Fact>
    Public Sub ExpressionBuilder_OpensWithOperatorsAndFunctions()
        Using frm As New frmExpressionBuilder
            frm.Show()
            Application.DoEvents()
            Assert.Equal(13, CType(frm.Controls("pnlTop").Controls("listOperators"), ListView).Items.Count)
            Assert.Equal(10, CType(frm.Controls("pnlTop").Controls("listFunctions"), ListView).Items.Count)
        End Using
    End Sub

End Class
