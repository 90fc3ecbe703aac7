' Exposes one shared factory function per screen or feature, each with the same signature: it
' takes the argument array and the application environment and returns a newly constructed control
' object as an IExternGUIControl. No state is kept between calls, so the functions can be called
' in any order and any number of times.
Option Strict On
Option Explicit On
Imports IKS.DTM.PrivateFunctions

''' <summary>
''' The attribute marks the class as not CLS-compliant, so tools and other .NET languages get no CLS
''' guarantee for its public members.
''' </summary>
<System.CLSCompliant(False)> _
Public Class CMethods
    ''' <summary>
    ''' Builds a new object on every call with no caching, so two calls return two separate
    ''' controls.
    ''' </summary>
    Public Shared Function InstallationSetup(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As IExternGUIControl
        Return New CMethodInstallationSetup(a_args, a_env)
    End Function


    ''' <summary>
    ''' The concrete class name here does not share the CMethod prefix used by most of the other
    ''' factories.
    ''' </summary>
    Public Shared Function MethodPasswords(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As IExternGUIControl
        Return New CPassWord(a_args, a_env)
    End Function

    Public Shared Function CompleteSetup(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As IExternGUIControl
        Return New CCompleteSetup(a_args, a_env)
    End Function

    Public Shared Function CurrentOutputSetup(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As IExternGUIControl
        Return New CMethodCurrentOutputSetup(a_args, a_env)
    End Function

    Public Shared Function CurrentOutputSimulation(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As IExternGUIControl
        Return New CCurrentSimulation(a_args, a_env)
    End Function

    Public Shared Function SnapshotSetup(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As IExternGUIControl
        Return New CMethodSnapshotSetup(a_args, a_env)
    End Function

    Public Shared Function ExportImport_3(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As IExternGUIControl
        Return New CExportImport_3(a_args, a_env)
    End Function

    Public Shared Function ConversionSetup(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As IExternGUIControl
        Return New CMethodConversionSetup(a_args, a_env)
    End Function

    ''' <summary>
    ''' The arguments and environment are passed to the constructor unchanged, as in every other
    ''' factory in this class.
    ''' </summary>
    Public Shared Function AutoProbeLengthCalc(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As IExternGUIControl
        Return New CMethodAutoProbeLengthCalc(a_args, a_env)
    End Function


End Class
