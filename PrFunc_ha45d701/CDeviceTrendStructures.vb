''' <summary>
''' Marked not CLS-compliant because the nested structures expose public UShort and UInteger fields,
''' and unsigned types are outside the Common Language Specification.
''' </summary>
<System.CLSCompliant(False)> _
Public Class CDeviceTrendStructures

#Region " Types "


    ''' <summary>
    ''' Dim inside a Structure declares a public field. In a default instance Tag is Nothing and
    ''' every numeric field is zero. Tag is the only reference-typed field.
    ''' </summary>
    Public Structure SConfiguration

        Dim Tag As String
        Dim LengthUnit As Byte                 ' 0 for meter in feet                  - config
        Dim ConversionUnit As Byte             ' VolumeUnit (litre, mm³, cm³, yd³, ft³, US gal , UK gal)                 - config
        Dim DisplayLanguage As Byte            ' 0-German/1-English/2-French/3-Dutch/4-Swedish/5-Spanish/6-Portuguese/7-Italian/8-Polish  - config
        Dim DisplayLengthUnit As Byte
        Dim DisplayVolumeUnit As Byte
        Dim OutputFct As Byte                 ' 0-I0/1-I0I20/2-Digital/3-I0I21/4-I21/5-I0I22/6-I22/7-I0I23/8-I23 - config
        Dim OutputRange As Byte               ' 0 - 20 mA or 1 - 4 & 20 mA      - config
        Dim OutputErrorDelay As Byte
        Dim ApplicationMode As Byte
        Dim AutoProductEpsilonR As Byte       '0 - Epsilon Fix, 1 - Epsilon auto  - config

        Dim ProbeEndPulseType As Byte
        Dim LevelLostAlarm As Byte
        Dim InterfaceLostAlarm As Byte
        Dim OverfillAlarm As Byte

        Dim TankHeight As Single
        Dim TimeConstant As Single
        Dim CurrentScale_Max As Single
        Dim CurrentScale_Min As Single
        Dim ProbeLength As Single
        Dim BlockingDistance As Single

        Dim MeasurementThreshold As Single
        Dim ProbeEndThreshold As Single
        Dim EpsilonRGas As Single
        Dim EpsilonRProduct As Single
        Dim TracingVelocity As Single
        Dim CounterweightHeight As Single
        Dim OffsetMeasurement As Single
        Dim CalspeedElec As Single
        Dim CalspeedMeca As Single
        Dim AttenuationFactor As Single
        Dim FullArea As Single
        Dim EmptyArea As Single
        Dim InterfaceMiniLayer As Single
        Dim DetectionDelay As Single
        Dim DynamicSnapshotSize As Single
        Dim SnapshotMode As Byte
        Dim AutoProbeEnable As Byte
        Dim ProbeType As UShort
        Dim EntireSearchMode As UShort
        Dim MinimumWindow As Single

        Dim EmptyAlarm As Byte           ' bit0    bit1              bit2             bit3               -   config
        '       EndOfSearchRangeAlarm, LevelLostAlarm, SettingsErrorAlarm, OverfillAlarm
        Dim Option1 As Byte         ' bit7    bit6 bit5-bit0    
        '       ConnectSnapshot, (value less than) MinimumDistance, EpsElecTime threshold 
        Dim Option2 As Single       ' EpsElecTime in s
        ''' <summary>
        ''' Read this together with bit6 of Option1 to know which meaning applies.
        ''' </summary>
        Dim Option3 As Single       ' MinimumDistance or option1 (depending on bit6)
        Dim Option4 As Single
        Dim Option5 As Single
        Dim Option6 As Byte
        Dim Option7 As Byte
        Dim Option8 As Byte
        Dim Option9 As Byte
        Dim Option10 As Byte
        Dim LinearityPt1_ref As UShort
        Dim LinearityPt1_corr As UShort
        Dim LinearityPt2_ref As UShort
        Dim LinearityPt2_corr As UShort
        Dim LinearityPt3_ref As UShort
        Dim LinearityPt3_corr As UShort
        Dim LinearityPt4_ref As UShort
        Dim LinearityPt4_corr As UShort

    End Structure

    ''' <summary>
    ''' All four fields are strings, so a default instance holds Nothing in each until they are
    ''' assigned.
    ''' </summary>
    Public Structure SDeviceID
        Public FirmwareVersionConverter As String
        Public FirmwareVersionSensor As String
        Public FirmwareVersionHMI As String
        Public ConvertSerNum As String
    End Structure

    ''' <summary>
    ''' Level and Volume are arrays and are Nothing in a default instance. Copying the structure
    ''' copies only the array references, so both copies share and modify the same points. Nothing
    ''' here keeps PointsNum equal to the array lengths, so check both before indexing.
    ''' </summary>
    Public Structure SConversion   ' Table de conversion niveau-volume   -config
        Dim PointsNum As Short
        Dim LengthUnit As Byte
        Dim VolumeUnit As Byte
        Dim Level() As Single
        Dim Volume() As Single
    End Structure

    ''' <summary>
    ''' All fields are value types, so a copy of this structure is fully independent of the
    ''' original.
    ''' </summary>
    Public Structure SNumericalData

        Dim valLevel As Single 'level
        Dim valDistance As Single 'probe end + offset  
        Dim valVolume As Single 'volume
        Dim valUllage As Single 'ullage
        Dim valInterfaceLevel As Single 'interface
        Dim SnapshotDistanceVariationCounter As UShort
        Dim SnapshotParasiteDetectionCounter As UShort
        Dim ActualMeasuringMode As UShort ' see EMeasuringMode
        Dim IsAutoProbeLengthSetupValid As Byte
        Dim ProbeEndPulseSign As Byte

        Dim IsSnapshotValid As UShort
        Dim SnapshotTimeStamp As UInteger
        Dim DynamicSnapshotSize As UShort
        Dim SnapshotStart As UShort
        Dim SnapshotEepromWriteCounter As UShort

        Dim valCurrent As Single
        Dim valPercentage As Single
        Dim valEpsilonR_Used As Single 'epsilon for distance calculation
        Dim valEpsilonR_raw As Single 'epsilon elec
        Dim HardwareStatus As Byte
        Dim VoltageStatus As Byte
        Dim PulsesStatus As Byte
        Dim LevelMeasureStatus As Byte 'Eeprom Status
        Dim AdditionnalMeasureStatus As Byte 'AdditionalMeasureStatus
        Dim InfoStatus As Byte

        Dim RefPulseAmplitude As UShort 'NumericalValues.ReferencePulseTopAmplitude
        Dim LevelPulseAmplitude As UShort 'NumericalValues.LevelTopPulseAmplitude
        Dim ProbeEndPulseAmplitude As UShort 'NumericalValues.ProbeEndTopPulseAmplitude
        ''' <summary>
        ''' As a UInteger millisecond counter, this holds at most 4,294,967,295 ms, which is about
        ''' 49.7 days.
        ''' </summary>
        Dim TimeStamp As UInteger ' MilliSecondCounter
        Dim MeasurementAvailableFlag As Byte
        Dim ConfigurationLockedFlag As Byte
        Dim OperationRequestStatus As Byte
        Dim DummyByte As Byte

        Dim valDistanceRaw As Single            ' distance before offset
        Dim ucPeakDetectSelectedAlgo As Byte    ' Safety options
        Dim SnapshotPulsCorrectionStatus As Byte
        Dim SnapshotEndType As Byte
        Dim SnapshotBuiltCondition As Byte
        Dim valEpsilonR As Single                                       ' EPSILONR variable
        Dim valEpsilonRRaw As Single                                    ' EPSILONR RAW variable calculated by the dynamic measure algorithm (UZ/UR)
        Dim SnapshDistanceVariationCounter As UShort
        Dim SnapshParasiteDetectionCounter As UShort
        Dim SnapshVirtualPulseCounter As UShort
        Dim ReferencePulseFunctioningStatus As UShort           ' Reference TOPPULSE parameters
        Dim FlangePulseFunctioningStatus As UShort              ' Flange TOPPULSE parameters
        Dim LevelPulseFunctioningStatus As UShort               ' Level TOPPULSE parameters
        Dim ProbeEndSetupValid As Byte
        Dim AutoProbeEndPulseSign As Byte
        Dim ProbeEndPulseFunctioningStatus As UShort            ' ProbeEnd TOPPULSE parameters
        Dim EpsilonRStatus As UShort                            ' EPSILONR status
        Dim EpsilonRTestStatus As UShort                        ' EPSILONR TEST status
        Dim SensorStatus As UShort                              ' SENSOR status (if level pulse top is bellow threshold)
        Dim RefTopPulseAmplitude As UShort
        Dim RefTopPulsePosition As UShort                       ' REFERENCE TOPPULSE 
        Dim RefStartPulsePosition As UShort                     ' REFERENCE TOPPULSE 
        Dim RefEndPulsePosition As UShort                       ' REFERENCE TOPPULSE 
        Dim ReferencePulsePosition As Single                    ' Flangepulse + offset
        Dim FlangeTopPulseAmplitude As UShort                   ' FLANGE TOPPULSE 
        Dim FlangeTopPulsePosition As UShort                    ' FLANGE TOPPULSE 
        Dim FlangeStartPulsePosition As UShort                  ' FLANGE TOPPULSE 
        Dim FlangeEndPulsePosition As UShort                    ' FLANGE TOPPULSE 
        Dim FlangePulsePosition As Single                       ' FLANGE TOPPULSE 
        Dim LevelTopPulseAmplitude As UShort                    ' LEVEL TOPPULSE 
        Dim LevelTopPulsePosition As UShort                     ' LEVEL TOPPULSE 
        Dim LevelStartPulsePosition As UShort                   ' LEVEL TOPPULSE 
        Dim LevelEndPulsePosition As UShort                     ' LEVEL TOPPULSE 
        Dim LevelPulsePosition As Single                        ' LEVEL TOPPULSE 
        Dim SnapshotValid As UShort                             ' SNAPSHOT Validity
        Dim SnapshotRecordingTimeStamp As UInteger              ' SNAPSHOT Rcording timestamp
        Dim SnapshotSize As UShort                              ' SNAPSHOT Size
        Dim SnapshotStartIndex As UShort                        ' SNAPSHOT  start Index
        Dim SnapshotEepWriteCounter As UShort                   ' SNAPSHOT  Eeprom write counter
        Dim ProbeEndTopPulseAmplitude As UShort                 ' PROBE END TOPPULSE 
        Dim ProbeEndTopPulsePosition As UShort                  ' PROBE END TOPPULSE 
        Dim ProbeEndStartPulsePosition As UShort                ' PROBE END TOPPULSE 
        Dim ProbeEndEndPulsePosition As UShort                  ' PROBE END TOPPULSE 
        Dim ProbeEndPulsePosition As Single                     ' PROBE END TOPPULSE + offset
        Dim TimeStampLastSuccessfulMeasure As UInteger          ' TimeStamp of last valid measure
        Dim OperationStatusSensor As UShort                     ' Operation status of the sensor ( IDLE / MEASUREMENT)


    End Structure


    ''' <summary>
    ''' Both signals are Nothing until assigned. A copy of the structure shares the same byte arrays
    ''' with the original.
    ''' </summary>
    Public Structure SAnalogSignal
        'in
        Dim sigOscilloscope() As Byte
        Dim sigSnapshot() As Byte
    End Structure

    ''' <summary>
    ''' Holds only value-typed fields, so each copy can be changed without affecting the original.
    ''' </summary>
    Public Structure SXAxisConfigData
        Public XScale As Double
        Public XPos As Double
        Public ShowTimeStamps As Boolean
        Public ShowLengthValues As Boolean
        Public ShowShapes As Boolean
    End Structure

#End Region

End Class
