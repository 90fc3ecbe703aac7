Imports System.IO
Imports IKS.DTM.PrivateFunctions

''' <summary>
''' A records file: a 128-byte header, then the blocks of CRecordsDataBlock (each a 16-byte block
''' header and its data) one after the other to the end of the file. The header holds seven texts,
''' one byte a character, filled up with zero bytes:
'''   0 file identification (16), 16 file comment (32), 48 device description (16),
'''   64 firmware version converter (16), 80 sensor (16), 96 HMI (16), 112 serial number (16).
''' Old-version files (identification C_FILE_IDENTIFICATION_OLD_VERSION of CExportImport_3) have the
''' same layout, with a 100-byte configuration block.
''' </summary>
Friend Class CRecordsFile

    Private Const HEADER_LENGTH As Integer = 128
    Private Shared ReadOnly HEADER_FIELDS() As Integer = {0, 16, 48, 64, 80, 96, 112, 128}
    Private Shared ReadOnly TEXT_ENCODING As System.Text.Encoding = System.Text.Encoding.GetEncoding(28591)

    ''' <summary>File identification, file comment, device description, three firmware versions, serial number.</summary>
    Private m_Header(6) As String
    Private ReadOnly m_Blocks As New List(Of CRecordsDataBlock)

    ''' <summary>The text of the empty spectrum read from the device; Nothing writes no such block.</summary>
    Friend Property EmptySpectrum() As String

    ''' <summary>The blocks read by OpenRecords, in the order of the file.</summary>
    Friend ReadOnly Property Blocks() As List(Of CRecordsDataBlock)
        Get
            Return m_Blocks
        End Get
    End Property

    ''' <summary>
    ''' Writes a_Identification (file identification, file comment, device description), argument
    ''' slots 0-3 (firmware versions and serial number), the configuration (slots 4-63), the
    ''' conversion table (slots 64-126), the empty spectrum if there is one, and the comment block.
    ''' Throws when a block can't be built from the arguments; nothing is written then.
    ''' </summary>
    Friend Sub ExportData(ByVal a_FileName As String, ByVal a_Identification() As String, ByVal a_CommentBlock As String, ByVal a_args() As IFunctionArgument)
        Dim l_Time As Date = Date.Now
        Dim l_Blocks As New List(Of CRecordsDataBlock)
        Dim l_Block As New CRecordsDataBlock
        l_Block.Init(CRecordsDataBlock.eBlockID.ConfigurationData, l_Time, a_args, 4)
        l_Blocks.Add(l_Block)
        l_Block = New CRecordsDataBlock
        l_Block.Init(CRecordsDataBlock.eBlockID.ConversionData, l_Time, a_args, 64)
        l_Blocks.Add(l_Block)
        If EmptySpectrum IsNot Nothing Then
            l_Block = New CRecordsDataBlock
            l_Block.Init(CRecordsDataBlock.eBlockID.EmptySpectrumData, l_Time, EmptySpectrum)
            l_Blocks.Add(l_Block)
        End If
        l_Block = New CRecordsDataBlock
        l_Block.Init(CRecordsDataBlock.eBlockID.CommentData, a_CommentBlock)
        l_Blocks.Add(l_Block)

        Using l_Out As New MemoryStream
            Dim l_Texts() As String = {a_Identification(0), a_Identification(1), a_Identification(2), _
                                       a_args(0).Value, a_args(1).Value, a_args(2).Value, a_args(3).Value}
            For l_Index As Integer = 0 To l_Texts.Length - 1
                Dim l_Field(HEADER_FIELDS(l_Index + 1) - HEADER_FIELDS(l_Index) - 1) As Byte
                Dim l_Bytes() As Byte = TEXT_ENCODING.GetBytes(If(l_Texts(l_Index), ""))
                Array.Copy(l_Bytes, l_Field, Math.Min(l_Bytes.Length, l_Field.Length))
                l_Out.Write(l_Field, 0, l_Field.Length)
            Next
            For Each l_Block In l_Blocks
                Dim l_Data() As Byte = Nothing
                If Not l_Block.GetBlockData(l_Data) Then Throw New InvalidDataException("The arguments don't make a valid block.")
                l_Out.Write(l_Data, 0, l_Data.Length)
            Next
            File.WriteAllBytes(a_FileName, l_Out.ToArray)
        End Using
    End Sub

    ''' <summary>Reads the header and every block; False for a file that is too short or has a block it can't read.</summary>
    Friend Function OpenRecords(ByVal a_FileName As String, ByVal a_env As IAppEnvironment) As Boolean
        m_Blocks.Clear()
        Try
            Using l_File As New FileStream(a_FileName, FileMode.Open, FileAccess.Read)
                If l_File.Length < HEADER_LENGTH Then Return False
                Dim l_Header(HEADER_LENGTH - 1) As Byte
                l_File.Read(l_Header, 0, HEADER_LENGTH)
                For l_Index As Integer = 0 To m_Header.Length - 1
                    Dim l_Text As String = TEXT_ENCODING.GetString(l_Header, HEADER_FIELDS(l_Index), HEADER_FIELDS(l_Index + 1) - HEADER_FIELDS(l_Index))
                    m_Header(l_Index) = l_Text.Split(ChrW(0))(0)
                Next

                Dim l_Offset As Integer = HEADER_LENGTH
                While l_Offset < l_File.Length
                    Dim l_Block As New CRecordsDataBlock
                    l_Block.Init(l_File, l_Offset)
                    If l_Block.IsBlockInvalid OrElse l_Offset + l_Block.BlockLength > l_File.Length Then Return False
                    l_Block.OffsetInFile = l_Offset
                    m_Blocks.Add(l_Block)
                    l_Offset += l_Block.BlockLength
                End While
            End Using
        Catch ex As IOException
            Return False
        End Try
        Return True
    End Function

    Friend Sub Close()
        m_Blocks.Clear()
    End Sub

    Friend ReadOnly Property FileId() As String
        Get
            Return m_Header(0)
        End Get
    End Property

    Friend ReadOnly Property FileComment() As String
        Get
            Return m_Header(1)
        End Get
    End Property

    Friend ReadOnly Property DeviceDescription() As String
        Get
            Return m_Header(2)
        End Get
    End Property

    Friend ReadOnly Property ReadFirmwareVersionConverter() As String
        Get
            Return m_Header(3)
        End Get
    End Property

    Friend ReadOnly Property ReadFirmwareVersionSensor() As String
        Get
            Return m_Header(4)
        End Get
    End Property

    Friend ReadOnly Property ReadFirmwareVersionHMI() As String
        Get
            Return m_Header(5)
        End Get
    End Property

    Friend ReadOnly Property ReadDeviceSerialNumber() As String
        Get
            Return m_Header(6)
        End Get
    End Property

    ''' <summary>The text of the comment block, "" when there is none.</summary>
    Friend ReadOnly Property CommentData() As String
        Get
            Dim l_Comment As New CRecordsDataBlock.T_COMMENT_DATA
            For Each l_Block As CRecordsDataBlock In m_Blocks
                If l_Block.GetBlockData(l_Comment) Then Return l_Comment.TextString
            Next
            Return ""
        End Get
    End Property

    ''' <summary>The first configuration block; an empty structure when there is none.</summary>
    Friend Function Configuration() As CDeviceTrendStructures.SConfiguration
        Dim l_Configuration As New CDeviceTrendStructures.SConfiguration
        For Each l_Block As CRecordsDataBlock In m_Blocks
            If l_Block.GetBlockData(l_Configuration) Then Exit For
        Next
        Return l_Configuration
    End Function

    ''' <summary>The first conversion table; an empty structure when there is none.</summary>
    Friend Function Conversion() As CDeviceTrendStructures.SConversion
        Dim l_Conversion As New CDeviceTrendStructures.SConversion
        For Each l_Block As CRecordsDataBlock In m_Blocks
            If l_Block.BlockId = CRecordsDataBlock.eBlockID.ConversionData Then
                l_Block.GetBlockData(l_Conversion)
                Exit For
            End If
        Next
        Return l_Conversion
    End Function

End Class
