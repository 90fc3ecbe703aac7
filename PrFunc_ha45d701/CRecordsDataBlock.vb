' Parses, checks, builds and serializes one record block of a binary trend file: a 16-byte header
' (Int16 block id, Int32 milliseconds since midnight, Int32 day count, Int16 data length, Int32
' unused) followed by that many data bytes. Every Init overload ends in CreateBlock, which reads
' the header, applies the length rules for the block's id and sets m_BlockInvalid. A block can
' come from a byte array or a file stream, or be assembled from a string or from function
' arguments through SetDataToArray. The GetBlockData overloads then decode the stored data portion
' into typed structures by block id, and the byte-array overload rebuilds the whole block for
' writing.
Imports IKS.DTM.PrivateFunctions

''' <summary>
''' Holds one block at a time, and each Init call replaces the header, the data portion and the
''' validity flag left by the previous one.
''' </summary>
Friend Class CRecordsDataBlock

#Region " Delaration"

    ''' <summary>
    ''' In-memory copy of the 16-byte header, whose field sizes 2+4+4+2+4 add up to
    ''' BLOCK_HEADER_LENGTH at the byte offsets listed in eHeader_BLOCK; GetBlockData(bytes) writes
    ''' Unused back exactly as it was read.
    ''' </summary>
    Friend Structure T_BLOCK_HEADER
        Dim BlockIdentification As Int16
        Dim TimeStamp_ms As Int32
        Dim TimeStamp_days As Int32
        Dim DataLength As Int16
        Dim Unused As Int32
    End Structure
    Friend Structure T_BLOCK
        Dim Header As T_BLOCK_HEADER
        Dim DataPortion() As Byte
    End Structure

    ''' <summary>
    ''' Value of the Int16 at header offset 0. CreateBlock accepts exactly these six ids and flags
    ''' any other value invalid, and the numbers are the ones stored in the file, so they must not
    ''' be renumbered.
    ''' </summary>
    Friend Enum eBlockID
        ConfigurationData = 0
        ConversionData = 1
        EmptySpectrumData = 2
        AnalisisData = 8
        CommentData = 16
        LinkData = 256
    End Enum
    ''' <summary>
    ''' Filled by the comment-block reader with the data portion taken as characters up to the first
    ''' zero byte.
    ''' </summary>
    Friend Structure T_COMMENT_DATA
        Dim TextString As String
    End Structure
    ''' <summary>
    ''' Filled by the link-block reader in the same way, from the data portion of a LinkData block.
    ''' </summary>
    Friend Structure T_LINK_DATA
        Dim FileName As String
    End Structure
    Friend Structure T_CONVERSION_DATA
        Dim PointsNum As Int16
        Dim LengthUnit As Byte
        Dim VolumeUnit As Byte
        Dim Level() As Single
        Dim Volume() As Single
    End Structure
    ''' <summary>
    ''' Index of each configuration setting in the argument array given to the configuration Init,
    ''' counted from its a_off; this is the argument order, not the byte layout, which Init writes
    ''' at explicit offsets.
    ''' </summary>
    Friend Enum eCfgData
        Tag = 0                  '10 bytes
        LengthUnit = 1
        ConversionUnit = 2
        DisplayLanguage = 3
        DisplayLengthUnit = 4
        DisplayVolumeUnit = 5
        OutputFct = 6
        OutputRange = 7
        OutputErrorDelay = 8
        ApplicationMode = 9
        AutoProductEpsilonR = 10
        ProbeEndPulseType = 11
        LevelLostAlarm = 12
        InterfaceLostAlarm = 13
        OverfillAlarm = 14
        TankHeight = 15
        TimeConstant = 16
        CurrentScale_Min = 17
        CurrentScale_Max = 18
        ProbeLength = 19
        BlockingDistance = 20
        MeasurementThreshold = 21
        ProbeEndThreshold = 22
        EpsilonRGas = 23
        EpsilonRProduct = 24
        TracingVelocity = 25
        CounterweightHeight = 26
        OffsetMeasurement = 27
        CalspeedElec = 28
        CalspeedMeca = 29
        AttenuationFactor = 30
        FullArea = 31
        EmptyArea = 32
        InterfaceMiniLayer = 33
        DetectionDelay = 34
        DynamicSnapshotSize = 35
        SnapshotMode = 36
        AutoProbeEnable = 37
        ProbeType = 38
        EntireSearchMode = 39
        MinimumWindow = 40
        EmptyAlarm = 41
        Option1 = 42
        Option2 = 43
        Option3 = 44
        Option4 = 45
        Option5 = 46
        Option6 = 47
        Option7 = 48
        Option8 = 49
        Option9 = 50
        Option10 = 51
        LinearityPt1_ref = 52
        LinearityPt1_corr = 53
        LinearityPt2_ref = 54
        LinearityPt2_corr = 55
        LinearityPt3_ref = 56
        LinearityPt3_corr = 57
        LinearityPt4_ref = 58
        LinearityPt4_corr = 59
    End Enum

    ''' <summary>
    ''' Byte offsets of the header fields inside a block, used both by CreateBlock and by the Init
    ''' overloads; each offset plus its field size is the next offset, e.g. TimeStamp_Date 6 + 4
    ''' bytes = DataLength 10.
    ''' </summary>
    Private Enum eHeader_BLOCK
        BlockIdentification = 0
        TimeStamp_ms = 2
        TimeStamp_Date = 6
        DataLength = 10
        Unused = 12
    End Enum
    ''' <summary>
    ''' Argument indices relative to a_off for the conversion Init: the point count, two unit bytes,
    ''' then up to 30 levels from index 3 and up to 30 volumes from index 33, which matches
    ''' MAXI_POINT_NUMBER_IN_CONVERSION_TABLE.
    ''' </summary>
    Private Enum eConversionData
        Points = 0                'INT16 bytes
        LevelUnit = 1
        VolumeUnit = 2
        LevelValues = 3
        VolumeValues = 33
    End Enum
    
#End Region

#Region "Private members"

    ''' <summary>
    ''' Used as an array upper bound in the numerical-data reader, so its buffer holds 181 bytes,
    ''' and the data portion must hold those plus 8 leading bytes, 189 in all.
    ''' </summary>
    Private Const SIZE_OF_NUMERIC_AND_ANALOG_DATA As Integer = 180
    ''' <summary>
    ''' Element counts copied by the analog-signal reader; the oscilloscope curve comes first and
    ''' the snapshot curve follows it, 700 bytes together.
    ''' </summary>
    Private Const SIZE_SNAPSHOT As Integer = 200
    Private Const SIZE_OSCILLOSCOPE As Integer = 500

    ''' <summary>
    ''' Header size; the total length of any block is this plus its DataLength field.
    ''' </summary>
    Private Const BLOCK_HEADER_LENGTH As Integer = 16
    ''' <summary>
    ''' Data-portion length of the full configuration layout; a 100-byte portion is the shorter
    ''' layout read by the second branch of the configuration reader, and CreateBlock rejects every
    ''' other length.
    ''' </summary>
    Private Const CONFIG_BLOCK_LENGTH As Integer = 157
    Private Const CONFIG_BLOCK_LENGTH_V_1_00 As Integer = 100

    '(30 * 8) + 4 = 240 + 4 = 244
    Private Const MAXI_POINT_NUMBER_IN_CONVERSION_TABLE As Integer = 30
    '------------

    Private m_BlockInvalid As Boolean = True
    ''' <summary>
    ''' Only stored and returned through OffsetInFile; parsing always uses the offset passed to Init
    ''' instead.
    ''' </summary>
    Private m_StartOffsetInFile As Integer

    ''' <summary>
    ''' Set by CreateBlock and by the TimeStamp setters, and GetBlockData(bytes) rebuilds the
    ''' written header from it.
    ''' </summary>
    Private m_BlockHeader As T_BLOCK_HEADER
    ''' <summary>
    ''' Exactly DataLength bytes copied from the source, without the header; CreateBlock allocates
    ''' it last, so a check that exits early leaves the previous data portion in place.
    ''' </summary>
    Private m_DataPortion() As Byte

#End Region

