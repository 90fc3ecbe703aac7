Imports IKS.DTM.PrivateFunctions

' The method screens that CMethods returns; each is the method page under its own caption.

<CLSCompliant(False)> _
Public Class CMethodInstallationSetup
    Inherits CMethodPage

    ''' <summary>
    ''' Passes the arguments and environment on unchanged; CMethodPage reads a_args.Length, so
    ''' a_args must not be Nothing, while an empty array gives a page without rows.
    ''' </summary>
    Public Sub New(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment)
        ' The key becomes the page's TranslatorKey; with no FinishAccepted override here, Finish
        ' always hands the edited values to the frame.
        MyBase.New(a_args, a_env, "Ctrl_InstallationSetup")
    End Sub
End Class

<CLSCompliant(False)> _
Public Class CCompleteSetup
    Inherits CMethodPage

    Public Sub New(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment)
        MyBase.New(a_args, a_env, "Ctrl_CompleteSetup")
    End Sub
End Class

''' <summary>
''' Like the other screens here, it differs only in the caption key it passes.
''' </summary>
<CLSCompliant(False)> _
Public Class CMethodCurrentOutputSetup
    Inherits CMethodPage

    Public Sub New(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment)
        MyBase.New(a_args, a_env, "Ctrl_CurrentOutputSetup")
    End Sub
End Class

<CLSCompliant(False)> _
Public Class CCurrentSimulation
    Inherits CMethodPage

    Public Sub New(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment)
        ' The key is looked up in the PrFunc_ha45d701 dictionary file that the base constructor
        ' adds.
        MyBase.New(a_args, a_env, "Ctrl_CurrentOutputSimulation")
    End Sub
End Class

<CLSCompliant(False)> _
Public Class CMethodSnapshotSetup
    Inherits CMethodPage

    Public Sub New(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment)
        MyBase.New(a_args, a_env, "Ctrl_SnapshotSetup")
    End Sub
End Class

<CLSCompliant(False)> _
Public Class CMethodConversionSetup
    Inherits CMethodPage

    Public Sub New(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment)
        MyBase.New(a_args, a_env, "Ctrl_ConversionSetup")
    End Sub
End Class

<CLSCompliant(False)> _
Public Class CMethodAutoProbeLengthCalc
    Inherits CMethodPage

    Public Sub New(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment)
        ' The base constructor fills each value box from the page's CMyFunctionArguments wrapper
        ' of the argument before the caption is translated.
        MyBase.New(a_args, a_env, "Ctrl_AutoProbeLengthCalc")
    End Sub
End Class
