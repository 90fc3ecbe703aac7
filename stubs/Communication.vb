' Stand-in for the DTM framework's device communication (namespace IKS.Communication). The device
' is not rebuilt: CCommunication answers a block-transfer read with the bytes of a device-data file
' that the frame names, and reports an error when that file can't be read.
Imports System.Threading

Namespace IKS.Communication

    Public Interface ICommunicationItemEventArgs
        ReadOnly Property CommunicationItem() As String
        ''' <summary>The bytes read; Nothing for an error.</summary>
        ReadOnly Property Data() As Byte()
        ReadOnly Property ErrorText() As String
    End Interface

    Public Interface ICommunication
        ''' <summary>Raised on the caller's thread when a read has finished.</summary>
        Event ReadBlockAsyncEvent(ByVal a_args As ICommunicationItemEventArgs)
        ''' <summary>Raised on the caller's thread when a read has failed.</summary>
        Event ErrorAsyncEvent(ByVal a_args As ICommunicationItemEventArgs)
        ''' <summary>Starts a block-transfer read of the item and returns at once.</summary>
        Sub ReadBlockAsync(ByVal a_CommunicationItem As String)
        ''' <summary>Drops every read still pending; none of them reports.</summary>
        Sub abortAllAsync()
    End Interface

    Public Class CCommunication
        Implements ICommunication

        Private ReadOnly m_DeviceDataFile As String
        Private m_Generation As Integer

        Public Event ReadBlockAsyncEvent(ByVal a_args As ICommunicationItemEventArgs) Implements ICommunication.ReadBlockAsyncEvent
        Public Event ErrorAsyncEvent(ByVal a_args As ICommunicationItemEventArgs) Implements ICommunication.ErrorAsyncEvent

        Public Sub New(ByVal a_DeviceDataFile As String)
            m_DeviceDataFile = a_DeviceDataFile
        End Sub

        Public Sub ReadBlockAsync(ByVal a_CommunicationItem As String) Implements ICommunication.ReadBlockAsync
            Dim l_Context As SynchronizationContext = If(SynchronizationContext.Current, New SynchronizationContext())
            Dim l_Generation As Integer = m_Generation
            ThreadPool.QueueUserWorkItem( _
                Sub()
                    Dim l_Args As CItemEventArgs
                    Try
                        l_Args = New CItemEventArgs(a_CommunicationItem, IO.File.ReadAllBytes(m_DeviceDataFile), "")
                    Catch ex As Exception
                        l_Args = New CItemEventArgs(a_CommunicationItem, Nothing, ex.Message)
                    End Try
                    l_Context.Post( _
                        Sub()
                            If l_Generation <> m_Generation Then Exit Sub
                            If l_Args.Data Is Nothing Then
                                RaiseEvent ErrorAsyncEvent(l_Args)
                            Else
                                RaiseEvent ReadBlockAsyncEvent(l_Args)
                            End If
                        End Sub, Nothing)
                End Sub)
        End Sub

        Public Sub abortAllAsync() Implements ICommunication.abortAllAsync
            Interlocked.Increment(m_Generation)
        End Sub

        Private Class CItemEventArgs
            Implements ICommunicationItemEventArgs

            Private ReadOnly m_Item As String
            Private ReadOnly m_Data As Byte()
            Private ReadOnly m_ErrorText As String

            Public Sub New(ByVal a_Item As String, ByVal a_Data As Byte(), ByVal a_ErrorText As String)
                m_Item = a_Item
                m_Data = a_Data
                m_ErrorText = a_ErrorText
            End Sub

            Public ReadOnly Property CommunicationItem() As String Implements ICommunicationItemEventArgs.CommunicationItem
                Get
                    Return m_Item
                End Get
            End Property

            Public ReadOnly Property Data() As Byte() Implements ICommunicationItemEventArgs.Data
                Get
                    Return m_Data
                End Get
            End Property

            Public ReadOnly Property ErrorText() As String Implements ICommunicationItemEventArgs.ErrorText
                Get
                    Return m_ErrorText
                End Get
            End Property
        End Class
    End Class

End Namespace
