' Shows 31 on/off device status flags as trend lines over the samples held by a trend container,
' as one IDeviceTrendControl. SetTrendContainer rebuilds the flag table, decoding each sample's
' status words into one Boolean per flag, then renames the flags with a stored translator and
' calls UpdateControl. UpdateControl decodes only the samples added since the last call and hands
' the whole table to the CErrorTrendArea1 drawing area. UpdateControlSettings pushes the
' container's axis scale, position and mode to that area, and scale changes made in the area are
' raised again as this control's ScaleChanged. Every data path reads m_TrendContainer, so
' SetTrendContainer must run before UpdateControl, UpdateControlSettings or any scale change.
Imports IksDtmPrivateFunctions.MConst


''' <summary>
''' All methods read or grow one table, m_ErrorTrends, keyed by flag index.
''' CreateErrorTrendStructure, SetNewValues and SetLanguage all depend on the same index order, so
''' adding or moving a flag means changing it in all three.
''' </summary>
<CLSCompliant(False)> _
Public Class CErrorTrend
    Implements IDeviceTrendControl


#Region " members "

    ' Variables
    Private Const MY_NAME As String = "ErrorTrend"

    ''' <summary>
    ''' English default, returned by Caption until SetLanguage replaces it with the translated
    ''' entry.
    ''' </summary>
    Private m_Caption As String = "Error Trend"
    ''' <summary>
    ''' English default for MenuEntry; SetLanguage overwrites it, just as it does the caption.
    ''' </summary>
    Private m_MenuEntry As String = "Trend Graphs"
    
    ''' <summary>
    ''' Stays Nothing until SetLanguage runs once. SetTrendContainer tests it to decide whether the
    ''' rebuilt flag names need translating again.
    ''' </summary>
    Private m_Translator As JALDETO.GUI.CJaldetoPrivateGUITranslator

    ''' <summary>
    ''' Source of samples, time stamps and axis settings. Only SetTrendContainer sets it, and
    ''' UpdateControl, UpdateControlSettings, SetNewValues and the scale handler all dereference it
    ''' without a check.
    ''' </summary>
    Private m_TrendContainer As IDeviceTrendContainer
    ''' <summary>
    ''' ErrorTrends holds 31 flags (indices 0 to 30), each with Name, Type and a Boolean Values
    ''' array; TimeStamps holds one stamp per sample. Values(i) of every flag and TimeStamps(i) all
    ''' describe container sample i, so their lengths are kept equal.
    ''' </summary>
    Private m_ErrorTrends As IErrorTrend.st_ErrorTrendCollection

#End Region 'members

