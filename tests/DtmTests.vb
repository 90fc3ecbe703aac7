Imports Microsoft.Win32
Imports ha45d701_1_00

''' <summary>The DTM's COM classes as a frame application meets them.</summary>
Public Class DtmTests

    <Fact>
    Public Sub Register_MarksTheClassAsDeviceDtm_AndUnregisterRemovesIt()
        ' Registration writes under the current user's classes hive, which the test reads back;
        ' the CLSID sits in braces inside the key name.
        Dim l_Path As String = "Software\Classes\CLSID\{" & CDtmGUIControl.ClassId & "}"
        CDtmGUIControl.RegisterFunction(GetType(CDtmGUIControl))
        Using l_Key As RegistryKey = Registry.CurrentUser.OpenSubKey(l_Path)
            ' The DtmType value marks the class as a device DTM, and the key's default (unnamed)
            ' value holds the ProgId.
            Assert.Equal("eDeviceDTM", l_Key.GetValue("DtmType"))
            Assert.Equal(CDtmGUIControl.ProgIdId, l_Key.GetValue(""))
        End Using
        CDtmGUIControl.UnregisterFunction(GetType(CDtmGUIControl))
        ' OpenSubKey gives Nothing for a missing key, so unregistering must delete the whole CLSID
        ' key, not only its values.
        Assert.Null(Registry.CurrentUser.OpenSubKey(l_Path))
    End Sub

    <Fact>
    Public Sub CreateObject_ByProgId_GivesTheDtm_AndItsPanel()
        Assert.IsType(Of CDtmMain)(CreateObject(CDtmMain.ProgIdId))
        Dim l_Panel As New CDtmGUIControl
        Assert.Equal(New Drawing.Size(776, 640), l_Panel.Size)
        Assert.StartsWith("ha45d701_1_00, Version=", l_Panel.AssemblyName)
    End Sub

    <Fact>
    Public Sub AboutDialog_ShowsTheVersionOnlyAfterInitialisation()
        Dim l_Dtm As CDtmMain = CType(CreateObject(CDtmMain.ProgIdId), CDtmMain)
        Using l_Boxes As New CModalAnswers
            l_Dtm.AboutDialog()
            ' The first About box comes before this initialising call, so it shows the label with
            ' no version after it.
            l_Dtm.Environment("Test")
            l_Dtm.AboutDialog()
            Dim l_Version As Version = GetType(CDtmMain).Assembly.GetName.Version
            Assert.Equal(New String() {"IKS DTM Version: ", "IKS DTM Version: " & l_Version.ToString(4)}, l_Boxes.Messages)
        End Using
    End Sub

End Class
