' Stand-in for the FDT runtime's registration services (IKS.DTM.FDT.Runtime.CRTRegisterServices),
' which regasm reaches through the DTM's <ComRegisterFunction>. It records the DTM class in the
' registry (Mono keeps its own store) under the class's GUID, and removes it again.
Imports Microsoft.Win32
Imports System.Runtime.InteropServices

Namespace IKS.DTM.FDT.Runtime

    Public Class CRTRegisterServices

        Public Enum RTCommProtocolId
            eDeviceDTM
        End Enum

        ''' <summary>The key below HKEY_CURRENT_USER that holds the class's entry.</summary>
        Public Shared Function KeyPath(ByVal t As Type) As String
            Return "Software\Classes\CLSID\{" & t.GUID.ToString.ToUpperInvariant & "}"
        End Function

        ''' <summary>Writes the ProgId, the class and the DTM type of t.</summary>
        Public Shared Sub Register(ByVal t As Type, ByVal a_Protocol As RTCommProtocolId)
            Dim l_ProgId As ProgIdAttribute = CType(Attribute.GetCustomAttribute(t, GetType(ProgIdAttribute)), ProgIdAttribute)
            Using l_Key As RegistryKey = Registry.CurrentUser.CreateSubKey(KeyPath(t))
                l_Key.SetValue("", If(l_ProgId Is Nothing, t.FullName, l_ProgId.Value))
                l_Key.SetValue("Class", t.FullName)
                l_Key.SetValue("Assembly", t.Assembly.FullName)
                l_Key.SetValue("DtmType", a_Protocol.ToString)
            End Using
        End Sub

        Public Shared Sub Unregister(ByVal t As Type)
            Registry.CurrentUser.DeleteSubKeyTree(KeyPath(t), False)
        End Sub

    End Class

End Namespace
