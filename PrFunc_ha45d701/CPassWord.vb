Imports IKS.DTM.PrivateFunctions

''' <summary>
''' The password screen: the method page with a box for the access code. On Finish the service code
''' sets the access level (argument 0) to 2 and the master code to 3; any other code gives the
''' "password incorrect" message and nothing goes to the frame. Both codes are the appSettings
''' ServicePassword and MasterPassword of the frame application's configuration file.
''' </summary>
<CLSCompliant(False)> _
Public Class CPassWord
    Inherits CMethodPage

    Friend ReadOnly txtAccessCode As New TextBox
    Private ReadOnly lblAccessCode As New Label

    Public Sub New(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment)
        MyBase.New(a_args, a_env, "Ctrl_Passwords")
        txtAccessCode.MaxLength = 6
        txtAccessCode.PasswordChar = "*"c
        lblAccessCode.AutoSize = True
        lblAccessCode.Text = Translator.GetEntry("lbl_AccessCode")
        pnl_Page.Controls.Add(lblAccessCode)
        pnl_Page.Controls.Add(txtAccessCode)
    End Sub

    Protected Overrides Function FinishAccepted() As Boolean
        If String.Equals(txtAccessCode.Text, ConfigurationManager.AppSettings("ServicePassword")) Then
            PageArguments(0).IntValue = 2
        ElseIf String.Equals(txtAccessCode.Text, ConfigurationManager.AppSettings("MasterPassword")) Then
            PageArguments(0).IntValue = 3
        Else
            AppEnvironment.ShowMessage(Translator.GetEntry("ExpImp_PasswordIncorrect"), Translator.GetEntry("Ctrl_Passwords"), MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
            Return False
        End If
        txtAccessCode.Text = ""
        Return True
    End Function

End Class
