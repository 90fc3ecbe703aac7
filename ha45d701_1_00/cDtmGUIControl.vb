' COM-visible class that a COM registration tool registers as a device DTM: the registration hooks
' hand the type to the runtime's register services, and the AssemblyName property reports the
' executing assembly's full display name.
Option Strict Off
Option Explicit On

Imports IKS.DTM.FDT
Imports System.Runtime.InteropServices
Imports DtmMainLib.DtmMain
Imports IKS.DTM.Types
Imports IKS.DTM.DeviceTypeManager
Imports IKS.DTM.FDT.Runtime


<CLSCompliant(False)> _
<ComClass(CDtmGUIControl.ClassId, CDtmGUIControl.InterfaceId, CDtmGUIControl.EventsId), ProgId("ha45d701_1_00.CDtmGUIControl")> _
<ComVisible(True)> _
Public Class CDtmGUIControl

#Region "COM GUID"
    Public Const ClassId As String = "DD95B075-AFB8-433E-B7F8-CAF0F3DA7ECC"
    Public Const InterfaceId As String = "7E02BBE4-1115-4589-A0DF-8F31B4C77F9D"
    Public Const EventsId As String = "BBCA51B5-C448-4b2A-879A-FC24D7148FB9"
    Public Const ProgIdId As String = "ha45d701_1_00.CDtmGUIControl"
#End Region

    Public Sub New()
        InitializeComponent()
    End Sub

    ReadOnly Property AssemblyName() As String
		Get
			' Assembly.ToString yields the full display name (simple name, version, culture and
			' public key token), not a file path.
			AssemblyName = System.Reflection.Assembly.GetExecutingAssembly.ToString
		End Get
	End Property

    <ComRegisterFunction()> _
    Public Shared Sub RegisterFunction(ByVal t As Type)
        ' Runs when the assembly is registered for COM, tagging the type with the device DTM
        ' protocol id.
        CRTRegisterServices.Register(t, CRTRegisterServices.RTCommProtocolId.eDeviceDTM)
    End Sub

    <ComUnregisterFunction()> _
    Public Shared Sub UnregisterFunction(ByVal t As Type)
        ' Unlike registration, removal needs only the type, with no protocol id.
        CRTRegisterServices.Unregister(t)
    End Sub

End Class