#Region " Public properties."

    Friend Property OffsetInFile() As Integer
        Get
            Return m_StartOffsetInFile
        End Get
        Set(ByVal value As Integer)
            m_StartOffsetInFile = value
        End Set
    End Property

    ''' <summary>
    ''' True for a new instance and after any failed Init; every GetBlockData overload, BlockLength
    ''' and BlockId check it before touching the data.
    ''' </summary>
    Friend ReadOnly Property IsBlockInvalid() As Boolean
        Get
            Return m_BlockInvalid
        End Get
    End Property

    ''' <summary>
    ''' For a configuration block this gives 16 + 157 = 173; an invalid block reports 0.
    ''' </summary>
    Friend ReadOnly Property BlockLength() As Integer
        Get
            Dim a_BlockLength As Integer
            If Not m_BlockInvalid Then
                a_BlockLength = BLOCK_HEADER_LENGTH + m_DataPortion.Length
            Else
                a_BlockLength = 0
            End If
            Return a_BlockLength
        End Get
    End Property

    ''' <summary>
    ''' An invalid block reports ConfigurationData, the same value a real configuration block has,
    ''' so IsBlockInvalid has to be checked to tell the two apart.
    ''' </summary>
    Friend ReadOnly Property BlockId() As eBlockID
        Get
            Dim a_ID As eBlockID
            If Not m_BlockInvalid Then
                a_ID = CType(m_BlockHeader.BlockIdentification, eBlockID)
            Else
                a_ID = eBlockID.ConfigurationData
            End If
            Return a_ID
        End Get
    End Property

    ''' <summary>
    ''' Converts between a Date and the two header fields; setting it changes only the header, and
    ''' GetBlockData(bytes) then writes the new stamp with the data portion unchanged.
    ''' </summary>
    Friend Property TimeStamp() As Date
        Get
            Return Me.GetTimeStamp_Date(m_BlockHeader.TimeStamp_days, m_BlockHeader.TimeStamp_ms)
        End Get
        Set(ByVal value As Date)
            m_BlockHeader.TimeStamp_ms = Me.GetTimeStamp_ms(value)
            m_BlockHeader.TimeStamp_days = Me.GetTimeStamp_days(value)
        End Set
    End Property

    ''' <summary>
    ''' Raw milliseconds since midnight as held in the header, with no conversion.
    ''' </summary>
    Friend Property TimeStamp_ms() As Integer
        Get
            Return m_BlockHeader.TimeStamp_ms
        End Get
        Set(ByVal value As Integer)
            m_BlockHeader.TimeStamp_ms = value
        End Set
    End Property

    ''' <summary>
    ''' Raw day count as held in the header, in the numbering produced by GetTimeStamp_days.
    ''' </summary>
    Friend Property TimeStamp_days() As Integer
        Get
            Return m_BlockHeader.TimeStamp_days
        End Get
        Set(ByVal value As Integer)
            m_BlockHeader.TimeStamp_days = value
        End Set
    End Property

#End Region

#Region "Public methods"

    ''' <summary>
    ''' Parses a block that starts at a_Off inside a larger buffer; bytes past the block's
    ''' DataLength are ignored, and BlockLength then tells how far the block reaches from a_Off.
    ''' </summary>
    Public Sub Init(ByVal a_arr() As Byte, ByVal a_Off As Integer)
        Me.CreateBlock(a_arr, a_Off)
    End Sub

    ''' <summary>
    ''' Reads the header at a_Off, then exactly the DataLength bytes that follow, and parses the
    ''' combined buffer from index 0. Any exception, such as a negative length or a closed stream,
    ''' ends in an invalid block instead of reaching the caller.
    ''' </summary>
    Public Sub Init(ByVal fs As System.IO.FileStream, ByVal a_Off As Integer)

        Try
            Dim a_Bytes(BLOCK_HEADER_LENGTH - 1) As Byte
            Dim a_Sng As Int16

            fs.Position = a_Off
            fs.Read(a_Bytes, 0, BLOCK_HEADER_LENGTH)
            a_Sng = BitConverter.ToInt16(a_Bytes, eHeader_BLOCK.DataLength)
            ' For a header announcing 157 data bytes the buffer grows to 173, and the second read
            ' fills indexes 16 to 172 while Preserve keeps the header bytes.
            ReDim Preserve a_Bytes(BLOCK_HEADER_LENGTH + a_Sng - 1)
            ' Position is set again explicitly, so the data read does not depend on where the
            ' header read left the stream.
            fs.Position = a_Off + BLOCK_HEADER_LENGTH
            ' A file that ends before the announced data leaves the block invalid.
            If fs.Read(a_Bytes, BLOCK_HEADER_LENGTH, a_Sng) < a_Sng Then a_Bytes = Nothing
            Me.CreateBlock(a_Bytes, 0)

        Catch ex As Exception
            Me.CreateBlock(Nothing, 0)
        End Try

    End Sub

    ''' <summary>
    ''' Builds a block of the given type around the characters of a_str, stamped with the current
    ''' time; DataLength is the string length, and each character becomes one byte, with any code
    ''' above 255 stored as a question mark.
    ''' </summary>
    Public Sub Init(ByVal a_BlockType As eBlockID, ByVal a_str As String)
        Dim a_arr() As Byte
        Dim a_sTimeStamp As Date = Date.Now
        ' a_str must not be Nothing, because its Length is read here and this method has no
        ' handler.
        Dim a_Len As Integer = a_str.Length

        ' Upper bound 16 + length gives 17 + length bytes: header, text, and one extra byte for
        ' the zero written last. CreateBlock copies only DataLength bytes, so that zero never
        ' becomes part of the stored data portion.
        ReDim Preserve a_arr(BLOCK_HEADER_LENGTH + a_Len)
        ' An Int16 argument binds to the Int32 overload of SetDataToArray, so four bytes are
        ' written here. For ids up to 32767 the upper two are zero and the timestamp written at
        ' offset 2 overwrites them, which is why the id must come first.
        Me.SetDataToArray(a_arr, eHeader_BLOCK.BlockIdentification, CType(a_BlockType, Int16))
        Me.SetDataToArray(a_arr, eHeader_BLOCK.TimeStamp_ms, GetTimeStamp_ms(a_sTimeStamp))
        Me.SetDataToArray(a_arr, eHeader_BLOCK.TimeStamp_Date, GetTimeStamp_days(a_sTimeStamp))
        ' The same four-byte write puts DataLength at 10 and 11 and zeros into Unused at 12 and
        ' 13; a string longer than 32767 characters overflows the Int16 conversion and throws to
        ' the caller.
        Me.SetDataToArray(a_arr, eHeader_BLOCK.DataLength, CType(a_Len, Int16))
        Me.SetDataToArray(a_arr, BLOCK_HEADER_LENGTH, a_str, a_Len)
        Me.SetDataToArray(a_arr, BLOCK_HEADER_LENGTH + a_Len, CType(0, Byte))

        Me.CreateBlock(a_arr, 0)
    End Sub

    Public Sub Init(ByVal a_BlockType As eBlockID, ByVal a_TimeStamp As Date, ByVal a_str As String)

        Dim a_b() As Byte
        Dim a_BtoS As New CHBT_2
        ' Starts empty, so a_arrData.Length stays 0 until a conversion or the ReDim below fills
        ' it.
        Dim a_arrData(-1) As Byte

        Try
            ' A Nothing string, a False result from GetES or GetAD, or any exception all leave the
            ' block invalid. GetES is used for EmptySpectrumData and GetAD for every other type.
            If a_str IsNot Nothing Then
                If a_BlockType = eBlockID.EmptySpectrumData Then

                    If a_str <> "" Then
                        If a_BtoS.GetES(a_arrData, a_str) = False Then  '325 bytes
                            Me.CreateBlock(Nothing, 0)
                            Exit Sub
                        End If
                    Else
                        ' An empty string gives 20 zero bytes, the smallest data portion
                        ' CreateBlock accepts for EmptySpectrumData.
                        ReDim a_arrData(19)
                    End If
                Else
                    If a_BtoS.GetAD(a_arrData, a_str) = False Then  '325 bytes
                        Me.CreateBlock(Nothing, 0)
                        Exit Sub
                    End If
                End If
                ' Header plus the converted bytes, in a new array, so the header's Unused field
                ' stays zero.
                ReDim a_b(BLOCK_HEADER_LENGTH + a_arrData.Length - 1)

                Me.SetDataToArray(a_b, eHeader_BLOCK.BlockIdentification, CType(a_BlockType, Int16))
                Me.SetDataToArray(a_b, eHeader_BLOCK.TimeStamp_ms, GetTimeStamp_ms(a_TimeStamp))
                Me.SetDataToArray(a_b, eHeader_BLOCK.TimeStamp_Date, GetTimeStamp_days(a_TimeStamp))
                ' Converted data longer than 32767 bytes overflows the Int16 conversion, and the
                ' handler below then marks the block invalid.
                Me.SetDataToArray(a_b, eHeader_BLOCK.DataLength, CType(a_arrData.Length, Int16))

                Array.Copy(a_arrData, 0, a_b, BLOCK_HEADER_LENGTH, a_arrData.Length)

                Me.CreateBlock(a_b, 0)
            Else
                Me.CreateBlock(Nothing, 0)
            End If
        Catch ex As Exception
            Me.CreateBlock(Nothing, 0)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a configuration or conversion block from typed arguments read from a_args(a_off) on,
    ''' or for EmptySpectrumData hands the Value of a_args(a_off) to the text overload. The handler
    ''' only sets m_BlockInvalid, so the header and data portion of an earlier block stay in memory.
    ''' </summary>
    Public Sub Init(ByVal a_BlockType As eBlockID, ByVal a_TimeStamp As Date, ByVal a_args() As IFunctionArgument, ByVal a_off As Integer)
        Dim a_arr() As Byte
        Dim a_lng As Integer

        Dim a_RawConv As New CRawConv

        Try
            If a_BlockType <> eBlockID.EmptySpectrumData Then
                ' Header only at first, and each Case sets DataLength and grows the array with
                ' Preserve so the header survives. A type without a Case keeps DataLength 0, so a
                ' comment or link block ends valid and empty, while an analysis block fails
                ' because CreateBlock reads an Int16 past the 16 bytes.
                ReDim a_arr(BLOCK_HEADER_LENGTH - 1)
                Me.SetDataToArray(a_arr, eHeader_BLOCK.BlockIdentification, CType(a_BlockType, Int16))
                Me.SetDataToArray(a_arr, eHeader_BLOCK.TimeStamp_ms, GetTimeStamp_ms(a_TimeStamp))
                Me.SetDataToArray(a_arr, eHeader_BLOCK.TimeStamp_Date, GetTimeStamp_days(a_TimeStamp))

                Select Case a_BlockType
                    Case eBlockID.ConfigurationData
                        Me.SetDataToArray(a_arr, eHeader_BLOCK.DataLength, CType(CONFIG_BLOCK_LENGTH, Int16))
                        ' The offsets written below are absolute within the whole block, so the
                        ' Tag starts at 16.
                        ReDim Preserve a_arr(BLOCK_HEADER_LENGTH + CONFIG_BLOCK_LENGTH - 1)

                        ' The tag goes through the four-argument string writer, which cuts it or
                        ' pads it with spaces to exactly 10 bytes, filling 16 to 25.
                        Me.SetDataToArray(a_arr, BLOCK_HEADER_LENGTH, a_args(a_off + eCfgData.Tag).Value, 10)
                        ' CType to Byte throws for values outside 0 to 255; the exception reaches
                        ' the handler at the end of the method and marks the block invalid.
                        Me.SetDataToArray(a_arr, 26, CType(a_args(a_off + eCfgData.LengthUnit).IntValue, Byte))    'length unit               26
                        Me.SetDataToArray(a_arr, 27, CType(a_args(a_off + eCfgData.ConversionUnit).IntValue, Byte))   'conversion unit         27
                        Me.SetDataToArray(a_arr, 28, CType(a_args(a_off + eCfgData.DisplayLanguage).IntValue, Byte))   'language              28
                        Me.SetDataToArray(a_arr, 29, CType(a_args(a_off + eCfgData.DisplayLengthUnit).IntValue, Byte))   'display length unit    29
                        Me.SetDataToArray(a_arr, 30, CType(a_args(a_off + eCfgData.DisplayVolumeUnit).IntValue, Byte))   'display wolume unit    30
                        Me.SetDataToArray(a_arr, 31, CType(a_args(a_off + eCfgData.OutputFct).IntValue, Byte))   'output fct                31
                        Me.SetDataToArray(a_arr, 32, CType(a_args(a_off + eCfgData.OutputRange).IntValue, Byte))   'output range             32
                        Me.SetDataToArray(a_arr, 33, CType(a_args(a_off + eCfgData.OutputErrorDelay).IntValue, Byte))   'output error delay       33
                        Me.SetDataToArray(a_arr, 34, CType(a_args(a_off + eCfgData.ApplicationMode).IntValue, Byte))   'application mode         34
                        Me.SetDataToArray(a_arr, 35, CType(a_args(a_off + eCfgData.AutoProductEpsilonR).IntValue, Byte))   'auto product epsilon R 35
                        Me.SetDataToArray(a_arr, 36, CType(a_args(a_off + eCfgData.ProbeEndPulseType).IntValue, Byte))   'probe end pulse type     36
                        Me.SetDataToArray(a_arr, 37, CType(a_args(a_off + eCfgData.LevelLostAlarm).IntValue, Byte))   'level lost alarm               37
                        Me.SetDataToArray(a_arr, 38, CType(a_args(a_off + eCfgData.InterfaceLostAlarm).IntValue, Byte))   'interface lost alarm       38 
                        Me.SetDataToArray(a_arr, 39, CType(a_args(a_off + eCfgData.OverfillAlarm).IntValue, Byte))   'overfill alarm           39
                        ' Doubles are narrowed to Single and take 4 bytes, so these fields step by
                        ' 4 from 40 up to 120.
                        Me.SetDataToArray(a_arr, 40, CType(a_args(a_off + eCfgData.TankHeight).DoubleValue, Single))   'tank height             40
                        Me.SetDataToArray(a_arr, 44, CType(a_args(a_off + eCfgData.TimeConstant).DoubleValue, Single))  'time const             44
                        Me.SetDataToArray(a_arr, 48, CType(a_args(a_off + eCfgData.CurrentScale_Min).DoubleValue, Single))  'current scale min  48
                        Me.SetDataToArray(a_arr, 52, CType(a_args(a_off + eCfgData.CurrentScale_Max).DoubleValue, Single))   'current scale max  52
                        Me.SetDataToArray(a_arr, 56, CType(a_args(a_off + eCfgData.ProbeLength).DoubleValue, Single))   'probe length             56
                        Me.SetDataToArray(a_arr, 60, CType(a_args(a_off + eCfgData.BlockingDistance).DoubleValue, Single))  'blocking distance        60
                        Me.SetDataToArray(a_arr, 64, CType(a_args(a_off + eCfgData.MeasurementThreshold).DoubleValue, Single))    'measure threshold 64
                        Me.SetDataToArray(a_arr, 68, CType(a_args(a_off + eCfgData.ProbeEndThreshold).DoubleValue, Single))   'probe end threshold   68
                        Me.SetDataToArray(a_arr, 72, CType(a_args(a_off + eCfgData.EpsilonRGas).DoubleValue, Single))    'EpsilonR gas            72
                        Me.SetDataToArray(a_arr, 76, CType(a_args(a_off + eCfgData.EpsilonRProduct).DoubleValue, Single))    'epsilonR prod          76
                        Me.SetDataToArray(a_arr, 80, CType(a_args(a_off + eCfgData.TracingVelocity).DoubleValue, Single))    'tracing velocity       80
                        Me.SetDataToArray(a_arr, 84, CType(a_args(a_off + eCfgData.CounterweightHeight).DoubleValue, Single))   'counterweight height   84
                        Me.SetDataToArray(a_arr, 88, CType(a_args(a_off + eCfgData.OffsetMeasurement).DoubleValue, Single))   'offset measurement    88
                        Me.SetDataToArray(a_arr, 92, CType(a_args(a_off + eCfgData.CalspeedElec).DoubleValue, Single))   'calspeed elec             92
                        Me.SetDataToArray(a_arr, 96, CType(a_args(a_off + eCfgData.CalspeedMeca).DoubleValue, Single))   'calspeed meca             96
                        Me.SetDataToArray(a_arr, 100, CType(a_args(a_off + eCfgData.AttenuationFactor).DoubleValue, Single))    'attenuation factor    100
                        Me.SetDataToArray(a_arr, 104, CType(a_args(a_off + eCfgData.FullArea).DoubleValue, Single)) 'full area       104
                        Me.SetDataToArray(a_arr, 108, CType(a_args(a_off + eCfgData.EmptyArea).DoubleValue, Single))   'empty area              108
                        Me.SetDataToArray(a_arr, 112, CType(a_args(a_off + eCfgData.InterfaceMiniLayer).DoubleValue, Single))   'iterface mini layer  112
                        Me.SetDataToArray(a_arr, 116, CType(a_args(a_off + eCfgData.DetectionDelay).DoubleValue, Single))   'detection delay     116
                        Me.SetDataToArray(a_arr, 120, CType(a_args(a_off + eCfgData.DynamicSnapshotSize).DoubleValue, Single))   'dynamic snaphot size   120
                        Me.SetDataToArray(a_arr, 124, CType(a_args(a_off + eCfgData.SnapshotMode).IntValue, Byte))  'snapshot mode  124
                        Me.SetDataToArray(a_arr, 125, CType(a_args(a_off + eCfgData.AutoProbeEnable).IntValue, Byte))   'auto probe enable   125
                        ' Two-byte unsigned fields: Convert.ToUInt16 throws for negative values or
                        ' values above 65535, which also ends in an invalid block.
                        Me.SetDataToArray(a_arr, 126, Convert.ToUInt16(a_args(a_off + eCfgData.ProbeType).IntValue)) 'probe type             126
                        Me.SetDataToArray(a_arr, 128, Convert.ToUInt16(a_args(a_off + eCfgData.EntireSearchMode).IntValue))    'entire search mode  128
                        Me.SetDataToArray(a_arr, 130, CType(a_args(a_off + eCfgData.MinimumWindow).DoubleValue, Single))   'minimum window        130
                        Me.SetDataToArray(a_arr, 134, CType(a_args(a_off + eCfgData.EmptyAlarm).IntValue, Byte))  'empty alarm 134
                        Me.SetDataToArray(a_arr, 135, CType(a_args(a_off + eCfgData.Option1).IntValue, Byte))   'option1  135
                        Me.SetDataToArray(a_arr, 136, CType(a_args(a_off + eCfgData.Option2).DoubleValue, Single)) 'option2    136
                        Me.SetDataToArray(a_arr, 140, CType(a_args(a_off + eCfgData.Option3).DoubleValue, Single)) 'option3    140
                        Me.SetDataToArray(a_arr, 144, CType(a_args(a_off + eCfgData.Option4).DoubleValue, Single))  'option4 144
                        Me.SetDataToArray(a_arr, 148, CType(a_args(a_off + eCfgData.Option5).DoubleValue, Single))  'option5 148
                        Me.SetDataToArray(a_arr, 152, CType(a_args(a_off + eCfgData.Option6).IntValue, Byte))   'option6 152
                        Me.SetDataToArray(a_arr, 153, CType(a_args(a_off + eCfgData.Option7).IntValue, Byte))   'option7        153
                        Me.SetDataToArray(a_arr, 154, CType(a_args(a_off + eCfgData.Option8).IntValue, Byte)) 'options 8       154
                        Me.SetDataToArray(a_arr, 155, CType(a_args(a_off + eCfgData.Option9).IntValue, Byte))  'options 9       155
                        Me.SetDataToArray(a_arr, 156, CType(a_args(a_off + eCfgData.Option10).IntValue, Byte))  'options 10       156
                        ' The linearity pairs run from 157 to 172, and the last one fills the
                        ' final two bytes of the 173-byte array. The configuration reader uses
                        ' these same offsets minus 16, so moving a field here means moving it
                        ' there too.
                        Me.SetDataToArray(a_arr, 157, Convert.ToUInt16(a_args(a_off + eCfgData.LinearityPt1_ref).IntValue))  'Linearity Pt1 ref    157
                        Me.SetDataToArray(a_arr, 159, Convert.ToUInt16(a_args(a_off + eCfgData.LinearityPt1_corr).IntValue))  'Linearity Pt1 corr    159
                        Me.SetDataToArray(a_arr, 161, Convert.ToUInt16(a_args(a_off + eCfgData.LinearityPt2_ref).IntValue)) 'Linearity Pt2 ref    161
                        Me.SetDataToArray(a_arr, 163, Convert.ToUInt16(a_args(a_off + eCfgData.LinearityPt2_corr).IntValue))   'Linearity Pt2 corr   163
                        Me.SetDataToArray(a_arr, 165, Convert.ToUInt16(a_args(a_off + eCfgData.LinearityPt3_ref).IntValue))   'Linearity Pt3 ref   165
                        Me.SetDataToArray(a_arr, 167, Convert.ToUInt16(a_args(a_off + eCfgData.LinearityPt3_corr).IntValue))  'Linearity Pt3 corr   167
                        Me.SetDataToArray(a_arr, 169, Convert.ToUInt16(a_args(a_off + eCfgData.LinearityPt4_ref).IntValue))  'Linearity Pt4 ref  169
                        Me.SetDataToArray(a_arr, 171, Convert.ToUInt16(a_args(a_off + eCfgData.LinearityPt4_corr).IntValue))    'Linearity Pt4 corr    171
                    Case eBlockID.ConversionData
                        ' The point count sets both the length and the loop; CreateBlock later
                        ' rejects counts above 30 or below 0, and any DataLength other than 8 per
                        ' point plus 4.
                        Dim a_Points As Integer = a_args(a_off + eConversionData.Points).IntValue
                        ' For 3 points DataLength is 4 + 24 = 28 and the array grows to 20 + 24 =
                        ' 44 bytes: the count at 16, the units at 18 and 19, and the pairs from
                        ' 20.
                        Me.SetDataToArray(a_arr, eHeader_BLOCK.DataLength, CType(4 + (a_Points * 4 * 2), Int16))
                        ReDim Preserve a_arr(20 + (a_Points * 4 * 2) - 1)
                        Me.SetDataToArray(a_arr, BLOCK_HEADER_LENGTH, a_RawConv.IntToUInt16(a_args(a_off + eConversionData.Points).IntValue))
                        Me.SetDataToArray(a_arr, 18, CType(a_args(a_off + eConversionData.LevelUnit).IntValue, Byte))
                        Me.SetDataToArray(a_arr, 19, CType(a_args(a_off + eConversionData.VolumeUnit).IntValue, Byte))
                        For a_lng = 0 To a_Points - 1
                            Me.SetDataToArray(a_arr, 20 + (8 * a_lng), CType(a_args(a_off + eConversionData.LevelValues + a_lng).DoubleValue, Single))
                            ' Level i comes from argument 3 + i and volume i from argument 33 + i.
                            ' Each pair is written interleaved: level at 20 + 8*i and volume at
                            ' 24 + 8*i.
                            Me.SetDataToArray(a_arr, 24 + (8 * a_lng), CType(a_args(a_off + eConversionData.VolumeValues + a_lng).DoubleValue, Single))
                        Next
                End Select


                Me.CreateBlock(a_arr, 0)
            Else
                ' Only the Value of the first argument is used, as the text form passed to the
                ' string overload.
                Me.Init(eBlockID.EmptySpectrumData, a_TimeStamp, a_args(a_off).Value)
            End If

        Catch ex As Exception
            m_BlockInvalid = True
        End Try
    End Sub

    ''' <summary>
    ''' Serializes the block into a new array: the header is rebuilt from m_BlockHeader with
    ''' BitConverter at the eHeader_BLOCK offsets, then the data portion follows at 16. An invalid
    ''' block returns False and leaves a_arr untouched.
    ''' </summary>
    Friend Function GetBlockData(ByRef a_arr() As Byte) As Boolean
        If Not m_BlockInvalid Then
            ReDim a_arr(BLOCK_HEADER_LENGTH + m_DataPortion.Length - 1)
            Dim a_b() As Byte

            a_b = BitConverter.GetBytes(m_BlockHeader.BlockIdentification)
            Array.Copy(a_b, 0, a_arr, eHeader_BLOCK.BlockIdentification, 2)
            a_b = BitConverter.GetBytes(m_BlockHeader.TimeStamp_ms)
            Array.Copy(a_b, 0, a_arr, eHeader_BLOCK.TimeStamp_ms, 4)
            a_b = BitConverter.GetBytes(m_BlockHeader.TimeStamp_days)
            Array.Copy(a_b, 0, a_arr, eHeader_BLOCK.TimeStamp_Date, 4)
            a_b = BitConverter.GetBytes(m_BlockHeader.DataLength)
            Array.Copy(a_b, 0, a_arr, eHeader_BLOCK.DataLength, 2)
            a_b = BitConverter.GetBytes(m_BlockHeader.Unused)
            Array.Copy(a_b, 0, a_arr, eHeader_BLOCK.Unused, 4)

            ' The data portion is copied as stored, so only the header can differ from the bytes
            ' the block was parsed from.
            Array.Copy(m_DataPortion, 0, a_arr, BLOCK_HEADER_LENGTH, m_DataPortion.Length)
            Return True
        Else
            Return False
        End If
    End Function

#Region " GetBlockData"

    ''' <summary>
    ''' Fills a_cfg from a configuration data portion, choosing the layout by its length: 157 bytes
    ''' give every field, while 100 bytes give the fields up to InterfaceMiniLayer and leave the
    ''' rest as passed in. Offsets are relative to the data portion, the Init offsets minus 16
    ''' (TankHeight 40 − 16 = 24). Each field's type in SConfiguration picks the GetDataFromArr
    ''' overload and so the number of bytes read.
    ''' </summary>
    Friend Function GetBlockData(ByRef a_cfg As CDeviceTrendStructures.SConfiguration) As Boolean

        If Not m_BlockInvalid AndAlso m_BlockHeader.BlockIdentification = eBlockID.ConfigurationData Then

            If m_DataPortion.Length = CONFIG_BLOCK_LENGTH Then

                ' The tag is read as up to 10 characters, stopping at the first zero byte; padding
                ' spaces written by Init are kept.
                Me.GetDataFromArr(a_cfg.Tag, m_DataPortion, 0, 10)   '10 bytes
                Me.GetDataFromArr(a_cfg.LengthUnit, m_DataPortion, 10)
                Me.GetDataFromArr(a_cfg.ConversionUnit, m_DataPortion, 11)
                Me.GetDataFromArr(a_cfg.DisplayLanguage, m_DataPortion, 12)
                Me.GetDataFromArr(a_cfg.DisplayLengthUnit, m_DataPortion, 13)
                Me.GetDataFromArr(a_cfg.DisplayVolumeUnit, m_DataPortion, 14) 'DISPLAY_VOLUME_UNIT	(byte)
                Me.GetDataFromArr(a_cfg.OutputFct, m_DataPortion, 15)
                Me.GetDataFromArr(a_cfg.OutputRange, m_DataPortion, 16)
                Me.GetDataFromArr(a_cfg.OutputErrorDelay, m_DataPortion, 17)
                Me.GetDataFromArr(a_cfg.ApplicationMode, m_DataPortion, 18)
                Me.GetDataFromArr(a_cfg.AutoProductEpsilonR, m_DataPortion, 19)
                Me.GetDataFromArr(a_cfg.ProbeEndPulseType, m_DataPortion, 20)
                Me.GetDataFromArr(a_cfg.LevelLostAlarm, m_DataPortion, 21)
                Me.GetDataFromArr(a_cfg.InterfaceLostAlarm, m_DataPortion, 22)
                Me.GetDataFromArr(a_cfg.OverfillAlarm, m_DataPortion, 23)

                Me.GetDataFromArr(a_cfg.TankHeight, m_DataPortion, 24) 'SINGLE
                Me.GetDataFromArr(a_cfg.TimeConstant, m_DataPortion, 28) 'SINGLE
                Me.GetDataFromArr(a_cfg.CurrentScale_Min, m_DataPortion, 32) 'SINGLE
                Me.GetDataFromArr(a_cfg.CurrentScale_Max, m_DataPortion, 36) 'SINGLE
                Me.GetDataFromArr(a_cfg.ProbeLength, m_DataPortion, 40) 'SINGLE
                Me.GetDataFromArr(a_cfg.BlockingDistance, m_DataPortion, 44) 'SINGLE
                Me.GetDataFromArr(a_cfg.MeasurementThreshold, m_DataPortion, 48) 'SINGLE
                Me.GetDataFromArr(a_cfg.ProbeEndThreshold, m_DataPortion, 52) 'SINGLE
                Me.GetDataFromArr(a_cfg.EpsilonRGas, m_DataPortion, 56) 'SINGLE
                Me.GetDataFromArr(a_cfg.EpsilonRProduct, m_DataPortion, 60) 'SINGLE
                Me.GetDataFromArr(a_cfg.TracingVelocity, m_DataPortion, 64) 'SINGLE
                Me.GetDataFromArr(a_cfg.CounterweightHeight, m_DataPortion, 68) 'SINGLE
                Me.GetDataFromArr(a_cfg.OffsetMeasurement, m_DataPortion, 72) 'SINGLE
                Me.GetDataFromArr(a_cfg.CalspeedElec, m_DataPortion, 76) 'SINGLE
                Me.GetDataFromArr(a_cfg.CalspeedMeca, m_DataPortion, 80) 'SINGLE
                Me.GetDataFromArr(a_cfg.AttenuationFactor, m_DataPortion, 84) 'SINGLE
                Me.GetDataFromArr(a_cfg.FullArea, m_DataPortion, 88) 'SINGLE
                Me.GetDataFromArr(a_cfg.EmptyArea, m_DataPortion, 92) 'SINGLE
                Me.GetDataFromArr(a_cfg.InterfaceMiniLayer, m_DataPortion, 96) 'SINGLE
                Me.GetDataFromArr(a_cfg.DetectionDelay, m_DataPortion, 100) 'SINGLE
                Me.GetDataFromArr(a_cfg.DynamicSnapshotSize, m_DataPortion, 104) 'SINGLE

                ' After DynamicSnapshotSize the layout switches to single bytes and 2-byte fields,
                ' so offsets step by 1 or 2 until Option2 returns to 4-byte Singles.
                Me.GetDataFromArr(a_cfg.SnapshotMode, m_DataPortion, 108)
                Me.GetDataFromArr(a_cfg.AutoProbeEnable, m_DataPortion, 109)
                Me.GetDataFromArr(a_cfg.ProbeType, m_DataPortion, 110)
                Me.GetDataFromArr(a_cfg.EntireSearchMode, m_DataPortion, 112)
                Me.GetDataFromArr(a_cfg.MinimumWindow, m_DataPortion, 114)
                Me.GetDataFromArr(a_cfg.EmptyAlarm, m_DataPortion, 118)

                Me.GetDataFromArr(a_cfg.Option1, m_DataPortion, 119)
                Me.GetDataFromArr(a_cfg.Option2, m_DataPortion, 120)   'SINGLE
                Me.GetDataFromArr(a_cfg.Option3, m_DataPortion, 124)   'SINGLE
                Me.GetDataFromArr(a_cfg.Option4, m_DataPortion, 128)   'SINGLE
                Me.GetDataFromArr(a_cfg.Option5, m_DataPortion, 132)   'SINGLE
                Me.GetDataFromArr(a_cfg.Option6, m_DataPortion, 136)
                Me.GetDataFromArr(a_cfg.Option7, m_DataPortion, 137)
                Me.GetDataFromArr(a_cfg.Option8, m_DataPortion, 138)
                Me.GetDataFromArr(a_cfg.Option9, m_DataPortion, 139)
                Me.GetDataFromArr(a_cfg.Option10, m_DataPortion, 140)

                Me.GetDataFromArr(a_cfg.LinearityPt1_ref, m_DataPortion, 141)   '2 bytes
                Me.GetDataFromArr(a_cfg.LinearityPt1_corr, m_DataPortion, 143)   '2 bytes
                Me.GetDataFromArr(a_cfg.LinearityPt2_ref, m_DataPortion, 145)   '2 bytes
                Me.GetDataFromArr(a_cfg.LinearityPt2_corr, m_DataPortion, 147)   '2 bytes
                Me.GetDataFromArr(a_cfg.LinearityPt3_ref, m_DataPortion, 149)   '2 bytes
                Me.GetDataFromArr(a_cfg.LinearityPt3_corr, m_DataPortion, 151)   '2 bytes
                Me.GetDataFromArr(a_cfg.LinearityPt4_ref, m_DataPortion, 153)   '2 bytes
                Me.GetDataFromArr(a_cfg.LinearityPt4_corr, m_DataPortion, 155)   '2 bytes

                Return True
            ElseIf m_DataPortion.Length = CONFIG_BLOCK_LENGTH_V_1_00 Then

                Me.GetDataFromArr(a_cfg.Tag, m_DataPortion, 0, 10)   '10 bytes
                Me.GetDataFromArr(a_cfg.LengthUnit, m_DataPortion, 10)
                Me.GetDataFromArr(a_cfg.ConversionUnit, m_DataPortion, 11)
                Me.GetDataFromArr(a_cfg.DisplayLanguage, m_DataPortion, 12)
                Me.GetDataFromArr(a_cfg.DisplayLengthUnit, m_DataPortion, 13)
                Me.GetDataFromArr(a_cfg.DisplayVolumeUnit, m_DataPortion, 14) 'DISPLAY_VOLUME_UNIT	(byte)
                Me.GetDataFromArr(a_cfg.OutputFct, m_DataPortion, 15)
                Me.GetDataFromArr(a_cfg.OutputRange, m_DataPortion, 16)
                Me.GetDataFromArr(a_cfg.OutputErrorDelay, m_DataPortion, 17)
                Me.GetDataFromArr(a_cfg.ApplicationMode, m_DataPortion, 18)
                Me.GetDataFromArr(a_cfg.AutoProductEpsilonR, m_DataPortion, 19)

                Me.GetDataFromArr(a_cfg.ProbeEndPulseType, m_DataPortion, 20)
                Me.GetDataFromArr(a_cfg.LevelLostAlarm, m_DataPortion, 21)
                Me.GetDataFromArr(a_cfg.InterfaceLostAlarm, m_DataPortion, 22)
                Me.GetDataFromArr(a_cfg.OverfillAlarm, m_DataPortion, 23)

                Me.GetDataFromArr(a_cfg.TankHeight, m_DataPortion, 24) 'SINGLE
                Me.GetDataFromArr(a_cfg.TimeConstant, m_DataPortion, 28) 'SINGLE
                Me.GetDataFromArr(a_cfg.CurrentScale_Min, m_DataPortion, 32) 'SINGLE
                Me.GetDataFromArr(a_cfg.CurrentScale_Max, m_DataPortion, 36) 'SINGLE
                Me.GetDataFromArr(a_cfg.ProbeLength, m_DataPortion, 40) 'SINGLE
                Me.GetDataFromArr(a_cfg.BlockingDistance, m_DataPortion, 44) 'SINGLE
                Me.GetDataFromArr(a_cfg.MeasurementThreshold, m_DataPortion, 48) 'SINGLE
                Me.GetDataFromArr(a_cfg.ProbeEndThreshold, m_DataPortion, 52) 'SINGLE
                Me.GetDataFromArr(a_cfg.EpsilonRGas, m_DataPortion, 56) 'SINGLE
                Me.GetDataFromArr(a_cfg.EpsilonRProduct, m_DataPortion, 60) 'SINGLE
                Me.GetDataFromArr(a_cfg.TracingVelocity, m_DataPortion, 64) 'SINGLE
                Me.GetDataFromArr(a_cfg.CounterweightHeight, m_DataPortion, 68) 'SINGLE
                Me.GetDataFromArr(a_cfg.OffsetMeasurement, m_DataPortion, 72) 'SINGLE
                Me.GetDataFromArr(a_cfg.CalspeedElec, m_DataPortion, 76) 'SINGLE
                Me.GetDataFromArr(a_cfg.CalspeedMeca, m_DataPortion, 80) 'SINGLE
                Me.GetDataFromArr(a_cfg.AttenuationFactor, m_DataPortion, 84) 'SINGLE
                Me.GetDataFromArr(a_cfg.FullArea, m_DataPortion, 88) 'SINGLE
                Me.GetDataFromArr(a_cfg.EmptyArea, m_DataPortion, 92) 'SINGLE
                Me.GetDataFromArr(a_cfg.InterfaceMiniLayer, m_DataPortion, 96) 'SINGLE

                Return True
            End If
        End If

        ' Reached for an invalid block, for another block id, or for a length that matches neither
        ' layout.
        Return False
    End Function

    ''' <summary>
    ''' Fills a_con from a conversion data portion: the count at 0, the units at 2 and 3, then
    ''' Single pairs with the level at 4 + 8i and the volume at 8 + 8i. A count of 0 succeeds with
    ''' only the count and units set; a count of 1, above 30 or negative fails, as does a length
    ''' other than 8 per point plus 4.
    ''' </summary>
    Friend Function GetBlockData(ByRef a_con As CDeviceTrendStructures.SConversion) As Boolean

        If Not m_BlockInvalid AndAlso m_BlockHeader.BlockIdentification = eBlockID.ConversionData Then


            If m_DataPortion.Length < 4 Then
                Return False
            End If

            ' The count and units are written into a_con before the range and length checks, so
            ' they change even when the method returns False.
            Me.GetDataFromArr(a_con.PointsNum, m_DataPortion, 0)
            Me.GetDataFromArr(a_con.LengthUnit, m_DataPortion, 2)
            Me.GetDataFromArr(a_con.VolumeUnit, m_DataPortion, 3)

            Dim a_Int As Integer = a_con.PointsNum
            Dim a_lng As Integer

            If a_Int = 0 Then

                Return True

            Else

                ' Example: 3 points need 3 × 8 + 4 = 28 data bytes, and level 2 is read at 20 and
                ' volume 2 at 24.
                If a_Int <= MAXI_POINT_NUMBER_IN_CONVERSION_TABLE And a_Int >= 2 Then

                    If (a_Int * 4 * 2) + 4 <> m_DataPortion.Length Then Return False

                    ' The arrays are replaced only after the length check passes, so a failed read
                    ' leaves the caller's Level and Volume arrays as they were.
                    ReDim a_con.Level(a_Int - 1)
                    ReDim a_con.Volume(a_Int - 1)

                    For a_lng = 0 To a_Int - 1
                        Me.GetDataFromArr(a_con.Level(a_lng), m_DataPortion, 4 + (8 * a_lng))
                        Me.GetDataFromArr(a_con.Volume(a_lng), m_DataPortion, 8 + (8 * a_lng))
                    Next
                Else
                    Return False
                End If

                Return True

            End If
        End If

        Return False

    End Function

    ''' <summary>
    ''' Reads the numeric values of an analysis block. It copies 181 bytes from data offset 8 into
    ''' a_arr and reads each field at its offset there, so offset N below is data-portion byte N +
    ''' 8. The block must be valid, of type AnalisisData and hold at least 189 data bytes, or the
    ''' method returns False with a_nd unchanged.
    ''' </summary>
    Friend Function GetBlockData(ByRef a_nd As CDeviceTrendStructures.SNumericalData) As Boolean

        Dim a_arr(SIZE_OF_NUMERIC_AND_ANALOG_DATA) As Byte

        If Not m_BlockInvalid AndAlso m_BlockHeader.BlockIdentification = eBlockID.AnalisisData AndAlso m_DataPortion.Length >= a_arr.Length + 8 Then

            Array.Copy(m_DataPortion, 8, a_arr, 0, a_arr.Length)

            ' The type of each field in SNumericalData picks the overload and so the width read at
            ' each offset.
            GetDataFromArr(a_nd.valLevel, a_arr, 0)                             'float valLevel
            GetDataFromArr(a_nd.valDistance, a_arr, 4)                          'float valDistance
            GetDataFromArr(a_nd.valVolume, a_arr, 8)                            'float valVolume
            GetDataFromArr(a_nd.valUllage, a_arr, 12)                           'float valUlage
            GetDataFromArr(a_nd.valInterfaceLevel, a_arr, 16)                   'float valInterfaceLevel

            GetDataFromArr(a_nd.SnapshDistanceVariationCounter, a_arr, 20)      'Int16 SnapshDistanceVariationCounter
            GetDataFromArr(a_nd.SnapshotParasiteDetectionCounter, a_arr, 22)    'Int16 SnapshotParasiteDetectionCounter

            ' Nothing is read at offset 25, so the field after the mode byte at 24 starts at 26.
            GetDataFromArr(a_nd.ActualMeasuringMode, a_arr, 24)                 'UInt8
            GetDataFromArr(a_nd.IsAutoProbeLengthSetupValid, a_arr, 26)         'UInt8
            GetDataFromArr(a_nd.ProbeEndPulseSign, a_arr, 27)                   'UInt8
            GetDataFromArr(a_nd.IsSnapshotValid, a_arr, 28)                     'UInt8
            ' Nothing is read at offset 29, so this field starts at 30.
            GetDataFromArr(a_nd.SnapshotTimeStamp, a_arr, 30)                   'UInt32
            GetDataFromArr(a_nd.DynamicSnapshotSize, a_arr, 34)                 'UInt16
            GetDataFromArr(a_nd.SnapshotStart, a_arr, 36)                       'UInt16
            GetDataFromArr(a_nd.SnapshotEepromWriteCounter, a_arr, 38)          'UInt8

            '---------------------------------------------------------------------------------------------
            GetDataFromArr(a_nd.valCurrent, a_arr, 40)                          'float valCurrent (current in mA)
            GetDataFromArr(a_nd.valPercentage, a_arr, 44)                       'float valPercentage (% 0-100 = 4-20mA)
            GetDataFromArr(a_nd.valEpsilonR_Used, a_arr, 48)                    'float valEpsilonR_Used
            GetDataFromArr(a_nd.valEpsilonR_raw, a_arr, 52)                     'float valEpsilonR_raw
            GetDataFromArr(a_nd.HardwareStatus, a_arr, 56)                      'UInt8
            GetDataFromArr(a_nd.VoltageStatus, a_arr, 57)                       'UInt8
            GetDataFromArr(a_nd.PulsesStatus, a_arr, 58)                        'UInt8
            GetDataFromArr(a_nd.LevelMeasureStatus, a_arr, 59)                  'UInt8
            GetDataFromArr(a_nd.AdditionnalMeasureStatus, a_arr, 60)            'UInt8
            GetDataFromArr(a_nd.InfoStatus, a_arr, 61)                          'UInt8
            GetDataFromArr(a_nd.RefPulseAmplitude, a_arr, 62)
            GetDataFromArr(a_nd.LevelPulseAmplitude, a_arr, 64)
            GetDataFromArr(a_nd.ProbeEndPulseAmplitude, a_arr, 66)
            '----------------------------------------------------------------------------------------------
            GetDataFromArr(a_nd.TimeStamp, a_arr, 68)                           'UInt32 (Ora del local a cui e` stata eseguita la misura) (sec.)
            '----------------------------------------------------------------------------------------------
            GetDataFromArr(a_nd.MeasurementAvailableFlag, a_arr, 72)            'UInt8
            GetDataFromArr(a_nd.ConfigurationLockedFlag, a_arr, 73)             'UInt8
            GetDataFromArr(a_nd.OperationRequestStatus, a_arr, 74)              'UInt8
            GetDataFromArr(a_nd.DummyByte, a_arr, 75)                           'UInt8
            '----------------------------------------------------------------------------------------------
            GetDataFromArr(a_nd.valDistanceRaw, a_arr, 76)                      'float
            '----------------------------------------------------------------------------------------------
            GetDataFromArr(a_nd.ucPeakDetectSelectedAlgo, a_arr, 80)
            GetDataFromArr(a_nd.SnapshotPulsCorrectionStatus, a_arr, 81)
            GetDataFromArr(a_nd.SnapshotEndType, a_arr, 82)
            GetDataFromArr(a_nd.SnapshotBuiltCondition, a_arr, 83)

            '------------------------------------ei_3------------------------------------------------------
            GetDataFromArr(a_nd.valEpsilonR, a_arr, 84)
            GetDataFromArr(a_nd.valEpsilonRRaw, a_arr, 88)

            GetDataFromArr(a_nd.SnapshDistanceVariationCounter, a_arr, 92)
            GetDataFromArr(a_nd.SnapshParasiteDetectionCounter, a_arr, 94)
            GetDataFromArr(a_nd.SnapshVirtualPulseCounter, a_arr, 96)

            GetDataFromArr(a_nd.ReferencePulseFunctioningStatus, a_arr, 98)
            GetDataFromArr(a_nd.FlangePulseFunctioningStatus, a_arr, 100)
            GetDataFromArr(a_nd.LevelPulseFunctioningStatus, a_arr, 102)

            GetDataFromArr(a_nd.ProbeEndSetupValid, a_arr, 104)
            GetDataFromArr(a_nd.AutoProbeEndPulseSign, a_arr, 105)

            GetDataFromArr(a_nd.ProbeEndPulseFunctioningStatus, a_arr, 106)

            GetDataFromArr(a_nd.EpsilonRStatus, a_arr, 108)
            GetDataFromArr(a_nd.EpsilonRTestStatus, a_arr, 110)
            GetDataFromArr(a_nd.SensorStatus, a_arr, 112)

            GetDataFromArr(a_nd.RefTopPulseAmplitude, a_arr, 114)
            GetDataFromArr(a_nd.RefTopPulsePosition, a_arr, 116)
            GetDataFromArr(a_nd.RefStartPulsePosition, a_arr, 118)
            GetDataFromArr(a_nd.RefEndPulsePosition, a_arr, 120)
            ' Each pulse group ends with a ...PulsePosition read followed by a 4-byte step
            ' (122→126, 134→138, 146→150, 170→174), while the other fields in a group step by 2.
            GetDataFromArr(a_nd.ReferencePulsePosition, a_arr, 122)

            GetDataFromArr(a_nd.FlangeTopPulseAmplitude, a_arr, 126)
            GetDataFromArr(a_nd.FlangeTopPulsePosition, a_arr, 128)
            GetDataFromArr(a_nd.FlangeStartPulsePosition, a_arr, 130)
            GetDataFromArr(a_nd.FlangeEndPulsePosition, a_arr, 132)
            GetDataFromArr(a_nd.FlangePulsePosition, a_arr, 134)

            GetDataFromArr(a_nd.LevelTopPulseAmplitude, a_arr, 138)
            GetDataFromArr(a_nd.LevelTopPulsePosition, a_arr, 140)
            GetDataFromArr(a_nd.LevelStartPulsePosition, a_arr, 142)
            GetDataFromArr(a_nd.LevelEndPulsePosition, a_arr, 144)
            GetDataFromArr(a_nd.LevelPulsePosition, a_arr, 146)

            GetDataFromArr(a_nd.SnapshotValid, a_arr, 150)
            GetDataFromArr(a_nd.SnapshotRecordingTimeStamp, a_arr, 152)
            GetDataFromArr(a_nd.SnapshotSize, a_arr, 156)
            GetDataFromArr(a_nd.SnapshotStartIndex, a_arr, 158)
            GetDataFromArr(a_nd.SnapshotEepWriteCounter, a_arr, 160)

            GetDataFromArr(a_nd.ProbeEndTopPulseAmplitude, a_arr, 162)
            GetDataFromArr(a_nd.ProbeEndTopPulsePosition, a_arr, 164)
            GetDataFromArr(a_nd.ProbeEndStartPulsePosition, a_arr, 166)
            GetDataFromArr(a_nd.ProbeEndEndPulsePosition, a_arr, 168)
            GetDataFromArr(a_nd.ProbeEndPulsePosition, a_arr, 170)

            GetDataFromArr(a_nd.TimeStampLastSuccessfulMeasure, a_arr, 174)
            ' The last read starts at 178, inside a_arr, which ends at index 180.
            GetDataFromArr(a_nd.OperationStatusSensor, a_arr, 178)

            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Copies the two signal curves of an analysis block. With a start of 40, the 500 oscilloscope
    ''' elements come from data bytes 40 to 539 and the 200 snapshot elements from 540 to 739, so
    ''' the data portion needs at least 740 bytes.
    ''' </summary>
    Friend Function GetBlockData(ByRef a_ad As CDeviceTrendStructures.SAnalogSignal) As Boolean
        Dim a_off As Integer
        Dim a_shift As Int32

        Try
            If Not m_BlockInvalid AndAlso m_BlockHeader.BlockIdentification = eBlockID.AnalisisData Then
                ' The UInt16 at data offset 4 is where the two signal curves start inside the data
                ' portion.
                a_off = BitConverter.ToUInt16(m_DataPortion, 4)
                ' UInt16.MaxValue (65535) marks a block without curves, and the method then
                ' returns False with a_ad unchanged.
                If a_off = UInt16.MaxValue Then Return False

                If m_DataPortion.Length < a_off + SIZE_SNAPSHOT + SIZE_OSCILLOSCOPE Then Return False
                ' The upper bounds give 501 and 201 elements, but only Length − 1 are copied, so
                ' the last element of each keeps its default value.
                ReDim a_ad.sigOscilloscope(SIZE_OSCILLOSCOPE)
                ReDim a_ad.sigSnapshot(SIZE_SNAPSHOT)

                Array.Copy(m_DataPortion, a_off, a_ad.sigOscilloscope, 0, a_ad.sigOscilloscope.Length - 1)

                a_shift = a_off + SIZE_OSCILLOSCOPE
                Array.Copy(m_DataPortion, a_shift, a_ad.sigSnapshot, 0, a_ad.sigSnapshot.Length - 1)

            Else
                Return False
            End If
        Catch ex As Exception
            ' This also covers a data portion too short to hold the start offset at bytes 4 and 5.
            Return False
        End Try

        Return True

    End Function

#End Region

    ''' <summary>
    ''' Returns the text of a comment block: characters up to the first zero byte or the end of the
    ''' data portion, or an empty string when the portion is empty.
    ''' </summary>
    Friend Function GetBlockData(ByRef a_comment As T_COMMENT_DATA) As Boolean
        If Not m_BlockInvalid AndAlso m_BlockHeader.BlockIdentification = eBlockID.CommentData Then
            If m_DataPortion.Length > 0 Then
                Me.GetDataFromArr(a_comment.TextString, m_DataPortion, 0, m_DataPortion.Length)
            Else
                a_comment.TextString = ""
            End If
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Works like the comment reader, for the file name held in a link block.
    ''' </summary>
    Friend Function GetBlockData(ByRef a_lnk As T_LINK_DATA) As Boolean
        If Not m_BlockInvalid AndAlso m_BlockHeader.BlockIdentification = eBlockID.LinkData Then
            If m_DataPortion.Length > 0 Then
                Me.GetDataFromArr(a_lnk.FileName, m_DataPortion, 0, m_DataPortion.Length)
            Else
                a_lnk.FileName = ""
            End If
            Return True
        End If

        Return False
    End Function

