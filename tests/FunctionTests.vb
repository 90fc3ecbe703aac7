Imports PrFunc_ha45d701.Functions

''' <summary>The range, value and utility functions that the DTM calls by name.</summary>
Public Class FunctionTests

    ''' <summary>
    ''' xUnit builds a new instance for each test, so Messages starts empty in every test.
    ''' </summary>
    Private ReadOnly m_Env As New CTestEnvironment

    <Fact>
    Public Sub SetResetSupressFrameMessages_CopiesArgument1IntoArgument0()
        Dim l_Args() As IFunctionArgument = Args("0", "1")
        Assert.True(CFunctionCalls.SetResetSupressFrameMessages(l_Args, m_Env))
        Assert.Equal("1", l_Args(0).Value)
    End Sub

    <Fact>
    Public Sub Ranges_FollowTheirArguments()
        Dim l_Low As String = Nothing, l_High As String = Nothing
        Dim l_Min, l_Max As Double
        ' SplitRange has a string and a Double overload; the separator is "..", so "4.5..20"
        ' splits into "4.5" and "20".
        Assert.True(CRanges.SplitRange("4.5..20", l_Low, l_High))
        Assert.Equal({"4.5", "20"}, {l_Low, l_High})
        Assert.True(CRanges.SplitRange("-1..0.25", l_Min, l_Max))
        Assert.Equal({-1.0, 0.25}, {l_Min, l_Max})

        Assert.Equal("0..10", CRanges.GetRange_AE(Args("12.5", "10"), m_Env))
        ' From 9 and 10, mode 0 gives 8.525..9.5 and mode 1 gives 9.5..10.475: each band is 0.975
        ' wide and they meet at 9.5.
        Assert.Equal("8.525..9.5", CRanges.GetRange_Frequency(Args("0", "9", "10"), m_Env))
        Assert.Equal("9.5..10.475", CRanges.GetRange_Frequency(Args("1", "9", "10"), m_Env))
        ' Mode 0 keeps 3..8; mode 1 lowers the start to the fourth argument, 2.
        Assert.Equal("3..8", CRanges.GetRange_BD(Args("3", "8", "0", "2"), m_Env))
        Assert.Equal("2..8", CRanges.GetRange_BD(Args("3", "8", "1", "2"), m_Env))
        Assert.Equal("1..4", CRanges.GetOutputFunctions(Args("2", "0"), m_Env))
        Assert.Equal("1..2,5..10", CRanges.GetOutputFunctions(Args("0", "1"), m_Env))
        ' A serial ending in "WHG" drops 1 from the output range; another serial keeps it.
        Assert.Equal("2,4,8,16", CRanges.GetOutputRange(Args("123456789WHG"), m_Env))
        Assert.Equal("1,2,4,8,16", CRanges.GetOutputRange(Args("123456789ABC"), m_Env))
        ' With 5 and 2 the top is 3 (matching 5 − 2); with 2 and 5 it stays at 0; with no serial
        ' the full 0..7 is kept.
        Assert.Equal("0..3", CRanges.GetRange_DD(Args("0", "7", "5", "2", "123456789WHG"), m_Env))
        Assert.Equal("0..0", CRanges.GetRange_DD(Args("0", "7", "2", "5", "123456789WHG"), m_Env))
        Assert.Equal("0..7", CRanges.GetRange_DD(Args("0", "7", "5", "2", ""), m_Env))
        Assert.Equal("0,2", CRanges.GetRange_SnapshotMode(Args("123456789WHG"), m_Env))
        Assert.Equal("0,1,2,3", CRanges.GetRange_SnapshotMode(Args("short"), m_Env))

        Dim l_Args() As IFunctionArgument = Args("0", "2", "3")
        ' Arguments 1 and 2 ("2" and "3") give "5" in argument 0, matching 2 + 3.
        Assert.True(CRanges.JoinSpectrumType(l_Args, m_Env))
        Assert.Equal("5", l_Args(0).Value)
        ' Element e3 lies inside a table of count 4, e12 does not.
        Assert.True(CRanges.CheckIsInsideTable({New CFunctionArgument("e3", ""), New CFunctionArgument("count", "4")}, m_Env))
        Assert.False(CRanges.CheckIsInsideTable({New CFunctionArgument("e12", ""), New CFunctionArgument("count", "4")}, m_Env))
        l_Args = Args("tag 1")
        Assert.True(CRanges.ConvertToUpperCase(l_Args, m_Env))
        Assert.Equal("TAG 1", l_Args(0).Value)
    End Sub

    <Fact>
    Public Sub BlockDistance_DefaultAndSetValue_TakeTheValueInMode0()
        ' Mode 0 takes the third argument (3), mode 1 the first (2).
        Assert.Equal("3", CRanges.GetDefault_BD(Args("2", "0", "3"), m_Env))
        Assert.Equal("2", CRanges.GetDefault_BD(Args("2", "1", "3"), m_Env))

        Dim l_Args() As IFunctionArgument = Args("2", "1", "3")
        Assert.True(CRanges.SetValue_BD(l_Args, m_Env))
        Assert.Equal("2", l_Args(0).Value)
        Assert.Empty(m_Env.Messages)
        l_Args = Args("2", "0", "3")
        Assert.True(CRanges.SetValue_BD(l_Args, m_Env))
        Assert.Equal("3", l_Args(0).Value)
        ' Only the mode-0 case, where the value is forced to 3, adds a message.
        Assert.Equal("The value does not fit the block distance and is set to the nearest valid value.", m_Env.Messages.Single)
    End Sub

    <Fact>
    Public Sub UnitConversions_ConvertTheValuesTheModeLetsThrough()
        ' value, new unit (ft), old unit (m), mask 2 (skips the second unit field), unit fields
        Dim l_Args() As IFunctionArgument = Args("1", "44", "45", "2", "2", "3", "4")
        ' From unit 45 to 44 each value is divided by 0.3048, so 1 becomes about 3.28; argument 5
        ' keeps "3" because mask 2 skips it.
        Assert.True(CUtils.SynchronizeUnits(l_Args, m_Env))
        Assert.Equal(1 / 0.3048, l_Args(0).DoubleValue, 9)
        Assert.Equal(2 / 0.3048, l_Args(4).DoubleValue, 9)
        Assert.Equal("3", l_Args(5).Value)
        Assert.Equal(4 / 0.3048, l_Args(6).DoubleValue, 9)
        ' Argument 2 takes the new unit and the mask in argument 3 is reset to "0".
        Assert.Equal({"44", "0"}, {l_Args(2).Value, l_Args(3).Value})

        ' Volumes, 36 arguments: function mode 3 (full scale) converts arguments 3 and 4, mode 1 not.
        For Each l_Mode As String In {"3", "1"}
            l_Args = Args(Enumerable.Repeat("1", 36).ToArray)
            ' From unit 41 to 43 values are multiplied by 1000, which arguments 0 and 35 show in
            ' both modes.
            l_Args(1).Value = "41" : l_Args(2).Value = "43" : l_Args(5).Value = l_Mode
            Assert.True(CUtils.DoUnitConversionIfFunctionConv(l_Args, m_Env))
            Assert.Equal(If(l_Mode = "3", "1000", "1"), l_Args(3).Value)
            Assert.Equal({"1000", "1000", l_Mode}, {l_Args(0).Value, l_Args(35).Value, l_Args(5).Value})
        Next

        ' Lengths, 48 arguments: here mode 3 leaves arguments 3 and 4.
        l_Args = Args(Enumerable.Repeat("1", 48).ToArray)
        ' From unit 49 to 48 values are multiplied by 10; the mode sits in argument 45 here, and
        ' with "3" argument 3 keeps "1".
        l_Args(1).Value = "49" : l_Args(2).Value = "48" : l_Args(45).Value = "3"
        Assert.True(CUtils.DoLengthUnitConversion(l_Args, m_Env))
        Assert.Equal({"10", "1", "10", "3", "10"}, {l_Args(0).Value, l_Args(3).Value, l_Args(5).Value, l_Args(45).Value, l_Args(47).Value})
    End Sub

    <Fact>
    Public Sub CalculateDeviceNamurStatus_TheLaterChecksWin()
        Assert.Equal("0", CUtils.CalculateDeviceNamurStatus(Args("0", "0", "0", "0", "0", "0", "0"), m_Env))
        ' Argument 6 alone gives 7; argument 3 then overrides the 32 in argument 4 (7 becomes 1),
        ' and argument 0 raises it to 3.
        Assert.Equal("7", CUtils.CalculateDeviceNamurStatus(Args("0", "0", "0", "0", "0", "0", "1"), m_Env))
        Assert.Equal("4", CUtils.CalculateDeviceNamurStatus(Args("0", "0", "0", "0", "5", "1", "0"), m_Env))
        Assert.Equal("7", CUtils.CalculateDeviceNamurStatus(Args("0", "0", "0", "0", "32", "0", "0"), m_Env))
        Assert.Equal("1", CUtils.CalculateDeviceNamurStatus(Args("0", "0", "0", "1", "32", "0", "0"), m_Env))
        Assert.Equal("3", CUtils.CalculateDeviceNamurStatus(Args("1", "0", "0", "1", "32", "0", "0"), m_Env))
    End Sub

    <Fact>
    Public Sub ConvertSecondToDate_GivesDaysHoursMinutesSeconds()
        ' 90061 s = 86400 (1 day) + 3600 (1 h) + 60 (1 min) + 1 s; mode 0 returns the seconds
        ' unchanged.
        Assert.Equal("1D  1H  1'  1'' ", CUtils.ConvertSecondToDate(Args("1", "90061"), m_Env))
        Assert.Equal("90061", CUtils.ConvertSecondToDate(Args("0", "90061"), m_Env))
    End Sub

    <Fact>
    Public Sub ArgumentHelpers_SetABit_CheckTheConnection_AskTheUser()
        Dim l_Args() As IFunctionArgument = Args("4", "3")
        ' Setting bit 3 (value 8) in 4 gives 4 Or 8 = 12.
        Assert.True(CUtils.SetBitToPrm(l_Args, m_Env))
        Assert.Equal("12", l_Args(0).Value)

        ' With no communication setting the device counts as unconnected, and the second argument
        ' is shown as the message.
        Assert.False(CUtils.IsDeviceConnected(Args("", "Please connect the device."), m_Env))
        Assert.Equal("Please connect the device.", m_Env.Messages.Single)
        m_Env.CommunicationSetting = New IKS.Communication.CCommunication("device.bin")
        Assert.True(CUtils.IsDeviceConnected(Args("", "Please connect the device."), m_Env))

        ' Answer is what CTestEnvironment returns for every box: Yes passes the question, No fails
        ' it.
        m_Env.Answer = DialogResult.Yes
        Assert.True(CUtils.Show_AreYouSure(Args("Caption", "Sure?"), m_Env))
        m_Env.Answer = DialogResult.No
        Assert.False(CUtils.Show_AreYouSure(Args("Caption", "Sure?"), m_Env))
    End Sub

    <Fact>
    Public Sub ErrorPaths_TooFewArguments_NoRange_UnknownUnit_NoNumber()
        Assert.Equal("", CRanges.GetRange_AE(Args("1"), m_Env))
        ' Too few arguments give 255 as the status.
        Assert.Equal("255", CUtils.CalculateDeviceNamurStatus(Args("0", "0"), m_Env))
        Assert.False(CUtils.DoUnitConversionIfFunctionConv(Args("1", "45", "44"), m_Env))
        Assert.Equal("1..2,4", CRanges.GetOutputFunctions(Args("1"), m_Env))

        Dim l_Min, l_Max As Double
        ' A "-" separator is rejected and both outputs become NaN rather than staying at 0.
        Assert.False(CRanges.SplitRange("4.5-20", l_Min, l_Max))
        Assert.True(Double.IsNaN(l_Min) AndAlso Double.IsNaN(l_Max))

        ' Unit 99 is unknown, so no argument changes.
        Dim l_Args() As IFunctionArgument = Args("1", "99", "45", "0", "2")
        Assert.False(CUtils.SynchronizeUnits(l_Args, m_Env))
        Assert.Equal({"1", "99", "45", "2"}, {l_Args(0).Value, l_Args(1).Value, l_Args(2).Value, l_Args(4).Value})
        l_Args = Args("1", "44", "41", "0")
        Assert.False(CUtils.SynchronizeUnits(l_Args, m_Env))
        Assert.Equal("41", l_Args(2).Value)

        ' This error goes to a plain message box, not the environment, so CModalAnswers records
        ' it; the result is a single space.
        Using l_Boxes As New CModalAnswers
            Assert.Equal(" ", CUtils.ConvertSecondToDate(Args("1", "no number"), m_Env))
            Assert.Equal("erreur dans fct convert ", l_Boxes.Messages.Single)
        End Using
    End Sub

End Class
