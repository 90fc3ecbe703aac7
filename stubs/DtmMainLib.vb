' Stand-in for the maker's DTM main library (DtmMainLib), the framework that the DTM's COM classes
' are built on. The frame application, not rebuilt here, is played by example/: it creates the DTM
' and makes the first call an FDT frame makes, Environment, which gives the DTM its runtime context.
Imports System.Runtime.InteropServices

Namespace DtmMainLib.DtmMain

    ''' <summary>What the frame hands over when it initialises the DTM.</summary>
    Public Class CRTContext
        Public ReadOnly SystemTag As String

        Public Sub New(ByVal a_SystemTag As String)
            SystemTag = a_SystemTag
        End Sub
    End Class

    <ComVisible(True)> _
    Public Class CDtmMainPrototypeHART
        Private ReadOnly m_InstallationPath As String
        Private m_RTContext As CRTContext

        ''' <summary>a_InstallationPath is the folder of the DTM, where its schema files lie.</summary>
        Public Sub New(ByVal a_InstallationPath As String, ByVal a_Flag As Boolean)
            m_InstallationPath = a_InstallationPath
        End Sub

        ''' <summary>Nothing until the frame has initialised the DTM.</summary>
        Public ReadOnly Property RTContext() As CRTContext
            Get
                Return m_RTContext
            End Get
        End Property

        ''' <summary>The frame's first call: it initialises the DTM.</summary>
        Public Function Environment(ByVal a_SystemTag As String) As Boolean
            m_RTContext = New CRTContext(a_SystemTag)
            Return True
        End Function

        Public Overridable Sub AboutDialog()
        End Sub
    End Class

End Namespace

Namespace DtmMainLib.GUI

    ''' <summary>The panel that the frame shows for the DTM.</summary>
    <ComVisible(True)> _
    Public Class CJaldetoActiveXInterface
        Inherits UserControl
    End Class

End Namespace