#End Region

#Region "Private metodi"

    ''' <summary>
    ''' Parses the block at a_Off in a_arr into m_BlockHeader and m_DataPortion and sets
    ''' m_BlockInvalid. The flag is cleared first and set again on each failing path: a missing
    ''' array, too few bytes for the header or for the announced data, a type rule, an unknown id,
    ''' or any exception.
    ''' </summary>
    Private Sub CreateBlock(ByVal a_arr() As Byte, ByVal a_Off As Integer)
        Dim a_int As Short
        Try
            m_BlockInvalid = False

            If a_arr Is Nothing Then
                m_BlockInvalid = True
                Exit Sub
            End If

            ' The header fields are stored before any check, so a block that fails later still
            ' reports the new header through the TimeStamp properties.
            If a_Off + BLOCK_HEADER_LENGTH <= a_arr.Length Then
                m_BlockHeader.BlockIdentification = BitConverter.ToInt16(a_arr, a_Off)
                m_BlockHeader.TimeStamp_ms = BitConverter.ToInt32(a_arr, a_Off + eHeader_BLOCK.TimeStamp_ms)
                m_BlockHeader.TimeStamp_days = BitConverter.ToInt32(a_arr, a_Off + eHeader_BLOCK.TimeStamp_Date)
                m_BlockHeader.DataLength = BitConverter.ToInt16(a_arr, a_Off + eHeader_BLOCK.DataLength)
                m_BlockHeader.Unused = BitConverter.ToInt32(a_arr, a_Off + eHeader_BLOCK.Unused)
            Else
                m_BlockInvalid = True
                Exit Sub
            End If

            ' Bytes beyond the announced data are allowed and ignored, such as the zero added
            ' after a text block.
            If a_Off + BLOCK_HEADER_LENGTH + m_BlockHeader.DataLength > a_arr.Length Then
                m_BlockInvalid = True
                Exit Sub
            End If

            Select Case m_BlockHeader.BlockIdentification
                ' Link and comment blocks accept any data length, including 0.
                Case eBlockID.LinkData
                Case eBlockID.ConfigurationData
                    ' Only 157 or 100 bytes match a layout the configuration reader knows.
                    If m_BlockHeader.DataLength <> CONFIG_BLOCK_LENGTH And m_BlockHeader.DataLength <> CONFIG_BLOCK_LENGTH_V_1_00 Then
                        m_BlockInvalid = True
                        Exit Sub
                    End If
                Case eBlockID.ConversionData
                    If m_BlockHeader.DataLength < 4 Then
                        m_BlockInvalid = True
                        Exit Sub
                    End If

                    ' The point count at data offset 0 must lie in 0 to 30 and match the length: 3
                    ' points need 3 × 8 + 4 = 28 bytes.
                    a_int = BitConverter.ToInt16(a_arr, a_Off + BLOCK_HEADER_LENGTH)
                    If a_int > MAXI_POINT_NUMBER_IN_CONVERSION_TABLE Or a_int < 0 Then
                        m_BlockInvalid = True
                        Exit Sub
                    End If
                    If m_BlockHeader.DataLength <> (a_int * 8) + 4 Then
                        m_BlockInvalid = True
                        Exit Sub
                    End If
                Case eBlockID.EmptySpectrumData
                    If m_BlockHeader.DataLength < 20 Then
                        m_BlockInvalid = True
                        Exit Sub
                    End If
                ' An analysis block begins with its own length: the Int16 at data offset 0 must
                ' equal DataLength, e.g. 740 for a 740-byte portion.
                Case eBlockID.AnalisisData
                    a_int = BitConverter.ToInt16(a_arr, a_Off + BLOCK_HEADER_LENGTH)
                    If a_int <> m_BlockHeader.DataLength Then
                        m_BlockInvalid = True
                        Exit Sub
                    End If

                Case eBlockID.CommentData

                ' An unknown id is flagged invalid but does not exit, so its data portion is still
                ' copied below.
                Case Else
                    m_BlockInvalid = True
            End Select

            ' Copies exactly DataLength bytes into a new array, so later changes to a_arr do not
            ' reach the block.
            ReDim m_DataPortion(m_BlockHeader.DataLength - 1)
            Array.Copy(a_arr, a_Off + BLOCK_HEADER_LENGTH, m_DataPortion, 0, m_BlockHeader.DataLength)

        Catch ex As Exception
            m_BlockInvalid = True
        End Try
    End Sub

