Imports IKS.Communication
Imports IKS.DTM.PrivateFunctions

''' <summary>
''' Reads the empty spectrum from the device by HART block transfer, through the communication of
''' the environment, without blocking the window; shows its progress text meanwhile. StartJob starts
''' the read of the first argument's communication item, JobFinished tells how it ended, and
''' ExtractedData then holds the bytes read as hexadecimal pairs.
''' </summary>
<CLSCompliant(False)> _
Public Class CHartBlockTransfer
    Inherits System.Windows.Forms.UserControl

    Public Enum eJobFinishedReason
        Success
        CommunicationError
        Terminated
    End Enum

    Public Enum eESDataTest
        ES_Correct
        ES_NotExist
        ES_Corrupted
    End Enum

    Public Structure T_EmptySpectrum
        Dim Data() As Byte
    End Structure

    Public Event JobFinished(ByVal a_Reason As eJobFinishedReason)

    Private ReadOnly m_Args() As IFunctionArgument
    Private ReadOnly m_Env As IAppEnvironment
    Private ReadOnly m_Text As New Label
    Private ReadOnly m_Progress As New ProgressBar
    Private m_Communication As ICommunication
    Private m_ExtractedData As String = ""

    Public Sub New(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment)
        m_Args = a_args
        m_Env = a_env
        m_Text.Dock = DockStyle.Top
        m_Progress.Dock = DockStyle.Bottom
        m_Progress.Style = ProgressBarStyle.Marquee
        Controls.Add(m_Text)
        Controls.Add(m_Progress)
    End Sub

    Public Property TransferText() As String
        Get
            Return m_Text.Text
        End Get
        Set(ByVal value As String)
            m_Text.Text = value
        End Set
    End Property

    Public ReadOnly Property IsInProgress() As Boolean
        Get
            Return m_Communication IsNot Nothing
        End Get
    End Property

    ''' <summary>The bytes of the last successful read as hexadecimal pairs; "" when the device sent none.</summary>
    Public ReadOnly Property ExtractedData() As String
        Get
            Return m_ExtractedData
        End Get
    End Property

    Public Sub StartJob()
        m_ExtractedData = ""
        m_Communication = m_Env.Communication
        AddHandler m_Communication.ReadBlockAsyncEvent, AddressOf Communication_Read
        AddHandler m_Communication.ErrorAsyncEvent, AddressOf Communication_Error
        m_Communication.ReadBlockAsync(m_Args(0).CommunicationItem)
    End Sub

    Public Sub TerminateJob()
        m_Communication.abortAllAsync()
        Finish(eJobFinishedReason.Terminated)
    End Sub

    Private Sub Communication_Read(ByVal a_args As ICommunicationItemEventArgs)
        m_ExtractedData = BitConverter.ToString(a_args.Data).Replace("-", " ")
        Finish(eJobFinishedReason.Success)
    End Sub

    Private Sub Communication_Error(ByVal a_args As ICommunicationItemEventArgs)
        Finish(eJobFinishedReason.CommunicationError)
    End Sub

    Private Sub Finish(ByVal a_Reason As eJobFinishedReason)
        RemoveHandler m_Communication.ReadBlockAsyncEvent, AddressOf Communication_Read
        RemoveHandler m_Communication.ErrorAsyncEvent, AddressOf Communication_Error
        m_Communication = Nothing
        RaiseEvent JobFinished(a_Reason)
    End Sub

    ''' <summary>Checks the text read and gives the empty spectrum in it: none when the device sent no data.</summary>
    Public Function GetES(ByRef a_ES As T_EmptySpectrum, ByVal a_RawData As String) As eESDataTest
        If a_RawData = "" Then Return eESDataTest.ES_NotExist
        If New CHBT_2().GetES(a_ES.Data, a_RawData) Then Return eESDataTest.ES_Correct
        Return eESDataTest.ES_Corrupted
    End Function

End Class
