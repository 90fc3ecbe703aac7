Imports System.Threading

''' <summary>The export/import wizard, driven through its own buttons as a user drives it.</summary>
Public Class ExportImportTests

    ''' <summary>The 143 arguments of the wizard, all "0", with the values given by slot.</summary>
    Private Shared Function WizardArgs(ByVal ParamArray a_Slots() As Object) As IFunctionArgument()
        ' Bounds 0 to 142 give the 143 slots; every slot starts at "0", so a test names only the
        ' slots it cares about.
        Dim l_Values(142) As String
        For l_Index As Integer = 0 To 142
            l_Values(l_Index) = "0"
        Next
        ' a_Slots alternates slot number and value, hence Step 2: WizardArgs(4, "TAG", 64, "31")
        ' sets slot 4 to "TAG" and slot 64 to "31". The pairs must be complete.
        For l_Index As Integer = 0 To a_Slots.Length - 1 Step 2
            l_Values(CInt(a_Slots(l_Index))) = CStr(a_Slots(l_Index + 1))
        Next
        Return Args(l_Values)
    End Function

    ''' <summary>
    ''' A full export source as slot/value pairs; the round-trip test compares most of these slots
    ''' after import, while 15 and 16 must not come across.
    ''' </summary>
    Private Shared ReadOnly SourceSlots() As Object = {0, "1.00.01", 1, "2.00.02", 2, "3.00.03", 3, "SN4711", _
        4, "TAG12345", 5, "45", 6, "43", 8, "1", 15, "1", 16, "2", 17, "1", 19, "2.5", 20, "1.5", 23, "20", 24, "0.25", _
        30, "0.5", 31, "3", 38, "1.25", 39, "64", 48, "7", 63, "9", _
        64, "2", 65, "45", 66, "43", 67, "0.5", 68, "1.5", 97, "1", 98, "3"}

    Private Shared Function Open(ByVal a_Args() As IFunctionArgument, ByVal a_Env As IAppEnvironment) As CExportImport_3
        Dim l_Wizard As CExportImport_3 = CType(CMethods.ExportImport_3(a_Args, a_Env), CExportImport_3)
        ' Show hosts the wizard in a form and pumps messages once, so the later clicks act on a
        ' live control.
        Show(l_Wizard)
        Return l_Wizard
    End Function

    Private Shared Sub Export(ByVal a_File As String, ByVal a_Args() As IFunctionArgument, Optional ByVal a_Env As CTestEnvironment = Nothing)
        Dim l_Wizard As CExportImport_3 = Open(a_Args, If(a_Env, New CTestEnvironment))
        l_Wizard.rbActionExport.Checked = True
        ' Next opens a file dialog; CModalAnswers types a_File into it and confirms. It is
        ' disposed right after, so its timer answers no later box.
        Using New CModalAnswers(a_File)
            Click(l_Wizard, "Next")
        End Using
        ' The comments are set only after Next has moved the wizard on, and Finish writes them;
        ' the first export test reads both back.
        l_Wizard.txtFileComment.Text = "exported by test"
        l_Wizard.txtCommentBlock.Text = "comment block"
        Click(l_Wizard, "Finish")
        l_Wizard.FindForm.Close()
    End Sub

    ''' <summary>Opens a_File for import and ticks the groups; the wizard is then on step 1 if the file was taken.</summary>
    Private Shared Function StartImport(ByVal a_File As String, ByVal a_Args() As IFunctionArgument, ByVal a_Env As CTestEnvironment) As CExportImport_3
        Dim l_Wizard As CExportImport_3 = Open(a_Args, a_Env)
        ' The handler is attached before any click, so each UpdateData raised while importing
        ' writes into a_Args.
        TakeUpdates(l_Wizard, a_Args, a_Env)
        Using New CModalAnswers(a_File)
            Click(l_Wizard, "Next")
        End Using
        Return l_Wizard
    End Function

    Private Shared Sub FinishImport(ByVal a_Wizard As CExportImport_3)
        ' Only the configuration and conversion groups are ticked; service and calibration stay
        ' off, which is why slots 15 and 16 keep "0" after import.
        a_Wizard.cbConfigData.Checked = True
        a_Wizard.cbConversionData.Checked = True
        ' Next from step 1 needs at least one ticked group, as the no-group test shows; Finish
        ' then ends the wizard.
        Click(a_Wizard, "Next")
        Click(a_Wizard, "Finish")
    End Sub

    <Fact>
    Public Sub Export_WritesHeaderConfigurationConversionAndComments()
        Dim l_File As String = TempFile("export.cfg")
        Export(l_File, WizardArgs(SourceSlots))

        Dim l_Records As New CRecordsFile
        Assert.True(l_Records.OpenRecords(l_File, New CTestEnvironment))
        Assert.Equal("TDR    DATA 1.10", l_Records.FileId)
        Assert.Equal("exported by test", l_Records.FileComment)
        Assert.Equal("TDR DEVICE", l_Records.DeviceDescription)
        Assert.Equal("SN4711", l_Records.ReadDeviceSerialNumber)
        Assert.Equal("comment block", l_Records.CommentData)
        ' Slot 19 ("2.5" in the source) reads back as the Single TankHeight.
        Assert.Equal(2.5F, l_Records.Configuration().TankHeight)
        Assert.Equal(New Single() {1, 3}, l_Records.Conversion().Volume)
    End Sub

    <Fact>
    Public Sub Export_CharacterAbove255_IsWrittenAsQuestionMark_TableOver30Points_GivesTheExportError()
        Dim l_File As String = TempFile("dash.cfg")
        ' ChrW(&H2013) is above 255 and fits no single byte, so the file carries "?" instead; Trim
        ' removes the padding the tag field comes back with.
        Export(l_File, WizardArgs(4, "LT" & ChrW(&H2013) & "101"))
        Dim l_Records As New CRecordsFile
        Assert.True(l_Records.OpenRecords(l_File, New CTestEnvironment))
        Assert.Equal("LT?101", l_Records.Configuration().Tag.Trim)

        l_File = TempFile("31points.cfg")
        Dim l_Env As New CTestEnvironment
        ' Slot 64 at "31" gives a table over 30 points: no file is written and the error goes
        ' through the environment, not a message box.
        Export(l_File, WizardArgs(64, "31"), l_Env)
        Assert.False(File.Exists(l_File))
        Assert.Equal("The file could not be exported.", l_Env.Messages.Single)
    End Sub

    <Fact>
    Public Sub Import_GivesTheExportedValuesToTheFrame()
        Dim l_File As String = TempFile("roundtrip.cfg")
        Export(l_File, WizardArgs(SourceSlots))
        ' Slot 136 holds a constant in feet (slot 137); the import converts it to the imported metres.
        Dim l_Target() As IFunctionArgument = WizardArgs(136, "10", 137, "44")
        Dim l_Env As New CTestEnvironment
        Dim l_Wizard As CExportImport_3 = StartImport(l_File, l_Target, l_Env)
        ' Closing is refused on step 1, and the import goes on.
        Assert.False(l_Wizard.Close())
        FinishImport(l_Wizard)

        Dim l_Source() As IFunctionArgument = WizardArgs(SourceSlots)
        ' Slots 17, 30 and 31 are set in the source but not compared; 15 and 16 are checked
        ' separately below.
        For Each l_Slot As Integer In New Integer() {0, 1, 2, 3, 4, 5, 6, 8, 19, 20, 23, 24, 38, 39, 48, 63, 64, 65, 66, 67, 68, 97, 98}
            Assert.Equal(l_Source(l_Slot).Value, l_Target(l_Slot).Value)
        Next
        Assert.Equal("0", l_Target(15).Value)   ' service data, not ticked
        Assert.Equal("0", l_Target(16).Value)   ' calibration data, not ticked
        ' The constant goes from 10 in unit 44 to 10 × 0.3048 = 3.048 in unit 45, compared to six
        ' decimals.
        Assert.Equal(3.048, l_Target(136).DoubleValue, 6)
        Assert.Equal(45, l_Target(137).IntValue)
        ' Single proves the refused Close raised the only message during the whole import.
        Assert.Equal("The method is in progress. Finish or cancel it before closing.", l_Env.Messages.Single)
    End Sub

    <Fact>
    Public Sub Import_OldFormatFile_LeavesTheNewerSlots()
        Dim l_File As String = TempFile("old.cfg")
        ' Each block is led by a 16-byte head (Int16, Int32, Int32, Int16, Int32) after the
        ' 128-byte header; the first Int16 is the block identification, and the Int16 before last
        ' equals the data length that follows, 100 here and 4 for the next block.
        Using l_Out As New BinaryWriter(File.Create(l_File))
            Dim l_Header(127) As Byte
            Text.Encoding.ASCII.GetBytes("OF2200 DATA 1.00").CopyTo(l_Header, 0)
            Text.Encoding.ASCII.GetBytes("V1").CopyTo(l_Header, 64)
            l_Out.Write(l_Header)
            Dim l_Config(99) As Byte
            Text.Encoding.ASCII.GetBytes("OLDTAG00").CopyTo(l_Config, 0)
            ' Byte 10 of the configuration data lands in slot 5 and the Single at byte 24 in slot
            ' 19, as the asserts below show; the tag at byte 0 goes to slot 4 and header offset 64
            ' ("V1") to slot 0.
            l_Config(10) = 48
            BitConverter.GetBytes(4.5F).CopyTo(l_Config, 24)
            l_Out.Write(0S) : l_Out.Write(0) : l_Out.Write(1) : l_Out.Write(100S) : l_Out.Write(0)
            l_Out.Write(l_Config)
            l_Out.Write(1S) : l_Out.Write(0) : l_Out.Write(1) : l_Out.Write(4S) : l_Out.Write(0)
            l_Out.Write(New Byte() {0, 0, 48, 41})
        End Using
        ' Slots 38 and 39 are preset so the asserts can show that this older file leaves them as
        ' they were.
        Dim l_Target() As IFunctionArgument = WizardArgs(38, "1.25", 39, "64")
        Dim l_Wizard As CExportImport_3 = StartImport(l_File, l_Target, New CTestEnvironment)
        ' State 1 means the file was taken and the wizard moved on to the group choice.
        Assert.Equal(1, l_Wizard.State)
        FinishImport(l_Wizard)

        Assert.Equal("OLDTAG00", l_Target(4).Value)
        Assert.Equal(48, l_Target(5).IntValue)
        Assert.Equal(4.5, l_Target(19).DoubleValue)
        Assert.Equal("V1", l_Target(0).Value)
        Assert.Equal("1.25", l_Target(38).Value)
        Assert.Equal("64", l_Target(39).Value)
    End Sub

    <Theory>
    <InlineData("foreign")>
    <InlineData("corrupted")>
    Public Sub Import_ForeignOrCorruptedFile_GivesTheMessageAndStaysOnStep0(ByVal a_Kind As String)
        Dim l_File As String = TempFile(a_Kind & ".cfg")
        Export(l_File, WizardArgs(SourceSlots))
        Dim l_Bytes() As Byte = File.ReadAllBytes(l_File)
        If a_Kind = "foreign" Then
            l_Bytes(0) = AscW("X"c)
        Else
            ' Offset 128 is where the first block begins, right after the 128-byte header; both
            ' damaged files must give the same message.
            l_Bytes(128) = 99   ' the first block's identification
        End If
        File.WriteAllBytes(l_File, l_Bytes)

        Dim l_Target() As IFunctionArgument = WizardArgs()
        Dim l_Env As New CTestEnvironment
        Dim l_Wizard As CExportImport_3 = StartImport(l_File, l_Target, l_Env)
        ' State 0: the wizard did not leave the file step.
        Assert.Equal(0, l_Wizard.State)
        Assert.Equal("The file is corrupted or is not a configuration file of this device.", l_Env.Messages.Single)
    End Sub

    <Fact>
    Public Sub Import_WithNoGroupTicked_GivesTheMessageAndStaysOnStep1()
        Dim l_File As String = TempFile("nogroup.cfg")
        Export(l_File, WizardArgs(SourceSlots))
        Dim l_Target() As IFunctionArgument = WizardArgs()
        Dim l_Env As New CTestEnvironment
        Dim l_Wizard As CExportImport_3 = StartImport(l_File, l_Target, l_Env)
        Click(l_Wizard, "Next")
        Assert.Equal(1, l_Wizard.State)
        Assert.Equal("Please choose at least one group of data.", l_Env.Messages.Single)
        ' Slot 4 still "0" shows that nothing was imported.
        Assert.Equal("0", l_Target(4).Value)
    End Sub

    <Fact>
    Public Sub Import_BelowUserLevel2_ServiceAndCalibrationDataNeedThePasswords()
        Dim l_File As String = TempFile("passwords.cfg")
        Export(l_File, WizardArgs(SourceSlots))
        Dim l_Env As New CTestEnvironment
        Dim l_Wizard As CExportImport_3 = StartImport(l_File, WizardArgs(), l_Env)
        ' With every slot "0" the user level is below 2, so service data stays locked until a code
        ' is entered.
        Assert.False(l_Wizard.cbServiceData.Enabled)

        ' Setting Text alone triggers the check; each attempt adds one message to the environment.
        l_Wizard.txtEnterPassword.Text = "999999"
        Assert.Equal("The password is incorrect.", l_Env.Messages.Last)
        Assert.False(l_Wizard.cbServiceData.Enabled)

        ' The first accepted code unlocks service data only; calibration data needs the second
        ' code.
        l_Wizard.txtEnterPassword.Text = "121314"
        Assert.True(l_Wizard.cbServiceData.Enabled)
        Assert.False(l_Wizard.cbCalibData.Enabled)

        l_Wizard.txtEnterPassword.Text = "434241"
        Assert.True(l_Wizard.cbCalibData.Enabled)
        Assert.Equal(New String() {"The password is incorrect.", "Password accepted.", "Password accepted."}, l_Env.Messages)
    End Sub

    ''' <summary>Exports online with "with empty spectrum"; the device answers with the bytes of a_DeviceFile.</summary>
    Private Shared Function ExportWithEmptySpectrum(ByVal a_File As String, ByVal a_DeviceFile As String) As CExportImport_3
        ' The transfer's callbacks are posted through the synchronization context; a WinForms
        ' context runs them inside the message loop that WaitFor and DoEvents pump.
        SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext)
        Dim l_Args() As IFunctionArgument = WizardArgs(SourceSlots)
        ' Slot 0 gets an argument whose last field is "EmptySpectrum"; with it the wizard shows
        ' the empty-spectrum box that the next assert requires.
        l_Args(0) = New CFunctionArgument("a0", "1.00.01", "", "", "EmptySpectrum")
        ' The communication setting answers with the bytes of a_DeviceFile; a missing file makes
        ' the transfer fail.
        Dim l_Env As New CTestEnvironment With {.CommunicationSetting = New IKS.Communication.CCommunication(a_DeviceFile)}
        Dim l_Wizard As CExportImport_3 = Open(l_Args, l_Env)
        l_Wizard.rbActionExport.Checked = True
        Assert.True(l_Wizard.cbxExportES.Visible AndAlso l_Wizard.cbxExportES.Enabled)
        l_Wizard.cbxExportES.Checked = True
        Using New CModalAnswers(a_File)
            Click(l_Wizard, "Next")
        End Using
        Return l_Wizard
    End Function

    <Fact>
    Public Sub ExportWithEmptySpectrum_WritesTheDevicesBytesAsEmptySpectrumBlock()
        Dim l_Device As String = TempFile("device.bin")
        ' 325 bytes counting 0 to 255 and wrapping (byte 256 is 0), so any shift or cut shows in
        ' the compare.
        Dim l_Spectrum() As Byte = Enumerable.Range(0, 325).Select(Function(i) CByte(i Mod 256)).ToArray
        File.WriteAllBytes(l_Device, l_Spectrum)
        Dim l_File As String = TempFile("with-es.cfg")
        Dim l_Wizard As CExportImport_3 = ExportWithEmptySpectrum(l_File, l_Device)
        ' Next only starts the transfer; State reaches 2 once it is done, within WaitFor's five
        ' seconds.
        Assert.True(WaitFor(Function() l_Wizard.State = 2))
        Click(l_Wizard, "Finish")

        Dim l_Records As New CRecordsFile
        Assert.True(l_Records.OpenRecords(l_File, New CTestEnvironment))
        Dim l_Block() As Byte = Nothing
        l_Records.Blocks.Single(Function(b) b.BlockId = CRecordsDataBlock.eBlockID.EmptySpectrumData).GetBlockData(l_Block)
        ' The block data begins with 16 bytes ahead of the device's bytes, so those are skipped
        ' before comparing.
        Assert.Equal(l_Spectrum, l_Block.Skip(16).ToArray)
    End Sub

    <Fact>
    Public Sub ExportWithEmptySpectrum_WhenTheTransferFails_ReturnsToStep0AndWritesNothing()
        Dim l_File As String = TempFile("failed-es.cfg")
        ' TempFile deletes no-device.bin and nothing creates it, so the transfer has no answer to
        ' read.
        Dim l_Wizard As CExportImport_3 = ExportWithEmptySpectrum(l_File, TempFile("no-device.bin"))
        ' Waits on the transfer's own flag, since a failure never brings State to 2.
        Assert.True(WaitFor(Function() Not l_Wizard.HBT_1.IsInProgress))
        ' One more pump lets the wizard handle the failure before State is read.
        Application.DoEvents()
        Assert.Equal(0, l_Wizard.State)
        Assert.False(File.Exists(l_File))
    End Sub

End Class