#Region "Get data from raw data"

    ''' <summary>
    ''' Turns bytes into characters one at a time with Chr, stopping at the first zero byte or after
    ''' a_len bytes. An index past the array end ends the loop without an error and keeps what was
    ''' read so far.
    ''' </summary>
    Friend Sub GetDataFromArr(ByRef a_str As String, ByVal a_Arr() As Byte, ByVal a_Offset As Integer, ByVal a_len As Integer)
        Dim a_lng As Integer
        a_str = ""
        Try
            For a_lng = 0 To a_len - 1
                If a_Arr(a_Offset + a_lng) = 0 Then Exit For
                a_str = a_str + Chr(a_Arr(a_Offset + a_lng))
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The numeric readers use BitConverter in the machine's byte order, and they throw to the
    ''' caller with no handling here when fewer bytes remain than the type needs.
    ''' </summary>
    Friend Sub GetDataFromArr(ByRef a_sng As Single, ByVal a_Arr() As Byte, ByVal a_Offset As Integer)
        a_sng = BitConverter.ToSingle(a_Arr, a_Offset)
    End Sub

    Friend Sub GetDataFromArr(ByRef a_int As Int32, ByVal a_Arr() As Byte, ByVal a_Offset As Integer)
        a_int = BitConverter.ToInt32(a_Arr, a_Offset)
    End Sub

    Friend Sub GetDataFromArr(ByRef a_uint32 As UInt32, ByVal a_Arr() As Byte, ByVal a_Offset As Integer)
        a_uint32 = BitConverter.ToUInt32(a_Arr, a_Offset)
    End Sub

    Friend Sub GetDataFromArr(ByRef a_int16 As Int16, ByVal a_Arr() As Byte, ByVal a_Offset As Integer)
        a_int16 = BitConverter.ToInt16(a_Arr, a_Offset)
    End Sub

    Friend Sub GetDataFromArr(ByRef a_uint16 As UInt16, ByVal a_Arr() As Byte, ByVal a_Offset As Integer)
        a_uint16 = BitConverter.ToUInt16(a_Arr, a_Offset)
    End Sub


    ''' <summary>
    ''' Reads one byte; an offset outside the array throws to the caller.
    ''' </summary>
    Friend Sub GetDataFromArr(ByRef a_byte As Byte, ByVal a_Arr() As Byte, ByVal a_Offset As Integer)
        a_byte = a_Arr(a_Offset)
    End Sub

