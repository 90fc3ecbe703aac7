Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
Imports IKS.DTM.FDT.Runtime

<ComClass(CDtmMain.ClassId, CDtmMain.InterfaceId, CDtmMain.EventsId), ProgId("ha45d701_1_00.CDtmMain")> _
<ComVisible(True)> _
<CLSCompliant(False)> _
Public Class CDtmMain
	Inherits DtmMainLib.DtmMain.CDtmMainPrototypeHART

#Region "COM GUIDs"
	' These  GUIDs provide the COM identity for this class 
	' and its COM interfaces. If you change them, existing 
	' clients will no longer be able to access the class.
	Public Const ClassId As String = "14A271D2-20CC-459A-B661-30DA57DCCD99"
	Public Const InterfaceId As String = "C6714B0E-B050-4DAE-BF96-D29D549E5B49"
	Public Const EventsId As String = "597CD5C5-49D9-47C7-8715-FB545C69F9C6"
    Public Const ProgIdId As String = "ha45d701_1_00.CDtmMain"
#End Region

	' A creatable COM class must have a Public Sub New() 
	' with no parameters, otherwise, the class will not be 
	' registered in the COM registry and cannot be created 
	' via CreateObject.
	Public Sub New()
		' The base class gets the folder of this DLL so it can find the schema files installed
		' beside it.
		MyBase.New(GetInstallationPath, False)

	End Sub

	''' <summary>
	''' helper function which determines the installation path
	''' </summary>
	''' <returns>path in which CDtmMain.DLL has been installed</returns>
	''' <remarks>The installation is necessary because of the schema files</remarks>
	Private Shared Function GetInstallationPath() As String
		Dim u As New System.Uri(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Assembly.CodeBase)
		Return System.IO.Path.GetDirectoryName(u.LocalPath)
	End Function

	''' <summary>
	''' coding of DTM-specific messages to the end user.
	''' </summary>
	Overrides Sub AboutDialog()
		' change text of "About" dialog box as desired...
		Dim msg As String = "IKS DTM Version: "
		' Before initialization the dialog shows only the bare prefix.
		If Not Me.RTContext Is Nothing Then
			' only access version number after the DTM has been initialized
			Dim asm As System.Reflection.Assembly = System.Reflection.Assembly.GetAssembly(Me.GetType)
			Dim ver As Version = asm.GetName.Version
			If Not ver Is Nothing Then
				' Major 2, Minor 1, Build 0, Revision 5 gives 2.1.0.5.
				msg += String.Format("{0}.{1}.{2}.{3}", ver.Major, ver.Minor, ver.Build, ver.Revision)
			Else
				msg += "not yet accessible"
			End If
		End If
		MessageBox.Show(msg, "About IKS DTM")
	End Sub

End Class
