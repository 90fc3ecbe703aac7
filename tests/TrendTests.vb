Imports System.Reflection

''' <summary>The device trend window fed from records files.</summary>
Public Class TrendTests

    ''' <summary>
    ''' Base time of every reading; each block adds its minute to it.
    ''' </summary>
    Private Shared ReadOnly Start As New Date(2026, 12, 15, 10, 0, 0)

    ''' <summary>A measurement block (ID 8) of 189 data bytes; a_Status: hardware, voltage, pulses, level measure, additional.</summary>
    Private Shared Function Measurement(ByVal a_Minute As Integer, ByVal a_Status() As Byte, Optional ByVal a_ProbeEnd As UShort = 0, Optional ByVal a_LevelPulse As UShort = 0,
                                        Optional ByVal a_Values() As Single = Nothing) As Byte()
        ' A 16-byte block head plus 189 data bytes.
        Dim l_Block(16 + 189 - 1) As Byte
        Dim l_Time As Date = Start.AddMinutes(a_Minute)
        ' The head holds block ID 8 at 0, milliseconds since midnight at 2 and, at 6, a day count
        ' starting at 1 for the first day of year 1.
        BitConverter.GetBytes(8S).CopyTo(l_Block, 0)
        BitConverter.GetBytes(CInt(l_Time.TimeOfDay.TotalMilliseconds)).CopyTo(l_Block, 2)
        BitConverter.GetBytes(l_Time.Subtract(New Date(1, 1, 1)).Days + 1).CopyTo(l_Block, 6)
        ' The length 189 is written in the head at 10 and again at 16, where the data begins.
        BitConverter.GetBytes(189S).CopyTo(l_Block, 10)
        BitConverter.GetBytes(189S).CopyTo(l_Block, 16)
        BitConverter.GetBytes(UShort.MaxValue).CopyTo(l_Block, 20)
        ' level, distance, volume, ullage at 0-15; current 40, reflection 48 (numeric data from data offset 8)
        Dim l_Offsets() As Integer = {0, 4, 8, 12, 40, 48}
        ' With no values the upper bound is -1, so the loop body never runs.
        For l_Index As Integer = 0 To If(a_Values Is Nothing, -1, a_Values.Length - 1)
            ' Data starts at 16 and numeric data 8 bytes later, so each value goes to 24 plus its
            ' offset.
            BitConverter.GetBytes(a_Values(l_Index)).CopyTo(l_Block, 24 + l_Offsets(l_Index))
        Next
        ' Three status bytes go to data offsets 56 to 58 and two to 59 and 60, all from the same
        ' base of 24.
        Array.Copy(a_Status, 0, l_Block, 24 + 56, 3)
        Array.Copy(a_Status, 3, l_Block, 24 + 59, 2)
        BitConverter.GetBytes(a_LevelPulse).CopyTo(l_Block, 24 + 102)
        BitConverter.GetBytes(a_ProbeEnd).CopyTo(l_Block, 24 + 106)
        Return l_Block
    End Function

    ''' <summary>A records file with configuration (3 m tank, 0.2 m to 2.2 m, 10 m3 table) and the blocks given.</summary>
    Private Shared Function RecordsFile(ByVal a_Name As String, ByVal ParamArray a_Blocks()() As Byte) As String
        Dim l_Values(142) As String
        For l_Index As Integer = 0 To 142
            l_Values(l_Index) = "0"
        Next
        l_Values(5) = "45" : l_Values(6) = "43" : l_Values(9) = "1" : l_Values(19) = "3" : l_Values(23) = "2.2" : l_Values(24) = "0.2"
        l_Values(64) = "2" : l_Values(65) = "45" : l_Values(66) = "43" : l_Values(68) = "3" : l_Values(98) = "10"
        Dim l_File As String = TempFile(a_Name)
        Dim l_Records As New CRecordsFile
        ' The real exporter writes the header and configuration; the measurement blocks are then
        ' appended raw after it.
        l_Records.ExportData(l_File, New String() {"TDR    DATA 1.10", "", ""}, "", Args(l_Values))
        Using l_Out As New FileStream(l_File, FileMode.Append)
            For Each l_Block As Byte() In a_Blocks
                l_Out.Write(l_Block, 0, l_Block.Length)
            Next
        End Using
        Return l_File
    End Function

    Private Shared Function OpenTrend() As CTrendContainer
        Dim l_Trend As CTrendContainer = CType(CFunctionCalls.DeviceTrend(Args(), New CTestEnvironment), CTrendContainer)
        Show(l_Trend)
        Return l_Trend
    End Function

    Private Shared Function Find(Of T As Control)(ByVal a_Root As Control) As T
        For Each l_Child As Control In a_Root.Controls
            If TypeOf l_Child Is T Then Return CType(l_Child, T)
            Dim l_Found As T = Find(Of T)(l_Child)
            If l_Found IsNot Nothing Then Return l_Found
        Next
        Return Nothing
    End Function

    ''' <summary>For each reading, the numbers of the error-trend flags that are set.</summary>
    Private Shared Function FlagsSet(ByVal a_Trend As CTrendContainer) As String()
        Dim l_Data As IErrorTrend.st_ErrorTrendCollection = CType(GetType(CErrorTrend).GetField("m_ErrorTrends", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(Find(Of CErrorTrend)(a_Trend)), IErrorTrend.st_ErrorTrendCollection)
        ' Each reading becomes a comma list of its set flags out of 31, e.g. "0,5" when flags 0
        ' and 5 are set.
        Return Enumerable.Range(0, l_Data.TimeStamps.Length).Select(Function(r) String.Join(",", Enumerable.Range(0, 31).Where(Function(f) l_Data.ErrorTrends(f).Values(r)))).ToArray
    End Function

    <Fact>
    Public Sub DeviceTrend_ShowsTheReadingsOfARecordsFile()
        Dim l_File As String = RecordsFile("trend.dat",
            Measurement(0, {0, 0, 0, 0, 0}),
            Measurement(1, {0, 0, 2, 0, 0}),
            Measurement(2, {0, 0, 0, 0, 8}, a_Values:={1500, 1200, 2500, 7500, 12, 0.5F}))
        Dim l_Trend As CTrendContainer = OpenTrend()
        Assert.True(l_Trend.LoadRecords(l_File))

        Assert.Equal(3, l_Trend.Count)
        Assert.Equal(Start.AddMinutes(2), l_Trend.GetTimeStamp(2))
        ' Pulse status 2 gives flags 0 and 5; additional status 8 gives flag 1.
        Assert.Equal(New String() {"", "0,5", "1"}, FlagsSet(l_Trend))
        Dim l_Chart As C1.Win.C1Chart.C1Chart = Find(Of CMeasurementValues)(l_Trend).C1Chart1
        Assert.Equal(New String() {"Level [1.5 m]", "Distance [1.2 m]", "Level volume [2500 l]", "Ullage volume [7500 l]", "Reflection [0.5]", "Current output 1 [12 mA]"},
                     l_Chart.ChartLabels.LabelsCollection.Select(Function(l) l.Text))
        ' The values match these shares: level 1.5 of the 3 m tank is 50, distance 1.2 is midway
        ' in 0.2..2.2, 2500 and 7500 l of 10 m3 are 25 and 75, 12 mA is 50 of 4..20 mA, and
        ' reflection stays 0.5.
        Assert.Equal(New Double() {50, 50, 25, 75, 0.5, 50}, Enumerable.Range(0, 6).Select(Function(i) Math.Round(l_Chart.ChartGroups.Group0.ChartData.SeriesList(0).Y(i), 3)))
    End Sub

    <Fact>
    Public Sub ErrorTrend_DecodesEachStatusIntoItsFlags()
        Dim l_File As String = RecordsFile("flags.dat",
            Measurement(0, {&H41, 0, 0, 0, 0}),
            Measurement(1, {0, 0, 4, 0, 0}),
            Measurement(2, {0, 0, 0, 0, 0}, a_ProbeEnd:=1, a_LevelPulse:=0),
            Measurement(3, {0, 0, 0, 0, 0}, a_ProbeEnd:=1, a_LevelPulse:=2),
            Measurement(4, {0, &H48, 0, 0, 0}),
            Measurement(5, {0, 0, &H18, 0, 0}),
            Measurement(6, {0, 0, 0, &HFD, 0}),
            Measurement(7, {0, 0, 0, 0, &H7C}))
        Dim l_Trend As CTrendContainer = OpenTrend()
        l_Trend.LoadRecords(l_File)
        ' Probe end 1 with no level pulse gives flag 3; with a level pulse of 2 no flag is set.
        Assert.Equal(New String() {"0,11,13", "0", "3", "", "0,19,20", "0,7,8", "21,22,23,24,25,29,30", "1,2,26,27,28"}, FlagsSet(l_Trend))
    End Sub

    <Fact>
    Public Sub LoadingAnotherFile_AddsItsReadingsAfterThoseShown()
        Dim l_Trend As CTrendContainer = OpenTrend()
        l_Trend.LoadRecords(RecordsFile("first.dat", Measurement(0, {0, 0, 1, 0, 0})))
        ' The second file's two readings follow the first file's single one.
        l_Trend.LoadRecords(RecordsFile("second.dat", Measurement(5, {0, 0, 0, 0, 0}), Measurement(6, {0, 0, 0, 1, 0}, a_Values:={3000, 200, 0, 0, 20, 0})))

        Assert.Equal(3, l_Trend.Count)
        ' One configuration is kept per loaded file.
        Assert.Equal(2, l_Trend.Configuration.Length)
        Assert.Equal(New String() {"0,4", "", "21"}, FlagsSet(l_Trend))
        ' The label shows the last reading's level, 3000 giving 3 m.
        Assert.Equal("Level [3 m]", Find(Of CMeasurementValues)(l_Trend).C1Chart1.ChartLabels.LabelsCollection(0).Text)
    End Sub

    <Fact>
    Public Sub LoadRecords_CorruptedFile_GivesTheMessageAndKeepsTheReadings()
        Dim l_File As String = RecordsFile("broken.dat", Measurement(0, {0, 0, 0, 0, 0}))
        Dim l_Bytes() As Byte = File.ReadAllBytes(l_File)
        ' Cutting the last 10 bytes breaks the trailing block.
        File.WriteAllBytes(l_File, l_Bytes.Take(l_Bytes.Length - 10).ToArray)
        Dim l_Env As New CTestEnvironment
        ' Built directly so the environment that records messages can be passed in.
        Dim l_Trend As New CTrendContainer(Args(), l_Env)
        Assert.False(l_Trend.LoadRecords(l_File))
        Assert.Equal(0, l_Trend.Count)
        Assert.Single(l_Env.Messages)
    End Sub

End Class