#End Region

#Region " Set data to array"

    ''' <summary>
    ''' The writers swallow every exception, so a value that does not fit at a_Offset is dropped
    ''' without notice and the array keeps its earlier bytes; callers must size the array first.
    ''' </summary>
    Friend Sub SetDataToArray(ByRef a_Out() As Byte, ByVal a_Offset As Integer, ByVal a_Byte As Byte)
        Try
            a_Out(a_Offset) = a_Byte
        Catch ex As Exception
        End Try
    End Sub

    Friend Sub SetDataToArray(ByRef a_Out() As Byte, ByVal a_Offset As Integer, ByVal a_UInt16 As UInt16)
        Try
            Dim a_bytes() As Byte

            a_bytes = BitConverter.GetBytes(a_UInt16)
            Array.Copy(a_bytes, 0, a_Out, a_Offset, a_bytes.Length)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Writes four bytes, and Int16 arguments also bind here, which is why header writes of Int16
    ''' values spill into the following field.
    ''' </summary>
    Friend Sub SetDataToArray(ByRef a_Out() As Byte, ByVal a_Offset As Integer, ByVal a_Int32 As Int32)
        Try
            Dim a_bytes() As Byte
            a_bytes = BitConverter.GetBytes(a_Int32)
            Array.Copy(a_bytes, 0, a_Out, a_Offset, a_bytes.Length)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Writes exactly a_Len bytes: longer text is cut and shorter text is padded with spaces (32).
    ''' For example "AB" with a_Len 4 gives 65, 66, 32, 32.
    ''' </summary>
    Friend Sub SetDataToArray(ByRef a_Out() As Byte, ByVal a_Offset As Integer, ByVal a_str As String, ByVal a_Len As Integer)
        Dim a_bytes() As Byte
        Dim a_lng As Integer
        ' Read before the Try, so a Nothing string throws to the caller instead of being ignored.
        Dim a_strLen As Integer = a_str.Length

        Try
            ReDim a_bytes(a_Len - 1)
            If a_strLen > a_Len Then
                a_strLen = a_Len
            End If

            For a_lng = 0 To a_strLen - 1
                ' A character above 255 has no byte and is written as "?".
                a_bytes(a_lng) = CByte(If(AscW(a_str.Chars(a_lng)) > 255, AscW("?"c), AscW(a_str.Chars(a_lng))))
            Next

            For a_lng = a_strLen To a_Len - 1
                a_bytes(a_lng) = 32
            Next

            Array.Copy(a_bytes, 0, a_Out, a_Offset, a_bytes.Length)
        Catch ex As Exception
        End Try
    End Sub

    Friend Sub SetDataToArray(ByRef a_Out() As Byte, ByVal a_Offset As Integer, ByVal a_sng As Single)
        Try
            Dim a_bytes() As Byte

            a_bytes = BitConverter.GetBytes(a_sng)
            Array.Copy(a_bytes, 0, a_Out, a_Offset, a_bytes.Length)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Narrows to Single, so a Double value takes 4 bytes and keeps only Single precision.
    ''' </summary>
    Friend Sub SetDataToArray(ByRef a_Out() As Byte, ByVal a_Offset As Integer, ByVal a_dbl As Double)
        Me.SetDataToArray(a_Out, a_Offset, CType(a_dbl, Single))
    End Sub

#End Region

    ''' <summary>
    ''' Reverses the two header fields, with day 1 as 01.01.0001: days 2 and ms 3,600,000 give
    ''' 02.01.0001 at 01:00.
    ''' </summary>
    Private Function GetTimeStamp_Date(ByVal days As Integer, ByVal ms As Integer) As Date
        Dim a_date As Date

        a_date = CDate("01.01.0001").AddDays(days - 1)

        a_date = a_date.AddMilliseconds(ms)

        Return a_date
    End Function

    ''' <summary>
    ''' Milliseconds since midnight, 0 to 86,399,999; CType rounds the fractional part to the
    ''' nearest whole value instead of cutting it off.
    ''' </summary>
    Private Function GetTimeStamp_ms(ByVal dt As Date) As Integer
        Return CType(dt.TimeOfDay.TotalMilliseconds, Int32)
    End Function

    'days with 1 at 01.01.0001
    Private Function GetTimeStamp_days(ByVal dt As Date) As Integer
        ' Whole days elapsed plus one, so any time on 02.01.0001 gives 2, and GetTimeStamp_Date(2,
        ' ms) maps it back.
        Return dt.Subtract(CDate("01.01.0001")).Days + 1
    End Function

    Private Function ReadConfigurationData(ByVal a_args() As IFunctionArgument, ByVal a_Off As Integer) As Boolean
    End Function

    Private Function WriteConfigurationData(ByVal a_args() As IFunctionArgument, ByVal a_Off As Integer) As Boolean
    End Function

    Private Function WriteConversionData(ByVal a_args() As IFunctionArgument, ByVal a_Off As Integer) As Boolean
    End Function
#End Region


End Class
