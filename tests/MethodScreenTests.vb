''' <summary>The method screens that CMethods returns.</summary>
Public Class MethodScreenTests

    Private Shared Function Open(ByVal a_Method As String, ByVal a_Args() As IFunctionArgument, ByVal a_Env As IAppEnvironment) As Control
        ' The factory is found by name through reflection, so one theory covers every method; each
        ' takes the arguments and the environment.
        Dim l_Screen As IExternGUIControl = CType(GetType(CMethods).GetMethod(a_Method).Invoke(Nothing, New Object() {a_Args, a_Env}), IExternGUIControl)
        TakeUpdates(l_Screen, a_Args, a_Env)
        ' Show returns the host form, and its Controls(0) is the screen itself.
        Return Show(CType(l_Screen, Control)).Controls(0)
    End Function

    <Theory>
    <InlineData("InstallationSetup", "Installation setup")>
    <InlineData("CompleteSetup", "Complete setup")>
    <InlineData("CurrentOutputSetup", "Current output setup")>
    <InlineData("CurrentOutputSimulation", "Current output simulation")>
    <InlineData("SnapshotSetup", "Snapshot setup")>
    <InlineData("ConversionSetup", "Conversion table setup")>
    <InlineData("AutoProbeLengthCalc", "Automatic probe length calculation")>
    <InlineData("MethodPasswords", "Passwords")>
    Public Sub Finish_HandsTheEditedValueToTheFrame_CancelLeavesIt(ByVal a_Method As String, ByVal a_Caption As String)
        ' Three arguments, so txtValue2 shows argument 2, "20".
        Dim l_Args() As IFunctionArgument = Args("1", "4", "20")
        Dim l_Screen As Control = Open(a_Method, l_Args, New CTestEnvironment)
        Assert.Equal(a_Caption, l_Screen.Text)
        Dim l_Value As TextBox = CType(l_Screen.Controls.Find("txtValue2", True).Single, TextBox)
        Assert.Equal("20", l_Value.Text)

        l_Value.Text = "16"
        ' Cancel puts the text box back from the arguments and leaves the arguments unchanged.
        Click(l_Screen, "Cancel")
        Assert.Equal("20", l_Value.Text)
        Assert.Equal("20", l_Args(2).Value)

        l_Value.Text = "16"
        ' The password screen hands values over only after an accepted code.
        If TypeOf l_Screen Is CPassWord Then CType(l_Screen, CPassWord).txtAccessCode.Text = "121314"
        Click(l_Screen, "Finish")
        Assert.Equal("16", l_Args(2).Value)
    End Sub

    <Fact>
    Public Sub Passwords_ServiceAndMasterCodesSetTheAccessLevel_AnotherCodeChangesNothing()
        Dim l_Args() As IFunctionArgument = Args("1", "x")
        Dim l_Env As New CTestEnvironment
        Dim l_Screen As CPassWord = CType(Open("MethodPasswords", l_Args, l_Env), CPassWord)
        Dim l_Value As TextBox = CType(l_Screen.Controls.Find("txtValue1", True).Single, TextBox)

        l_Value.Text = "y"
        ' A wrong code: Finish leaves argument 0 at "1" and reports once; Cancel then resets the
        ' edited text to "x".
        l_Screen.txtAccessCode.Text = "123456"
        Click(l_Screen, "Finish")
        Assert.Equal("1", l_Args(0).Value)
        Assert.Equal("The password is incorrect.", l_Env.Messages.Single)
        Click(l_Screen, "Cancel")
        Assert.Equal("x", l_Value.Text)

        l_Screen.txtAccessCode.Text = "121314"
        Click(l_Screen, "Finish")
        ' The service code sets level 2 and the master code level 3; argument 1 keeps "x" because
        ' Cancel reverted the edit.
        Assert.Equal("2", l_Args(0).Value)
        Assert.Equal("x", l_Args(1).Value)

        l_Screen.txtAccessCode.Text = "434241"
        Click(l_Screen, "Finish")
        Assert.Equal("3", l_Args(0).Value)
    End Sub

End Class