#Region "class Methods"

    ''' <summary>
    ''' The interface requires Close, but this control does no work on closing; its container and
    ''' translator references are left as they are.
    ''' </summary>
    Public Sub Close() Implements IDeviceTrendControl.Close
    End Sub

    ' Functions
    Private Sub CreateErrorTrendStructure()

        ' Upper bound 30 gives 31 fresh entries whose Values are Nothing, discarding all earlier
        ' names, types and values. TimeStamps is not touched here, so with an empty container it
        ' keeps its previous length until SetNewValues trims it to zero.
        ReDim m_ErrorTrends.ErrorTrends(30)

        ' Hardware error
        m_ErrorTrends.ErrorTrends(0).Name = "Hardware error"
        ' These names are fallbacks. SetLanguage overwrites them by index, and SetTrendContainer
        ' applies a translator set before it.
        m_ErrorTrends.ErrorTrends(0).Type = eFlagType.eft_Error
        ' Level Lost Warning
        m_ErrorTrends.ErrorTrends(1).Name = "Level Lost warning"
        ' Type groups the flags: eft_Error for 0 and 4 to 20, eft_Warning_OOR for 1, 2, 26 and 28,
        ' eft_Status_Info for 3 and 27, eft_Warning_Maintenance for 21 to 25, 29 and 30. The
        ' grouping reaches the drawing area with the table.
        m_ErrorTrends.ErrorTrends(1).Type = eFlagType.eft_Warning_OOR
        ' Overfill warning
        m_ErrorTrends.ErrorTrends(2).Name = "Overfill warning"
        m_ErrorTrends.ErrorTrends(2).Type = eFlagType.eft_Warning_OOR
        ' TBF mode
        m_ErrorTrends.ErrorTrends(3).Name = "TBF"
        ' Entry 3 is the only flag not taken from a status bit; it comes from two pulse
        ' functioning states tested together in the decoding loop.
        m_ErrorTrends.ErrorTrends(3).Type = eFlagType.eft_Status_Info
        ' Reference Pulse Error
        m_ErrorTrends.ErrorTrends(4).Name = "Reference Pulse error"
        m_ErrorTrends.ErrorTrends(4).Type = eFlagType.eft_Error
        ' Level Lost  ERROR
        m_ErrorTrends.ErrorTrends(5).Name = "Level Lost error"
        m_ErrorTrends.ErrorTrends(5).Type = eFlagType.eft_Error
        ' Measurement Old
        m_ErrorTrends.ErrorTrends(6).Name = "Measurement Old"
        ' Entry 6 is decoded from VoltageStatus bit &H4, not from PulsesStatus like its neighbours
        ' 4, 5, 7 and 8.
        m_ErrorTrends.ErrorTrends(6).Type = eFlagType.eft_Error
        ' Tank Overfilled Error
        m_ErrorTrends.ErrorTrends(7).Name = "Tank Overfilled error"
        m_ErrorTrends.ErrorTrends(7).Type = eFlagType.eft_Error
        ' Tank Empty Error
        m_ErrorTrends.ErrorTrends(8).Name = "Tank Empty Error"
        m_ErrorTrends.ErrorTrends(8).Type = eFlagType.eft_Error
        
        ' Converter Voltage Error
        m_ErrorTrends.ErrorTrends(9).Name = "Converter Voltage error"
        m_ErrorTrends.ErrorTrends(9).Type = eFlagType.eft_Error
        ' Sensor Voltage Error
        m_ErrorTrends.ErrorTrends(10).Name = "Sensor Voltage error"
        m_ErrorTrends.ErrorTrends(10).Type = eFlagType.eft_Error
        ' Current Output Drift
        m_ErrorTrends.ErrorTrends(11).Name = "Current Output drift"
        m_ErrorTrends.ErrorTrends(11).Type = eFlagType.eft_Error
        ' Oscillator Frequency Failure
        m_ErrorTrends.ErrorTrends(12).Name = "Oscillator Frequency failure"
        m_ErrorTrends.ErrorTrends(12).Type = eFlagType.eft_Error
        ' Converter EEPROM Error
        m_ErrorTrends.ErrorTrends(13).Name = "Converter EEPROM Error"
        m_ErrorTrends.ErrorTrends(13).Type = eFlagType.eft_Error
        ' Converter RAM Error
        m_ErrorTrends.ErrorTrends(14).Name = "Converter RAM Error"
        m_ErrorTrends.ErrorTrends(14).Type = eFlagType.eft_Error
        ' Converter ROM Error
        m_ErrorTrends.ErrorTrends(15).Name = "Converter ROM Error"
        m_ErrorTrends.ErrorTrends(15).Type = eFlagType.eft_Error
        ' Sensor EEPROM Error
        m_ErrorTrends.ErrorTrends(16).Name = "Sensor EEPROM Error"
        m_ErrorTrends.ErrorTrends(16).Type = eFlagType.eft_Error
        ' Sensor RAM Error
        m_ErrorTrends.ErrorTrends(17).Name = "Sensor RAM Error"
        m_ErrorTrends.ErrorTrends(17).Type = eFlagType.eft_Error
        ' Sensor ROM Error
        m_ErrorTrends.ErrorTrends(18).Name = "Sensor ROM Error"
        m_ErrorTrends.ErrorTrends(18).Type = eFlagType.eft_Error
        ' Temperature out of range
        m_ErrorTrends.ErrorTrends(19).Name = "Temperature Out of Range"
        ' Entries 19 and 26 have near-identical fallback names but are separate flags. Entry 19 is
        ' eft_Error from VoltageStatus bit &H8, entry 26 is eft_Warning_OOR from
        ' AdditionnalMeasureStatus bit &H4, and each has its own translation key.
        m_ErrorTrends.ErrorTrends(19).Type = eFlagType.eft_Error
        ' Sensor Processing Failure
        m_ErrorTrends.ErrorTrends(20).Name = "Sensor Processing Failure"
        m_ErrorTrends.ErrorTrends(20).Type = eFlagType.eft_Error

        ' Flange Lost
        m_ErrorTrends.ErrorTrends(21).Name = "Flange Lost"
        ' Entries 21 to 25, 29 and 30 are all read from LevelMeasureStatus. That word is not part
        ' of the summary test for flag 0, so none of these sets it.
        m_ErrorTrends.ErrorTrends(21).Type = eFlagType.eft_Warning_Maintenance
        ' Reference Position Outside Range
        m_ErrorTrends.ErrorTrends(22).Name = "Reference Position Outside Range"
        m_ErrorTrends.ErrorTrends(22).Type = eFlagType.eft_Warning_Maintenance
        ' Audio Signal Offset Outside Range
        m_ErrorTrends.ErrorTrends(23).Name = "Audio Signal Offset Outside Range"
        m_ErrorTrends.ErrorTrends(23).Type = eFlagType.eft_Warning_Maintenance
        ' Temperature below -35°C 
        m_ErrorTrends.ErrorTrends(24).Name = "Temperature Below -35°C"
        m_ErrorTrends.ErrorTrends(24).Type = eFlagType.eft_Warning_Maintenance
        ' Temperature above +75°C
        m_ErrorTrends.ErrorTrends(25).Name = "Temperature Above +75°C"
        m_ErrorTrends.ErrorTrends(25).Type = eFlagType.eft_Warning_Maintenance
        ' Temperature Out Of Range
        m_ErrorTrends.ErrorTrends(26).Name = "Temperature out of range"
        m_ErrorTrends.ErrorTrends(26).Type = eFlagType.eft_Warning_OOR
        ' Local operation
        m_ErrorTrends.ErrorTrends(27).Name = "Local Operation on the device"
        m_ErrorTrends.ErrorTrends(27).Type = eFlagType.eft_Status_Info
        ' Tank Empty Warning
        m_ErrorTrends.ErrorTrends(28).Name = "Tank Empty Warning"
        m_ErrorTrends.ErrorTrends(28).Type = eFlagType.eft_Warning_OOR

        ' Snapshot Invalid
        m_ErrorTrends.ErrorTrends(29).Name = "Snapshot Invalid"
        m_ErrorTrends.ErrorTrends(29).Type = eFlagType.eft_Warning_Maintenance
        ' Auto probe length
        m_ErrorTrends.ErrorTrends(30).Name = "Auto Probe Length Invalid"
        ' Index 30 is the last one the ReDim above allows; appending a flag needs a larger bound
        ' there and matching lines in SetNewValues and SetLanguage.
        m_ErrorTrends.ErrorTrends(30).Type = eFlagType.eft_Warning_Maintenance

        ' With no samples, the Values arrays stay Nothing and TimeStamps keeps its old content.
        ' SetNewValues, reached next through UpdateControl, takes its else branch and turns both
        ' into empty arrays.
        If m_TrendContainer.Count > 0 Then

            ' Upper bound Count - 1 gives exactly Count stamps; for example, 5 samples give
            ' indices 0 to 4.
            ReDim m_ErrorTrends.TimeStamps(m_TrendContainer.Count - 1)

            Dim l_Structures As CDeviceTrendStructures.SNumericalData
            Dim l_Index As Integer

            ' Every flag gets a Values array as long as TimeStamps, so sample i sits at index i in
            ' all of them.
            For l_Index = 0 To m_ErrorTrends.ErrorTrends.Length - 1
                ReDim m_ErrorTrends.ErrorTrends(l_Index).Values(m_TrendContainer.Count - 1)
            Next

            For l_Index = 0 To m_TrendContainer.Count - 1


                ' Each sample's numerical record is read once and tested against all masks below;
                ' its time stamp goes to the same index.
                l_Structures = m_TrendContainer.GetNumericalData(l_Index)
                m_ErrorTrends.TimeStamps(l_Index) = m_TrendContainer.GetTimeStamp(l_Index)

                ' Hardware error
                If l_Structures.HardwareStatus <> 0 Or _
                    l_Structures.VoltageStatus <> 0 Or _
                    l_Structures.PulsesStatus <> 0 Then

                    ' Flag 0 is a summary: any non-zero HardwareStatus, VoltageStatus or
                    ' PulsesStatus word sets it. So every true flag from 4 to 20 also makes flag 0
                    ' true for that sample; for example, HardwareStatus = &H40 sets flags 0 and
                    ' 11.
                    m_ErrorTrends.ErrorTrends(0).Values(l_Index) = True
                Else
                    m_ErrorTrends.ErrorTrends(0).Values(l_Index) = False
                End If
                ' Level lost warning
                If (l_Structures.AdditionnalMeasureStatus And &H8) = &H8 Then
                    ' (word And mask) = mask is true only when that bit is set, whatever the other
                    ' bits are. For example, AdditionnalMeasureStatus = &H18 sets both flag 1
                    ' (&H8) and flag 2 (&H10).
                    m_ErrorTrends.ErrorTrends(1).Values(l_Index) = True
                Else
                    m_ErrorTrends.ErrorTrends(1).Values(l_Index) = False
                End If
                ' Overfill warning
                If (l_Structures.AdditionnalMeasureStatus And &H10) = &H10 Then
                    m_ErrorTrends.ErrorTrends(2).Values(l_Index) = True
                Else
                    m_ErrorTrends.ErrorTrends(2).Values(l_Index) = False
                End If
                ' TBF Mode
                If l_Structures.ProbeEndPulseFunctioningStatus = 1 And _
                    l_Structures.LevelPulseFunctioningStatus = 0 Then

                    ' Flag 3 needs both conditions at once: ProbeEndPulseFunctioningStatus equal
                    ' to 1 and LevelPulseFunctioningStatus equal to 0. With two Boolean operands,
                    ' And is a logical and here.
                    m_ErrorTrends.ErrorTrends(3).Values(l_Index) = True
                Else
                    m_ErrorTrends.ErrorTrends(3).Values(l_Index) = False
                End If
                ' Reference Pulse error
                If (l_Structures.PulsesStatus And &H1) = &H1 Then
                    ' PulsesStatus bits map &H1 to flag 4, &H2 to 5, &H8 to 7 and &H10 to 8. Any
                    ' other set bit of PulsesStatus has no flag of its own but still makes flag 0
                    ' true.
                    m_ErrorTrends.ErrorTrends(4).Values(l_Index) = True
                Else
                    m_ErrorTrends.ErrorTrends(4).Values(l_Index) = False
                End If
                ' Level Lost error
                If (l_Structures.PulsesStatus And &H2) = &H2 Then
                    m_ErrorTrends.ErrorTrends(5).Values(l_Index) = True
                Else
                    m_ErrorTrends.ErrorTrends(5).Values(l_Index) = False
                End If
                ' Measurement Old
                If (l_Structures.VoltageStatus And &H4) = &H4 Then
                    ' VoltageStatus bits map &H1 to flag 9, &H2 to 10, &H4 to 6, &H8 to 19 and
                    ' &H40 to 20. Bits &H10 and &H20 only show through flag 0.
                    m_ErrorTrends.ErrorTrends(6).Values(l_Index) = True
                Else
                    m_ErrorTrends.ErrorTrends(6).Values(l_Index) = False
                End If
                ' Tank Overfilled error
                If (l_Structures.PulsesStatus And &H8) = &H8 Then
                    m_ErrorTrends.ErrorTrends(7).Values(l_Index) = True
                Else
                    m_ErrorTrends.ErrorTrends(7).Values(l_Index) = False
                End If
                ' Tank Empty Error
                If (l_Structures.PulsesStatus And &H10) = &H10 Then
                    m_ErrorTrends.ErrorTrends(8).Values(l_Index) = True
                Else
                    m_ErrorTrends.ErrorTrends(8).Values(l_Index) = False
                End If
                ' Converter Voltage Error
                If (l_Structures.VoltageStatus And &H1) = &H1 Then
                    m_ErrorTrends.ErrorTrends(9).Values(l_Index) = True
                Else
                    m_ErrorTrends.ErrorTrends(9).Values(l_Index) = False
                End If
                ' Sensor Voltage Error
                If (l_Structures.VoltageStatus And &H2) = &H2 Then
                    m_ErrorTrends.ErrorTrends(10).Values(l_Index) = True
                Else
                    m_ErrorTrends.ErrorTrends(10).Values(l_Index) = False
                End If
                ' Current Output Drift
                If (l_Structures.HardwareStatus And &H40) = &H40 Then
                    ' HardwareStatus bits &H1 to &H20 go to flags 13 to 18 in order, &H40 to flag
                    ' 11 and &H80 to flag 12. The index order of the table does not follow the bit
                    ' order.
                    m_ErrorTrends.ErrorTrends(11).Values(l_Index) = True
                Else
                    m_ErrorTrends.ErrorTrends(11).Values(l_Index) = False
                End If
                ' Oscillator Frequency Failure
                If (l_Structures.HardwareStatus And &H80) = &H80 Then
                    m_ErrorTrends.ErrorTrends(12).Values(l_Index) = True
                Else
                    m_ErrorTrends.ErrorTrends(12).Values(l_Index) = False
                End If
                ' Converter EEPROM Error
                If (l_Structures.HardwareStatus And &H1) = &H1 Then
                    m_ErrorTrends.ErrorTrends(13).Values(l_Index) = True
                Else
                    m_ErrorTrends.ErrorTrends(13).Values(l_Index) = False
                End If
                ' Converter RAM Error
                If (l_Structures.HardwareStatus And &H2) = &H2 Then
                    m_ErrorTrends.ErrorTrends(14).Values(l_Index) = True
                Else
                    m_ErrorTrends.ErrorTrends(14).Values(l_Index) = False
                End If
                ' Converter ROM Error
                If (l_Structures.HardwareStatus And &H4) = &H4 Then
                    m_ErrorTrends.ErrorTrends(15).Values(l_Index) = True
                Else
                    m_ErrorTrends.ErrorTrends(15).Values(l_Index) = False
                End If
                ' Sensor EEPROM Error
                If (l_Structures.HardwareStatus And &H8) = &H8 Then
                    m_ErrorTrends.ErrorTrends(16).Values(l_Index) = True
                Else
                    m_ErrorTrends.ErrorTrends(16).Values(l_Index) = False
                End If
                ' Sensor RAM Error
                If (l_Structures.HardwareStatus And &H10) = &H10 Then
                    m_ErrorTrends.ErrorTrends(17).Values(l_Index) = True
                Else
                    m_ErrorTrends.ErrorTrends(17).Values(l_Index) = False
                End If
                ' Sensor ROM Error
                If (l_Structures.HardwareStatus And &H20) = &H20 Then
                    m_ErrorTrends.ErrorTrends(18).Values(l_Index) = True
                Else
                    m_ErrorTrends.ErrorTrends(18).Values(l_Index) = False
                End If
                ' Temperature Out of range
                If (l_Structures.VoltageStatus And &H8) = &H8 Then
                    m_ErrorTrends.ErrorTrends(19).Values(l_Index) = True
                Else
                    m_ErrorTrends.ErrorTrends(19).Values(l_Index) = False
                End If
                ' Sensor Processing Failure
                If (l_Structures.VoltageStatus And &H40) = &H40 Then
                    m_ErrorTrends.ErrorTrends(20).Values(l_Index) = True
                Else
                    m_ErrorTrends.ErrorTrends(20).Values(l_Index) = False
                End If

                ' Flange Lost
                If (l_Structures.LevelMeasureStatus And &H1) = &H1 Then
                    ' LevelMeasureStatus bits map &H1 to flag 21, &H4 to 29, &H8 to 30, &H10 to
                    ' 22, &H20 to 23, &H40 to 24 and &H80 to 25. Bit &H2 has no flag.
                    m_ErrorTrends.ErrorTrends(21).Values(l_Index) = True
                Else
                    m_ErrorTrends.ErrorTrends(21).Values(l_Index) = False
                End If
                ' Reference Position Outside Range
                If (l_Structures.LevelMeasureStatus And &H10) = &H10 Then
                    m_ErrorTrends.ErrorTrends(22).Values(l_Index) = True
                Else
                    m_ErrorTrends.ErrorTrends(22).Values(l_Index) = False
                End If
                ' Audio Signal Offset Outside Range
                If (l_Structures.LevelMeasureStatus And &H20) = &H20 Then
                    m_ErrorTrends.ErrorTrends(23).Values(l_Index) = True
                Else
                    m_ErrorTrends.ErrorTrends(23).Values(l_Index) = False
                End If
                ' Temp below -35°C 
                If (l_Structures.LevelMeasureStatus And &H40) = &H40 Then
                    m_ErrorTrends.ErrorTrends(24).Values(l_Index) = True
                Else
                    m_ErrorTrends.ErrorTrends(24).Values(l_Index) = False
                End If
                ' Temp Above +75°C
                If (l_Structures.LevelMeasureStatus And &H80) = &H80 Then
                    m_ErrorTrends.ErrorTrends(25).Values(l_Index) = True
                Else
                    m_ErrorTrends.ErrorTrends(25).Values(l_Index) = False
                End If
                ' Temperature Out Of Range
                If (l_Structures.AdditionnalMeasureStatus And &H4) = &H4 Then
                    ' AdditionnalMeasureStatus bits &H4, &H20 and &H40 set flags 26, 27 and 28,
                    ' next to &H8 and &H10 used for flags 1 and 2. Bits &H1 and &H2 have no flag.
                    m_ErrorTrends.ErrorTrends(26).Values(l_Index) = True
                Else
                    m_ErrorTrends.ErrorTrends(26).Values(l_Index) = False
                End If
                ' Local operation
                If (l_Structures.AdditionnalMeasureStatus And &H20) = &H20 Then
                    m_ErrorTrends.ErrorTrends(27).Values(l_Index) = True
                Else
                    m_ErrorTrends.ErrorTrends(27).Values(l_Index) = False
                End If
                ' Tank Empty warning
                If (l_Structures.AdditionnalMeasureStatus And &H40) = &H40 Then
                    m_ErrorTrends.ErrorTrends(28).Values(l_Index) = True
                Else
                    m_ErrorTrends.ErrorTrends(28).Values(l_Index) = False
                End If

                ' Snapshot Invalid
                If (l_Structures.LevelMeasureStatus And &H4) = &H4 Then
                    ' The same tests are repeated in SetNewValues. A mask or index changed here
                    ' must be changed there too, or samples decoded at load and samples added
                    ' later would be flagged differently.
                    m_ErrorTrends.ErrorTrends(29).Values(l_Index) = True
                Else
                    m_ErrorTrends.ErrorTrends(29).Values(l_Index) = False
                End If
                ' Auto probe length calib not valid
                If (l_Structures.LevelMeasureStatus And &H8) = &H8 Then
                    m_ErrorTrends.ErrorTrends(30).Values(l_Index) = True
                Else
                    m_ErrorTrends.ErrorTrends(30).Values(l_Index) = False
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Grows the table incrementally. Samples already decoded are kept, and only those past the
    ''' current TimeStamps length are decoded, so earlier container samples are assumed unchanged.
    ''' When the container holds no more samples than the table, the arrays are only resized to
    ''' Count with Preserve, which cuts from the end and decodes nothing.
    ''' </summary>
    Private Sub SetNewValues()

        Dim l_Size As Integer = 0

        ' TimeStamps is Nothing before anything has been stored; that counts as size 0, so every
        ' container sample is new.
        If m_ErrorTrends.TimeStamps IsNot Nothing Then
            l_Size = m_ErrorTrends.TimeStamps.Length
        End If

        ' For example, TimeStamps length 10 and Count 13 take this branch and decode samples 10,
        ' 11 and 12; Count 10 or 8 goes to the else branch.
        If m_TrendContainer.Count > l_Size Then
            Dim l_Index As Integer
            Dim l_Structures As CDeviceTrendStructures.SNumericalData


            ' The old size is saved before the resize, because TimeStamps.Length changes with it
            ' and the loop must start at the first undecoded sample.
            Dim l_OldSize As Integer = l_Size
            ' Preserve keeps entries 0 to l_OldSize - 1 and adds entries up to Count - 1 for the
            ' loop to fill.
            ReDim Preserve m_ErrorTrends.TimeStamps(m_TrendContainer.Count - 1)

            ' Each flag's Values grows to the new TimeStamps length; a Values still Nothing
            ' becomes a new array of that length.
            For l_Index = 0 To m_ErrorTrends.ErrorTrends.Length - 1
                ReDim Preserve m_ErrorTrends.ErrorTrends(l_Index).Values(m_TrendContainer.Count - 1)
            Next

            ' The decoding below matches CreateErrorTrendStructure flag by flag, only starting at
            ' the first new sample.
            For l_Index = l_OldSize To m_TrendContainer.Count - 1


                ' Same per-sample read as at creation: the record and its time stamp for index
                ' l_Index.
                l_Structures = m_TrendContainer.GetNumericalData(l_Index)
                m_ErrorTrends.TimeStamps(l_Index) = m_TrendContainer.GetTimeStamp(l_Index)

                ' Hardware error
                If l_Structures.HardwareStatus <> 0 Or _
                    l_Structures.VoltageStatus <> 0 Or _
                    l_Structures.PulsesStatus <> 0 Then

                    ' Summary flag again: true when any of the three status words is non-zero.
                    m_ErrorTrends.ErrorTrends(0).Values(l_Index) = True
                Else
                    m_ErrorTrends.ErrorTrends(0).Values(l_Index) = False
                End If
                ' Level lost warning
                If (l_Structures.AdditionnalMeasureStatus And &H8) = &H8 Then
                    m_ErrorTrends.ErrorTrends(1).Values(l_Index) = True
                Else
                    m_ErrorTrends.ErrorTrends(1).Values(l_Index) = False
                End If
                ' Overfill warning
                If (l_Structures.AdditionnalMeasureStatus And &H10) = &H10 Then
                    m_ErrorTrends.ErrorTrends(2).Values(l_Index) = True
                Else
                    m_ErrorTrends.ErrorTrends(2).Values(l_Index) = False
                End If
                ' TBF Mode
                If l_Structures.ProbeEndPulseFunctioningStatus = 1 And _
                    l_Structures.LevelPulseFunctioningStatus = 0 Then

                    ' Flag 3 again needs ProbeEndPulseFunctioningStatus = 1 together with
                    ' LevelPulseFunctioningStatus = 0.
                    m_ErrorTrends.ErrorTrends(3).Values(l_Index) = True
                Else
                    m_ErrorTrends.ErrorTrends(3).Values(l_Index) = False
                End If
                ' Reference Pulse error
                If (l_Structures.PulsesStatus And &H1) = &H1 Then
                    m_ErrorTrends.ErrorTrends(4).Values(l_Index) = True
                Else
                    m_ErrorTrends.ErrorTrends(4).Values(l_Index) = False
                End If
                ' Level Lost error
                If (l_Structures.PulsesStatus And &H2) = &H2 Then
                    m_ErrorTrends.ErrorTrends(5).Values(l_Index) = True
                Else
                    m_ErrorTrends.ErrorTrends(5).Values(l_Index) = False
                End If
                ' Measurement Old
                If (l_Structures.VoltageStatus And &H4) = &H4 Then
                    m_ErrorTrends.ErrorTrends(6).Values(l_Index) = True
                Else
                    m_ErrorTrends.ErrorTrends(6).Values(l_Index) = False
                End If
                ' Tank Overfilled error
                If (l_Structures.PulsesStatus And &H8) = &H8 Then
                    m_ErrorTrends.ErrorTrends(7).Values(l_Index) = True
                Else
                    m_ErrorTrends.ErrorTrends(7).Values(l_Index) = False
                End If
                ' Tank Empty Error
                If (l_Structures.PulsesStatus And &H10) = &H10 Then
                    m_ErrorTrends.ErrorTrends(8).Values(l_Index) = True
                Else
                    m_ErrorTrends.ErrorTrends(8).Values(l_Index) = False
                End If
                ' Converter Voltage Error
                If (l_Structures.VoltageStatus And &H1) = &H1 Then
                    m_ErrorTrends.ErrorTrends(9).Values(l_Index) = True
                Else
                    m_ErrorTrends.ErrorTrends(9).Values(l_Index) = False
                End If
                ' Sensor Voltage Error
                If (l_Structures.VoltageStatus And &H2) = &H2 Then
                    m_ErrorTrends.ErrorTrends(10).Values(l_Index) = True
                Else
                    m_ErrorTrends.ErrorTrends(10).Values(l_Index) = False
                End If
                ' Current Output Drift
                If (l_Structures.HardwareStatus And &H40) = &H40 Then
                    m_ErrorTrends.ErrorTrends(11).Values(l_Index) = True
                Else
                    m_ErrorTrends.ErrorTrends(11).Values(l_Index) = False
                End If
                ' Oscillator Frequency Failure
                If (l_Structures.HardwareStatus And &H80) = &H80 Then
                    m_ErrorTrends.ErrorTrends(12).Values(l_Index) = True
                Else
                    m_ErrorTrends.ErrorTrends(12).Values(l_Index) = False
                End If
                ' Converter EEPROM Error
                If (l_Structures.HardwareStatus And &H1) = &H1 Then
                    m_ErrorTrends.ErrorTrends(13).Values(l_Index) = True
                Else
                    m_ErrorTrends.ErrorTrends(13).Values(l_Index) = False
                End If
                ' Converter RAM Error
                If (l_Structures.HardwareStatus And &H2) = &H2 Then
                    m_ErrorTrends.ErrorTrends(14).Values(l_Index) = True
                Else
                    m_ErrorTrends.ErrorTrends(14).Values(l_Index) = False
                End If
                ' Converter ROM Error
                If (l_Structures.HardwareStatus And &H4) = &H4 Then
                    m_ErrorTrends.ErrorTrends(15).Values(l_Index) = True
                Else
                    m_ErrorTrends.ErrorTrends(15).Values(l_Index) = False
                End If
                ' Sensor EEPROM Error
                If (l_Structures.HardwareStatus And &H8) = &H8 Then
                    m_ErrorTrends.ErrorTrends(16).Values(l_Index) = True
                Else
                    m_ErrorTrends.ErrorTrends(16).Values(l_Index) = False
                End If
                ' Sensor RAM Error
                If (l_Structures.HardwareStatus And &H10) = &H10 Then
                    m_ErrorTrends.ErrorTrends(17).Values(l_Index) = True
                Else
                    m_ErrorTrends.ErrorTrends(17).Values(l_Index) = False
                End If
                ' Sensor ROM Error
                If (l_Structures.HardwareStatus And &H20) = &H20 Then
                    m_ErrorTrends.ErrorTrends(18).Values(l_Index) = True
                Else
                    m_ErrorTrends.ErrorTrends(18).Values(l_Index) = False
                End If
                ' Temperature Out of range
                If (l_Structures.VoltageStatus And &H8) = &H8 Then
                    m_ErrorTrends.ErrorTrends(19).Values(l_Index) = True
                Else
                    m_ErrorTrends.ErrorTrends(19).Values(l_Index) = False
                End If
                ' Sensor Processing Failure
                If (l_Structures.VoltageStatus And &H40) = &H40 Then
                    m_ErrorTrends.ErrorTrends(20).Values(l_Index) = True
                Else
                    m_ErrorTrends.ErrorTrends(20).Values(l_Index) = False
                End If

                ' Flange Lost
                If (l_Structures.LevelMeasureStatus And &H1) = &H1 Then
                    m_ErrorTrends.ErrorTrends(21).Values(l_Index) = True
                Else
                    m_ErrorTrends.ErrorTrends(21).Values(l_Index) = False
                End If
                ' Reference Position Outside Range
                If (l_Structures.LevelMeasureStatus And &H10) = &H10 Then
                    m_ErrorTrends.ErrorTrends(22).Values(l_Index) = True
                Else
                    m_ErrorTrends.ErrorTrends(22).Values(l_Index) = False
                End If
                ' Audio Signal Offset Outside Range
                If (l_Structures.LevelMeasureStatus And &H20) = &H20 Then
                    m_ErrorTrends.ErrorTrends(23).Values(l_Index) = True
                Else
                    m_ErrorTrends.ErrorTrends(23).Values(l_Index) = False
                End If
                ' Temp below -35°C 
                If (l_Structures.LevelMeasureStatus And &H40) = &H40 Then
                    m_ErrorTrends.ErrorTrends(24).Values(l_Index) = True
                Else
                    m_ErrorTrends.ErrorTrends(24).Values(l_Index) = False
                End If
                ' Temp Above +75°C
                If (l_Structures.LevelMeasureStatus And &H80) = &H80 Then
                    m_ErrorTrends.ErrorTrends(25).Values(l_Index) = True
                Else
                    m_ErrorTrends.ErrorTrends(25).Values(l_Index) = False
                End If
                ' Temperature Out Of Range
                If (l_Structures.AdditionnalMeasureStatus And &H4) = &H4 Then
                    m_ErrorTrends.ErrorTrends(26).Values(l_Index) = True
                Else
                    m_ErrorTrends.ErrorTrends(26).Values(l_Index) = False
                End If
                ' Local operation
                If (l_Structures.AdditionnalMeasureStatus And &H20) = &H20 Then
                    m_ErrorTrends.ErrorTrends(27).Values(l_Index) = True
                Else
                    m_ErrorTrends.ErrorTrends(27).Values(l_Index) = False
                End If
                ' Tank Empty warning
                If (l_Structures.AdditionnalMeasureStatus And &H40) = &H40 Then
                    m_ErrorTrends.ErrorTrends(28).Values(l_Index) = True
                Else
                    m_ErrorTrends.ErrorTrends(28).Values(l_Index) = False
                End If

                ' Snapshot Invalid
                If (l_Structures.LevelMeasureStatus And &H4) = &H4 Then
                    m_ErrorTrends.ErrorTrends(29).Values(l_Index) = True
                Else
                    m_ErrorTrends.ErrorTrends(29).Values(l_Index) = False
                End If
                ' Auto probe length calib not valid
                If (l_Structures.LevelMeasureStatus And &H8) = &H8 Then
                    m_ErrorTrends.ErrorTrends(30).Values(l_Index) = True
                Else
                    m_ErrorTrends.ErrorTrends(30).Values(l_Index) = False
                End If
            Next

        Else
            Dim l_Index As Integer
            ' For an empty container l_Maxindex is -1, so the ReDims below make zero-length
            ' arrays. This also turns Values left Nothing by CreateErrorTrendStructure into empty
            ' arrays.
            Dim l_Maxindex As Integer = m_TrendContainer.Count - 1
            ' We have the same number of values, reset the array
            ReDim Preserve m_ErrorTrends.TimeStamps(l_Maxindex)

            For l_Index = 0 To m_ErrorTrends.ErrorTrends.Length - 1
                ' With equal counts, lengths and values stay as they were. With fewer samples, for
                ' example 10 stored and Count 8, entries 8 and 9 are dropped, and 0 to 7 keep
                ' their old values without being decoded again.
                ReDim Preserve m_ErrorTrends.ErrorTrends(l_Index).Values(l_Maxindex)
            Next

        End If
    End Sub

    ''' <summary>
    ''' The English default, or the translated caption after SetLanguage.
    ''' </summary>
    Public ReadOnly Property Caption() As String Implements IDeviceTrendControl.Caption
        Get
            Return m_Caption
        End Get
    End Property

    ''' <summary>
    ''' This control has no settings panel, so callers get Nothing.
    ''' </summary>
    Public ReadOnly Property ConfigControl() As System.Windows.Forms.UserControl Implements IDeviceTrendControl.ConfigControl
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' A fixed identifier from MY_NAME; unlike Caption, it is never translated.
    ''' </summary>
    Public ReadOnly Property ControlName() As String Implements IDeviceTrendControl.ControlName
        Get
            Return MY_NAME
        End Get
    End Property

    ''' <summary>
    ''' The English default, or the translated menu entry after SetLanguage.
    ''' </summary>
    Public ReadOnly Property MenuEntry() As String Implements IDeviceTrendControl.MenuEntry
        Get
            Return m_MenuEntry
        End Get
    End Property

    ''' <summary>
    ''' Raised only from the drawing area's scale handler at the end of the class. It carries the
    ''' container's axis settings with the area's new position and scale.
    ''' </summary>
    Public Event ScaleChanged(ByVal a_XAxisData As CDeviceTrendStructures.SXAxisConfigData) Implements IDeviceTrendControl.ScaleChanged

    ''' <summary>
    ''' If this runs before SetTrendContainer, the flag names are translated there, when
    ''' CreateErrorTrendStructure has made them.
    ''' </summary>
    Public Sub SetLanguage(ByVal a_Translator As JALDETO.GUI.CJaldetoPrivateGUITranslator) Implements IDeviceTrendControl.SetLanguage

        ' Stored first so a later SetTrendContainer can reapply it. a_Translator must not be
        ' Nothing, because GetEntry is called on it right away.
        m_Translator = a_Translator

        ' Caption and menu entry are replaced even before any container is set, since they don't
        ' depend on the flag table.
        m_Caption = m_Translator.GetEntry("cpt_ErrorTrend")
        m_MenuEntry = m_Translator.GetEntry("me_TrendGraphs")

        ' The drawing area gets the same translator for its own texts.
        CErrorTrendArea1.SetLanguage(m_Translator)

        ' Before the first SetTrendContainer the table doesn't exist, so only the caption, the
        ' menu entry and the area are translated.
        If m_ErrorTrends.ErrorTrends IsNot Nothing Then
            ' Names are set by index and must match the order built in CreateErrorTrendStructure;
            ' for example, flg_TempOOR goes to 19 and flg_TempOutOfRangeWarning to 26.
            m_ErrorTrends.ErrorTrends(0).Name = m_Translator.GetEntry("flg_HWError")
            ' Level Lost Warning
            m_ErrorTrends.ErrorTrends(1).Name = m_Translator.GetEntry("flg_LevelLostWarning")
            ' Overfill warning
            m_ErrorTrends.ErrorTrends(2).Name = m_Translator.GetEntry("flg_TankOverfilledWarning")
            ' TBF mode
            m_ErrorTrends.ErrorTrends(3).Name = m_Translator.GetEntry("flg_TbfMode")
            ' Reference Pulse Error
            m_ErrorTrends.ErrorTrends(4).Name = m_Translator.GetEntry("flg_RefPulseError")
            ' Level Lost  ERROR
            m_ErrorTrends.ErrorTrends(5).Name = m_Translator.GetEntry("flg_LevelLostError")
            ' Measurement Old
            m_ErrorTrends.ErrorTrends(6).Name = m_Translator.GetEntry("flg_MeasOld")
            ' Tank Overfilled Error
            m_ErrorTrends.ErrorTrends(7).Name = m_Translator.GetEntry("flg_TankOverfilled")
            ' Tank Empty Error
            m_ErrorTrends.ErrorTrends(8).Name = m_Translator.GetEntry("flg_LevelEmptyError")

            ' Converter Voltage Error
            m_ErrorTrends.ErrorTrends(9).Name = m_Translator.GetEntry("flg_ConverterVoltageError")
            ' Sensor Voltage Error
            m_ErrorTrends.ErrorTrends(10).Name = m_Translator.GetEntry("flg_SensorVoltageError")
            ' Current Output Drift
            m_ErrorTrends.ErrorTrends(11).Name = m_Translator.GetEntry("flg_CurrentOutputDrift")
            ' Oscillator Frequency Failure
            m_ErrorTrends.ErrorTrends(12).Name = m_Translator.GetEntry("flg_OscillatorFailure")
            ' Converter EEPROM Error
            m_ErrorTrends.ErrorTrends(13).Name = m_Translator.GetEntry("flg_ConverterEepromError")
            ' Converter RAM Error
            m_ErrorTrends.ErrorTrends(14).Name = m_Translator.GetEntry("flg_ConverterRamError")
            ' Converter ROM Error
            m_ErrorTrends.ErrorTrends(15).Name = m_Translator.GetEntry("flg_ConverterRomError")
            ' Sensor EEPROM Error
            m_ErrorTrends.ErrorTrends(16).Name = m_Translator.GetEntry("flg_SensorEepromError")
            ' Sensor RAM Error
            m_ErrorTrends.ErrorTrends(17).Name = m_Translator.GetEntry("flg_SensorRamError")
            ' Sensor ROM Error
            m_ErrorTrends.ErrorTrends(18).Name = m_Translator.GetEntry("flg_SensorRomError")
            ' Temperature out of range
            m_ErrorTrends.ErrorTrends(19).Name = m_Translator.GetEntry("flg_TempOOR")
            ' Sensor Processing Failure
            m_ErrorTrends.ErrorTrends(20).Name = m_Translator.GetEntry("flg_SensorProcessingFailure")

            ' Flange Lost
            m_ErrorTrends.ErrorTrends(21).Name = m_Translator.GetEntry("flg_FlangeLost")
            ' Reference Position Outside Range
            m_ErrorTrends.ErrorTrends(22).Name = m_Translator.GetEntry("flg_RefPosOutRge")
            ' Audio Signal Offset Outside Range
            m_ErrorTrends.ErrorTrends(23).Name = m_Translator.GetEntry("flg_OffsetOutRge")
            ' Temperature below -35°C
            m_ErrorTrends.ErrorTrends(24).Name = m_Translator.GetEntry("flg_TempBelow35Warning")
            ' Temperature above +75°C
            m_ErrorTrends.ErrorTrends(25).Name = m_Translator.GetEntry("flg_TempAbove75Warning")
            ' Temperature Out Of Range
            m_ErrorTrends.ErrorTrends(26).Name = m_Translator.GetEntry("flg_TempOutOfRangeWarning")
            ' Local Operation
            m_ErrorTrends.ErrorTrends(27).Name = m_Translator.GetEntry("flg_LocalOperation")
            ' Tank Empty Warning
            m_ErrorTrends.ErrorTrends(28).Name = m_Translator.GetEntry("flg_LevelEmptyWarning")

            ' Snapshot Invalid
            m_ErrorTrends.ErrorTrends(29).Name = m_Translator.GetEntry("flg_SnapshotInvalid")
            ' Auto probe Not Calibrated
            m_ErrorTrends.ErrorTrends(30).Name = m_Translator.GetEntry("flg_AutoProbeCalibNotValid")

            ' Redrawn at once so new names show without waiting for UpdateControl. Inside
            ' SetTrendContainer the area is drawn here and then again by UpdateControl.
            CErrorTrendArea1.DrawErrorTrends(m_ErrorTrends)
        End If
    End Sub

    ''' <summary>
    ''' Order matters. The table is rebuilt before translation because SetLanguage renames entries
    ''' by index and skips renaming when the table is missing; UpdateControl runs last to settle
    ''' array sizes and draw.
    ''' </summary>
    Public Sub SetTrendContainer(ByVal a_Container As IDeviceTrendContainer) Implements IDeviceTrendControl.SetTrendContainer

        ' A new container replaces all decoded data and resets the flag names to the English
        ' defaults, which a translator set before is applied to again.
        m_TrendContainer = a_Container

        ' Decodes every sample now, so the SetNewValues inside UpdateControl finds TimeStamps as
        ' long as Count and only resizes.
        CreateErrorTrendStructure()
        ' Skipped when SetLanguage has never run, which leaves the English fallback names.
        If m_Translator IsNot Nothing Then SetLanguage(m_Translator)
        UpdateControl()
    End Sub

    ''' <summary>
    ''' Call after the container gains samples. New samples are decoded, the axis mode follows
    ''' ShowTimeStamps, and the whole table is redrawn; scale and position are left to
    ''' UpdateControlSettings.
    ''' </summary>
    Public Sub UpdateControl() Implements IDeviceTrendControl.UpdateControl

        SetNewValues()
        ' ShowTimeStamps True selects eam_Time, otherwise eam_Blocknumber; the mode is set before
        ' DrawErrorTrends is called.
        If m_TrendContainer.XAxisSettings.ShowTimeStamps Then
            CErrorTrendArea1.setMode(eAxisMode.eam_Time)
        Else
            CErrorTrendArea1.setMode(eAxisMode.eam_Blocknumber)
        End If
        CErrorTrendArea1.DrawErrorTrends(m_ErrorTrends)
    End Sub

    ''' <summary>
    ''' Applies the container's axis settings to the area without touching the flag table or
    ''' redrawing data. It sets XScale and XPos, then makes the same mode choice as UpdateControl.
    ''' </summary>
    Public Sub UpdateControlSettings() Implements IDeviceTrendControl.UpdateControlSettings

        CErrorTrendArea1.XScale = m_TrendContainer.XAxisSettings.XScale
        CErrorTrendArea1.XValue = m_TrendContainer.XAxisSettings.XPos

        If m_TrendContainer.XAxisSettings.ShowTimeStamps Then
            CErrorTrendArea1.setMode(eAxisMode.eam_Time)
        Else
            CErrorTrendArea1.setMode(eAxisMode.eam_Blocknumber)
        End If
    End Sub

    ''' <summary>
    ''' The designer components must exist before MyInitialize, because that method configures
    ''' CErrorTrendArea1.
    ''' </summary>
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        MyInitialize()


    End Sub

    ''' <summary>
    ''' Gives the area its starting state: block-number mode and middle alignment. The mode holds
    ''' until UpdateControl or UpdateControlSettings reads ShowTimeStamps from a container.
    ''' </summary>
    Private Sub MyInitialize()


        CErrorTrendArea1.setMode(eAxisMode.eam_Blocknumber)

        CErrorTrendArea1.BlockAlign = eBlockAlign.eba_AlignNumbersMiddle


    End Sub

#End Region 'class Methods

    ''' <summary>
    ''' Runs when the area reports a new scale or position; a_Scale becomes XScale and a_Value
    ''' becomes XPos.
    ''' </summary>
    Private Sub CErrorTrendArea1_ScaleChanged(ByVal a_Scale As Double, ByVal a_Value As Double) Handles CErrorTrendArea1.ScaleChanged

        ' Starts from the container's current axis settings, so every field except XPos and XScale
        ' is passed on as it is. m_TrendContainer must already be set.
        Dim l_NewAxis As CDeviceTrendStructures.SXAxisConfigData = m_TrendContainer.XAxisSettings

        l_NewAxis.XPos = a_Value
        l_NewAxis.XScale = a_Scale

        ' The event is how the new axis reaches this control's owner; UpdateControlSettings is the
        ' method that pushes the container's axis settings back into the area.
        RaiseEvent ScaleChanged(l_NewAxis)
    End Sub
End Class
